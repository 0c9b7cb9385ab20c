Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking

''' <summary>
''' Drives the whole program through a ProgramRun, whose Agent reads form fields, runs or posts code
''' on the form, clicks items and answers dialogs, while Dialog and ErrorLog return what the program
''' showed and logged. Each test starts a run, acts, then waits on run.Ended or another condition
''' with ProgramRun.WaitFor before asserting. Persistence checks give a second run the Home folder
''' of the first, so the second start reads what the first left. Power-menu calls are caught by a
''' shell script named shutdown.exe placed first on PATH, which writes its arguments to a file.
''' </summary>
Public Class ProgramTests
    <Fact>
    Public Sub StartShowsTheSplashThenTheMainWindowWithSixPagesAndClosesWithTheTrialWarningWithoutError()
        Using run As New ProgramRun()
            Assert.Contains("SplashForm", run.Agent.FormsSeen())
            Assert.Equal(6, CInt(run.Agent.Run(Function(f) Agent.Field(Of Ribbon.RibbonControl)(f, "ribbonControl1").Pages.Count)))
            ' Close is posted rather than run, so the test thread stays free to read and answer
            ' the dialog that closing raises.
            run.Agent.Post(Sub(f) f.Close())
            Assert.Contains("[1058]", run.Dialog())
            run.Agent.Answer("OK")
            ProgramRun.WaitFor(Function() run.Ended, "the end")
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Theory>
    <InlineData("btnExit", "")>
    <InlineData("btnRestart", "/r")>
    Public Sub PowerMenuAsksWindowsAndClosesWithoutThePrompt(item As String, flag As String)
        Using run As New ProgramRun()
            Dim bin As String = Directory.CreateDirectory(Path.Combine(run.Home, "bin")).FullName
            ' The script writes its arguments to bin/asked, so restart leaves "/r" there and exit
            ' leaves a blank line that Trim turns into "".
            File.WriteAllText(Path.Combine(bin, "shutdown.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & bin & "/asked""" & vbLf)
            Process.Start("chmod", "+x " & bin & "/shutdown.exe").WaitForExit()
            ' Prepending bin makes this script the shutdown found before any system one; the
            ' shebang and chmod need a Unix-like host.
            Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
            ' Confirms the item is a link of the power menu before clicking it, so a click on some
            ' other item with that name cannot pass.
            Assert.Contains(item, CStr(run.Agent.Run(Function(f) String.Join(" ", Agent.Field(Of BarSubItem)(f, "btnPowerMenu").LinksPersistInfo.Select(Function(l) l.Item.Name)))))
            run.Agent.Click(item)
            ' Unlike a plain close, the run must end without any dialog being answered.
            ProgramRun.WaitFor(Function() run.Ended, "the end")
            Assert.Equal(flag, If(File.Exists(bin & "/asked"), File.ReadAllText(bin & "/asked").Trim(), ""))
            ' A second start in the same Home must still reach the ordinary close with [1058], so
            ' the power-menu exit left nothing that changes the next start.
            Using again As New ProgramRun(run.Home)
                again.Agent.Post(Sub(f) f.Close())
                Assert.Contains("[1058]", again.Dialog())
                again.Agent.Answer("OK")
                ProgramRun.WaitFor(Function() again.Ended, "the end")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub HiddenCommandReportsItsLaunchErrorAndTheProgramGoesOn()
        Using run As New ProgramRun()
            run.Agent.FormsSeen()
            run.Agent.Click("btRunCommand")
            run.Dialog()
            ' The first dialog asks before running the command; Yes lets the launch happen and
            ' fail.
            run.Agent.Answer("Yes")
            ' The error dialog is read only once the log has content, so both describe the same
            ' failure.
            ProgramRun.WaitFor(Function() run.ErrorLog() <> "", "the error log")
            Assert.Contains("Cannot start process because a file name has not been provided.", run.Dialog())
            ' (.|\n)* lets the match cross the stack-trace lines and requires a frame in
            ' ProcessLauncher.Launch.
            Assert.Matches("InvalidOperationException: Cannot start process(.|\n)*at ProcessLauncher.Launch ", run.ErrorLog())
            run.Agent.Answer("OK")
            ' After the error is acknowledged, a second message with [1062] follows the command.
            ProgramRun.WaitFor(Function() run.Agent.DialogText().Contains("[1062]"), "the message after the command")
            run.Agent.Answer("OK")
            Assert.Contains("SplashForm", run.Agent.FormsSeen())
            Assert.True(run.Agent.IsReady())
        End Using
    End Sub

    <Fact>
    Public Sub DashboardCaptionFollowsTheCountOfEntries()
        Using run As New ProgramRun()
            ' Read through Agent.Run so the caption is taken on the form's thread each time.
            Dim caption As Func(Of Form, Object) = Function(f) Agent.Field(Of DockPanel)(f, "dockPanel1").Text
            ' With no entries the caption reads [1047]; one Write gives [1048] and a second gives
            ' [1049].
            Assert.Equal("[1047]", run.Agent.Run(caption))
            run.Agent.Run(Function(f) Write())
            Assert.Equal("[1048]", run.Agent.Run(caption))
            run.Agent.Run(Function(f) Write())
            Assert.Equal("[1049]", run.Agent.Run(caption))
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing so it fits the Func(Of Form, Object) that Agent.Run takes.
    ''' </summary>
    Private Shared Function Write() As Object
        EventJournal.Write(New JournalEntry("test", JournalLevel.Warning, "title", "text"))
        Return Nothing
    End Function

    <Fact>
    Public Sub ClosingKeepsTheDashboardsEntriesForTheNextStart()
        Dim home As String = ProgramRun.NewHome()
        Using run As New ProgramRun(home)
            run.Agent.Run(Function(f) Write())
            ' Close here takes no answer, unlike the settings tests that pass one.
            run.Close()
        End Using
        Using run As New ProgramRun(home)
            ' The one entry written before closing must be counted by the dashboard of the next
            ' start.
            Assert.Equal(1, run.Agent.Run(Function(f) Agent.Field(Of MainPanel)(f, "dashboardDockResult").GetItemCount()))
        End Using
    End Sub
End Class
