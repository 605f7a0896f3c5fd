' Runs the main window. It builds the ribbon, the navigation bar and one hidden panel per module,
' then shows one module at a time in PanelControlModule. Ribbon clicks reach Menu_Clicked as
' integer tags, and each tag is either forwarded to the control in the matching module field or
' turned into a module switch through Select_Modul. Select_Modul creates a module's control on its
' first visit, or rebinds it to _App when the database path has changed, and toggles panels,
' ribbon tabs and help context. Its Finally block refreshes header, buttons and status bar and
' closes the wait bar that it or Init_Modul opened. The constructor has to keep its order, because
' the navigation bar, panels and ribbon must exist before the first Select_Modul call.
Imports DevExpress.Utils.Animation
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.BatBase
Imports NORNERIO.MultiBaseCS.Forms.BirdBase
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.Forms
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Holds options, database, user, version and system state, and every module control below gets
    ''' it through its Application property. It stays Nothing until the constructor creates it, so
    ''' Optionen and any code reading _App can only run after that.
    ''' </summary>
    Private WithEvents _App As clsApplication = Nothing
    ''' <summary>
    ''' Wraps the designer's NavBarControl. Its SelectedPage is the module on screen, and the status
    ''' bar, header and several menu entries branch on it.
    ''' </summary>
    Private WithEvents NavBarControlEx As DevEx.NavBar
    Private _Ribbon As clsRibbon
    ''' <summary>
    ''' Tag of the skin currently applied. SetRibbonStyle stores only negative tags here, and
    ''' RefreshButtons marks this tag's ribbon button as checked.
    ''' </summary>
    Private _RibbonStyle As clsRibbon.eStyles = clsRibbon.eStyles.Temporär

    Private _Res As New clsRessourcen
    ''' <summary>
    ''' Help topic for the current module, chosen per module in Select_Modul.
    ''' </summary>
    Private _HelpContext As eHelpContext = eHelpContext.Induktion

    ''' <summary>
    ''' Builds the ribbon pages and the status bar items. Its indexer switches the visibility of
    ''' ribbon tabs, and RefreshStatusBar fills its StatusBar_* items.
    ''' </summary>
    Private WithEvents _MainRibbon As clsMainRibbon
    ''' <summary>
    ''' Each module control below is created on the first visit of its module and placed into that
    ''' module's panel, and the shown code never sets it back to Nothing. Nothing therefore means
    ''' the module has not been opened yet, which is why the menu commands use ?. or IsNot Nothing
    ''' before calling into these controls.
    ''' </summary>
    Private WithEvents _Auswertungen As ctlAnalysis = Nothing
    Private WithEvents _BatBase As ctlBatBase = Nothing
    Private WithEvents _BirdBase As ctlBirdBase = Nothing
    Private WithEvents _Briefe As Briefe_List = Nothing
    Private WithEvents _Browser As Microsoft.Web.WebView2.WinForms.WebView2 = Nothing
    Private WithEvents _Eingabe As ctlEingabe = Nothing
    Private WithEvents _Etiketten As ctlEtiketten = Nothing
    Private WithEvents _Explorer As Microsoft.WindowsAPICodePack.Controls.WindowsForms.ExplorerBrowser
    Private WithEvents _ExportMap As ctlExportMap = Nothing
    Private WithEvents _FFHMonitoring As ctlFFHMonitoring = Nothing
    Private WithEvents _FileManager As FileManager = Nothing
    Private WithEvents _Gruppe As ctlGruppe = Nothing
    Private WithEvents _Herausgabe As clsHerausgabe = Nothing
    Private WithEvents _Importe As Importe_List = Nothing
    Private WithEvents _ImportBirdBase As ctlImportBirdBase = Nothing
    Private WithEvents _Karte As OverViewMap = Nothing
    Private WithEvents _Liste As ctlListe = Nothing
    Private WithEvents _MapGlobal As clsMap = Nothing
    Private WithEvents _MonitoringWolf As ctlMonitoring = Nothing
    Private WithEvents _OrteUndGebiete As ctlOrteUndGebiete = Nothing
    Private WithEvents _Referenzpflege As ctlReferenzEditor = Nothing
    Private WithEvents _Regionen As ctlRegionen = Nothing
    Private WithEvents _Stammdaten As ctlMasterData = Nothing
    Private WithEvents _WebTileKarte As GMapMap = Nothing
    Private WithEvents _Zusatzmodule As ctlZusatzmodule = Nothing
    Private WithEvents _Testlauf As clsTestKlasse = Nothing
    Private WithEvents _KorrekturElemente As KorrekturElemente_List = Nothing
    Private WithEvents _Fischkataster As ctlFischkataster = Nothing

    Private WithEvents _Import As clsImport = Nothing
    Private WithEvents _Export As clsExport = Nothing

    Private WithEvents _EditDataFile As frmEditDataFile = Nothing
    ''' <summary>
    ''' Set while a progress window is open. CloseProgressBar closes and disposes it and resets it
    ''' to Nothing.
    ''' </summary>
    Private WithEvents _ProgressBar As frmProgress = Nothing

    ''' <summary>
    ''' Shortcut to _App.Optionen, so it is valid only once _App exists.
    ''' </summary>
    Private ReadOnly Property Optionen As clsOptionen
        Get
            Return _App.Optionen
        End Get
    End Property

    ''' <summary>
    ''' Because this property is named Application, the bare word Application inside this form means
    ''' _App. The constructor therefore writes Windows.Forms.Application to reach the framework's
    ''' executable path.
    ''' </summary>
    Public ReadOnly Property Application As clsApplication
        Get
            Return _App
        End Get
    End Property

