' Stand-in for DevExpress WinForms (XtraBars), which cannot be had here: bar items, links and the
' bar manager, with the members the programs use. Buttons raise ItemClick when clicked.
Imports System.ComponentModel

Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum
End Namespace

Namespace DevExpress.LookAndFeel
    ''' <summary>A skin by name.</summary>
    Public Class SkinStyle
        Public ReadOnly Property Name As String
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>The application-wide look and feel; a skin is a stored choice.</summary>
    Public Class UserLookAndFeel
        Public Shared ReadOnly Property [Default] As New UserLookAndFeel
        Public Property SkinName As String = ""

        ''' <summary>
        ''' Only the skin's name is stored and no control is repainted, unlike DevExpress, where
        ''' setting a skin restyles every control that follows the default look and feel.
        ''' </summary>
        Public Sub SetSkinStyle(style As SkinStyle)
            If style Is Nothing Then Exit Sub
            SkinName = style.Name
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars
    Public Enum BarItemVisibility
        Always = 0
        Never = 1
        OnlyInCustomizing = 2
        OnlyInRuntime = 3
    End Enum

    Public Enum BarItemLinkAlignment
        [Default] = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum BarStaticItemSize
        None = 0
        Content = 1
        Spring = 2
    End Enum

    Public Enum BarButtonStyle
        [Default] = 0
        DropDown = 1
        Check = 2
        CheckDropDown = 3
    End Enum

    Public Class BarItemImageOptions
        Public Property Image As Image
        Public Property LargeImage As Image
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub
    End Class

    ''' <summary>A command of a ribbon, menu or status bar; its links show it on screen.</summary>
    Public Class BarItem
        Inherits Component

        Private _Caption As String = ""
        Private _Enabled As Boolean = True
        Private _Visibility As BarItemVisibility = BarItemVisibility.Always

        Public Property Id As Integer
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property Hint As String = ""
        Public Property Alignment As BarItemLinkAlignment
        Public Property AccessibleRole As AccessibleRole
        Public Property AccessibleName As String
        Public Property AccessibleDescription As String
        Public Property SuperTip As DevExpress.Utils.SuperToolTip
        ''' <summary>The key that presses the item in the window of its ribbon.</summary>
        Public Property ItemShortcut As BarShortcut
        Public ReadOnly Property ImageOptions As New BarItemImageOptions
        Public ReadOnly Property Links As New List(Of BarItemLink)

        ''' <summary>Raised when a shown property changes, so that the controls showing the item follow.</summary>
        Public Event Changed As EventHandler
        Public Event ItemClick As ItemClickEventHandler
        Public Event ItemDoubleClick As ItemClickEventHandler

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = If(value, "")
                OnChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                OnChanged()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _Visibility
            End Get
            Set(value As BarItemVisibility)
                _Visibility = value
                OnChanged()
            End Set
        End Property

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return _Visibility = BarItemVisibility.Always OrElse _Visibility = BarItemVisibility.OnlyInRuntime
            End Get
        End Property

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Overridable Function CreateLink() As BarItemLink
            Return New BarItemLink(Me)
        End Function

        Public Overridable Sub PerformClick()
            If Not Enabled Then Exit Sub
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, If(Links.Count > 0, Links(0), Nothing)))
        End Sub
        Friend Sub PerformDoubleClick()
            RaiseEvent ItemDoubleClick(Me, New ItemClickEventArgs(Me, If(Links.Count > 0, Links(0), Nothing)))
        End Sub
    End Class
    Public Class BarShortcut
        Public ReadOnly Property Key As Keys
        Public Sub New(Key As Keys)
            Me.Key = Key
        End Sub
    End Class
    Public Class BarStaticItem
        Inherits BarItem
        Public Property Width As Integer
        Public Property MinWidth As Integer
        Public Property MaxWidth As Integer
        Public Property AutoSize As BarStaticItemSize = BarStaticItemSize.Content
        Public Property Border As DevExpress.XtraEditors.Controls.BorderStyles
        Public Property TextAlignment As StringAlignment
    End Class
    ''' <summary>A caption that heads a part of a menu.</summary>
    Public Class BarHeaderItem
        Inherits BarItem
    End Class
    ''' <summary>An editor in a bar; EditValue is what it shows.</summary>
    Public Class BarEditItem
        Inherits BarItem
        Private _EditValue As Object
        Public Property Edit As DevExpress.XtraEditors.Repository.RepositoryItem
        Public Property Width As Integer = 100
        Public Event EditValueChanged As EventHandler
        Public Property EditValue As Object
            Get
                Return _EditValue
            End Get
            Set(value As Object)
                _EditValue = value
                OnChanged()
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class BarBaseButtonItem
        Inherits BarItem

        Private _Down As Boolean

        Public Property Down As Boolean
            Get
                Return _Down
            End Get
            Set(value As Boolean)
                _Down = value
                OnChanged()
            End Set
        End Property
    End Class

    Public Class BarButtonItem
        Inherits BarBaseButtonItem
        Public Property ButtonStyle As BarButtonStyle

        ''' <summary>A check button changes its state before it reports the click.</summary>
        Public Overrides Sub PerformClick()
            If Enabled AndAlso ButtonStyle = BarButtonStyle.Check Then Down = Not Down
            MyBase.PerformClick()
        End Sub

        Friend Overrides Function CreateLink() As BarItemLink
            Return New BarButtonItemLink(Me)
        End Function
    End Class

    ''' <summary>A drop item: its links open as a menu.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property ItemLinks As New BarItemLinkCollection

        Friend Overrides Function CreateLink() As BarItemLink
            Return New BarSubItemLink(Me)
        End Function
    End Class

    Public Class BarSubItemLink
        Inherits BarItemLink

        Public Property KeyTip As String = ""

        Friend Sub New(item As BarItem)
            MyBase.New(item)
        End Sub
    End Class

    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Friend Sub New(item As BarItem)
            Me.Item = item
            item.Links.Add(Me)
        End Sub
    End Class

    Public Class BarButtonItemLink
        Inherits BarItemLink
        Friend Sub New(item As BarItem)
            MyBase.New(item)
        End Sub
    End Class

    Public Class BarItemLinkCollection
        Inherits ObjectModel.Collection(Of BarItemLink)

        Public Event CollectionChanged As EventHandler

        Public Overloads Function Add(item As BarItem) As BarItemLink
            Dim link As BarItemLink = item.CreateLink()
            MyBase.Add(link)
            Return link
        End Function

        Public Sub AddRange(items As BarItem())
            For Each item As BarItem In items
                Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Only insertions raise CollectionChanged here, so Remove, Clear and index sets pass
        ''' silently, unlike DevExpress, whose link collection also reports removals.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As BarItemLink)
            MyBase.InsertItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Link As BarItemLink
        Public Sub New(link As BarItemLink)
            Me.Link = link
        End Sub
    End Class

    Public Delegate Sub HighlightedLinkChangedEventHandler(sender As Object, e As HighlightedLinkChangedEventArgs)

    Public Class BarManager
        Inherits Component

        Private _Highlighted As BarItemLink

        Public Event HighlightedLinkChanged As HighlightedLinkChangedEventHandler

        ''' <summary>Called by the controls that show links when the pointer enters or leaves one.</summary>
        Public Sub SetHighlightedLink(link As BarItemLink)
            If link Is _Highlighted Then Exit Sub
            _Highlighted = link
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link))
        End Sub
    End Class

    Public Class BarItems
        Inherits ObjectModel.Collection(Of BarItem)

        Public Sub AddRange(items As BarItem())
            For Each item As BarItem In items
                Add(item)
            Next
        End Sub
    End Class
End Namespace
