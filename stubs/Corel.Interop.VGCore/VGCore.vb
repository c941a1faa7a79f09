' Stand-in for CorelDRAW's automation server and its interop assembly Corel.Interop.VGCore: only
' what CorelDatentransfer calls. It runs no macro; RunMacro prints the call it was given.

Namespace Corel.Interop.VGCore

    Public Enum cdrAppStartupMode
        cdrStartupDoNothing
    End Enum

    Public MustInherit Class Application
        Public Property StartupMode As cdrAppStartupMode

        ''' <summary>
        ''' Does nothing in this stub, whereas CorelDRAW's InitializeVBA starts its VBA engine,
        ''' which macros need.
        ''' </summary>
        Public Sub InitializeVBA()
        End Sub

        Public ReadOnly Property GMSManager As GMSManager
            Get
                ' Each read builds a new GMSManager labelled with the subclass's ProgID, so
                ' printed calls show which server was created; CorelDRAW instead returns its own
                ' macro manager.
                Return New GMSManager(CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(ProgIdAttribute)), ProgIdAttribute).Value)
            End Get
        End Property
    End Class

    Public Class GMSManager
        Private ReadOnly sServer As String

        Public Sub New(server As String)
            sServer = server
        End Sub

        ''' <summary>Prints e.g. CorelDRAW.Application.24: CutWizard CutWizardDT.Cut(10, 20, "Hello World").</summary>
        Public Function RunMacro(ModuleName As String, MacroName As String, ParamArray Parameters() As Object) As Object
            Dim sArgs As New List(Of String)
            For Each oParam In Parameters
                sArgs.Add(If(TypeOf oParam Is String, """" + oParam + """", Convert.ToString(oParam)))
            Next
            Console.WriteLine(sServer + ": " + ModuleName + " " + MacroName + "(" + String.Join(", ", sArgs) + ")")
            ' Returns Nothing for every macro, whereas CorelDRAW's RunMacro returns what the macro
            ' returns.
            Return Nothing
        End Function
    End Class

    ' One class a ProgID that CorelDatentransfer names, so that CreateObject finds it.
    <ProgId("CorelDRAW.Application.13")> Public Class Application13 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.14")> Public Class Application14 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.15")> Public Class Application15 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16")> Public Class Application16 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.1")> Public Class Application16_1 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.2")> Public Class Application16_2 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.3")> Public Class Application16_3 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.4")> Public Class Application16_4 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.5")> Public Class Application16_5 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.16.6")> Public Class Application16_6 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17")> Public Class Application17 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.1")> Public Class Application17_1 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.2")> Public Class Application17_2 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.3")> Public Class Application17_3 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.4")> Public Class Application17_4 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.5")> Public Class Application17_5 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.17.6")> Public Class Application17_6 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.18")> Public Class Application18 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.19")> Public Class Application19 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.20")> Public Class Application20 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.21")> Public Class Application21 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.22")> Public Class Application22 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.23")> Public Class Application23 : Inherits Application : End Class
    <ProgId("CorelDRAW.Application.24")> Public Class Application24 : Inherits Application : End Class
    <ProgId("CorelDRAWPE.Application.24")> Public Class ApplicationPE24 : Inherits Application : End Class

End Namespace
