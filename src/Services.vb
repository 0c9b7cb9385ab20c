Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The program's state: named values, kept in a file in the program's data folder and read at first use.
''' </summary>
Public NotInheritable Class AppStateManager
    ''' <summary>
    ''' Nothing until the first Load; GetValue and SetValue call Load lazily, and Save does nothing
    ''' while it is still Nothing.
    ''' </summary>
    Private Shared values As Hashtable

    Private Shared ReadOnly Property FilePath As String
        Get
            ' AppPath creates the data folder if needed, so the file's folder exists whenever this
            ' path is used.
            Return Path.Combine(AppFlags.AppPath(), "state.bin")
        End Get
    End Property

    ''' <summary>Reads the saved state again.</summary>
    Public Shared Sub Load()
        ' The table is reset first, so a missing file or a failed read leaves an empty state
        ' rather than the previous one.
        values = New Hashtable()
        If Not File.Exists(FilePath) Then Return
        Try
            Using stream As FileStream = File.OpenRead(FilePath)
                values = DirectCast(New BinaryFormatter().Deserialize(stream), Hashtable)
            End Using
        Catch ex As Exception
            ' Any read or cast error is only logged; the empty table made above stays in use.
            ErrorReporter.ReportQuietly(ex)
        End Try
    End Sub

    ''' <summary>The value saved under the name, or the default where there is none of that type.</summary>
    Public Shared Function GetValue(Of T)(name As String, defaultValue As T) As T
        If values Is Nothing Then Load()
        Dim value As Object = values(name)
        ' A stored value of another type counts as absent: GetValue(Of Color) on a value saved as
        ' a String returns the default.
        Return If(TypeOf value Is T, DirectCast(value, T), defaultValue)
    End Function

    Public Shared Sub SetValue(Of T)(name As String, value As T)
        If values Is Nothing Then Load()
        ' Changes stay in memory until Save is called.
        values(name) = value
    End Sub

    Public Shared Sub Save()
        If values Is Nothing Then Return
        ' File.Create replaces the whole file, so the saved state is exactly the in-memory table.
        Using stream As FileStream = File.Create(FilePath)
            Call New BinaryFormatter().Serialize(stream, values)
        End Using
    End Sub
End Class

''' <summary>
''' The program's folders and settings.
''' </summary>
Public NotInheritable Class AppFlags
    Public Shared Function AppPath() As String
        ' CreateDirectory returns the existing folder or makes it, so each path built on AppPath
        ' can be written without a separate check.
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Security")).FullName
    End Function

    ''' <summary>The dashboard's file.</summary>
    Public Shared Function ConfigPath() As String
        Return Path.Combine(AppPath(), "dashboard.txt")
    End Function

    Public Shared ReadOnly Property PanelColor As Color
        Get
            Return AppStateManager.GetValue(Of Color)("PanelColor", SystemColors.GradientActiveCaption)
        End Get
    End Property

    Public Shared ReadOnly Property IsFreeEdition As Boolean
        Get
            ' Setting lowers the text, so True or TRUE in the configuration also turns this on;
            ' any other text or a missing entry means off.
            Return Setting("IsFreeEdition") = "true"
        End Get
    End Property

    ''' <summary>Whether the registration state is read again once the settings page is built.</summary>
    Public Shared ReadOnly Property q As Boolean
        Get
            Return Setting("RecheckRegistration") = "true"
        End Get
    End Property

    Public Shared Function Setting(name As String) As String
        Return If(ConfigurationManager.AppSettings(name), "").ToLowerInvariant()
    End Function
End Class

Public NotInheritable Class StringDecoder
    ''' <summary>The product's hidden strings are not decoded here: the text comes back as it is.</summary>
    Public Shared Function Decode(text As String, key As Integer) As String
        Return text
    End Function
End Class

Public NotInheritable Class StartupInfo
    Public Shared StartTime As DateTime
End Class

Public NotInheritable Class Bootstrap
    ''' <summary>Loads the saved state and the chosen language before the pages are built.</summary>
    Public Shared Sub LoadState()
        ' Load rereads the file even when the state was read before, so the language read next
        ' reflects what is saved now.
        AppStateManager.Load()
        Localizator.SG.Load(AppStateManager.GetValue(Of String)("Language", ""))
    End Sub
End Class

