Imports Microsoft.Win32

''' <summary>A setting kept as a DWORD value named after its class under the program's key in HKEY_CURRENT_USER; its caption is its class name.</summary>
Public MustInherit Class Setting
    ''' <summary>
    ''' A sub key of StartupHelper's key; every Setting's value lives here as one DWORD named after
    ''' its class.
    ''' </summary>
    Public Const KeyPath As String = "Software\Security\Settings"
    ''' <summary>
    ''' Choices(0) is the value reported while nothing is stored.
    ''' </summary>
    Public ReadOnly Choices As Integer()
    Public Event ValueChanged As EventHandler

    Protected Sub New(choices As Integer())
        Me.Choices = choices
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

    ''' <summary>The stored value, or the first choice while none is stored; setting it raises ValueChanged.</summary>
    Public Property Value As Integer
        Get
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
                ' Reads the registry on every access; for SelecterE3 with no stored value this
                ' returns 0.
                Return CInt(key.GetValue(Name, Choices(0)))
            End Using
        End Get
        Set(value As Integer)
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath)
                key.SetValue(Name, value, RegistryValueKind.DWord)
            End Using
            ' Raised on every write, even of an unchanged value; the controls built by
            ' ControlFactory listen to it to follow changes made elsewhere, such as RevertChanges.
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>The user's change of the value, made through the ChangeTracker.</summary>
    Public Sub Change(value As Integer)
        ' The comparison ends the loop between a control and its setting: ticking a check box
        ' calls Change(1), the write raises ValueChanged, the handler sets Checked to True again,
        ' nothing changes, and no second Change follows.
        If value <> Me.Value Then ChangeTracker.Change(Me, value)
    End Sub
End Class

''' <summary>An on/off setting, shown as a check box.</summary>
Public MustInherit Class Tweak
    Inherits Setting
    Protected Sub New()
        ' Choices 0 and 1, so a tweak with no stored value reads as off.
        MyBase.New({0, 1})
    End Sub
End Class

''' <summary>A setting with a short list of numeric choices, shown as its caption and a combo box.</summary>
Public MustInherit Class Selecter
    Inherits Setting
    Protected Sub New(ParamArray choices As Integer())
        MyBase.New(choices)
    End Sub
End Class

''' <summary>A setting with several choices, shown as radio buttons.</summary>
Public MustInherit Class SelectTweak
    Inherits Setting
    Protected Sub New(ParamArray choices As Integer())
        MyBase.New(choices)
    End Sub
End Class

''' <summary>Remembers each changed setting's value from before its first change, so that the changes can be undone.</summary>
Public NotInheritable Class ChangeTracker
    ''' <summary>
    ''' Keyed by Name, the class name, so all instances of one setting class share one entry; the
    ''' tuple keeps the instance used for reverting and the original value.
    ''' </summary>
    Private Shared ReadOnly originals As New Dictionary(Of String, Tuple(Of Setting, Integer))()

    ''' <summary>Writes the setting's new value, remembering the one before its first change.</summary>
    Public Shared Sub Change(setting As Setting, value As Integer)
        ' Only the first change records the original: with value 0, changing to 2 and then to 1
        ' keeps 0 as the value to revert to.
        If Not originals.ContainsKey(setting.Name) Then originals(setting.Name) = Tuple.Create(setting, setting.Value)
        Apply(setting, value)
    End Sub

    Private Shared Sub Apply(setting As Setting, value As Integer)
        setting.Value = value
        ' Every write here, reverts included, is journaled with the setting's name as source and
        ' the new value as text.
        EventJournal.Write(New JournalEntry(setting.Name, JournalLevel.Information, StringDecoder.Decode("", 3), CStr(value)))
    End Sub

    Public Shared Function HasChanges() As Boolean
        ' Compares current values, so a setting changed and then set back, such as 0 to 2 to 0,
        ' does not count.
        Return originals.Values.Any(Function(o) o.Item1.Value <> o.Item2)
    End Function

    ''' <summary>Writes back each changed setting's value from before its changes, then forgets the changes.</summary>
    Public Shared Sub RevertChanges()
        ' Enumerates a copy of the values, so an entry added by a ValueChanged handler during the
        ' loop cannot disturb it.
        For Each original As Tuple(Of Setting, Integer) In originals.Values.ToArray()
            ' Only settings that differ are written; Apply is used directly, so reverting records
            ' no new originals.
            If original.Item1.Value <> original.Item2 Then Apply(original.Item1, original.Item2)
        Next
        ' After reverting, the originals are forgotten and the next change starts a new record.
        ClearChanges()
    End Sub

    Public Shared Sub ClearChanges()
        ' Forgetting without reverting makes the current values the new baseline for HasChanges.
        originals.Clear()
    End Sub
End Class

''' <summary>A button that starts its program through ProcessLauncher.</summary>
Public MustInherit Class Launcher
    Private ReadOnly commandLine As String

    Protected Sub New(commandLine As String)
        ' Handed unchanged to ProcessLauncher, which splits it into program and arguments.
        Me.commandLine = commandLine
    End Sub

    Public Sub Launch()
        ' Blocks until the started program exits, so a launcher button's click does not return
        ' before then.
        Call New ProcessLauncher(commandLine).Launch()
    End Sub
