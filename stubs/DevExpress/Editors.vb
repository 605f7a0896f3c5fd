' Stand-in for DevExpress WinForms (XtraEditors, XtraLayout, XtraNavBar, Utils.Animation), which cannot be
' had here: editors are their WinForms twins, the layout control places its items' controls in rows or
' columns under the groups' captions, the navigation bar shows the active group's content above one
' header button per group, and the waiting indicator is a label laid over its control.
Imports System.ComponentModel

Namespace DevExpress.Utils
    Public Enum GroupStyle
        [Default] = 0
        Title = 1
        Light = 2
        Simple = 3
    End Enum

    Public Enum GroupElementLocation
        [Default] = 0
        BeforeText = 1
        AfterText = 2
    End Enum

    Public Class ToolTipItem
        Public Property Text As String = ""
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of ToolTipItem)
        Public Overrides Function ToString() As String
            Return String.Join(vbNewLine, Items.Select(Function(i) i.Text))
        End Function
    End Class
End Namespace

Namespace DevExpress.LookAndFeel
    ''' <summary>The palettes of the vector skins, as skin styles.</summary>
    Public Class SkinSvgPalette
        Public Class WXICompact
            Public Shared ReadOnly Property OfficeWhite As New SkinStyle("WXI Compact - Office White")
        End Class
    End Class

    Public Class LookAndFeelSettings
        Public Property UseDefaultLookAndFeel As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraBars.Docking2010
    Public Enum ButtonStyle
        PushButton = 0
        CheckButton = 1
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        HideTextEditor = 1
        DisableTextEditor = 2
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItem
        Inherits Component
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public Property CharacterCasing As CharacterCasing
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemTextEdit
        Public Property TextEditStyle As Controls.TextEditStyles
        Public ReadOnly Property Items As New List(Of Object)
    End Class
End Namespace

Namespace DevExpress.XtraEditors.ButtonPanel
    Public Interface IBaseButton
        Property Caption As String
        Property Visible As Boolean
        Property Enabled As Boolean
    End Interface
End Namespace

Namespace DevExpress.XtraEditors.ButtonsPanelControl
    Public Class ButtonImageOptions
        Public Property Image As Image
    End Class

    ''' <summary>A button in a layout group's header; shown as text after the group's caption.</summary>
    Public Class GroupBoxButton
        Implements ButtonPanel.IBaseButton
        Private _Caption As String = ""
        Private _Visible As Boolean = True
        Friend Event Changed As EventHandler

        ''' <summary>
        ''' Only caption, visible and enabled are kept, and the image, style, tooltip, width, check
        ''' state, tag and group index arguments are dropped, whereas DevExpress keeps them on the
        ''' button.
        ''' </summary>
        Public Sub New(caption As String, useCaption As Boolean, imageOptions As ButtonImageOptions, style As DevExpress.XtraBars.Docking2010.ButtonStyle,
                       toolTip As String, width As Integer, enabled As Boolean, superTip As Object, useImage As Boolean, isChecked As Boolean,
                       visible As Boolean, tag As Object, groupIndex As Integer)
            _Caption = caption
            _Visible = visible
            Me.Enabled = enabled
        End Sub

        Public Property Caption As String Implements ButtonPanel.IBaseButton.Caption
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Visible As Boolean Implements ButtonPanel.IBaseButton.Visible
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Enabled As Boolean Implements ButtonPanel.IBaseButton.Enabled
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize
        ''' <summary>
        ''' Shadows the WinForms BorderStyle, so the value is only stored and no border is drawn
        ''' from it, unlike DevExpress, which paints the panel's border by this setting.
        ''' </summary>
        Public Shadows Property BorderStyle As Controls.BorderStyles
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.LookAndFeelSettings
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PictureEdit
        Inherits PictureBox
    End Class

    Public Class SimpleButton
        Inherits Button
        Public Property StyleController As Object
    End Class

    Public Class HyperlinkLabelControl
        Inherits Label
        Public Property StyleController As Object
        Public Sub New()
            AutoSize = True
            ForeColor = Color.Blue
            Cursor = Cursors.Hand
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraLayout.Utils
    Public Enum LayoutVisibility
        Always = 0
        Never = 1
    End Enum

    Public Structure Padding
        Public Property Left As Integer
        Public Property Right As Integer
        Public Property Top As Integer
        Public Property Bottom As Integer
        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub
    End Structure
End Namespace

Namespace DevExpress.XtraLayout
    Public Enum SplitterItemFixedStyles
        None = 0
        Left = 1
        Right = 2
    End Enum

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    Public MustInherit Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String = ""
        Public Property Location As Point
        Public Property Size As Size
        Public Property Padding As Utils.Padding
        Public Property Spacing As Utils.Padding
        Public Property TextVisible As Boolean = True
        Public Property CustomizationFormText As String = ""
        Public Property Enabled As Boolean = True
        Public Property BestFitWeight As Integer = 100
        Public Overridable Property Text As String
        ''' <summary>Raised when an item is shown or hidden, so that the layouts place their items again.</summary>
        Friend Shared Event VisibilityChanged As EventHandler
        Private _Visibility As Utils.LayoutVisibility

        Public Property Visibility As Utils.LayoutVisibility
            Get
                Return _Visibility
            End Get
            Set(value As Utils.LayoutVisibility)
                _Visibility = value
                RaiseEvent VisibilityChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem
        Public Property Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class

    Public Class SplitterItem
        Inherits BaseLayoutItem
        Public Property FixedStyle As SplitterItemFixedStyles
        Public Property AllowHotTrack As Boolean
    End Class

    ''' <summary>A group of layout items; with its borders visible it shows its caption and header buttons above them.</summary>
    Public Class LayoutControlGroup
        Inherits BaseLayoutItem
        Friend ReadOnly Header As New Label With {.AutoSize = False, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft,
                                                    .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public ReadOnly Property CustomHeaderButtons As New HeaderButtons(Me)
        Public Property EnableIndentsWithoutBorders As DevExpress.Utils.DefaultBoolean
        Public Property GroupBordersVisible As Boolean = True
        Public Property GroupStyle As DevExpress.Utils.GroupStyle
        Public Property HeaderButtonsLocation As DevExpress.Utils.GroupElementLocation

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                UpdateHeader()
            End Set
        End Property

        Friend ReadOnly Property ShowsHeader As Boolean
            Get
                Return GroupBordersVisible AndAlso TextVisible
            End Get
        End Property

        Friend Sub UpdateHeader()
            Dim extra As String = String.Join("  ", CustomHeaderButtons.Where(Function(b) b.Visible AndAlso b.Caption <> "").Select(Function(b) b.Caption))
            Header.Text = Text & If(extra = "", "", "   –   " & extra)
        End Sub

        Public Class HeaderButtons
            Inherits List(Of XtraEditors.ButtonPanel.IBaseButton)
            Private ReadOnly _Group As LayoutControlGroup
            Friend Sub New(group As LayoutControlGroup)
                _Group = group
            End Sub
            Public Overloads Sub AddRange(buttons As XtraEditors.ButtonPanel.IBaseButton())
                For Each b In buttons
                    Add(b)
                    If TypeOf b Is XtraEditors.ButtonsPanelControl.GroupBoxButton Then
                        AddHandler DirectCast(b, XtraEditors.ButtonsPanelControl.GroupBoxButton).Changed, Sub() _Group.UpdateHeader()
                    End If
                Next
                _Group.UpdateHeader()
            End Sub
        End Class
    End Class

    ''' <summary>Places the controls of its items: the items of a group side by side when they stand in one row, else one below the other; the last one takes the room that is left.</summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize
        Public Property Root As LayoutControlGroup
        Public Property AllowCustomization As Boolean
        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm

        Public Sub New()
            AddHandler BaseLayoutItem.VisibilityChanged, AddressOf Relayout
        End Sub

        Private Sub Relayout(sender As Object, e As EventArgs)
            If Not IsDisposed Then PerformLayout()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler BaseLayoutItem.VisibilityChanged, AddressOf Relayout
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If Root IsNot Nothing Then Arrange(Root, ClientRectangle)
        End Sub

        ''' <summary>
        ''' Places items by order alone: if a group's shown items share one Location.Y they go left
        ''' to right by Location.X, else top to bottom by Location.Y, and the last takes what is
        ''' left. Padding, BestFitWeight and splitters play no part, unlike DevExpress, which sizes
        ''' and places items from its own layout tree.
        ''' </summary>
        Private Sub Arrange(item As BaseLayoutItem, r As Rectangle, Optional Hidden As Boolean = False)
            Hidden = Hidden OrElse item.Visibility = Utils.LayoutVisibility.Never
            If TypeOf item Is LayoutControlItem Then
                Dim c As Control = DirectCast(item, LayoutControlItem).Control
                If c IsNot Nothing Then
                    ' Clears the control's Dock so that the bounds set next are not overridden by
                    ' docking.
                    c.Dock = DockStyle.None
                    c.Bounds = r
                    c.Visible = Not Hidden
                End If
                Exit Sub
            End If
            Dim g = TryCast(item, LayoutControlGroup)
            If g Is Nothing Then Exit Sub
            If g.ShowsHeader Then
                ' The caption is a real Label added to this panel, so it appears among Controls,
                ' unlike DevExpress, which paints group captions itself.
                If g.Header.Parent IsNot Me Then Controls.Add(g.Header)
                g.Header.Bounds = New Rectangle(r.X, r.Y, r.Width, g.Header.Height)
                r = New Rectangle(r.X, r.Y + g.Header.Height, r.Width, Math.Max(0, r.Height - g.Header.Height))
            End If
            If Hidden Then
                g.Header.Visible = False
                For Each it In g.Items
                    Arrange(it, Rectangle.Empty, True)
                Next
                Exit Sub
            End If
            g.Header.Visible = g.ShowsHeader
            For Each it In g.Items.Where(Function(i) i.Visibility = Utils.LayoutVisibility.Never)
                Arrange(it, Rectangle.Empty, True)
            Next
            Dim shown = g.Items.Where(Function(i) i.Visibility <> Utils.LayoutVisibility.Never).ToList()
            If shown.Count = 0 Then Exit Sub
            Dim horizontal As Boolean = shown.Select(Function(i) i.Location.Y).Distinct().Count() = 1 AndAlso shown.Count > 1
            Dim ordered = shown.OrderBy(Function(i) If(horizontal, i.Location.X, i.Location.Y)).ToList()
            Dim pos As Integer = If(horizontal, r.X, r.Y)
            For n As Integer = 0 To ordered.Count - 1
                Dim it As BaseLayoutItem = ordered(n)
                Dim last As Boolean = n = ordered.Count - 1
                If horizontal Then
                    Dim w As Integer = If(last, r.Right - pos, it.Size.Width)
                    Arrange(it, New Rectangle(pos, r.Y, Math.Max(0, w), r.Height))
                    pos += w
                Else
                    Dim h As Integer = If(last, r.Bottom - pos, it.Size.Height)
                    ' With more than one item in a column, a control's row height comes from its
                    ' preferred height plus Spacing.Bottom and 4, not from the item's Size. For
                    ' example, a preferred height of 20 with Spacing.Bottom of 2 gives a row of
                    ' 26.
                    If ordered.Count > 1 AndAlso TypeOf it Is LayoutControlItem AndAlso DirectCast(it, LayoutControlItem).Control IsNot Nothing Then
                        h = DirectCast(it, LayoutControlItem).Control.GetPreferredSize(Size.Empty).Height + it.Spacing.Bottom + 4
                    End If
                    Arrange(it, New Rectangle(r.X, pos, r.Width, Math.Max(0, h)))
                    pos += h
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empty in this stub, so nothing is held back between BeginInit and EndInit, unlike
        ''' DevExpress, which defers layout until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraNavBar
    Public Enum LinkSelectionModeType
        None = 0
        OneInGroup = 1
        AllGroups = 2
    End Enum

    Public Enum NavBarViewKind
        [Default] = 0
        ExplorerBar = 1
        SideBar = 2
        NavigationPane = 3
    End Enum

    Public Enum NavBarGroupStyle
        [Default] = 0
        SmallIconsText = 1
        LargeIconsText = 2
        ControlContainer = 3
    End Enum

    Public Class NavGroupImageOptions
        Public Property LargeImage As Image
        Public Property SmallImage As Image
    End Class

    Public Class OptionsNavPane
        Public Property ExpandedWidth As Integer
        Public Property ShowOverflowButton As Boolean = True
        Public Property ShowHeaderText As Boolean = True
        Public Property ShowExpandButton As Boolean = True
    End Class

    Public Class NavBarItem
        Inherits Component
        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Sub New()
        End Sub
        Public Sub New(caption As String)
            Me.Caption = caption
        End Sub
        ''' <summary>
        ''' A plain EventHandler that receives empty arguments here, whereas in DevExpress this
        ''' event passes arguments that name the clicked link.
        ''' </summary>
        Public Event LinkClicked As EventHandler
        Friend Sub PerformClick()
            RaiseEvent LinkClicked(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class NavBarGroupControlContainer
        Inherits Panel
    End Class

    Public Class NavBarGroup
        Inherits Component
        Private _Visible As Boolean = True
        Friend Event Changed As EventHandler
        Public Property Name As String = ""
        Public Property Caption As String = ""
        Public Property Expanded As Boolean
        Public Property Tag As Object
        Public Property GroupStyle As NavBarGroupStyle
        Public ReadOnly Property ImageOptions As New NavGroupImageOptions
        Public ReadOnly Property ControlContainer As New NavBarGroupControlContainer With {.Dock = DockStyle.Fill}
        Public ReadOnly Property ItemLinks As New List(Of NavBarItem)
        Public Sub New()
        End Sub
        Public Sub New(caption As String)
            Me.Caption = caption
        End Sub
        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class NavBarGroupEventArgs
        Inherits EventArgs
        Public ReadOnly Property Group As NavBarGroup
        Public Sub New(group As NavBarGroup)
            Me.Group = group
        End Sub
    End Class

    Public Delegate Sub NavBarGroupEventHandler(sender As Object, e As NavBarGroupEventArgs)

    Public Class NavGroupCollection
        Inherits ObjectModel.Collection(Of NavBarGroup)
        Friend Event CollectionChanged As EventHandler
        Default Public Overloads ReadOnly Property Item(name As String) As NavBarGroup
            Get
                Return Me.FirstOrDefault(Function(g) g.Name = name)
            End Get
        End Property
        Protected Overrides Sub InsertItem(index As Integer, item As NavBarGroup)
            MyBase.InsertItem(index, item)
            AddHandler item.Changed, Sub() RaiseEvent CollectionChanged(Me, EventArgs.Empty)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class NavItemCollection
        Inherits ObjectModel.Collection(Of NavBarItem)
        Public Overloads Function Add() As NavBarItem
            Dim item As New NavBarItem
            Add(item)
            Return item
        End Function
    End Class

    ''' <summary>The navigation pane: the active group's content, below it one header button per visible group.</summary>
    Public Class NavBarControl
        Inherits Panel
        Implements ISupportInitialize
        Private ReadOnly _Content As New Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly _Headers As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        ''' <summary>The least room the active group's items keep above the group buttons (at least half the bar); beyond it the buttons scroll.</summary>
        Private Const cMinContentHeight As Integer = 120
        Private ReadOnly _Caption As New Label With {.Dock = DockStyle.Top, .Height = 26, .TextAlign = ContentAlignment.MiddleLeft,
                                                      .Font = New Font(SystemFonts.DefaultFont.FontFamily, 10, FontStyle.Bold)}
        Private _ActiveGroup As NavBarGroup

        Public ReadOnly Property Groups As New NavGroupCollection
        Public ReadOnly Property Items As New NavItemCollection
        Public ReadOnly Property OptionsNavPane As New OptionsNavPane
        Public Property AllowHorizontalResizing As DevExpress.Utils.DefaultBoolean
        Public Property LinkSelectionMode As LinkSelectionModeType
        Public Property NavigationPaneGroupClientHeight As Integer
        Public Property NavigationPaneMaxVisibleGroups As Integer
        Public Property NavigationPaneOverflowPanelUseSmallImages As Boolean
        Public Property PaintStyleKind As NavBarViewKind
        Public Property StoreDefaultPaintStyleName As Boolean
        Public Shadows Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
        Public Event ActiveGroupChanged As NavBarGroupEventHandler

        Public Sub New()
            Controls.Add(_Content)
            Controls.Add(_Caption)
            Controls.Add(_Headers)
            AddHandler Groups.CollectionChanged, Sub() RefreshHeaders()
        End Sub

        Public Property ActiveGroup As NavBarGroup
            Get
                Return _ActiveGroup
            End Get
            Set(value As NavBarGroup)
                If value Is _ActiveGroup Then Exit Property
                _ActiveGroup = value
                ShowActiveGroup()
                RaiseEvent ActiveGroupChanged(Me, New NavBarGroupEventArgs(value))
            End Set
        End Property

        Private Sub ShowActiveGroup()
            _Content.Controls.Clear()
            _Caption.Text = If(_ActiveGroup?.Caption, "")
            If _ActiveGroup Is Nothing Then Exit Sub
            If _ActiveGroup.GroupStyle = NavBarGroupStyle.ControlContainer Then
                _Content.Controls.Add(_ActiveGroup.ControlContainer)
            Else
                Dim list As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
                For Each item As NavBarItem In _ActiveGroup.ItemLinks
                    Dim link As New LinkLabel With {.Text = item.Caption, .AutoSize = True, .Name = "NavBarItem_" & item.Name}
                    Dim clicked As NavBarItem = item
                    AddHandler link.LinkClicked, Sub() clicked.PerformClick()
                    list.Controls.Add(link)
                Next
                _Content.Controls.Add(list)
            End If
            RefreshHeaders()
        End Sub

        Private Sub RefreshHeaders()
            _Headers.SuspendLayout()
            _Headers.Controls.Clear()
            For Each g As NavBarGroup In Groups
                If Not g.Visible Then Continue For
                Dim group As NavBarGroup = g
                Dim b As New Button With {.Text = g.Caption, .Image = g.ImageOptions.SmallImage, .ImageAlign = ContentAlignment.MiddleLeft,
                                          .TextAlign = ContentAlignment.MiddleLeft, .TextImageRelation = TextImageRelation.ImageBeforeText,
                                          .Width = Math.Max(100, Width - 6 - SystemInformation.VerticalScrollBarWidth), .Height = 24, .Margin = New Padding(1), .Name = "NavBarGroup_" & g.Name,
                                          .Font = New Font(SystemFonts.DefaultFont, If(g Is _ActiveGroup, FontStyle.Bold, FontStyle.Regular))}
                AddHandler b.Click, Sub() ActiveGroup = group
                _Headers.Controls.Add(b)
            Next
            _Headers.ResumeLayout()
            FitHeaders()
        End Sub

        Private Sub FitHeaders()
            Dim wanted As Integer = _Headers.Controls.Cast(Of Control)().Sum(Function(c) c.Height + c.Margin.Vertical) + 4
            ' The buttons keep their full height only while the content keeps the larger of 120
            ' and half the bar. For example, a bar 400 high with its 26-high caption leaves the
            ' buttons at most 400 - 26 - 200 = 174, and they scroll beyond that.
            _Headers.Height = Math.Max(0, Math.Min(wanted, Height - _Caption.Height - Math.Max(cMinContentHeight, Height \ 2)))
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            For Each c As Control In _Headers.Controls
                c.Width = Math.Max(100, Width - 6 - SystemInformation.VerticalScrollBarWidth)
            Next
            FitHeaders()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Animation
    Public Enum WaitingAnimatorType
        [Default] = 0
        Line = 1
        Ring = 2
        Ellipse = 3
    End Enum

    Public Class WaitingIndicatorProperties
        Public Property Caption As String = ""
        Public Property Description As String = ""
        Public Property ShowCaption As Boolean = True
        Public Property ShowDescription As Boolean = True
        Public Property ContentAlignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property AnimationElementCount As Integer
    End Class

    Public Class LineWaitingIndicatorProperties
        Inherits WaitingIndicatorProperties
    End Class

    Public Class RingWaitingIndicatorProperties
        Inherits WaitingIndicatorProperties
    End Class

    Public Class Transition
        Public Property Control As Control
        Public ReadOnly Property LineWaitingIndicatorProperties As New LineWaitingIndicatorProperties
        Public ReadOnly Property RingWaitingIndicatorProperties As New RingWaitingIndicatorProperties
        Public ReadOnly Property WaitingIndicatorProperties As New WaitingIndicatorProperties
    End Class

    Public Class TransitionCollection
        Inherits List(Of Transition)
        Default Public Overloads ReadOnly Property Item(control As Control) As Transition
            Get
                Return Me.FirstOrDefault(Function(t) t.Control Is control)
            End Get
        End Property
    End Class

    ''' <summary>The waiting indicator: a label with the caption laid over the control until it is stopped.</summary>
    Public Class TransitionManager
        Inherits Component
        Private _Indicator As Label
        Public ReadOnly Property Transitions As New TransitionCollection

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        ''' <summary>
        ''' Only Caption and ContentAlignment are used, while Description, ShowCaption,
        ''' ShowDescription and AnimationElementCount are ignored and nothing moves. DevExpress, by
        ''' contrast, draws an animated indicator over the control.
        ''' </summary>
        Public Sub StartWaitingIndicator(control As Control, properties As WaitingIndicatorProperties)
            StopWaitingIndicator()
            _Indicator = New Label With {.Name = "WaitingIndicator", .Text = properties.Caption, .AutoSize = False, .Dock = DockStyle.Fill,
                                         .TextAlign = properties.ContentAlignment, .BackColor = SystemColors.Control}
            control.Controls.Add(_Indicator)
            _Indicator.BringToFront()
            _Indicator.Refresh()
        End Sub

        Public Sub StopWaitingIndicator()
            If _Indicator Is Nothing Then Exit Sub
            _Indicator.Parent?.Controls.Remove(_Indicator)
            _Indicator.Dispose()
            _Indicator = Nothing
        End Sub
    End Class
End Namespace