''' <summary>
''' Shows errors and keeps them in the error log.
''' </summary>
Public NotInheritable Class ErrorReporter
    Public Shared ReadOnly Property LogPath As String
        Get
            Return Path.Combine(AppFlags.AppPath(), "errors.log")
        End Get
    End Property

    Public Shared Sub Report(ex As Exception)
        ' Same as Report with no context: the message box shows just the exception's message.
        Report("", ex)
    End Sub

    Public Shared Sub ReportAction(ex As Exception)
        Report("", ex)
    End Sub

    Public Shared Sub Report(context As String, ex As Exception)
        ' The error is logged before the blocking message box, so it is recorded even while the
        ' box stays open.
        ReportQuietly(ex, context)
        ' Trim drops the leading space when the context is empty: context "" and message "Access
        ' denied" show "Access denied".
        MessageBox.Show(Trim(context & " " & ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Sub ReportQuietly(ex As Exception, Optional context As String = "")
        ' Any failure to write the log, such as a locked file, is swallowed, so reporting never
        ' throws from here.
        Try
            ' Each line holds the sortable time (format s), the context, and the exception's full
            ' text with its stack trace.
            File.AppendAllText(LogPath, String.Format("{0:s} {1} {2}{3}", DateTime.Now, context, ex, Environment.NewLine))
        Catch
        End Try
    End Sub
End Class

Public NotInheritable Class MessageHelper
    Public Shared Sub ShowInfo(text As String)
        MessageBox.Show(text, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowMessage(text As String)
        MessageBox.Show(text)
    End Sub

    Public Shared Function Ask(text As String) As DialogResult
        Return AskChoice(text, MessageBoxButtons.YesNo)
    End Function

    Public Shared Function AskChoice(text As String, buttons As MessageBoxButtons) As DialogResult
        Return MessageBox.Show(text, "", buttons, MessageBoxIcon.Question)
    End Function
End Class

''' <summary>
''' Starts a command line's program with its arguments and waits for it to end; a failure is reported.
''' </summary>
Public Class ProcessLauncher
    Private ReadOnly commandLine As String

    Public Sub New(commandLine As String)
        Me.commandLine = commandLine
    End Sub

    Public Sub Launch()
        Try
            Dim line As String = commandLine.Trim()
            Dim program As String, arguments As String = ""
            ' A leading quote marks a program path that may contain spaces: "my tool.exe" -v gives
            ' program my tool.exe and arguments -v after trimming.
            If line.StartsWith("""") Then
                ' With no closing quote IndexOf returns -1, Substring throws, and the error is
                ' reported by the handler below.
                program = line.Substring(1, line.IndexOf(""""c, 1) - 1)
                arguments = line.Substring(program.Length + 2)
            Else
                ' Splits at the first space only: shutdown.exe /s gives program shutdown.exe and
                ' arguments /s.
                Dim parts As String() = line.Split(New Char() {" "c}, 2)
                program = parts(0)
                If parts.Length > 1 Then arguments = parts(1)
            End If
            ' Without shell execution the program is started directly; WaitForExit then blocks the
            ' calling thread until it ends.
            Using process As Process = Process.Start(New ProcessStartInfo(program, arguments.Trim()) With {.UseShellExecute = False})
                process.WaitForExit()
            End Using
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub
End Class

Public NotInheritable Class PowerHelper
    Public Enum PowerAction
        Shutdown
        LogOff
        Restart
    End Enum

    ''' <summary>Asks Windows to shut down, log off or restart.</summary>
    Public Shared Sub Execute(action As PowerAction)
        ' Indexed by the enum's value, so the order must match PowerAction: Shutdown 0 is /s,
        ' LogOff 1 is /l, Restart 2 is /r.
        Dim flags As String() = {"/s", "/l", "/r"}
        Call New ProcessLauncher("shutdown.exe " & flags(action)).Launch()
    End Sub
End Class

Public NotInheritable Class ImageStore
    ''' <summary>The named image; the art is missing, so each is a blank placeholder.</summary>
    Public Shared Function GetImage(name As String) As Image
        ' Each call returns a new bitmap, so every caller owns its own image.
        Return New Bitmap(32, 32)
    End Function
End Class

Public Enum JournalLevel
    Information
    Warning
    [Error]
End Enum

Public Class JournalEntry
    Public ReadOnly Property Time As DateTime
    Public ReadOnly Property Source As String
    Public ReadOnly Property Level As JournalLevel
    Public ReadOnly Property Title As String
    Public ReadOnly Property Text As String

    Public Sub New(source As String, level As JournalLevel, title As String, text As String)
        Me.New(DateTime.Now, source, level, title, text)
    End Sub

    Public Sub New(time As DateTime, source As String, level As JournalLevel, title As String, text As String)
        Me.Time = time
        Me.Source = source
        Me.Level = level
        Me.Title = title
        Me.Text = text
    End Sub

    Public Overrides Function ToString() As String
        ' Fields are tab-separated in the order LoadData expects; the level is written by its enum
        ' name and the time in sortable s format.
        Return String.Join(vbTab, Time.ToString("s"), Source, Level, Title, Text)
    End Function
End Class

''' <summary>
''' Hands the program's events to the dashboard.
''' </summary>
Public NotInheritable Class EventJournal
    Private Shared panel As MainPanel

    Public Shared Sub Attach(panel As MainPanel)
        EventJournal.panel = panel
    End Sub

    Public Shared Sub Write(entry As JournalEntry)
        ' Entries written before Attach are dropped, not queued.
        If panel IsNot Nothing Then panel.AddEntry(entry)
    End Sub

    Public Shared Sub Clear()
        If panel IsNot Nothing Then panel.Clear()
    End Sub
End Class

''' <summary>
''' The dashboard: a line for each entry of the EventJournal.
''' </summary>
Public Class MainPanel
    Inherits UserControl
    ''' <summary>
    ''' Shows one formatted line per entry, in step with the entries list.
    ''' </summary>
    Private ReadOnly list As New ListBox() With {.Dock = DockStyle.Fill, .IntegralHeight = False, .ForeColor = SystemColors.WindowText}
    Private ReadOnly entries As New List(Of JournalEntry)()
    Private Event CountChanged As EventHandler

    Public Sub New()
        Controls.Add(list)
    End Sub

    Public Function GetItemCount() As Integer
        Return entries.Count
    End Function

    Public Sub AddCountChangedHandler(handler As EventHandler)
        AddHandler CountChanged, handler
    End Sub

    Public Sub AddEntry(entry As JournalEntry)
        If InvokeRequired Then
            ' Calls from other threads are re-run on the control's UI thread and wait there, since
            ' the list box may only be changed on that thread.
            Invoke(New Action(Of JournalEntry)(AddressOf AddEntry), entry)
            Return
        End If
        entries.Add(entry)
        list.Items.Add(String.Format("{0:g}  {1}  {2}: {3}  {4}", entry.Time, entry.Level, entry.Source, entry.Title, entry.Text))
        ' Raised after both the entries and the list are updated, so handlers see the new
        ' GetItemCount.
        RaiseEvent CountChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub Clear()
        entries.Clear()
        list.Items.Clear()
        RaiseEvent CountChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub LoadData(path As String)
        If Not File.Exists(path) Then Return
        ' Entries are appended to the current ones, so loading the same file twice shows each line
        ' twice.
        For Each line As String In File.ReadAllLines(path)
            Dim fields As String() = line.Split(ControlChars.Tab)
            ' Only lines with exactly five tab fields are read, so a line whose Title or Text
            ' holds a tab is skipped; an unparsable date or level throws out of LoadData, keeping
            ' the entries added so far.
            If fields.Length = 5 Then AddEntry(New JournalEntry(DateTime.Parse(fields(0)), fields(1), CType([Enum].Parse(GetType(JournalLevel), fields(2)), JournalLevel), fields(3), fields(4)))
        Next
    End Sub

    Public Sub SaveData(path As String)
        File.WriteAllLines(path, entries.Select(Function(entry) entry.ToString()))
    End Sub

    Public Sub EnsureCreated()
        CreateControl()
    End Sub
End Class

''' <summary>
''' A dialog with a text and an OK button.
''' </summary>
Public Class WarningDialog
    Inherits Form

    Public Sub New(text As String)
        Dim message As New Label() With {.Text = text, .Dock = DockStyle.Fill, .Padding = New Padding(10)}
        ' The button's DialogResult closes the dialog with OK when clicked, or when Enter triggers
        ' it as AcceptButton.
        Dim ok As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(message)
        Controls.Add(ok)
        AcceptButton = ok
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 140)
    End Sub
End Class

''' <summary>
''' Says that an entry is in the full version only.
''' </summary>
Public Class InfoDialog
    Inherits WarningDialog

    Public Sub New(title As String)
        ' Example: the title Scan gives "Scan: available in the full version only."
        MyBase.New(title & ": " & "available in the full version only.")
        Text = title
    End Sub
End Class

''' <summary>
''' The program's name, version and copyright, and its licence state.
''' </summary>
Public Class AboutForm
    Inherits WarningDialog

    Public Sub New()
        ' Describe is Shared because the argument to MyBase.New cannot use the instance before the
        ' base constructor runs.
        MyBase.New(Describe())
    End Sub

    Private Shared Function Describe() As String
        Dim copyright As AssemblyCopyrightAttribute = GetType(AboutForm).Assembly.GetCustomAttribute(Of AssemblyCopyrightAttribute)()
        Return String.Format("{0} {1}{2}{3}{2}{4}", ThisProgram.Name, ThisProgram.Version, Environment.NewLine,
                             If(copyright Is Nothing, "", copyright.Copyright), StartupHelper.LicenceState())
    End Function
End Class
