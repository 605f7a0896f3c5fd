Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO

#Region " Namespaces "

Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.BatBase
Imports NORNERIO.MultiBaseCS.Forms.BirdBase
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.Components.Forms
Imports NORNERIO.Standard.KryptonEx
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.Components.Imaging
Imports ComponentFactory.Krypton.Toolkit

Imports System.ComponentModel
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.WindowsAPICodePack.Controls.WindowsForms
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Data.SqlClient

Imports DevExpress.Utils.Animation
Imports DevExpress.XtraSplashScreen

#End Region

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Variablen/Objekte "

#Region " Globale Variablen "

    ' Splashscreen
    Private _Splash As frmSplash

    ' KryptonPanels
    Private _Panels As Dictionary(Of KryptonPanel, String)

    ' EPSG-Liste im RubbonGroupComboBox
    Private _EPSGCombos As Dictionary(Of Object, ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox)

    ''' <summary>
    ''' Keyed by String, so each key holds at most one control: Dictionary.Add throws on a duplicate
    ''' key, while the indexer silently replaces the earlier entry.
    ''' </summary>
    Private _Controls As Dictionary(Of String, System.Windows.Forms.Control)

    ' Dient zur Auswahl der Module
    Public WithEvents _ContextMenuModulauswahl As ContextMenuStrip
    ''' <summary>
    ''' Like the module menu above, this field is WithEvents, so assigning a new ContextMenuStrip
    ''' moves any Handles-bound handlers from the old instance to the new one, and setting it to
    ''' Nothing detaches them.
    ''' </summary>
    Public WithEvents _ContextMenuBundeslandauswahl As ContextMenuStrip
    ''' <summary>
    ''' Being Public, the menu can be replaced from outside the form, and the WithEvents rewiring
    ''' applies to that new instance as well.
    ''' </summary>
    Public WithEvents _ContextMenuListeDetailModus As ContextMenuStrip
    Public WithEvents _ContextMenuGISWMSServices As ContextMenuStrip

#End Region

#Region " Klassen deklarieren "

    ' ProgressBar
    Public WithEvents _ProgressBarEx As ctlProgress

    ' Timer
    Public WithEvents _Timer_Connect_Database As System.Windows.Forms.Timer
    ''' <summary>
    ''' These are Windows Forms timers, so Tick runs on the UI thread through the message loop. A
    ''' handler can touch controls directly, but a long handler blocks the form and delays the other
    ''' timers' ticks.
    ''' </summary>
    Public WithEvents _Timer_Start As System.Windows.Forms.Timer
    ''' <summary>
    ''' The wait loops in CheckAndCreateStandardDataBase call DoEvents, so an enabled timer here can
    ''' tick in the middle of that method.
    ''' </summary>
    Public WithEvents _Timer_Background As System.Windows.Forms.Timer
    Public WithEvents _Timer_TaskDialog As System.Windows.Forms.Timer
    Public WithEvents _Timer_Description As System.Windows.Forms.Timer

    ' Comboboxen
    Private WithEvents _Combo_Browser_URL As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    ''' <summary>
    ''' Each combo box is WithEvents, so its events can be bound with Handles clauses in any part of
    ''' this partial class without AddHandler.
    ''' </summary>
    Private WithEvents _Combo_Liste_MaxList As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Orte_MaxOrte As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Auswertungen_ChartSeries As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Orte_Ortstypen As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Orte_Geometrietypen As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_GIS_EPSG As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Importe_Importtypen As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Importe_Jahre As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    Private WithEvents _Combo_Stammdaten_MaxList As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox
    ''' <summary>
    ''' Unlike the combo boxes, this field is not WithEvents, so no Handles clause can name it. Its
    ''' events need AddHandler, and assigning a new object does not carry handlers over.
    ''' </summary>
    Private _Button_Modul_Function As ComponentFactory.Krypton.Toolkit.ButtonSpecAny

    'Hilfe zu Stammdaten
    Private _Stammdatenauswahl As eMasterData

    Private _EditOrt As frmEditOrt

#End Region

