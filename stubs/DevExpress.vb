' Stand-in for the DevExpress ribbon, bar and docking library, which no registry serves:
' only the types and members that the program uses, drawn with plain Windows Forms controls.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace DevExpress.Utils
    Public Class InitComponent
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String
        ''' <summary>
        ''' Both init calls are empty in this stub, unlike DevExpress components, which hold back
        ''' layout and updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ImageCollectionStreamer
    End Class

    Public Class ImageCollection
        Inherits InitComponent
        ''' <summary>
        ''' The container argument is ignored here, while the DevExpress component adds itself to
        ''' the given container so that it is disposed with it.
        ''' </summary>
        Public Sub New(Optional container As IContainer = Nothing)
        End Sub
        ''' <summary>
        ''' ImageStream is only stored, and Images keeps key names by index with no images, unlike
        ''' DevExpress, where the collection holds the images read from the stream.
        ''' </summary>
        Public Property ImageStream As ImageCollectionStreamer
        Public ReadOnly Property Images As New KeyNames()
    End Class

    Public Class KeyNames
        Inherits Dictionary(Of Integer, String)
        Public Sub SetKeyName(index As Integer, name As String)
            Me(index) = name
        End Sub
    End Class

    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public ReadOnly Property Options As New AppearanceOptions()
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItem
        Inherits DevExpress.Utils.InitComponent
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItem
    End Class
End Namespace

Namespace DevExpress.XtraBars
    Public Enum BarItemVisibility
        Always
        Never
    End Enum
    Public Enum BarItemLinkAlignment
        Right
    End Enum
    Public Enum MenuDrawMode
        LargeImagesText
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Class BarManagerCategory
        ''' <summary>
        ''' Name and id are dropped in this stub, unlike DevExpress, where the category keeps them
        ''' as its Name and Guid.
        ''' </summary>
        Public Sub New(name As String, id As Guid)
        End Sub
    End Class

    Public Class LinkPersistInfo
        Public ReadOnly Property Item As BarItem
        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub
    End Class

    ''' <summary>The items shown in one place; each place draws them as buttons.</summary>
    Public Class BarItemLinks
        Inherits List(Of BarItem)
        Public Event Changed As EventHandler
        ''' <summary>
        ''' Add returns nothing in this stub, while the DevExpress link collection returns the
        ''' BarItemLink it creates for the item.
        ''' </summary>
        Public Shadows Sub Add(item As BarItem)
            MyBase.Add(item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class BarItem
        Inherits DevExpress.Utils.InitComponent
        Private ReadOnly buttons As New List(Of CheckBox)()
        Private captionValue As String, glyphValue As Image, visibilityValue As BarItemVisibility, downValue As Boolean
        Public Event ItemClick(sender As Object, e As ItemClickEventArgs)
        Public Property Id As Integer
        Public Property ImageIndex As Integer
        Public Property LargeImageIndex As Integer
        Public Property LargeGlyph As Image
        Public Property Alignment As BarItemLinkAlignment
        Public Property Description As String
        Public Property Tag As Object
        Public Property RibbonStyle As Ribbon.RibbonItemStyles
        Public Property Caption As String
            Get
                Return captionValue
            End Get
            Set(value As String)
                captionValue = value
                UpdateButtons()
            End Set
        End Property
        Public Property Glyph As Image
            Get
                Return glyphValue
            End Get
            Set(value As Image)
                glyphValue = value
                UpdateButtons()
            End Set
        End Property
        Public Property Visibility As BarItemVisibility
            Get
                Return visibilityValue
            End Get
            Set(value As BarItemVisibility)
                visibilityValue = value
                UpdateButtons()
            End Set
        End Property
        Public Property Down As Boolean
            Get
                Return downValue
            End Get
            Set(value As Boolean)
                downValue = value
                UpdateButtons()
            End Set
        End Property

        Public Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs())
        End Sub

        ''' <summary>Makes a new button that shows this item.</summary>
        Public Function CreateButton() As CheckBox
            Dim button As New CheckBox() With {.Appearance = Appearance.Button, .AutoCheck = False, .AutoSize = True, .Tag = Me,
                .TextImageRelation = TextImageRelation.ImageAboveText, .MinimumSize = New Size(60, 0)}
            AddHandler button.Click, Sub() OnButtonClick(button)
            buttons.Add(button)
            ShowOn(button)
            Return button
        End Function

        Protected Overridable Sub OnButtonClick(button As Control)
            PerformClick()
        End Sub

        Private Sub ShowOn(button As CheckBox)
            button.Text = captionValue
            button.Image = glyphValue
            button.Visible = visibilityValue <> BarItemVisibility.Never
            button.Checked = downValue
        End Sub

        Private Sub UpdateButtons()
            For Each button As CheckBox In buttons.ToArray()
                If button.IsDisposed Then
                    buttons.Remove(button)
                ElseIf button.InvokeRequired Then
                    button.BeginInvoke(New Action(Sub() ShowOn(button)))
                Else
                    ShowOn(button)
                End If
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarLinkContainerItem
        Inherits BarItem
    End Class

    Public Class BarButtonGroup
        Inherits BarItem
    End Class

    Public Class BarSubItem
        Inherits BarItem
        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)()
        Public Property MenuDrawMode As MenuDrawMode

        ''' <summary>Opens the linked items as a drop-down menu under the button.</summary>
        Protected Overrides Sub OnButtonClick(button As Control)
            Dim menu As New ContextMenuStrip()
            For Each info As LinkPersistInfo In LinksPersistInfo
                Dim item As BarItem = info.Item
                If item.Visibility <> BarItemVisibility.Never Then menu.Items.Add(item.Caption, item.Glyph, Sub() item.PerformClick())
            Next
            menu.Show(button, New Point(0, button.Height))
            PerformClick()
        End Sub
    End Class

    Public Class PopupMenu
        Inherits DevExpress.Utils.InitComponent
        Public Sub New(Optional container As IContainer = Nothing)
        End Sub
        Public ReadOnly Property ItemLinks As New BarItemLinks()
        Public Property Ribbon As Ribbon.RibbonControl
        Public Property ShowCaption As Boolean
    End Class

    Public Class LookAndFeel
        ''' <summary>
        ''' SkinName is only stored. This stub draws plain Windows Forms controls and applies no
        ''' skin, unlike DevExpress.
        ''' </summary>
        Public Property SkinName As String
        Public Property UseDefaultLookAndFeel As Boolean
    End Class

    Public Class AppearancesDocking
        Public ReadOnly Property HidePanelButtonActive As New DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property PanelCaptionActive As New DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property ActiveTab As New DevExpress.Utils.AppearanceObject()
    End Class

    Public Class PropertiesBar
        Public Property AllowLinkLighting As Boolean
    End Class

    Public Class BarAndDockingController
        Inherits DevExpress.Utils.InitComponent
        Public Sub New(Optional container As IContainer = Nothing)
        End Sub
        Public ReadOnly Property AppearancesDocking As New AppearancesDocking()
        Public ReadOnly Property LookAndFeel As New LookAndFeel()
        Public ReadOnly Property PropertiesBar As New PropertiesBar()
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon
    Public Enum RibbonItemStyles
        Large
    End Enum
    Public Enum ShowPageHeadersMode
        Hide
    End Enum
    Public Enum RibbonControlColorScheme
        Green
    End Enum
    Public Enum RibbonControlStyle
        Office2010
    End Enum

    Public Class RibbonForm
        Inherits Form
        ''' <summary>
        ''' Ribbon and StatusBar are only stored here. The form does not merge the ribbon into its
        ''' title bar as the DevExpress RibbonForm does.
        ''' </summary>
        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar
    End Class

    Public Class RibbonPageGroup
        Inherits DevExpress.Utils.InitComponent
        Public Property Text As String
        Public Property ShowCaptionButton As Boolean
        Public ReadOnly Property ItemLinks As New BarItemLinks()
    End Class

    Public Class RibbonPage
        Inherits DevExpress.Utils.InitComponent
        Public Property Text As String
        Public ReadOnly Property Groups As New List(Of RibbonPageGroup)()
    End Class

    Public Class ApplicationMenu
        Inherits PopupMenu
        Public Sub New(Optional container As IContainer = Nothing)
        End Sub
        Public Property ShowRightPane As Boolean
    End Class

    Public Class ToolbarLinks
        Public ReadOnly Property ItemLinks As New BarItemLinks()
    End Class

    Public Class ItemCollection
        Inherits List(Of BarItem)
    End Class

    ''' <summary>A row of page headers with the toolbar and the application menu, over a row with the selected page's buttons.</summary>
    Public Class RibbonControl
        Inherits Panel
        Implements ISupportInitialize
        Private ReadOnly headerRow As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 30}
        Private ReadOnly buttonRow As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Private selected As RibbonPage
        Public ReadOnly Property Pages As New ObservableCollection(Of RibbonPage)()
        Public ReadOnly Property Items As New ItemCollection()
        Public ReadOnly Property Toolbar As New ToolbarLinks()
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem()
        Public ReadOnly Property Categories As New List(Of BarManagerCategory)()
        Public ReadOnly Property RepositoryItems As New List(Of DevExpress.XtraEditors.Repository.RepositoryItem)()
        Public Property ApplicationButtonDropDownControl As ApplicationMenu
        Public Property Controller As BarAndDockingController
        Public Property Images As Object
        Public Property LargeImages As Object
        Public Property MaxItemId As Integer
        ''' <summary>
        ''' The mode is only stored, so page headers are always drawn, even with Hide, which in
        ''' DevExpress hides them.
        ''' </summary>
        Public Property ShowPageHeadersMode As ShowPageHeadersMode
        Public Property StatusBar As RibbonStatusBar
        Public Property ColorScheme As RibbonControlColorScheme
        Public Property RibbonStyle As RibbonControlStyle
        Public Property AutoSaveLayoutToXmlPath As String
        ''' <summary>
        ''' Both values are only stored. No layout is saved or restored here, unlike DevExpress,
        ''' which writes the layout to the path and reads it back.
        ''' </summary>
        Public Property AutoSaveLayoutToXml As Boolean

        Public Sub New()
            Dock = DockStyle.Top
            Controls.Add(buttonRow)
            Controls.Add(headerRow)
            AddHandler Pages.CollectionChanged, Sub(sender, e)
                                                    For Each page As RibbonPage In If(e.NewItems, New ArrayList())
                                                        For Each group As RibbonPageGroup In page.Groups
                                                            AddHandler group.ItemLinks.Changed, Sub() If page Is selected Then ShowHeaders()
                                                        Next
                                                    Next
                                                    ShowHeaders()
                                                End Sub
            AddHandler Toolbar.ItemLinks.Changed, Sub() ShowHeaders()
        End Sub

        Public Property SelectedPage As RibbonPage
            Get
                Return selected
            End Get
            Set(value As RibbonPage)
                selected = value
                ShowHeaders()
            End Set
        End Property

        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            ' Height is pinned at 100 whatever the caller asks, unlike the DevExpress ribbon,
            ' which sizes itself from its style and content.
            MyBase.SetBoundsCore(x, y, width, 100, specified)
        End Sub

        Private Sub ShowHeaders()
            If InvokeRequired Then
                If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(New Action(AddressOf ShowHeaders))
                Return
            End If
            If selected Is Nothing OrElse Not Pages.Contains(selected) Then selected = Pages.FirstOrDefault()
            Clear(headerRow)
            If ApplicationButtonDropDownControl IsNot Nothing Then
                Dim menuItem As New BarSubItem() With {.Caption = "≡"}
                For Each item As BarItem In ApplicationButtonDropDownControl.ItemLinks
                    menuItem.LinksPersistInfo.Add(New LinkPersistInfo(item))
                Next
                headerRow.Controls.Add(menuItem.CreateButton())
            End If
            For Each item As BarItem In Toolbar.ItemLinks
                headerRow.Controls.Add(item.CreateButton())
            Next
            For Each page As RibbonPage In Pages
                Dim header As New RadioButton() With {.Appearance = Appearance.Button, .AutoSize = True, .Text = page.Text, .Checked = page Is selected, .Tag = page}
                Dim target As RibbonPage = page
                AddHandler header.Click, Sub() SelectedPage = target
                headerRow.Controls.Add(header)
            Next
            ShowButtons()
        End Sub

        ''' <summary>Shows the buttons of the selected page's groups.</summary>
        Private Sub ShowButtons()
            Clear(buttonRow)
            If selected Is Nothing Then Return
            For Each group As RibbonPageGroup In selected.Groups
                For Each item As BarItem In group.ItemLinks
                    buttonRow.Controls.Add(item.CreateButton())
                Next
            Next
        End Sub

        Private Shared Sub Clear(row As Control)
            For Each child As Control In row.Controls.Cast(Of Control)().ToArray()
                child.Dispose()
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ShowHeaders()
        End Sub
    End Class

    ''' <summary>The item links as buttons along the bottom of the form.</summary>
    Public Class RibbonStatusBar
        Inherits FlowLayoutPanel
        Public ReadOnly Property ItemLinks As New BarItemLinks()
        Public Property Ribbon As RibbonControl
        Public Sub New()
            Dock = DockStyle.Bottom
            AddHandler ItemLinks.Changed, Sub()
                                              Controls.Clear()
                                              For Each item As BarItem In ItemLinks
                                                  Controls.Add(item.CreateButton())
                                              Next
                                          End Sub
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Docking
    Public Enum DockingStyle
        Bottom
    End Enum
    Public Enum DockVisibility
        Visible
        Hidden
        AutoHide
    End Enum

    Public Class DockPanelOptions
        Public Property AllowDockFill As Boolean
        Public Property AllowDockLeft As Boolean
        Public Property AllowDockRight As Boolean
        Public Property AllowDockTop As Boolean
        Public Property AllowFloating As Boolean
        Public Property FloatOnDblClick As Boolean
        Public Property ShowCloseButton As Boolean
    End Class

    Public Class DockManager
        Inherits DevExpress.Utils.InitComponent
        Public Sub New(Optional container As IContainer = Nothing)
        End Sub
        Public ReadOnly Property AutoHideContainers As New List(Of AutoHideContainer)()
        Public ReadOnly Property TopZIndexControls As New List(Of String)()
        Public Property Controller As BarAndDockingController
        Public Property Form As Form
    End Class

    ''' <summary>The strip along the form's edge that holds the captions of auto-hidden panels.</summary>
    Public Class AutoHideContainer
        Inherits Panel
    End Class

    Public Class ControlContainer
        Inherits Panel
    End Class

    ''' <summary>A panel whose caption stands along the bottom edge; a click on it shows or hides its content.</summary>
    Public Class DockPanel
        Inherits Panel
        Private ReadOnly captionButton As New Button() With {.Dock = DockStyle.Bottom, .Height = 23, .TextAlign = ContentAlignment.MiddleLeft, .ForeColor = SystemColors.ControlText}
        Private visibilityValue As DockVisibility = DockVisibility.Visible
        Private panelSize As Size = New Size(200, 200)
        Public ReadOnly Property Options As New DockPanelOptions()
        ''' <summary>
        ''' Dock is only stored. The panel always fills its parent, unlike DevExpress, which docks
        ''' the panel to the named edge.
        ''' </summary>
        Public Shadows Property Dock As DockingStyle
        Public Property FloatSize As Size
        Public Property FloatVertical As Boolean
        Public Property ID As Guid
        Public Property OriginalSize As Size
        Public Property SavedDock As DockingStyle
        Public Property SavedIndex As Integer
        Public Property Expanded As Boolean

        Public Sub New()
            MyBase.Dock = DockStyle.Fill
            AddHandler captionButton.Click, Sub()
                                                Expanded = Not Expanded
                                                Arrange()
                                            End Sub
            Controls.Add(captionButton)
        End Sub

        Public Overrides Property Text As String
            Get
                Return captionButton.Text
            End Get
            Set(value As String)
                If captionButton.InvokeRequired Then
                    captionButton.BeginInvoke(New Action(Sub() captionButton.Text = value))
                Else
                    captionButton.Text = value
                End If
            End Set
        End Property

        Public Property Visibility As DockVisibility
            Get
                Return visibilityValue
            End Get
            Set(value As DockVisibility)
                ' AutoHide only collapses the panel to its caption in this stub, where DevExpress
                ' moves it into an auto-hide strip at the form's edge.
                visibilityValue = value
                Expanded = value = DockVisibility.Visible
                Arrange()
            End Set
        End Property

        Public Shadows Property Size As Size
            Get
                Return panelSize
            End Get
            Set(value As Size)
                panelSize = value
                Arrange()
            End Set
        End Property

        Public Sub HideImmediately()
            Expanded = False
            Arrange()
        End Sub

        ''' <summary>Sizes the holder: the caption alone, or the caption and the content.</summary>
        Private Sub Arrange()
            For Each child As Control In Controls
                If child IsNot captionButton Then child.Visible = Expanded : child.Dock = DockStyle.Fill
            Next
            captionButton.SendToBack()
            Visible = visibilityValue <> DockVisibility.Hidden
            If Parent IsNot Nothing Then Parent.Height = If(Expanded, panelSize.Height, captionButton.Height)
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            Arrange()
        End Sub
    End Class
End Namespace