#Region "Fields"

    ''' <summary>
    ''' Shows the waiting indicator over PanelControlModule. ShowWaitBar starts the indicator and
    ''' CloseWaitBar stops it.
    ''' </summary>
    Private transitionManager As TransitionManager
    ''' <summary>
    ''' The only transition registered with the manager. InitTransitionManager binds it to
    ''' PanelControlModule and sets its indicator defaults.
    ''' </summary>
    Private transition2 As New Transition()

    Private pictureEdit As PictureEdit

    ''' <summary>
    ''' Both are written into _App.Version by the constructor. cAppType also decides the help topic
    ''' of the list module and the header description on the start page in Select_Modul.
    ''' </summary>
    Private Const cAppEdition As eAppEdition = eAppEdition.Multi_Base_CS
    Private Const cAppType As eAppType = eAppType.Multi_Base_CS
    Private Const cHelpPathWeb As String = "https://hilfe.example/server/"
    ''' <summary>
    ''' Used as the registry application name when SetRibbonStyle saves the skin tag and when the
    ''' map module reads the last loaded user maps.
    ''' </summary>
    Private Const cAppTitle As String = "MultiBaseCS"
    Private Const cIsNightyBuild As Boolean = True
    ''' <summary>
    ''' Names this form as the source of the entries Select_Modul writes to the application log.
    ''' </summary>
    Private Const cRegistryName As String = "MultiBaseCS.frmMain"
    Private Const cTeamViewer As String = "TeamViewerQS.exe"
    Private Const cErrorSource As String = "MultiBaseCS.Application"
    Private Const cErrorModul As String = "frmMain"

    Private Const cWindowsExtraTextVersion As String = ""

    Private Const cMsgProgressHinweis As String = "Bitte beenden Sie erst den laufenden Prozess."
    Private Const cMsgNoDataForExport As String = "Es sind keine Daten für den Export vorhanden."
    Private Const cMsgNoDataForFilter As String = "Es sind keine Daten für die Filterung vorhanden."
    Private Const cMsgExportErfolgreich As String = "Der Export wurde erfolgreich abgeschlossen."
    Private Const cMsgKeineVerbindung As String = "Es konnte keine Verbindung mit der angegebenen MultiBaseCS-Datenbank hergestellt werden."

    Private Const cSetOracleToCI As Boolean = False

    ''' <summary>
    ''' Win32 call that freezes drawing of one window. Passing a zero handle, written as Nothing,
    ''' releases the lock again, and SetRibbonStyle does exactly that right after switching skins.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The steps run in a fixed order. The transition manager exists before anything can show a
    ''' wait bar, _App is configured before the ribbon and navigation bar use it, and the module
    ''' panels exist before Select_Modul looks one up by name. The last call opens the start page.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Header_Modul = New ComponentFactory.Krypton.Toolkit.KryptonHeader
        ' Lets the form receive key presses before the focused control does.
        KeyPreview = True
        InitTransitionManager()

        _App = New clsApplication
        _App.Version.AppType = cAppType
        _App.Version.AppEdition = cAppEdition
        _App.Version.AppPath = IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        _App.System.MainWindow = Me
        _App.System.HelpPathWeb = cHelpPathWeb
        _App.InitTimers()

        ' Major, minor and build numbers come from the assembly version and are set before
        ' ReadLicense is called.
        _App.Version.Version_Major = My.Application.Info.Version.Major
        _App.Version.Version_Minor = My.Application.Info.Version.Minor
        _App.Version.Version_Build = My.Application.Info.Version.Build
        _App.ReadLicense()

        ' CreateRibbon assigns Me.Ribbon and _Ribbon again. It replaces the clsRibbon made here,
        ' and its own instance is the one used afterwards.
        Me.Ribbon = RibbonControl

        _Ribbon = New clsRibbon(RibbonControl)
        CreateRibbon()

        ' The navigation bar comes first because Create_ModulPanels is followed by Select_Modul,
        ' which needs NavBarControlEx and finds its target panel by name.
        CreateNavBar()
        Create_ModulPanels()

        ' Sets the starting skin. A later skin entry on the ribbon replaces it through
        ' SetRibbonStyle.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(DevExpress.LookAndFeel.SkinSvgPalette.WXICompact.OfficeWhite)

        Select_Modul(eModule.Startseite)
    End Sub

    ''' <summary>
    ''' Gives the one transition over PanelControlModule five animation elements and empty captions
    ''' for each indicator kind. ShowWaitBar later passes its own caption with every call.
    ''' </summary>
    Private Sub InitTransitionManager()
        transitionManager = New TransitionManager(components)

        transition2.Control = PanelControlModule
        transition2.LineWaitingIndicatorProperties.AnimationElementCount = 5
        transition2.LineWaitingIndicatorProperties.Caption = ""
        transition2.LineWaitingIndicatorProperties.Description = ""

        transition2.RingWaitingIndicatorProperties.AnimationElementCount = 5
        transition2.RingWaitingIndicatorProperties.Caption = ""
        transition2.RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.MiddleCenter
        transition2.RingWaitingIndicatorProperties.Description = ""

        transition2.WaitingIndicatorProperties.Caption = ""
        transition2.WaitingIndicatorProperties.Description = ""
        transition2.WaitingIndicatorProperties.ShowCaption = False
        transition2.WaitingIndicatorProperties.ShowDescription = False

        ' The transition must be in the collection before the indexer below can find it by its
        ' control.
        transitionManager.Transitions.Add(transition2)

        transitionManager.Transitions(PanelControlModule).RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' Creates or refreshes one module's control inside that module's panel. It returns False only
    ''' when no panel named for the module exists, and True otherwise, also for modules that have no
    ''' case here. On first use the panel is emptied and the new control added and configured. On
    ''' later use the control is rebound to _App if the database path differs, and most cases
    ''' refresh it. IsShowWaitBar decides whether a wait bar starts, and CloseWait whether it closes
    ''' at the end. Select_Modul passes False for CloseWait and closes the bar in its own Finally
    ''' block.
    ''' </summary>
    Private Function Init_Modul(Modul As eModule, CloseWait As Boolean, Optional IsShowWaitBar As Boolean = True) As Boolean
        Dim cFilterInfo As String = "Beachten Sie, dass der Datenbankadministrator das Deaktivieren bestimmter Filter unterbinden kann."
        Dim sErrStep As String = ""
        Dim arrphValidatorInfo() As Control

        ' Panels are named by Create_ModulPanels from the module's number, so a module with value
        ' 7 is looked up as Panel_Modul_7. The search also looks inside nested controls.
        arrphValidatorInfo = PanelControlModule.Controls.Find("Panel_Modul_" & CInt(Modul).ToString, True)
        If arrphValidatorInfo.Length = 0 Then Return False

        Select Case Modul
            Case eModule.Beobachtungen
                sErrStep = "10"
                If _Liste Is Nothing Then
                    sErrStep = "20"
                    If IsShowWaitBar Then ShowWaitBar("Liste wird geladen... Bitte warten...")
                    sErrStep = "30"
                    ' Clearing the panel first makes the new list its only child.
                    arrphValidatorInfo(0).Controls.Clear()
                    sErrStep = "40"
                    _Liste = New ctlListe
                    sErrStep = "50"
                    arrphValidatorInfo(0).Controls.Add(_Liste)
                    sErrStep = "60"
                    With _Liste
                        .Dock = DockStyle.Fill
                        .Application = _App
                        .CanShowFilterBar = False
                        sErrStep = "70"
                        Dim MustReload As Boolean = False

                        .MaxListCount = 100
                        ' The stored filter is read from the registry under the application title,
                        ' with WHERE and a trailing space as default. Trim drops that trailing
                        ' space. A filter without conditions therefore reads WHERE, in any letter
                        ' case, and is put back to exactly the default. A stored filter that has
                        ' conditions stays as read.
                        .FilterText = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, "UserControls.Beobachtungen_List", "FilterText", "WHERE ").Trim()
                        If .FilterText.Trim.ToUpper = "WHERE" Then
                            .FilterText = "WHERE "
                        End If

                        sErrStep = "80"
                        ' The three restrictions are cleared only for the two Artenschutz
                        ' application types or, failing those, for the Profi_Artenschutz edition.
                        ' For every other combination the list keeps its own values for them.
                        Select Case _App.Version.AppType
                            Case eAppType.Ehrenamt_Artenschutz, eAppType.Profi_Artenschutz
                                .NoFalse = False
                                .NoIntern = False
                                .OnlyProtected = False
                            Case Else
                                Select Case _App.Version.AppEdition
                                    Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppEdition.Profi_Artenschutz
                                        .NoFalse = False
                                        .NoIntern = False
                                        .OnlyProtected = False
                                End Select
                        End Select

                        ' The first load runs only after all properties above are set, so it
                        ' already uses the stored filter and the restrictions.
                        .RefreshList(True, 5, False)
                    End With

                    sErrStep = "90"
                    ' Asks the user object for its WHERE clause, built from the list's current
                    ' restrictions and the current federal state. A non-empty result means user
                    ' filters limit the list. The wait bar is closed before the modal warning
                    ' opens.
                    If _App.User.UserWhereClause(_Liste.DisableUserSQL, _Liste.OnlyProtected, _Liste.NoIntern, _Liste.NoFalse, _App.System.Bundesland).Trim <> "" Then
                        CloseWaitBar()
                        sErrStep = "100"
                        Dim sMsg As New Text.StringBuilder
                        sMsg.Append("In Ihrer Liste sind Filter aktiv!" & vbNewLine & vbNewLine)
                        sMsg.Append("Diese Filter können Sie im Menüband / Registerkarte «Liste» / Bediengruppe «Einschränkungen» deaktivieren." & vbNewLine & vbNewLine)
                        _App.ShowTaskDialog(Me, _App.Version.AppTitle, "Filter aktiv", Microsoft.Samples.TaskDialogIcon.Warning, sMsg.ToString, Microsoft.Samples.TaskDialogCommonButtons.Ok, cFilterInfo, 200, "", Microsoft.Samples.TaskDialogIcon.Information)
                    End If

                Else
                    sErrStep = "110"
                    ' After a database switch the list is still bound to the old database, so the
                    ' paths are compared and Application is reassigned. Unlike the first load, a
                    ' revisit reloads only when the list reports MustReload.
                    If _Liste.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _Liste.Application = _App
                    End If
                    sErrStep = "120"
                    If _Liste.MustReload Then
                        sErrStep = "125"
                        _Liste.RefreshList(True, 5, False)
                    End If
                    sErrStep = "130"
                End If

            Case eModule.Erweiterungen
                If _Zusatzmodule Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Erweiterungen werden geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    _Zusatzmodule = New ctlZusatzmodule
                    arrphValidatorInfo(0).Controls.Add(_Zusatzmodule)
                    With _Zusatzmodule
                        .Application = _App
                        .Dock = DockStyle.Fill
                        .Navigate(eNavigation.GoTo_Position)
                        ' Write protection follows the option to open the database
                        ' write-protected. It is read once, when the control is created.
                        .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                    End With
                Else
                    If _Zusatzmodule.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _Zusatzmodule.Application = _App
                    End If
                    ' Every revisit reloads the add-in list, after any rebinding.
                    _Zusatzmodule.RefreshList(True)
                End If

            Case eModule.FFHMonitoring
                If _FFHMonitoring Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("FFH-Monitoring wird geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    _FFHMonitoring = New ctlFFHMonitoring
                    arrphValidatorInfo(0).Controls.Add(_FFHMonitoring)
                    With _FFHMonitoring
                        .Application = _App
                        .Dock = DockStyle.Fill
                        .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                    End With
                Else
                    If _FFHMonitoring.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _FFHMonitoring.Application = _App
                    End If
                    ' Both refreshes run on every revisit, the combos first and then the control
                    ' itself.
                    _FFHMonitoring.RefreshCombos()
                    _FFHMonitoring.RefreshControl(True)
                End If

            Case eModule.Referenzlistenpflege
                If _Referenzpflege Is Nothing Then
                    ' This case ignores IsShowWaitBar, because Select_Modul has already started
                    ' the wait bar for this module. On later visits it does nothing at all, so
                    ' reopening the module does not reload the editor.
                    If arrphValidatorInfo(0).Controls IsNot Nothing Then arrphValidatorInfo(0).Controls.Clear()
                    ' This control gets the application through its constructor rather than
                    ' through a property.
                    _Referenzpflege = New ctlReferenzEditor(Me.Application)
                    arrphValidatorInfo(0).Controls.Add(_Referenzpflege)

                    ' The wait bar is closed while the structure check runs and is reopened
                    ' afterwards with the same caption.
                    If _Referenzpflege.MustCheckDataBaseStructure Then
                        CloseWaitBar()
                        _Referenzpflege.CheckDataBaseStructure()
                        ShowWaitBar("Referenzlistenpflege wird geladen... Bitte warten...")
                    End If

                    With _Referenzpflege
                        .Init()
                        .DisplayType = ctlReferenzEditor.eDisplayType.HistorieReferenzliste
                        .Dock = DockStyle.Fill
                        .Visible = True
                    End With

                    ' With CloseWait set, the bar closes before the sync check and grid load
                    ' below. Otherwise it stays open until the caller closes it.
                    If CloseWait Then CloseWaitBar()

                    With _Referenzpflege
                        .DoCheckForSync()
                        .RefreshGrid(True, True)
                    End With
                End If

            Case eModule.Auswertungen
                If _Auswertungen Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Auswertungen werden geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    _Auswertungen = New ctlAnalysis
                    arrphValidatorInfo(0).Controls.Add(_Auswertungen)
                    With _Auswertungen
                        .Application = _App
                        .Dock = DockStyle.Fill
                    End With
                Else
                    If _Auswertungen.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _Auswertungen.Application = _App
                    End If
                    _Auswertungen.RefreshStatusBarEx()
                End If

            Case eModule.Kartenexport
                If _ExportMap Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Kartenausgabe wird geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    _ExportMap = New ctlExportMap(_App)
                    arrphValidatorInfo(0).Controls.Add(_ExportMap)
                    With _ExportMap
                        .Application = _App
                        .Dock = DockStyle.Fill
                    End With
                Else
                    If _ExportMap.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _ExportMap.Application = _App
                    End If
                End If

            Case eModule.Etikettendruck
                If _Etiketten Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Etikettendruck wird geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    _Etiketten = New ctlEtiketten
                    arrphValidatorInfo(0).Controls.Add(_Etiketten)
                    With _Etiketten
                        .Application = _App
                        .Dock = DockStyle.Fill
                        ' Only a newly created label control is initialised and has its grid
                        ' filled. A later visit only rebinds it when the database differs.
                        .InitControl()
                        .RefreshGrid()
                    End With
                Else
                    If _Etiketten.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _Etiketten.Application = _App
                    End If
                End If

            Case eModule.WebTileKarte
                If _WebTileKarte Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("WebTile-Karte wird geladen... Bitte warten...")
                    arrphValidatorInfo(0).Controls.Clear()
                    ' The web map is configured before it is added to its panel.
                    _WebTileKarte = New GMapMap
                    With _WebTileKarte
                        .Dock = DockStyle.Fill
                        .Application = _App
                        .ToolBarVisible = False
                    End With
                    arrphValidatorInfo(0).Controls.Add(_WebTileKarte)
                Else
                    With _WebTileKarte
                        If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                            .Application = _App
                        End If
                        ' On every revisit the WMS services and WMTS providers are loaded again.
                        .RefreshWMSServices()
                        .RefreshWMTSProvider()
                    End With
                End If
                ' Application here is this form's property, that is _App. The web map context
                ' menus are updated on every call, whether the control is new or reused.
                Application.UpdateWebTileMapsContextMenus()

            ' No control is created here. The call still returns True when the panel exists.
            Case eModule.DiesesProgramm

        End Select

        If CloseWait Then CloseWaitBar()
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Erstellt ein neues Menüband und customisiert darin den Menübandeditor
    ''' </summary>
    Private Sub CreateRibbon()
        ' Repeats the two assignments made in the constructor and replaces the clsRibbon made
        ' there.
        Me.Ribbon = RibbonControl
        _Ribbon = New clsRibbon(RibbonControl)

        ' Menu_Clicked is handed to clsMainRibbon as the click handler, so every ribbon item ends
        ' up in that method with its tag.
        _MainRibbon = New clsMainRibbon(RibbonControl, AddressOf Menu_Clicked, eAppType.Multi_Base_CS)
        _MainRibbon.PrepareMainRibbon()
        _MainRibbon.CreateRibbon()
        ' Walks every page, group and item link to find the edit item named BrowserComboBox. First
        ' throws if the item is missing, so the ribbon built above must contain it.
        Dim BrowserComboBox As BarEditItem = RibbonControl.Pages.Cast(Of DevExpress.XtraBars.Ribbon.RibbonPage)().SelectMany(Function(p) p.Groups.Cast(Of DevExpress.XtraBars.Ribbon.RibbonPageGroup)()).
            SelectMany(Function(g) g.ItemLinks.Cast(Of BarItemLink)()).Select(Function(l) l.Item).OfType(Of BarEditItem)().First(Function(i) i.Name = "BrowserComboBox")
        AddHandler BrowserComboBox.EditValueChanged, AddressOf BrowserComboBox_EditValueChanged
        ' CStr of an empty edit value gives an empty string, so clearing the box starts no search.
        ' Any other text is trimmed and passed to SearchData.
        AddHandler _MainRibbon.Eingabe_SearchBox.EditValueChanged, Sub() If CStr(_MainRibbon.Eingabe_SearchBox.EditValue) <> "" Then SearchData(CStr(_MainRibbon.Eingabe_SearchBox.EditValue).Trim())
        _MainRibbon.CreateStatusBar(RibbonStatusBar)

        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Central handler for ribbon clicks. The clicked item is reduced to an integer tag. Ranges of
    ''' tags are mapped to arrays, enums or button captions by their distance from the first entry
    ''' of the range. Commands aimed at a module act only when that module's control already exists.
    ''' After the Select Case, SetRibbonStyle receives every tag, and RefreshButtons runs once
    ''' normally and once in Finally.
    ''' </summary>
    Private Sub Menu_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Try
            ' GetMenuConstants turns the sender and event into the tag that the cases below
            ' compare against.
            Dim Tag As Integer = _Ribbon.GetMenuConstants(sender, e)

            Select Case Tag
                ' These four tags and the three at the end of the Select have no action here.
                Case eMenuConstants.Menu_File
                Case eMenuConstants.Menu_Help
                Case eMenuConstants.Menu_Settings
                Case eMenuConstants.Menu_KATIS
                    ' When the target page is already selected the click does nothing, so the
                    ' module is not loaded again. Several entries below follow the same pattern.
                    If NavBarControlEx.SelectedPage = eModule.Auswertungen Then
                    Else
                        StoreAndSelect_Modul(eModule.Auswertungen)
                    End If
                Case eMenuConstants.Menu_Kartenexport
                    If NavBarControlEx.SelectedPage = eModule.Kartenexport Then
                    Else
                        StoreAndSelect_Modul(eModule.Kartenexport)
                    End If
                Case eMenuConstants.Menu_BatBase_Table
                    StoreAndSelect_Modul(eModule.BatBase)
                Case eMenuConstants.Menu_BirdBase_Table
                    StoreAndSelect_Modul(eModule.BirdBase)
                Case eMenuConstants.Menu_Startseite
                    StoreAndSelect_Modul(eModule.Startseite)
                Case eMenuConstants.Menu_Erweiterungen
                    StoreAndSelect_Modul(eModule.Erweiterungen)
                Case eMenuConstants.Menu_Etikettendruck
                    StoreAndSelect_Modul(eModule.Etikettendruck)
                Case eMenuConstants.Menu_Explorer
                    StoreAndSelect_Modul(eModule.Explorer)
                Case eMenuConstants.Menu_FFHMonitoring
                    StoreAndSelect_Modul(eModule.FFHMonitoring)
                Case eMenuConstants.Menu_Gruppe
                    StoreAndSelect_Modul(eModule.Gruppe)
                Case eMenuConstants.Menu_Karte
                    StoreAndSelect_Modul(eModule.Karte)
                Case eMenuConstants.Menu_Liste
                    StoreAndSelect_Modul(eModule.Beobachtungen)
                Case eMenuConstants.Menu_KartenMonitoringWolf
                    StoreAndSelect_Modul(eModule.MonitoringWolf)
                Case eMenuConstants.Menu_KartenFischkataster
                    StoreAndSelect_Modul(eModule.Fischkataster)
                Case eMenuConstants.Menu_OrteUndGebiete
                    If NavBarControlEx.SelectedPage = eModule.OrteGebiete Then
                    Else
                        StoreAndSelect_Modul(eModule.OrteGebiete)
                    End If
                Case eMenuConstants.Menu_Stammdaten
                    If NavBarControlEx.SelectedPage = eModule.Stammdaten Then
                    Else
                        StoreAndSelect_Modul(eModule.Stammdaten)
                    End If
                Case eMenuConstants.Menu_Korrekturliste
                    If NavBarControlEx.SelectedPage = eModule.Korrekturliste Then
                    Else
                        StoreAndSelect_Modul(eModule.Korrekturliste)
                    End If
                Case eMenuConstants.Menu_WebTileKarte
                    StoreAndSelect_Modul(eModule.WebTileKarte)
                Case eMenuConstants.Menu_Referenzlistenpflege
                    StoreAndSelect_Modul(eModule.Referenzlistenpflege)
                Case eMenuConstants.Menu_Regionen
                    If NavBarControlEx.SelectedPage = eModule.Regionen Then
                    Else
                        StoreAndSelect_Modul(eModule.Regionen)
                    End If
                Case eMenuConstants.Menu_Dateimanager
                    If NavBarControlEx.SelectedPage = eModule.Dateimanager Then
                    Else
                        StoreAndSelect_Modul(eModule.Dateimanager)
                    End If
                Case eMenuConstants.Menu_Briefe
                    If NavBarControlEx.SelectedPage = eModule.Briefe Then
                    Else
                        StoreAndSelect_Modul(eModule.Briefe)
                    End If
                Case eMenuConstants.Menu_Importe
                    If NavBarControlEx.SelectedPage = eModule.Importe Then
                    Else
                        StoreAndSelect_Modul(eModule.Importe)
                    End If
                Case eMenuConstants.Menu_Eingabe
                    ' Unlike most entries, this one reloads the input data after the switch, even
                    ' when the input module was already on screen.
                    Select_Modul(eModule.Eingabe)
                    If _Eingabe IsNot Nothing Then
                        _Eingabe.ReloadData(True)
                    End If
                ' A tag inside the federal-state enum range is taken as a state and passed to
                ' SetBundesland.
                Case eBundeslaender.Baden_Wuerttemberg To eBundeslaender.Berlin
                    SetBundesland(CType(Tag, eBundeslaender))
                Case eMenuConstants.Eingabe_Speichern
                    _Eingabe?.Store()
                Case eMenuConstants.Eingabe_Abbrechen, eMenuConstants.Eingabe_Rueckgaengig
                    _Eingabe?.Undo()
                Case eMenuConstants.Eingabe_Duplizieren
                    _Eingabe?.Duplicate()
                Case eMenuConstants.Eingabe_Loeschen
                    ' The default button is No, so pressing Enter does not move the observation to
                    ' the recycle bin.
                    If _Eingabe IsNot Nothing AndAlso MessageBox.Show(Me, "Möchten Sie die aktuelle Beobachtung in den Papierkorb verschieben?", _App.Version.AppTitle,
                                                                      MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        _Eingabe.Delete()
                    End If
                Case eMenuConstants.Eingabe_Aktualisieren
                    _Eingabe?.ReloadData(True)
                Case eMenuConstants.Eingabe_OrteUndGebiete
                    StoreAndSelect_Modul(eModule.OrteUndGebiete)
                Case eMenuConstants.Eingabe_Artensteckbrief
                    Browser_Navigate(NavBarControlEx.GetBrowserLink(eMenuConstants.OpenArtensteckbrief))
                Case eMenuConstants.Map_ShowOccurrencePoint
                    ' The find spot of the observation shown, with its place; a point set in the map goes into the input.
                    If NavBarControlEx.SelectedPage = eModule.OrteUndGebiete Then
                        _OrteUndGebiete?.ShowSelectedInMap()
                    ElseIf _Eingabe IsNot Nothing Then
                        ShowPointInMap(_Eingabe.GUID_Ort, gcStringEmpty, _Eingabe.GUID_Daten, 0, 0, 4326, Not _Eingabe.IsWriteProtected)
                    End If
                Case eMenuConstants.Eingabe_Zusatzfelder
                    _Eingabe?.ShowZusatzfelder(_MainRibbon.Eingabe_ZusatzfelderSichtbarkeit.Down)
                Case eMenuConstants.Zusatzfelder_Erstes To eMenuConstants.Zusatzfelder_Letztes
                    ' Each entry names the view it shows beside the input or hides.
                    _Eingabe?.SetZusatzAnsicht(_Ribbon.GetButton(Tag).Caption, _Ribbon.GetButton(Tag).Down)
                Case eMenuConstants.Map_FileBased, eMenuConstants.Map_WebTileServer_EPSG3857, eMenuConstants.Map_WMS_MapServer
                    ' Each of the three map types stores its own tag as MapType. A factory reset
                    ' stores 0 instead, which the Karte branch of Select_Modul checks.
                    Optionen.MapViewSettings.MapType = Tag
                Case eMenuConstants.Map_FactoryReset
                    Optionen.MapViewSettings.MapType = 0
                Case 100000000 + NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.ETRS89_LAEA To 100000000 + NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.DHDN_GK4
                    ' The reference system for coordinates: the entry's number less 100000000 is its EPSG code.
                    Optionen.ViewSettings.EPSG = Tag - 100000000
                    Optionen.ViewSettings.Store()
                    SetOptionenToApplication(True)
                    RefreshButtons()
                Case eMenuConstants.Eingabe_Schreibschutz
                    If _Eingabe IsNot Nothing Then _Eingabe.IsWriteProtected = _MainRibbon.Eingabe_Schreibschutz.Down
                Case eMenuConstants.Navigation_Erste To eMenuConstants.Navigation_Letzte
                    ' Erste, Vorher, Nächste, Letzte in the order of their numbers.
                    ' Up goes to the next observation (as PageDown in KeyDownExt), Down to the previous one.
                    _Eingabe?.Navigate({eNavigation.GoTo_First, eNavigation.Down, eNavigation.Up, eNavigation.GoTo_Last}(Tag - eMenuConstants.Navigation_Erste), Optionen.ViewSettings.IsExcludeAddInData)
                Case eMenuConstants.Ort_Neu
                    _OrteUndGebiete?.NewOrt()
                Case eMenuConstants.Ort_Bearbeiten
                    _OrteUndGebiete?.EditOrt()
                Case eMenuConstants.Ort_Loeschen
                    _OrteUndGebiete?.DeleteOrt()
                Case eMenuConstants.Ort_InKarte
                    _OrteUndGebiete?.ShowSelectedInMap()
                Case eMenuConstants.Ort_Suchen
                    If _OrteUndGebiete IsNot Nothing Then
                        ' InputBox returns an empty string on Cancel, so a cancelled or blank
                        ' search does nothing.
                        Dim Text As String = InputBox("Ortsbezeichnung oder ein Teil davon:", "Ort suchen").Trim()
                        If Text <> "" AndAlso Not _OrteUndGebiete.SearchOrt(Text) Then _App.ShowMsgBox_Info("Es wurde kein Ort gefunden.")
                    End If
                Case eMenuConstants.Orte_Aktualisieren
                    _OrteUndGebiete?.RefreshList()
                Case eMenuConstants.Stammdaten_Neu
                    _Stammdaten?.NewItem()
                Case eMenuConstants.Stammdaten_Bearbeiten
                    _Stammdaten?.EditItem()
                Case eMenuConstants.Stammdaten_Loeschen
                    _Stammdaten?.DeleteSelected()
                Case eMenuConstants.Stammdaten_Anzeigen, eMenuConstants.Stammdaten_Ausblenden
                    _Stammdaten?.SetVisibleSelected(Tag = eMenuConstants.Stammdaten_Anzeigen)
                Case eMenuConstants.Ringe_Anlegen
                    ' Each ring command creates a new clsRingbestand for _App. Call allows
                    ' invoking a method on the New expression as a statement.
                    Call New clsRingbestand(_App).ShowCreateDialog(Me)
                Case eMenuConstants.Ringausgabe_Oeffnen
                    Call New clsRingbestand(_App).ShowIssueDialog(Me)
                Case eMenuConstants.Ringliste_Anzeigen
                    Call New clsRingbestand(_App).PrintRingList(Me)
                Case eMenuConstants.Ringbestand_Oeffnen
                    Call New clsRingbestand(_App).ShowStock(Me)
                Case eMenuConstants.Ringbestand_Zentrale
                    ' The stock of the ringing centre is kept on its website.
                    Browser_Navigate(NavBarControlEx.GetBrowserLink(eMenuConstants.OpenBeringungszentraleHiddensee))
                Case eMenuConstants.Stammdaten_Literaturzitate
                    _Stammdaten?.ShowLiteraturzitate()
                Case eMenuConstants.Stammdaten_Artensteckbrief
                    Browser_Navigate(NavBarControlEx.GetBrowserLink(eMenuConstants.OpenArtensteckbrief))
                Case eMenuConstants.Artensuche_Saeugetiere To eMenuConstants.Artensuche_Pilze
                    ' The entries in the order of the Artensuche menu.
                    _Stammdaten?.SearchArt({eKategorie.Saeugetiere, eKategorie.Voegel, eKategorie.Reptilien, eKategorie.Amphibien, eKategorie.Fische, eKategorie.Pflanzen, eKategorie.Pilze}(Tag - eMenuConstants.Artensuche_Saeugetiere))
                Case eMenuConstants.Stammdaten_Weitergabe_Export, eMenuConstants.Stammdaten_Weitergabe_Import
                    If _Stammdaten IsNot Nothing Then
                        ' Both dialog types are cast to FileDialog so that the If expression has
                        ' one type, and Using disposes whichever dialog is made. Export opens a
                        ' save dialog and import an open dialog, both limited to XML files.
                        Using Dialog As FileDialog = If(Tag = eMenuConstants.Stammdaten_Weitergabe_Export, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
                            Dialog.Filter = "XML-Weitergabedatei (*.xml)|*.xml"
                            If Dialog.ShowDialog(Me) = DialogResult.OK Then
                                If Tag = eMenuConstants.Stammdaten_Weitergabe_Export Then
                                    _Stammdaten.ExportWeitergabe(Dialog.FileName)
                                Else
                                    ' The import returns a count that is placed in front of the
                                    ' message, so 12 gives "12 neue Einträge wurden importiert.".
                                    _App.ShowMsgBox_Info(_Stammdaten.ImportWeitergabe(Dialog.FileName) & " neue Einträge wurden importiert.")
                                End If
                            End If
                        End Using
                    End If
                Case eMenuConstants.Stammdaten_Spaltenkonfiguration, eMenuConstants.Orte_Spaltenkonfiguration
                    ' ModulGrid() supplies the grid of the current module, and nothing happens
                    ' when it returns Nothing. The Stammdaten and Orte entries share these grid
                    ' handlers.
                    If ModulGrid() IsNot Nothing Then clsGridTools.ConfigureColumns(ModulGrid(), Me)
                Case eMenuConstants.Stammdaten_Spaltenbreiten, eMenuConstants.Orte_Spaltenbreiten
                    If ModulGrid() IsNot Nothing Then clsGridTools.AdjustColumnWidths(ModulGrid())
                Case eMenuConstants.Stammdaten_Excel, eMenuConstants.Stammdaten_XML
                    If ModulGrid() IsNot Nothing Then clsGridTools.ExportWithDialog(ModulGrid(), Tag = eMenuConstants.Stammdaten_XML, Me)
                ' Each filter command has two tags, a VVK one and a plain one, and both are
                ' handled alike. RefreshFilterButtons runs even when no grid exists.
                Case eMenuConstants.cmdVVK_ShowReportFilterRow, eMenuConstants.cmdShowReportFilterRow
                    If ModulGrid() IsNot Nothing Then clsGridTools.ToggleFilterRow(ModulGrid())
                    RefreshFilterButtons()
                Case eMenuConstants.cmdVVK_ResetReportFliterData, eMenuConstants.cmdResetReportFliterData
                    If ModulGrid() IsNot Nothing Then clsGridTools.ClearFilterRow(ModulGrid())
                    RefreshFilterButtons()
                Case eMenuConstants.cmdVVK_ResetFilter, eMenuConstants.cmdResetFilter
                    If ModulGrid() IsNot Nothing Then clsGridTools.RemoveFilter(ModulGrid())
                    RefreshFilterButtons()
                Case eMenuConstants.cmdVVK_ShowSQLFilterText, eMenuConstants.cmdShowSQLFilterText
                    If ModulGrid() IsNot Nothing Then clsGridTools.ToggleSQLFilter(ModulGrid())
                    RefreshFilterButtons()
                Case eMenuConstants.cmdVVK_OpenFilterAssistent, eMenuConstants.cmdOpenFilterAssistent
                    If ModulGrid() IsNot Nothing Then clsGridTools.FilterAssistant(ModulGrid(), Me)
                    RefreshFilterButtons()
                Case eMenuConstants.Orte_Geometrietyp_Keiner To eMenuConstants.Orte_Geometrietyp_Flaeche
                    ' Keine Auswahl, Punkt, Linie, Fläche: the geometry types 0, 1, 3 and 5 of tblGeometrie.
                    If _OrteUndGebiete IsNot Nothing Then
                        ' For example, Orte_Geometrietyp_Keiner + 2 sets geometry type 3, and the
                        ' list is refreshed at once.
                        _OrteUndGebiete.List_Filter_ID_Geometrietyp = {0, 1, 3, 5}(Tag - eMenuConstants.Orte_Geometrietyp_Keiner)
                        _OrteUndGebiete.RefreshList()
                    End If
                Case eMenuConstants.Regionen_Details
                    ' The button's Down state after the click is used as the on or off value.
                    _Regionen?.ShowDetails(_Ribbon.GetButton(Tag).Down)
                Case eMenuConstants.Regionen_Neu, eMenuConstants.Regionen_Bearbeiten
                    ' A single Boolean chooses the mode: Regionen_Neu opens the editor for a new
                    ' region, Regionen_Bearbeiten for the selected one.
                    _Regionen?.EditRegion(Tag = eMenuConstants.Regionen_Neu)
                Case eMenuConstants.Regionen_Loeschen
                    _Regionen?.DeleteRegion()
                Case eMenuConstants.Regionen_Aktualisieren
                    _Regionen?.RefreshData(False)
                Case eMenuConstants.Regionen_Suchen
                    If _Regionen IsNot Nothing Then
                        Dim Text As String = InputBox("Bezeichnung der räumlichen Einheit oder ein Teil davon:", "Räumliche Einheit suchen").Trim()
                        If Text <> "" AndAlso Not _Regionen.SearchRegion(Text) Then _App.ShowMsgBox_Info("Es wurde keine räumliche Einheit gefunden.")
                    End If
                Case eMenuConstants.Orte_Zusatzfelder
                    _OrteUndGebiete?.ShowZusatzfelder(_Ribbon.GetButton(Tag).Down)
                Case eMenuConstants.Orte_Zusatzfelder_Erstes To eMenuConstants.Orte_Zusatzfelder_Letztes
                    ' The entries toggle the view they name beside the list.
                    If _OrteUndGebiete IsNot Nothing Then
                        ' Unlike the Zusatzfelder entries of the input module, this handler flips
                        ' Down itself. It then passes the new state together with the caption
                        ' naming the view.
                        Dim Button = _Ribbon.GetButton(Tag)
                        Button.Down = Not Button.Down
                        _OrteUndGebiete.SetZusatzAnsicht(Button.Caption, Button.Down)
                    End If
                Case eMenuConstants.Orte_Biberrevierkarte
                    ' Needs a selected place, so an empty place GUID does nothing.
                    If _OrteUndGebiete IsNot Nothing AndAlso _OrteUndGebiete.GUID_SelectedOrt <> "" Then ShowBiberrevierkarte(_OrteUndGebiete.GUID_SelectedOrt)
                Case eMenuConstants.Orte_OrdnerZuerst
                    If _OrteUndGebiete IsNot Nothing Then _OrteUndGebiete.FolderFirst = _Ribbon.GetButton(Tag).Down
                Case eMenuConstants.Orte_AlsListe, eMenuConstants.Orte_AlsBaum
                    ' Orte_AlsBaum selects the tree display and Orte_AlsListe the plain list.
                    If _OrteUndGebiete IsNot Nothing Then _OrteUndGebiete.DisplayType = If(Tag = eMenuConstants.Orte_AlsBaum, eOrteDisplayType.Treelist, eOrteDisplayType.List)
                Case eMenuConstants.Lesezeichen_EinAus
                    _Eingabe?.ToggleBookmark()
                Case eMenuConstants.Lesezeichen_Naechstes, eMenuConstants.Lesezeichen_Vorheriges
                    ' NavigateBookmark returns False when no bookmark lies in that direction, and
                    ' the notice is shown only then.
                    If _Eingabe IsNot Nothing AndAlso Not _Eingabe.NavigateBookmark(Tag = eMenuConstants.Lesezeichen_Naechstes) Then _App.ShowMsgBox_Info("Es gibt kein weiteres Lesezeichen in dieser Richtung.")
                Case eMenuConstants.Lesezeichen_AlleLoeschen
                    _Eingabe?.ClearBookmarks()
                Case eMenuConstants.Eingabe_Kategorie_Aendern
                    _Eingabe?.ChangeKategorie()
                Case eMenuConstants.Sichtbarkeit_Anpassen
                    _Eingabe?.CustomizeFieldVisibility()
                Case eMenuConstants.Sichtbarkeit_Erstes To eMenuConstants.Sichtbarkeit_Letztes
                    ' Each entry names the field it shows or hides.
                    _Eingabe?.SetFieldVisible(_Ribbon.GetButton(Tag).Caption, _Ribbon.GetButton(Tag).Down)
                Case eMenuConstants.Erhalten_Erstes To eMenuConstants.Erhalten_Alle
                    ' Each check entry names the field a new observation takes over; the last one, an action, keeps all of them.
                    If _Eingabe IsNot Nothing Then
                        ' The Erhalten_Alle action always keeps the fields. A check entry keeps
                        ' its field when the entry is down after the click.
                        Dim Keep As Boolean = Tag = eMenuConstants.Erhalten_Alle OrElse _Ribbon.GetButton(Tag).Down
                        Select Case Tag
                            Case eMenuConstants.Erhalten_Alle
                                ' The action keeps every field; its check entries then show them ticked.
                                Dim Entries As List(Of BarBaseButtonItem) = RibbonControl.Items.OfType(Of BarBaseButtonItem)().Where(Function(i) i.Id >= eMenuConstants.Erhalten_Erstes AndAlso i.Id < eMenuConstants.Erhalten_Alle).ToList()
                                ' The six fixed fields are sent first, then the caption of every
                                ' check entry, each with Keep set to True.
                                For Each Field As String In {"Datum", "Beobachter", "Ort", "Art", "Anzahl", "Bemerkung"}.Concat(Entries.Select(Function(i) i.Caption))
                                    _Eingabe.SetKeepField(Field, Keep)
                                Next
                                ' The check entries are then shown ticked to match.
                                Entries.ForEach(Sub(i) i.Down = True)
                            Case Else
                                Dim Field As String = _Ribbon.GetButton(Tag).Caption
                                ' A caption beginning with Datum is sent as Datum, and one
                                ' beginning with Orts as Ort. Any other caption is used unchanged
                                ' as the field name.
                                _Eingabe.SetKeepField(If(Field.StartsWith("Datum"), "Datum", If(Field.StartsWith("Orts"), "Ort", Field)), Keep)
                        End Select
                    End If
                Case eMenuConstants.Artenauswahl_NachArt To eMenuConstants.Artenauswahl_NachDeutschenName_W
                    ' The entries follow clsEnums.eArtDisplayModus from NachArt (1) on.
                    Optionen.Options.ArtDisplayModus = CType(Tag - eMenuConstants.Artenauswahl_NachArt + 1, eArtDisplayModus)
                    _Eingabe?.RefreshCombo_Arten()
                Case eMenuConstants.Datenbank_Wechseln To eMenuConstants.Support_RustDesk
                    ' This whole tag range is passed on to ApplicationMenu_Clicked.
                    ApplicationMenu_Clicked(CType(Tag, eMenuConstants))
                Case eMenuConstants.MultiBaseCSCloud
                    Browser_Navigate(NavBarControlEx.GetBrowserLink(eMenuConstants.OpenWebsite))
                Case eMenuConstants.Browser_Reload
                    _Browser?.Reload()
                Case eMenuConstants.Browser_GoBack
                    If _Browser IsNot Nothing AndAlso _Browser.CanGoBack Then _Browser.GoBack()
                Case eMenuConstants.Browser_GoForward
                    If _Browser IsNot Nothing AndAlso _Browser.CanGoForward Then _Browser.GoForward()
                Case eMenuConstants._Modulauswahl_Anzeigen
                    ' Switches the navigation group between Never and Always. The splitter takes
                    ' the same visibility, so it never shows without the group.
                    layoutControlGroupNavBar.Visibility = If(layoutControlGroupNavBar.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never,
                                                             DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
                    splitterItem.Visibility = layoutControlGroupNavBar.Visibility
                Case eMenuConstants._Anpassenneu
                    ' After OK, each navigation group is shown or hidden according to
                    ' Get_ModulVisible. This needs every group's Tag to hold its module.
                    Using frm As New NORNERIO.MultiBaseCS.Forms.frmModulkonfiguration(Optionen.AddInSettings)
                        If frm.ShowDialog(Me) = DialogResult.OK Then
                            For Each Group As DevExpress.XtraNavBar.NavBarGroup In NavBarControl.Groups
                                Group.Visible = NavBarControlEx.Get_ModulVisible(CType(Group.Tag, eModule))
                            Next
                        End If
                    End Using
                Case eMenuConstants.Menu_NavBar_Position
                Case eMenuConstants.Menu_NavBar_Zoomfaktor
                Case eMenuConstants.Menu_Card_Template
            End Select

            ' Called with every tag. SetRibbonStyle returns at once for tags that are not
            ' negative, so only skin entries change the skin.
            SetRibbonStyle(Tag)

            RefreshButtons()
        Catch ex As Exception
        Finally
            ' Also runs after the Catch, which ends a failing command without a message, so the
            ' skin button is marked again in every case.
            RefreshButtons()
        End Try
    End Sub

    ''' <summary>
    ''' Only calls Select_Modul.
    ''' </summary>
    Private Sub StoreAndSelect_Modul(Modul As eModule)
        Select_Modul(Modul)
    End Sub

    ''' <summary>
    ''' Only negative tags are skin entries. The button of the current style is released, the skin
    ''' for the new tag is applied with drawing frozen, and the tag is stored both in _RibbonStyle
    ''' and in the registry. Force first resets _RibbonStyle to 0, so even the current tag is
    ''' applied again. For example, with a current tag of -3 and Force, a click on -3 compares -3
    ''' with 0 and sets the skin anew.
    ''' </summary>
    Private Sub SetRibbonStyle(nTag As Integer, Optional Force As Boolean = False)
        If nTag >= 0 Then Exit Sub

        _Ribbon.GetButton(_RibbonStyle).Down = False

        If Force Then
            _RibbonStyle = 0
        End If

        If nTag <> _RibbonStyle Then
            Dim Style As DevExpress.LookAndFeel.SkinStyle
            Style = _Ribbon.GetRibbonStyle(CType(nTag, clsRibbon.eStyles))

            ' GetRibbonStyle may return Nothing. Then neither the skin nor the stored tag changes,
            ' although the old button has already been released.
            If Not Style Is Nothing Then
                ' Drawing of the form is locked while the skin changes and unlocked right after.
                LockWindowUpdate(Me.Handle)
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(Style)
                LockWindowUpdate(Nothing)
                _RibbonStyle = nTag

                Dim Registry As New clsRegistry
                ' Saved as text under the application title, section Settings, key RibbonStyle.
                Registry.Save34uAppSetting(cAppTitle, "Settings", "RibbonStyle", CStr(_RibbonStyle))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks only the current skin button, and does nothing before the ribbon wrapper exists.
    ''' </summary>
    Private Sub RefreshButtons()
        If _Ribbon Is Nothing Then Exit Sub

        _Ribbon.ButtonIsChecked(_RibbonStyle) = True
    End Sub

    ''' <summary>
    ''' Rebuilds every status bar item for the selected page: visibility, browser status, busy or
    ''' lock icon, row counts, filter text, version, connection, response time, user and system
    ''' errors. sStatusText is used only for the browser status on the start page and for the count
    ''' item on Auswertungen.
    ''' </summary>
    Private Sub RefreshStatusBar(Optional sStatusText As String = "")
        Dim OS64Bit As Boolean = True
        Dim cProcessString As String = ""
        Const cTrue As Boolean = True
        Dim sVal As New System.Text.StringBuilder

        ' The start page and Explorer hide the database items and show the browser status. Every
        ' other page shows all items except the browser status.
        Select Case NavBarControlEx.SelectedPage
            Case eModule.Startseite, eModule.Explorer
                _MainRibbon.StatusBar_BrowserStatus.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_StatusImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_RowNums_Bundesland.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_DBMS.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_Connection.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_Server_Time.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_UserGroup.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_FilterMode.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_EditionVersion.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_LicenseImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Always
            Case Else
                _MainRibbon.StatusBar_BrowserStatus.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_StatusImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_RowNums_Bundesland.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_DBMS.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_Connection.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_Server_Time.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_UserGroup.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_FilterMode.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_EditionVersion.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_LicenseImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Always
        End Select

        Select Case NavBarControlEx.SelectedPage
            Case eModule.Startseite
                If _Browser IsNot Nothing Then
                    ' A passed text takes precedence over everything else. Otherwise the WebView2
                    ' status text is shown, and "fertig", in any letter case and with any
                    ' surrounding spaces, is shown as empty. CoreWebView2 is Nothing until the
                    ' control has finished initialising, so nothing is shown before then.
                    If sStatusText <> "" Then
                        _MainRibbon.StatusBar_BrowserStatus.Caption = sStatusText
                        Exit Select
                    End If
                    If Not _Browser.IsDisposed Then
                        If Not _Browser.CoreWebView2 Is Nothing Then
                            If _Browser.CoreWebView2.StatusBarText.Trim.ToLower = "fertig" Then
                                _MainRibbon.StatusBar_BrowserStatus.Caption = ""
                            Else
                                _MainRibbon.StatusBar_BrowserStatus.Caption = _Browser.CoreWebView2.StatusBarText
                            End If
                        End If
                    End If
                End If
        End Select

        _MainRibbon.StatusBar_DBMS.Caption = _App.NetObjects.Access.DBMSShortText(_App.Database.DBMS)

        _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = Nothing
        ' While _App is busy, the loading icon replaces any lock icon and its tooltip lists the
        ' busy items. Only when nothing is busy does a write-protected Eingabe, Gruppe or BatBase
        ' control show the closed lock.
        If _App.IsBusy Then
            _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.Ladevorgang_weiß)
            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_StatusImage, _App.BusyItems)
        Else
            Select Case NavBarControlEx.SelectedPage
                Case eModule.Eingabe
                    If _Eingabe IsNot Nothing Then
                        If _Eingabe.IsWriteProtected Then
                            _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.Schloss_geschlossen)
                            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                        End If
                    End If

                Case eModule.Gruppe
                    If _Gruppe IsNot Nothing Then
                        If _Gruppe.IsWriteProtected Then
                            _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.Schloss_geschlossen)
                            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                        End If
                    End If

                Case eModule.BatBase
                    If _BatBase IsNot Nothing Then
                        If _BatBase.IsWriteProtected Then
                            _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.Schloss_geschlossen)
                            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                        End If
                    End If
            End Select
        End If

        Select Case NavBarControlEx.SelectedPage
            ' These pages show the name of the federal state instead of a row count.
            Case eModule.Eingabe, eModule.Gruppe, eModule.BatBase, eModule.Karte, eModule.WebTileKarte, eModule.Erweiterungen, eModule.MonitoringWolf, eModule.FFHMonitoring
                _MainRibbon.StatusBar_RowNums_Bundesland.Caption = clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland)
            Case eModule.Auswertungen
                ' "#Clear#" empties the item. An empty text leaves the last value in place.
                If sStatusText = "#Clear#" Then
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = ""
                ElseIf sStatusText <> "" Then
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = sStatusText
                End If
            Case eModule.Beobachtungen
                If _Liste IsNot Nothing Then
                    If _Liste.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        ' Counts use the format #,###0, which groups thousands in the current
                        ' culture. 12345 filtered rows with 2 selected give "Anzahl Einträge:
                        ' 12.345 (2)" under German settings, and zero rows give "Keine Einträge".
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Liste.NumFilteredRows.ToString("#,###0") & " (" & _Liste.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.OrteGebiete
                ' Exit Sub here ends the whole method when the places control has not been
                ' created. The filter, version, connection, user and error items then keep their
                ' previous captions.
                If _OrteUndGebiete Is Nothing Then Exit Sub
                If _OrteUndGebiete.List_NumFilteredRows = 0 Then
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                Else
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _OrteUndGebiete.List_NumFilteredRows.ToString("#,###0") & " (" & _OrteUndGebiete.List_NumSelected.ToString("#,###0") & ")"
                End If
            Case eModule.Regionen
                If _Regionen IsNot Nothing Then
                    If _Regionen.List_NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Regionen.List_NumFilteredRows.ToString("#,###0") & " (" & _Regionen.List_NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.Briefe
                If _Briefe IsNot Nothing Then
                    If _Briefe.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Briefe.NumRows.ToString("#,###0") & " (" & _Briefe.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.Importe
                If _Importe IsNot Nothing Then
                    If _Importe.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Importe.NumRows.ToString("#,###0") & " (" & _Importe.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.Dateimanager
                If _FileManager IsNot Nothing Then
                    If _FileManager.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _FileManager.NumFilteredRows.ToString("#,###0") & " (" & _FileManager.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.Stammdaten
                If _Stammdaten IsNot Nothing Then
                    If _Stammdaten.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Stammdaten.NumFilteredRows.ToString("#,###0") & " (" & _Stammdaten.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.BirdBase
                If _BirdBase IsNot Nothing Then
                    If _BirdBase.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Wiederfunde"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Wiederfunde: " & _BirdBase.NumRows.ToString("#,###0") & " (" & _BirdBase.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.ImportÖffentlich
                If _ImportBirdBase IsNot Nothing Then
                    If _ImportBirdBase.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Dateien"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Dateien: " & _ImportBirdBase.NumRows.ToString("#,###0") & " (" & _ImportBirdBase.NumSelectedRows.ToString("#,###0") & ")"
                    End If
                End If
            Case eModule.Korrekturliste
                If _KorrekturElemente IsNot Nothing Then
                    If _KorrekturElemente.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _KorrekturElemente.NumRows.ToString("#,###0") & " (" & _KorrekturElemente.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
        End Select

        ' Cleared first, so pages without a filter description show none.
        _MainRibbon.StatusBar_FilterMode.Caption = ""
        Select Case NavBarControlEx.SelectedPage
            Case eModule.Beobachtungen
                If _Liste IsNot Nothing Then
                    ' The caption shows the list's filter description, and the tooltip holds the
                    ' full WHERE clause.
                    _MainRibbon.StatusBar_FilterMode.Caption = _Liste.FilterDescription
                    _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_FilterMode, _Liste.WhereClause)
                End If

            Case eModule.Eingabe
                If _Eingabe IsNot Nothing Then
                    _MainRibbon.StatusBar_FilterMode.Caption = _Eingabe.DescriptionText
                    _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_FilterMode, _Eingabe.DescriptionText)
                End If

            Case eModule.Dateimanager
                If _FileManager IsNot Nothing Then
                    _MainRibbon.StatusBar_FilterMode.Caption = _FileManager.WhereClauseCaption
                    _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_FilterMode, _FileManager.WhereClauseCaption)
                End If
        End Select

        ' Reports the bitness of this process, not of Windows: False gives (x86) and True gives
        ' (x64).
        OS64Bit = Environment.Is64BitProcess
        If OS64Bit = False Then
            cProcessString = "(x86)"
        Else
            If OS64Bit = cTrue Then
                cProcessString = "(x64)"
            End If
        End If

        sVal.Clear()
        ' In development builds a non-empty cWindowsExtraTextVersion replaces the version and
        ' reference. In every other case the text is the extra window text, the bitness, the
        ' version and the reference sum with thousands separators.
        If _App.Version.Entwicklung Then
            If cWindowsExtraTextVersion.Trim <> "" Then
                sVal.Append(_App.AppWindowExtraText.Trim & " " & cProcessString & ", Version " & cWindowsExtraTextVersion.Trim())
            Else
                sVal.Append(_App.AppWindowExtraText.Trim & " " & cProcessString & ", Version " & _App.Version.Version.Trim & ", Ref: " & clsGlobalFunctions.FormatTausendertrennzeichen(_App.SumIDVersion))
            End If
        Else
            sVal.Append(_App.AppWindowExtraText.Trim & " " & cProcessString & ", Version " & _App.Version.Version.Trim & ", Ref: " & clsGlobalFunctions.FormatTausendertrennzeichen(_App.SumIDVersion))
        End If
        ' The exclusive-access note is added when this user holds the exclusive session, comparing
        ' trimmed names without regard to case.
        If _App.Session_ExclusiveUserName.Trim.ToUpper = _App.User.CurrentUserName.Trim.ToUpper Then
            If sVal.Length > 0 Then
                sVal.Append(", ")
            End If
            sVal.Append("Exklusiver Datenbankzugriff")
        End If
        _MainRibbon.StatusBar_EditionVersion.Caption = sVal.ToString

        ' Access and SQL Server Compact show the file path. Server systems show the machine or
        ' data source plus the database name, or only the name when the admin settings hide the
        ' server. Without an OLE DB connection the item says so.
        Select Case _App.Database.DBMS
            Case eDBMS.SqlServerCompact, eDBMS.Access
                _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBasePath
                _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_Connection, _App.Database.DataBasePath)

            Case eDBMS.PostgreSQL
                If Optionen.AdminSettings.IsNoShowServerName = True Then
                    _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseName
                Else
                    If _App.Database.OLEDBConnection Is Nothing Then
                        _MainRibbon.StatusBar_Connection.Caption = "Keine Datenbankverbindung"
                    Else
                        _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseMachineName & ", Datenbank: " & _App.Database.DataBaseName
                        _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_Connection, _App.Database.OLEDBConnection.DataSource & ", Datenbank: " & _App.Database.Schema & _App.Database.DataBaseName)
                    End If
                End If

            Case Else  ' SqlServer
                If Optionen.AdminSettings.IsNoShowServerName = True Then
                    _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseName
                Else
                    If _App.Database.OLEDBConnection Is Nothing = True Then
                        _MainRibbon.StatusBar_Connection.Caption = "Keine Datenbankverbindung"
                    Else
                        ' When the database name is Nothing nothing is written here, so the
                        ' caption keeps its previous value.
                        If _App.Database.DataBaseName IsNot Nothing Then
                            _MainRibbon.StatusBar_Connection.Caption = _App.Database.OLEDBConnection.DataSource & ", Datenbank: " & _App.Database.Schema & _App.Database.DataBaseName
                            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_Connection, _App.Database.OLEDBConnection.DataSource & ", Datenbank: " & _App.Database.Schema & _App.Database.DataBaseName)
                        End If
                    End If
                End If
        End Select

        ' Leeren, damit ohne Antwortzeit kein alter Wert angezeigt wird
        _MainRibbon.StatusBar_Server_Time.Caption = ""
        Select Case NavBarControlEx.SelectedPage
            Case eModule.Beobachtungen
                If _Liste IsNot Nothing Then
                    If _Liste.LastServerResponseTime > 0 Then
                        ' Formatted in German culture with three decimals, and any remaining dot
                        ' is turned into a comma, so 0.5 seconds reads "Antwortzeit: 0,500s". Zero
                        ' or less leaves the item empty. The places page shows this only in list
                        ' display.
                        _MainRibbon.StatusBar_Server_Time.Caption = "Antwortzeit: " & _Liste.LastServerResponseTime.ToString("0.000", System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")).Replace(".", ",") & "s / TimeOut: " & _App.Database.CommandTimeOut & "s"
                    End If
                End If
            Case eModule.OrteGebiete
                If _OrteUndGebiete IsNot Nothing Then
                    If _OrteUndGebiete.LastServerResponseTime > 0 AndAlso _OrteUndGebiete.DisplayType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eOrteDisplayType.List Then
                        _MainRibbon.StatusBar_Server_Time.Caption = "Antwortzeit: " & _OrteUndGebiete.LastServerResponseTime.ToString("0.000", System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")).Replace(".", ",") & "s - CommandTimeOut: " & _App.Database.CommandTimeOut & "s"
                    End If
                End If
        End Select

        ' Logins other than admin, compared without regard to case, also show the enum description
        ' of their user group. The admin login shows only the name.
        If _App.User.Login.Trim.ToLower <> "admin" Then
            _MainRibbon.StatusBar_UserGroup.Caption = _App.User.UserName & " (" & NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(_App.User.UserGroup) & ")"
        Else
            _MainRibbon.StatusBar_UserGroup.Caption = _App.User.UserName
        End If

        _MainRibbon.StatusBar_LicenseImage.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.ServerStatus)
        ' The license image is always the server status icon, and its tooltip carries the license
        ' information.
        _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_LicenseImage, _App.Version.LicenseInfo)

        ' When system errors are recorded, the item shows an icon whose tooltip holds them, and a
        ' double-click shows them in full. Without errors, both icon and tooltip are removed.
        If _App.System.SystemErrors.Trim <> "" Then
            _MainRibbon.StatusBar_SystemErrors.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(eIcons16.Lupe_weiß)
            _Ribbon.AddTooltipToStatusBarItem(_MainRibbon.StatusBar_SystemErrors, _App.System.SystemErrors)
        Else
            _MainRibbon.StatusBar_SystemErrors.ImageOptions.Image = Nothing
            _MainRibbon.StatusBar_SystemErrors.SuperTip = Nothing
        End If
    End Sub

