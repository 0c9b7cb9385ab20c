Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Checks that three settings changed through their controls are written under Setting.KeyPath in
''' the current user's registry, shown again after a restart, undone by the revert button, and kept
''' or dropped by the answer given when closing. The helpers take the Form and are passed to
''' Agent.Run or Agent.Post so they work on the form's thread. ChangeAll sets one check box, one
''' combo box and one radio button; Shown reads the same controls and Stored reads the same names
''' from the registry, each as one space-joined string the tests compare. AnswerDialog answers a
''' dialog and waits until none is shown.
''' </summary>
Public Class SettingsTests
    Private Shared Function Find(Of T As Control)(form As Form, owner As String, text As String) As T
        ' An empty owner or text matches any; owner is compared with the text of the parent's
        ' first control, so Find(Of ComboBox)(form, "SelecterE3", "") takes the first combo box
        ' grouped under that text. First throws when nothing matches.
        Return Agent.Elements(form).SelectMany(Function(e) Agent.Find(Of T)(e)).First(Function(c) (text = "" OrElse c.Text = text) AndAlso (owner = "" OrElse c.Parent.Controls(0).Text = owner))
    End Function

    Private Shared Function ChangeAll(form As Form) As Object
        Find(Of CheckBox)(form, "", "TweakEs").Checked = True
        ' SelectedItem is set to the integer 2, which is what Shown then prints.
        Find(Of ComboBox)(form, "SelecterE3", "").SelectedItem = 2
        Find(Of RadioButton)(form, "SelectTweakGa", "2").Checked = True
        Return Nothing
    End Function

    Private Shared Function Shown(form As Form) As Object
        ' Booleans join as True or False, so the untouched controls read "False 0 False".
        Return String.Join(" ", Find(Of CheckBox)(form, "", "TweakEs").Checked, Find(Of ComboBox)(form, "SelecterE3", "").SelectedItem,
                           Find(Of RadioButton)(form, "SelectTweakGa", "2").Checked)
    End Function

    Private Shared Function Stored(form As Form) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(Setting.KeyPath)
            ' The check box is stored as 1 and the radio "2" as 2, which gives "1 2 2" after
            ' ChangeAll.
            Return String.Join(" ", {"TweakEs", "SelecterE3", "SelectTweakGa"}.Select(Function(name) key.GetValue(name)))
        End Using
    End Function

    Private Shared Sub Undo(form As Form)
        Agent.Field(Of DevExpress.XtraBars.BarButtonItem)(form, "btRevertChanges").PerformClick()
    End Sub

    Private Shared Sub AnswerDialog(run As ProgramRun, answer As String)
        run.Dialog()
        run.Agent.Answer(answer)
        ' Waiting for the dialog to go keeps the next step from acting while it is still open.
        ProgramRun.WaitFor(Function() run.Agent.DialogText() = "", "the dialog to close")
    End Sub

    <Fact>
    Public Sub ChangedSettingsAreStoredAndShownAfterRestart()
        Dim home As String
        Using run As New ProgramRun()
            home = run.Home
            run.Agent.Run(AddressOf ChangeAll)
            Assert.Equal("1 2 2", run.Agent.Run(AddressOf Stored))
            ' Yes at the closing prompt keeps the changes for the next start.
            run.Close("Yes")
        End Using
        Using run As New ProgramRun(home)
            Assert.Equal("True 2 True", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    <Fact>
    Public Sub UndoRestoresTheValuesFromBeforeTheChanges()
        Using run As New ProgramRun()
            run.Agent.Run(AddressOf ChangeAll)
            ' Posted because the revert asks for confirmation, which AnswerDialog then gives.
            run.Agent.Post(AddressOf Undo)
            AnswerDialog(run, "Yes")
            ' Polled because the restored values may reach the registry after the dialog has
            ' closed.
            ProgramRun.WaitFor(Function() CStr(run.Agent.Run(AddressOf Stored)) = "0 0 0", "the values from before the changes")
            Assert.Equal("False 0 False", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithChangesCancelKeepsTheWindowAndNoRevertsThem()
        Dim home As String
        Using run As New ProgramRun()
            home = run.Home
            run.Agent.Run(AddressOf ChangeAll)
            run.Agent.Post(Sub(form) form.Close())
            Assert.Contains("Cancel", run.Dialog())
            AnswerDialog(run, "Cancel")
            ' Gives the program time to end, so the next check would catch a Cancel that still
            ' closed the window.
            Thread.Sleep(500)
            Assert.False(run.Ended)
            ' No at the closing prompt drops the changes, so the next start shows "False 0 False".
            run.Close("No")
        End Using
        Using run As New ProgramRun(home)
            Assert.Equal("False 0 False", run.Agent.Run(AddressOf Shown))
        End Using
    End Sub

    Private Shared Sub ClickLink(form As Form)
        ' Follows the link whose text is [1114], which must fail to open and be reported.
        Agent.Follow(Find(Of LinkLabel)(form, "", "[1114]"))
    End Sub

    <Fact>
    Public Sub SupportLinkThatCannotOpenIsReported()
        Using run As New ProgramRun()
            run.Agent.Post(AddressOf ClickLink)
            Assert.Contains("Cannot start process because a file name has not been provided.", run.Dialog())
            ' The stack trace must pass through SupportLink.Open, tying the error to the link.
            Assert.Matches("InvalidOperationException: Cannot start process(.|\n)*at SupportLink.Open ", run.ErrorLog())
            AnswerDialog(run, "OK")
            Assert.True(run.Agent.IsReady())
        End Using
    End Sub
End Class
