''' <summary>
''' Records the start time, builds the pages through the splash's ShowWhile, then runs MainForm with
''' them.
''' </summary>
Module Program
    Sub Main()
        StartupInfo.StartTime = DateTime.Now
        Dim splash As New SplashForm()
        Dim pages As ScanPage() = Nothing
        splash.ShowWhile(Nothing, Sub() pages = SettingsPageBuilder.BuildPages(splash))
        Application.Run(New MainForm(pages))
    End Sub
End Module