#Region "Resize"

    ''' <summary>
    ''' Resizes the browser combo to the client width less 500, with a floor of 150: a width of 1200
    ''' gives 700 and a width of 500 gives 150. FirstOrDefault simply skips the step when the item
    ''' is missing. The navigation bar then redraws to fit the new size.
    ''' </summary>
    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If RibbonControl IsNot Nothing Then
            Dim item = RibbonControl.Items.Cast(Of BarItem).FirstOrDefault(Function(i) i.Name = "BrowserComboBox")
            If TypeOf item Is BarEditItem Then
                Dim barEditItem = DirectCast(item, BarEditItem)
                barEditItem.Width = Math.Max(150, Me.ClientSize.Width - 500)
            End If
        End If

        If NavBarControlEx IsNot Nothing Then
            NavBarControlEx.RefreshDesign()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Erstellt eine NavigationsLeiste und fügt diese dem entsprechenden Control hinzu
    ''' </summary>
    Private Sub CreateNavBar()
        ' Wraps the designer's navigation control, and the wrapper also becomes _ShortcutBar.
        ' Application is set before the module pages are created.
        NavBarControlEx = New DevEx.NavBar(NavBarControl)
        _ShortcutBar = NavBarControlEx
        NavBarControl.Dock = DockStyle.Fill
        NavBarControlEx.Application = _App
        NavBarControlEx.Create_ModulPages()
        NavBarControlEx.RefreshDesign()
        splitterItem.AllowHotTrack = False
    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn in der NavBar eine neue Seite ausgewählt wurde
    ''' </summary>
    Private Sub NavBarControlEx_SelectedChanged(nPage As eModule, ByRef bCancel As Boolean) Handles NavBarControlEx.SelectedChanged
        ' Runs before the permission check, so it also runs when the switch is then refused.
        RefreshStatusBar()

        ' A refused module sets bCancel, and no module is loaded.
        If AllowSelectModul(nPage) = False Then
            bCancel = True
            Exit Sub
        End If

        Select_Modul(nPage)

        ' The input data and the FFH control are reloaded each time their page is chosen here, in
        ' addition to what Select_Modul does.
        Select Case nPage
            Case eModule.Eingabe
                _Eingabe?.ReloadData(True)
            Case eModule.FFHMonitoring
                _FFHMonitoring?.RefreshControl(True)
        End Select
    End Sub

    ''' <summary>
    ''' Group leaders may open only Stammdaten and the start page, and get an error message for any
    ''' other module. For all users, a module excluded in the admin settings is refused without a
    ''' message. Modules not listed here are allowed.
    ''' </summary>
    Private Function AllowSelectModul(ZielModul As eModule) As Boolean
        ' Sicherheitsabfragen
        Select Case _App.User.UserGroup
            Case eUserGroup.Gruppenleiter
                Select Case ZielModul
                    Case eModule.Stammdaten
                        ' Kein Sicherheitsabfrage

                    Case eModule.Startseite
                        ' Kein Sicherheitsabfrage

                    Case Else
                        _App.ShowMsgBox_Error("Sie besitzen keine Berechtigung dieses Modul zu öffnen.")
                        ' Assigning to the function name sets the return value, and Exit Function
                        ' then returns False.
                        AllowSelectModul = False
                        Exit Function
                End Select
        End Select

        Select Case ZielModul
            Case eModule.Explorer
                If Optionen.AdminSettings.ExcludeModul_Explorer = True Then
                    Return False
                End If
            Case eModule.Regionen
                If Optionen.AdminSettings.ExcludeModul_RaeumlicheEinheiten = True Then
                    Return False
                End If
            Case eModule.Dateimanager
                If Optionen.AdminSettings.ExcludeModul_BilderUndDokumente = True Then
                    Return False
                End If
            Case eModule.Korrekturliste
                If Optionen.AdminSettings.ExcludeModul_Korrekturliste = True Then
                    Return False
                End If
            Case eModule.BatBase
                If Optionen.AdminSettings.ExcludeModul_BatBase = True Then
                    Return False
                End If
            Case eModule.Karte
                If Optionen.AdminSettings.ExcludeModul_Karte = True Then
                    Return False
                End If
            Case eModule.Kartenexport
                If Optionen.AdminSettings.ExcludeModul_Kartenexport = True Then
                    Return False
                End If
            Case eModule.Etikettendruck
                If Optionen.AdminSettings.ExcludeModul_Etikettendruck = True Then
                    Return False
                End If
            Case eModule.Erweiterungen
                If Optionen.AdminSettings.ExcludeModul_Erweiterungen = True Then
                    Return False
                End If
            Case eModule.Fischkataster
                If Optionen.AdminSettings.ExcludeModul_Fischkataster = True Then
                    Return False
                End If
            Case eModule.MonitoringWolf
                If Optionen.AdminSettings.ExcludeModul_MonitoringWolf = True Then
                    Return False
                End If
            Case eModule.FFHMonitoring
                If Optionen.AdminSettings.ExcludeModul_FFHMonitoring = True Then
                    Return False
                End If
            Case eModule.Referenzlistenpflege
                If Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege = True Then
                    Return False
                End If
        End Select

        Return True
    End Function

