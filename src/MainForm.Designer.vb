Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ribbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.ApplicationMenu = New DevExpress.XtraBars.Ribbon.ApplicationMenu(Me.components)
        Me.btnPowerMenu = New DevExpress.XtraBars.BarSubItem()
        Me.btnExit = New DevExpress.XtraBars.BarButtonItem()
        Me.btnShutdown = New DevExpress.XtraBars.BarButtonItem()
        Me.btnLogOff = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRestart = New DevExpress.XtraBars.BarButtonItem()
        Me.btRevertChanges = New DevExpress.XtraBars.BarButtonItem()
        Me.btRunCommand = New DevExpress.XtraBars.BarButtonItem()
        Me.btAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.btScript = New DevExpress.XtraBars.BarButtonItem()
        Me.barAndDockingController = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.imageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.bsiHardDisksInfo = New DevExpress.XtraBars.BarLinkContainerItem()
        Me.diskSmartButton = New DevExpress.XtraBars.BarButtonItem()
        Me.btnScan = New DevExpress.XtraBars.BarButtonItem()
        Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.repositoryItemMemoEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.ribbonStatusBar1 = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.popupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btMenuStart = New DevExpress.XtraBars.BarButtonItem()
        Me.ribbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.pageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.btnStartStop = New DevExpress.XtraBars.BarButtonItem()
        Me.barButtonGroup1 = New DevExpress.XtraBars.BarButtonGroup()
        Me.timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.dockManager1 = New DevExpress.XtraBars.Docking.DockManager(Me.components)
        Me.autoHideContainer1 = New DevExpress.XtraBars.Docking.AutoHideContainer()
        Me.dockPanel1 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.ControlContainer1 = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.dashboardDockResult = New MainPanel()
        Me.barAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.popupMenu2 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.imageCollection2 = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.ribbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barAndDockingController, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.autoHideContainer1.SuspendLayout()
        Me.dockPanel1.SuspendLayout()
        Me.ControlContainer1.SuspendLayout()
        CType(Me.barAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenu2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imageCollection2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ribbonControl1
        '
        Me.ribbonControl1.ApplicationButtonDropDownControl = Me.ApplicationMenu
        Me.ribbonControl1.Categories.AddRange(New DevExpress.XtraBars.BarManagerCategory() {New DevExpress.XtraBars.BarManagerCategory("Categ1", New System.Guid("aecc54f7-7a58-49df-b1b4-fac1ceaf5b63")), New DevExpress.XtraBars.BarManagerCategory("Categ1", New System.Guid("7dc117e3-c7f0-4816-8b36-da8bce95e863"))})
        Me.ribbonControl1.Controller = Me.barAndDockingController
        Me.ribbonControl1.ExpandCollapseItem.Id = 0
        Me.ribbonControl1.ExpandCollapseItem.Name = ""
        Me.ribbonControl1.Images = Me.imageCollection
        Me.ribbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonControl1.ExpandCollapseItem, Me.btRevertChanges, Me.btRunCommand, Me.btAbout, Me.btnPowerMenu, Me.bsiHardDisksInfo, Me.btnExit, Me.btnShutdown, Me.btnLogOff, Me.btnRestart, Me.diskSmartButton, Me.btScript, Me.btnScan})
        Me.ribbonControl1.LargeImages = Me.imageList1
        Me.ribbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.ribbonControl1.MaxItemId = 39
        Me.ribbonControl1.Name = "ribbonControl1"
        Me.ribbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repositoryItemMemoEdit1})
        Me.ribbonControl1.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Hide
        Me.ribbonControl1.Size = New System.Drawing.Size(930, 52)
        Me.ribbonControl1.StatusBar = Me.ribbonStatusBar1
        Me.ribbonControl1.Toolbar.ItemLinks.Add(Me.btnPowerMenu)
        Me.ribbonControl1.Toolbar.ItemLinks.Add(Me.btRevertChanges)
        Me.ribbonControl1.Toolbar.ItemLinks.Add(Me.btAbout)
        Me.ribbonControl1.Toolbar.ItemLinks.Add(Me.btScript)
        '
        'ApplicationMenu
        '
        Me.ApplicationMenu.ItemLinks.Add(Me.btnPowerMenu)
        Me.ApplicationMenu.ItemLinks.Add(Me.btRevertChanges)
        Me.ApplicationMenu.ItemLinks.Add(Me.btnExit)
        Me.ApplicationMenu.ItemLinks.Add(Me.btRunCommand)
        Me.ApplicationMenu.ItemLinks.Add(Me.btAbout)
        Me.ApplicationMenu.ItemLinks.Add(Me.btScript)
        Me.ApplicationMenu.Name = "ApplicationMenu"
        Me.ApplicationMenu.Ribbon = Me.ribbonControl1
        Me.ApplicationMenu.ShowRightPane = True
        '
        'btnPowerMenu
        '
        Me.btnPowerMenu.Caption = "Приложения"
        Me.btnPowerMenu.Id = 19
        Me.btnPowerMenu.ImageIndex = 0
        Me.btnPowerMenu.LargeImageIndex = 4
        Me.btnPowerMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnExit), New DevExpress.XtraBars.LinkPersistInfo(Me.btnShutdown), New DevExpress.XtraBars.LinkPersistInfo(Me.btnLogOff), New DevExpress.XtraBars.LinkPersistInfo(Me.btnRestart)})
        Me.btnPowerMenu.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.btnPowerMenu.Name = "btnPowerMenu"
        Me.btnPowerMenu.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnExit
        '
        Me.btnExit.Caption = "Скрыть"
        Me.btnExit.Id = 21
        Me.btnExit.Name = "btnExit"
        AddHandler Me.btnExit.ItemClick, AddressOf Me.btnExit_ItemClick
        '
        'btnShutdown
        '
        Me.btnShutdown.Caption = "Неактивные"
        Me.btnShutdown.Id = 22
        Me.btnShutdown.Name = "btnShutdown"
        AddHandler Me.btnShutdown.ItemClick, AddressOf Me.btnShutdown_ItemClick
        '
        'btnLogOff
        '
        Me.btnLogOff.Caption = "Очистить кэш"
        Me.btnLogOff.Id = 23
        Me.btnLogOff.Name = "btnLogOff"
        AddHandler Me.btnLogOff.ItemClick, AddressOf Me.btnLogOff_ItemClick
        '
        'btnRestart
        '
        Me.btnRestart.Caption = "Исключить из сканирования"
        Me.btnRestart.Id = 24
        Me.btnRestart.LargeGlyph = CType(resources.GetObject("btnRestart.LargeGlyph"), System.Drawing.Image)
        Me.btnRestart.Name = "btnRestart"
        AddHandler Me.btnRestart.ItemClick, AddressOf Me.btnRestart_ItemClick
        '
        'btRevertChanges
        '
        Me.btRevertChanges.Caption = "На панели"
        Me.btRevertChanges.Id = 16
        Me.btRevertChanges.ImageIndex = 1
        Me.btRevertChanges.LargeGlyph = CType(resources.GetObject("btRevertChanges.LargeGlyph"), System.Drawing.Image)
        Me.btRevertChanges.Name = "btRevertChanges"
        AddHandler Me.btRevertChanges.ItemClick, AddressOf Me.btRevertChanges_ItemClick
        '
        'btRunCommand
        '
        Me.btRunCommand.Caption = "Неактивные"
        Me.btRunCommand.Id = 17
        Me.btRunCommand.Name = "btRunCommand"
        AddHandler Me.btRunCommand.ItemClick, AddressOf Me.btRunCommand_ItemClick
        '
        'btAbout
        '
        Me.btAbout.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.btAbout.Caption = "Сохранить сделанные ранее изменения в автозагрузку"
        Me.btAbout.Id = 18
        Me.btAbout.ImageIndex = 2
        Me.btAbout.LargeGlyph = CType(resources.GetObject("btAbout.LargeGlyph"), System.Drawing.Image)
        Me.btAbout.Name = "btAbout"
        AddHandler Me.btAbout.ItemClick, AddressOf Me.btAbout_ItemClick
        '
        'btScript
        '
        Me.btScript.Caption = StringDecoder.Decode("", 2)
        Me.btScript.Id = 37
        Me.btScript.ImageIndex = 3
        Me.btScript.Name = "btScript"
        AddHandler Me.btScript.ItemClick, AddressOf Me.btScript_ItemClick
        '
        'barAndDockingController
        '
        Me.barAndDockingController.AppearancesDocking.HidePanelButtonActive.BackColor = System.Drawing.Color.FromArgb(255, 255, 128)
        Me.barAndDockingController.AppearancesDocking.HidePanelButtonActive.Options.UseBackColor = True
        Me.barAndDockingController.AppearancesDocking.PanelCaptionActive.BackColor = System.Drawing.Color.FromArgb(255, 255, 128)
        Me.barAndDockingController.AppearancesDocking.PanelCaptionActive.Options.UseBackColor = True
        Me.barAndDockingController.LookAndFeel.SkinName = "Visual Studio 2013 Light"
        Me.barAndDockingController.LookAndFeel.UseDefaultLookAndFeel = False
        Me.barAndDockingController.PropertiesBar.AllowLinkLighting = False
        '
        'imageCollection
        '
        Me.imageCollection.ImageStream = CType(resources.GetObject("imageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.imageCollection.Images.SetKeyName(0, "hardware_error_icon.png")
        Me.imageCollection.Images.SetKeyName(1, "hardware_error_icon.png")
        Me.imageCollection.Images.SetKeyName(2, "microsoft windows.png")
        Me.imageCollection.Images.SetKeyName(3, "hdd.png")
        Me.imageCollection.Images.SetKeyName(4, "hardware_error_icon.png")
        '
        'bsiHardDisksInfo
        '
        Me.bsiHardDisksInfo.Caption = "Жесткие диски"
        Me.bsiHardDisksInfo.Id = 20
        Me.bsiHardDisksInfo.Name = "bsiHardDisksInfo"
        '
        'diskSmartButton
        '
        Me.diskSmartButton.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.diskSmartButton.Caption = "Неактивные"
        Me.diskSmartButton.Description = "Сканирование"
        Me.diskSmartButton.Id = 25
        Me.diskSmartButton.Name = "diskSmartButton"
        '
        'btnScan
        '
        Me.btnScan.Caption = "Разрешение экрана"
        Me.btnScan.Id = 38
        Me.btnScan.Name = "btnScan"
        AddHandler Me.btnScan.ItemClick, AddressOf Me.btnScan_ItemClick
        '
        'imageList1
        '
        Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList1.Images.SetKeyName(0, "ico_block.bmp")
        Me.imageList1.Images.SetKeyName(1, "List_of_planets.ico")
        Me.imageList1.Images.SetKeyName(2, "System.Remove.ico")
        Me.imageList1.Images.SetKeyName(3, "Help-(1).ico")
        Me.imageList1.Images.SetKeyName(4, "System.Remove.ico")
        Me.imageList1.Images.SetKeyName(5, "hardware_error_icon.ico")
        Me.imageList1.Images.SetKeyName(6, "List_of_planets.ico")
        Me.imageList1.Images.SetKeyName(7, "Services_Icon.ico")
        Me.imageList1.Images.SetKeyName(8, "hardware_error_icon.ico")
        '
        'repositoryItemMemoEdit1
        '
        Me.repositoryItemMemoEdit1.Name = "repositoryItemMemoEdit1"
        '
        'ribbonStatusBar1
        '
        Me.ribbonStatusBar1.ForeColor = System.Drawing.Color.FromArgb(21, 66, 139)
        Me.ribbonStatusBar1.ItemLinks.Add(Me.diskSmartButton)
        Me.ribbonStatusBar1.ItemLinks.Add(Me.btAbout)
        Me.ribbonStatusBar1.ItemLinks.Add(Me.btnScan)
        Me.ribbonStatusBar1.Location = New System.Drawing.Point(0, 630)
        Me.ribbonStatusBar1.Name = "ribbonStatusBar1"
        Me.ribbonStatusBar1.Ribbon = Me.ribbonControl1
        Me.ribbonStatusBar1.Size = New System.Drawing.Size(930, 32)
        '
        'popupMenu1
        '
        Me.popupMenu1.ItemLinks.Add(Me.btnPowerMenu)
        Me.popupMenu1.ItemLinks.Add(Me.btRevertChanges)
        Me.popupMenu1.ItemLinks.Add(Me.btRunCommand)
        Me.popupMenu1.ItemLinks.Add(Me.btAbout)
        Me.popupMenu1.Name = "popupMenu1"
        Me.popupMenu1.Ribbon = Me.ribbonControl1
        Me.popupMenu1.ShowCaption = True
        '
        'btMenuStart
        '
        Me.btMenuStart.Caption = "Пуск"
        Me.btMenuStart.Id = 2
        Me.btMenuStart.Name = "btMenuStart"
        '
        'ribbonPage1
        '
        Me.ribbonPage1.Name = "ribbonPage1"
        Me.ribbonPage1.Text = "v"
        '
        'pageGroup1
        '
        Me.pageGroup1.Name = "pageGroup1"
        Me.pageGroup1.ShowCaptionButton = False
        Me.pageGroup1.Text = "Информация"
        '
        'btnStartStop
        '
        Me.btnStartStop.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.btnStartStop.Caption = "Сохранение"
        Me.btnStartStop.Id = 1
        Me.btnStartStop.Name = "btnStartStop"
        '
        'barButtonGroup1
        '
        Me.barButtonGroup1.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.barButtonGroup1.Caption = "barButtonGroup1"
        Me.barButtonGroup1.Id = 29
        Me.barButtonGroup1.Name = "barButtonGroup1"
        '
        'timer1
        '
        Me.timer1.Interval = 500
        '
        'dockManager1
        '
        Me.dockManager1.AutoHideContainers.AddRange(New DevExpress.XtraBars.Docking.AutoHideContainer() {Me.autoHideContainer1})
        Me.dockManager1.Controller = Me.barAndDockingController1
        Me.dockManager1.Form = Me
        Me.dockManager1.TopZIndexControls.AddRange(New String() {StringDecoder.Decode("", 6), StringDecoder.Decode("", 2), StringDecoder.Decode("", 1), StringDecoder.Decode("", 1)})
        '
        'autoHideContainer1
        '
        Me.autoHideContainer1.BackColor = System.Drawing.Color.FromArgb(233, 237, 241)
        Me.autoHideContainer1.Controls.Add(Me.dockPanel1)
        Me.autoHideContainer1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.autoHideContainer1.ForeColor = System.Drawing.Color.FromArgb(21, 66, 139)
        Me.autoHideContainer1.Location = New System.Drawing.Point(0, 607)
        Me.autoHideContainer1.Name = "autoHideContainer1"
        Me.autoHideContainer1.Size = New System.Drawing.Size(930, 23)
        '
        'dockPanel1
        '
        Me.dockPanel1.Controls.Add(Me.ControlContainer1)
        Me.dockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.dockPanel1.FloatSize = New System.Drawing.Size(600, 168)
        Me.dockPanel1.FloatVertical = True
        Me.dockPanel1.ForeColor = System.Drawing.Color.White
        Me.dockPanel1.ID = New System.Guid("f2ca79ca-5d11-47d8-9f1f-61c60bbfa756")
        Me.dockPanel1.Location = New System.Drawing.Point(0, 0)
        Me.dockPanel1.Name = "dockPanel1"
        Me.dockPanel1.Options.AllowDockFill = False
        Me.dockPanel1.Options.AllowDockLeft = False
        Me.dockPanel1.Options.AllowDockRight = False
        Me.dockPanel1.Options.AllowDockTop = False
        Me.dockPanel1.Options.AllowFloating = False
        Me.dockPanel1.Options.FloatOnDblClick = False
        Me.dockPanel1.Options.ShowCloseButton = False
        Me.dockPanel1.OriginalSize = New System.Drawing.Size(200, 200)
        Me.dockPanel1.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.dockPanel1.SavedIndex = 0
        Me.dockPanel1.Size = New System.Drawing.Size(930, 200)
        Me.dockPanel1.Text = "Полноэкранный режим"
        Me.dockPanel1.Visibility = DevExpress.XtraBars.Docking.DockVisibility.AutoHide
        AddHandler Me.dockPanel1.MouseMove, AddressOf Me.Panel_MouseMove
        '
        'ControlContainer1
        '
        Me.ControlContainer1.Controls.Add(Me.dashboardDockResult)
        Me.ControlContainer1.Location = New System.Drawing.Point(4, 23)
        Me.ControlContainer1.Name = "ControlContainer1"
        Me.ControlContainer1.Size = New System.Drawing.Size(922, 173)
        Me.ControlContainer1.TabIndex = 0
        '
        'dashboardDockResult
        '
        Me.dashboardDockResult.AutoScroll = True
        Me.dashboardDockResult.BackColor = System.Drawing.Color.WhiteSmoke
        Me.dashboardDockResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dashboardDockResult.Location = New System.Drawing.Point(0, 0)
        Me.dashboardDockResult.Name = "dashboardDockResult"
        Me.dashboardDockResult.Size = New System.Drawing.Size(922, 173)
        Me.dashboardDockResult.TabIndex = 0
        AddHandler Me.dashboardDockResult.MouseMove, AddressOf Me.Panel_MouseMove
        '
        'barAndDockingController1
        '
        Me.barAndDockingController1.AppearancesDocking.ActiveTab.ForeColor = System.Drawing.Color.Navy
        Me.barAndDockingController1.AppearancesDocking.ActiveTab.Options.UseForeColor = True
        Me.barAndDockingController1.AppearancesDocking.PanelCaptionActive.ForeColor = System.Drawing.Color.Navy
        Me.barAndDockingController1.AppearancesDocking.PanelCaptionActive.Options.UseForeColor = True
        Me.barAndDockingController1.LookAndFeel.SkinName = "DevExpress Style"
        Me.barAndDockingController1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.barAndDockingController1.PropertiesBar.AllowLinkLighting = False
        '
        'popupMenu2
        '
        Me.popupMenu2.Name = "popupMenu2"
        Me.popupMenu2.Ribbon = Me.ribbonControl1
        '
        'panel1
        '
        Me.panel1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.ForeColor = System.Drawing.Color.Red
        Me.panel1.Location = New System.Drawing.Point(0, 52)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(930, 555)
        Me.panel1.TabIndex = 1
        '
        'imageCollection2
        '
        Me.imageCollection2.ImageStream = CType(resources.GetObject("imageCollection2.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(930, 662)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.autoHideContainer1)
        Me.Controls.Add(Me.ribbonStatusBar1)
        Me.Controls.Add(Me.ribbonControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(100, 100)
        Me.Name = "MainForm"
        Me.Ribbon = Me.ribbonControl1
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.StatusBar = Me.ribbonStatusBar1
        Me.Text = "Windows Manager"
        AddHandler Me.HelpButtonClicked, AddressOf Me.MainForm_HelpButtonClicked
        AddHandler Me.FormClosing, AddressOf Me.MainForm_FormClosing
        CType(Me.ribbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barAndDockingController, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.autoHideContainer1.ResumeLayout(False)
        Me.dockPanel1.ResumeLayout(False)
        Me.ControlContainer1.ResumeLayout(False)
        CType(Me.barAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imageCollection2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private components As System.ComponentModel.IContainer
    Private ribbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Private barAndDockingController As DevExpress.XtraBars.BarAndDockingController
    Private ribbonStatusBar1 As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Private btMenuStart As DevExpress.XtraBars.BarButtonItem
    Private ribbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Private pageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private btnStartStop As DevExpress.XtraBars.BarButtonItem
    Private popupMenu1 As DevExpress.XtraBars.PopupMenu
    Private btRevertChanges As DevExpress.XtraBars.BarButtonItem
    Private btRunCommand As DevExpress.XtraBars.BarButtonItem
    Private btAbout As DevExpress.XtraBars.BarButtonItem
    Private btnPowerMenu As DevExpress.XtraBars.BarSubItem
    Private bsiHardDisksInfo As DevExpress.XtraBars.BarLinkContainerItem
    Private btnExit As DevExpress.XtraBars.BarButtonItem
    Private btnShutdown As DevExpress.XtraBars.BarButtonItem
    Private btnLogOff As DevExpress.XtraBars.BarButtonItem
    Private btnRestart As DevExpress.XtraBars.BarButtonItem
    Private ApplicationMenu As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Private imageList1 As System.Windows.Forms.ImageList
    Private diskSmartButton As DevExpress.XtraBars.BarButtonItem
    Private barButtonGroup1 As DevExpress.XtraBars.BarButtonGroup
    Private repositoryItemMemoEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Private timer1 As System.Windows.Forms.Timer
    Private dockManager1 As DevExpress.XtraBars.Docking.DockManager
    Private dockPanel1 As DevExpress.XtraBars.Docking.DockPanel
    Private ControlContainer1 As DevExpress.XtraBars.Docking.ControlContainer
    Private dashboardDockResult As MainPanel
    Private barAndDockingController1 As DevExpress.XtraBars.BarAndDockingController
    Private autoHideContainer1 As DevExpress.XtraBars.Docking.AutoHideContainer
    Private btScript As DevExpress.XtraBars.BarButtonItem
    Private popupMenu2 As DevExpress.XtraBars.PopupMenu
    Private panel1 As System.Windows.Forms.Panel
    Private imageCollection As DevExpress.Utils.ImageCollection
    Private imageCollection2 As DevExpress.Utils.ImageCollection
    Private btnScan As DevExpress.XtraBars.BarButtonItem
End Class
