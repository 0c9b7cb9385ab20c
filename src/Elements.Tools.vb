Imports System.Configuration
Imports System.IO
Imports System.Net
Imports Microsoft.Win32

''' <summary>A RunnableElement with a button that starts it and a line for its result.</summary>
Public MustInherit Class ButtonElement
    Inherits RunnableElement
    ''' <summary>
    ''' Created by a field initializer, so it exists before the constructor body stacks it under the
    ''' button.
    ''' </summary>
    Protected ReadOnly Output As Label = Line("")
    Protected ReadOnly Box As FlowLayoutPanel

    Protected Sub New(caption As String)
        Dim start As New Button() With {.Text = caption, .AutoSize = True}
        AddHandler start.Click, Sub() StartRun()
        ' Box holds the button and the output line; subclasses append further controls to it.
        Box = Stack(Me, start, Output)
    End Sub
End Class

''' <summary>Reads the newest version from the update address and says whether it is newer than the program's.</summary>
Public Class UpdateElement
    Inherits ButtonElement

    Public Sub New()
        MyBase.New("Check")
    End Sub

    Protected Overrides Function DoWork() As Object
        ' A relative UpdateAddress setting resolves against the program's folder, while an
        ' absolute address replaces that base.
        Dim address As New Uri(New Uri(AppDomain.CurrentDomain.BaseDirectory), ConfigurationManager.AppSettings("UpdateAddress"))
        Using client As New WebClient()
            ' The downloaded text is trimmed and parsed as a Version, so it must hold only a
            ' version such as "2.1.0".
            Return New Version(client.DownloadString(address).Trim())
        End Using
    End Function

    Protected Overrides Sub ShowResult(result As Object)
        Dim newest As Version = result
        Output.Text = String.Format("{0} / {1}: {2}", ThisProgram.Version, newest, If(newest > ThisProgram.Version, "update available", "up to date"))
    End Sub
End Class

''' <summary>Makes a shortcut to the program on the desktop.</summary>
Public Class ShortcutElement
    Inherits ButtonElement

    Public Sub New()
        MyBase.New("Create")
    End Sub

    Protected Overrides Function DoWork() As Object
        ' Uses the WScript.Shell COM object through late binding; the shortcut is named after the
        ' program and points at this assembly's file.
        Dim shell As Object = CreateObject("WScript.Shell")
        Dim link As Object = shell.CreateShortcut(Path.Combine(shell.SpecialFolders("Desktop"), ThisProgram.Name & ".lnk"))
        link.TargetPath = GetType(ShortcutElement).Assembly.Location
        link.Save()
        ' The full path of the saved shortcut becomes the result written to Output.
        Return link.FullName
    End Function

    Protected Overrides Sub ShowResult(result As Object)
        Output.Text = result
    End Sub
End Class

Public Class ShortcutElementI0
    Inherits ShortcutElement
End Class

''' <summary>Lists the installed programs and runs the uninstall command of the chosen one.</summary>
Public Class InstallerElement
    Inherits RunnableBase
    Private Const UninstallKey As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall"
    Private ReadOnly list As New ListBox() With {.Size = New Size(500, 300)}
    Private ReadOnly commands As New List(Of String)()
    Private loaded As Boolean

    Public Sub New()
        Dim uninstall As New Button() With {.Text = "Uninstall", .AutoSize = True}
        AddHandler uninstall.Click, Sub()
                                        ' Nothing happens until an entry is selected; the selected
                                        ' index also indexes commands, because both are filled in
                                        ' the same order.
                                        If list.SelectedIndex < 0 Then Return
                                        Call New ProcessLauncher(commands(list.SelectedIndex)).Launch()
                                        ' Reloads the lists after launching so they reflect the
                                        ' registry again.
                                        LoadContent()
                                    End Sub
        Stack(Me, list, uninstall)
    End Sub

    Public Overrides Function RequiresLoading() As Boolean
        Return Not loaded
    End Function

    Public Overrides Sub LoadContent()
        Dim found As New List(Of String())()
        ' Reads machine-wide and per-user uninstall entries; a root without the key is skipped.
        For Each root As RegistryKey In {Registry.LocalMachine, Registry.CurrentUser}
            Using key As RegistryKey = root.OpenSubKey(UninstallKey)
                If key Is Nothing Then Continue For
                For Each name As String In key.GetSubKeyNames()
                    Using entry As RegistryKey = key.OpenSubKey(name)
                        ' Missing values default to empty text, so entries lacking a display name
                        ' or an uninstall command are dropped.
                        Dim program As String() = {CStr(entry.GetValue("DisplayName", "")), CStr(entry.GetValue("UninstallString", ""))}
                        If program(0) <> "" AndAlso program(1) <> "" Then found.Add(program)
                    End Using
                Next
            End Using
        Next
        list.Items.Clear()
        commands.Clear()
        ' Sorted by display name; names and commands are added together, keeping the two
        ' collections aligned by index.
        For Each program As String() In found.OrderBy(Function(p) p(0))
            list.Items.Add(program(0))
            commands.Add(program(1))
        Next
        loaded = True
    End Sub
