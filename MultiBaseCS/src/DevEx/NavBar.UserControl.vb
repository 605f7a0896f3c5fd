' Builds a DevExpress navigation pane with one group per application module and turns clicks in it
' into the bar's own events for the host form. The constructor takes over an existing
' NavBarControl and clears it. Create_ModulPages then adds the groups, filtered by app type and
' admin exclusions and shown or hidden by Get_ModulVisible. Each group's Name is the module number
' as text and its Tag is the number itself, and SelectedPage, HidePane and the ActiveGroupChanged
' handler map groups back to modules through these. Application must be set before
' Create_ModulPages, because that method and its helpers read _App throughout.
Imports System
Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls


#Region "Project Imports"
#End Region

Namespace DevEx
  ''' <summary>
  ''' Wraps an externally created NavBarControl instead of drawing its own items. The panel itself
  ''' only supplies the borderless, default-skinned container.
  ''' </summary>
  Public Class NavBar
    Inherits DevExpress.XtraEditors.PanelControl

#Region "Class objects"
    ''' <summary>
    ''' Fallback returned by GetBrowserLink for menu IDs it does not map, and for online-help cases
    ''' that match no app type or edition.
    ''' </summary>
    Public Const cDefaultURL As String = "https://blog.naturdaten.example/"

    Public Const cBrowserLink_HerzlichWillkommen As String = "https://blog.naturdaten.example/"
    Public Const cBrowserLink_MultiBaseCS As String = "https://www.naturdaten.example"
    Public Const cBrowserLink_Cloud As String = "https://cloud.naturdaten.example"
    Public Const cBrowserLink_Artensteckbrief As String = "https://www.artensteckbrief.de/"
    Public Const cBrowserLink_OnlineHilfeServer As String = "https://hilfe.naturdaten.example/server/"
    Public Const cBrowserLink_OnlineHilfeProfessional As String = "https://hilfe.naturdaten.example/professional/"
    Public Const cBrowserLink_OnlineHilfeHome As String = "https://hilfe.naturdaten.example/home/"
    Public Const cBrowserLink_OnlineHilfeBatBase As String = "https://hilfe.naturdaten.example/server/"
    Public Const cBrowserLink_OnlineHilfeBirdBase As String = "https://hilfe.naturdaten.example/birdbase/"
    Public Const cBrowserLink_BeringungszentraleHiddensee As String = "https://www.Beringungszentrale-Hiddensee.de/"
    Public Const cBrowserLink_HilfeAnfordernWeb As String = "https://support.naturdaten.example/"

    ''' <summary>
    ''' Menu numbers passed with ShowContextMenu, starting at 1, so a zero never names a menu.
    ''' </summary>
    Public Enum eShortcutBarContextMenu
      Stammdaten = 1
      BatBaseAktionenBeringung = 2
      BatBaseAktionenWiederfund = 3
      MonitoringWolfNeueBeobachtung = 4
    End Enum

    Const cErrorSource As String = "MultiBaseCS.UserControls"
    Const cErrorModul As String = "ShortcutBar"

    Public Event MenuClickedEx(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event RefreshStatusBar(ByVal sStatusText As String)
    Public Event NavigateURL(ByVal sURL As String)
    ''' <summary>
    ''' The module is the number stored in the active group's Tag.
    ''' </summary>
    Public Event SelectedChanged(ByVal nPage As ShortcutBar.eModule, ByRef bCancel As Boolean)
    Public Event SelectedChanging(ByVal nNewPage As ShortcutBar.eModule, ByRef bCancel As Boolean)
    Public Event EingabeAddNew(ByVal ID_Kategorie As Integer, ByVal ID_Gruppe As Integer, ByVal ID_SpezielleGruppe As Integer)
    Public Event GruppeAddNew()
    Public Event ShowContextMenu(ByVal nMenu As eShortcutBarContextMenu, ByVal X As Integer, ByVal Y As Integer)
    Public Event Layer_OpenProperties(ByVal LayerKey As String)
    Public Event Layer_Remove(ByVal LayerKeys As List(Of String))
    Public Event Layer_SetVisible(ByVal LayerKeys As List(Of String), ByVal NewVisibleStatus As Boolean)
    Public Event Layer_ChangePosition(ByVal LayerKey As String, ByVal NewPosition As Integer)
    Public Event Layer_SelectedLayerChanged()
    Public Event Layer_Zoom(ByVal LayerKey As String)
    Public Event Layer_ShowTable(ByVal LayerKey As String)

    ''' <summary>
    ''' Owned by the caller, which passes it to the constructor. InitializeComponents and
    ''' Create_ModulPages rebuild its groups and items.
    ''' </summary>
    Private WithEvents _NavBarControl As DevExpress.XtraNavBar.NavBarControl
    ''' <summary>
    ''' WithEvents, so assigning the panel in Create_ModulPages also connects the _NavBarBrowser_*
    ''' handlers below.
    ''' </summary>
    Private WithEvents _NavBarBrowser As NavBarBrowser
    ''' <summary>
    ''' WithEvents, so assigning the panel in Create_ModulPages connects _NavBarEingabe_AddNew.
    ''' </summary>
    Private WithEvents _NavBarEingabe As NavBarEingabe
    ''' <summary>
    ''' Starts as Browser and is exposed read-only through LastShortcut.
    ''' </summary>
    Private _LastShortcut As ShortcutBar.eModule = ShortcutBar.eModule.Browser
    Private _App As BaseClasses.clsApplication
    Private _Artengruppe As BaseClasses.clsArtengruppe = Nothing
    Private _SpezielleArtengruppe As BaseClasses.clsSpezielleArtengruppe = Nothing
    Private _DisableSelectionEvents As Boolean = False
    Private _KryptonDropButtons As New Dictionary(Of String, ComponentFactory.Krypton.Toolkit.KryptonDropButton)
    Private _KryptonButtons As New Dictionary(Of String, ComponentFactory.Krypton.Toolkit.KryptonButton)
    Private WithEvents _ShortcutBarButtons As ShortcutBarButtons = Nothing
    ''' <summary>
    ''' Layer lists of the two map modules, stored by SetMapLayers. Nothing means the module has no
    ''' list yet, and SelectedLayerKey then reports "".
    ''' </summary>
    Private WithEvents _MapLayersKarte As UserControls.MapLayers = Nothing
    Private WithEvents _MapLayersWebTileKarte As UserControls.MapLayers = Nothing

    Public Event ShowInMap(ByVal ExportModus As BaseClasses.clsEnums.eDataSourceMode, ByVal ZielModul As ShortcutBar.eModule, LayerName As String, ByVal Color As NORNERIO.Standard.RessourcenFiles.eFundpunkte, ByVal GisColor As System.Drawing.Color, ByVal nSize As Integer)

    ''' <summary>
    ''' Read once in InitializeComponents during construction, so the NavBarControl gets the default
    ''' 250 unless the width is set by other code later.
    ''' </summary>
    Public Property FixedWidth As Integer = 250
