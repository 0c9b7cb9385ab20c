Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>Lays out the elements' controls.</summary>
Friend Module ElementLayout
    ''' <summary>
    ''' The program's assembly name, whose Name and Version serve as the program name and version
    ''' across the elements.
    ''' </summary>
    Public ReadOnly ThisProgram As AssemblyName = GetType(ElementLayout).Assembly.GetName()

    ''' <summary>Adds the controls to the owner, one under another.</summary>
    Public Function Stack(owner As Control, ParamArray items As Control()) As FlowLayoutPanel
        ' Top-down without wrapping keeps the items in one column however tall it gets; the panel
        ' is returned so more controls can be added.
        Dim box As New FlowLayoutPanel() With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        box.Controls.AddRange(items)
        owner.Controls.Add(box)
        Return box
    End Function

    Public Function Line(text As String) As Label
        Return New Label() With {.Text = text, .AutoSize = True}
    End Function

    Public Function Choice(items As IEnumerable(Of String), current As String, chosen As Action(Of String)) As ComboBox
        Dim list As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
        list.Items.AddRange(items.ToArray())
        ' Selecting before the handler is attached keeps the initial value from calling chosen; a
        ' current value absent from items leaves nothing selected.
        list.SelectedItem = current
        AddHandler list.SelectedIndexChanged, Sub() chosen(CStr(list.SelectedItem))
        Return list
    End Function
End Module

''' <summary>The start page: the program's name, version and licence state, and links to some entries.</summary>
Public Class WelcomeElement
    Inherits RunnableBase

    Public Sub New()
        Dim state As Label = Line(StartupHelper.LicenceState())
        ' Keeps the label in step when the licence state changes later.
        StartupHelper.AddStateChangedHandler(Sub() state.Text = StartupHelper.LicenceState())
        Dim box As FlowLayoutPanel = Stack(Me, Line(ThisProgram.Name & " " & ThisProgram.Version.ToString()), state)
        For Each target As KeyValuePair(Of Type, Integer) In New Dictionary(Of Type, Integer) From {{GetType(ThemeElement), 1090}, {GetType(UpdateElement), 1092}, {GetType(ShortcutElement), 1096}}
            ' Localized text by id with an empty fallback, so a missing translation shows as the
            ' id in brackets.
            Dim link As New LinkLabel() With {.Text = Localizator.SG.Tr("", target.Value), .AutoSize = True}
            ' Each link captures its own target type, since target is declared anew in each pass
            ' of the loop.
            AddHandler link.LinkClicked, Sub() DockLayoutHelper.Navigate(target.Key)
            box.Controls.Add(link)
        Next
    End Sub
End Class

''' <summary>Whether the program starts with the user's session (its value under the Run key).</summary>
Public Class InstallElement
    Inherits RunnableBase
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Public Sub New()
        Dim box As New CheckBox() With {.Text = "Start at logon", .AutoSize = True}
        ' CreateSubKey opens the Run key, creating it if needed; the box starts checked when a
        ' value named after the program exists.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RunKey)
            box.Checked = key.GetValue(ThisProgram.Name) IsNot Nothing
        End Using
        ' Attached after the initial state is set, so loading the box does not write the registry
        ' back.
        AddHandler box.CheckedChanged, Sub()
                                           Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RunKey)
                                               ' The path is quoted so a folder with spaces is read
                                               ' as one command; passing False to DeleteValue means
                                               ' a missing value does not throw.
                                               If box.Checked Then key.SetValue(ThisProgram.Name, """" & GetType(InstallElement).Assembly.Location & """") Else key.DeleteValue(ThisProgram.Name, False)
                                           End Using
                                       End Sub
        Stack(Me, box)
    End Sub
End Class

''' <summary>The choice of the language file; it takes effect at the next start.</summary>
Public Class LanguageElement
    Inherits RunnableBase

    Public Sub New()
        ' The empty first entry stands for no language file, in which case SG.Tr falls back to the
        ' given text or the id in brackets.
        Dim names As IEnumerable(Of String) = {""}
        If Directory.Exists(Localizator.SG.Folder) Then names = names.Concat(Directory.GetFiles(Localizator.SG.Folder, "*.lng").Select(AddressOf Path.GetFileNameWithoutExtension))
        Stack(Me, Choice(names, AppStateManager.GetValue(Of String)("Language", ""), Sub(name)
                                                                                        AppStateManager.SetValue(Of String)("Language", name)
                                                                                        ' The choice is stored and saved at once.
                                                                                        AppStateManager.Save()
                                                                                    End Sub))
    End Sub
