''' <summary>
''' Reads the CorelVersion setting from the application config, then calls OpenCorel.
''' </summary>
Module Program
    Public Sub Main()
        sCorelVersion = System.Configuration.ConfigurationManager.AppSettings("CorelVersion")
        OpenCorel()
    End Sub
End Module
