' Stand-in for DevExpress WinForms (XtraBars.Ribbon), which cannot be had here: the ribbon is a
' row of tab pages holding groups of buttons; the status bar is a row of labels.
Imports System.ComponentModel
Imports DevExpress.XtraBars

Namespace DevExpress.XtraBars.Ribbon
    Public Enum RibbonQuickAccessToolbarLocation
        [Default] = 0
        Above = 1
        Below = 2
        Hidden = 3
    End Enum

    Public Class IconOptions
        Private ReadOnly _Form As Form
        Friend Sub New(form As Form)
            _Form = form
        End Sub
        Public Property Icon As Icon
            Get
                Return _Form.Icon
            End Get
            Set(value As Icon)
                If value IsNot Nothing Then _Form.Icon = value
            End Set
        End Property
    End Class

    Public Class RibbonForm
        Inherits Form

        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar
        Public Property AllowFormGlass As DevExpress.Utils.DefaultBoolean
        Public ReadOnly Property IconOptions As IconOptions

        Public Sub New()
            IconOptions = New IconOptions(Me)
            AddHandler Application.Idle, AddressOf KeepFocus
        End Sub

        ''' <summary>Under Mono an active window whose focused control was hidden or removed gets no keys; it then takes the focus itself.</summary>
        Private Sub KeepFocus(sender As Object, e As EventArgs)
            If ActiveForm Is Me AndAlso Not ContainsFocus Then Focus()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler Application.Idle, AddressOf KeepFocus
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A page or group of the ribbon: a caption that can be hidden; Changed tells the ribbon to show it anew.</summary>
    Public MustInherit Class RibbonElement
        Inherits Component
        Private _Visible As Boolean = True
        Private _Text As String = ""
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Event Changed As EventHandler
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
                OnChanged()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                OnChanged()
            End Set
        End Property
        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonElementCollection(Of T As RibbonElement)
        Inherits ObjectModel.Collection(Of T)
        Public Event CollectionChanged As EventHandler
        Public Sub AddRange(elements As T())
            For Each e As T In elements
                Add(e)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            AddHandler item.Changed, Sub() RaiseEvent CollectionChanged(Me, EventArgs.Empty)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonPageGroup
        Inherits RibbonElement
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
        Public Sub New()
            AddHandler ItemLinks.CollectionChanged, Sub() OnChanged()
        End Sub
    End Class

    Public Class RibbonPage
        Inherits RibbonElement
        Public Property KeyTip As String = ""
        Public ReadOnly Property Groups As New RibbonElementCollection(Of RibbonPageGroup)
        Public Sub New()
            AddHandler Groups.CollectionChanged, Sub() OnChanged()
        End Sub
    End Class

    ''' <summary>Builds the WinForms controls that show bar item links, and keeps them in step with their items.</summary>
    Friend Module LinkControls
        Friend Function Create(link As BarItemLink, manager As BarManager) As Control
            Dim item As BarItem = link.Item
            Dim c As Control
            If TypeOf item Is BarStaticItem Then
                Dim st = DirectCast(item, BarStaticItem)
                c = New Label With {.AutoSize = st.AutoSize <> BarStaticItemSize.None, .Width = st.Width, .Height = 20,
                                    .Padding = New Padding(4, 4, 4, 0), .ImageAlign = ContentAlignment.MiddleLeft}
                AddHandler c.DoubleClick, Sub() st.PerformDoubleClick()
            ElseIf TypeOf item Is BarEditItem Then
                Dim ed = DirectCast(item, BarEditItem)
                Dim combo = TryCast(ed.Edit, DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
                c = If(combo IsNot Nothing, New ComboBox With {.DataSource = combo.Items.ToList()}, New TextBox)
                c.Width = ed.Width
                If combo IsNot Nothing Then
                    ' A combo's value is taken when an entry is chosen or the typed text is confirmed with Enter.
                    AddHandler DirectCast(c, ComboBox).SelectionChangeCommitted, Sub() ed.EditValue = DirectCast(c, ComboBox).SelectedItem
                    AddHandler c.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then ed.EditValue = c.Text
                Else
                    ' A text box's value is taken when it is confirmed with Enter or the box is left.
                    AddHandler c.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then ed.EditValue = c.Text
                    AddHandler c.Validated, Sub() If Not Equals(ed.EditValue, c.Text) Then ed.EditValue = c.Text
                End If
            Else
                Dim b As New CheckBox With {.Appearance = Appearance.Button, .AutoSize = True, .AutoCheck = False,
                                            .MinimumSize = New Size(0, 28)}
                If TypeOf item Is BarSubItem Then
                    AddHandler b.Click, Sub() ShowMenu(DirectCast(item, BarSubItem).ItemLinks, b)
                Else
                    AddHandler b.Click, Sub() item.PerformClick()
                End If
                c = b
            End If
            c.AccessibleName = item.AccessibleName
            AddHandler c.MouseEnter, Sub() manager?.SetHighlightedLink(link)
            AddHandler c.MouseLeave, Sub() manager?.SetHighlightedLink(Nothing)
            Dim update As EventHandler = Nothing
            update = Sub()
                         If c.IsDisposed Then
                             RemoveHandler item.Changed, update
                             Exit Sub
                         End If
                         If TypeOf item Is BarEditItem Then
                             If Not c.Focused Then c.Text = If(DirectCast(item, BarEditItem).EditValue, "").ToString()
                         Else
                             c.Text = OneLine(item.Caption)
                         End If
                         If TypeOf c Is Label Then DirectCast(c, Label).Image = item.ImageOptions.Image
                         Tips.SetToolTip(c, If(item.SuperTip?.ToString(), item.Hint))
                         c.Enabled = item.Enabled
                         c.Visible = item.IsVisible
                         If TypeOf c Is CheckBox AndAlso TypeOf item Is BarBaseButtonItem Then DirectCast(c, CheckBox).Checked = DirectCast(item, BarBaseButtonItem).Down
                     End Sub
            AddHandler item.Changed, update
            update(item, EventArgs.Empty)
            Return c
        End Function

        ''' <summary>A caption written over two lines ("Lizenz" &amp; vbNewLine &amp; "aktualisieren") shown on one.</summary>
        Private Function OneLine(caption As String) As String
            Return caption.Replace(vbCr, "").Replace(vbLf, " ")
        End Function

        Private ReadOnly Tips As New ToolTip

        Friend Sub ShowMenu(links As BarItemLinkCollection, owner As Control)
            Dim menu As New ContextMenuStrip
            FillMenu(menu.Items, links)
            menu.Show(owner, New Point(0, owner.Height))
        End Sub

        Friend Sub FillMenu(items As ToolStripItemCollection, links As BarItemLinkCollection)
            For Each link As BarItemLink In links
                Dim item As BarItem = link.Item
                If Not item.IsVisible Then Continue For
                Dim mi As New ToolStripMenuItem(OneLine(item.Caption)) With {.Enabled = item.Enabled AndAlso Not TypeOf item Is BarHeaderItem, .Tag = item}
                If TypeOf item Is BarBaseButtonItem Then mi.Checked = DirectCast(item, BarBaseButtonItem).Down
                If TypeOf item Is BarSubItem Then
                    FillMenu(mi.DropDownItems, DirectCast(item, BarSubItem).ItemLinks)
                Else
                    AddHandler mi.Click, Sub() item.PerformClick()
                End If
                items.Add(mi)
            Next
        End Sub
    End Module

    ''' <summary>The menu of the application button.</summary>
    Public Class ApplicationMenu
        Inherits Component
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
        Public Property Ribbon As RibbonControl
    End Class

    ''' <summary>The ribbon: the application button and one tab page per visible RibbonPage, its groups side by side.</summary>
    Public Class RibbonControl
        Inherits UserControl
        Implements ISupportInitialize

        ' Not a tab stop: Mono's TabControl fails when it takes the focus while its last page goes.
        Private ReadOnly _Tabs As New TabControl With {.Dock = DockStyle.Fill, .TabStop = False}
        Private ReadOnly _AppButton As New Button With {.Dock = DockStyle.Left, .Width = 100, .Visible = False, .Name = "ApplicationButton"}
        Private _ApplicationCaption As String = ""
        Private _Dirty As Boolean = True
        Private _Selected As RibbonPage

        Public ReadOnly Property Pages As New RibbonElementCollection(Of RibbonPage)
        Public ReadOnly Property Items As New BarItems
        Public ReadOnly Property Manager As New BarManager
        ''' <summary>
        ''' ExpandCollapseItem is a plain button item that nothing places on the ribbon or handles,
        ''' so the ribbon cannot be minimized in this stub, unlike DevExpress, where this item
        ''' collapses the ribbon to its page tabs.
        ''' </summary>
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar
        Public Property ShowApplicationButton As DevExpress.Utils.DefaultBoolean
        Public Property ApplicationButtonText As String = ""
        ''' <summary>
        ''' ApplicationButtonKeyTip, like the pages' KeyTip, is only stored: this stub shows no key
        ''' tips when Alt is pressed, unlike the DevExpress ribbon.
        ''' </summary>
        Public Property ApplicationButtonKeyTip As String = ""
        Public Property ApplicationButtonDropDownControl As ApplicationMenu
        Public ReadOnly Property RepositoryItems As New List(Of DevExpress.XtraEditors.Repository.RepositoryItem)
        ''' <summary>Shown as the title of the window that holds the ribbon.</summary>
        Public Property ApplicationCaption As String
            Get
                Return _ApplicationCaption
            End Get
            Set(value As String)
                _ApplicationCaption = value
                ShowCaption()
            End Set
        End Property

        Public Property SelectedPage As RibbonPage
            Get
                Return _Selected
            End Get
            Set(value As RibbonPage)
                _Selected = value
                For Each tp As TabPage In _Tabs.TabPages
                    If tp.Tag Is value Then _Tabs.SelectedTab = tp
                Next
            End Set
        End Property
        Public Property ShowToolbarCustomizeItem As Boolean
        ''' <summary>
        ''' ToolbarLocation is only stored, and this stub builds no quick access toolbar at all,
        ''' whereas DevExpress shows one above or below the ribbon, or hides it, according to this
        ''' value.
        ''' </summary>
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property AllowCustomization As Boolean
        Public Property ShowDisplayOptionsMenuButton As DevExpress.Utils.DefaultBoolean
        ''' <summary>
        ''' AutoSize is only stored and shadows the control's own property, so the ribbon keeps the
        ''' fixed height of 160 set in New and again after every Rebuild, whereas DevExpress sizes
        ''' the ribbon to its content.
        ''' </summary>
        Public Shadows Property AutoSize As Boolean

        Public Sub New()
            Dock = DockStyle.Top
            Height = 160
            Controls.Add(_Tabs)
            Controls.Add(_AppButton)
            AddHandler _AppButton.Click, Sub()
                                             If ApplicationButtonDropDownControl IsNot Nothing Then LinkControls.ShowMenu(ApplicationButtonDropDownControl.ItemLinks, _AppButton)
                                         End Sub
            AddHandler Pages.CollectionChanged, AddressOf MarkDirty
            ' Remembered so that a rebuild keeps the tab the user chose.
            AddHandler _Tabs.SelectedIndexChanged, Sub()
                                                       If _Tabs.SelectedTab IsNot Nothing Then _Selected = DirectCast(_Tabs.SelectedTab.Tag, RibbonPage)
                                                   End Sub
        End Sub

        Private Sub MarkDirty(sender As Object, e As EventArgs)
            If _Dirty Then Exit Sub
            _Dirty = True
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Rebuild))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            ShowCaption()
            Rebuild()
            If _Window Is Nothing AndAlso FindForm() IsNot Nothing Then
                _Window = FindForm()
                _Window.KeyPreview = True
                AddHandler _Window.KeyDown, AddressOf Window_KeyDown
            End If
        End Sub
        Private _Window As Form

        ''' <summary>A key that the window's own handlers left unhandled presses the visible, enabled item whose shortcut it is.</summary>
        Private Sub Window_KeyDown(sender As Object, e As KeyEventArgs)
            If e.Handled Then Exit Sub
            Dim item As BarItem = Items.Cast(Of BarItem)().FirstOrDefault(Function(i) i.ItemShortcut IsNot Nothing AndAlso i.ItemShortcut.Key = e.KeyData AndAlso i.IsVisible AndAlso i.Enabled)
            If item Is Nothing Then Exit Sub
            e.Handled = True
            item.PerformClick()
        End Sub

        Private Sub ShowCaption()
            If _ApplicationCaption <> "" AndAlso FindForm() IsNot Nothing Then FindForm().Text = _ApplicationCaption
        End Sub

        Private Sub Rebuild()
            If Not _Dirty Then Exit Sub
            _Dirty = False
            _AppButton.Text = ApplicationButtonText
            _AppButton.Visible = ShowApplicationButton = DevExpress.Utils.DefaultBoolean.True
            Dim selected As RibbonPage = _Selected
            _Tabs.SuspendLayout()
            For Each tp As TabPage In _Tabs.TabPages
                tp.Dispose()
            Next
            _Tabs.TabPages.Clear()
            For Each page As RibbonPage In Pages
                If Not page.Visible Then Continue For
                Dim tp As New TabPage(page.Text) With {.Tag = page}
                Dim row As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True}
                For Each group As RibbonPageGroup In page.Groups
                    If Not group.Visible Then Continue For
                    Dim box As New GroupBox With {.Text = group.Text}
                    Dim x As Integer = 6, y As Integer = 18, colWidth As Integer = 0
                    For Each link As BarItemLink In group.ItemLinks
                        Dim c As Control = LinkControls.Create(link, Manager)
                        c.Margin = Padding.Empty
                        Dim size As Size = c.GetPreferredSize(Size.Empty)
                        If TypeOf link.Item Is BarEditItem Then size.Width = c.Width
                        If y + size.Height > 112 Then
                            x += colWidth + 4
                            y = 18
                            colWidth = 0
                        End If
                        c.SetBounds(x, y, size.Width, size.Height)
                        y += size.Height + 3
                        colWidth = Math.Max(colWidth, size.Width)
                        box.Controls.Add(c)
                    Next
                    box.Size = New Size(x + colWidth + 8, 120)
                    row.Controls.Add(box)
                Next
                tp.Controls.Add(row)
                _Tabs.TabPages.Add(tp)
                If page Is selected Then _Tabs.SelectedTab = tp
            Next
            _Tabs.ResumeLayout()
            Height = 160
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, unlike DevExpress, where the ribbon holds
        ''' back its updates until EndInit; here changes are gathered instead by the dirty flag and
        ''' applied by Rebuild once the handle exists.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The status bar: its item links as labels in a row.</summary>
    Public Class RibbonStatusBar
        Inherits FlowLayoutPanel

        Public Property Ribbon As RibbonControl
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 24
            WrapContents = False
            AddHandler ItemLinks.CollectionChanged, AddressOf Rebuild
        End Sub

        Private Sub Rebuild(sender As Object, e As EventArgs)
            Controls.Clear()
            For Each link As BarItemLink In ItemLinks
                Controls.Add(LinkControls.Create(link, Ribbon?.Manager))
            Next
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class RepositoryItemMemoEdit
        Implements ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextBox
        Public ReadOnly Property Properties As New RepositoryItemMemoEdit
        Public Property MenuManager As Object
        Public Sub New()
            Multiline = True
            ScrollBars = ScrollBars.Vertical
        End Sub
    End Class
End Namespace
