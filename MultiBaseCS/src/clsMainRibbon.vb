Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.GIS
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraNavBar
Imports iconsAndImages = NORNERIO.Standard.RessourcenFiles

''' <summary>
''' Builds the application menu, the ribbon tabs and the status bar for one RibbonControl. Every
''' command is wired to the single click handler given to the constructor, so the handler tells
''' commands apart by the menu constant passed after each caption. Which commands exist depends on the
''' edition stored in cAppType.
''' </summary>
Public Class clsMainRibbon

    ''' <summary>
    ''' Every builder in this class adds its items, repository editors and links to this one
    ''' control, and GetRibbonPageByTag searches its Pages. Only the constructor assigns it.
    ''' TabVisible checks it for Nothing. CreateRibbon, the Create_ helpers, Select_ModulTab and
    ''' CreateStatusBar use it without any check, so they need an instance that was built with a
    ''' real control.
    ''' </summary>
    Private _RibbonControl As RibbonControl

    Private _Res As New NORNERIO.Standard.RessourcenFiles.clsRessourcen
    ''' <summary>
    ''' Helper built around the same control in the constructor. All tabs, groups, buttons, drop
    ''' buttons, menu entries and the application menu are created through it. It also turns an
    ''' eStyles value into the skin name that RibbonStyle and PrepareMainRibbon pass on to
    ''' SetSkinStyle.
    ''' </summary>
    Private _Ribbon As NORNERIO.Standard.DevEx.clsRibbon
    ''' <summary>
    ''' This is only a stored default. The skin changes only when the RibbonStyle setter or
    ''' PrepareMainRibbon passes this value through GetRibbonStyle to SetSkinStyle. Until one of
    ''' them runs, the initial value has no visible effect.
    ''' </summary>
    Private _RibbonStyle As NORNERIO.Standard.DevEx.clsRibbon.eStyles = NORNERIO.Standard.DevEx.clsRibbon.eStyles.Riegeln_Office365

