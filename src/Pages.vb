Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Namespace Interfaces
    Public Interface ISaveable
        Sub Save()
    End Interface
End Namespace

''' <summary>
''' An element that runs work: StartRun raises Started, and Stopped once the work is done.
''' </summary>
Public Interface IRunable
    Event Started As EventHandler
    Event Stopped As EventHandler
    ReadOnly Property RunableName As String
    Sub StartRun()
End Interface

''' <summary>
''' The base control of every element shown by an ElementHost.
''' </summary>
Public Class RunnableBase
    Inherits UserControl

    Public Sub New()
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub

    ''' <summary>True while the element has data still to load.</summary>
    Public Overridable Function RequiresLoading() As Boolean
        Return False
    End Function

    ''' <summary>Loads the element's data; ElementHost calls it when the element is shown.</summary>
    Public Overridable Sub LoadContent()
    End Sub

    Public Overridable Sub UpdateView()
    End Sub
End Class

''' <summary>
''' An element whose StartRun does its work on a worker thread and shows the result on the UI thread.
''' </summary>
Public MustInherit Class RunnableElement
    Inherits RunnableBase
    Implements IRunable

    Public Event Started As EventHandler Implements IRunable.Started
    Public Event Stopped As EventHandler Implements IRunable.Stopped
    Private running As Boolean

    Public Overridable ReadOnly Property RunableName As String Implements IRunable.RunableName
        Get
            Return Me.GetType().Name
        End Get
    End Property

    ''' <summary>The work, on a worker thread.</summary>
    Protected MustOverride Function DoWork() As Object

    ''' <summary>Shows what DoWork gave back, on the UI thread.</summary>
    Protected MustOverride Sub ShowResult(result As Object)

    Public Sub StartRun() Implements IRunable.StartRun
        If running Then Return
        running = True
        RaiseEvent Started(Me, EventArgs.Empty)
        Dim context As SynchronizationContext = SynchronizationContext.Current
        ThreadPool.QueueUserWorkItem(Sub(state)
                                         Dim result As Object = Nothing
                                         Dim failure As Exception = Nothing
                                         Try
                                             result = DoWork()
                                         Catch ex As Exception
                                             failure = ex
                                         End Try
                                         Dim finish As SendOrPostCallback = Sub(s)
                                                                                running = False
                                                                                Try
                                                                                    If failure IsNot Nothing Then Throw failure
                                                                                    ShowResult(result)
                                                                                Catch ex As Exception
                                                                                    ErrorReporter.ReportAction(ex)
                                                                                End Try
                                                                                RaiseEvent Stopped(Me, EventArgs.Empty)
                                                                            End Sub
                                         If context Is Nothing Then finish(Nothing) Else context.Post(finish, Nothing)
                                     End Sub)
    End Sub
End Class

''' <summary>
''' Hosts the elements of one entry: a title line above them, laid out one under another.
''' </summary>
Public Class ElementHost
    Inherits UserControl
    Private ReadOnly elements As RunnableBase()
    Private ReadOnly titleLabel As New Label() With {.Dock = DockStyle.Top, .Height = 40, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 11.0F, FontStyle.Bold)}
    Private ReadOnly content As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}

    Public Sub New(elements As RunnableBase())
        Me.elements = elements
        Controls.Add(content)
        Controls.Add(titleLabel)
        AddHandler content.Resize, Sub() FitWidths()
    End Sub

    Public Function GetElements() As RunnableBase()
        Return elements
    End Function

    Public Sub SetTitle(text As String)
        titleLabel.Text = text
    End Sub

    Public Function RequiresLoading() As Boolean
        Return elements.Any(Function(element) element.RequiresLoading())
    End Function

    Public Sub ShowContent()
        For Each element As RunnableBase In elements
            If element.RequiresLoading() Then element.LoadContent()
            If element.Parent IsNot content Then content.Controls.Add(element)
        Next
        FitWidths()
    End Sub

    Public Sub UpdateView()
        For Each element As RunnableBase In elements
            element.UpdateView()
        Next
    End Sub

    Private Sub FitWidths()
        For Each element As RunnableBase In elements
            element.MinimumSize = New Size(Math.Max(content.ClientSize.Width - 25, 100), 0)
        Next
    End Sub
End Class

Public Class PageEventArgs
    Inherits EventArgs
    Public ReadOnly Property Item As RunnerItem

    Public Sub New(item As RunnerItem)
        Me.Item = item
    End Sub
End Class

