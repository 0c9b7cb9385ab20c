Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

Public Class SettingsTests
    Private Shared Function Start(home As String, Optional fresh As Boolean = True) As ProgramRun
        If fresh Then Registry.CurrentUser.DeleteSubKeyTree(Setting.KeyPath, False)
        Dim run As New ProgramRun(home)
        Dim quiet As Integer = 0
        Do While quiet < 20
            Thread.Sleep(100)
            quiet += 1
            If run.Agent.DialogText() <> "" Then run.Agent.Answer(If(run.Agent.HasButton("OK"), "OK", "No")) : quiet = 0
        Loop
        Return run
    End Function

    Private Shared Function All(control As Control) As IEnumerable(Of Control)
        Return {control}.Concat(control.Controls.Cast(Of Control)().SelectMany(Function(c) All(c)))
    End Function

    Private Shared Function Find(Of T As Control)(form As Form, owner As String, text As String) As T
        Return Agent.Field(Of ScanPage())(form, "scanPages").SelectMany(Function(p) p.Entries).SelectMany(Function(i) i.Host.GetElements()).
            SelectMany(Function(e) All(e)).OfType(Of T)().First(Function(c) (text = "" OrElse c.Text = text) AndAlso (owner = "" OrElse c.Parent.Controls(0).Text = owner))
    End Function

    Private Shared Function ChangeAll(form As Form) As Object
        Find(Of CheckBox)(form, "", "TweakEs").Checked = True
        Find(Of ComboBox)(form, "SelecterE3", "").SelectedItem = 2
        Find(Of RadioButton)(form, "SelectTweakGa", "2").Checked = True
        Return Nothing
    End Function

    Private Shared Function Shown(form As Form) As Object
        Return String.Join(" ", Find(Of CheckBox)(form, "", "TweakEs").Checked, Find(Of ComboBox)(form, "SelecterE3", "").SelectedItem,
                           Find(Of RadioButton)(form, "SelectTweakGa", "2").Checked)
    End Function

    Private Shared Function Stored(form As Form) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(Setting.KeyPath)
            Return String.Join(" ", {"TweakEs", "SelecterE3", "SelectTweakGa"}.Select(Function(name) key.GetValue(name)))
        End Using
    End Function

    Private Shared Sub Undo(form As Form)
        Agent.Field(Of DevExpress.XtraBars.BarButtonItem)(form, "btHideSelected").PerformClick()
    End Sub

    Private Shared Sub AnswerDialog(run As ProgramRun, answer As String)
        run.Dialog()
        run.Agent.Answer(answer)
        ProgramRun.WaitFor(Function() run.Agent.DialogText() = "", "the dialog to close")
    End Sub

    <Fact>
    Public Sub ChangedSettingsAreStoredAndShownAfterRestart()
        Dim home As String = ProgramRun.NewHome()
        Using run As ProgramRun = Start(home)
            run.Agent.Run(AddressOf ChangeAll)
            Assert.Equal("1 2 2", run.Agent.Run(AddressOf Stored))
            run.Close("Yes")
        End Using
        Using run As ProgramRun = Start(home, False)
            Assert.Equal("True 2 True", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    <Fact>
    Public Sub UndoRestoresTheValuesFromBeforeTheChanges()
        Using run As ProgramRun = Start(Nothing)
            run.Agent.Run(AddressOf ChangeAll)
            run.Agent.Post(AddressOf Undo)
            AnswerDialog(run, "Yes")
            Assert.Equal("0 0 0", run.Agent.Run(AddressOf Stored))
            Assert.Equal("False 0 False", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithChangesCancelKeepsTheWindowAndNoRevertsThem()
        Dim home As String = ProgramRun.NewHome()
        Using run As ProgramRun = Start(home)
            run.Agent.Run(AddressOf ChangeAll)
            run.Agent.Post(Sub(form) form.Close())
            Assert.Contains("Cancel", run.Dialog())
            AnswerDialog(run, "Cancel")
            Thread.Sleep(500)
            Assert.False(run.Ended)
            run.Close("No")
        End Using
        Using run As ProgramRun = Start(home, False)
            Assert.Equal("False 0 False", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    Private Shared Function ToggleBack(form As Form) As Object
        Dim box As CheckBox = Find(Of CheckBox)(form, "", "TweakEs")
        box.Checked = True
        box.Checked = False
        Return ChangeTracker.HasChanges()
    End Function

    <Fact>
    Public Sub SettingChangedBackToItsValueIsNoChange()
        Using run As ProgramRun = Start(Nothing)
            Assert.False(CBool(run.Agent.Run(AddressOf ToggleBack)))
        End Using
    End Sub

    Private Shared Sub ClickLink(form As Form)
        Dim link As LinkLabel = Find(Of LinkLabel)(form, "", "[1114]")
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    <Fact>
    Public Sub SupportLinkThatCannotOpenIsReported()
        Using run As ProgramRun = Start(Nothing)
            run.Agent.Post(AddressOf ClickLink)
            AnswerDialog(run, "OK")
            Assert.False(run.Ended)
            Assert.True(run.Agent.IsReady())
        End Using
    End Sub
End Class
