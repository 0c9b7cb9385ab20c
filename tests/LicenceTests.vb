Imports DevExpress.XtraBars
Imports Microsoft.Win32

''' <summary>
''' Each test runs during the trial unless the test moves FirstStart back.
''' </summary>
Public Class LicenceTests
    <Fact>
    Public Sub DuringTheTrialTheRegisterButtonBlinksAndBothButtonsOpenTheRefusedActivation()
        Using run As New ProgramRun()
            Dim captions As New HashSet(Of String)()
            ' Twelve samples 150 ms apart, about 1.8 s in all, must catch the caption both empty
            ' and "[1066]"; a Nothing caption counts as empty.
            For i As Integer = 1 To 12
                captions.Add(If(CStr(run.Agent.Run(Function(f) Agent.Field(Of BarItem)(f, "btnScan").Caption)), ""))
                Threading.Thread.Sleep(150)
            Next
            Assert.Contains("", captions)
            Assert.Contains("[1066]", captions)
            For Each item As String In {"diskSmartButton", "btnScan"}
                ' Each click opens the activation dialog, and OK sends a key that is refused. The
                ' refusal's OK must leave no dialog open before the next item is clicked.
                run.Agent.Click(item)
                Assert.Contains("Activation", run.Dialog())
                run.Agent.Answer("OK")
                ProgramRun.WaitFor(Function() run.Agent.DialogText().Contains("refused"), "the refusal")
                run.Agent.Answer("OK")
                ProgramRun.WaitFor(Function() run.Agent.DialogText() = "", "the dialog to close")
            Next
            ' The blinking changes the caption, not the visibility.
            Assert.Equal(BarItemVisibility.Always, run.Agent.Run(Function(f) Agent.Field(Of BarItem)(f, "btnScan").Visibility))
        End Using
    End Sub

    <Fact>
    Public Sub WhenTheTrialHasRunOutTheStartAsksToActivateAndEndsOnNoOrARefusedKey()
        Dim home As String = ProgramRun.NewHome()
        Using run As New ProgramRun(home)
            ' It sets FirstStart to 31 days ago, in yyyy-MM-dd form, which is past the 30-day
            ' trial the welcome page shows.
            run.Agent.Run(Function(f)
                              Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Security")
                                  key.SetValue("FirstStart", DateTime.Today.AddDays(-31).ToString("yyyy-MM-dd"))
                              End Using
                              Return Nothing
                          End Function)
            run.Close()
        End Using
        Using run As New ProgramRun(home)
            Assert.Contains("[1056]", run.Dialog())
            ' Answering No ends the program.
            run.Agent.Answer("No")
            ProgramRun.WaitFor(Function() run.Ended, "the end")
        End Using
        Using run As New ProgramRun(home)
            run.Dialog()
            ' Answering Yes leads to activation, and the refused key also ends the program.
            run.Agent.Answer("Yes")
            ProgramRun.WaitFor(Function() run.Agent.DialogText().Contains("Activation"), "the activation dialog")
            run.Agent.Answer("OK")
            ProgramRun.WaitFor(Function() run.Agent.DialogText().Contains("refused"), "the refusal")
            run.Agent.Answer("OK")
            ProgramRun.WaitFor(Function() run.Ended, "the end")
        End Using
    End Sub
End Class
