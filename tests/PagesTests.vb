Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Public Class PagesTests
    Private Shared Function Page(f As Form, index As Integer) As ScanPage
        Return DirectCast(Agent.Field(Of RibbonControl)(f, "ribbonControl1").Pages(index), ScanPage)
    End Function

    Private Shared Function Shown(f As Form) As ElementHost
        Return Agent.Field(Of Panel)(f, "panel1").Controls.OfType(Of ElementHost)().FirstOrDefault()
    End Function

    Private Shared Function OpenSecondSettingsEntry(f As Form) As Object
        Dim item As RunnerItem = Page(f, 1).Entries(1)
        Page(f, 1).MenuButtons(1).PerformClick()
        Dim pressed As IEnumerable(Of Object) = Agent.Field(Of RibbonControl)(f, "ribbonControl1").Items.Where(Function(b) b.Down).Select(Function(b) b.Tag)
        Return Shown(f) Is item.Host AndAlso item.Host.Controls.OfType(Of Label)().First().Text = "[1099][1089]" AndAlso pressed.SequenceEqual({item})
    End Function

    <Fact>
    Public Sub OpeningAnEntryShowsItsHostWithTitleAndPressesOnlyItsButton()
        Using run As New ProgramRun()
            Assert.True(CBool(run.Agent.Run(AddressOf OpenSecondSettingsEntry)))
        End Using
    End Sub

    <Fact>
    Public Sub FullVersionEntryInTheFreeEditionShowsInfoDialogInstead()
        Using run As New ProgramRun(settings:=New Dictionary(Of String, String) From {{"IsFreeEdition", "true"}})
            run.Agent.Post(Sub(f) Page(f, 1).MenuButtons(3).PerformClick())
            Assert.Contains("full version", run.Dialog())
            run.Agent.Answer("OK")
            Assert.False(CBool(run.Agent.Run(Function(f) Shown(f) Is Page(f, 1).Entries(3).Host)))
        End Using
    End Sub

    <Fact>
    Public Sub FirstOpeningOfAHostThatLoadsGoesThroughTheProgressFormOnlyOnce()
        Using run As New ProgramRun()
            run.Agent.FormsSeen()
            Assert.True(CBool(run.Agent.Run(Function(f)
                                                Dim loads As Boolean = Page(f, 3).Entries(0).Host.RequiresLoading()
                                                Page(f, 3).MenuButtons(0).PerformClick()
                                                Return loads AndAlso Not Page(f, 3).Entries(0).Host.RequiresLoading()
                                            End Function)))
            Assert.Contains("SplashForm", run.Agent.FormsSeen())
            Assert.True(CBool(run.Agent.Run(Function(f)
                                                Page(f, 3).MenuButtons(1).PerformClick()
                                                Page(f, 3).MenuButtons(0).PerformClick()
                                                Return Shown(f) Is Page(f, 3).Entries(0).Host
                                            End Function)))
            Assert.DoesNotContain("SplashForm", run.Agent.FormsSeen())
        End Using
    End Sub

    Private Shared Function ClickUpdateLink(f As Form) As Object
        Agent.Follow(Agent.Find(Of LinkLabel)(Shown(f).GetElements()(0))(1))
        Return Agent.Field(Of RibbonControl)(f, "ribbonControl1").SelectedPage Is Page(f, 1) AndAlso Shown(f) Is Page(f, 1).Entries(3).Host
    End Function

    <Fact>
    Public Sub WelcomeLinkOpensUpdateAndStartsItsRunWhichTheTaskbarAndTheClosingQuestionShow()
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim server As New Net.HttpListener()
        server.Prefixes.Add("http://127.0.0.1:" & port & "/")
        server.Start()
        Using run As New ProgramRun(settings:=New Dictionary(Of String, String) From {{"UpdateAddress", "http://127.0.0.1:" & port & "/"}})
            Assert.True(CBool(run.Agent.Run(AddressOf ClickUpdateLink)))
            Dim state As Func(Of Form, Object) = Function(f) Taskbar.TaskbarList.GetProgressState(f.Handle)
            Assert.Equal(TaskbarProgressState.Indeterminate, CType(run.Agent.Run(state), TaskbarProgressState))
            run.Agent.Post(Sub(f) f.Close())
            Assert.Contains("UpdateElement", run.Dialog())
            run.Agent.Answer("No")
            Using response As Net.HttpListenerResponse = server.GetContext().Response
                response.OutputStream.Write({57, 46, 57}, 0, 3)
            End Using
            ProgramRun.WaitFor(Function() CInt(run.Agent.Run(state)) = TaskbarProgressState.NoProgress, "the run to stop")
            Assert.False(run.Ended)
        End Using
    End Sub
End Class
