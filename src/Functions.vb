' Starts a CorelDRAW instance over COM and runs one macro in the CutWizardDT module through the
' GMS manager. OpenCorel maps the version text in sCorelVersion to a ProgID and keeps only ProgIDs
' whose key exists under HKEY_CLASSES_ROOT; it ends the process if none matches. It then builds
' the macro name and an argument array from the command line and calls RunMacro. sCorelVersion
' must be set before OpenCorel runs, because every check calls Contains on it.
Imports Corel.Interop.VGCore

Module Functions
    ''' <summary>
    ''' Version text matched by substring against year and X-series markers. It must not be Nothing
    ''' when OpenCorel runs, or the first Contains call throws.
    ''' </summary>
    Public sCorelVersion As String

#Region "Corel"

    ''' <summary>
    ''' The version blocks are mostly separate Ifs, so a later matching block overwrites an earlier
    ''' result. A text containing both "2021" and "2020" ends with the .22 ProgID if that key
    ''' exists.
    ''' </summary>
    Public Sub OpenCorel()
        Dim sAppName As String
        sAppName = ""

        'Version holen
        If sCorelVersion.Contains("PE") And sCorelVersion.Contains("2023") Then   'PE 23
            ' The PE branch probes only the PE ProgID. If that key is missing, sAppName stays
            ' empty unless a later block sets it.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAWPE.Application.24") IsNot Nothing Then
                sAppName = "CorelDRAWPE.Application.24"
            End If
        ElseIf sCorelVersion.Contains("2022") Or sCorelVersion.Contains("2023") Or sCorelVersion.Contains("Testversion") Then  '22 / 23
            ' Texts containing "Testversion" also take the .24 ProgID here.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.24") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.24"
            End If
        End If
        If sCorelVersion.Contains("2021") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.23") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.23"
            End If
        End If
        If sCorelVersion.Contains("2020") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.22") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.22"
            End If
        End If
        If sCorelVersion.Contains("2019") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.21") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.21"
            End If
        End If
        If sCorelVersion.Contains("2018") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.20") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.20"
            End If
        End If

        If sCorelVersion.Contains("2017") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.19") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.19"
            End If
        End If

        If sCorelVersion.Contains("X8") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.18") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.18"
            End If
        End If

        ' X7 through X3 form one If/ElseIf chain, so only the first of these markers counts. Each
        ' chain still runs after the year blocks above.
        If sCorelVersion.Contains("X7") Then
            ' This line can overwrite an earlier year result. The fallbacks below run only while
            ' sAppName is empty, though, so if .17.6 is missing an earlier value blocks them.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.6") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.17.6"
            End If
            ' Minor versions are tried from highest to lowest, and the first key that exists wins.
            ' Example: with only .17.3 and .17 registered, the probes for 17.6, 17.5 and 17.4
            ' fail, 17.3 matches, and the 17 probe is skipped.
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.5") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17.5"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.4") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17.4"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.3") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17.3"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.2") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17.2"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.1") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17.1"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.17"
                End If
            End If
        ElseIf sCorelVersion.Contains("X6") Then
            ' The same highest-first probing as the X7 chain, applied to the .16 ProgIDs.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.6") IsNot Nothing Then
                sAppName = "CorelDRAW.Application.16.6"
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.5") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16.5"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.4") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16.4"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.3") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16.3"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.2") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16.2"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.1") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16.1"
                End If
            End If
            If String.IsNullOrEmpty(sAppName) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16") IsNot Nothing Then
                    sAppName = "CorelDRAW.Application.16"
                End If
            End If
        ElseIf sCorelVersion.Contains("X5") Then
            ' X5, X4 and X3 are assigned without a registry check. A missing registration shows up
            ' as a CreateObject failure below.
            sAppName = "CorelDRAW.Application.15"
        ElseIf sCorelVersion.Contains("X4") Then
            sAppName = "CorelDRAW.Application.14"
        ElseIf sCorelVersion.Contains("X3") Then
            sAppName = "CorelDRAW.Application.13"
        End If

        ' End stops the whole application without any message when no ProgID was found.
        If String.IsNullOrEmpty(sAppName) Then
            End
        End If

        Dim oCorelApp As Corel.Interop.VGCore.Application
        Try
            ' On failure the message box is shown and the Sub returns, but the process keeps
            ' running.
            oCorelApp = CreateObject(sAppName)
        Catch ex As Exception
            MsgBox("Fehler bei Verbindung zu Corel VGCore: " + ex.Message)
            Exit Sub
        End Try

        ' VBA is initialized here, before GMSManager is used further down.
        oCorelApp.StartupMode = cdrAppStartupMode.cdrStartupDoNothing
        oCorelApp.InitializeVBA()

        Dim sMacroName As String
        sMacroName = ""
        Dim iParameter As Integer = 0
        Dim oParam() As Object
        ' oParam starts with one empty slot. If slot 0 is still Nothing later, the macro is run
        ' without parameters.
        ReDim oParam(0)

        Dim strText As String = ""
        Dim iTextParameter As Integer = 0
        ' The first argument always becomes the macro name, even when it is empty. Empty arguments
        ' after it are skipped.
        For Each arg In My.Application.CommandLineArgs
            If String.IsNullOrEmpty(sMacroName) Then
                sMacroName = "CutWizardDT." + arg
            ElseIf Not String.IsNullOrEmpty(arg) Then
                ' A new slot is added when slot 0 already holds a value and the argument is a number
                ' or the first word, so each number gets its own slot while all words are joined
                ' into the one text slot.
                If oParam(0) IsNot Nothing AndAlso (String.IsNullOrEmpty(strText) Or IsNumeric(arg)) Then
                    'Weiteren Eintrag
                    iParameter = oParam.Length
                    ReDim Preserve oParam(iParameter)
                End If
                ' iParameter is always the current length, so each write goes to the last slot
                ' unless it is the text slot.
                iParameter = oParam.Length
                If IsNumeric(arg) Then
                    ' IsNumeric accepts fractions, and CLng rounds them to a whole Long.
                    oParam(iParameter - 1) = CLng(arg)
                Else
                    If String.IsNullOrEmpty(strText) Then
                        strText = arg
                        iTextParameter = iParameter - 1
                    Else
                        strText = strText + " " + arg
                    End If
                    ' The text slot is rewritten with the joined string each time, so words split
                    ' by numbers still merge. For example, "red 5 line" yields {"red line", 5}.
                    oParam(iTextParameter) = strText
                End If
            End If
        Next

        ' Reached only when there are no command-line arguments at all.
        If String.IsNullOrEmpty(sMacroName) Then
            MsgBox("Internal error - no macroname found !", MsgBoxStyle.Critical, "Coreldatentransfer")
            End
        End If

        Try
            ' Without parameters, the overload that takes no argument array is used.
            If oParam(0) IsNot Nothing Then
                oCorelApp.GMSManager.RunMacro("CutWizard", sMacroName, oParam)
            Else
                oCorelApp.GMSManager.RunMacro("CutWizard", sMacroName)
            End If
        Catch ex As Exception
            ' Macro failures are only reported. OpenCorel then returns normally.
            MsgBox("Fehler bei Makroaufruf: " + ex.Message)
        End Try

    End Sub

#End Region

End Module
