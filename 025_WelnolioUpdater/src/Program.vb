Imports System.IO
Imports System.Web.Script.Serialization
Imports WelnolioUpdater.Models
Imports WelnolioUpdater.Services

''' <summary>
''' Entry point: reads appsettings.json beside the executable, runs the update and sets the exit
''' code (0 when up to date, updated or cancelled; 1 when the update failed).
''' </summary>
Module Program

    Sub Main()
        Dim settingsPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "appsettings.json")
        Dim settings = New JavaScriptSerializer().Deserialize(Of AppSettings)(File.ReadAllText(settingsPath))
        ConsoleUI.PrintBanner()
        Environment.ExitCode = If(New UpdaterService(settings).RunAsync().GetAwaiter().GetResult(), 0, 1)
    End Sub

End Module
