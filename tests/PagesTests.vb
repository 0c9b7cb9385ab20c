Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Public Class PagesTests
    Private Shared Function OpenSecondSettingsEntry(f As Form) As Object
        ' The entry is taken before the click so its host can be compared afterwards.
        Dim item As RunnerItem = Agent.Page(f, 1).Entries(1)
        Agent.Page(f, 1).MenuButtons(1).PerformClick()
        ' These are the tags of the ribbon items shown as pressed; the opened entry must be the
        ' only one.
        Dim pressed As IEnumerable(Of Object) = Agent.Field(Of RibbonControl)(f, "ribbonControl1").Items.Where(Function(b) b.Down).Select(Function(b) b.Tag)
        ' The host's first label joins two bracketed ids as its title.
        Return Agent.Shown(f) Is item.Host AndAlso item.Host.Controls.OfType(Of Label)().First().Text = "[1099][1089]" AndAlso pressed.SequenceEqual({item})
    End Function

    <Fact>
    Public Sub OpeningAnEntryShowsItsHostWithTitleAndPressesOnlyItsButton()
        Using run As New ProgramRun()
            Assert.True(CBool(run.Agent.Run(AddressOf OpenSecondSettingsEntry)))
        End Using
    End Sub

    <Fact>
    Public Sub FullVersionEntryInTheFreeEditionShowsInfoDialogInstead()
        Using run As New ProgramRun(setting:="IsFreeEdition=true")
            ' The step is posted because the info dialog is modal and would hold Run until it is
            ' answered.
            run.Agent.Post(Sub(f) Agent.Page(f, 1).MenuButtons(3).PerformClick())
            Assert.Contains("full version", run.Dialog())
            run.Agent.Answer("OK")
            ' After OK, the entry's host must not have replaced what was shown.
            Assert.False(CBool(run.Agent.Run(Function(f) Agent.Shown(f) Is Agent.Page(f, 1).Entries(3).Host)))
        End Using
    End Sub

    Private Shared Function OpenLoading(f As Form) As Object
        ' The result is True only if the host needed loading before its first opening and no
        ' longer does after it.
        Dim loads As Boolean = Agent.Page(f, 3).Entries(0).Host.RequiresLoading()
        Agent.Page(f, 3).MenuButtons(0).PerformClick()
        Return loads AndAlso Not Agent.Page(f, 3).Entries(0).Host.RequiresLoading()
    End Function

    Private Shared Function OpenAgain(f As Form) As Object
        ' It opens another entry first so that entry 0's host is shown anew.
        Agent.Page(f, 3).MenuButtons(1).PerformClick()
        Agent.Page(f, 3).MenuButtons(0).PerformClick()
        Return Agent.Shown(f) Is Agent.Page(f, 3).Entries(0).Host
    End Function

    <Fact>
    Public Sub FirstOpeningOfAHostThatLoadsGoesThroughTheProgressFormOnlyOnce()
        Using run As New ProgramRun()
            ' This empties the form names gathered since the start, so that only forms shown by
            ' the next steps count.
            run.Agent.FormsSeen()
            Assert.True(CBool(run.Agent.Run(AddressOf OpenLoading)))
            Assert.Contains("SplashForm", run.Agent.FormsSeen())
            Assert.True(CBool(run.Agent.Run(AddressOf OpenAgain)))
            ' The second opening must not show SplashForm again.
            Assert.DoesNotContain("SplashForm", run.Agent.FormsSeen())
        End Using
    End Sub

    Private Shared Function ClickUpdateLink(f As Form) As Object
        ' The step follows link 1 of the first element in the shown host.
        Agent.Follow(Agent.Find(Of LinkLabel)(Agent.Shown(f).GetElements()(0))(1))
        Return Agent.Field(Of RibbonControl)(f, "ribbonControl1").SelectedPage Is Agent.Page(f, 1) AndAlso Agent.Shown(f) Is Agent.Page(f, 1).Entries(3).Host
    End Function

    <Fact>
    Public Sub WelcomeLinkOpensUpdateAndStartsItsRunWhichTheTaskbarAndTheClosingQuestionShow()
        ' The port is a random one from 20000 to 39999 on loopback, and UpdateAddress points the
        ' update element at it.
        Dim port As Integer = New Random().Next(20000, 40000)
        Using server As New Net.HttpListener()
            server.Prefixes.Add("http://127.0.0.1:" & port & "/")
            server.Start()
            Using run As New ProgramRun(setting:="UpdateAddress=http://127.0.0.1:" & port & "/")
                Assert.True(CBool(run.Agent.Run(AddressOf ClickUpdateLink)))
                Dim state As Func(Of Form, Object) = Function(f) Taskbar.TaskbarList.GetProgressState(f.Handle)
                ' While its request waits, the update run shows indeterminate progress on the
                ' taskbar.
                Assert.Equal(TaskbarProgressState.Indeterminate, CType(run.Agent.Run(state), TaskbarProgressState))
                run.Agent.Post(Sub(f) f.Close())
                ' Closing asks about the running UpdateElement, and No keeps the program open.
                Assert.Contains("UpdateElement", run.Dialog())
                run.Agent.Answer("No")
                ' This accepts the request that the update run sent, waiting up to 30 seconds for
                ' it.
                Dim request As Task(Of Net.HttpListenerContext) = server.GetContextAsync()
                Assert.True(request.Wait(30000), "waited for the update request")
                Using response As Net.HttpListenerResponse = request.Result.Response
                    ' Writing the body and closing the response ends the run, which clears the
                    ' taskbar progress.
                    response.OutputStream.Write({57, 46, 57}, 0, 3)
                End Using
                ProgramRun.WaitFor(Function() CInt(run.Agent.Run(state)) = TaskbarProgressState.NoProgress, "the run to stop")
                ' The program must still be running after the refused close and the finished
                ' update.
                Assert.False(run.Ended)
            End Using
        End Using
    End Sub
End Class
