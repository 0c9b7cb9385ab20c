Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Starts the built program through its Sub Main in an application domain and a home of its own.</summary>
Public NotInheritable Class ProgramRun
    Implements IDisposable
    Public ReadOnly Home As String
    Public ReadOnly Agent As Agent
    Private ReadOnly thread As Thread

    ''' <summary>A new home with its own user folders, without the program's registry key, whose files don't follow HOME.</summary>
    Public Shared Function NewHome() As String
        Dim key As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "registry", "CurrentUser", "software", "security")
        If Directory.Exists(key) Then Directory.Delete(key, True)
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "security-test-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>Starts the program and waits for its main window; setting is "key=value" of App.config's appSettings.</summary>
    Public Sub New(Optional home As String = Nothing, Optional setting As String = "")
        Me.Home = If(home, NewHome())
        Environment.SetEnvironmentVariable("HOME", Me.Home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Me.Home, "config"))
        Environment.SetEnvironmentVariable("TMPDIR", Directory.CreateDirectory(Path.Combine(Me.Home, "tmp")).FullName)
        If Environment.GetEnvironmentVariable("SMART_DISK_FOLDER") Is Nothing Then
            Environment.SetEnvironmentVariable("SMART_DISK_FOLDER", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/disks")))
        End If
        Dim exe As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(Agent).Assembly.CodeBase).LocalPath), "Security.exe")
        Dim config As XDocument = XDocument.Load(exe & ".config")
        Dim pair As String() = setting.Split({"="c}, 2)
        If pair.Length = 2 Then config.Descendants("add").First(Function(e) e.Attribute("key").Value = pair(0)).SetAttributeValue("value", pair(1))
        Dim configPath As String = Path.Combine(Me.Home, "app.config")
        config.Save(configPath)
        Dim setup As New AppDomainSetup() With {.ApplicationBase = Path.GetDirectoryName(exe), .ConfigurationFile = configPath}
        Dim domain As AppDomain = AppDomain.CreateDomain("program", Nothing, setup)
        Agent = DirectCast(domain.CreateInstanceAndUnwrap(GetType(Agent).Assembly.FullName, GetType(Agent).FullName), Agent)
        Dim failure As Exception = Nothing
        thread = New Thread(Sub()
                                Try
                                    domain.ExecuteAssembly(exe)
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        WaitFor(Function() Not thread.IsAlive OrElse Agent.IsReady(), "the main window")
        If failure IsNot Nothing Then Throw New InvalidOperationException("the program stopped", failure)
    End Sub

    ''' <summary>Waits until the condition holds, failing the test after 30 seconds.</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean), what As String)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("waited for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>The program's error log, or "" while there is none.</summary>
    Public Function ErrorLog() As String
        Dim log As String = Path.Combine(Home, "config", "Security", "errors.log")
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    ''' <summary>Waits for a dialog and gives back its texts.</summary>
    Public Function Dialog() As String
        WaitFor(Function() Agent.DialogText() <> "", "a dialog")
        Return Agent.DialogText()
    End Function

    ''' <summary>True once the program has ended.</summary>
    Public ReadOnly Property Ended As Boolean
        Get
            Return Not thread.IsAlive
        End Get
    End Property

    ''' <summary>Closes the main window once no dialog is open, answering each question, and fails unless the program ends.</summary>
    Public Sub Close(Optional answer As String = "No")
        WaitFor(AddressOf Agent.Idle, "no dialog before closing")
        Agent.Post(Sub(form) form.Close())
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        Do Until Ended
            If DateTime.Now > deadline Then Throw New TimeoutException("the program did not end on closing")
            If Agent.DialogText() <> "" Then Agent.Answer(If(Agent.HasButton(answer), answer, "OK"))
            Thread.Sleep(200)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Ended Then Close()
    End Sub
End Class

''' <summary>Lives in the program's application domain: finds its forms and runs steps on its UI thread.</summary>
Public Class Agent
    Inherits MarshalByRefObject

    Private ReadOnly seen As New HashSet(Of String)()

    ''' <summary>Notes the name of each form that shows, from the start on.</summary>
    Public Sub New()
        Dim watcher As New Thread(Sub()
                                      Do
                                          Dim names As String() = OpenForms().Where(Function(f) f.Visible).Select(Function(f) f.GetType().Name).ToArray()
                                          SyncLock seen
                                              seen.UnionWith(names)
                                          End SyncLock
                                          Thread.Sleep(2)
                                      Loop
                                  End Sub) With {.IsBackground = True}
        watcher.Start()
    End Sub

    ''' <summary>The names of the forms that have shown since the last call.</summary>
    Public Function FormsSeen() As String()
        SyncLock seen
            FormsSeen = seen.ToArray()
            seen.Clear()
        End SyncLock
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>The open forms; the UI thread may change the list while another thread reads it, so the read is tried again.</summary>
    Private Shared Function OpenForms() As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Private Shared Function Main() As Form
        Return OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MainForm")
    End Function

    Private Shared Function Dialogs() As Form()
        Return OpenForms().Where(Function(f) f.Visible AndAlso f.Modal).ToArray()
    End Function

    ''' <summary>
    ''' True when the UI thread runs only Mono's main message loop: no dialog's loop is running or still ending, so that a
    ''' close ends the main loop and not a dialog's.
    ''' </summary>
    Public Function Idle() As Boolean
        Return CBool(Run(Function(f) New StackTrace().GetFrames().Count(Function(s) s.GetMethod().Name = "RunLoop") = 1))
    End Function

    Public Function IsReady() As Boolean
        Dim form As Form = Main()
        Return form IsNot Nothing AndAlso form.Visible
    End Function

    ''' <summary>Runs the step on the UI thread and gives back what it gives.</summary>
    Public Function Run(work As Func(Of Form, Object)) As Object
        Dim form As Form = Main()
        Return form.Invoke(work, form)
    End Function

    ''' <summary>Starts the step on the UI thread without waiting for it, as a click does.</summary>
    Public Sub Post(work As Action(Of Form))
        Dim form As Form = Main()
        form.BeginInvoke(work, form)
    End Sub

    ''' <summary>The texts of the open dialogs, or "" when there is none.</summary>
    Public Function DialogText() As String
        Return String.Join(vbLf, Dialogs().Select(Function(f) Texts(f)))
    End Function

    ''' <summary>The texts of the control and of those inside it, a line each, message boxes' messages too.</summary>
    Public Shared Function Texts(control As Control) As String
        Dim message As FieldInfo = control.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return String.Join(vbLf, {control.Text, If(message Is Nothing, "", CStr(message.GetValue(control)))}.Concat(control.Controls.Cast(Of Control)().Select(Function(c) Texts(c))).Where(Function(t) t <> ""))
    End Function

    Public Function HasButton(text As String) As Boolean
        Return Dialogs().Any(Function(f) Find(Of Button)(f).Any(Function(b) b.Text.Replace("&", "") = text))
    End Function

    ''' <summary>Clicks the button with that text on the newest dialog.</summary>
    Public Sub Answer(text As String)
        Dim dialog As Form = Dialogs().Last()
        Dim button As Button = Find(Of Button)(dialog).First(Function(b) b.Text.Replace("&", "") = text)
        dialog.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    ''' <summary>Clicks the main window's ribbon item of that name, as the user does.</summary>
    Public Sub Click(itemName As String)
        Dim form As Form = Main()
        form.BeginInvoke(New Action(AddressOf Field(Of DevExpress.XtraBars.BarItem)(form, itemName).PerformClick))
    End Sub

    ''' <summary>The main window's ribbon page at that index.</summary>
    Public Shared Function Page(form As Form, index As Integer) As ScanPage
        Return DirectCast(Field(Of DevExpress.XtraBars.Ribbon.RibbonControl)(form, "ribbonControl1").Pages(index), ScanPage)
    End Function

    ''' <summary>The entry's host that the main panel shows, if any.</summary>
    Public Shared Function Shown(form As Form) As ElementHost
        Return Field(Of Panel)(form, "panel1").Controls.OfType(Of ElementHost)().FirstOrDefault()
    End Function

    ''' <summary>Opens the page's entry with its button, as the user does, and gives back its element of that type.</summary>
    Public Shared Function Open(Of T)(form As Form, page As Integer, entry As Integer) As T
        Agent.Page(form, page).MenuButtons(entry).PerformClick()
        Return Shown(form).GetElements().OfType(Of T)().First()
    End Function

    ''' <summary>Every element of the main window's pages.</summary>
    Public Shared Function Elements(form As Form) As IEnumerable(Of RunnableBase)
        Return Field(Of ScanPage())(form, "scanPages").SelectMany(Function(p) p.Entries).SelectMany(Function(i) i.Host.GetElements())
    End Function

    ''' <summary>The controls of that type inside the control, at any depth.</summary>
    Public Shared Function Find(Of T As Control)(control As Control) As T()
        Return control.Controls.OfType(Of T)().Concat(control.Controls.Cast(Of Control)().SelectMany(Function(c) Find(Of T)(c))).ToArray()
    End Function

    ''' <summary>Raises the control's event through its protected On... method, as the user's action does.</summary>
    Public Shared Sub Raise(control As Control, method As String, args As EventArgs)
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {args})
    End Sub

    Public Shared Sub Follow(link As LinkLabel)
        Raise(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
    End Sub

    ''' <summary>A private field of the form or of a control, such as a ribbon button of the main window.</summary>
    Public Shared Function Field(Of T)(owner As Object, name As String) As T
        Return DirectCast(owner.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(owner), T)
    End Function
End Class