#Region "Menu Clicked"


    Private Sub _MainRibbon_StatusBar_DoubleClick(sender As Object, e As ItemClickEventArgs) Handles _MainRibbon.StatusBar_DoubleClick
        ' Only a double-click on the system-errors item shows the details.
        If TypeOf e.Item Is BarStaticItem Then
            If CType(e.Item, BarStaticItem) Is _MainRibbon.StatusBar_SystemErrors Then
                MessageBox.Show("System-Fehlerdetails:" & vbNewLine &
                                 vbNewLine &
                                 _App.System.SystemErrors, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

#End Region


#Region "Select Module"


    ''' <summary>
    ''' Aktiviert das gewünschte Modul der NavBar und DevExpress.XtraBars
    ''' </summary>
    ''' <param name="Modul">Modul das aktiviert werden soll</param>
    ''' <returns>Rückmeldung der Aktivierung</returns>
    Public Function Select_Modul(Modul As eModule, Optional Tag As Object = Nothing, Optional HeadingTextAdditional As String = "") As Boolean
        Dim arrphValidatorInfo() As Control
        Dim CustomButton As ComponentFactory.Krypton.Toolkit.ButtonSpecAny = Nothing
        Dim FilterModus As clsBeobachtungenList.eFilterModus = Nothing
        Dim eDataSourceMode As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eDataSourceMode = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eDataSourceMode.Standard
        Dim HelpLink As String = ""
        Dim bLeadingFormFilter As Boolean = True
        Dim bCallReloadData As Boolean = False

        Try
            ' Among these cases only Referenzlistenpflege starts a wait bar, because its branch in
            ' Init_Modul does not start one.
            Select Case Modul
                Case eModule.Stammdaten, eModule.Eingabe, eModule.Gruppe, eModule.BatBase, eModule.BirdBase, eModule.Beobachtungen, eModule.Karte, eModule.Erweiterungen, eModule.ImportÖffentlich

                Case eModule.Referenzlistenpflege
                    ShowWaitBar("Referenzlistenpflege wird geladen... Bitte warten...")

                Case eModule.OrteGebiete

                Case eModule.Regionen

                Case eModule.Korrekturliste

                Case eModule.Kartenexport
                Case eModule.WebTileKarte
                Case eModule.Auswertungen

                Case eModule.Etikettendruck
            End Select

            arrphValidatorInfo = PanelControlModule.Controls.Find("Panel_Modul_" & CInt(Modul).ToString, True)
            ' This early return still runs the Finally block, which closes any wait bar and
            ' refreshes buttons and status bar.
            If arrphValidatorInfo.Length = 0 Then Return False

            ' Assigned only when different, so an already selected page is not set again.
            If NavBarControlEx.SelectedPage <> Modul Then
                NavBarControlEx.SelectedPage = Modul
            End If

            Select Case NavBarControlEx.SelectedPage
                Case eModule.Startseite
                    HeaderText = NavBarControlEx.Get_ModulName(Modul) & HeadingTextAdditional
                Case Else
                    HeaderText = NavBarControlEx.Get_ModulName(Modul) & HeadingTextAdditional
            End Select
            If NavBarControlEx.SelectedPage <> eModule.Startseite Then
                ' Placeholder text while the module loads. The Finally block replaces it.
                HeaderDescription = "Modul wird geladen... Bitte warten..."
            End If

            ' Layout stays suspended while tabs and controls change and is resumed in Finally.
            SuspendLayout()

#Region "Select_ModulTab"

            ' Hilfe is always visible. The seven tabs below follow Get_RibbonTabVisibility for the
            ' target module, and afterwards the module's own tab is selected.
            _MainRibbon(clsMainRibbon.eRibbonTabs.Hilfe) = True

            _MainRibbon(clsMainRibbon.eRibbonTabs.Browser) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Browser, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.Explorer) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Explorer, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.Stammdaten) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Stammdaten, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.OrteUndGebiete) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.OrteUndGebiete, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.Regionen) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Regionen, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.Eingabe) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Eingabe, Modul)
            _MainRibbon(clsMainRibbon.eRibbonTabs.Importe) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Importe, Modul)
            _MainRibbon.Select_ModulTab(NavBarControlEx.SelectedPage)

            Select Case Modul
                Case eHelpContext.Eingabe = _HelpContext = 41
                ' Each module has its own help topic. Modules without a case keep the topic of the
                ' previous module.
                Case eModule.BatBase
                    _HelpContext = eHelpContext.BatBase
                Case eModule.BirdBase
                    _HelpContext = eHelpContext.BirdBase
                Case eModule.Startseite
                    _HelpContext = eHelpContext.Browser
                Case eModule.Eingabe
                    _HelpContext = eHelpContext.Eingabe
                Case eModule.Erweiterungen
                    _HelpContext = eHelpContext.map34uAddIn
                Case eModule.Etikettendruck
                    _HelpContext = eHelpContext.Etikettendruck
                Case eModule.Explorer
                    _HelpContext = eHelpContext.Explorer
                Case eModule.FFHMonitoring
                    _HelpContext = eHelpContext.FFH_Monitoring
                Case eModule.Gruppe
                    _HelpContext = eHelpContext.Gruppen
                Case eModule.Karte
                    _HelpContext = eHelpContext.Eingabe_in_der_Karte
                Case eModule.Beobachtungen
                    ' cAppType is fixed for this form, so the list uses the Profi_Liste topic.
                    Select Case cAppType
                        Case eAppType.Ehrenamt_Artenschutz
                            _HelpContext = eHelpContext.Ehrenamt_Liste
                        Case eAppType.Profi_Artenschutz
                            _HelpContext = eHelpContext.Profi_Liste
                        Case eAppType.Multi_Base_CS
                            _HelpContext = eHelpContext.Profi_Liste
                    End Select
                Case eModule.MonitoringWolf
                    _HelpContext = eHelpContext.Monitoring_Wolf
                Case eModule.Korrekturliste
                    _HelpContext = eHelpContext.Korrekturliste
                Case eModule.OrteGebiete
                    _HelpContext = eHelpContext.Orte
                Case eModule.Referenzlistenpflege
                    _HelpContext = eHelpContext.Referenzlistenpflege
                Case eModule.Stammdaten
                    _HelpContext = eHelpContext.Stammdaten
                Case eModule.WebTileKarte
                    _HelpContext = eHelpContext.WebTileKarte
                Case eModule.Kartenexport
                    _HelpContext = eHelpContext.Kartenexport
            End Select

            ' Import, Export and Hilfe are shown for every module, and PerformLayout then lays out
            ' the ribbon again.
            _MainRibbon(clsMainRibbon.eRibbonTabs.Import) = True
            _MainRibbon(clsMainRibbon.eRibbonTabs.Export) = True
            _MainRibbon(clsMainRibbon.eRibbonTabs.Hilfe) = True
            RibbonControl.PerformLayout()

#End Region

            Select Case Modul
                Case eModule.Startseite
                    ' CreationProperties sets the WebView2 user data folder. It must be assigned
                    ' before the control starts its core, which setting Source triggers, so it
                    ' comes first in the With block. The browser is created once, and later visits
                    ' keep its current page.
                    Dim cwv2p As New Microsoft.Web.WebView2.WinForms.CoreWebView2CreationProperties()
                    cwv2p.UserDataFolder = _App.System.WebView2Folder

                    If _Browser Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Browser = New Microsoft.Web.WebView2.WinForms.WebView2
                        With _Browser
                            .CreationProperties = cwv2p
                            .Dock = DockStyle.Fill
                            ' The local fallback page lies in the executable folder held in
                            ' _App.Version.AppPath.
                            If Optionen.AdminSettings.IsNoBrowserConnection = True Then
                                .Source = New Uri(IO.Path.Combine(_App.Version.AppPath, "NoWebConnection.html"))
                            Else
                                .Source = New Uri(NavBarControlEx.GetBrowserLink(eMenuConstants.Menu_Browser))
                            End If
                        End With
                        arrphValidatorInfo(0).Controls.Add(_Browser)
                    End If

                Case eModule.Explorer
                    ' Created once and added to the panel, then pointed at the user's files with
                    ' the navigation pane shown and subfolders listed.
                    If _Explorer Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Explorer = New Microsoft.WindowsAPICodePack.Controls.WindowsForms.ExplorerBrowser
                        With _Explorer
                            .Dock = DockStyle.Fill
                            .Visible = True
                        End With
                        arrphValidatorInfo(0).Controls.Add(_Explorer)
                        _Explorer.NavigationOptions.PaneVisibility.Navigation = Microsoft.WindowsAPICodePack.Controls.PaneVisibilityState.Show
                        _Explorer.Navigate(Microsoft.WindowsAPICodePack.Shell.KnownFolders.UsersFiles)
                        _Explorer.ContentOptions.NoSubfolders = False
                        _Explorer.Refresh()
                    End If

                Case eModule.Eingabe
                    ' Every visit shows the wait bar, and Finally closes it. A revisit only
                    ' rebinds after a database switch. The data reload comes from the navigation
                    ' event or the menu entry.
                    ShowWaitBar("Eingabe wird geladen... Bitte warten...")
                    If _Eingabe Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Eingabe = New ctlEingabe
                        arrphValidatorInfo(0).Controls.Add(_Eingabe)
                        With _Eingabe
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .Navigate(eNavigation.GoTo_Position, Optionen.ViewSettings.IsExcludeAddInData)
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                        End With
                    Else
                        If _Eingabe.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                            _Eingabe.Application = _App
                        End If
                    End If

                Case eModule.Gruppe
                    ShowWaitBar("Gruppe wird geladen... Bitte warten...")
                    If _Gruppe Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Gruppe = New ctlGruppe
                        arrphValidatorInfo(0).Controls.Add(_Gruppe)
                        With _Gruppe
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                            .Navigate(eNavigation.GoTo_Position, Optionen.ViewSettings.IsExcludeAddInData)
                        End With
                    Else
                        ' A revisit rebinds if needed and always refreshes the group data.
                        With _Gruppe
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                            End If
                            .RefreshData(False)
                        End With
                    End If

                Case eModule.Karte
                    ShowWaitBar("Karte wird geladen... Bitte warten...")
                    If _Karte Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        ' The map gets _App through its constructor. It is configured and drawn
                        ' once before it is added to its panel.
                        _Karte = New OverViewMap(_App)
                        With _Karte
                            .Dock = DockStyle.Fill
                            .IsShowContextMenu = True
                            .AllowUserMaps = True
                            .AllowUserSelectBox = False
                            .IsShowInfos = True
                            ' The map grid follows the application setting at the time the map is
                            ' created.
                            .IsShowRaster = Optionen.AppSettings.IsShowTK25Gitter
                            .IsShowProgressBar = True

                            Dim bLoadRecords As Boolean = False
                            .MaxLayers = 20

                            If Optionen.MapViewSettings.MapType = 0 Then
                                HelpLink = GetSetting(cAppTitle, "Settings", "LastLoadedUserMaps", "")
                            End If
                            .RefreshMap(True)

                        End With
                        ' The menu for the find-spot colour is added only when the map is first
                        ' created.
                        AddMenuFundpunktfarbe()
                        arrphValidatorInfo(0).Controls.Add(_Karte)
                    Else
                        With _Karte
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                            End If
                        End With
                    End If

                    Select Case _App.Version.AppType
                        Case eAppType.Ehrenamt_Artenschutz

                        Case Else

                    End Select

                    ' The list's "Ausgewählte in der Übersichtskarte zeichnen" (_Liste_ShowInOverViewMap) draws its selected rows.
                    If _DrawOnlyMarkierte Then
                        ' The flag is cleared before drawing, so the selected rows are drawn once
                        ' per request.
                        _DrawOnlyMarkierte = False
                        ShowFundPunkte("Beobachtungen", eModule.Fundortkarte, eDataSourceMode.AktuelleListe)
                    End If

                Case eModule.WebTileKarte
                    ' Delegated to Init_Modul with CloseWait False, so the Finally block closes
                    ' the bar.
                    Init_Modul(eModule.WebTileKarte, False, True)

                Case eModule.BatBase
                    ShowWaitBar("BatBase wird geladen... Bitte warten...")
                    If _BatBase Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        ' The initializer sets Application and Dock before the control is added to
                        ' the panel.
                        _BatBase = New ctlBatBase With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_BatBase)
                    Else
                        ' A reused control gets _App again on every visit, and RefreshForm(True)
                        ' runs each time.
                        _BatBase.Application = _App
                    End If
                    _BatBase.RefreshForm(True)

                Case eModule.BirdBase
                    ShowWaitBar("BirdBase wird geladen... Bitte warten...")
                    If _BirdBase Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _BirdBase = New ctlBirdBase With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_BirdBase)
                    Else
                        _BirdBase.Application = _App
                    End If
                    _BirdBase.RefreshForm(True)

                Case eModule.OrteGebiete
                    ShowWaitBar("Orte und Gebiete werden geladen... Bitte warten...")
                    If _OrteUndGebiete Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _OrteUndGebiete = New ctlOrteUndGebiete With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_OrteUndGebiete)
                        _OrteUndGebiete.RefreshList()
                    ElseIf _OrteUndGebiete.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _OrteUndGebiete.Application = _App
                        _OrteUndGebiete.RefreshList()
                    End If

                    ' A pending LoadBundeslandObjects request reloads the list or the tree,
                    ' whichever is on display. The request is then removed, so it runs only once.
                    If _App.ContainsRefreshItem(clsApplication.eRefreshItems.LoadBundeslandObjects) Then
                        Select Case _OrteUndGebiete.DisplayType
                            Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eOrteDisplayType.List
                                _OrteUndGebiete.RefreshList()
                            Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eOrteDisplayType.Treelist
                                _OrteUndGebiete.RefreshTreeList()
                        End Select
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.LoadBundeslandObjects)
                    End If

                Case eModule.Dateimanager
                    If _FileManager Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _FileManager = New FileManager With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_FileManager)
                    Else
                        _FileManager.Application = _App
                    End If
                    ' Refreshed on every visit, after any rebinding.
                    _FileManager.RefreshData(False)

                Case eModule.Regionen
                    If _Regionen Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Regionen = New ctlRegionen With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_Regionen)
                    Else
                        _Regionen.Application = _App
                    End If
                    _Regionen.RefreshData(False)

                Case eModule.Briefe
                    If _Briefe Is Nothing Then
                        ShowWaitBar("Briefe werden geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _Briefe = New Briefe_List
                        With _Briefe
                            .Application = _App
                            .RegistryType = "Liste"
                            .Dock = DockStyle.Fill
                            .MaxItems = 10000
                            .WhereClause = ""
                            .RefreshData(False)
                        End With
                        arrphValidatorInfo(0).Controls.Add(_Briefe)
                    Else
                        With _Briefe
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                                .RefreshData(False)
                            End If
                        End With
                    End If

                Case eModule.Importe
                    If _Importe Is Nothing Then
                        ShowWaitBar("Importe werden geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _Importe = New Importe_List
                        With _Importe
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .MaxItems = 10000
                            .WhereClause = ""
                            .RefreshData(False)
                        End With
                        ' A fresh load already covers a pending import refresh, so that request is
                        ' dropped and the list does not load twice.
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Import_Refresh)
                        arrphValidatorInfo(0).Controls.Add(_Importe)
                    Else
                        With _Importe
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                                .RefreshData(False)
                                _App.RemoveRefreshItem(clsApplication.eRefreshItems.Import_Refresh)
                            End If
                        End With
                    End If

                    ' Otherwise a pending import refresh reloads the list with True and is then
                    ' removed.
                    If _App.ContainsRefreshItem(clsApplication.eRefreshItems.Import_Refresh) Then
                        _Importe.RefreshData(True)
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Import_Refresh)
                    End If

                Case eModule.ImportÖffentlich
                    If _ImportBirdBase Is Nothing Then
                        ShowWaitBar("Import-Modul wird geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _ImportBirdBase = New ctlImportBirdBase
                        With _ImportBirdBase
                            .Application = _App
                            .Dock = DockStyle.Fill
                        End With
                        arrphValidatorInfo(0).Controls.Add(_ImportBirdBase)
                    Else
                        With _ImportBirdBase
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                            End If
                        End With
                    End If

                Case eModule.MonitoringWolf
                    If _MonitoringWolf Is Nothing Then
                        ShowWaitBar("Monitoring Wolf wird geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _MonitoringWolf = New ctlMonitoring
                        With _MonitoringWolf
                            .Application = _App
                            .Dock = DockStyle.Fill
                            ' Navigate receives the wolf add-in type. ID_AddIn is set again when
                            ' the control is rebound to a new database.
                            .Navigate(eNavigation.GoTo_Position, eAddInType.Monitoring_Wolf)
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                            .ID_AddIn = eAddInType.Monitoring_Wolf
                        End With
                        arrphValidatorInfo(0).Controls.Add(_MonitoringWolf)
                    Else
                        With _MonitoringWolf
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                                .ID_AddIn = eAddInType.Monitoring_Wolf
                            End If
                            .RefreshData(False)
                        End With
                    End If

                Case eModule.Fischkataster
                    If _Fischkataster Is Nothing Then
                        ShowWaitBar("Fischkataster wird geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _Fischkataster = New ctlFischkataster
                        With _Fischkataster
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .Navigate(eNavigation.GoTo_Position)
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                        End With
                        arrphValidatorInfo(0).Controls.Add(_Fischkataster)
                    Else
                        With _Fischkataster
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                            End If
                            .RefreshData(False)
                        End With
                    End If
                    ' The header becomes the enum description of the fish add-in, replacing the
                    ' module name set above.
                    Me.HeaderText = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(eAddInType.Fischkataster)

                Case eModule.Korrekturliste
                    If _KorrekturElemente Is Nothing Then
                        ShowWaitBar("Korrekturliste wird geladen... Bitte warten...")
                        arrphValidatorInfo(0).Controls.Clear()
                        _KorrekturElemente = New KorrekturElemente_List
                        With _KorrekturElemente
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .FillGrid(True)
                        End With
                        arrphValidatorInfo(0).Controls.Add(_KorrekturElemente)
                    Else
                        With _KorrekturElemente
                            If .Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                                .Application = _App
                            End If
                            .FillGrid(True)
                        End With
                    End If

                Case eModule.Stammdaten
                    If _Stammdaten Is Nothing Then
                        arrphValidatorInfo(0).Controls.Clear()
                        _Stammdaten = New ctlMasterData With {.Application = _App, .Dock = DockStyle.Fill}
                        arrphValidatorInfo(0).Controls.Add(_Stammdaten)
                        ' A new master-data control opens on species names. A database switch
                        ' refreshes its grid.
                        _Stammdaten.ShowMasterData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Artnamen)
                    ElseIf _Stammdaten.Application.Database.DataBasePath <> _App.Database.DataBasePath Then
                        _Stammdaten.Application = _App
                        _Stammdaten.RefreshGrid(True, False)
                    End If

                Case eModule.Erweiterungen
                    Init_Modul(eModule.Erweiterungen, False, True)

                Case eModule.Etikettendruck
                    Init_Modul(eModule.Etikettendruck, False, True)

                Case eModule.Auswertungen
                    Init_Modul(eModule.Auswertungen, False, True)

                Case eModule.Kartenexport
                    Init_Modul(eModule.Kartenexport, False, True)

                Case eModule.Referenzlistenpflege
                    Init_Modul(eModule.Referenzlistenpflege, False, True)

                Case eModule.FFHMonitoring
                    If _FFHMonitoring IsNot Nothing Then bLeadingFormFilter = False
                    Init_Modul(eModule.FFHMonitoring, False, True)

                Case eModule.Beobachtungen
                    Init_Modul(eModule.Beobachtungen, False, True)

                Case eModule.DiesesProgramm
                    Init_Modul(eModule.DiesesProgramm, False, False)
            End Select

            'Durchlaufe alle Panels
            For i As Integer = 0 To PanelControlModule.Controls.Count - 1
                'Wenn Control ein Panel ist
                If TypeOf PanelControlModule.Controls(i) Is PanelControl Then
                    ' Only PanelControl children are toggled: the panel named for this module is
                    ' shown and every other panel is hidden.
                    If PanelControlModule.Controls(i).Name = "Panel_Modul_" & CInt(Modul).ToString Then
                        PanelControlModule.Controls(i).Visible = True
                    Else
                        PanelControlModule.Controls(i).Visible = False
                    End If
                End If
            Next

            Select Case Modul
                Case eModule.Beobachtungen
                    ' The list and add-in controls refresh their design after their panel has been
                    ' made visible.
                    _Liste.RefreshDesign()
                Case eModule.Erweiterungen
                    _Zusatzmodule.RefreshDesign()
                Case eModule.WebTileKarte
                    If bCallReloadData Then
                        _WebTileKarte.ZoomToProviderExtent()
                        _WebTileKarte.RefreshMap(True, False, False)
                    End If
            End Select
            Return True

        Catch ex As Exception
            ' The error is reported and the function returns False, and Finally still runs.
            ShowErrorMessage(ex)
            Return False

        Finally
            ' Statusmeldungen überschreiben und wieder die Anzahl der Liste in der Statusleiste anzeigen
            Select Case NavBarControlEx.SelectedPage
                ' The start page shows the database name, with its instance unless the admin
                ' settings hide the server name, and the Ehrenamt type shows nothing. The list
                ' shows its hit text, and every other page shows nothing.
                Case eModule.Startseite
                    Select Case cAppType
                        Case eAppType.Ehrenamt_Artenschutz
                            HeaderDescription = ""
                        Case Else
                            If _App.Optionen.AdminSettings.IsNoShowServerName = True Then
                                HeaderDescription = _App.Database.DataBaseName
                            Else
                                HeaderDescription = _App.Database.DataBaseNameWithInstance
                            End If
                    End Select
                Case eModule.Beobachtungen
                    If _Liste IsNot Nothing Then
                        HeaderDescription = _Liste.TrefferText
                    End If
                Case Else
                    HeaderDescription = ""
            End Select

            Cursor.Current = Cursors.Default
            ResumeLayout()
            ' Logged under cRegistryName before buttons and status bar are refreshed.
            _App?.AddApplicationLog(cRegistryName, "Select_Modul", "Do: RefreshButtons", "Finally")
            RefreshButtons()
            RefreshStatusBar()
            ' Closes whatever wait bar Select_Modul or Init_Modul started.
            CloseWaitBar()
            Cursor.Current = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Überschrift der CallBackPage setzen 
    ''' </summary>
    Private Property HeaderDescription As String
        Get
            ' Reads and writes the caption of the first custom header button of the module group.
            Return CType(layoutControlGroupModule.CustomHeaderButtons(0), GroupBoxButton).Caption
        End Get
        Set(ByVal value As String)
            With CType(layoutControlGroupModule.CustomHeaderButtons(0), GroupBoxButton)
                .Caption = value
                .Enabled = True
                ' The setter also enables the button and hides it while the caption is empty.
                .Visible = IIf(value <> "", True, False)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Überschrift der CallBackPage setzen 
    ''' </summary>
    Private Property HeaderText As String
        Get
            ' The title text of the module group.
            Return layoutControlGroupModule.Text
        End Get
        Set(ByVal value As String)
            layoutControlGroupModule.Text = value
        End Set
    End Property

#End Region

#Region "Inits"

    Private Sub Create_ModulPanels()
        ''Für jedes Modul wird ein Panel erzeugt und in PanelControlModule hinzugefügt
        For Each iModul As Integer In System.Enum.GetValues(GetType(eModule)).Cast(Of eModule)().Distinct()
            ''Neues Panel-Objekt wird erzeugt
            Dim objActualPanel As New PanelControl
            With objActualPanel
                ' Distinct drops enum names that share a value, so each number gets exactly one
                ' panel. The name is built the same way Select_Modul and Init_Modul look it up.
                ' Panels start hidden until Select_Modul shows one.
                .Name = "Panel_Modul_" & iModul
                .Dock = DockStyle.Fill
                .Visible = False
                .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
            End With

            PanelControlModule.Controls.Add(objActualPanel)
        Next
    End Sub

    ''' <summary>
    ''' Starts an indicator with the given caption over PanelControlModule. The selector is the
    ''' constant Ring, so the ring branch is the one taken. Any exception is ignored, so a failing
    ''' indicator does not interrupt loading.
    ''' </summary>
    Private Sub ShowWaitBar(sText As String)
        Try
            Select Case WaitingAnimatorType.Ring
                Case WaitingAnimatorType.Line
                    transition2.RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.TopCenter
                    transitionManager.StartWaitingIndicator(PanelControlModule, New LineWaitingIndicatorProperties() With {.ContentAlignment = ContentAlignment.TopCenter, .Caption = sText, .Description = ""})
                Case WaitingAnimatorType.Ring
                    transition2.RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.MiddleCenter
                    transitionManager.StartWaitingIndicator(PanelControlModule, New RingWaitingIndicatorProperties() With {.ContentAlignment = ContentAlignment.MiddleCenter, .Caption = sText, .Description = ""})
                Case WaitingAnimatorType.Ellipse
                    transition2.RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.MiddleCenter
                    transitionManager.StartWaitingIndicator(PanelControlModule, New WaitingIndicatorProperties() With {.Caption = sText, .Description = ""})
                Case Else
                    transition2.RingWaitingIndicatorProperties.ContentAlignment = ContentAlignment.MiddleCenter
                    transitionManager.StartWaitingIndicator(PanelControlModule, New WaitingIndicatorProperties() With {.Caption = sText, .Description = ""})
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops the indicator and ignores errors. Finally clears the taskbar progress of the main
    ''' window and ends the WaitBar busy entry, even when stopping failed or no indicator was
    ''' running.
    ''' </summary>
    Private Sub CloseWaitBar()
        Try
            transitionManager?.StopWaitingIndicator()
        Catch ex As Exception
        Finally
            TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress, _App.System.MainWindow.Handle)
            _App.BusyEnd("WaitBar")
        End Try
    End Sub

    ''' <summary>
    ''' Closes and disposes an open progress window. The busy state and taskbar progress are reset
    ''' even when no window is open.
    ''' </summary>
    Private Sub CloseProgressBar()
        If _ProgressBar IsNot Nothing Then
            _ProgressBar.CloseProgress()
            _ProgressBar?.Dispose()
            _ProgressBar = Nothing
        End If
        _App.BusyEnd("ProgressBar")
        TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress, _App.System.MainWindow.Handle)
    End Sub

#End Region

    Private Sub NavBarControlEx_NavigateURL(sURL As String) Handles NavBarControlEx.NavigateURL
        Browser_Navigate(sURL)
    End Sub

    Private Sub Browser_Navigate(ByVal URL As String)
        Select_Modul(eModule.Startseite)

        If Not _Browser Is Nothing Then
            If URL.Trim.ToLower.StartsWith("https://") = True Then
                _Browser.Source = New Uri(URL)
            ElseIf URL.Trim.ToLower.StartsWith("http://") = True Then
                _Browser.Source = New Uri(URL)
            Else
                URL = "https://" & URL
                _Browser.Source = New Uri(URL)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the navigation bar's status text on to RefreshStatusBar, which uses it on the start
    ''' page or in Auswertungen.
    ''' </summary>
    Private Sub NavBarControlEx_RefreshStatusBar(sStatusText As String) Handles NavBarControlEx.RefreshStatusBar
        RefreshStatusBar(sStatusText)
    End Sub

End Class