#Region "Konstanten"

    ''' <summary>
    ''' Pages are matched by comparing their tag with these values, so every tab needs a distinct
    ''' number. The descriptions hold the German display names.
    ''' </summary>
    Public Enum eRibbonTabs
        ''' <summary>
        ''' Values run without gaps from 1 to 29. CreateRibbon itself builds pages only for Browser,
        ''' Eingabe, Importe, Stammdaten, OrteUndGebiete and Regionen. For every other member,
        ''' GetRibbonPageByTag finds a page only if the control holds one carrying that tag.
        ''' </summary>
        <ComponentModel.Description("MultiBaseCS")> MultiBaseCS = 1
        <ComponentModel.Description("Browser")> Browser = 2
        <ComponentModel.Description("Import")> Import = 3
        <ComponentModel.Description("Export")> Export = 4
        <ComponentModel.Description("Extras")> Extras = 5
        <ComponentModel.Description("Hilfe")> Hilfe = 6
        <ComponentModel.Description("Explorer")> Explorer = 7
        <ComponentModel.Description("Stammdaten")> Stammdaten = 8
        <ComponentModel.Description("Orte und Gebiete")> OrteUndGebiete = 9
        ''' <summary>
        ''' The member is named Regionen, while the description and the tab caption in CreateRibbon
        ''' read «Räumliche Einheiten». Code in this class matches tabs by the member value, not by
        ''' this text.
        ''' </summary>
        <ComponentModel.Description("Räumliche Einheiten")> Regionen = 10
        ''' <summary>
        ''' The same split applies to FileManager, whose description and module menu caption are
        ''' «Bilder und Dokumente».
        ''' </summary>
        <ComponentModel.Description("Bilder und Dokumente")> FileManager = 11
        <ComponentModel.Description("Importe")> Importe = 12
        <ComponentModel.Description("Eingabe")> Eingabe = 13
        <ComponentModel.Description("Gruppenansicht")> Gruppenansicht = 14
        <ComponentModel.Description("Korrekturliste")> Korrekturliste = 15
        <ComponentModel.Description("BatBase")> BatBase = 16
        <ComponentModel.Description("BirdBase")> BirdBase = 17
        <ComponentModel.Description("Liste")> Liste = 18
        <ComponentModel.Description("Karte")> Karte = 19
        <ComponentModel.Description("Kartenexport")> Kartenexport = 20
        <ComponentModel.Description("Auswertung")> Auswertung = 21
        <ComponentModel.Description("Etikettendruck")> Etiketten = 22
        <ComponentModel.Description("WebTile-Karte")> WebTileKarte = 23
        <ComponentModel.Description("Erweiterungen")> Erweiterungen = 24
        <ComponentModel.Description("Fischkataster")> Fischkataster = 25
        <ComponentModel.Description("Monitoring Wolf")> MonitoringWolf = 26
        <ComponentModel.Description("FFH-Monitoring")> FFHMonitoring = 27
        <ComponentModel.Description("Referenzpflege")> ReferenzPflege = 28
        <ComponentModel.Description("Briefe")> Briefe = 29
    End Enum

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' The click handler and the edition are only stored here; nothing is built until CreateRibbon.
    ''' cAppType has no setter, so a different edition needs a new instance.
    ''' </summary>
    Sub New(ByRef RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl, ByVal menuClickHandler As ItemClickEventHandler, ByVal AppType As clsEnums.eAppType)
        ' The control is stored before the helper is built from it two steps later. From then on
        ' both refer to the same RibbonControl for the lifetime of this instance.
        _RibbonControl = RibbonControl

        ' Stored once and handed to nearly every item at the moment it is created. Items keep the
        ' handler they were built with, so it must be in place before CreateRibbon runs. This
        ' class offers no way to swap it afterwards.
        Menu_Clicked = menuClickHandler
        _Ribbon = New NORNERIO.Standard.DevEx.clsRibbon(_RibbonControl)
        ' Read only while items are being built. Each edition check in CreateRibbon and in the
        ' Create_ helpers compares against this value at that moment, so the finished ribbon
        ' reflects the edition passed here.
        cAppType = AppType
    End Sub

    ''' <summary>
    ''' The setter applies the skin to UserLookAndFeel.Default. That is the application-wide
    ''' default, so every DevExpress control using the default look and feel changes, not just this
    ''' ribbon. Assigning _RibbonStyle directly would skip this step.
    ''' </summary>
    Public Property RibbonStyle() As NORNERIO.Standard.DevEx.clsRibbon.eStyles
        Get
            ' Returns the last value stored through this property, or the field default. A skin
            ' set directly on UserLookAndFeel from outside is not reflected here.
            Return _RibbonStyle
        End Get
        Set
            ' The field is written first, so a later PrepareMainRibbon call reapplies this same
            ' style and does not fall back to the default.
            _RibbonStyle = Value
            ' GetRibbonStyle translates the enum into the skin name that SetSkinStyle expects.
            ' PrepareMainRibbon makes the identical call with the stored field.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(_Ribbon.GetRibbonStyle(_RibbonStyle))
        End Set
    End Property

#End Region

#Region "Sonstiges"

    ''' <summary>
    ''' Raised only from StatusBarEx_DoubleClick. CreateStatusBar attaches that method to the row
    ''' count and federal state item and to the system error item, so nothing raises this event
    ''' before CreateStatusBar has run.
    ''' </summary>
    Public Event StatusBar_DoubleClick(sender As Object, e As ItemClickEventArgs)
    ''' <summary>
    ''' Stays Nothing until Create_Modulauswahl runs, and then doubles as the flag that stops a
    ''' second build. RibbonGroupAddModulauswahl links this same object into every further tab, so
    ''' any change to its entries shows on all of them.
    ''' </summary>
    Private _DropButtonModulauswahl As BarSubItem
    ''' <summary>
    ''' Same pattern for the federal state button. It is Nothing until Create_Bundesland runs, and
    ''' after that it is the one item that RibbonGroupAddBundesland links into the Eingabe, Import
    ''' and Stammdaten tabs.
    ''' </summary>
    Private _DropButtonBundesland As BarSubItem
    Public Delegate Sub RibbonMenuClickHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)
    ''' <summary>
    ''' The single handler passed to almost every button and menu entry. Some buttons receive
    ''' Nothing instead: the drop buttons 2228 to 2231 and the map settings drop button on the
    ''' Eingabe tab. Clicks on those buttons themselves reach no command; only their entries do.
    ''' </summary>
    Private Menu_Clicked As ItemClickEventHandler
    ''' <summary>
    ''' Edition chosen at construction. Builders compare it with range_Advanced and
    ''' range_Professional. Most checks use greater-than, while the two filter groups test for
    ''' equality with range_Advanced, so editions below and above Advanced can end up on the same
    ''' branch there.
    ''' </summary>
    Private cAppType As clsEnums.eAppType

    ''' <summary>
    ''' Nothing until CreateRibbon has run Create_Eingabe_Tools. Code that reads or sets the pressed
    ''' state of this button must not run before that.
    ''' </summary>
    Public Eingabe_Schreibschutz As BarButtonItem
    ''' <summary>
    ''' Assigned in Create_Eingabe_Zusatzfelder, and therefore Nothing before CreateRibbon.
    ''' </summary>
    Public Eingabe_ZusatzfelderSichtbarkeit As BarButtonItem
    ''' <summary>
    ''' Assigned in Create_Eingabe_Einstellungen. Its EditValue is the text typed into the search
    ''' box on the Eingabe tab.
    ''' </summary>
    Public Eingabe_SearchBox As BarEditItem
    ''' <summary>
    ''' Assigned in Create_Stammdaten_Einstellungen. It holds a pick-only list that starts empty.
    ''' </summary>
    Public Stammdaten_MaxListCombo As BarEditItem
    Public OrteUndGebiete_MaxOrteCombo As BarEditItem
    Public OrteUndGebiete_OrtstypCombo As BarEditItem
    Public OrteUndGebiete_GeometrietypCombo As BarEditItem

    ''' <summary>
    ''' Turns off ribbon customization, hides the quick access toolbar and applies the stored
    ''' RibbonStyle once. It does not create any items.
    ''' </summary>
    Public Sub PrepareMainRibbon()

        ' These settings change only the frame of the control: application button, captions,
        ' toolbar and customization. No tab, group or item is created or touched here.
        With _RibbonControl
            ' ShowApplicationButton takes a DefaultBoolean. True forces the button to show instead
            ' of leaving the choice to the ribbon style.
            .ShowApplicationButton = DevExpress.Utils.DefaultBoolean.True
            .ApplicationButtonText = "MultiBaseCS"
            .ApplicationCaption = "MultiBaseCS"
            ' Key tip of the application button, shown when the user presses Alt. The entries of
            ' the application menu get their own letters in CreateRibbon.
            .ApplicationButtonKeyTip = "M"
            ' Together with the hidden toolbar and AllowCustomization False, this stops users from
            ' rearranging or collecting commands. The layout therefore stays exactly as
            ' CreateRibbon builds it.
            .ShowToolbarCustomizeItem = False
            .ToolbarLocation = RibbonQuickAccessToolbarLocation.Hidden
            .AllowCustomization = False
            ' Also removes the button that lets the user change the ribbon display mode.
            .ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.False
            ' AutoSize lets the control size itself to its content.
            .AutoSize = True
        End With

        ' Same call as in the RibbonStyle setter. If the setter ran first, the skin is simply
        ' applied again with the same name.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(_Ribbon.GetRibbonStyle(_RibbonStyle))

    End Sub

    ''' <summary>
    ''' Order matters here. The Browser tab must be built first, because Create_Modulauswahl and
    ''' Create_Bundesland create the two shared drop buttons there. Every later tab only adds links
    ''' to those same items, and before the Browser tab exists they are still Nothing. All tabs link
    ''' the one item, so its checked entries show the same state on every tab.
    ''' </summary>
    Public Sub CreateRibbon()


        ' Both locals are reused throughout. Each AddTab call replaces rpage and each AddGroup
        ' call replaces rgroup, so every helper below fills the group that was created just before
        ' it.
        Dim rpage As RibbonPage
        Dim rgroup As RibbonPageGroup

        Dim amenu As ApplicationMenu
        ' The application menu is created before anything else. The headers and buttons below are
        ' added to it one after another, so the order of these calls is the order shown in the
        ' menu.
        amenu = _Ribbon.AddApplicationMenu

        'Applikationsbutton AppMenu hinzufügen

        _Ribbon.AddApplicationHeader(amenu, "Datenbank", 450, 0, Nothing, Nothing, "", "", Keys.None, "", BarItemVisibility.Always, True)

        ' Editions are compared by value. The eAppType members must therefore stay ordered by
        ' edition, so that "> range_Advanced" covers every edition above Advanced; reordering the
        ' enum changes which commands appear. Switching, creating and localDB creation of
        ' databases, and the user commands further down, are limited to those editions.
        If cAppType > clsEnums.eAppType.range_Advanced Then
            ' Tooltips break their text with Chr(13) & Chr(10), a carriage return plus a line
            ' feed. The key tips in this menu (W, S, V, N, L, I, E, K, B, H, T, R, O) are all
            ' distinct, whether or not the edition-limited entries are present.
            _Ribbon.AddApplicationButton(amenu, "Datenbank wechseln", eMenuConstants.Datenbank_Wechseln, 0, iconsAndImages.eIcons16.table_go_18, iconsAndImages.eIcons32.table_go, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Datenbank zu wechseln.", "Datenbank wechseln", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        ' Backing up the database is offered in every edition; there is no condition around this
        ' call.
        _Ribbon.AddApplicationButton(amenu, "Datenbank sichern", eMenuConstants.Datenbank_Sichern, 0,
                                    iconsAndImages.eIcons16.database_save, iconsAndImages.eIcons32.database_save, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Datenbank zu sichern.", "Datenbank sichern", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)

        ' Shrinking the transaction log is likewise added without any condition.
        _Ribbon.AddApplicationButton(amenu, "Datenbank verkleinern", eMenuConstants.Datenbank_Verkleinern, 0,
                                    iconsAndImages.eIcons16.database_delete, iconsAndImages.eIcons32.database_delete, "Klicken Sie hier, um das" & Chr(13) & Chr(10) & "Transaktionsprotokoll der Datenbank zu verkleinern.", "Datenbank verkleinern", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked)

        If cAppType > clsEnums.eAppType.range_Advanced Then
            ' The two entries for creating a database share their icons and differ only in id,
            ' caption, tooltip and key tip (N and L).
            _Ribbon.AddApplicationButton(amenu, "Neue Datenbank anlegen", eMenuConstants.Datenbank_Neu, 0,
                                    iconsAndImages.eIcons16.database_add, iconsAndImages.eIcons32.database_add, "Klicken Sie hier, um eine" & Chr(13) & Chr(10) & "neue MultiBaseCS Datenbank anzulegen.", "Datenbank anlegen", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        If cAppType > clsEnums.eAppType.range_Advanced Then
            _Ribbon.AddApplicationButton(amenu, "Neue Datenbank anlegen (localDB)", eMenuConstants.Datenbank_Neu_LocalDB, 0,
                                    iconsAndImages.eIcons16.database_add, iconsAndImages.eIcons32.database_add, "Klicken Sie hier, um eine" & Chr(13) & Chr(10) & "neue MultiBaseCS Datenbank (localDB) anzulegen.", "Datenbank anlegen (localDB)", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        ' Initializing a database uses a higher threshold and appears only in editions above
        ' range_Professional.
        If cAppType > clsEnums.eAppType.range_Professional Then
            _Ribbon.AddApplicationButton(amenu, "Datenbank initialisieren", eMenuConstants.Datenbank_Initialisieren, 0,
                                    iconsAndImages.eIcons16.database_gear, iconsAndImages.eIcons32.database_gear, "Klicken Sie hier, um eine" & Chr(13) & Chr(10) & "bestehende Datenbank zu initialisieren.", "Datenbank initialisieren", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        ' This header is added in every edition, but the three entries that follow it exist only
        ' above range_Advanced. At or below that edition, the header is shown with no entries
        ' under it.
        _Ribbon.AddApplicationHeader(amenu, "Benutzerverwaltung", 451, 0, Nothing, Nothing, "", "", Keys.None, "", BarItemVisibility.Always, True)


        If cAppType > clsEnums.eAppType.range_Advanced Then
            ' All three user entries sit in one If block, so they appear or disappear together.
            _Ribbon.AddApplicationButton(amenu, "Benutzer wechseln", eMenuConstants.Benutzer_Wechseln, 0,
                                    iconsAndImages.eIcons16.arrow_refresh, iconsAndImages.eIcons32.arrow_refresh, "Klicken Sie hier, um den" & Chr(13) & Chr(10) & "Benutzer zu wechseln.", "Benutzer wechseln", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)

            _Ribbon.AddApplicationButton(amenu, "Kennwort ändern", eMenuConstants.Kennwort_Aendern, 0,
                                  iconsAndImages.eIcons16.user_man_Accessories, iconsAndImages.eIcons32.user_man_Accessories, "Klicken Sie hier, um ihr" & Chr(13) & Chr(10) & "Kennwort zu ändern.", "Kennwort ändern", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)

            _Ribbon.AddApplicationButton(amenu, "Benutzerverwaltung", eMenuConstants.Benutzerverwaltung, 0,
                                  iconsAndImages.eIcons16.user_comment, iconsAndImages.eIcons32.user_comment, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Benutzerverwaltung zu öffnen.", "Benutzerverwaltung", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        ' Headers use the numbers 450 to 453 in menu order and get no click handler, so they act
        ' as captions, not commands.
        _Ribbon.AddApplicationHeader(amenu, "Hilfe", 452, 0, Nothing, Nothing, "", "", Keys.None, "", BarItemVisibility.Always, True)

        ' Help and both support entries below are unconditional, so every edition gets them.
        _Ribbon.AddApplicationButton(amenu, "Hilfe", eMenuConstants.Hilfe, 0, iconsAndImages.eIcons16.help,
        iconsAndImages.eIcons32.help, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Online-Hilfe zu öffnen.", "Hilfe", Keys.None, "H", BarItemVisibility.Always, True, Menu_Clicked)

        ' The two support entries differ in id, caption, icon and key tip (T and R). The handler
        ' must pick the remote tool by id.
        _Ribbon.AddApplicationButton(amenu, "Online-Support (TeamViewer)", eMenuConstants.Support_TeamViewer, 0,
        iconsAndImages.eIcons16.computer_connect, iconsAndImages.eIcons32.computer_connect, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Datenbank zu sichern.", "Online-Support (TeamViewer)", Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked)

        _Ribbon.AddApplicationButton(amenu, "Online-Support (RustDesk)", eMenuConstants.Support_RustDesk, 0,
        iconsAndImages.eIcons16.computer, iconsAndImages.eIcons32.computer, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Datenbank zu sichern.", "Online-Support (RustDesk)", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked)

        _Ribbon.AddApplicationHeader(amenu, "Extras", 453, 0, Nothing, Nothing, "", "", Keys.None, "", BarItemVisibility.Always, True)

        ' Optionen is the last entry of the application menu. The Browser tab is built next.
        _Ribbon.AddApplicationButton(amenu, "Optionen", eMenuConstants.Optionen, 0,
                                    iconsAndImages.eIcons16.Settings, iconsAndImages.eIcons32.Settings, "Klicken Sie hier, um die" & Chr(13) & Chr(10) & "Optionen zu öffnen.", "Optionen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked)


        'Kopfregisterkarte «Browser» hinzufügen
        rpage = _Ribbon.AddTab("Browser", eRibbonTabs.Browser, "Browser", "B", "", "", AccessibleRole.Default, True)

        ' The Browser tab is where the shared module and federal state buttons are first created;
        ' every later tab only links them.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 101, "", True)
        Me.Create_Modulauswahl(rgroup)
        Me.Create_Bundesland(rgroup)

        'Intro-Gruppe hinzufügen
        rgroup = _Ribbon.AddGroup(rpage, "Favoriten", 102, "", True)

        ' Key tip C. The Favoriten group holds only this one button.
        _Ribbon.AddBigButton(rgroup, "MultiBaseCS Cloud", eMenuConstants.MultiBaseCSCloud, 0, iconsAndImages.eIcons16.cloud, iconsAndImages.eIcons32.cloud, "Zeigt die Internetseite «MultiBaseCS Cloud» an.", "MultiBaseCS Cloud", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked)


        'Navigationsgruppe hinzufügen.
        rgroup = _Ribbon.AddGroup(rpage, "Navigation", 103, "", True)
        ' The reload, back and forward buttons get the key tips R, Z and V. Each caption is split
        ' over two lines by the embedded carriage return and line feed.
        _Ribbon.AddBigButton(rgroup, "Seite" & Chr(13) & Chr(10) & "neu laden", eMenuConstants.Browser_Reload, 0, iconsAndImages.eIcons16.arrow_refresh, iconsAndImages.eIcons32.arrow_refresh, "Lädt die aktuelle Seite neu.", "", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(rgroup, "Zurück" & Chr(13) & Chr(10) & "navigieren", eMenuConstants.Browser_GoBack, 0, iconsAndImages.eIcons16.arrow_undo, iconsAndImages.eIcons32.arrow_undo, "Navigiert zur vorherigen Seite.", "", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(rgroup, "Vorwärts" & Chr(13) & Chr(10) & "navigieren", eMenuConstants.Browser_GoForward, 0, iconsAndImages.eIcons16.arrow_redo, iconsAndImages.eIcons32.arrow_redo, "Navigiert zur nächsten Seite.", "", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked)
        ' The returned editor is not kept here. The bar item carries the name BrowserComboBox and
        ' the id 1020, both set inside CreateBrowserCombo.
        CreateBrowserCombo(rgroup)

        'Kopfregisterkarte «Eingabe» hinzufügen
        rpage = _Ribbon.AddTab("Eingabe", eRibbonTabs.Eingabe, "Eingabe", "E", "", "", AccessibleRole.Default, False)

        ' These two calls only add links. They depend on the Browser tab having been built above.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 111, "", True)
        RibbonGroupAddModulauswahl(rgroup)
        RibbonGroupAddBundesland(rgroup)

        ' Group numbers on this tab are 111 and 113 to 119, but groups appear in the order of
        ' these calls, not by number. For example, Zusatzfelder (119) comes before Lesezeichen
        ' (116), and Daten speichern (113) comes last.
        rgroup = _Ribbon.AddGroup(rpage, "Aktionen", 114, "", True)
        Create_Eingabe_Aktionen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Tools", 115, "", True)
        Create_Eingabe_Tools(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Zusatzfelder", 119, "", True)
        Create_Eingabe_Zusatzfelder(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Lesezeichen", 116, "", True)
        Create_Eingabe_Lesezeichen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Einstellungen & ID-Suche", 117, "", True)
        Create_Eingabe_Einstellungen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Navigation", 118, "", True)
        Create_Eingabe_Navigation(rgroup)

        ' Cancel is 2202 and save is 2201. The ids are independent of the order in which the
        ' buttons are added.
        rgroup = _Ribbon.AddGroup(rpage, "Daten speichern", 113, "", True)
        ' Key tip A. Abbrechen has no shortcut, while Speichern below has Ctrl+S.
        _Ribbon.AddBigButton(rgroup, "Abbrechen", eMenuConstants.Eingabe_Abbrechen, 0,
        iconsAndImages.eIcons16.cancel02_16x16, iconsAndImages.eIcons32.cancel02_32x32, "Verwirft die aktuellen Eingaben.", "Eingabe abbrechen", Keys.None,
        "A", BarItemVisibility.Always, True, Menu_Clicked)
        ' Keys.S + Keys.Control works because modifier flags and key codes use separate bits: 83 +
        ' 131072 = 131155. The other shortcuts in this class are combined the same way.
        _Ribbon.AddBigButton(rgroup, "Speichern", eMenuConstants.Eingabe_Speichern, 0,
        iconsAndImages.eIcons16.disk_16x16, iconsAndImages.eIcons32.disk_32x32, "Speichert die eingegebene Beobachtung in der Datenbank.", "Beobachtung speichern (Strg+S)", Keys.S + Keys.Control,
        "S", BarItemVisibility.Always, True, Menu_Clicked)


        'Kopfregisterkarte «Import» hinzufügen
        rpage = _Ribbon.AddTab("Import", eRibbonTabs.Importe, "Import", "I", "", "", AccessibleRole.Default, True)

        ' The Import tab above is tagged eRibbonTabs.Importe, not Import. Lookups for the Importe
        ' module in Select_ModulTab and Get_RibbonTabVisibility therefore find it, while no page
        ' built in CreateRibbon carries the Import tag.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 210, "", True)
        Me.RibbonGroupAddModulauswahl(rgroup)
        Me.RibbonGroupAddBundesland(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Extras", 220, "", True)
        ' The Import tab gets only the module and federal state buttons plus this style menu.
        ' AddStyleMenu builds the menu and wires it to the same click handler.
        _Ribbon.AddStyleMenu(rgroup, Menu_Clicked)


        'Kopfregisterkarte «Stammdaten» hinzufügen
        rpage = _Ribbon.AddTab("Stammdaten", eRibbonTabs.Stammdaten, "Stammdaten", "D", "", "", AccessibleRole.Default, False)

        ' Stammdaten groups use the numbers 151 to 160. Filteransicht (155) is added before
        ' Exportieren (154), so here too the call order, not the number, decides placement.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 151, "", True)
        Me.RibbonGroupAddModulauswahl(rgroup)
        Me.RibbonGroupAddBundesland(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Aktionen", 152, "", True)
        Me.Create_Stammdaten_Aktionen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Tools", 153, "", True)
        Me.Create_Stammdaten_Tools(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Filteransicht", 155, "", True)
        Me.Create_Stammdaten_Filteransicht(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Exportieren", 154, "", True)
        Me.Create_Stammdaten_Exportieren(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Weitergabe", 159, "", True)
        Me.Create_Stammdaten_Weitergabe(rgroup)

        ' These three groups are added with the final flag False, while all other groups pass
        ' True. Keep the flag if you move them.
        rgroup = _Ribbon.AddGroup(rpage, "Ringbestand", 156, "", False)
        Create_Stammdaten_Ringbestand(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Ringausgabe", 157, "", False)
        Create_Stammdaten_Ringausgabe(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Artensuche", 158, "", False)
        Me.Create_Stammdaten_Artensuche(rgroup)

        ' The Einstellungen group carries 160, the same number as the combo that
        ' Create_Stammdaten_Einstellungen puts inside it.
        rgroup = _Ribbon.AddGroup(rpage, "Einstellungen", 160, "", True)
        Me.Create_Stammdaten_Einstellungen(rgroup)

        'Kopfregisterkarte «Orte und Gebiete» hinzufügen
        rpage = _Ribbon.AddTab("Orte und Gebiete", eRibbonTabs.OrteUndGebiete, "OrteUndGebiete", "O", "", "", AccessibleRole.Default, False)

        ' The Orte und Gebiete tab links only the module button; no federal state selection is
        ' offered here.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 554, "", True)
        Me.RibbonGroupAddModulauswahl(rgroup)

        ' Orte und Gebiete groups use 120 to 126, plus 554 for the module group. Ansicht (123) is
        ' placed first because it is added first.
        rgroup = _Ribbon.AddGroup(rpage, "Ansicht", 123, "", True)
        Me.Create_OrteUndGebiete_Ansicht(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Aktionen", 120, "", True)
        Me.Create_OrteUndGebiete_Aktionen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Tools", 121, "", True)
        Me.Create_OrteUndGebiete_Tools(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Zusatzfelder", 126, "", True)
        Me.Create_OrteUndGebiete_Zusatzfelder(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Filteransicht", 124, "", True)
        Me.Create_OrteUndGebiete_Filteransicht(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Einstellungen", 122, "", True)
        Me.Create_OrteUndGebiete_Einstellungen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Weitere Filter", 125, "", True)
        ' Weitere Filter (125) comes last and holds the geometry type filter built by
        ' Create_OrteUndGebiete_Filter.
        Me.Create_OrteUndGebiete_Filter(rgroup)

        'Kopfregisterkarte «Regionen» hinzufügen
        rpage = _Ribbon.AddTab("Räumliche Einheiten", eRibbonTabs.Regionen, "Regionen", "R", "", "", AccessibleRole.Default, False)

        ' The Regionen tab also links only the module button.
        rgroup = _Ribbon.AddGroup(rpage, "Modulauswahl", 572, "", True)
        RibbonGroupAddModulauswahl(rgroup)

        ' Regionen groups use 127 to 129, plus 572 for the module group.
        rgroup = _Ribbon.AddGroup(rpage, "Ansicht", 129, "", True)
        Me.Create_Regionen_Ansicht(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Aktionen", 127, "", True)
        Me.Create_Regionen_Aktionen(rgroup)

        rgroup = _Ribbon.AddGroup(rpage, "Tools", 128, "", True)
        Me.Create_Regionen_Tools(rgroup)

    End Sub

    ''' <summary>
    ''' Builds the address box of the browser tab. Standard text style lets the user type any
    ''' address as well as pick the preset entry. Width is 450 pixels, and Id and Tag.MenuConstants
    ''' both carry 1020.
    ''' </summary>
    Private Function CreateBrowserCombo(ByRef RibbonGroup As RibbonPageGroup) As RepositoryItemComboBox
        Const menuConstants As Integer = 1020
        Dim BrowserTextBox As New RepositoryItemComboBox With {
            .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        }

        With BrowserTextBox
            ' The editor is newly created, so its list is already empty. Clear just guarantees
            ' that exactly the one preset entry follows.
            .Items.Clear()
            ' The entry is a ComboBoxItem holding a value and a display text. The initial
            ' EditValue set below is therefore that item object, not a plain string.
            .Items.Add(New NORNERIO.Standard.Controls.DevEx.ComboBoxItem("https://news.example", "https://news.example"))
        End With

        Dim RibbonTag = New NORNERIO.Standard.DevEx.clsRibbonTag With {.MenuConstants = menuConstants}
        Dim RibbonItem As New BarEditItem() With {
            .Edit = BrowserTextBox,
            .Width = 450,
            .Name = "BrowserComboBox",
            .Id = menuConstants,
            .Tag = RibbonTag
        }

        ' If the preset list is ever emptied, EditValue stays Nothing instead of failing on
        ' Items(0).
        If BrowserTextBox.Items.Count > 0 Then
            RibbonItem.EditValue = BrowserTextBox.Items(0)
        End If

        ' The editor is registered with the ribbon control before the bar item is linked into the
        ' group.
        _RibbonControl.RepositoryItems.Add(BrowserTextBox)
        ' Linking places the address box after the three navigation buttons, because CreateRibbon
        ' calls this method last for the Navigation group.
        RibbonGroup.ItemLinks.Add(RibbonItem)

        ' Returns the editor, not the BarEditItem, so a caller could change the preset list.
        ' CreateRibbon discards the result.
        Return BrowserTextBox

    End Function

    ''' <summary>
    ''' The module drop button is built only on the first call. Later calls add nothing, so a second
    ''' group passed here would stay empty. Other tabs must use RibbonGroupAddModulauswahl to show
    ''' the same button.
    ''' </summary>
    Private Sub Create_Modulauswahl(ByRef RibbonGroup As RibbonPageGroup)

        ' Id -1 marks the drop button itself as no command; only its entries carry command ids.
        If _DropButtonModulauswahl Is Nothing Then
            ' The button gets key tip M inside this Browser group. The later links made by
            ' RibbonGroupAddModulauswahl set M on each link themselves.
            _DropButtonModulauswahl = _Ribbon.AddBigDropButton(RibbonGroup, "Modulauswahl", -1, 0, Nothing, NORNERIO.Standard.RessourcenFiles.eIcons32.Mal_Alle_Tier_Liste, "Öffnet die Auswahl aller verfügbarer Module.", "Modulauswahl", Keys.None, "M", BarItemVisibility.Always, True, Menu_Clicked)

            ' F2 toggles the module selection. The check style keeps the state visible in the
            ' menu.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Modulauswahl anzeigen/ ausblenden", eMenuConstants._Modulauswahl_Anzeigen, 0, iconsAndImages.eIcons16.application_side_list, "Zeigt die Modulauswahl an oder blendet sie aus.", Keys.F2, "A", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Browser is the only module entry whose third Boolean argument is True; all the
            ' others, including the edition-limited ones, pass False. Keep that in mind when
            ' reordering entries.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Browser", eMenuConstants.Menu_Startseite, 0, iconsAndImages.eIcons16.world_link, "Öffnet das Modul «Browser».", Keys.None, "B", BarItemVisibility.Always, True, False, True, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Module ids (550 to 577) do not follow menu order. Key tips run from A to Z in menu
            ' order. Entries limited to editions above range_Advanced (C, H, S, V, W, Y) leave
            ' gaps in lower editions instead of shifting the letters of the others.
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Explorer", eMenuConstants.Menu_Explorer, 0, iconsAndImages.eIcons16.folder_explore, "Öffnet das Modul «Explorer».", Keys.None, "C", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Each shortcut adds a key code and a modifier flag, for example Keys.S + Keys.Alt =
            ' 83 + 262144 = 262227 for Alt+S. Stammdaten and Bilder und Dokumente use Alt, while
            ' the other module shortcuts use Ctrl.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Stammdaten", eMenuConstants.Menu_Stammdaten, 0, iconsAndImages.eIcons16.table_multiple, "Öffnet das Modul «Stammdaten».", Keys.S + Keys.Alt, "D", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Ctrl+O is also bound to id 2207 on the Eingabe tab, which opens the same module.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Orte und Gebiete", eMenuConstants.Menu_OrteUndGebiete, 0, iconsAndImages.eIcons16.map_pin2, "Öffnet das Modul «Orte und Gebiete».", Keys.O + Keys.Control, "E", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Ctrl+R opens Räumliche Einheiten: 82 + 131072 = 131154. Key tips continue with F.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Räumliche Einheiten", eMenuConstants.Menu_Regionen, 0, iconsAndImages.eIcons16.layers, "Öffnet das Modul «Räumliche Einheiten».", Keys.R + Keys.Control, "F", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Alt+D is 68 + 262144 = 262212 and opens Bilder und Dokumente. Ctrl+D is a different
            ' value, 131140, and belongs to duplicating an observation on the Eingabe tab.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Bilder und Dokumente", eMenuConstants.Menu_Dateimanager, 0, iconsAndImages.eIcons16.documents, "Öffnet das Modul «Bilder und Dokumente».", Keys.D + Keys.Alt, "G", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Importe", eMenuConstants.Menu_Importe, 0, iconsAndImages.eIcons16.data_go_16x16, "Öffnet das Modul «Bilder und Dokumente».", Keys.None, "H", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Briefe", eMenuConstants.Menu_Briefe, 0, iconsAndImages.eIcons16.email, "Öffnet das Modul «Briefe».", Keys.None, "I", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Ctrl+E is 69 + 131072 = 131141.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Eingabe", eMenuConstants.Menu_Eingabe, 0, iconsAndImages.eIcons16.application_form, "Öffnet das Modul «Eingabe».", Keys.E + Keys.Control, "J", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Gruppenansicht", eMenuConstants.Menu_Gruppe, 0, iconsAndImages.eIcons16.group, "Öffnet das Modul «Gruppenansicht».", Keys.G + Keys.Control, "K", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Korrekturliste, BatBase, Karte, Kartenexport, Auswertung, WebTile-Karte,
            ' Erweiterungen and Briefe, among others, have no shortcut and are reached only by
            ' click or key tip.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Korrekturliste", eMenuConstants.Menu_Korrekturliste, 0, iconsAndImages.eIcons16.bug_error, "Öffnet das Modul «Korrekturliste».", Keys.None, "L", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "BatBase", eMenuConstants.Menu_BatBase_Table, 0, iconsAndImages.eIcons16.bat, "Öffnet das Modul «BatBase».", Keys.None, "M", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "BirdBase", eMenuConstants.Menu_BirdBase_Table, 0, iconsAndImages.eIcons16.bird, "Öffnet das Modul «BirdBase».", Keys.B + Keys.Control, "N", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Liste", eMenuConstants.Menu_Liste, 0, iconsAndImages.eIcons16.listview_32x32, "Öffnet das Modul «Liste».", Keys.L + Keys.Control, "O", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Karte", eMenuConstants.Menu_Karte, 0, iconsAndImages.eIcons16.map, "Öffnet das Modul «Karte».", Keys.None, "P", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Kartenexport", eMenuConstants.Menu_Kartenexport, 0, iconsAndImages.eIcons16.map_go, "Öffnet das Modul «Kartenexport».", Keys.None, "Q", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' The Auswertung entry carries Menu_KATIS, so the handler sees that constant and not a
            ' name matching the caption.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Auswertung", eMenuConstants.Menu_KATIS, 0, iconsAndImages.eIcons16.chart_bar, "Öffnet das Modul «Auswertung».", Keys.None, "R", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Etikettendruck", eMenuConstants.Menu_Etikettendruck, 0, iconsAndImages.eIcons16.printer, "Öffnet das Modul «Etikettendruck».", Keys.None, "S", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "WebTile-Karte", eMenuConstants.Menu_WebTileKarte, 0, iconsAndImages.eIcons16.image16x16, "Öffnet das Modul «WebTile-Karte».", Keys.None, "T", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Erweiterungen", eMenuConstants.Menu_Erweiterungen, 0, iconsAndImages.eIcons16.plugin, "Öffnet das Modul «Erweiterungen».", Keys.None, "U", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Fischkataster", eMenuConstants.Menu_KartenFischkataster, 0, iconsAndImages.eIcons16.fish, "Öffnet das Modul «Fischkataster».", Keys.None, "V", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)

            ' Ctrl+W exists only in editions above range_Advanced, because the whole entry sits
            ' inside the edition check.
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Monitoring Wolf", eMenuConstants.Menu_KartenMonitoringWolf, 0, iconsAndImages.eIcons16.wolf, "Öffnet das Modul «Monitoring Wolf».", Keys.W + Keys.Control, "W", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Ctrl+M opens FFH-Monitoring in every edition, since this entry has no edition check.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "FFH-Monitoring", eMenuConstants.Menu_FFHMonitoring, 0, iconsAndImages.eIcons16.flower, "Öffnet das Modul «FFH-Monitoring».", Keys.M + Keys.Control, "X", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)

            ' Ctrl+T, like Ctrl+W above, is bound only in editions where the entry exists.
            If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Referenzlistenpflege", eMenuConstants.Menu_Referenzlistenpflege, 0, iconsAndImages.eIcons16.book_edit, "Öffnet das Modul «Referenzlistenpflege».", Keys.T + Keys.Control, "Y", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)

            ' The last entry uses Default style, so unlike the module entries it shows no check
            ' mark. Its key tip Z closes the run from A to Z.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Modulauswahl anpassen", eMenuConstants._Anpassenneu, 0, iconsAndImages.eIcons16.Settings, "Öffnet die Modulkonfiguration.", Keys.None, "Z", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)

        End If

    End Sub

    ''' <summary>
    ''' The federal state drop button is created once, like the module button; later calls do
    ''' nothing. The ids do not follow menu order: Deutschland is 20016 and Berlin 20017, while the
    ''' other states run from 20001 to 20015 alphabetically. The handler must map by id, never by
    ''' position in the menu.
    ''' </summary>
    Private Sub Create_Bundesland(ByRef RibbonGroup As RibbonPageGroup)

        If _DropButtonBundesland Is Nothing Then
            ' Id -1 as for the module button: the button only opens the list, and each state entry
            ' carries its own id. Its key tip is B.
            _DropButtonBundesland = _Ribbon.AddBigDropButton(RibbonGroup, "Bundesland", -1, 0, Nothing, NORNERIO.Standard.RessourcenFiles.eIcons32.nationalpark_32, "Wählen Sie hier ein anderes Bundesland aus.", "Bundesland", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)

            ' Key tips run from A to Q in menu order, so an inserted entry needs a free letter.
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Deutschland", eMenuConstants.m20016, 0, Nothing, "Ändert die Bundelsnadauswahl zu Deutschland",
                              Keys.None, "A", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Baden-Württemberg is the only state entry whose third Boolean argument is True;
            ' Deutschland above it passes False.
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Baden-Württemberg", eMenuConstants.m20001, 0, Nothing, "Ändert die Bundeslandauswahl zu Baden-Württemberg",
                             Keys.None, "B", BarItemVisibility.Always, True, False, True, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Bayern", eMenuConstants.m20002, 0, Nothing, "Ändert die Bundeslandauswahl zu Bayern",
                             Keys.None, "C", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Berlin", eMenuConstants.m20017, 0, Nothing, "Ändert die Bundeslandauswahl zu Berlin",
                             Keys.None, "D", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Brandenburg", eMenuConstants.m20003, 0, Nothing, "Ändert die Bundeslandauswahl zu Brandenburg",
                             Keys.None, "E", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Bremen", eMenuConstants.m20004, 0, Nothing, "Ändert die Bundeslandauswahl zu Bremen",
                             Keys.None, "F", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Hamburg", eMenuConstants.m20005, 0, Nothing, "Ändert die Bundeslandauswahl zu Hamburg",
                             Keys.None, "G", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Hessen", eMenuConstants.m20006, 0, Nothing, "Ändert die Bundeslandauswahl zu Hessen",
                             Keys.None, "H", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Mecklenburg-Vorpommern", eMenuConstants.m20007, 0, Nothing, "Ändert die Bundeslandauswahl zu Mecklenburg-Vorpommern",
                             Keys.None, "I", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Niedersachsen", eMenuConstants.m20008, 0, Nothing, "Ändert die Bundeslandauswahl zu Niedersachsen",
                             Keys.None, "J", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Nordrhein-Westfalen", eMenuConstants.m20009, 0, Nothing, "Ändert die Bundeslandauswahl zu Nordrhein-Westfalen",
                             Keys.None, "K", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Rheinland-Pfalz", eMenuConstants.m20010, 0, Nothing, "Ändert die Bundeslandauswahl zu Rheinland-Pfalz",
                             Keys.None, "L", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Saarland", eMenuConstants.m20011, 0, Nothing, "Ändert die Bundeslandauswahl zu Saarland",
                             Keys.None, "M", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Sachsen", eMenuConstants.m20012, 0, Nothing, "Ändert die Bundeslandauswahl zu Sachsen",
                             Keys.None, "N", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Sachsen-Anhalt", eMenuConstants.m20013, 0, Nothing, "Ändert die Bundeslandauswahl zu Sachsen-Anhalt",
                             Keys.None, "O", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Schleswig-Holstein", eMenuConstants.m20014, 0, Nothing, "Ändert die Bundeslandauswahl zu Schleswig-Holstein",
                             Keys.None, "P", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
            ' Thüringen is last, with id 20015 and key tip Q. Deutschland plus the sixteen states
            ' give seventeen entries, which matches the seventeen letters from A to Q.
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Thüringen", eMenuConstants.m20015, 0, Nothing, "Ändert die Bundeslandauswahl zu Thüringen",
                             Keys.None, "Q", BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)

        End If

    End Sub

    ''' <summary>
    ''' Requires Create_Modulauswahl to have run, otherwise the shared button is still Nothing. Each
    ''' call adds one more link to the same item. The key tip is set on the link, so every tab shows
    ''' its own "M".
    ''' </summary>
    Private Sub RibbonGroupAddModulauswahl(ByRef RibbonGroup As RibbonPageGroup)
        ' The item is passed to Items on every call, once for each tab that links it. The object
        ' is always the one built in Create_Modulauswahl, since this field is assigned nowhere
        ' else.
        _RibbonControl.Items.Add(_DropButtonModulauswahl)
        Dim links As DevExpress.XtraBars.BarSubItemLink
        ' ItemLinks.Add returns a general link. Because the item is a BarSubItem, the returned
        ' link is a BarSubItemLink, so the assignment to this type succeeds.
        links = RibbonGroup.ItemLinks.Add(_DropButtonModulauswahl)
        links.KeyTip = "M"
    End Sub

    ''' <summary>
    ''' Same rule as above, for the federal state button created by Create_Bundesland.
    ''' </summary>
    Private Sub RibbonGroupAddBundesland(ByRef RibbonGroup As RibbonPageGroup)
        ' Only the Eingabe, Import and Stammdaten tabs call this. Orte und Gebiete and Regionen do
        ' not, so the federal state choice is not offered on those two tabs.
        _RibbonControl.Items.Add(_DropButtonBundesland)
        Dim links As DevExpress.XtraBars.BarSubItemLink
        ' Same cast as in RibbonGroupAddModulauswahl: the link created for a BarSubItem is a
        ' BarSubItemLink.
        links = RibbonGroup.ItemLinks.Add(_DropButtonBundesland)
        links.KeyTip = "B"
    End Sub

#End Region

#Region "Ribbon-Toolbar"

#Region "Eingabe"

    Private Sub Create_Eingabe_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        ' Ctrl+D is 68 + 131072 = 131140. This large button passes Nothing as its small icon and
        ' relies on its 32-pixel image.
        _Ribbon.AddBigButton(RibbonGroup, "Beobachtung" & Chr(13) & Chr(10) & "duplizieren", eMenuConstants.Eingabe_Duplizieren, 0, Nothing, iconsAndImages.eIcons32.page_copy2_32, "Dupliziert die aktuelle Beobachtung.", "Beobachtung duplizieren (Strg+D)", Keys.D + Keys.Control, "D", BarItemVisibility.Always, True, Menu_Clicked)
        ' Ctrl+Z is 90 + 131072 = 131162. Aktualisieren and Löschen below have no shortcut.
        _Ribbon.AddSmallButton(RibbonGroup, "Rückgängig", eMenuConstants.Eingabe_Rueckgaengig, 0, iconsAndImages.eIcons16.undo_16x16, iconsAndImages.eIcons32.undo_32x32, "Die letzten Änderungen zurücksetzen.", "Rückgängig (Strg+Z)", Keys.Z + Keys.Control, "U", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Aktualisieren", eMenuConstants.Eingabe_Aktualisieren, 0, iconsAndImages.eIcons16.arrow_refresh, iconsAndImages.eIcons32.arrow_refresh, "Die Eingabe aktualisieren, Auswahllisten neu laden.", "Ansicht aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Löschen", eMenuConstants.Eingabe_Loeschen, 0, iconsAndImages.eIcons16.delete_new_18, iconsAndImages.eIcons32.delete_new_18, "Die aktuelle Beobachtung in den Papierkorb verschieben.", "Beobachtung löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        ' Each button in this group has its own key tip: D, U, A, L and K.
        _Ribbon.AddBigButton(RibbonGroup, "Kategorie" & Chr(13) & Chr(10) & "ändern", eMenuConstants.Eingabe_Kategorie_Aendern, 0, Nothing, iconsAndImages.eIcons32.category_add_32, "Ändert die Kategorie der aktuellen Beobachtung.", "Kategorie ändern", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Eingabe_Tools(ByRef RibbonGroup As RibbonPageGroup)

        ' This field is public so other code can read and set its pressed state. The Check style
        ' keeps the button pressed until it is clicked again.
        Eingabe_Schreibschutz = _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz", eMenuConstants.Eingabe_Schreibschutz, 0,
        iconsAndImages.eIcons16.system_lock2_32, iconsAndImages.eIcons32.system_lock2_32, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)
        Eingabe_Schreibschutz.ButtonStyle = BarButtonStyle.Check

        ' One variable is reused for the three drop buttons of this group. Each AddBigDropButton
        ' call replaces it, and the entries that follow attach to the newest button.
        Dim btnDropMenu As BarSubItem
        ' The drop button itself gets Nothing as its handler, so only its entries raise commands.
        btnDropMenu = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & Chr(13) & Chr(10) & "Artenauswahl", 2228, 0, Nothing, iconsAndImages.eIcons32.document_list2, "Legt die Anzeige der Arten in der Artenauswahl fest.", "Ansicht der Artenauswahl", Keys.None, "A", BarItemVisibility.Always, True, Nothing)
        ' The captions come from the eArtDisplayModus descriptions, so changing a description
        ' renames the entry. The ids 30301 to 30307 stay the same.
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachArt), 30301, 0, Nothing, "", Keys.None, "B", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' The display mode ids run from 30301 to 30307 in the order the modes are listed here. The
        ' key tips B to H follow the same order, because A belongs to the drop button.
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachName_V_Art_W), 30302, 0, Nothing, "", Keys.None, "C", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachName_W_Art_V), 30303, 0, Nothing, "", Keys.None, "D", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachArt_Name_V), 30304, 0, Nothing, "", Keys.None, "E", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachArt_Name_W), 30305, 0, Nothing, "", Keys.None, "F", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachDeutschenName_V), 30306, 0, Nothing, "", Keys.None, "G", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NachDeutschenName_W), 30307, 0, Nothing, "", Keys.None, "H", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

        ' Small button with Ctrl+O, that is 79 + 131072 = 131151.
        _Ribbon.AddSmallButton(RibbonGroup, "Orte und" & Chr(13) & Chr(10) & "Gebiete", eMenuConstants.Eingabe_OrteUndGebiete, 0, iconsAndImages.eIcons16.map_pin2, iconsAndImages.eIcons32.map_pin2, "Öffnet das Modul «Orte und Gebiete».", "Orte und Gebiete (Strg+O)", Keys.O + Keys.Control, "O", BarItemVisibility.Always, True, Menu_Clicked)

        _Ribbon.AddSmallButton(RibbonGroup, "Fundort" & Chr(13) & Chr(10) & "anzeigen", eMenuConstants.Map_ShowOccurrencePoint, 0, iconsAndImages.eIcons16.map_fln, iconsAndImages.eIcons32.map_fln, "Zeigt den Fundort der aktuellen Beobachtung in der Karte an.", "Fundort anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked)
        ' This Artensteckbrief button uses its own id, Eingabe_Artensteckbrief, which is separate
        ' from the Stammdaten button with the same caption.
        _Ribbon.AddSmallButton(RibbonGroup, "Artensteckbrief", eMenuConstants.Eingabe_Artensteckbrief, 0, iconsAndImages.eIcons16.new_page_16, iconsAndImages.eIcons32.new_page_32, "Zeigt für die Art der aktuellen Beobachtung den Artensteckbrief an.", "Artensteckbrief", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)

        btnDropMenu = _Ribbon.AddBigDropButton(RibbonGroup, "Sichtbarkeit von" & Chr(13) & Chr(10) & "Eingabefeldern", 2229, 0, iconsAndImages.eIcons16.eye14, iconsAndImages.eIcons32.eye14, "Legt die Sichtbarkeit für Eingabefelder fest.", "Sichtbarkeit von Eingabefeldern", Keys.None, "I", BarItemVisibility.Always, True, Nothing)

        ' The ids of the visibility entries (30011 to 30033 and 30047) do not follow menu order,
        ' so the handler must go by id. An empty key tip gives the entry none.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Genauigkeit (Datum)", 30019, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' Bestimmer and Synonyme/Nummer are the two entries given named constants,
        ' Sichtbarkeit_Erstes and Sichtbarkeit_Letztes. All other entries use literal numbers, so
        ' changing either constant moves only those two ids.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Bestimmer", eMenuConstants.Sichtbarkeit_Erstes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Weitere Beobachter", 30018, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Quelle", 30013, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Sammlung", 30012, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Herkunft", 30014, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Synchronisation", 30015, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Herausgabe", 30016, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Verwendung", 30017, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Literatur", 30020, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' Synonyme/Nummer, Alter and the closing «Sichtbarkeit anpassen» pass True as the third
        ' Boolean argument. Every other visibility entry passes False.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Synonyme/Nummer", eMenuConstants.Sichtbarkeit_Letztes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Region", 30021, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Shape-Informationen", 30024, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Höhe", 30022, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Biotop", 30023, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Alter", 30032, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Qualität", 30025, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Allochthonie/Quartier", 30026, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Einheit", 30027, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Nachweissicherheit", 30031, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Anzahl männlich/weiblich", 30028, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Anzahl blühend/nicht blühend (Pflanzen, Pilze)", 30029, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Details zur Anzahl", 30030, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' Unlike the check entries above, this one has Default style. It runs an action and holds
        ' no on or off state.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Sichtbarkeit anpassen", eMenuConstants.Sichtbarkeit_Anpassen, 0, iconsAndImages.eIcons16.Settings, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)

        btnDropMenu = _Ribbon.AddBigDropButton(RibbonGroup, "Erhalten von" & Chr(13) & Chr(10) & "Eingabefeldern", 2231, 0, iconsAndImages.eIcons16.editlist_32x32, iconsAndImages.eIcons32.editlist_32x32, "Legt die Eingabefelder fest, deren Inhalt bei der Anlage von neuen Beobachtungen erhalten bleibt.", "Erhalten von Eingabefeldern", Keys.None, "E", BarItemVisibility.Always, True, Nothing)
        ' The first entry has Default style and is an action. The check entries below record which
        ' fields keep their value for a new observation.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Daten der aktuellen Beobachtung verwenden", eMenuConstants.Erhalten_Alle, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' Datum bzw. Monat/Jahr is the only entry here that passes True in the third Boolean
        ' argument. It comes right after the Default-style action entry.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Datum bzw. Monat/Jahr", 30802, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        ' Beobachter carries Erhalten_Erstes, while the other field entries use literals from
        ' 30801 to 30822. Ids again do not follow menu order: for example, Ortsinformationen
        ' (30803) comes after Herkunft (30807).
        _Ribbon.AddDropMenuItem(btnDropMenu, "Beobachter", eMenuConstants.Erhalten_Erstes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Bestimmer", 30801, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Weitere Beobachter", 30804, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Sammlung", 30805, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Quelle", 30806, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Herkunft", 30807, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Ortsinformationen", 30803, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Ortsbezeichnung", 30819, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Region", 30820, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Biotop", 30821, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Art", 30808, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Nachweistyp", 30809, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Verhalten", 30810, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Reproduktion", 30811, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Quartiertyp", 30822, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Substrat", 30815, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Substratzustand", 30816, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Trägerbaum", 30817, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Deckungsgrad", 30818, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Anzahl", 30812, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnDropMenu, "Einheit", 30813, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' Bemerkung (30814) is the last entry. No key tips are set anywhere in this menu.
        _Ribbon.AddDropMenuItem(btnDropMenu, "Bemerkung", 30814, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    End Sub

    Private Sub Create_Eingabe_Zusatzfelder(ByRef RibbonGroup As RibbonPageGroup)

        ' This field is public so other code can read and set whether the extra fields are shown.
        Eingabe_ZusatzfelderSichtbarkeit = _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & Chr(13) & Chr(10) & "Zusatzfelder", eMenuConstants.Eingabe_Zusatzfelder, 0,
        iconsAndImages.eIcons16.container, iconsAndImages.eIcons32.container2, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)
        ' Check style lets the button show an on or off state, which other code can read and set
        ' through the public field.
        Eingabe_ZusatzfelderSichtbarkeit.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

        'Zusatzfelder anzeigen
        Dim btnAZel As BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & Chr(13) & Chr(10) & "Zusatzfelder",
        2230, 0, iconsAndImages.eIcons16.document_list, iconsAndImages.eIcons32.document_list2, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", Keys.None, "A", BarItemVisibility.Always, True, Nothing)

        ' Weitere Eingabefelder uses 30402, and Korrekturliste, Bilder und Dokumente and Karte use
        ' 30404, 30403 and 30405, so menu order and id order differ. The two entries in between
        ' carry Zusatzfelder_Erstes and Zusatzfelder_Letztes.
        _Ribbon.AddDropMenuItem(btnAZel, "Weitere Eingabefelder", 30402, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Zusatzfelder", eMenuConstants.Zusatzfelder_Erstes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Geographische Elemente", eMenuConstants.Zusatzfelder_Letztes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Korrekturliste", 30404, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Bilder und Dokumente", 30403, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Karte", 30405, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    End Sub

    Private Sub Create_Eingabe_Lesezeichen(ByRef RibbonGroup As RibbonPageGroup)

        ' The bookmark buttons have key tips L, N, V and A. None of them has a shortcut.
        _Ribbon.AddBigButton(RibbonGroup, "Lesezeichen" & Chr(13) & Chr(10) & "Ein/Aus", eMenuConstants.Lesezeichen_EinAus, 0, iconsAndImages.eIcons16.bookmark_add_18, iconsAndImages.eIcons32.bookmark_add_32, "Setzt ein Lesezeichen auf die aktuelle Beobachtung oder löscht dieses Lesezeichen.", "Lesezeichen setzen / löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächstes", eMenuConstants.Lesezeichen_Naechstes, 0, iconsAndImages.eIcons16.arrow_next16, iconsAndImages.eIcons32.arrow_next32, "Zum nächsten Lesezeichen navigieren.", "Nächstes Lesezeichen", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorheriges", eMenuConstants.Lesezeichen_Vorheriges, 0, iconsAndImages.eIcons16.arrow_previous16, iconsAndImages.eIcons32.arrow_previous32, "Zum vorherigen Lesezeichen navigieren.", "Vorheriges Lesezeichen", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Alle löschen", eMenuConstants.Lesezeichen_AlleLoeschen, 0, iconsAndImages.eIcons16.bookmark_cancel_18, iconsAndImages.eIcons32.bookmark_cancel_18, "Löscht alle vorhandenen Lesezeichen.", "Alle Lesezeichen löschen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Eingabe_Einstellungen(ByRef RibbonGroup As RibbonPageGroup)

        ' The button itself receives Nothing as its handler; only its entries raise commands. On
        ' the Orte und Gebiete tab the same id is a small drop-down button that does receive the
        ' handler.
        Dim btnKarteSettings As BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Kartenanzeige" & Chr(13) & Chr(10) & "einstellen", eMenuConstants.frmTools_BeringungsObs_Karten_Auswahl, 0,
        iconsAndImages.eIcons16.map_add16x16, iconsAndImages.eIcons32.map_add32x32, "Stellen Sie hier den Kartentyp für die Fundpunktverortung um.", "Kartenanzeige einstellen", Keys.None, "K", BarItemVisibility.Always, True, Nothing)
        ' These entries reuse the ids of the map settings on the Orte und Gebiete tab, so both tabs
        ' trigger the same commands. Map_ShowOccurrencePoint is also the "Fundort anzeigen" button
        ' in the Tools group.
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Fundort anzeigen", eMenuConstants.Map_ShowOccurrencePoint, 0, iconsAndImages.eIcons16.map_fln, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' In both branches, the entry right after Fundort anzeigen passes True as the third
        ' Boolean argument. Above range_Advanced that is Dateibasierte Karten. Otherwise it is
        ' WebTileServer-Kartenanzeige, which is then the only map source listed.
        If cAppType > clsEnums.eAppType.range_Advanced Then
            _Ribbon.AddDropMenuItem(btnKarteSettings, "Dateibasierte Karten", eMenuConstants.Map_FileBased, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WebTileServer-Kartenanzeige", eMenuConstants.Map_WebTileServer_EPSG3857, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WMS-Kartenanzeige", eMenuConstants.Map_WMS_MapServer, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        Else
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WebTileServer-Kartenanzeige", eMenuConstants.Map_WebTileServer_EPSG3857, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        End If
        ' The reset and reference system entries also pass True, and both appear in every edition.
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Kartenanzeige zurücksetzen", eMenuConstants.Map_FactoryReset, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        ' Map_ReferenceSystem is also the id of the «Referenzsystem einstellen» drop button on the
        ' Orte und Gebiete tab, so both reach the handler under one number.
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Projektionssystem ändern", eMenuConstants.Map_ReferenceSystem, 0, iconsAndImages.eIcons16.Settings, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)

        'Menüeingabe für Eingabecombo
        Dim cb As New RepositoryItemTextEdit() With {
            .CharacterCasing = CharacterCasing.Upper
        }

        ' Id and Tag.MenuConstants both carry CONTROL_SEARCHBOX, as in the other hand-built edit items; keep
        ' them equal when changing either. The editor above upper-cases typed text, so whatever is
        ' read from this box arrives in upper case. The field is public so other code can read the
        ' search text.
        Dim RibbonTag = New NORNERIO.Standard.DevEx.clsRibbonTag With {.MenuConstants = eMenuConstants.CONTROL_SEARCHBOX}
        Eingabe_SearchBox = New BarEditItem() With {
            .Edit = cb,
            .Width = 172,
            .Name = "Eingabe_SearchBox",
            .Id = eMenuConstants.CONTROL_SEARCHBOX,
            .Tag = RibbonTag
        }
        ' The editor is registered in RepositoryItems of the ribbon control. The bar item is added
        ' to Items before its link is placed in the group.
        _RibbonControl.RepositoryItems.Add(cb)
        _RibbonControl.Items.Add(Eingabe_SearchBox)
        RibbonGroup.ItemLinks.Add(Eingabe_SearchBox)

    End Sub

    ''' <summary>
    ''' The ids follow meaning (Erste 2250, Vorher 2251, Nächste 2252, Letzte 2253), while the
    ''' buttons are added in the order Erste, Vorher, Letzte, Nächste. Placement can change freely
    ''' because the handler sees only the id.
    ''' </summary>
    Private Sub Create_Eingabe_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddSmallButton(RibbonGroup, "Erste", eMenuConstants.Navigation_Erste, 0, iconsAndImages.eIcons16._168, iconsAndImages.eIcons32.quick_start, "Navigiert zur ersten Beobachtung.", "Erste Beobachtung", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorher", eMenuConstants.Navigation_Vorher, 0, iconsAndImages.eIcons16.control_end_blue_16x, iconsAndImages.eIcons32.control_end_16x, "Navigiert zur vorhergehenden Beobachtung.", "Vorhergehende Beobachtung", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        ' Key tips A to D follow placement, so Letzte gets C and Nächste gets D, even though their
        ' ids are 2253 and 2252.
        _Ribbon.AddSmallButton(RibbonGroup, "Letzte", eMenuConstants.Navigation_Letzte, 0, iconsAndImages.eIcons16.control_110_blue_16x16, iconsAndImages.eIcons32.control_110_16x16, "Navigiert zur letzten Beobachtung.", "Letzte Beobachtung", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächste", eMenuConstants.Navigation_Naechste, 0, iconsAndImages.eIcons16.control, iconsAndImages.eIcons32.control_32x32, "Navigiert zur nächsten Beobachtung.", "Nächste Beobachtung", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked)
    End Sub

#End Region

#Region "Stammdaten"

    Private Sub Create_Stammdaten_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        ' Key tips N, B and L. None of the three buttons has a shortcut.
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & Chr(13) & Chr(10) & "Eintrag", eMenuConstants.Stammdaten_Neu, 0, iconsAndImages.eIcons16.new_page_7, iconsAndImages.eIcons32.new_page_7, "Legt einen neuen Eintrag an.", "Neuer Eintrag", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & Chr(13) & Chr(10) & "bearbeiten", eMenuConstants.Stammdaten_Bearbeiten, 0, iconsAndImages.eIcons16.page1_edit, iconsAndImages.eIcons32.page1_edit, "Den ausgewählten Eintrag bearbeiten.", "Eintrag bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & Chr(13) & Chr(10) & "löschen", eMenuConstants.Stammdaten_Loeschen, 0, iconsAndImages.eIcons16.delete_new_18, iconsAndImages.eIcons32.delete_new_18, "Löscht den ausgewählten Eintrag.", "Eintrag löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Stammdaten_Tools(ByRef RibbonGroup As RibbonPageGroup)
        ' Anzeigen and Ausblenden are two separate commands, not one toggle. The handler receives
        ' a different id for each.
        _Ribbon.AddSmallButton(RibbonGroup, "Eintrag anzeigen", eMenuConstants.Stammdaten_Anzeigen, 0, iconsAndImages.eIcons16.page_edit16_2, iconsAndImages.eIcons32.page_edit16_2, "Durch Aktivieren wird der Eintrag in allen Auswahllisten angezeigt.", "Eintrag anzeigen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Eintrag ausblenden", eMenuConstants.Stammdaten_Ausblenden, 0, iconsAndImages.eIcons16.page_edit16, iconsAndImages.eIcons32.page_edit16, "Durch Deaktivieren wird der Eintrag in allen Auswahllisten ausgeblendet.", "Eintrag ausblenden", Keys.None, "U", BarItemVisibility.Always, True, Menu_Clicked)
        ' Only a 16-pixel icon is given and the 32-pixel image is Nothing. This suits a small
        ' button, which shows the small icon.
        _Ribbon.AddSmallButton(RibbonGroup, "Literaturzitate", eMenuConstants.Stammdaten_Literaturzitate, 0, iconsAndImages.eIcons16.paper_text_image16x16, Nothing, "Zeigt für die ausgewählte Art die Literaturzitate an.", "Literaturzitate", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Artensteckbrief", eMenuConstants.Stammdaten_Artensteckbrief, 0, iconsAndImages.eIcons16.new_page_16, iconsAndImages.eIcons32.new_page_32, "Zeigt für die ausgewählte Art den Artensteckbrief an.", "Artensteckbrief", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)

        ' Key tip K. Spaltenbreiten below gets W and exists only above range_Advanced.
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & Chr(13) & Chr(10) & "konfiguration", eMenuConstants.Stammdaten_Spaltenkonfiguration, 0, iconsAndImages.eIcons16.hide_column, iconsAndImages.eIcons32.hide_column, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)
        If cAppType > clsEnums.eAppType.range_Advanced Then
            _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & Chr(13) & Chr(10) & "anpassen", eMenuConstants.Stammdaten_Spaltenbreiten, 0, Nothing, iconsAndImages.eIcons32.columnwidth, "Passt die Spaltenbreiten automatisch" & Chr(13) & Chr(10) & "an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked)
        End If
    End Sub

    Private Sub Create_Stammdaten_Filteransicht(ByRef RibbonGroup As RibbonPageGroup)

        ' Only an edition exactly equal to range_Advanced takes this branch. Every other edition,
        ' lower or higher, takes the Else branch and gets the SQL filter toggle. Editions above
        ' range_Advanced also get the large "Filter entfernen" button further down. Editions below
        ' range_Advanced get no "Filter entfernen" at all.
        If cAppType = clsEnums.eAppType.range_Advanced Then
            ' This button and its Check style are repeated identically in the Else branch. A
            ' change made to one copy must be made to the other.
            Dim btnRowFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", eMenuConstants.cmdVVK_ShowReportFilterRow, 0, iconsAndImages.eIcons16.autofilter, iconsAndImages.eIcons32.funnel2_32x32, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked)
            btnRowFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", eMenuConstants.cmdVVK_ResetReportFliterData, 0, iconsAndImages.eIcons16.funnel3_16x16, iconsAndImages.eIcons32.funnel3_32x32, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)

            Dim btnClearFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filter entfernen", eMenuConstants.cmdVVK_ResetFilter, 0, iconsAndImages.eIcons16.qube_blue16, iconsAndImages.eIcons32.qube_blue32, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)
            ' The button starts disabled and stays so until other code enables it.
            btnClearFilter.Enabled = False
        Else
            ' Mirror of the Advanced branch for «Filterzeile anzeigen». Only the third button
            ' differs between the two branches.
            Dim btnRowFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", eMenuConstants.cmdVVK_ShowReportFilterRow, 0, iconsAndImages.eIcons16.autofilter, iconsAndImages.eIcons32.funnel2_32x32, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked)
            btnRowFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", eMenuConstants.cmdVVK_ResetReportFliterData, 0, iconsAndImages.eIcons16.funnel3_16x16, iconsAndImages.eIcons32.funnel3_32x32, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)

            ' The SQL filter toggle exists only in this branch, so an edition equal to
            ' range_Advanced never shows it. Its key tip is S.
            Dim btnSQLFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "SQL-Filter", eMenuConstants.cmdVVK_ShowSQLFilterText, 0, iconsAndImages.eIcons16.textfield16x16, iconsAndImages.eIcons32.textfield32x32, "Eingabefeld zum Erstellen von benutzerdefinierten SQL-Statements anzeigen/ausblenden", "SQL-Filter", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)
            btnSQLFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        End If

        ' The Filter-Assistent is added after the branch, so every edition gets it after the
        ' filter buttons.
        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent", eMenuConstants.cmdVVK_OpenFilterAssistent, 0, Nothing, NORNERIO.Standard.RessourcenFiles.eIcons32.filter1_32x32, "Startet den Filter-Assistenten.", "Filter-Assistent", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        ' The large variant uses the same id 3116 as the small one in the Advanced branch, so the
        ' handler treats both alike. It also starts disabled.
        If cAppType > clsEnums.eAppType.range_Advanced Then
            Dim btnClearFilter As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Filter" & Chr(13) & Chr(10) & "entfernen", eMenuConstants.cmdVVK_ResetFilter, 0, iconsAndImages.eIcons16.qube_blue16, iconsAndImages.eIcons32.qube_blue32, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)
            btnClearFilter.Enabled = False
        End If
    End Sub

    Private Sub Create_Stammdaten_Exportieren(ByRef RibbonGroup As RibbonPageGroup)
        ' The Excel and XML exports get key tips X and M.
        _Ribbon.AddBigButton(RibbonGroup, "Microsoft" & Chr(13) & Chr(10) & "Excel-Datei", eMenuConstants.Stammdaten_Excel, 0, iconsAndImages.eIcons16.excel16x16, iconsAndImages.eIcons32.table_excel, "Exportiert die aktuelle Liste als Microsoft Excel-Datei.", "Microsoft Excel-Export", Keys.None, "X", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "XML-Datei", eMenuConstants.Stammdaten_XML, 0, iconsAndImages.eIcons16.xml_document_16x16, iconsAndImages.eIcons32.xml_document_32x32, "Exportiert die aktuelle Liste als XML-Datei.", "XML-Export", Keys.None, "M", BarItemVisibility.Always, True, Menu_Clicked)
    End Sub

    Private Sub Create_Stammdaten_Weitergabe(ByRef RibbonGroup As RibbonPageGroup)
        ' These two buttons use the literal ids 3125 and 3126. Here + joins the caption parts
        ' because all operands are strings or characters; & does the same elsewhere in this class.
        _Ribbon.AddBigButton(RibbonGroup, "Daten" + Chr(13) + Chr(10) + "exportieren", 3125, 0, iconsAndImages.eIcons16.redo, iconsAndImages.eIcons32.redo, "Exportiert die Elemente der aktuellen Liste als XML-Weitergabedatei. Diese Datei kann in einer anderen MultiBaseCS Datenbank wieder importiert werden.", "XML-Weitergabedatei exportieren", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Daten" + Chr(13) + Chr(10) + "importieren", 3126, 0, iconsAndImages.eIcons16.data_go_16x16, iconsAndImages.eIcons32.data_go_32x32, "Importiert neue Elemente aus einer XML-Weitergabedatei.", "XML-Weitergabedatei importieren", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Stammdaten_Ringbestand(ByRef RibbonGroup As RibbonPageGroup)
        ' The three ring stock commands are small buttons with key tips A, R and Z.
        _Ribbon.AddSmallButton(RibbonGroup, "Ringe anlegen", eMenuConstants.Ringe_Anlegen, 0, iconsAndImages.eIcons16.add_column, iconsAndImages.eIcons32.add_column, "Öffnet den Dialog, um neue Ringe anzulegen.", "Ringe anlegen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Ringbestand öffnen", eMenuConstants.Ringbestand_Oeffnen, 0, iconsAndImages.eIcons16.documents, iconsAndImages.eIcons32.documents, "Öffnet den Ringbestand.", "Ringbestand öffnen", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Ringbestand anzeigen", eMenuConstants.Ringbestand_Zentrale, 0, iconsAndImages.eIcons16.table_sql_view, iconsAndImages.eIcons32.table_sql_view, "Zeigt den Ringbestand der Beringungszentrale an.", "Ringbestand anzeigen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Stammdaten_Ringausgabe(ByRef RibbonGroup As RibbonPageGroup)

        ' The BirdBase issue and the ring list are usable in every edition.
        _Ribbon.AddBigButton(RibbonGroup, "Ringausgabe" & Chr(13) & Chr(10) & "öffnen", eMenuConstants.Ringausgabe_Oeffnen, 0, iconsAndImages.eIcons16.notebook_add2_16x16, iconsAndImages.eIcons32.notebook_add2_32x32, "Öffnet die Ringausgabe für BirdBase.", "Ringausgabe (BirdBase)", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked)
        ' Ringliste anzeigen has key tip L. The Ringausgabe button before it has R.
        _Ribbon.AddBigButton(RibbonGroup, "Ringliste" & Chr(13) & Chr(10) & "anzeigen", eMenuConstants.Ringliste_Anzeigen, 0, iconsAndImages.eIcons16.table_sql_view, iconsAndImages.eIcons32.table_sql_view, "Öffnet die Druckvorschau für die Ausgabe einer Ringliste.", "Ringliste anzeigen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        ' The BatBase variant, id 3124, is created but disabled and set to Visibility Never. Both
        ' settings must change before anyone can click it.
        Dim btnBatBaseRing As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Ringausgabe" & Chr(13) & Chr(10) & "öffnen", 3124, 0, iconsAndImages.eIcons16.notebook_add2_16x16, iconsAndImages.eIcons32.notebook_add2_32x32, "Öffnet die Ringausgabe für BatBase.", "Ringausgabe (BatBase)", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked)
        btnBatBaseRing.Enabled = False
        btnBatBaseRing.Visibility = BarItemVisibility.Never

    End Sub

    Private Sub Create_Stammdaten_Artensuche(ByRef RibbonGroup As RibbonPageGroup)
        ' Unlike the drop buttons on the Eingabe tab, this one, with id 3210, is given
        ' Menu_Clicked as well as its entries.
        Dim btn_Artensuche As BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Artensuche", 3210, 0,
        NORNERIO.Standard.RessourcenFiles.eIcons16.search16x16, iconsAndImages.eIcons32.search16x16, "Öffnet die Artensuche.", "Artensuche", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        ' Captions come from the eKategorie descriptions, so renaming a description renames the
        ' entry. Ids 3211 to 3217 follow the listed order: Saeugetiere, Voegel, Reptilien,
        ' Amphibien, Fische, Pflanzen, Pilze.
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Saeugetiere), 3211, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Voegel), 3212, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Reptilien), 3213, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Amphibien), 3214, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Fische), 3215, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Pflanzen), 3216, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_Artensuche, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eKategorie.Pilze), 3217, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
    End Sub

    Private Sub Create_Stammdaten_Einstellungen(ByRef RibbonGroup As RibbonPageGroup)

        ' HideTextEditor allows picking only, no typing. No entries are added here, so the list
        ' stays empty until other code fills it.
        Dim cb As New RepositoryItemComboBox() With {
                .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
            }

        ' Id and Tag.MenuConstants carry the same number, 160, like the other hand-built edit
        ' items.
        Dim RibbonTag = New NORNERIO.Standard.DevEx.clsRibbonTag With {.MenuConstants = 160}
        ' The Einstellungen group that holds this item was created in CreateRibbon with the same
        ' number, 160.
        Stammdaten_MaxListCombo = New BarEditItem() With {
            .Edit = cb,
            .Width = 172,
            .Name = "Stammdaten_MaxList",
            .Id = 160,
            .Tag = RibbonTag
        }
        ' Editor first, then the item, then the link: the same order as for the Eingabe search
        ' box.
        _RibbonControl.RepositoryItems.Add(cb)
        _RibbonControl.Items.Add(Stammdaten_MaxListCombo)
        RibbonGroup.ItemLinks.Add(Stammdaten_MaxListCombo)


    End Sub