#End Region

    ''' <summary>
    ''' Default indexed property, so bar(ShortcutBar.eModule.Karte) reads or sets that map's
    ''' selected layer key. Any module other than Karte or WebTileKarte, or a map without a layer
    ''' list, reads as "".
    ''' </summary>
    Default Public Property SelectedLayerKey(ZielModul As ShortcutBar.eModule) As String
      Get
        Select Case ZielModul
          Case ShortcutBar.eModule.Karte
            If _MapLayersKarte Is Nothing Then Return ""
            Return _MapLayersKarte.SelectedLayer
          Case ShortcutBar.eModule.WebTileKarte
            If _MapLayersWebTileKarte Is Nothing Then Return ""
            Return _MapLayersWebTileKarte.SelectedLayer
          Case Else
            Return ""
        End Select
      End Get
      Set(value As String)
        ' Setting is ignored for other modules or while the matching layer list is Nothing. For
        ' example, bar(Karte) = "k" with a list attached calls SetSelectedLayer("k") on it.
        Select Case ZielModul
          Case ShortcutBar.eModule.Karte
            If _MapLayersKarte Is Nothing Then Return
            _MapLayersKarte.SetSelectedLayer(value)
          Case ShortcutBar.eModule.WebTileKarte
            If _MapLayersWebTileKarte Is Nothing Then Return
            _MapLayersWebTileKarte.SetSelectedLayer(value)
        End Select
      End Set
    End Property

    Public Property SelectedPage() As ShortcutBar.eModule
      Get
        ' Returns Undefined when no group is active, for example before Create_ModulPages has
        ' added any group.
        If Me._NavBarControl.ActiveGroup IsNot Nothing Then
          Return CInt(Me._NavBarControl.ActiveGroup.Tag)
        Else
          Return ShortcutBar.eModule.Undefined
        End If
      End Get
      Set(ByVal value As ShortcutBar.eModule)
        ' The flag stays True while the active group is changed from code and is cleared again
        ' right after.
        Me._DisableSelectionEvents = True

        ' Groups are keyed by the module number as text, matching the names given in
        ' Create_ModulPages. A module skipped there has no group under that key, and the selection
        ' then stays unchanged.
        Dim nPage = Me._NavBarControl.Groups.Item(CInt(value).ToString)
        If nPage IsNot Nothing Then
          ' A group that Get_ModulVisible hid is made visible before it is activated, so choosing
          ' a page from code always shows it.
          nPage.Visible = True
          Me._NavBarControl.ActiveGroup = nPage
        End If

        Me._DisableSelectionEvents = False
      End Set
    End Property

    ''' <summary>Hides the module's group, for example when its module is closed.</summary>
    Public Sub HidePane(ByVal Modul As ShortcutBar.eModule)
      ' Uses the same number-as-text key as SelectedPage. The group stays in the control and can
      ' be shown again by setting SelectedPage.
      Dim nPage = Me._NavBarControl.Groups.Item(CInt(Modul).ToString)
      If nPage IsNot Nothing Then nPage.Visible = False
    End Sub

    ''' <summary>The map's layer list, shown for the module's layer choice (Karte or WebTileKarte).</summary>
    Public Sub SetMapLayers(ByVal Modul As ShortcutBar.eModule, ByVal Layers As UserControls.MapLayers)
      ' The list takes the bar's current Application first, so a list attached after Application
      ' was set still receives it.
      If Layers IsNot Nothing Then Layers.Application = _App
      ' A new layer list hands its choice, zoom and table on as the bar's Layer_* events.
      If Layers IsNot Nothing AndAlso Layers IsNot _MapLayersKarte AndAlso Layers IsNot _MapLayersWebTileKarte Then
        AddHandler Layers.SelectedLayerChanged, Sub() RaiseEvent Layer_SelectedLayerChanged()
        AddHandler Layers.Zoom, Sub(LayerKey) RaiseEvent Layer_Zoom(LayerKey)
        AddHandler Layers.ShowTable, Sub(LayerKey) RaiseEvent Layer_ShowTable(LayerKey)
      End If
      ' Only Karte and WebTileKarte store the list. For other modules the list still gets
      ' Application and the handlers above, but is not kept. Passing Nothing clears the stored
      ' slot.
      Select Case Modul
        Case ShortcutBar.eModule.Karte : _MapLayersKarte = Layers
        Case ShortcutBar.eModule.WebTileKarte : _MapLayersWebTileKarte = Layers
      End Select
    End Sub

    ''' <summary>
    ''' Entries from the Eingabe panel are always raised as Eingabe, so ID_Gruppe is 0 there.
    ''' </summary>
    Private Sub _NavBarEingabe_AddNew(ID_Kategorie As Integer) Handles _NavBarEingabe.AddNew
      DoEingabeAddNew(ID_Kategorie, ShortcutBar.eModule.Eingabe)
    End Sub

    ''' <summary>Starts a new observation of the category Index (1 to 7) as the new-entry buttons do; from the group view it joins the group shown (ID_Gruppe 1).</summary>
    Public Sub DoEingabeAddNew(ByVal Index As Integer, ByVal Modul As ShortcutBar.eModule)
      ' ID_SpezielleGruppe is always 0 here. For example, Index 3 from the Gruppen module raises
      ' EingabeAddNew(3, 1, 0), and from Eingabe it raises (3, 0, 0).
      RaiseEvent EingabeAddNew(Index, If(Modul = ShortcutBar.eModule.Gruppen, 1, 0), 0)
    End Sub

    Public ReadOnly Property LastShortcut() As ShortcutBar.eModule
      Get
        Return _LastShortcut
      End Get
    End Property

    ''' <summary>
    ''' The setter ignores Nothing, so a set Application cannot be cleared. A new value is passed on
    ''' to the child controls that exist at that moment, and lists attached later get it in
    ''' SetMapLayers.
    ''' </summary>
    Public Property Application() As BaseClasses.clsApplication
      Get
        Return _App
      End Get
      Set(ByVal value As BaseClasses.clsApplication)
        If value Is Nothing Then Return

        _App = value

        If _ShortcutBarButtons IsNot Nothing Then _ShortcutBarButtons.Application = value
        If _MapLayersKarte IsNot Nothing Then _MapLayersKarte.Application = value
        If _MapLayersWebTileKarte IsNot Nothing Then _MapLayersWebTileKarte.Application = value
      End Set
    End Property

    ''' <summary>
    ''' Constructing the bar empties the given control's groups and items. Groups appear only after
    ''' Application is set and Create_ModulPages is called.
    ''' </summary>
    Public Sub New(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl)
      MyBase.New()

      _NavBarControl = NavBarControl

      InitializeComponents(_NavBarControl)
    End Sub

    Private Sub InitializeComponents(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl)
      With Me
        '----------------------------------------------------------
        .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        .LookAndFeel.UseDefaultLookAndFeel = True
      End With

      With _NavBarControl
        .Width = Me.FixedWidth
        .OptionsNavPane.ExpandedWidth = Me.FixedWidth
        .OptionsNavPane.ShowOverflowButton = False
        .OptionsNavPane.ShowHeaderText = True
        .OptionsNavPane.ShowExpandButton = True
        .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Office2003
        .Groups.Clear()
        .Items.Clear()
      End With
    End Sub

    ''' <summary>
    ''' The menu number comes late-bound from the sender's Tag. A sender whose Tag is not numeric is
    ''' ignored without an event.
    ''' </summary>
    Private Sub Menu_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim nIndex As Object = Nothing

      If (nIndex Is Nothing) Then nIndex = sender.tag

      If NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(nIndex) = False Then Exit Sub

      ' The welcome page and the online help go through GetBrowserLink, because their URLs depend
      ' on the application settings. The other sites use fixed constants. Any other number is
      ' forwarded unchanged as MenuClickedEx.
      Select Case CInt(nIndex)
        Case BaseClasses.clsEnums.eMenuConstants.mnuHerzlichWillkommen
          RaiseEvent NavigateURL(Me.GetBrowserLink(CInt(nIndex)))
          Exit Select
        Case BaseClasses.clsEnums.eMenuConstants.OpenHomepageMultiBaseCS
          RaiseEvent NavigateURL(cBrowserLink_MultiBaseCS)
          Exit Select
        Case BaseClasses.clsEnums.eMenuConstants.OpenWebsite
          RaiseEvent NavigateURL(cBrowserLink_Cloud)
          Exit Select
        Case BaseClasses.clsEnums.eMenuConstants.OpenArtensteckbrief
          RaiseEvent NavigateURL(cBrowserLink_Artensteckbrief)
          Exit Select
        Case BaseClasses.clsEnums.eMenuConstants.OpenOnlineHelp
          RaiseEvent NavigateURL(Me.GetBrowserLink(nIndex))
          Exit Select
        Case BaseClasses.clsEnums.eMenuConstants.OpenBeringungszentraleHiddensee
          RaiseEvent NavigateURL(cBrowserLink_BeringungszentraleHiddensee)
          Exit Select
        Case Else
          RaiseEvent MenuClickedEx(sender, e)
          Exit Select
      End Select

    End Sub

    Public Sub RefreshDesign()


    End Sub

    ''' <summary>
    ''' Adds groups to whatever the control already holds, so it is meant to run once after
    ''' construction and after Application is set.
    ''' </summary>
    Public Sub Create_ModulPages()

      ' The enum values are cast to integers and passed through Distinct, so enum names sharing
      ' one number yield a single group. This keeps the number-as-text group names unique.
      For Each index As Integer In CType([Enum].GetValues(GetType(ShortcutBar.eModule)), Integer()).Distinct()
        ' In the Home app type, eight modules are skipped outright. The four empty cases fall
        ' through to the admin exclusions below.
        Select Case _App.Version.AppType
          Case BaseClasses.clsEnums.eAppType.Home
            Select Case index
              Case ShortcutBar.eModule.Explorer : Continue For
              Case ShortcutBar.eModule.Etikettendruck : Continue For
              Case ShortcutBar.eModule.MonitoringWolf : Continue For
              Case ShortcutBar.eModule.Fischkataster : Continue For
              Case ShortcutBar.eModule.Referenzlistenpflege : Continue For
              Case ShortcutBar.eModule.Import : Continue For
              Case ShortcutBar.eModule.Import_Bewegungsdaten : Continue For
              Case ShortcutBar.eModule.Korrekturliste : Continue For
              Case ShortcutBar.eModule.Erweiterungen
              Case ShortcutBar.eModule.FFH_Monitoring
              Case ShortcutBar.eModule.Bilder_und_Dokumente
              Case ShortcutBar.eModule.Briefe
            End Select
        End Select

        ' An admin exclusion removes the module's group entirely, unlike Get_ModulVisible, which
        ' only hides it. Modules not listed here are never excluded.
        Select Case index
          Case ShortcutBar.eModule.Explorer : If _App.Optionen.AdminSettings.ExcludeModul_Explorer = True Then Continue For
          Case ShortcutBar.eModule.BatBase : If _App.Optionen.AdminSettings.ExcludeModul_BatBase = True Then Continue For

          Case ShortcutBar.eModule.Bilder_und_Dokumente : If _App.Optionen.AdminSettings.ExcludeModul_BilderUndDokumente = True Then Continue For
          Case ShortcutBar.eModule.Erweiterungen : If _App.Optionen.AdminSettings.ExcludeModul_Erweiterungen = True Then Continue For
          Case ShortcutBar.eModule.Etikettendruck : If _App.Optionen.AdminSettings.ExcludeModul_Etikettendruck = True Then Continue For
          Case ShortcutBar.eModule.FFH_Monitoring : If _App.Optionen.AdminSettings.ExcludeModul_FFHMonitoring = True Then Continue For
          Case ShortcutBar.eModule.Fischkataster : If _App.Optionen.AdminSettings.ExcludeModul_Fischkataster = True Then Continue For
          Case ShortcutBar.eModule.Karte : If _App.Optionen.AdminSettings.ExcludeModul_Karte = True Then Continue For
          Case ShortcutBar.eModule.Kartenexport : If _App.Optionen.AdminSettings.ExcludeModul_Kartenexport = True Then Continue For
          Case ShortcutBar.eModule.Korrekturliste : If _App.Optionen.AdminSettings.ExcludeModul_Korrekturliste = True Then Continue For
          Case ShortcutBar.eModule.MonitoringWolf : If _App.Optionen.AdminSettings.ExcludeModul_MonitoringWolf = True Then Continue For
          Case ShortcutBar.eModule.Raeumliche_Einheiten : If _App.Optionen.AdminSettings.ExcludeModul_RaeumlicheEinheiten = True Then Continue For
          Case ShortcutBar.eModule.Referenzlistenpflege : If _App.Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege = True Then Continue For
        End Select

        Dim NavBarGroup As New DevExpress.XtraNavBar.NavBarGroup

        With NavBarGroup
          ' The Tag holds the module number that SelectedPage and ActiveGroupChanged read back.
          ' The Name holds the same number as the lookup key. For example, a module number of 5
          ' gives Name "5".
          .Tag = index
          .Name = index.ToString
          .Caption = Get_ModulName(index)
          .ImageOptions.LargeImage = (Get_ModulImage(index))
          .ImageOptions.SmallImage = (Get_ModulImage(index))
          .Expanded = True
        End With

        _NavBarControl.Groups.Add(NavBarGroup)
        ' Hidden groups are still created, so SelectedPage can show them later without rebuilding
        ' the pane.
        _NavBarControl.Groups(index.ToString).Visible = Get_ModulVisible(index)

        Select Case index
          Case ShortcutBar.eModule.Browser
            _NavBarBrowser = New NavBarBrowser
            _NavBarBrowser.Dock = DockStyle.Fill

            ' ControlContainer groups host a single docked panel instead of item links. Browser
            ' and Eingabe are the two groups built this way here.
            NavBarGroup.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
            NavBarGroup.ControlContainer.Controls.Add(_NavBarBrowser)

          Case ShortcutBar.eModule.Eingabe
            _NavBarEingabe = New NavBarEingabe
            _NavBarEingabe.Dock = DockStyle.Fill

            NavBarGroup.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
            NavBarGroup.ControlContainer.Controls.Add(_NavBarEingabe)

          Case ShortcutBar.eModule.Liste
            ' Each item is added to the control's Items and linked into this group through
            ' ItemLinks, because the group only shows links to items the control owns. The same
            ' pattern follows below.
            Dim item As New DevExpress.XtraNavBar.NavBarItem("Beobachtungen filtern")
            item.Name = "BeobachtungenFiltern"
            ' The clicked link is passed on as the sender, so the host receives the item rather
            ' than a menu number.
            AddHandler item.LinkClicked, Sub(sender, e) RaiseEvent MenuClickedEx(sender, e)
            _NavBarControl.Items.Add(item)
            NavBarGroup.ItemLinks.Add(item)

            item = New DevExpress.XtraNavBar.NavBarItem("Beobachtungen zeichnen")
            item.Name = "BeobachtungenZeichnen"
            ' Draws the filtered observations as a layer of the map.
            AddHandler item.LinkClicked, Sub() RaiseEvent ShowInMap(BaseClasses.clsEnums.eDataSourceMode.Filter, ShortcutBar.eModule.Karte, "Beobachtungen",
                                                                    NORNERIO.Standard.RessourcenFiles.eFundpunkte.kreisSchwarz, Color.Empty, 10)
            _NavBarControl.Items.Add(item)
            NavBarGroup.ItemLinks.Add(item)

          Case ShortcutBar.eModule.Stammdaten
            ' A link for each master data list (the users are managed from the application menu).
            For Each List As BaseClasses.clsEnums.eMasterData In [Enum].GetValues(GetType(BaseClasses.clsEnums.eMasterData))
              If List = BaseClasses.clsEnums.eMasterData.Benutzer Then Continue For
              ' The caption comes from the enum's description. The name carries the enum number,
              ' for example "Stammdaten_3" for value 3.
              Dim item As New DevExpress.XtraNavBar.NavBarItem(BaseClasses.clsEnums.GetEnumDescription(List))
              item.Name = "Stammdaten_" & CInt(List).ToString
              AddHandler item.LinkClicked, Sub(sender, e) RaiseEvent MenuClickedEx(sender, e)
              _NavBarControl.Items.Add(item)
              NavBarGroup.ItemLinks.Add(item)
            Next

          Case ShortcutBar.eModule.WebTileKarte, ShortcutBar.eModule.Kartenexport
            ' Draws the filtered observations of the list on this map.
            Dim ZielModul As ShortcutBar.eModule = index
            Dim item As New DevExpress.XtraNavBar.NavBarItem("Beobachtungen zeichnen")
            ' The module number is appended to keep the item names distinct from each other and
            ' from the Liste item "BeobachtungenZeichnen".
            item.Name = "BeobachtungenZeichnen" & index.ToString
            AddHandler item.LinkClicked, Sub() RaiseEvent ShowInMap(BaseClasses.clsEnums.eDataSourceMode.Filter, ZielModul, "Beobachtungen",
                                                                    NORNERIO.Standard.RessourcenFiles.eFundpunkte.kreisSchwarz, Color.Empty, 10)
            _NavBarControl.Items.Add(item)
            NavBarGroup.ItemLinks.Add(item)

        End Select

        _NavBarControl.Items.Add()

      Next
    End Sub

    ''' <summary>
    ''' Reads _App's resource files, so it needs Application set. Modules without their own icon
    ''' fall back to the extensions icon.
    ''' </summary>
    Private Function Get_ModulImage(ByVal Modul As ShortcutBar.eModule) As Image
      Select Case Modul
        Case ShortcutBar.eModule.Browser : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Browser)
        Case ShortcutBar.eModule.Explorer : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Explorer)
        Case ShortcutBar.eModule.Eingabe : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Eingabe)
        Case ShortcutBar.eModule.Gruppenansicht : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Gruppen)
        Case ShortcutBar.eModule.Liste : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Liste)
        Case ShortcutBar.eModule.Karte : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Karte)
        Case ShortcutBar.eModule.BatBase : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_BatBase)
        Case ShortcutBar.eModule.BirdBase : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_BirdBase)
        Case ShortcutBar.eModule.Stammdaten : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Art)
        Case ShortcutBar.eModule.OrteUndGebiete : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_OrteUndGebiete)
        Case ShortcutBar.eModule.Erweiterungen : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Extensions)
        Case ShortcutBar.eModule.WebTileKarte : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Foto)
        Case ShortcutBar.eModule.MonitoringWolf : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Wolf)
        Case ShortcutBar.eModule.Fischkataster : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Fischkataster)
        Case ShortcutBar.eModule.FFH_Monitoring : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Fledermaus)
        Case ShortcutBar.eModule.Auswertungen : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Report)
        Case ShortcutBar.eModule.Kartenexport : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Export_GIS)
        Case ShortcutBar.eModule.Etikettendruck : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Etiketten)
        Case ShortcutBar.eModule.Referenzlistenpflege : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Referenzlisten)
        Case ShortcutBar.eModule.Raeumliche_Einheiten : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_RaeumlicheEinheiten)
        Case ShortcutBar.eModule.Bilder_und_Dokumente : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Fotoapparat)
        Case ShortcutBar.eModule.Briefe : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Briefe)
        Case ShortcutBar.eModule.Import : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Importe)
        Case ShortcutBar.eModule.Import_Bewegungsdaten : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_ImportBewegungsdaten)
        Case ShortcutBar.eModule.Korrekturliste : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Portal_ImportFrei)
        Case ShortcutBar.eModule.Progress : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Progress)
        Case Else : Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Navbar_Extensions)
      End Select
    End Function

    ''' <summary>
    ''' Provides the group captions. An unlisted module gets "" as its caption.
    ''' </summary>
    Public Function Get_ModulName(ByVal Modul As ShortcutBar.eModule) As String
      Select Case Modul
        Case ShortcutBar.eModule.Browser : Return "Browser"
        Case ShortcutBar.eModule.Explorer : Return "Explorer"
        Case ShortcutBar.eModule.Eingabe : Return "Eingabe"
        Case ShortcutBar.eModule.Gruppenansicht : Return "Gruppenansicht"
        Case ShortcutBar.eModule.Liste : Return "Liste"
        Case ShortcutBar.eModule.Karte : Return "Karte"
        Case ShortcutBar.eModule.BatBase : Return "BatBase"
        Case ShortcutBar.eModule.BirdBase : Return "BirdBase"
        Case ShortcutBar.eModule.Stammdaten : Return "Stammdaten"
        Case ShortcutBar.eModule.OrteUndGebiete : Return "Orte und Gebiete"
        Case ShortcutBar.eModule.FFH_Monitoring : Return "FFH-Monitoring"
        Case ShortcutBar.eModule.WebTileKarte : Return "WebTile-Karte"
        Case ShortcutBar.eModule.Erweiterungen : Return "Erweiterungen"
        Case ShortcutBar.eModule.Etikettendruck : Return "Etikettendruck"
        Case ShortcutBar.eModule.Auswertungen : Return "Auswertung"
        Case ShortcutBar.eModule.MonitoringWolf : Return "Monitoring Wolf"
        Case ShortcutBar.eModule.Fischkataster : Return "Fischkataster"
        Case ShortcutBar.eModule.Referenzlistenpflege : Return "Referenzlistenpflege"
        Case ShortcutBar.eModule.Raeumliche_Einheiten : Return "Räumliche Einheiten"
        Case ShortcutBar.eModule.Bilder_und_Dokumente : Return "Bilder und Dokumente"
        Case ShortcutBar.eModule.Briefe : Return "Briefe"
        Case ShortcutBar.eModule.Import : Return "Importe"
        Case ShortcutBar.eModule.Import_Bewegungsdaten : Return "Import Bewegungsdaten"
        Case ShortcutBar.eModule.Kartenexport : Return "Kartenexport"
        Case ShortcutBar.eModule.Korrekturliste : Return "Korrekturliste"
        Case ShortcutBar.eModule.Progress : Return "Fortschritt"
        Case Else : Return ""
      End Select
    End Function

    ''' <summary>
    ''' Decides only the initial visibility of a created group. Edition and app-type rules are
    ''' checked before the add-in settings, and any unlisted module is hidden.
    ''' </summary>
    Public Function Get_ModulVisible(ByVal Modul As ShortcutBar.eModule) As Boolean
      Select Case Modul
        Case ShortcutBar.eModule.Browser : Return True
        Case ShortcutBar.eModule.Explorer : Return False
        Case ShortcutBar.eModule.Stammdaten : Return False
        Case ShortcutBar.eModule.OrteUndGebiete : Return _App.Optionen.AddInSettings.IsShowModul_OrteUndGebiete
        Case ShortcutBar.eModule.Eingabe
          ' In the MultiMapCS edition, Eingabe is hidden whatever IsShowModul_Eingabe says. Other
          ' editions follow the setting.
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Eingabe
        Case ShortcutBar.eModule.Gruppenansicht
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Gruppenansicht
        Case ShortcutBar.eModule.Liste : Return True
        Case ShortcutBar.eModule.Karte
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return _App.Optionen.AddInSettings.IsShowModul_Karte
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Karte

        Case ShortcutBar.eModule.Auswertungen : Return False
        Case ShortcutBar.eModule.Kartenexport : Return False
        Case ShortcutBar.eModule.Etikettendruck : Return False
        Case ShortcutBar.eModule.WebTileKarte : Return _App.Optionen.AddInSettings.IsShowModul_WebTileKarte
        Case ShortcutBar.eModule.BatBase
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_BatBase
        Case ShortcutBar.eModule.BirdBase
          Select Case _App.Version.AppEdition
            ' BirdBase is shown only in the MultiMapCS edition and hidden in every other edition,
            ' regardless of settings.
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return True
          End Select
          Return False
        Case ShortcutBar.eModule.Erweiterungen
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Erweiterungen
        Case ShortcutBar.eModule.MonitoringWolf
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_MonitoringWolf
        Case ShortcutBar.eModule.Fischkataster
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Fischkataster
        Case ShortcutBar.eModule.Korrekturliste : Return False
        Case ShortcutBar.eModule.FFH_Monitoring
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_Monitoring
        Case ShortcutBar.eModule.Referenzlistenpflege
          Select Case _App.Version.AppType
            ' Hidden for the Home app type, which also skips this module in Create_ModulPages when
            ' it runs.
            Case BaseClasses.clsEnums.eAppType.Home : Return False
          End Select
          Return _App.Optionen.AddInSettings.IsShowModul_TaxaPflege
        Case ShortcutBar.eModule.Bilder_und_Dokumente : Return False
        Case ShortcutBar.eModule.Raeumliche_Einheiten : Return False
        Case ShortcutBar.eModule.Import : Return False
        Case ShortcutBar.eModule.Import_Bewegungsdaten
          ' Shown only when all three hold: the MultiMapCS edition, the BirdBase app type and the
          ' user right AllowEditBirdBaseOrte. Any other combination returns False.
          Select Case _App.Version.AppEdition
            Case BaseClasses.clsEnums.eAppEdition.MultiMapCS
              If _App.Version.AppType = clsEnums.eAppType.BirdBase Then
                If _App.UserRights.AllowEditBirdBaseOrte = True Then
                  Return True
                End If
              End If
          End Select
          Return False
        Case ShortcutBar.eModule.Progress : Return False
        Case Else : Return False
      End Select
    End Function

    ''' <summary>
    ''' Gives a German subtitle per module, or "" for modules not listed. The two map modules share
    ''' "Kartenlayer".
    ''' </summary>
    Private Function Get_ModulDescription(ByVal Modul As ShortcutBar.eModule) As String
      Select Case Modul
        Case ShortcutBar.eModule.Browser : Return "Favoriten"
        Case ShortcutBar.eModule.Explorer : Return "Explorer"
        Case ShortcutBar.eModule.Eingabe : Return "Neue Beobachtung anlegen"
        Case ShortcutBar.eModule.Gruppenansicht : Return "Neue Beobachtung anlegen"
        Case ShortcutBar.eModule.Liste : Return "Beobachtungen filtern"
        Case ShortcutBar.eModule.Karte : Return "Kartenlayer"
        Case ShortcutBar.eModule.Stammdaten : Return "Stammdaten"
        Case ShortcutBar.eModule.OrteUndGebiete : Return "Orte und Gebiete"
        Case ShortcutBar.eModule.BatBase : Return "Neue Beringung anlegen"
        Case ShortcutBar.eModule.BirdBase : Return "Neue Beringung anlegen"
        Case ShortcutBar.eModule.FFH_Monitoring : Return "FFH-Monitoring"
        Case ShortcutBar.eModule.Erweiterungen : Return "Erweiterung auswählen"
        Case ShortcutBar.eModule.Etikettendruck : Return "Etikettendruck"
        Case ShortcutBar.eModule.Auswertungen : Return "Auswertungen"
        Case ShortcutBar.eModule.Kartenexport : Return "Kartenexport"
        Case ShortcutBar.eModule.MonitoringWolf : Return "Monitoring Wolf"
        Case ShortcutBar.eModule.Fischkataster : Return "Fischkataster"
        Case ShortcutBar.eModule.WebTileKarte : Return "Kartenlayer"
        Case ShortcutBar.eModule.Referenzlistenpflege : Return "Referenzlistenpflege"
        Case ShortcutBar.eModule.Raeumliche_Einheiten : Return "Räumliche Einheiten"
        Case ShortcutBar.eModule.Bilder_und_Dokumente : Return "Bilder und Dokumente"
        Case ShortcutBar.eModule.Import : Return "Importe verwalten"
        Case ShortcutBar.eModule.Import_Bewegungsdaten : Return "Import Bewegungsdaten"
        Case ShortcutBar.eModule.Korrekturliste : Return "Korrekturliste"
        Case Else : Return ""
      End Select


    End Function

    Private Sub _NavBarControl_ActiveGroupChanged(sender As Object, e As DevExpress.XtraNavBar.NavBarGroupEventArgs) Handles _NavBarControl.ActiveGroupChanged
      ' Passes the module number stored in the new active group's Tag.
      RaiseEvent SelectedChanged(_NavBarControl.ActiveGroup.Tag, False)
    End Sub

#Region "Browser"

    ''' <summary>
    ''' Maps a menu ID to the URL the host should open. Cases that return nothing fall through to
    ''' cDefaultURL at the end.
    ''' </summary>
    Public Function GetBrowserLink(MenuID As BaseClasses.clsEnums.eMenuConstants) As String
      Select Case MenuID
        ' The welcome page comes from the application's own setting, not from a constant.
        Case BaseClasses.clsEnums.eMenuConstants.mnuHerzlichWillkommen : Return _App.System.URLBrowserPage
        Case BaseClasses.clsEnums.eMenuConstants.OpenHomepageMultiBaseCS : Return cBrowserLink_MultiBaseCS
        Case BaseClasses.clsEnums.eMenuConstants.OpenWebsite : Return cBrowserLink_Cloud
        Case BaseClasses.clsEnums.eMenuConstants.OpenArtensteckbrief : Return cBrowserLink_Artensteckbrief

#Disable Warning BC42016 ' Impliziter Typ "Object" in "Return"-Anweisung.
        ' Looks up the user reference value with ID_URef equal to the user-manual link constant in
        ' tblUserRefList. NZ turns a missing or null value into "".
        Case BaseClasses.clsEnums.eMenuConstants.OptionsAccess : Return NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "ItemValue", "tblUserRefList", "ID_URef = " & CInt(BaseClasses.clsEnums.eUserRefListenConstant.URef_LinkBenutzerhandbuch), 0, Nothing, True), "")
#Enable Warning BC42016 ' Impliziter Typ "Object" in "Return"-Anweisung.

        Case BaseClasses.clsEnums.eMenuConstants.OpenOnlineHelp
          ' The URL is chosen by app type, and for BirdBase also by edition. With no Application,
          ' or with a type or edition not listed, the code falls through to cDefaultURL.
          If _App IsNot Nothing Then
            Select Case _App.Version.AppType
              Case clsEnums.eAppType.BirdBase
                Select Case _App.Version.AppEdition
                  Case clsEnums.eAppEdition.MultiMapCS
                    Return cBrowserLink_OnlineHilfeBirdBase
                  Case clsEnums.eAppEdition.MultiBaseCS
                    If _App.Optionen.AddInSettings.IsShowModul_BatBase = True Then
                      Return cBrowserLink_OnlineHilfeServer
                    Else
                      Return cBrowserLink_OnlineHilfeServer
                    End If
                  Case Else
                End Select
              Case clsEnums.eAppType.Professional
                Return cBrowserLink_OnlineHilfeProfessional
              Case clsEnums.eAppType.Home
                Return cBrowserLink_OnlineHilfeHome
            End Select
          End If
        Case BaseClasses.clsEnums.eMenuConstants.OpenBeringungszentraleHiddensee
          Return cBrowserLink_BeringungszentraleHiddensee
        Case Else : Return cDefaultURL
      End Select

      Return cDefaultURL
    End Function

    ''' <summary>
    ''' The same URL is raised for navigation and then as status text.
    ''' </summary>
    Private Sub _NavBarBrowser_BrowserLinkClicked(MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkClicked
      Dim sURL As String = Me.GetBrowserLink(MenuID)
      RaiseEvent NavigateURL(sURL)
      RaiseEvent RefreshStatusBar(sURL)
    End Sub

    ''' <summary>
    ''' While the pointer is over a browser link, its URL is shown in the status bar.
    ''' BrowserLinkLeave clears it again with "".
    ''' </summary>
    Private Sub _NavBarBrowser_BrowserLinkOver(MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkOver
      Dim sURL As String = Me.GetBrowserLink(MenuID)
      RaiseEvent RefreshStatusBar(sURL)
    End Sub

    Private Sub _NavBarBrowser_BrowserLinkLeave(MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkLeave
      RaiseEvent RefreshStatusBar("")
    End Sub

#End Region

  End Class
End Namespace