#Region " Konstanten "

    ''' <summary>
    ''' Lookups by these constants compare the string values, not the names. Two values differ from
    ''' their names: cStatusBar_Connection is "StatusBar_DB_Connection" and cStatusBar_Server_Time
    ''' is "StatusBar_ServerTime".
    ''' </summary>
    Private Const cStatusBar_StatusImage As String = "StatusBar_StatusImage"
    Private Const cStatusBar_BrowserStatus As String = "StatusBar_BrowserStatus"
    Private Const cStatusBar_DBMS As String = "StatusBar_DBMS"
    Private Const cStatusBar_RowNums_Bundesland As String = "StatusBar_RowNums_Bundesland"
    Private Const cStatusBar_Connection As String = "StatusBar_DB_Connection"
    Private Const cStatusBar_Server_Time As String = "StatusBar_ServerTime"
    Private Const cStatusBar_UserGroup As String = "StatusBar_UserGroup"
    Private Const cStatusBar_FilterMode As String = "StatusBar_FilterMode"
    Private Const cStatusBar_EditionVersion As String = "StatusBar_EditionVersion"
    Private Const cStatusBar_LicenseImage As String = "StatusBar_LicenseImage"
    Private Const cStatusBar_SystemErrors As String = "StatusBar_SystemErrors"

#End Region

#Region " Properties "

    ''' <summary>
    ''' Until assigned, this holds the enum's zero value, FormWindowState.Normal.
    ''' </summary>
    Private _WindowState As FormWindowState

    ''' <summary>
    ''' Starts at 0 until assigned, as do the other Integer limits and counts below.
    ''' </summary>
    Private _Max_Count_Orte As Integer

    ' Liste
    Private _Max_Count_Liste As Integer

    ' Stammdaten
    Private _Max_Count_Stammdaten As Integer

    ' Anzahl der Reihen im Chart
    Private _ChartSerie As Integer

    ' Suchparameter für Kartenbuch
    Private _RefreshFundpunkte As Boolean
    ''' <summary>
    ''' The Boolean flags in these regions start as False until code sets them.
    ''' </summary>
    Private _DrawOnlyMarkierte As Boolean
    ' Zugriff auf Kartenmodule in MultiMapCS
    Private _UserMaps As String

    ' Die Kategorie wird benötigt, um zu erkennen ob Tiere, Pflanzen oder Orte angezeigt werden sollen.
    Private _KategorieArtensucheReferenzPflege As eKategorie

    ''' <summary>
    ''' A String field starts as Nothing, not "". VB's = operator treats Nothing and "" as equal,
    ''' but instance calls such as Trim on the field would throw until it is assigned.
    ''' </summary>
    Private _BackCommand As String

    Private _ConnectionDataBase As String

    Private _NoQueryEndApplication As Boolean

    Private _DisableRefreshStatusbar As Boolean

    Private _NoIsBusyInfo As Boolean

#End Region

#Region " Klassenvariablen Kartenbuch "

    ' EigenschaftenProgressBar
    Private _ProgressBar_CancelClick_Message As String
    Private _ProgressBar_IsCancelClicked As Boolean

#End Region

#Region " Klassenvariablen Testlauf "

    ' Control: Testlauf
    Private _StarteTestlauf As Boolean
    Private _NewProgress As Boolean

#End Region

#End Region

    ''' <summary>
    ''' Friend makes these controls reachable from the whole assembly, not just this form. Being
    ''' WithEvents, each can be bound with Handles, and reassigning one moves its handlers to the
    ''' new control.
    ''' </summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents Header_Modul As ComponentFactory.Krypton.Toolkit.KryptonHeader
    Friend WithEvents Panel_Main As ComponentFactory.Krypton.Toolkit.KryptonPanel
    Friend WithEvents SplitContainer_Navigation As ComponentFactory.Krypton.Toolkit.KryptonSplitContainer
    Friend WithEvents Panel_Module As ComponentFactory.Krypton.Toolkit.KryptonPanel
    Friend WithEvents Tab_Browser As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Eingabe As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Liste As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_BatBase As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Karte As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_OrteUndGebiete As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Stammdaten As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents imlModulauswahl As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Private, unlike the surrounding Friend controls, so only code inside frmMain's own partial
    ''' files can reach this bar.
    ''' </summary>
    Private WithEvents _ShortcutBar As DevEx.NavBar
    Friend WithEvents Tab_Gruppenansicht As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Erweiterungen As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_MonitoringWolf As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_FFHMonitoring As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Explorer As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Auswertung As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Etikettendruck As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Export As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Import As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Extras As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_BirdBase As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Referenzpflege As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_WebTileKarte As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Hilfe As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Regionen As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_FileManager As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Briefe As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Importe As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_KorrekturInformationen As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_ExportMap As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_KorrekturElemente As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab
    Friend WithEvents Tab_Fischkataster As ComponentFactory.Krypton.Ribbon.KryptonRibbonTab

End Class