#End Region

#Region "Orte und Gebiete"

    Private Sub Create_OrteUndGebiete_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        ' "Baum" and "Liste" are separate check buttons. Nothing here makes them exclusive, so
        ' pressing one does not release the other.
        Dim btnAnsichtAislBaum As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Ansicht" & Chr(13) & Chr(10) & "als Baum", eMenuConstants.Orte_AlsBaum, 0,
       NORNERIO.Standard.RessourcenFiles.eIcons16.folder_exp16, NORNERIO.Standard.RessourcenFiles.eIcons32.folder_exp32, "Zeigt die Orte in der Baumstruktur an.", "Ansicht als Baumstruktur", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        btnAnsichtAislBaum.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

        Dim btnAnsichtAislListe As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Ansicht" & Chr(13) & Chr(10) & "als Liste", eMenuConstants.Orte_AlsListe, 0,
        NORNERIO.Standard.RessourcenFiles.eIcons16.listview_32x32, NORNERIO.Standard.RessourcenFiles.eIcons32.listview_32x322, "Zeigt die Orte als Liste an.", "Ansicht als Liste", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        btnAnsichtAislListe.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

        Dim btnAnsichtOrdnerZuerst As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Ordner" & Chr(13) & Chr(10) & "zuerst", eMenuConstants.Orte_OrdnerZuerst, 0,
        NORNERIO.Standard.RessourcenFiles.eIcons16.folder_document, NORNERIO.Standard.RessourcenFiles.eIcons32.folder_document, "Zeigt Ordner in der Liste der Baumansicht oben an.", "Ordner zuerst anzeigen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked)
        ' Ordner zuerst is a third check button, with key tip O. Its pressed state is independent
        ' of the two view buttons.
        btnAnsichtOrdnerZuerst.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

    End Sub

    Private Sub Create_OrteUndGebiete_Aktionen(ByRef RibbonGroup As RibbonPageGroup)
        ' Key tips N, B, L and A, the same letters the Regionen actions group uses for its four
        ' buttons.
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & Chr(13) & Chr(10) & "Ort", eMenuConstants.Ort_Neu, 0, iconsAndImages.eIcons16.new_page_7, iconsAndImages.eIcons32.new_page_7, "Fügt einen neuen Ort der Liste hinzu.", "Neuer Ort", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & Chr(13) & Chr(10) & "bearbeiten", eMenuConstants.Ort_Bearbeiten, 0, iconsAndImages.eIcons16.page1_edit, iconsAndImages.eIcons32.page1_edit, "Öffnet den Dialog zum Bearbeiten des Ortes.", "Ort bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & Chr(13) & Chr(10) & "löschen", eMenuConstants.Ort_Loeschen, 0, iconsAndImages.eIcons16.delete_new_18, iconsAndImages.eIcons32.delete_new_18, "Löscht den ausgewählten Ort.", "Ort löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", eMenuConstants.Orte_Aktualisieren, 0, iconsAndImages.eIcons16.arrow_refresh, iconsAndImages.eIcons32.arrow_refresh, "Aktualisiert die Liste.", "Liste aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_OrteUndGebiete_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Ort in Karte" & Chr(13) & Chr(10) & "anzeigen", eMenuConstants.Ort_InKarte, 0, iconsAndImages.eIcons16.map_fln, iconsAndImages.eIcons32.map_fln, "Zeigt den ausgewählten Ort in der Karte an.", "Ort in Karte anzeigen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)
        ' Biberrevierkarte uses key tip V and has no edition check.
        _Ribbon.AddBigButton(RibbonGroup, "Biberrevierkarte" & Chr(13) & Chr(10) & "erstellen", eMenuConstants.Orte_Biberrevierkarte, 0, iconsAndImages.eIcons16.image16x16, iconsAndImages.eIcons32.map1, "Erstellt eine Biberrevierkarte für das ausgewählte Biberrevier und zeigt diese an.", "Biberrevierkarte anzeigen", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked)

        ' Ctrl+F is 70 + 131072 = 131142. The Regionen search button uses the same combination.
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & Chr(13) & Chr(10) & "suchen", eMenuConstants.Ort_Suchen, 0, iconsAndImages.eIcons16.search16x16, iconsAndImages.eIcons32.search16x16, "Öffnet den Dialog zum Suchen eines Ortes.", "Ort suchen (Strg+F)", Keys.F + Keys.Control, "S", BarItemVisibility.Always, True, Menu_Clicked)
        Dim btnSpaltenkonfiguration As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & Chr(13) & Chr(10) & "konfiguration", eMenuConstants.Orte_Spaltenkonfiguration, 0, iconsAndImages.eIcons16.hide_column, iconsAndImages.eIcons32.hide_column, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)
        ' On this tab the column configuration starts disabled. The Stammdaten counterpart, 3107,
        ' starts enabled.
        btnSpaltenkonfiguration.Enabled = False
        ' Spaltenbreiten exists only above range_Advanced, as on the Stammdaten tab.
        If cAppType > clsEnums.eAppType.range_Advanced Then _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & Chr(13) & Chr(10) & "anpassen", eMenuConstants.Orte_Spaltenbreiten, 0, Nothing, iconsAndImages.eIcons32.columnwidth, "Passt die Spaltenbreiten automatisch" & Chr(13) & Chr(10) & "an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_OrteUndGebiete_Zusatzfelder(ByRef RibbonGroup As RibbonPageGroup)

        Dim btnVisibleZFelder As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & Chr(13) & Chr(10) & "Zusatzfelder", eMenuConstants.Orte_Zusatzfelder, 0,
        iconsAndImages.eIcons16.container, iconsAndImages.eIcons32.container2, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)
        ' Key tip Z here, while the counterpart on the Eingabe tab uses S. The button is kept only
        ' in a local variable, not in a public field.
        btnVisibleZFelder.ButtonStyle = BarButtonStyle.Check

        'Zusatzfelder anzeigen
        Dim btnAZel As BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & Chr(13) & Chr(10) & "Zusatzfelder",
        4020, 0, iconsAndImages.eIcons16.document_list, iconsAndImages.eIcons32.document_list2, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)

        ' These entries use Default style, while the Zusatzfelder menu on the Eingabe tab uses
        ' Check. The literal ids are those of the Eingabe menu plus 500: Korrekturliste 30404
        ' becomes 30904, Bilder und Dokumente 30403 becomes 30903, and Karte 30405 becomes 30905.
        _Ribbon.AddDropMenuItem(btnAZel, "Ortsdaten / Ortsdetails", eMenuConstants.Orte_Zusatzfelder_Erstes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Geographische Elemente", eMenuConstants.Orte_Zusatzfelder_Letztes, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Korrekturliste", 30904, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Bilder und Dokumente", 30903, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnAZel, "Karte", 30905, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

    End Sub

    Private Sub Create_OrteUndGebiete_Filteransicht(ByRef RibbonGroup As RibbonPageGroup)

        ' Same edition split as in the Stammdaten filter group, here with ids 4013, 4014, 4015 and
        ' 4007.
        If cAppType = clsEnums.eAppType.range_Advanced Then
            ' Both branches repeat these settings, so keep them in step. Only the third button
            ' differs: «Filter entfernen» here, the SQL filter in the Else branch.
            Dim btnRowFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", eMenuConstants.cmdShowReportFilterRow, 0, iconsAndImages.eIcons16.autofilter, iconsAndImages.eIcons32.funnel2_32x32, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked)
            btnRowFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

            Dim btnRowFilterClear As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", eMenuConstants.cmdResetReportFliterData, 0, iconsAndImages.eIcons16.funnel3_16x16, iconsAndImages.eIcons32.funnel3_32x32, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)
            ' Unlike in Stammdaten, "Filterzeile löschen" starts disabled here, in both branches.
            btnRowFilterClear.Enabled = False

            Dim btnClearFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filter entfernen", eMenuConstants.cmdResetFilter, 0, iconsAndImages.eIcons16.qube_blue16, iconsAndImages.eIcons32.qube_blue32, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)
            btnClearFilter.Enabled = False
        Else
            ' Mirror of the Advanced branch above for the filter row toggle and its disabled clear
            ' button.
            Dim btnRowFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", eMenuConstants.cmdShowReportFilterRow, 0, iconsAndImages.eIcons16.autofilter, iconsAndImages.eIcons32.funnel2_32x32, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked)
            btnRowFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check

            Dim btnRowFilterClear As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", eMenuConstants.cmdResetReportFliterData, 0, iconsAndImages.eIcons16.funnel3_16x16, iconsAndImages.eIcons32.funnel3_32x32, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked)
            btnRowFilterClear.Enabled = False

            ' The SQL filter toggle appears only outside range_Advanced, matching the Stammdaten
            ' group.
            Dim btnSQLFilter As BarButtonItem = _Ribbon.AddSmallButton(RibbonGroup, "SQL-Filter", eMenuConstants.cmdShowSQLFilterText, 0, iconsAndImages.eIcons16.textfield16x16, iconsAndImages.eIcons32.textfield32x32, "Eingabefeld zum Erstellen von benutzerdefinierten SQL-Statements anzeigen/ausblenden", "SQL-Filter", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked)
            btnSQLFilter.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        End If

        ' The Filter-Assistent and the large «Filter entfernen» follow the branch, as on the
        ' Stammdaten tab.
        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent", eMenuConstants.cmdOpenFilterAssistent, 0, Nothing, iconsAndImages.eIcons32.filter1_32x32, "Öffnet den Filter-Assistenten.", "Filter-Assistent", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)
        If cAppType > clsEnums.eAppType.range_Advanced Then
            Dim btnClearFilter As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Filter" & Chr(13) & Chr(10) & "entfernen", eMenuConstants.cmdResetFilter, 0, iconsAndImages.eIcons16.qube_blue16, iconsAndImages.eIcons32.qube_blue32, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked)
            btnClearFilter.Enabled = False
        End If
    End Sub

    Private Sub Create_OrteUndGebiete_Einstellungen(ByRef RibbonGroup As RibbonPageGroup)

        ' Here the map settings use a small drop-down button instead of a BarSubItem as on the
        ' Eingabe tab. The entries and ids are the same.
        Dim btnKarteSettings As BarButtonItem = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Kartenanzeige" & Chr(13) & Chr(10) & "einstellen", eMenuConstants.frmTools_BeringungsObs_Karten_Auswahl, 0,
        iconsAndImages.eIcons16.map_add16x16, iconsAndImages.eIcons32.map_add32x32, "Stellen Sie hier den Kartentyp " & Chr(13) & Chr(10) & "für die Fundpunktverortung um.", "Kartenanzeige einstellen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked)
        ' Same entries and the same True flags as the map settings on the Eingabe tab, including
        ' the edition split.
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Fundort anzeigen", eMenuConstants.Map_ShowOccurrencePoint, 0, iconsAndImages.eIcons16.map_fln, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        If cAppType > clsEnums.eAppType.range_Advanced Then
            _Ribbon.AddDropMenuItem(btnKarteSettings, "Dateibasierte Karten", eMenuConstants.Map_FileBased, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WebTileServer-Kartenanzeige", eMenuConstants.Map_WebTileServer_EPSG3857, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WMS-Kartenanzeige", eMenuConstants.Map_WMS_MapServer, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        Else
            _Ribbon.AddDropMenuItem(btnKarteSettings, "WebTileServer-Kartenanzeige", eMenuConstants.Map_WebTileServer_EPSG3857, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        End If
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Kartenanzeige zurücksetzen", eMenuConstants.Map_FactoryReset, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btnKarteSettings, "Projektionssystem ändern", eMenuConstants.Map_ReferenceSystem, 0, iconsAndImages.eIcons16.Settings, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)

        ' This drop button has the id Map_ReferenceSystem, the same as the «Projektionssystem
        ' ändern» entry just above. Its entries are generated from the known EPSG systems below.
        Dim btnEPSGSettings As BarButtonItem = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Referenzsystem" & Chr(13) & Chr(10) & "einstellen", eMenuConstants.Map_ReferenceSystem, 0,
        iconsAndImages.eIcons16.globe6, iconsAndImages.eIcons32.globe6, "Stellen Sie hier das Referenzsystem (EPSG) " & Chr(13) & Chr(10) & "für die Koordinatenanzeige ein. Lassen sich " & Chr(13) & Chr(10) & " die erfassten Koordinaten nicht im ausgewählten" & Chr(13) & Chr(10) & " Referenzsystem darstellen, wird der Fundpunkt in" & Chr(13) & Chr(10) & " Geographischen Koordinaten (WGS84) dargestellt.", "Referenzsystem einstellen", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked)

        ' The cast to Integer() works only while eKnownEPSGSystems keeps Integer as its underlying
        ' type. With another underlying type this line fails at run time.
        Dim epsgCodes As Integer() = [Enum].GetValues(GetType(clsCoordinateSystems.eKnownEPSGSystems))
        ' Used only for GetName inside the query below. The lambda captures this instance, and the
        ' query runs once, before the loop.
        Dim coordinateSystemsStatic As New clsCoordinateSystems

        ' UNBEKANNT is left out, so it never appears as a choice. Entries are sorted by the
        ' display name from GetName, not by code, so a new enum member can move entries but never
        ' changes their ids. ToList runs the query once, before the loop starts.
        For Each epsgCode In epsgCodes.Where(Function(e) e <> clsCoordinateSystems.eKnownEPSGSystems.UNBEKANNT).Select(Function(e) New With {.Code = e, .Name = coordinateSystemsStatic.GetName(e)}).OrderBy(Function(x) x.Name).ToList()

            ' Each coordinate system gets the command id 100000000 plus its EPSG code, so the
            ' handler gets the code back by subtracting 100000000. For example, a code of 4326
            ' becomes id 100004326. The offset keeps these ids far above every other command
            ' number in this class, the highest of which is 30823. A code above 2047483647 would
            ' overflow Integer.
            _Ribbon.AddDropMenuItem(btnEPSGSettings, epsgCode.Name, 100000000 + epsgCode.Code, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        Next


    End Sub

    Private Sub Create_OrteUndGebiete_Filter(ByRef RibbonGroup As RibbonPageGroup)
        ' The caption starts with "- Keine Auswahl -". Entry 4022 clears the geometry filter, and
        ' 4023 to 4025 choose point, line or polygon.
        Dim btn_FilterGeometrie As BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Filter Geometrietyp" & Chr(13) & Chr(10) & "- Keine Auswahl -",
        4021, 0, iconsAndImages.eIcons16.filter3_16x16, NORNERIO.Standard.RessourcenFiles.eIcons32.filter2_32x32, "Filtert die Liste nach einem Geometrietyp.", "Filter nach Geometrietyp", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked)
        ' Nothing in this class changes the drop button's caption after a choice, so it keeps «-
        ' Keine Auswahl -» as built.
        _Ribbon.AddDropMenuItem(btn_FilterGeometrie, "- Keine Auswahl -", eMenuConstants.Orte_Geometrietyp_Keiner, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_FilterGeometrie, "Punkt", 4023, 0, iconsAndImages.eIcons16.world_pin, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_FilterGeometrie, "Linie", 4024, 0, iconsAndImages.eIcons16.world_line, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(btn_FilterGeometrie, "Fläche", eMenuConstants.Orte_Geometrietyp_Flaeche, 0, iconsAndImages.eIcons16.world_polygon, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Gets or sets the visibility of a tab found by its tag. Without a ribbon control the getter
    ''' returns False and the setter does nothing.
    ''' </summary>
    Default Public Property [TabVisible](ByVal Tab As eRibbonTabs) As Boolean
        Get
            If _RibbonControl Is Nothing Then Return False
            ' The getter uses the found page directly, so it requires a page with this tag to
            ' exist. The setter below skips a missing page without an error.
            Return GetRibbonPageByTag(Tab).Visible
        End Get
        Set
            If _RibbonControl Is Nothing Then Exit Property
            Dim page As RibbonPage = GetRibbonPageByTag(Tab)
            If Not page Is Nothing Then page.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first page whose Tag matches, or Nothing. Only a Tag that holds an eRibbonTabs
    ''' value can match; pages with no Tag or a Tag of another type, such as a plain Integer or a
    ''' string, are skipped. The loop needs _RibbonControl to be set: TabVisible checks this first,
    ''' Select_ModulTab does not.
    ''' </summary>
    Public Function GetRibbonPageByTag(tag As eRibbonTabs) As RibbonPage

        For Each Page As RibbonPage In _RibbonControl.Pages
            ' «Page.Tag Is Nothing = False» groups as «(Page.Tag Is Nothing) = False», which is
            ' the same as «Page.Tag IsNot Nothing».
            If Page.Tag Is Nothing = False Then
                If TypeOf Page.Tag Is eRibbonTabs Then
                    ' The comparison is on the numeric value, so two members of eRibbonTabs must
                    ' never share a number.
                    If CInt(Page.Tag) = tag Then
                        Return Page
                    ElseIf Page.Tag.ToString = tag.ToString Then
                        Return Page
                    End If
                End If
            End If
        Next
        ' Reached when Pages is empty or when no page holds a matching eRibbonTabs tag.
        Return Nothing

    End Function

    ''' <summary>
    ''' Selects the ribbon tab that belongs to a module. If no page carries the matching tag,
    ''' SelectedPage is set to Nothing. A module that is not listed leaves the current selection
    ''' unchanged.
    ''' </summary>
    Public Sub Select_ModulTab(ByVal Modul As UserControls.ShortcutBar.eModule)

        ' Every branch assigns SelectedPage from GetRibbonPageByTag, which loops over
        ' _RibbonControl.Pages without a Nothing check. The control must therefore exist.
        Select Case Modul
            Case UserControls.ShortcutBar.eModule.Auswertung
                ' For example, Auswertung looks for the page tagged eRibbonTabs.Auswertung, whose
                ' value is 21. CreateRibbon builds no such page, so unless the control holds one,
                ' SelectedPage becomes Nothing.
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Auswertung)
            Case UserControls.ShortcutBar.eModule.BatBase
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.BatBase)
            Case UserControls.ShortcutBar.eModule.BirdBase
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.BirdBase)
            Case UserControls.ShortcutBar.eModule.Browser
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Browser)
            Case UserControls.ShortcutBar.eModule.Eingabe
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Eingabe)
            Case UserControls.ShortcutBar.eModule.Erweiterungen
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Erweiterungen)
            ' The two enums differ in name here: the module Etikettendruck maps to the tab
            ' Etiketten.
            Case UserControls.ShortcutBar.eModule.Etikettendruck
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Etiketten)
            Case UserControls.ShortcutBar.eModule.Explorer
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Explorer)
            Case UserControls.ShortcutBar.eModule.FFHMonitoring
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.FFHMonitoring)
            Case UserControls.ShortcutBar.eModule.Gruppenansicht
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Gruppenansicht)
            Case UserControls.ShortcutBar.eModule.Karte
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Karte)
            ' Liste selects the Liste tab, even though Get_RibbonTabVisibility also reports the
            ' Auswertung tab as belonging to the Liste module.
            Case UserControls.ShortcutBar.eModule.Liste
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Liste)
            Case UserControls.ShortcutBar.eModule.MonitoringWolf
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.MonitoringWolf)
            Case UserControls.ShortcutBar.eModule.Fischkataster
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Fischkataster)
            Case UserControls.ShortcutBar.eModule.Korrekturliste
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Korrekturliste)
            Case UserControls.ShortcutBar.eModule.OrteUndGebiete
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.OrteUndGebiete)
            Case UserControls.ShortcutBar.eModule.Stammdaten
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Stammdaten)
            Case UserControls.ShortcutBar.eModule.WebTileKarte
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.WebTileKarte)
            Case UserControls.ShortcutBar.eModule.Kartenexport
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Kartenexport)
            Case UserControls.ShortcutBar.eModule.ReferenzPflege
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.ReferenzPflege)
            Case UserControls.ShortcutBar.eModule.Regionen
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Regionen)
            Case UserControls.ShortcutBar.eModule.FileManager
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.FileManager)
            Case UserControls.ShortcutBar.eModule.Briefe
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Briefe)
            Case UserControls.ShortcutBar.eModule.Importe
                _RibbonControl.SelectedPage = Me.GetRibbonPageByTag(eRibbonTabs.Importe)
        End Select


    End Sub

    ''' <summary>
    ''' Decides whether a tab belongs to a module. Each tab matches only its own module, with one
    ''' exception: Auswertung also matches Liste. MultiBaseCS, Import, Export, Extras and Hilfe
    ''' match no module and return False for every module.
    ''' </summary>
    Public Function Get_RibbonTabVisibility(ByVal Tab As eRibbonTabs, ByVal Modul As UserControls.ShortcutBar.eModule) As Boolean
        ' The chain stops at the first true branch. Both sides of each And are always evaluated,
        ' which has no side effects here because they are plain enum comparisons.
        If Tab = eRibbonTabs.Browser And Modul = UserControls.ShortcutBar.eModule.Browser Then
            Return True
        ElseIf Tab = eRibbonTabs.Explorer And Modul = UserControls.ShortcutBar.eModule.Explorer Then
            Return True
        ElseIf Tab = eRibbonTabs.Stammdaten And Modul = UserControls.ShortcutBar.eModule.Stammdaten Then
            Return True
        ElseIf Tab = eRibbonTabs.OrteUndGebiete And Modul = UserControls.ShortcutBar.eModule.OrteUndGebiete Then
            Return True
        ElseIf Tab = eRibbonTabs.Regionen And Modul = UserControls.ShortcutBar.eModule.Regionen Then
            Return True
        ElseIf Tab = eRibbonTabs.Briefe And Modul = UserControls.ShortcutBar.eModule.Briefe Then
            Return True
        ElseIf Tab = eRibbonTabs.Importe And Modul = UserControls.ShortcutBar.eModule.Importe Then
            Return True
        ElseIf Tab = eRibbonTabs.FileManager And Modul = UserControls.ShortcutBar.eModule.FileManager Then
            Return True
        ElseIf Tab = eRibbonTabs.Eingabe And Modul = UserControls.ShortcutBar.eModule.Eingabe Then
            Return True
        ElseIf Tab = eRibbonTabs.ReferenzPflege And Modul = UserControls.ShortcutBar.eModule.ReferenzPflege Then
            Return True
        ElseIf Tab = eRibbonTabs.Gruppenansicht And Modul = UserControls.ShortcutBar.eModule.Gruppenansicht Then
            Return True
        ElseIf Tab = eRibbonTabs.Korrekturliste And Modul = UserControls.ShortcutBar.eModule.Korrekturliste Then
            Return True
        ElseIf Tab = eRibbonTabs.Liste And Modul = UserControls.ShortcutBar.eModule.Liste Then
            Return True
        ElseIf Tab = eRibbonTabs.Karte And Modul = UserControls.ShortcutBar.eModule.Karte Then
            Return True
        ElseIf Tab = eRibbonTabs.WebTileKarte And Modul = UserControls.ShortcutBar.eModule.WebTileKarte Then
            Return True
        ElseIf Tab = eRibbonTabs.Auswertung And Modul = UserControls.ShortcutBar.eModule.Auswertung Then
            Return True
        ElseIf Tab = eRibbonTabs.Auswertung And Modul = UserControls.ShortcutBar.eModule.Liste Then 'Listenmodul und Arten-Options teilen sich den Auswertung-Tab!
            ' Worked case: Tab Auswertung with Modul Liste fails the branch above and returns True
            ' here. The reverse, Tab Liste with Modul Auswertung, matches no branch and returns
            ' False.
            Return True
        ElseIf Tab = eRibbonTabs.Kartenexport And Modul = UserControls.ShortcutBar.eModule.Kartenexport Then
            Return True
        ElseIf Tab = eRibbonTabs.Etiketten And Modul = UserControls.ShortcutBar.eModule.Etikettendruck Then
            Return True
        ElseIf Tab = eRibbonTabs.BatBase And Modul = UserControls.ShortcutBar.eModule.BatBase Then
            Return True
        ElseIf Tab = eRibbonTabs.BirdBase And Modul = UserControls.ShortcutBar.eModule.BirdBase Then
            Return True
        ElseIf Tab = eRibbonTabs.Erweiterungen And Modul = UserControls.ShortcutBar.eModule.Erweiterungen Then
            Return True
        ElseIf Tab = eRibbonTabs.MonitoringWolf And Modul = UserControls.ShortcutBar.eModule.MonitoringWolf Then
            Return True
        ElseIf Tab = eRibbonTabs.Fischkataster And Modul = UserControls.ShortcutBar.eModule.Fischkataster Then
            Return True
        ElseIf Tab = eRibbonTabs.FFHMonitoring And Modul = UserControls.ShortcutBar.eModule.FFHMonitoring Then
            Return True

        End If
        ' Any pair not listed ends here. Examples are Tab Hilfe with any module, or Tab Import
        ' with Modul Importe, because only the Importe tab is matched to that module.
        Return False
    End Function


#Region "Ribbon-Toolbar"

#Region "Regionen"

    Private Sub Create_Regionen_Ansicht(ByRef RibbonGroup As RibbonPageGroup)

        ' Check style keeps this button pressed between clicks. Its key tip is D.
        Dim btnVisibleZFelder As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Details" & Chr(13) & Chr(10) & "zum Eintrag", eMenuConstants.Regionen_Details, 0,
        iconsAndImages.eIcons16.container, iconsAndImages.eIcons32.container2, "Zeigt Details zur aktuellen räumlichen Einheit.", "Details zum Eintrag", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked)
        btnVisibleZFelder.ButtonStyle = BarButtonStyle.Check

    End Sub

    Private Sub Create_Regionen_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        ' Four separate commands, each with its own Regionen_ id. None of them has a shortcut.
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & Chr(13) & Chr(10) & "Eintrag", eMenuConstants.Regionen_Neu, 0, iconsAndImages.eIcons16.new_page_7, iconsAndImages.eIcons32.new_page_7, "Fügt eine neue räumliche Einheit der Liste hinzu.", "Neuer Eintrag", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & Chr(13) & Chr(10) & "bearbeiten", eMenuConstants.Regionen_Bearbeiten, 0, iconsAndImages.eIcons16.page1_edit, iconsAndImages.eIcons32.page1_edit, "Öffnet den Dialog zum Bearbeiten der räumlichen Einheit.", "Eintrag bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & Chr(13) & Chr(10) & "löschen", eMenuConstants.Regionen_Loeschen, 0, iconsAndImages.eIcons16.delete_new_18, iconsAndImages.eIcons32.delete_new_18, "Löscht die ausgewählte räumliche Einheit.", "Eintrag löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", eMenuConstants.Regionen_Aktualisieren, 0, iconsAndImages.eIcons16.arrow_refresh, iconsAndImages.eIcons32.arrow_refresh, "Aktualisiert die Liste.", "Aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    Private Sub Create_Regionen_Tools(ByRef RibbonGroup As RibbonPageGroup)
        ' Ctrl+F is also given to Ort suchen on the Orte und Gebiete tab. The two buttons sit on
        ' different tabs and carry different ids.
        _Ribbon.AddBigButton(RibbonGroup, "Räumliche" & Chr(13) & Chr(10) & "Einheit suchen", eMenuConstants.Regionen_Suchen, 0, iconsAndImages.eIcons16.search16x16, iconsAndImages.eIcons32.search16x16, "Öffnet den Dialog zum Suchen einer räumlichen Einheit.", "Räumliche Einheit suchen", Keys.F + Keys.Control, "S", BarItemVisibility.Always, True, Menu_Clicked)
    End Sub

#End Region

#End Region

#Region "Statusleiste festlegen"

    ''' <summary>
    ''' Public, so code outside this class can reach each status item directly. All eleven stay
    ''' Nothing until CreateStatusBar runs.
    ''' </summary>
    Public StatusBar_StatusImage As BarStaticItem
    Public StatusBar_BrowserStatus As BarStaticItem
    Public StatusBar_DBMS As BarStaticItem
    ''' <summary>
    ''' Double-clicks on this item and on StatusBar_SystemErrors are forwarded through the
    ''' StatusBar_DoubleClick event.
    ''' </summary>
    Public StatusBar_RowNums_Bundesland As BarStaticItem
    Public StatusBar_Connection As BarStaticItem
    Public StatusBar_Server_Time As BarStaticItem
    Public StatusBar_UserGroup As BarStaticItem
    Public StatusBar_FilterMode As BarStaticItem
    Public StatusBar_EditionVersion As BarStaticItem
    Public StatusBar_LicenseImage As BarStaticItem
    Public StatusBar_SystemErrors As BarStaticItem

    ''' <summary>
    ''' Creates eleven status items with fixed ids 1 to 11, registers them with the ribbon control
    ''' and then links them to the status bar. The order of links sets the display order within each
    ''' alignment side. Calling this again creates new items and links, and the public fields then
    ''' point to the newest ones.
    ''' </summary>
    Public Sub CreateStatusBar(ByRef RibbonStatusBar As RibbonStatusBar)
        'Statusleisten-Buttons erstellen.
        StatusBar_StatusImage = New BarStaticItem() With {
            .Caption = "",
            .Id = 1,
            .Alignment = BarItemLinkAlignment.Left,
            .Width = 20,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.None,
            .Border = BorderStyles.Office2003
            }

        ' Spring items share the width that is left over. MinWidth keeps the browser status at
        ' least 100 pixels wide when space runs short. Fixed items with AutoSize None keep their
        ' Width, for example 20 pixels for the status icon.
        StatusBar_BrowserStatus = New BarStaticItem() With {
            .Caption = "",
            .Id = 2,
            .Alignment = BarItemLinkAlignment.Left,
            .MinWidth = 100,
            .MaxWidth = 0,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }

        ' DBMS has a fixed width of 150 pixels with AutoSize None, plus a tooltip. It is the third
        ' item on the left side.
        StatusBar_DBMS = New BarStaticItem() With {
            .Caption = "",
            .Id = 3,
            .Alignment = BarItemLinkAlignment.Left,
            .Width = 150,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.None,
            .Border = BorderStyles.Office2003
        }
        ' Each item gets its own SuperToolTip. The variable is reassigned later, never changed
        ' after assignment, so earlier items keep their text.
        Dim sTooltip As New DevExpress.Utils.SuperToolTip()
        ' The first SuperToolTip goes to DBMS. Each later item gets a fresh tooltip object before
        ' its text is added.
        sTooltip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Datenbankmanagementsystem"})
        StatusBar_DBMS.SuperTip = sTooltip

        ' Fixed at 180 pixels, left-aligned, with no tooltip. It is one of the two items that
        ' raise the double-click event.
        StatusBar_RowNums_Bundesland = New BarStaticItem() With {
            .Caption = "",
            .Id = 4,
            .Alignment = BarItemLinkAlignment.Left,
            .Width = 180,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.None,
            .Border = BorderStyles.Office2003
        }
        ' Double-clicking the row count and federal state item is forwarded to the public
        ' StatusBar_DoubleClick event. e.Item tells subscribers which item was clicked.
        AddHandler StatusBar_RowNums_Bundesland.ItemDoubleClick, New ItemClickEventHandler(AddressOf StatusBarEx_DoubleClick)

        ' FilterMode is created fifth with Id 5 but linked eighth. Because it is left-aligned, it
        ' still appears on the left side after the row count item.
        StatusBar_FilterMode = New BarStaticItem() With {
            .Caption = "",
            .Id = 5,
            .Alignment = BarItemLinkAlignment.Left,
            .Width = 300,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }

        ' The only item with Default alignment; every other item is explicitly Left or Right.
        StatusBar_Connection = New BarStaticItem() With {
            .Caption = "",
            .Id = 6,
            .Alignment = BarItemLinkAlignment.Default,
            .Width = 300,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }
        sTooltip = New DevExpress.Utils.SuperToolTip()
        sTooltip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Datenbankverbindung"})
        StatusBar_Connection.SuperTip = sTooltip

        ' First of the five right-aligned items in link order: server time, user group, edition
        ' and version, license image, system errors.
        StatusBar_Server_Time = New BarStaticItem() With {
            .Caption = "",
            .Id = 7,
            .Alignment = BarItemLinkAlignment.Right,
            .Width = 250,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }
        sTooltip = New DevExpress.Utils.SuperToolTip()
        sTooltip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Server-Antwortzeit"})
        StatusBar_Server_Time.SuperTip = sTooltip

        StatusBar_EditionVersion = New BarStaticItem() With {
            .Caption = "",
            .Id = 8,
            .Alignment = BarItemLinkAlignment.Right,
            .Width = 250,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }
        sTooltip = New DevExpress.Utils.SuperToolTip()
        sTooltip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "MultiBaseCS Edition und Version"})
        StatusBar_EditionVersion.SuperTip = sTooltip

        ' Spring sizing with a width of 100 pixels and a tooltip for the user group.
        StatusBar_UserGroup = New BarStaticItem() With {
            .Caption = "",
            .Id = 9,
            .Alignment = BarItemLinkAlignment.Right,
            .Width = 100,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring,
            .Border = BorderStyles.Office2003
        }
        sTooltip = New DevExpress.Utils.SuperToolTip()
        sTooltip.Items.Add(New DevExpress.Utils.ToolTipItem() With {.Text = "Benutzergruppe"})
        StatusBar_UserGroup.SuperTip = sTooltip

        ' The license image and the system error item are each fixed at 25 pixels with AutoSize
        ' None, and neither has a tooltip.
        StatusBar_LicenseImage = New BarStaticItem() With {
            .Caption = "",
            .Id = 10,
            .Alignment = BarItemLinkAlignment.Right,
            .Width = 25,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.None,
            .Border = BorderStyles.Office2003
        }

        ' TextAlignment Near places any caption at the start of the 25-pixel field.
        StatusBar_SystemErrors = New BarStaticItem() With {
            .Caption = "",
            .Id = 11,
            .Alignment = BarItemLinkAlignment.Right,
            .Width = 25,
            .AutoSize = DevExpress.XtraBars.BarStaticItemSize.None,
            .Border = BorderStyles.Office2003,
            .TextAlignment = StringAlignment.Near
        }
        ' Double-clicks on the error indicator go to the same event as the row count item, so
        ' subscribers must check e.Item.
        AddHandler StatusBar_SystemErrors.ItemDoubleClick, New ItemClickEventHandler(AddressOf StatusBarEx_DoubleClick)

        ' Items are registered with the ribbon control before their links are added below.
        _RibbonControl.Items.AddRange({StatusBar_StatusImage, StatusBar_BrowserStatus, StatusBar_DBMS, StatusBar_RowNums_Bundesland, StatusBar_Connection, StatusBar_Server_Time, StatusBar_UserGroup, StatusBar_FilterMode, StatusBar_EditionVersion, StatusBar_LicenseImage, StatusBar_SystemErrors})


        ' Links are added after AddRange. The link order here, not the creation order above, sets
        ' the sequence on each side.
        RibbonStatusBar.ItemLinks.Add(StatusBar_StatusImage)
        RibbonStatusBar.ItemLinks.Add(StatusBar_BrowserStatus)
        RibbonStatusBar.ItemLinks.Add(StatusBar_DBMS)
        RibbonStatusBar.ItemLinks.Add(StatusBar_RowNums_Bundesland)
        RibbonStatusBar.ItemLinks.Add(StatusBar_Connection)
        RibbonStatusBar.ItemLinks.Add(StatusBar_Server_Time)
        RibbonStatusBar.ItemLinks.Add(StatusBar_UserGroup)
        RibbonStatusBar.ItemLinks.Add(StatusBar_FilterMode)
        RibbonStatusBar.ItemLinks.Add(StatusBar_EditionVersion)
        RibbonStatusBar.ItemLinks.Add(StatusBar_LicenseImage)
        RibbonStatusBar.ItemLinks.Add(StatusBar_SystemErrors)

    End Sub

    ''' <summary>
    ''' Passes sender and arguments on unchanged, so subscribers see the original status item.
    ''' </summary>
    Private Sub StatusBarEx_DoubleClick(sender As Object, e As ItemClickEventArgs)
        ' RaiseEvent does nothing when no handler is attached, so double-clicks go unnoticed until
        ' something subscribes.
        RaiseEvent StatusBar_DoubleClick(sender, e)
    End Sub

#End Region

End Class