''' <summary>
''' One entry of a page: the host of its elements, its button's image and caption, and its description.
''' </summary>
Public Class RunnerItem
    Public ReadOnly Property Host As ElementHost
    Public ReadOnly Property RunnerType As Type
    Public ReadOnly Property ImageName As String
    Public ReadOnly Property Title As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property RequiresFullVersion As Boolean

    Public Sub New(host As ElementHost, imageName As String, title As String, description As String, requiresFullVersion As Boolean)
        Me.New(host, Nothing, imageName, title, description, requiresFullVersion)
    End Sub

    Public Sub New(host As ElementHost, runnerType As Type, imageName As String, title As String, description As String, requiresFullVersion As Boolean)
        Me.Host = host
        Me.RunnerType = runnerType
        Me.ImageName = imageName
        Me.Title = title
        Me.Description = description
        Me.RequiresFullVersion = requiresFullVersion
    End Sub
End Class

''' <summary>
''' A ribbon page with a button for each of its entries.
''' </summary>
Public Class ScanPage
    Inherits RibbonPage
    Private ReadOnly group As New RibbonPageGroup()
    Public ReadOnly Property Entries As New List(Of RunnerItem)()
    Public ReadOnly Property MenuButtons As New List(Of BarButtonItem)()
    Public Event EntryClick(sender As Object, e As PageEventArgs)

    Public Sub New(title As String, items As RunnerItem())
        Text = title
        Groups.Add(group)
        For Each item As RunnerItem In items
            AddEntry(item)
        Next
    End Sub

    Public Sub AddEntry(item As RunnerItem)
        Entries.Add(item)
        Dim button As New BarButtonItem() With {.Caption = item.Title, .Tag = item, .Glyph = ImageStore.GetImage(item.ImageName)}
        AddHandler button.ItemClick, Sub(sender As Object, e As ItemClickEventArgs) SelectEntry(item)
        MenuButtons.Add(button)
        group.ItemLinks.Add(button)
    End Sub

    Public Sub SelectEntry(item As RunnerItem)
        RaiseEvent EntryClick(Me, New PageEventArgs(item))
    End Sub
End Class

''' <summary>
''' A captioned group of controls, in one column or in as many as given.
''' </summary>
Public Class ControlSection
    Inherits RunnableBase

    Public Sub New(title As String, controls As Control())
        Me.New(title, 1, controls)
    End Sub

    Public Sub New(title As String, control As Control)
        Me.New(title, 1, New Control() {control})
    End Sub

    Public Sub New(labelWidth As Integer, title As String, controls As Control())
        Me.New(title, 1, controls)
        For Each label As Label In controls.SelectMany(Function(c) c.Controls.OfType(Of Label)())
            label.AutoSize = False
            label.Width = labelWidth
        Next
    End Sub

    Public Sub New(title As String, columns As Integer, controls As Control())
        Dim box As New GroupBox() With {.Text = title, .Dock = DockStyle.Fill}
        Dim table As New TableLayoutPanel() With {.ColumnCount = columns, .AutoSize = True, .Dock = DockStyle.Fill}
        table.Controls.AddRange(controls)
        box.Controls.Add(table)
        Me.Controls.Add(box)
        AutoSize = False
        Height = table.PreferredSize.Height + 30
    End Sub
End Class

''' <summary>
''' Shows the progress form with a message while an action runs on the calling thread.
''' </summary>
Public NotInheritable Class ProgressRunner
    Public Shared Sub Run(owner As Form, message As String, action As Action)
        Using progress As New SplashForm()
            progress.Text = message
            progress.Controls("titleLabel").Text = message
            progress.Show(owner)
            Application.DoEvents()
            action()
        End Using
    End Sub
End Class

''' <summary>
''' Carries the elements' requests to navigate to an entry, by the entry's type, while attached.
''' </summary>
Public NotInheritable Class DockLayoutHelper
    Private Shared attached As Boolean
    Private Shared Event NavigationRequested As EventHandler

    Public Shared Sub Attach()
        attached = True
    End Sub

    Public Shared Sub Detach()
        attached = False
    End Sub

    Public Shared Sub AddNavigationHandler(handler As EventHandler)
        AddHandler NavigationRequested, handler
    End Sub

    Public Shared Sub Navigate(target As Type)
        If attached Then RaiseEvent NavigationRequested(target, EventArgs.Empty)
    End Sub
End Class

Public Enum TaskbarProgressState
    NoProgress = 0
    Indeterminate = 1
End Enum

''' <summary>
''' The progress shown on the window's taskbar button.
''' </summary>
Public NotInheritable Class TaskbarProgress
    Public Shared Sub SetState(handle As IntPtr, state As TaskbarProgressState)
        Taskbar.TaskbarList.SetProgressState(handle, CInt(state))
    End Sub
End Class
