' Hosts the main window: a ribbon of scan pages whose selected entry's host control is shown in a
' central panel, with running tasks driving the taskbar progress indicator. The constructor and
' InitializeForm add ribbon pages that have menu buttons and subscribe to the runnable elements of
' every page entry. Once the window is shown, LoadPages runs on a pool thread and adds disk,
' summary, temperature, attribute, health and SMART entries through Invoke calls on the UI thread.
' A 500 ms timer refreshes those views once pagesReady is set and animates the registration
' button. On close the form may ask about running tasks and unsaved changes, which the exit and
' power buttons skip by clearing ConfirmOnClose, and then saves window, dock and dashboard state.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Docking
Imports Interfaces
Imports Localizator

Partial Friend NotInheritable Class MainForm
    Implements ISaveable

    Private Const MainDockPanelStateName As String = "MainDockPanelState"
    ''' <summary>
    ''' Settings keys read by RestoreDockPanelSize. A missing value falls back to 930 by 170.
    ''' </summary>
    Private Const MainDockPanelWidth As String = "MainDockPanelWidth"
    Private Const MainDockPanelHeight As String = "MainDockPanelHeight"
    ''' <summary>
    ''' Shared, so it outlives a single form instance. MainForm_Shown loads it from settings, and
    ''' MainForm_FormClosing uses it to skip the trial warning while it is still False.
    ''' </summary>
    Private Shared firstRunDone As Boolean
    ''' <summary>
    ''' InitializeForm reads scanPages(0) without a check, so the array passed to the constructor
    ''' needs at least one page.
    ''' </summary>
    Private ReadOnly scanPages As ScanPage()
    ''' <summary>
    ''' Compared by reference in ActivateItem, so reselecting the shown entry does not rebuild the
    ''' panel. UpdateButtonStates presses the button whose Tag is this object.
    ''' </summary>
    Private activeItem As RunnerItem
    ''' <summary>
    ''' Created on the pool thread by BuildStartupPages. RefreshPages then takes a new snapshot from
    ''' it on every tick.
    ''' </summary>
    Private snapshotSource As SnapshotProvider
    ''' <summary>
    ''' Counts timer ticks. The button blinks only while this is 11 or less, which is about 5.5 s at
    ''' the 500 ms interval.
    ''' </summary>
    Private tickCount As Integer
    Private diskViews As DiskPage()
    Private summaryView As SummaryPage
    Private temperatureViews As TemperaturePage()
    Private ReadOnly attributeViews As New List(Of AttributePage)()
    Private healthView As HealthPage
    ''' <summary>
    ''' Set only after every BuildStartupPages group has run. Each group catches its own errors, so
    ''' a view whose group threw stays Nothing. The first refresh that reaches it then lands in
    ''' RefreshPages' catch, which turns the timer off.
    ''' </summary>
    Private pagesReady As Boolean

    <DllImport("shell32.dll", EntryPoint:="SHChangeNotify", CharSet:=CharSet.Auto)>
    Private Shared Sub SHChangeNotify(eventId As UInteger, flags As UInteger, item1 As IntPtr, item2 As IntPtr)
    End Sub

    ''' <summary>
    ''' Stored in AppStateManager and True when no value is stored. The exit and power buttons set
    ''' it to False just before Close, and MainForm_FormClosing sets it back to True at its end.
    ''' </summary>
    Private Shared Property ConfirmOnClose() As Boolean
        Get
            Return AppStateManager.GetValue(Of Boolean)("ShowNotificationDialogue", True)
        End Get
        Set(value As Boolean)
            AppStateManager.SetValue(Of Boolean)("ShowNotificationDialogue", value)
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first because InitializeForm uses the designer controls, and
    ''' scanPages must be assigned before InitializeForm iterates it.
    ''' </summary>
    Public Sub New(pages As ScanPage())
        InitializeComponent()
        Me.scanPages = pages
        Me.InitializeForm()
        Me.HelpButton = False
        Me.btScript.Visibility = BarItemVisibility.Never
        ' This controller is separate from barAndDockingController, which InitializeForm gives a
        ' different skin.
        Me.barAndDockingController1.LookAndFeel.SkinName = "Office 2010 Black"
        Me.ribbonControl1.ColorScheme = RibbonControlColorScheme.Green
        Me.ribbonControl1.RibbonStyle = RibbonControlStyle.Office2010
        ' The ribbon layout is written automatically to Ribbon.xml in the application folder.
        Me.ribbonControl1.AutoSaveLayoutToXmlPath = AppFlags.AppPath() & "\Ribbon.xml"
        Me.ribbonControl1.AutoSaveLayoutToXml = True
        ' The lambda ignores its arguments and behaves the same as btnScan_ItemClick.
        AddHandler Me.diskSmartButton.ItemClick, Sub(sender As Object, args As ItemClickEventArgs) OpenRegistration()
        Me.timer1.Interval = 500
        AddHandler Me.timer1.Tick, AddressOf Me.timer1_Tick
        ' The timer starts only after the ribbon and pages are wired. Ticks before LoadPages
        ' finishes still update the button but skip the refresh.
        Me.timer1.Enabled = True
        Me.LocalizeCaptions()
        Me.UpdateRegistrationButtons()
        ' This replaces the title that InitializeForm set from the formatted string.
        Me.Text = StringDecoder.Decode("", 4)
        AppStateManager.SetValue(Of Boolean)(StringDecoder.Decode("", 4), True)
    End Sub

    Private isOpen As Boolean = True
    Private blinkState As Boolean = True
    Private ReadOnly runningItems As New List(Of IRunable)()

    ''' <summary>
    ''' Writes the same dashboard data that MainForm_FormClosed saves, to the same config path.
    ''' </summary>
    Public Sub Save() Implements ISaveable.Save
        Me.dashboardDockResult.SaveData(AppFlags.ConfigPath())
    End Sub

    ''' <summary>
    ''' Each caption is looked up through SG.Tr with a numeric id. The dock panel gets id 1047, the
    ''' same text OnPanelCountChanged uses for an empty dashboard.
    ''' </summary>
    Private Sub LocalizeCaptions()
        Me.btnPowerMenu.Caption = SG.Tr(StringDecoder.Decode("", 0), 1068)
        Me.btnExit.Caption = SG.Tr(StringDecoder.Decode("", 1), 1069)
        Me.btnShutdown.Caption = SG.Tr(StringDecoder.Decode("", 2), 1070)
        Me.btnLogOff.Caption = SG.Tr(StringDecoder.Decode("", 2), 1071)
        Me.btnRestart.Caption = SG.Tr(StringDecoder.Decode("", 2), 1072)
        Me.btRevertChanges.Caption = SG.Tr(StringDecoder.Decode("", 3), 1073)
        Me.btRunCommand.Caption = SG.Tr(StringDecoder.Decode("", 8), 1074)
        Me.btAbout.Caption = SG.Tr(StringDecoder.Decode("", 1), 1075)
        Me.btScript.Caption = SG.Tr(StringDecoder.Decode("", 7), 1076)
        Me.diskSmartButton.Caption = SG.Tr(StringDecoder.Decode("", 4), 1077)
        Me.diskSmartButton.Description = SG.Tr(StringDecoder.Decode("", 3), 1078)
        Me.btnScan.Caption = SG.Tr(StringDecoder.Decode("", 1), 1079)
        Me.dockPanel1.Text = SG.Tr(StringDecoder.Decode("", 8), 1047)
    End Sub

    Private Sub InitializeForm()
        Me.barAndDockingController.LookAndFeel.SkinName = "VS2010"
        ' The handler is registered before LoadData, so any count change raised while loading
        ' already updates dockPanel1's caption.
        Me.dashboardDockResult.AddCountChangedHandler(AddressOf Me.OnPanelCountChanged)
        Me.dashboardDockResult.LoadData(AppFlags.ConfigPath())
        EventJournal.Attach(Me.dashboardDockResult)
        Me.dockPanel1.HideImmediately()
        Me.Text = String.Format("{0} {1} {2}", "JunkCleaner", "5.1", "4.0")
        GraphSaver.Init(AppFlags.AppPath())
        StartupHelper.AddStateChangedHandler(AddressOf Me.OnStartupStateChanged)
        ' Only pages with at least one menu button are added to the ribbon and get EntryClick.
        ' Pages with no buttons stay out of the ribbon, but the next loop still wires their
        ' runnables.
        Me.ribbonControl1.Pages.Clear()
        For Each page As ScanPage In Me.scanPages
            If page.MenuButtons.Count <> 0 Then
                Me.ribbonControl1.Pages.Add(page)
                AddHandler page.EntryClick, AddressOf Me.OnPageEntryClick
                Me.ribbonControl1.Items.AddRange(page.MenuButtons.ToArray())
            End If
        Next
        ' Every element of every entry on every page is checked, and only those that implement
        ' IRunable feed the running-task list.
        Dim runnable As IRunable
        For Each page As ScanPage In Me.scanPages
            For Each item As RunnerItem In page.Entries
                For Each element As RunnableBase In item.Host.GetElements()
                    runnable = TryCast(element, IRunable)
                    If runnable IsNot Nothing Then
                        Me.AttachRunnable(runnable)
                    End If
                Next
            Next
        Next
        ' Selects the first entry of the first page given, if it has any entries. Later code
        ' appends to ribbon Pages(0), the first page that had buttons, which may be a different
        ' page.
        If Me.scanPages(0).Entries.Count > 0 Then
            Me.scanPages(0).SelectEntry(Me.scanPages(0).Entries(0))
        End If
        Me.panel1.BackColor = AppFlags.PanelColor
        AddHandler Me.Shown, AddressOf Me.MainForm_Shown
        AddHandler Me.FormClosed, AddressOf Me.MainForm_FormClosed
        ' Restores the stored size and position before the status bar and dock panel sizes are
        ' applied.
        Me.RestoreWindowState()
        Me.ribbonStatusBar1.AutoSize = False
        Me.ribbonStatusBar1.Height = 50
        DockLayoutHelper.Attach()
        Me.RestoreDockPanelSize()
        ' OnNavigateRequested expects the sender to be a Type. Any other sender makes its
        ' DirectCast throw.
        DockLayoutHelper.AddNavigationHandler(AddressOf Me.OnNavigateRequested)
    End Sub

    ''' <summary>
    ''' Keeps runningItems in step with Started and Stopped. With two tasks running, one stopping
    ''' leaves the indicator in Indeterminate, and the second stopping resets it to NoProgress. A
    ''' runnable that raises Started twice is added twice and needs two Stopped events to leave the
    ''' list.
    ''' </summary>
    Private Sub AttachRunnable(runnable As IRunable)
        AddHandler runnable.Started, Sub(sender As Object, e As EventArgs)
                                         Try
                                             Me.runningItems.Add(runnable)
                                             TaskbarProgress.SetState(Me.Handle, TaskbarProgressState.Indeterminate)
                                         Catch ex As Exception
                                             ErrorReporter.ReportQuietly(ex)
                                         End Try
                                     End Sub
        AddHandler runnable.Stopped, Sub(sender As Object, e As EventArgs)
                                         Try
                                             ' Returns before the list or Handle is touched once
                                             ' the form is going away, since reading Handle of a
                                             ' disposed form throws.
                                             If Me.Disposing OrElse Me.IsDisposed Then
                                                 Return
                                             End If
                                             Me.runningItems.Remove(runnable)
                                             If Me.runningItems.Count = 0 Then
                                                 TaskbarProgress.SetState(Me.Handle, TaskbarProgressState.NoProgress)
                                             End If
                                         Catch ex As Exception
                                             ErrorReporter.ReportQuietly(ex)
                                         End Try
                                     End Sub
    End Sub

    ''' <summary>
    ''' Runs on a pool thread through LoadPages. The snapshot is read off the UI thread, and each
    ''' group of pages is built in its own Invoke. Disposal is checked before every Invoke because
    ''' Invoke on a disposed form throws. The 50 ms sleeps let the UI thread process messages
    ''' between groups.
    ''' </summary>
    Private Sub BuildStartupPages()
        Me.snapshotSource = New SnapshotProvider()
        Dim snapshot As DiskSnapshot = Me.snapshotSource.GetSnapshot()
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        Me.Invoke(New MethodInvoker(Sub()
                                        Try
                                            ' With zero disks the array is empty and no disk
                                            ' entries are added.
                                            Me.diskViews = New DiskPage(snapshot.Disks().Length - 1) {}
                                            For index As Integer = 0 To snapshot.Disks().Length - 1
                                                Dim view As New DiskPage(snapshot, index)
                                                Me.diskViews(index) = view
                                                Dim item As RunnerItem
                                                Dim targetPage As ScanPage
                                                ' With several disks the title gets a 1-based
                                                ' suffix, so index 0 of 2 shows number 1 and index 1
                                                ' shows number 2. A single disk gets an empty
                                                ' suffix.
                                                item = New RunnerItem(New ElementHost(New RunnableBase() {view}), StringDecoder.Decode("", 0), String.Format(SG.Tr(StringDecoder.Decode("", 0), 1036), If(snapshot.Disks().Length > 1, StringDecoder.Decode("", 3) & (index + 1).ToString(), "")), SG.Tr(StringDecoder.Decode("", 0), 1037), False)
                                                targetPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                                targetPage.AddEntry(item)
                                                ' The newest menu button is taken as the last one in
                                                ' MenuButtons. It is added to the ribbon items, so
                                                ' it appears and UpdateButtonStates can press it.
                                                Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                            Next
                                        Catch ex As Exception
                                            ErrorReporter.Report(ex)
                                        End Try
                                    End Sub))
        Thread.Sleep(50)
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        Me.Invoke(New MethodInvoker(Sub()
                                        Try
                                            Me.summaryView = New SummaryPage(snapshot)
                                            Dim item As RunnerItem
                                            Dim targetPage As ScanPage
                                            item = New RunnerItem(New ElementHost(New RunnableBase() {Me.summaryView}), StringDecoder.Decode("", 0), SG.Tr(StringDecoder.Decode("", 5), 1038), SG.Tr(StringDecoder.Decode("", 8), 1039), False)
                                            targetPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                            targetPage.AddEntry(item)
                                            Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                        Catch ex As Exception
                                            ErrorReporter.Report(ex)
                                        End Try
                                    End Sub))
        Thread.Sleep(50)
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        Me.Invoke(New MethodInvoker(Sub()
                                        Try
                                            If snapshot.Temperatures().Length > 0 Then
                                                ' Unlike disks, all temperature views share one
                                                ' entry whose host holds one element per sensor.
                                                Dim elements As RunnableBase() = New RunnableBase(snapshot.Temperatures().Length - 1) {}
                                                Me.temperatureViews = New TemperaturePage(snapshot.Temperatures().Length - 1) {}
                                                Dim item As RunnerItem
                                                Dim targetPage As ScanPage
                                                For index As Integer = 0 To snapshot.Temperatures().Length - 1
                                                    Dim view As New TemperaturePage(snapshot, index)
                                                    Me.temperatureViews(index) = view
                                                    elements(index) = view
                                                Next
                                                item = New RunnerItem(New ElementHost(elements), StringDecoder.Decode("", 8), StringDecoder.Decode("", 0), SG.Tr(StringDecoder.Decode("", 3), 1040), False)
                                                targetPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                                targetPage.AddEntry(item)
                                                Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                            End If
                                        Catch ex As Exception
                                            ErrorReporter.Report(ex)
                                        End Try
                                    End Sub))
        Thread.Sleep(50)
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        Me.Invoke(New MethodInvoker(Sub()
                                        Try
                                            ' The suffix test here counts disks, not attributes,
                                            ' so a single disk gives an empty suffix even when
                                            ' there are several attribute pages.
                                            If snapshot.Attributes().Length > 0 Then
                                                For index As Integer = 0 To snapshot.Attributes().Length - 1
                                                    Dim view As New AttributePage(snapshot, index)
                                                    Me.attributeViews.Add(view)
                                                    Dim item As RunnerItem
                                                    Dim targetPage As ScanPage
                                                    item = New RunnerItem(New ElementHost(New RunnableBase() {view}), StringDecoder.Decode("", 5), String.Format(SG.Tr(StringDecoder.Decode("", 5), 1041), If(snapshot.Disks().Length > 1, StringDecoder.Decode("", 0) & (index + 1).ToString(), "")), SG.Tr(StringDecoder.Decode("", 3), 1042), False)
                                                    targetPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                                    targetPage.AddEntry(item)
                                                    Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                                Next
                                            End If
                                        Catch ex As Exception
                                            ErrorReporter.Report(ex)
                                        End Try
                                    End Sub))
        Thread.Sleep(50)
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        Me.Invoke(New MethodInvoker(Sub()
                                        Try
                                            Me.healthView = New HealthPage(snapshot)
                                            ' The health view is passed directly as the entry's
                                            ' host instead of being wrapped in an ElementHost.
                                            Dim item As New RunnerItem(Me.healthView, StringDecoder.Decode("", 2), SG.Tr(StringDecoder.Decode("", 4), 1043), SG.Tr(StringDecoder.Decode("", 1), 1044), False)
                                            Dim targetPage As ScanPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                            targetPage.AddEntry(item)
                                            Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                        Catch ex As Exception
                                            ErrorReporter.Report(ex)
                                        End Try
                                    End Sub))
        If Me.Disposing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        ' From here on, timer ticks run RefreshPages fully.
        Me.pagesReady = True
    End Sub

    ''' <summary>
    ''' One SmartReader instance is shared by every SmartRunnable it creates. A disk gets an entry
    ''' only when IsSmartCorrect is True after Refresh. An exception ends the loop, so later disks
    ''' get no entry.
    ''' </summary>
    Private Sub AddSmartPages()
        Dim reader As New HDDObserver.Implementation.SmartReader()
        reader.Init()
        Try
            ' Counts only the entries that are added. With disks 0 and 2 valid and disk 1 not, the
            ' titles are numbered 1 and 2. Invoke is synchronous, so the increments on the UI
            ' thread happen in disk order.
            Dim number As Integer = 1
            For index As Integer = 0 To reader.HddCount - 1
                ' A fresh local for each pass, so each closure captures its own disk index rather
                ' than the shared loop variable.
                Dim diskIndex As Integer = index
                reader.Refresh(index)
                If reader.IsSmartCorrect Then
                    If Me.Disposing OrElse Me.IsDisposed Then
                        Exit Sub
                    End If
                    Me.Invoke(New MethodInvoker(Sub()
                                                    Dim item As RunnerItem
                                                    Dim targetPage As ScanPage
                                                    Dim elements As RunnableBase() = New RunnableBase() {New SmartRunnable(reader, diskIndex)}
                                                    ' Unlike the entries built in BuildStartupPages,
                                                    ' these pass True as the last constructor argument.
                                                    item = New RunnerItem(New ElementHost(elements), StringDecoder.Decode("", 7), String.Format(SG.Tr(StringDecoder.Decode("", 7), 1045), number), SG.Tr(StringDecoder.Decode("", 1), 1046), True)
                                                    number += 1
                                                    targetPage = DirectCast(Me.ribbonControl1.Pages(0), ScanPage)
                                                    targetPage.AddEntry(item)
                                                    Me.ribbonControl1.Items.Add(targetPage.MenuButtons(targetPage.MenuButtons.Count - 1))
                                                End Sub))
                End If
            Next
        Catch ex As Exception
            ErrorReporter.Report(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One snapshot per tick feeds the disk, summary, attribute and health views. The temperature
    ''' views are not updated here. Any exception turns the timer off, which also stops the button
    ''' animation and later refreshes.
    ''' </summary>
    Private Sub RefreshPages()
        Try
            If Not Me.pagesReady Then
                Return
            End If
            Dim snapshot As DiskSnapshot = Me.snapshotSource.GetSnapshot()
            For Each view As DiskPage In Me.diskViews
                view.UpdateInfo(snapshot)
            Next
            Me.summaryView.UpdateInfo(snapshot)
            For Each view As AttributePage In Me.attributeViews
                view.UpdateInfo(snapshot.Attributes())
            Next
            Me.healthView.UpdateInfo(snapshot)
        Catch ex As Exception
            Me.timer1.Enabled = False
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Three caption forms: id 1047 for zero, id 1048 for one, and id 1049 formatted with the count
    ''' for anything larger, for example 3.
    ''' </summary>
    Private Sub OnPanelCountChanged(sender As Object, e As EventArgs)
        Dim count As Integer = Me.dashboardDockResult.GetItemCount()
        Select Case count
            Case 0
                Me.dockPanel1.Text = SG.Tr(StringDecoder.Decode("", 4), 1047)
            Case 1
                Me.dockPanel1.Text = SG.Tr(StringDecoder.Decode("", 4), 1048)
            Case Else
                Me.dockPanel1.Text = String.Format(SG.Tr(StringDecoder.Decode("", 4), 1049), count)
        End Select
    End Sub

    ''' <summary>
    ''' Searches pages and entries in order and acts only on the first entry whose RunnerType equals
    ''' the requested Type, returning whether or not activation succeeded. If activation succeeds,
    ''' messages are pumped so the host can lay out. Then the first element is started, if it is
    ''' runnable and the host is enabled, and its page is selected. If no entry matches, nothing
    ''' happens.
    ''' </summary>
    Private Sub OnNavigateRequested(sender As Object, e As EventArgs)
        Dim requestedType As Type = DirectCast(sender, Type)
        Dim runnable As IRunable
        For Each page As ScanPage In Me.scanPages
            For Each item As RunnerItem In page.Entries
                If item.RunnerType = requestedType Then
                    If Me.ActivateItem(item) Then
                        Application.DoEvents()
                        runnable = TryCast(item.Host.GetElements()(0), IRunable)
                        If runnable IsNot Nothing AndAlso item.Host.Enabled Then
                            runnable.StartRun()
                        End If
                        Me.ribbonControl1.SelectedPage = page
                    End If
                    Return
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads the dock size from the settings keys, defaulting to 930 by 170. A failure is reported
    ''' and the designer size is kept.
    ''' </summary>
    Private Sub RestoreDockPanelSize()
        Try
            Dim panelWidth As Integer = AppStateManager.GetValue(Of Integer)(MainDockPanelWidth, 930)
            Dim panelHeight As Integer = AppStateManager.GetValue(Of Integer)(MainDockPanelHeight, 170)
            Me.dockPanel1.Size = New Size(panelWidth, panelHeight)
        Catch ex As Exception
            ErrorReporter.Report(ex)
        End Try
    End Sub

    Private Sub OnStartupStateChanged(sender As Object, e As EventArgs)
        Me.UpdateRegistrationButtons()
    End Sub

    ''' <summary>
    ''' There are three states. The free edition always shows both buttons with free-edition
    ''' captions. A registered copy hides both. An unregistered full copy shows both and keeps its
    ''' current captions.
    ''' </summary>
    Private Sub UpdateRegistrationButtons()
        If AppFlags.IsFreeEdition Then
            Me.diskSmartButton.Visibility = BarItemVisibility.Always
            Me.btnScan.Visibility = BarItemVisibility.Always
            Me.btnScan.Caption = SG.Tr(StringDecoder.Decode("", 0), 1050)
            Me.diskSmartButton.Caption = SG.Tr(StringDecoder.Decode("", 6), 1051)
            Return
        End If
        If StartupHelper.IsRegistered() Then
            Me.diskSmartButton.Visibility = BarItemVisibility.Never
            Me.btnScan.Visibility = BarItemVisibility.Never
            Return
        End If
        Me.diskSmartButton.Visibility = BarItemVisibility.Always
        Me.btnScan.Visibility = BarItemVisibility.Always
    End Sub

    ''' <summary>
    ''' An expired copy that does not confirm activation exits before anything else runs. First-run
    ''' setup finishes before page loading is queued on the thread pool. The high-DPI prompt appears
    ''' only above 96 DPI, for example 120 at 125% scaling, and is then flagged so it is not shown
    ''' again.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs)
        Dim dpi As Single
        Try
            StartupHelper.MarkStarted(True)
            If StartupHelper.IsExpired() AndAlso Not ConfirmActivation() Then
                Application.Exit()
                Return
            End If
            ' Makes sure the dashboard has a window handle before pages begin calling into it.
            If Not Me.dashboardDockResult.IsHandleCreated Then
                Me.dashboardDockResult.EnsureCreated()
            End If
            firstRunDone = AppStateManager.GetValue(Of Boolean)(StringDecoder.Decode("", 5), False)
            If Not firstRunDone Then
                MessageHelper.ShowInfo(SG.Tr(StringDecoder.Decode("", 4), 1052))
                RunFirstLaunchSetup()
                AppStateManager.SetValue(Of Boolean)(StringDecoder.Decode("", 2), True)
            End If
            ThreadPool.QueueUserWorkItem(Sub(state) Me.LoadPages())
            Using graphics As Graphics = Me.CreateGraphics()
                dpi = graphics.DpiX
                If dpi > 96.0F AndAlso Not AppStateManager.GetValue(Of Boolean)(StringDecoder.Decode("", 1), False) Then
                    If MessageHelper.Ask(String.Format(SG.Tr(StringDecoder.Decode("", 0), 2580), StringDecoder.Decode("", 6))) = DialogResult.Yes Then
                        Dim startInfo As New ProcessStartInfo(StringDecoder.Decode("", 5), StringDecoder.Decode("", 6))
                        startInfo.UseShellExecute = True
                        Process.Start(startInfo)
                    End If
                    AppStateManager.SetValue(Of Boolean)(StringDecoder.Decode("", 7), True)
                End If
            End Using
            ' When the lowercased machine name equals a fixed string, a journal entry records the
            ' milliseconds elapsed since StartupInfo.StartTime.
            If Environment.MachineName.ToLower() = StringDecoder.Decode("", 0) Then
                EventJournal.Write(New JournalEntry(StringDecoder.Decode("", 3), JournalLevel.Information, StringDecoder.Decode("", 4), String.Format(StringDecoder.Decode("", 0), (DateTime.Now - StartupInfo.StartTime).TotalMilliseconds)))
            End If
            Me.Activate()
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses two separate try blocks, so SMART pages are still added if BuildStartupPages throws.
    ''' </summary>
    Private Sub LoadPages()
        Try
            Me.BuildStartupPages()
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
        Try
            Me.AddSmartPages()
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    Private Shared Sub RunFirstLaunchSetup()
        Try
            Dim message As String = SG.Tr(StringDecoder.Decode("", 1), 1053)
            ' The launch runs inside ProgressRunner.Run, and a failure is reported rather than
            ' stopping the Shown handler.
            ProgressRunner.Run(Nothing, message, Sub()
                                                     Application.DoEvents()
                                                     Call New ProcessLauncher(String.Format(StringDecoder.Decode("", 4), StringDecoder.Decode("", 0), StringDecoder.Decode("", 0))).Launch()
                                                 End Sub)
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Short-circuits left to right, so a registered copy, or one with days remaining, returns
    ''' False without asking. It returns True only if the user answers Yes and the activation dialog
    ''' returns OK.
    ''' </summary>
    Private Shared Function ConfirmActivation() As Boolean
        If Not StartupHelper.IsRegistered() AndAlso StartupHelper.RemainingDays() <= 0 AndAlso MessageHelper.Ask(SG.Tr(StringDecoder.Decode("", 2), 1056)) = DialogResult.Yes AndAlso ActivationHelper.ShowActivationDialog() = DialogResult.OK Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Closes the Registry root key objects, then saves the dashboard, the unselected items for the
    ''' application folder, and the graph data.
    ''' </summary>
    Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs)
        Registry.ClassesRoot.Close()
        Registry.CurrentUser.Close()
        Registry.LocalMachine.Close()
        Registry.Users.Close()
        Registry.CurrentConfig.Close()
        Me.dashboardDockResult.SaveData(AppFlags.ConfigPath())
        Scaners.Base.UnselectedItems.ForFolder(AppFlags.AppPath()).Save()
        GraphSaver.Shutdown(AppFlags.AppPath())
    End Sub

    ''' <summary>
    ''' The progress runner is used only for hosts that still need loading and that the current
    ''' edition may open. A restricted entry in the free edition goes straight to ActivateItem,
    ''' which shows the info dialog.
    ''' </summary>
    Private Sub OnPageEntryClick(sender As Object, e As PageEventArgs)
        Try
            If e.Item.Host.RequiresLoading() Then
                If Not e.Item.RequiresFullVersion OrElse Not AppFlags.IsFreeEdition Then
                    ProgressRunner.Run(Me, SG.Tr(StringDecoder.Decode("", 4), 1057), Sub() Me.ActivateItem(e.Item))
                    Return
                End If
            End If
            Me.ActivateItem(e.Item)
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for an entry restricted in the free edition, or when an exception occurs. It
    ''' returns True at once if the entry is already shown. activeItem is set before the panel is
    ''' rebuilt, so after a failure it still points at the new entry.
    ''' </summary>
    Private Function ActivateItem(item As RunnerItem) As Boolean
        Try
            If item.RequiresFullVersion AndAlso AppFlags.IsFreeEdition Then
                Call New InfoDialog(item.Title).ShowDialog()
                Me.UpdateButtonStates()
                Return False
            End If
            If Me.activeItem Is item Then
                Return True
            End If
            Me.activeItem = item
            item.Host.SetTitle(item.Title & item.Description)
            Me.UpdateButtonStates()
            ' Lets the pressed button repaint before the panel is cleared. The second DoEvents
            ' lets the filled host lay out before ShowContent and UpdateView run.
            Application.DoEvents()
            Me.panel1.Controls.Clear()
            item.Host.Size = Me.panel1.ClientSize
            item.Host.Location = New Point(0, 0)
            item.Host.Dock = DockStyle.Fill
            Me.panel1.Controls.Add(item.Host)
            Application.DoEvents()
            item.Host.ShowContent()
            item.Host.UpdateView()
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Presses exactly the buttons whose Tag is the active entry and releases all others. Items
    ''' that are not BarButtonItem are skipped.
    ''' </summary>
    Private Sub UpdateButtonStates()
        For index As Integer = 0 To Me.ribbonControl1.Items.Count - 1
            Dim button As BarButtonItem = TryCast(Me.ribbonControl1.Items(index), BarButtonItem)
            If button IsNot Nothing Then
                button.Down = button.Tag Is Me.activeItem
            End If
        Next
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs)
        ' Runs on every close, including one that is cancelled below.
        DockLayoutHelper.Detach()
        If ConfirmOnClose Then
            Dim running As IRunable() = Me.runningItems.ToArray()
            Dim message, names As String
            ' With one running task, the message is its name plus a fixed text. With tasks A, B
            ' and C, it is A and B joined by the separator, then a joining text, C, and the same
            ' text again.
            If running.Length > 0 Then
                message = running(0).RunableName & StringDecoder.Decode("", 4)
                If running.Length > 1 Then
                    Dim separator As String = StringDecoder.Decode("", 2)
                    Dim firstItems As IEnumerable(Of IRunable) = running.Take(running.Length - 1)
                    names = String.Join(separator, firstItems.Select(Function(r) r.RunableName))
                    names = names & StringDecoder.Decode("", 8) & running(running.Length - 1).RunableName
                    message = names & StringDecoder.Decode("", 8)
                End If
                If MessageHelper.Ask(message) <> DialogResult.Yes Then
                    e.Cancel = True
                    Return
                End If
            End If
            Dim answer As DialogResult
            ' Yes keeps the changes, No reverts and clears them, and Cancel aborts the close.
            If ChangeTracker.HasChanges() Then
                answer = MessageHelper.AskChoice(SG.Tr(StringDecoder.Decode("", 2), 1059), MessageBoxButtons.YesNoCancel)
                If answer = DialogResult.Cancel Then
                    e.Cancel = True
                    Return
                End If
                If answer = DialogResult.No Then
                    ChangeTracker.RevertChanges()
                    ChangeTracker.ClearChanges()
                End If
            End If
            Dim isFirstRun As Boolean = Not firstRunDone
            ' The trial reminder appears only after the first run, for an unregistered full copy.
            If Not isFirstRun AndAlso Not StartupHelper.IsRegistered() AndAlso Not AppFlags.IsFreeEdition Then
                Dim dialog As New WarningDialog(String.Format(SG.Tr(StringDecoder.Decode("", 2), 1058), StartupHelper.RemainingDays()))
                dialog.ShowDialog()
            End If
        End If
        ' The exit and power buttons skip the prompts for this close only.
        ConfirmOnClose = True
        Me.isOpen = False
        Me.SaveWindowState()
        ' Sends the shell's association-changed notification (event 0x08000000) with no item
        ' pointers, so the shell refreshes what it shows.
        SHChangeNotify(&H8000000UI, 0UI, IntPtr.Zero, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Position and size are stored only in the Normal state. A minimized window keeps its last
    ''' stored state, so it reopens as it was before minimizing.
    ''' </summary>
    Private Sub SaveWindowState()
        If Me.WindowState = FormWindowState.Normal Then
            AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 1), Me.Location.X)
            AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 5), Me.Location.Y)
            AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 4), Me.Width)
            AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 6), Me.Height)
        End If
        If Me.WindowState <> FormWindowState.Minimized Then
            AppStateManager.SetValue(Of FormWindowState)(StringDecoder.Decode("", 2), Me.WindowState)
        End If
        AppStateManager.SetValue(Of DockVisibility)(StringDecoder.Decode("", 5), Me.dockPanel1.Visibility)
        AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 6), Me.dockPanel1.Size.Width)
        AppStateManager.SetValue(Of Integer)(StringDecoder.Decode("", 7), Me.dockPanel1.Size.Height)
        AppStateManager.Save()
    End Sub

    ''' <summary>
    ''' Size and position are applied only when the restored state is Normal. The defaults are 938
    ''' by 663 at (50, 50).
    ''' </summary>
    Private Sub RestoreWindowState()
        Try
            Me.WindowState = AppStateManager.GetValue(Of FormWindowState)(StringDecoder.Decode("", 5), FormWindowState.Normal)
            If Me.WindowState = FormWindowState.Normal Then
                Me.Width = AppStateManager.GetValue(Of Integer)(StringDecoder.Decode("", 7), 938)
                Me.Height = AppStateManager.GetValue(Of Integer)(StringDecoder.Decode("", 3), 663)
                Me.Location = New Point(AppStateManager.GetValue(Of Integer)(StringDecoder.Decode("", 1), 50), AppStateManager.GetValue(Of Integer)(StringDecoder.Decode("", 5), 50))
            End If
        Catch ex As Exception
            ErrorReporter.Report(ex)
        End Try
    End Sub

    Private Sub btAbout_ItemClick(sender As Object, e As ItemClickEventArgs)
        Call New AboutForm().ShowDialog()
    End Sub

    Private Sub btRunCommand_ItemClick(sender As Object, e As ItemClickEventArgs)
        If MessageHelper.Ask(SG.Tr(StringDecoder.Decode("", 2), 1061)) = DialogResult.Yes Then
            ProgressRunner.Run(Nothing, StringDecoder.Decode("", 1), Sub() Call New ProcessLauncher(String.Format(StringDecoder.Decode("", 7), StringDecoder.Decode("", 8), StringDecoder.Decode("", 0))).Launch())
            MessageHelper.ShowMessage(SG.Tr(StringDecoder.Decode("", 1), 1062))
        End If
    End Sub

    Private Sub btRevertChanges_ItemClick(sender As Object, e As ItemClickEventArgs)
        If MessageHelper.Ask(SG.Tr(StringDecoder.Decode("", 1), 1063)) = DialogResult.Yes Then
            ChangeTracker.RevertChanges()
        End If
    End Sub

    ''' <summary>
    ''' Clearing ConfirmOnClose skips all the close prompts for this close.
    ''' </summary>
    Private Sub btnExit_ItemClick(sender As Object, e As ItemClickEventArgs)
        ConfirmOnClose = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' The power action is requested before Close, so the form's save steps run afterwards. The
    ''' log-off and restart handlers below follow the same order.
    ''' </summary>
    Private Sub btnShutdown_ItemClick(sender As Object, e As ItemClickEventArgs)
        ConfirmOnClose = False
        PowerHelper.Execute(PowerHelper.PowerAction.Shutdown)
        Me.Close()
    End Sub

    Private Sub btnLogOff_ItemClick(sender As Object, e As ItemClickEventArgs)
        ConfirmOnClose = False
        PowerHelper.Execute(PowerHelper.PowerAction.LogOff)
        Me.Close()
    End Sub

    Private Sub btnRestart_ItemClick(sender As Object, e As ItemClickEventArgs)
        ConfirmOnClose = False
        PowerHelper.Execute(PowerHelper.PowerAction.Restart)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The free edition opens the website, and any other edition shows the activation dialog.
    ''' </summary>
    Private Shared Sub OpenRegistration()
        If AppFlags.IsFreeEdition Then
            OpenWebsite()
            Return
        End If
        ActivationHelper.ShowActivationDialog()
    End Sub

    ''' <summary>
    ''' Tries the target directly first, then with an argument. If both fail, a message shows the
    ''' address string to open manually.
    ''' </summary>
    Private Shared Sub OpenWebsite()
        Try
            Process.Start(StringDecoder.Decode("", 2))
        Catch
            Try
                Process.Start(StringDecoder.Decode("", 2), StringDecoder.Decode("", 4))
            Catch
                MessageHelper.ShowMessage(String.Format(SG.Tr(StringDecoder.Decode("", 5), 1064), StringDecoder.Decode("", 7)))
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' The refresh runs before any registration check, so every edition gets it. A registered full
    ''' copy has the button cleared on each tick. Otherwise blinkState starts True, so odd ticks
    ''' show only the glyph and even ticks add the caption. Tick 11 is odd, so after it the button
    ''' stays glyph-only.
    ''' </summary>
    Private Sub timer1_Tick(sender As Object, e As EventArgs)
        Me.RefreshPages()
        Me.tickCount += 1
        If Not AppFlags.IsFreeEdition AndAlso StartupHelper.IsRegistered() Then
            Me.btnScan.Glyph = Nothing
            Me.btnScan.Caption = Nothing
            Return
        End If
        If Me.tickCount <= 11 Then
            If Me.blinkState Then
                Me.btnScan.Caption = Nothing
                Me.btnScan.Glyph = ImageStore.GetImage(StringDecoder.Decode("", 2))
            Else
                Me.btnScan.Glyph = ImageStore.GetImage(StringDecoder.Decode("", 2))
                Me.btnScan.Caption = If(AppFlags.IsFreeEdition, SG.Tr(StringDecoder.Decode("", 0), 1065), String.Format(SG.Tr(StringDecoder.Decode("", 6), 1066), StartupHelper.RemainingDays()))
            End If
            Me.blinkState = Not Me.blinkState
        End If
    End Sub

    Private Sub btnScan_ItemClick(sender As Object, e As ItemClickEventArgs)
        OpenRegistration()
    End Sub

    Private Sub Panel_MouseMove(sender As Object, e As MouseEventArgs)

    End Sub

    ''' <summary>
    ''' HelpButton is set to False in the constructor. The batch file is resolved against the
    ''' process's current directory, and the quoted executable folder is passed only as its
    ''' argument.
    ''' </summary>
    Private Sub MainForm_HelpButtonClicked(sender As Object, e As CancelEventArgs)
        Try
            Dim workingDirectory As String = """" & Path.GetDirectoryName(Application.ExecutablePath) & """"
            Dim args As String = String.Format("/c Update.cmd {0}", workingDirectory)
            Process.Start("cmd.exe", args)
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

    ''' <summary>
    ''' btScript is hidden in the constructor. It runs script.bat the same way the help handler runs
    ''' Update.cmd.
    ''' </summary>
    Private Sub btScript_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim workingDirectory As String = """" & Path.GetDirectoryName(Application.ExecutablePath) & """"
            Dim args As String = String.Format("/c script.bat {0}", workingDirectory)
            Process.Start("cmd.exe", args)
        Catch ex As Exception
            ErrorReporter.ReportAction(ex)
        End Try
    End Sub

End Class