End Class

''' <summary>A web link: its title and the address it opens.</summary>
Public Class SupportLink
    Public ReadOnly Title, Address As String

    Public Sub New(title As String, address As String)
        Me.Title = title
        Me.Address = address
    End Sub

    ''' <summary>Opens the address; a failure is reported.</summary>
    Public Sub Open()
        Try
            ' Any exception from starting the address is reported and Open returns normally.
            Process.Start(Address)
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub
End Class

''' <summary>The lists of web links of the tools page.</summary>
Public Module SupportLinks
    Public Function a() As SupportLink()
        ' Each list is built from its own ids, in the order given.
        Return Links(1114, 1115)
    End Function

    Public Function b() As SupportLink()
        Return Links(1116, 1117)
    End Function

    Public Function c() As SupportLink()
        ' The only list here with three links.
        Return Links(1118, 1119, 1120)
    End Function

    Public Function d() As SupportLink()
        Return Links(1121, 1122)
    End Function

    Public Function e() As SupportLink()
        Return Links(1123, 1124)
    End Function

    Private Function Links(ParamArray ids As Integer()) As SupportLink()
        ' For each id the title is what Localizator.SG.Tr returns for Decode's text and the id,
        ' and the address uses key id Mod 7; for id 1118 the keys are 1118 Mod 9 = 2 and 1118 Mod
        ' 7 = 5.
        Return ids.Select(Function(id) New SupportLink(Localizator.SG.Tr(StringDecoder.Decode("", id Mod 9), id), StringDecoder.Decode("", id Mod 7))).ToArray()
    End Function
End Module

''' <summary>Makes the controls of the settings, launchers and link lists, kept in step with their values.</summary>
Public Module ControlFactory
    Public Function a(tweak As Tweak) As Control
        ' Any nonzero stored value shows as checked.
        Dim box As New CheckBox() With {.Text = tweak.Name, .AutoSize = True, .Checked = tweak.Value <> 0}
        ' Two-way binding: a click changes the setting, and a change of the setting, such as a
        ' revert, updates the box.
        AddHandler box.CheckedChanged, Sub() tweak.Change(If(box.Checked, 1, 0))
        AddHandler tweak.ValueChanged, Sub() box.Checked = tweak.Value <> 0
        Return box
    End Function

    Public Function a(selecter As Selecter, width As Integer) As Control
        Dim combo As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = width}
        combo.Items.AddRange(selecter.Choices.Cast(Of Object)().ToArray())
        ' Selected before the handler is attached, so building the control calls no Change; a
        ' stored value outside Choices leaves nothing selected.
        combo.SelectedItem = selecter.Value
        AddHandler combo.SelectedIndexChanged, Sub() selecter.Change(CInt(combo.SelectedItem))
        AddHandler selecter.ValueChanged, Sub() combo.SelectedItem = selecter.Value
        ' The caption sits to the left of the combo box in one row.
        Return Row(FlowDirection.LeftToRight, Caption(selecter), combo)
    End Function

    Public Function a(choice As SelectTweak) As Control
        ' Starts the row with the caption; the radio buttons follow, one per choice, and being in
        ' one container they exclude each other.
        Dim list As FlowLayoutPanel = Row(FlowDirection.LeftToRight, Caption(choice))
        For Each value As Integer In choice.Choices
            ' Checked is set in the initializer, before any handler exists, so building the row
            ' calls no Change.
            Dim radio As New RadioButton() With {.Text = CStr(value), .AutoSize = True, .Checked = value = choice.Value}
            ' Unchecking a radio also raises CheckedChanged, so only the newly checked one calls
            ' Change.
            AddHandler radio.CheckedChanged, Sub() If radio.Checked Then choice.Change(value)
            ' Each radio follows the stored value; checking the matching one raises
            ' CheckedChanged, whose Change call does nothing because the value is already stored.
            AddHandler choice.ValueChanged, Sub() radio.Checked = value = choice.Value
            list.Controls.Add(radio)
        Next
        Return list
    End Function

    Public Function a(launcher As Launcher, width As Integer) As Control
        ' Captioned with the launcher's class name, as settings are.
        Dim button As New Button() With {.Text = launcher.GetType().Name, .Width = width}
        AddHandler button.Click, Sub() launcher.Launch()
        Return button
    End Function

    Public Function a(links As SupportLink()) As Control
        ' Links are stacked top to bottom, one LinkLabel per link, in the array's order.
        Return Row(FlowDirection.TopDown, links.Select(Function(link)
                                                            Dim label As New LinkLabel() With {.Text = link.Title, .AutoSize = True}
                                                            AddHandler label.LinkClicked, Sub() link.Open()
                                                            Return label
                                                        End Function).ToArray())
    End Function

    Private Function Caption(setting As Setting) As Label
        ' In a FlowLayoutPanel, Dock Fill stretches the label to the row's height, and MiddleLeft
        ' centres its text beside the taller control.
        Return New Label() With {.Text = setting.Name, .AutoSize = True, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    End Function

    Private Function Row(direction As FlowDirection, ParamArray controls As Control()) As FlowLayoutPanel
        ' WrapContents False keeps every control on one line or column, and AutoSize makes the
        ' panel fit them.
        Dim panel As New FlowLayoutPanel() With {.FlowDirection = direction, .AutoSize = True, .WrapContents = False}
        panel.Controls.AddRange(controls)
        Return panel
    End Function
End Module

Public Class LauncherE5
    Inherits Launcher
    Public Sub New()
        ' Its command line is whatever StringDecoder.Decode returns for key 5.
        MyBase.New(StringDecoder.Decode("", 5))
    End Sub
End Class
Public Class SelectTweakGa
    Inherits SelectTweak
    Public Sub New()
        ' Three radio choices 0, 1 and 2; with nothing stored it reads as 0 under the value name
        ' SelectTweakGa.
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelectTweakGb
    Inherits SelectTweak
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelectTweakGc
    Inherits SelectTweak
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterE3
    Inherits Selecter
    Public Sub New()
        ' Shown as a combo box with 0, 1 and 2; as with every setting here, the first choice is
        ' its default.
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterEr
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterEx
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterEy
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterGe
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterGf
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
Public Class SelecterGg
    Inherits Selecter
    Public Sub New()
        MyBase.New(0, 1, 2)
    End Sub
End Class
''' <summary>
''' A tweak class needs no body: its name is both the registry value name and the caption, so
''' renaming one leaves its stored value behind.
''' </summary>
Public Class TweakD0 : Inherits Tweak : End Class
Public Class TweakD1 : Inherits Tweak : End Class
Public Class TweakD2 : Inherits Tweak : End Class
Public Class TweakD3 : Inherits Tweak : End Class
Public Class TweakD4 : Inherits Tweak : End Class
Public Class TweakD5 : Inherits Tweak : End Class
Public Class TweakD6 : Inherits Tweak : End Class
Public Class TweakD7 : Inherits Tweak : End Class
Public Class TweakD8 : Inherits Tweak : End Class
Public Class TweakD9 : Inherits Tweak : End Class
Public Class TweakDa : Inherits Tweak : End Class
Public Class TweakDb : Inherits Tweak : End Class
Public Class TweakDc : Inherits Tweak : End Class
Public Class TweakDd : Inherits Tweak : End Class
Public Class TweakDe : Inherits Tweak : End Class
Public Class TweakDj : Inherits Tweak : End Class
Public Class TweakDk : Inherits Tweak : End Class
Public Class TweakDl : Inherits Tweak : End Class
Public Class TweakDm : Inherits Tweak : End Class
Public Class TweakDn : Inherits Tweak : End Class
Public Class TweakDo : Inherits Tweak : End Class
Public Class TweakDp : Inherits Tweak : End Class
Public Class TweakDq : Inherits Tweak : End Class
Public Class TweakDr : Inherits Tweak : End Class
Public Class TweakDt : Inherits Tweak : End Class
Public Class TweakE0 : Inherits Tweak : End Class
Public Class TweakE1 : Inherits Tweak : End Class
Public Class TweakE2 : Inherits Tweak : End Class
Public Class TweakE4 : Inherits Tweak : End Class
Public Class TweakE6 : Inherits Tweak : End Class
Public Class TweakE7 : Inherits Tweak : End Class
Public Class TweakE8 : Inherits Tweak : End Class
Public Class TweakE9 : Inherits Tweak : End Class
Public Class TweakEa : Inherits Tweak : End Class
Public Class TweakEb : Inherits Tweak : End Class
Public Class TweakEc : Inherits Tweak : End Class
Public Class TweakEd : Inherits Tweak : End Class
Public Class TweakEe : Inherits Tweak : End Class
Public Class TweakEf : Inherits Tweak : End Class
Public Class TweakEg : Inherits Tweak : End Class
Public Class TweakEi : Inherits Tweak : End Class
Public Class TweakEj : Inherits Tweak : End Class
Public Class TweakEk : Inherits Tweak : End Class
Public Class TweakEl : Inherits Tweak : End Class
Public Class TweakEm : Inherits Tweak : End Class
Public Class TweakEn : Inherits Tweak : End Class
Public Class TweakEo : Inherits Tweak : End Class
Public Class TweakEp : Inherits Tweak : End Class
Public Class TweakEq : Inherits Tweak : End Class
Public Class TweakEs : Inherits Tweak : End Class
Public Class TweakEt : Inherits Tweak : End Class
Public Class TweakEu : Inherits Tweak : End Class
Public Class TweakEv : Inherits Tweak : End Class
Public Class TweakEw : Inherits Tweak : End Class
Public Class TweakEz : Inherits Tweak : End Class
Public Class TweakF0 : Inherits Tweak : End Class
Public Class TweakF1 : Inherits Tweak : End Class
Public Class TweakF7 : Inherits Tweak : End Class
Public Class TweakF8 : Inherits Tweak : End Class
Public Class TweakF9 : Inherits Tweak : End Class
Public Class TweakFb : Inherits Tweak : End Class
Public Class TweakFc : Inherits Tweak : End Class
Public Class TweakFd : Inherits Tweak : End Class
Public Class TweakFe : Inherits Tweak : End Class
Public Class TweakFf : Inherits Tweak : End Class
Public Class TweakFg : Inherits Tweak : End Class
Public Class TweakFh : Inherits Tweak : End Class
Public Class TweakFi : Inherits Tweak : End Class
Public Class TweakFj : Inherits Tweak : End Class
Public Class TweakFk : Inherits Tweak : End Class
Public Class TweakFl : Inherits Tweak : End Class
Public Class TweakFm : Inherits Tweak : End Class
Public Class TweakFn : Inherits Tweak : End Class
Public Class TweakFo : Inherits Tweak : End Class
Public Class TweakFp : Inherits Tweak : End Class
Public Class TweakFq : Inherits Tweak : End Class
Public Class TweakFr : Inherits Tweak : End Class
Public Class TweakFs : Inherits Tweak : End Class
Public Class TweakFt : Inherits Tweak : End Class
Public Class TweakFu : Inherits Tweak : End Class
Public Class TweakFv : Inherits Tweak : End Class
Public Class TweakFw : Inherits Tweak : End Class
Public Class TweakFx : Inherits Tweak : End Class
Public Class TweakFy : Inherits Tweak : End Class
Public Class TweakFz : Inherits Tweak : End Class
Public Class TweakGd : Inherits Tweak : End Class
Public Class TweakGh : Inherits Tweak : End Class
Public Class TweakGi : Inherits Tweak : End Class
Public Class TweakGj : Inherits Tweak : End Class
Public Class TweakGk : Inherits Tweak : End Class
Public Class TweakGl : Inherits Tweak : End Class
''' <summary>
''' Names omit the namespace, so two setting classes with the same name in different namespaces
''' would share one registry value and one ChangeTracker entry.
''' </summary>
Public Class TweakGm : Inherits Tweak : End Class
