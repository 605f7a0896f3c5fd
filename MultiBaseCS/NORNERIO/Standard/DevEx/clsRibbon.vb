Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.Standard.RessourcenFiles

Namespace NORNERIO.Standard.DevEx
    ''' <summary>
    ''' Builds tabs, groups and buttons on a RibbonControl. Each button's Id is its menu constant, so
    ''' the click handler tells the commands apart by GetMenuConstants.
    ''' </summary>
    Public Class clsRibbon
        ''' <summary>The skins of the style menu; each value is the Id of its menu entry.</summary>
        Public Enum eStyles
            ''' <summary>
            ''' Every value is negative and each stands for one skin. AddStyleMenu uses each value
            ''' as the Id of its menu entry, and GetRibbonStyle maps it to the skin.
            ''' </summary>
            Temporär = -10001
            Office2019Colorful = -10002
            Office2019White = -10003
            Office2019Black = -10004
            Riegeln_Office365 = -10005
            ''' <summary>
            ''' MainStyle has the same value as Riegeln_Office365, which is -10005. Enum.GetValues
            ''' lists -10005 twice, and AddStyleMenu drops the repeat with Distinct.
            ''' GetRibbonStyle(MainStyle) falls into the Riegeln_Office365 case and gives "Office
            ''' 365".
            ''' </summary>
            MainStyle = Riegeln_Office365
            TheBezier = -10006
            Basic = -10007
        End Enum

        ''' <summary>
        ''' This is the ribbon that every item and page made by this class is added to. It is set
        ''' once, in the constructor.
        ''' </summary>
        Private ReadOnly _RibbonControl As RibbonControl

        Public Sub New(RibbonControl As RibbonControl)
            _RibbonControl = RibbonControl
        End Sub

        ''' <summary>Adds a tab; its Tag keeps the value passed, as passed.</summary>
        Public Function AddTab(Caption As String, ID As Object, Name As String, KeyTip As String, Category As String, Description As String,
                               Role As AccessibleRole, Visible As Boolean) As RibbonPage
            ' ID goes into Tag unchanged as an Object. The page is added after the others, so tabs
            ' follow the order of the calls.
            Dim page As New RibbonPage With {.Text = Caption, .Name = Name, .KeyTip = KeyTip, .Tag = ID, .Visible = Visible}
            _RibbonControl.Pages.Add(page)
            Return page
        End Function

        Public Function AddGroup(Page As RibbonPage, Caption As String, ID As Integer, Description As String, Visible As Boolean) As RibbonPageGroup
            ' Name is built from ID, so ID 12 gives "Group_12", while Tag keeps the Integer 12.
            Dim group As New RibbonPageGroup With {.Text = Caption, .Name = "Group_" & ID, .Tag = ID, .Visible = Visible}
            Page.Groups.Add(group)
            Return group
        End Function

        Private Function AddButton(Group As RibbonPageGroup, Caption As String, ID As Integer, Description As String, SuperTipTitle As String,
                                   Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler, Shortcut As Keys) As BarButtonItem
            ' NewButton has already registered the button in the ribbon's Items, so the group only
            ' gets a link to it. GetButton finds it through Items.
            Dim item As BarButtonItem = NewButton(Caption, ID, Description, SuperTipTitle, Visibility, Enabled, Handler, Shortcut)
            Group.ItemLinks.Add(item)
            Return item
        End Function

        Private Function NewButton(Caption As String, ID As Integer, Description As String, SuperTipTitle As String,
                                   Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler, Shortcut As Keys) As BarButtonItem
            ' Id, Name and Tag all come from ID. For ID 305 this gives Id 305, Name "Button_305"
            ' and Tag the Integer 305. AccessibleName takes SuperTipTitle where it is not empty,
            ' otherwise Caption.
            Dim item As New BarButtonItem With {.Caption = Caption, .Id = ID, .Name = "Button_" & ID, .Tag = ID, .Hint = Description,
                                                .AccessibleName = If(SuperTipTitle <> "", SuperTipTitle, Caption),
                                                .AccessibleDescription = Description, .Visibility = Visibility, .Enabled = Enabled}
            ' The handler is optional. Without one, the click goes only to handlers attached
            ' elsewhere.
            If Handler IsNot Nothing Then AddHandler item.ItemClick, Handler
            ' A shortcut is set only where one is given; Keys.None leaves the item without one.
            If Shortcut <> Keys.None Then item.ItemShortcut = New BarShortcut(Shortcut)
            ' Registering the button in Items is what lets GetButton, ButtonIsEnabled and
            ' ButtonIsChecked reach it by Id later.
            _RibbonControl.Items.Add(item)
            Return item
        End Function

        ''' <summary>The menu of the application button.</summary>
        Public Function AddApplicationMenu() As ApplicationMenu
            ' The menu is bound to this ribbon and becomes the application button's drop-down. A
            ' second call replaces the first menu.
            Dim menu As New ApplicationMenu With {.Ribbon = _RibbonControl}
            _RibbonControl.ApplicationButtonDropDownControl = menu
            Return menu
        End Function

        Public Sub AddApplicationHeader(Menu As ApplicationMenu, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As Object,
                                        Icon32 As Object, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                        Visibility As BarItemVisibility, Enabled As Boolean)
            ' The header is registered in the ribbon's Items and then linked into the given menu,
            ' so it appears in call order among that menu's entries.
            Dim item As New BarHeaderItem With {.Caption = Caption, .Id = ID, .Name = "Header_" & ID, .Visibility = Visibility}
            _RibbonControl.Items.Add(item)
            Menu.ItemLinks.Add(item)
        End Sub

        Public Function AddApplicationButton(Menu As ApplicationMenu, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                             Icon32 As eIcons32, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                             Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler) As BarButtonItem
            ' The button is made by NewButton like group buttons are, so it is in Items and has
            ' Name "Button_" & ID. It is linked into the application menu instead of a group.
            Dim item As BarButtonItem = NewButton(Caption, ID, Description, SuperTipTitle, Visibility, Enabled, Handler, Shortcut)
            Menu.ItemLinks.Add(item)
            Return item
        End Function

        ''' <summary>A drop button; its entries are added with AddDropMenuItem.</summary>
        Public Function AddBigDropButton(Group As RibbonPageGroup, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                         Icon32 As eIcons32, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                         Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler) As BarSubItem
            ' Name is "Drop_" & ID and no Tag is set here, so GetMenuConstants answers with its
            ' Id. AddDropMenuItem links entries straight into this item's ItemLinks.
            Dim item As New BarSubItem With {.Caption = Caption, .Id = ID, .Name = "Drop_" & ID, .Hint = Description, .Visibility = Visibility,
                                             .Enabled = Enabled, .AccessibleName = If(SuperTipTitle <> "", SuperTipTitle, Caption)}
            If Handler IsNot Nothing Then AddHandler item.ItemClick, Handler
            ' The item is registered in the ribbon first and then linked into the group.
            _RibbonControl.Items.Add(item)
            Group.ItemLinks.Add(item)
            Return item
        End Function

        Public Function AddSmallDropDownButton(Group As RibbonPageGroup, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                               Icon32 As eIcons32, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                               Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler) As BarButtonItem
            ' The small drop-down button is an ordinary button made by AddButton. Its menu is
            ' built later by AddDropMenuItem, which keeps the entries in a BarSubItem stored in
            ' the button's Tag.
            Return AddButton(Group, Caption, ID, Description, SuperTipTitle, Visibility, Enabled, Handler, Shortcut)
        End Function

        ''' <summary>An entry of a drop button's menu (of a drop-down button's menu too).</summary>
        Public Function AddDropMenuItem(Parent As BarItem, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                        Description As String, Shortcut As Keys, KeyTip As String, Visibility As BarItemVisibility,
                                        Enabled As Boolean, Checked As Boolean, BeginGroup As Boolean, Style As BarButtonStyle,
                                        Handler As ItemClickEventHandler) As BarButtonItem
            ' SuperTipTitle is "", so AccessibleName falls back to Caption.
            Dim item As BarButtonItem = NewButton(Caption, ID, Description, "", Visibility, Enabled, Handler, Shortcut)
            item.ButtonStyle = Style
            ' Checked is kept in Down, which is the state ButtonIsChecked reads and writes.
            item.Down = Checked
            ' A drop button from AddBigDropButton takes entries directly. Any other parent gets
            ' them in the holder menu that DropDownMenu keeps in its Tag.
            If TypeOf Parent Is BarSubItem Then
                DirectCast(Parent, BarSubItem).ItemLinks.Add(item)
            Else
                ' Here the parent's Tag changes from the Integer ID that NewButton stored to a
                ' BarSubItem. GetMenuConstants still answers with the parent's Id, because that
                ' Tag is not a clsRibbonTag.
                DropDownMenu(Parent).ItemLinks.Add(item)
            End If
            Return item
        End Function

        ''' <summary>A drop-down button keeps its menu as a drop item in its Tag.</summary>
        Private Function DropDownMenu(Button As BarItem) As BarSubItem
            ' The holder is made only on the first call, replacing any Tag that is not a
            ' BarSubItem. Later calls reuse it, so entries collect in call order. Its caption is
            ' copied from the button at that moment.
            If Not TypeOf Button.Tag Is BarSubItem Then Button.Tag = New BarSubItem With {.Caption = Button.Caption}
            Return DirectCast(Button.Tag, BarSubItem)
        End Function

        Public Sub AddTooltipToStatusBarItem(Item As BarStaticItem, Text As String)
            ' The tooltip holds one item carrying the given text. Assigning it replaces any
            ' tooltip the status item had before.
            Dim tip As New DevExpress.Utils.SuperToolTip
            tip.Items.Add(New DevExpress.Utils.ToolTipItem With {.Text = Text})
            Item.SuperTip = tip
        End Sub

        Public Function AddBigButton(Group As RibbonPageGroup, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                     Icon32 As eIcons32, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                     Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler) As BarButtonItem
            ' Big and small buttons are built the same way here, both through AddButton with the
            ' same arguments.
            Return AddButton(Group, Caption, ID, Description, SuperTipTitle, Visibility, Enabled, Handler, Shortcut)
        End Function

        Public Function AddSmallButton(Group As RibbonPageGroup, Caption As String, ID As Integer, HelpContext As Integer, Icon16 As eIcons16,
                                       Icon32 As eIcons32, Description As String, SuperTipTitle As String, Shortcut As Keys, KeyTip As String,
                                       Visibility As BarItemVisibility, Enabled As Boolean, Handler As ItemClickEventHandler) As BarButtonItem
            Return AddButton(Group, Caption, ID, Description, SuperTipTitle, Visibility, Enabled, Handler, Shortcut)
        End Function

        ''' <summary>Adds the drop button "Design" with one entry per skin.</summary>
        Public Sub AddStyleMenu(Group As RibbonPageGroup, Handler As ItemClickEventHandler)
            ' The style menu gets no Id. It is linked into the group only after all its entries
            ' are added.
            Dim menu As New BarSubItem With {.Caption = "Design", .Name = "StyleMenu"}
            _RibbonControl.Items.Add(menu)
            ' Distinct drops the repeated -10005 of MainStyle, so there is one entry for each of
            ' the seven distinct values.
            For Each style As eStyles In [Enum].GetValues(GetType(eStyles)).Cast(Of eStyles)().Distinct()
                ' GetRibbonStyle covers every distinct value, so Name is never read off Nothing
                ' here. For Office2019White this gives Id -10003, Name "Style_-10003" and Caption
                ' "Office 2019 White".
                Dim item As New BarButtonItem With {.Caption = GetRibbonStyle(style).Name, .Id = style, .Name = "Style_" & CInt(style)}
                ' Every style entry shares the one handler, which can tell them apart by Id.
                AddHandler item.ItemClick, Handler
                _RibbonControl.Items.Add(item)
                menu.ItemLinks.Add(item)
            Next
            Group.ItemLinks.Add(menu)
        End Sub

        Public Function GetButton(ID As Integer) As BarBaseButtonItem
            ' Items are searched in the order they were added. The first button-type item with the
            ' Id wins, and Nothing is returned where none has it.
            Return _RibbonControl.Items.OfType(Of BarBaseButtonItem)().FirstOrDefault(Function(i) i.Id = ID)
        End Function

        Public Property ButtonIsEnabled(ID As Integer) As Boolean
            Get
                ' ID must belong to a button in Items. For an unknown ID, GetButton gives Nothing
                ' and reading Enabled throws.
                Return GetButton(ID).Enabled
            End Get
            Set(value As Boolean)
                ' The same rule holds for writing: the ID must match a button, or setting Enabled
                ' throws.
                GetButton(ID).Enabled = value
            End Set
        End Property

        Public Property ButtonIsChecked(ID As Integer) As Boolean
            Get
                ' Down is also set by AddDropMenuItem's Checked argument, so this reads the state
                ' given there.
                Return GetButton(ID).Down
            End Get
            Set(value As Boolean)
                ' An unknown ID makes GetButton return Nothing, and setting Down then throws.
                GetButton(ID).Down = value
            End Set
        End Property

        Public Function GetMenuConstants(sender As Object, e As ItemClickEventArgs) As Integer
            ' A clsRibbonTag in Tag takes precedence over the Id. A button made by NewButton has
            ' an Integer in its Tag, so for ID 305 this falls through and 305 comes from Id.
            If TypeOf e.Item.Tag Is clsRibbonTag Then Return DirectCast(e.Item.Tag, clsRibbonTag).MenuConstants
            Return e.Item.Id
        End Function

        ''' <summary>The skin of a style, or Nothing where the value names no style.</summary>
        Public Function GetRibbonStyle(Style As eStyles) As SkinStyle
            ' Every named value maps to one skin name. MainStyle shares a case with
            ' Riegeln_Office365 because the two values are equal.
            Select Case Style
                Case eStyles.Temporär : Return New SkinStyle("Office 2019 Colorful (temporär)")
                Case eStyles.Office2019Colorful : Return New SkinStyle("Office 2019 Colorful")
                Case eStyles.Office2019White : Return New SkinStyle("Office 2019 White")
                Case eStyles.Office2019Black : Return New SkinStyle("Office 2019 Black")
                Case eStyles.Riegeln_Office365 : Return New SkinStyle("Office 365")
                Case eStyles.TheBezier : Return New SkinStyle("The Bezier")
                Case eStyles.Basic : Return New SkinStyle("Basic")
            End Select
            ' A value outside the enum, such as 0 cast to eStyles, matches no case and gives
            ' Nothing.
            Return Nothing
        End Function
    End Class

    ''' <summary>What a ribbon item carries in its Tag: its command number.</summary>
    Public Class clsRibbonTag
        ''' <summary>
        ''' GetMenuConstants returns this number, in place of the item's Id, for any item whose Tag
        ''' holds a clsRibbonTag.
        ''' </summary>
        Public Property MenuConstants As Integer
    End Class
End Namespace
