''' <summary>
''' Starts the built CorelDatentransfer.exe under Mono, as a user does, in a folder of its own with
''' its own config and a temporary Mono registry holding the given keys; the CorelDRAW stand-in
''' prints each macro it runs.
''' </summary>
Public Class OpenCorelTests

    ''' <summary>
    ''' Builds a throwaway copy of the program in a random temp folder, runs it once, and returns
    ''' its trimmed standard output and exit code; every test goes through here, so each run sees
    ''' only its own config and registry keys.
    ''' </summary>
    Private Shared Function Run(sVersion As String, asKeys As String(), ParamArray asArgs As String()) As (Output As String, ExitCode As Integer)
        Dim sDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(sDir)
        For Each sKey In asKeys
            ' Each key becomes an empty folder under registry/ClassesRoot, which Mono's file-based
            ' registry reads as a key with no values, so only whether the key exists is under
            ' test.
            Directory.CreateDirectory(Path.Combine(sDir, "registry", "ClassesRoot", sKey.ToLowerInvariant()))
        Next
        Dim sBase = AppDomain.CurrentDomain.BaseDirectory
        For Each sFile In {"CorelDatentransfer.exe", "Corel.Interop.VGCore.dll"}
            File.Copy(Path.Combine(sBase, sFile), Path.Combine(sDir, sFile))
        Next
        ' The file is named after the executable so ConfigurationManager reads it as the app
        ' config; sVersion becomes the CorelVersion setting.
        File.WriteAllText(Path.Combine(sDir, "CorelDatentransfer.exe.config"),
            "<configuration><appSettings><add key=""CorelVersion"" value=""" + sVersion + """ /></appSettings></configuration>")

        ' Arguments are joined with single spaces, so each test word reaches the program as a
        ' separate argument.
        Dim oStart As New ProcessStartInfo("mono", """" + Path.Combine(sDir, "CorelDatentransfer.exe") + """ " + String.Join(" ", asArgs)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        oStart.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(sDir, "registry")
        Using oProcess = Process.Start(oStart)
            ' Output is read to the end before waiting, so a full stdout pipe cannot block the
            ' child while the test waits on it.
            Dim sOutput = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Directory.Delete(sDir, True)
            ' Trim drops the newline that Console.WriteLine adds, so tests compare the bare line.
            Return (sOutput.Trim(), oProcess.ExitCode)
        End Using
    End Function

    <Fact>
    Public Sub NumbersAreParametersOfTheirOwnAndWordsOneText()
        ' Numeric words each become a parameter of their own, printed unquoted, and the remaining
        ' words join with a space into one quoted text.
        Dim oResult = Run("CorelDRAW Graphics Suite 2023", {"CorelDRAW.Application.24"}, "Cut", "10", "20", "Hello", "World")
        Assert.Equal("CorelDRAW.Application.24: CutWizard CutWizardDT.Cut(10, 20, ""Hello World"")", oResult.Output)
        Assert.Equal(0, oResult.ExitCode)
        ' The text takes the place of its first word: "Hello" comes before 10, so "Hello World"
        ' becomes the first parameter, ahead of 10 and 20.
        Assert.Equal("CorelDRAW.Application.24: CutWizard CutWizardDT.Cut(""Hello World"", 10, 20)",
                     Run("CorelDRAW Graphics Suite 2023", {"CorelDRAW.Application.24"}, "Cut", "Hello", "10", "World", "20").Output)
    End Sub

    <Fact>
    Public Sub MacroNameAloneRunsWithoutParameters()
        ' With only a macro name, the macro runs with an empty parameter list.
        Assert.Equal("CorelDRAW.Application.24: CutWizard CutWizardDT.Refresh()",
                     Run("CorelDRAW Graphics Suite 2023", {"CorelDRAW.Application.24"}, "Refresh").Output)
    End Sub

    ''' <summary>
    ''' In the 2021 case, .23 is chosen although .24 is also registered. In the PE case, the PE
    ''' server wins over the regular one. For X7, 17.5 is preferred to 17. For X5, .15 is reached
    ''' even with no keys registered.
    ''' </summary>
    <Theory>
    <InlineData("CorelDRAW Graphics Suite 2021", "CorelDRAW.Application.23 CorelDRAW.Application.24", "CorelDRAW.Application.23")>
    <InlineData("CorelDRAW Graphics Suite PE 2023", "CorelDRAWPE.Application.24 CorelDRAW.Application.24", "CorelDRAWPE.Application.24")>
    <InlineData("CorelDRAW X7", "CorelDRAW.Application.17.5 CorelDRAW.Application.17", "CorelDRAW.Application.17.5")>
    <InlineData("CorelDRAW X5", "", "CorelDRAW.Application.15")>
    Public Sub ServerFollowsConfiguredVersionAndRegistry(sVersion As String, sKeys As String, sExpectedServer As String)
        Assert.Equal(sExpectedServer + ": CutWizard CutWizardDT.Refresh()",
                     Run(sVersion, sKeys.Split({" "c}, StringSplitOptions.RemoveEmptyEntries), "Refresh").Output)
    End Sub

    <Fact>
    Public Sub UnregisteredVersionEndsWithoutMacro()
        ' Version 2021 needs .23, but only .24 is registered, so nothing is printed and the exit
        ' code is still 0.
        Dim oResult = Run("CorelDRAW Graphics Suite 2021", {"CorelDRAW.Application.24"}, "Refresh")
        Assert.Equal("", oResult.Output)
        Assert.Equal(0, oResult.ExitCode)
    End Sub

End Class
