Imports Microsoft.Win32

''' <summary>
''' The trial and the registration state.
''' </summary>
Public NotInheritable Class StartupHelper
    Public Const TrialDays As Integer = 30
    ''' <summary>
    ''' One key under HKEY_CURRENT_USER holds FirstStart, Name and Key, so the trial and the
    ''' registration are kept per Windows user.
    ''' </summary>
    Private Const KeyPath As String = "Software\Security"
    ''' <summary>
    ''' Cached result of the last b call; it stays False until b runs, so IsRegistered, IsExpired
    ''' and LicenceState report unregistered before then.
    ''' </summary>
    Private Shared registered As Boolean
    Private Shared Event StateChanged As EventHandler

    ''' <summary>Records the date of the first start, once.</summary>
    Public Shared Sub MarkStarted(record As Boolean)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
            ' FirstStart is written only when asked and only when absent, so later starts never
            ' move the trial's beginning.
            If record AndAlso key.GetValue("FirstStart") Is Nothing Then key.SetValue("FirstStart", DateTime.Today.ToString("yyyy-MM-dd"))
        End Using
    End Sub

    Public Shared Function RemainingDays() As Integer
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
            Dim firstStart As DateTime
            ' A missing or unparsable FirstStart counts as a fresh trial with all TrialDays left.
            If Not DateTime.TryParse(CStr(key.GetValue("FirstStart", "")), firstStart) Then Return TrialDays
            ' Example: a first start 12 days ago gives 30 - 12 = 18; one 40 days ago gives -10,
            ' which is clamped to 0.
            Return Math.Max(0, TrialDays - CInt((DateTime.Today - firstStart).TotalDays))
        End Using
    End Function

    Public Shared Function IsExpired() As Boolean
        ' Both conditions must hold: a registered copy never expires, and an unregistered one
        ' expires once no days remain.
        Return RemainingDays() = 0 AndAlso Not IsRegistered()
    End Function

    Public Shared Function IsRegistered() As Boolean
        Return registered
    End Function

    Public Shared Function LicenceState() As String
        Return If(IsRegistered(), "Registered", String.Format("Trial: {0} days left", RemainingDays()))
    End Function

    ''' <summary>Reads the registration state again: the saved key counts only when the licence server accepts it.</summary>
    Public Shared Sub b(showMessage As Boolean)
        Dim name As String = "", key As String = ""
        Using licence As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
            name = CStr(licence.GetValue("Name", ""))
            key = CStr(licence.GetValue("Key", ""))
        End Using
        ' The licence server is asked only when a key is saved; with no saved key the state is
        ' unregistered.
        Dim now As Boolean = key <> "" AndAlso Licensing.LicenceServer.Activate(name, key)
        If showMessage Then MessageHelper.ShowMessage(LicenceState())
        ' StateChanged is raised only when the state flips, so repeated checks with the same
        ' outcome stay silent.
        If now <> registered Then
            registered = now
            RaiseEvent StateChanged(Nothing, EventArgs.Empty)
        End If
    End Sub

    Public Shared Sub AddStateChangedHandler(handler As EventHandler)
        AddHandler StateChanged, handler
    End Sub

    Friend Shared Sub SaveKey(name As String, key As String)
        Using licence As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
            licence.SetValue("Name", name)
            licence.SetValue("Key", key)
        End Using
        ' The new key is checked again at once, updating the cached state and raising StateChanged
        ' if it changed.
        b(False)
    End Sub
End Class

''' <summary>
''' The dialog that sends a name and a key to the licence server.
''' </summary>
Public NotInheritable Class ActivationHelper
    Public Shared Function ShowActivationDialog() As DialogResult
        Using dialog As New Form() With {.Text = "Activation", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(300, 110)}
            Dim nameBox As New TextBox() With {.Name = "name", .Location = New Point(80, 10), .Width = 200}
            Dim keyBox As New TextBox() With {.Name = "key", .Location = New Point(80, 40), .Width = 200}
            Dim ok As New Button() With {.Text = "OK", .Location = New Point(124, 75)}
            dialog.Controls.AddRange(New Control() {New Label() With {.Text = "Name", .Location = New Point(10, 13)}, nameBox,
                                                    New Label() With {.Text = "Key", .Location = New Point(10, 43)}, keyBox, ok})
            dialog.AcceptButton = ok
            AddHandler ok.Click, Sub()
                                     ' The key is saved only after the server accepts it, so a
                                     ' refused key never replaces the stored one.
                                     If Licensing.LicenceServer.Activate(nameBox.Text, keyBox.Text) Then
                                         StartupHelper.SaveKey(nameBox.Text, keyBox.Text)
                                         dialog.DialogResult = DialogResult.OK
                                     Else
                                         MessageHelper.ShowMessage("The licence server refused the key.")
                                         ' Setting DialogResult closes the modal dialog either
                                         ' way, so a refused key ends the dialog with Abort.
                                         dialog.DialogResult = DialogResult.Abort
                                     End If
                                 End Sub
            Return dialog.ShowDialog()
        End Using
    End Function
End Class