End Class

''' <summary>The choice of the main panel's colour.</summary>
Public Class ThemeElement
    Inherits RunnableBase

    Public Sub New()
        Dim colours As String() = {SystemColors.GradientActiveCaption.Name, "LightSteelBlue", "Lavender", "Honeydew", "Beige", "MistyRose", "Gainsboro", "White"}
        ' Declared before Choice so the handler's lambda can refer to the box it belongs to.
        Dim list As ComboBox = Nothing
        list = Choice(colours, AppFlags.PanelColor.Name, Sub(name)
                                                             ' The box takes the chosen colour itself, and that
                                                             ' colour is stored as PanelColor.
                                                             list.BackColor = Color.FromName(name)
                                                             AppStateManager.SetValue(Of Color)("PanelColor", list.BackColor)
                                                             AppStateManager.Save()
                                                         End Sub)
        ' Shows the stored colour at start, since the initial selection does not fire the handler.
        list.BackColor = AppFlags.PanelColor
        Stack(Me, list)
    End Sub
End Class

''' <summary>Clears the program's own history: the dashboard's entries and the error log.</summary>
Public Class PrivacyElement
    Inherits RunnableBase

    Public Sub New()
        Dim clear As New Button() With {.Text = "Clear", .AutoSize = True}
        AddHandler clear.Click, Sub()
                                    EventJournal.Clear()
                                    ' File.Delete does nothing when the log file does not exist.
                                    File.Delete(ErrorReporter.LogPath)
                                End Sub
        Stack(Me, clear)
    End Sub
End Class

''' <summary>A line with the computer's name, the operating system and the user.</summary>
Public Class HeaderElement
    Inherits Label

    Public Sub New()
        AutoSize = True
        ' Machine name, operating system version and user, separated by three spaces.
        Text = String.Join("   ", Environment.MachineName, Environment.OSVersion.VersionString, Environment.UserName)
    End Sub
End Class

Namespace Localizator
    ''' <summary>The current language's texts by id, read from a file of lines "id=text" in the language folder.</summary>
    Public NotInheritable Class SG
        Private Shared texts As New Dictionary(Of Integer, String)()

        Public Shared ReadOnly Property Folder As String
            Get
                Return Path.Combine(AppFlags.AppPath(), "Languages")
            End Get
        End Property

        Public Shared Sub Load(language As String)
            ' A fresh dictionary is set before any checks, so an empty or missing language leaves
            ' no texts from an earlier Load.
            texts = New Dictionary(Of Integer, String)()
            Dim file As String = Path.Combine(Folder, language & ".lng")
            If language = "" OrElse Not IO.File.Exists(file) Then Return
            For Each entry As String In IO.File.ReadAllLines(file)
                ' Splitting into at most two parts keeps "=" inside the text: "12=a=b" gives id 12
                ' and text "a=b". Lines without a numeric id are ignored, and a later line with
                ' the same id replaces an earlier one.
                Dim parts As String() = entry.Split(New Char() {"="c}, 2)
                Dim id As Integer
                If parts.Length = 2 AndAlso Integer.TryParse(parts(0), id) Then texts(id) = parts(1)
            Next
        End Sub

        ''' <summary>The current language's text for id; else text; else "[id]".</summary>
        Public Shared Function Tr(text As String, id As Integer) As String
            Dim translated As String = Nothing
            If texts.TryGetValue(id, translated) Then Return translated
            ' Tr("", 7) with no entry 7 returns "[7]".
            Return If(text <> "", text, "[" & id & "]")
        End Function
    End Class
End Namespace