End Class

''' <summary>The cleaner: lists the files of the temporary folder with check boxes and deletes the checked ones.</summary>
Public Class CleanerElement
    Inherits ButtonElement
    Private ReadOnly files As New ListView() With {.View = View.Details, .CheckBoxes = True, .Size = New Size(600, 300)}
    ''' <summary>
    ''' ForFolder shares one store per folder, so every cleaner element sees the same set of
    ''' unchecked paths.
    ''' </summary>
    Private ReadOnly unselected As Scaners.Base.UnselectedItems = Scaners.Base.UnselectedItems.ForFolder(AppFlags.AppPath())
    ''' <summary>The folder scanned: the user's temporary folder.</summary>
    Public Property Folder As String = Path.GetTempPath()

    Public Sub New()
        MyBase.New("Scan")
        files.Columns.Add("File", 450)
        files.Columns.Add("Size", 120, HorizontalAlignment.Right)
        ' Unchecking a file records its full path as unselected and checking it again removes it,
        ' so the choice carries over to later scans.
        AddHandler files.ItemChecked, Sub(sender, e) If e.Item.Checked Then unselected.Remove(e.Item.Name) Else unselected.Add(e.Item.Name)
        Dim delete As New Button() With {.Text = "Delete", .AutoSize = True}
        AddHandler delete.Click, Sub() DeleteChecked()
        Box.Controls.AddRange({files, delete})
    End Sub

    Protected Overrides Function DoWork() As Object
        ' Lists only files directly in Folder, not those in subfolders.
        Return New DirectoryInfo(Folder).GetFiles()
    End Function

    Protected Overrides Sub ShowResult(result As Object)
        files.Items.Clear()
        For Each file As FileInfo In result
            ' Each item's Name holds the full path, which both the unselected store and
            ' DeleteChecked use; files start checked unless their path was unchecked before.
            files.Items.Add(New ListViewItem({file.Name, file.Length.ToString("N0")}) With {.Name = file.FullName, .Checked = Not unselected.Contains(file.FullName)})
        Next
    End Sub

    Private Sub DeleteChecked()
        Dim count As Integer, size As Long
        ' A file that cannot be read or deleted is reported and skipped without stopping the rest,
        ' and is not counted.
        For Each item As ListViewItem In files.CheckedItems
            Try
                size += New FileInfo(item.Name).Length
                File.Delete(item.Name)
                count += 1
            Catch ex As Exception
                ErrorReporter.ReportQuietly(ex)
            End Try
        Next
        EventJournal.Write(New JournalEntry(RunableName, JournalLevel.Information, "Deleted", String.Format("{0} files, {1:N0} bytes", count, size)))
        ' Rescans after deleting so the list shows what is left.
        StartRun()
    End Sub
End Class

Public Class ActionElementIn
    Inherits CleanerElement
End Class

Public Class ActionElementIe
    Inherits CleanerElement
End Class

Public Class ActionElementIa
    Inherits CleanerElement
End Class

Namespace Scaners.Base
    ''' <summary>The paths the user unchecked, one store per folder, kept in the folder's file unselected.txt.</summary>
    Public Class UnselectedItems
        Inherits HashSet(Of String)
        Private Shared ReadOnly stores As New Dictionary(Of String, UnselectedItems)()
        Private file As String

        ''' <summary>
        ''' Keyed by the exact path string; the first call for a path reads its unselected.txt, one
        ''' path per line, and later calls return that same instance.
        ''' </summary>
        Public Shared Function ForFolder(path As String) As UnselectedItems
            SyncLock stores
                If Not stores.ContainsKey(path) Then
                    Dim store As New UnselectedItems() With {.file = IO.Path.Combine(path, "unselected.txt")}
                    If IO.File.Exists(store.file) Then store.UnionWith(IO.File.ReadAllLines(store.file))
                    stores(path) = store
                End If
                Return stores(path)
            End SyncLock
        End Function

        ''' <summary>Saves the store to its file.</summary>
        Public Sub Save()
            IO.File.WriteAllLines(file, Me)
        End Sub
    End Class
End Namespace
