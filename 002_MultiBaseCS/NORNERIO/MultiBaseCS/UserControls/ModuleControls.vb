Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' A module of the main window. The modules' own content comes with their issues; until then each
    ''' shows its name and keeps what the window sets on it.
    ''' </summary>
    Public MustInherit Class ctlModul
        Inherits UserControl
        Public Property Application As clsApplication

        Protected Sub New(ModulName As String)
            Name = [GetType]().Name
            Controls.Add(New Label With {.Text = ModulName, .Name = "ModulName", .AutoSize = True, .Location = New Point(12, 12),
                                         .Font = New Font(SystemFonts.DefaultFont.FontFamily, 14)})
        End Sub
    End Class

    ''' <summary>A module that lists rows.</summary>
    Public MustInherit Class ctlListModul
        Inherits ctlModul
        Public Property MaxItems As Integer
        Public Property WhereClause As String = ""
        Public Property NumRows As Integer
        Public Property NumSelected As Integer
        Protected Sub New(ModulName As String)
            MyBase.New(ModulName)
        End Sub
        Public Sub RefreshData(ShowWait As Boolean)
        End Sub
    End Class

    Public Class ctlListe
        Inherits ctlModul
        Public Property CanShowFilterBar As Boolean
        Public Property MaxListCount As Integer
        Public Property FilterText As String = ""
        Public Property NoFalse As Boolean
        Public Property NoIntern As Boolean
        Public Property OnlyProtected As Boolean
        Public Property DisableUserSQL As Boolean
        Public Property MustReload As Boolean
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        Public Property FilterDescription As String = ""
        Public Property WhereClause As String = ""
        Public Property LastServerResponseTime As Double
        Public Property TrefferText As String = ""
        Public Sub New()
            MyBase.New("Liste")
        End Sub
        Public Sub RefreshList(Reload As Boolean, MaxCount As Integer, ShowWait As Boolean)
        End Sub
        ''' <summary>The observations the filter lets through, and those the user selected.</summary>
        Public Property FilterItems As New List(Of clsBeobachtungData)
        Public Property SelectedListItems As New List(Of clsBeobachtungData)
        Public ReadOnly Property FilterItems_List As List(Of String)
            Get
                Return FilterItems.Select(Function(i) i.GUID_Daten).ToList()
            End Get
        End Property
        Public Sub SetFilter(Modus As clsBeobachtungenList.eFilterModus, FilterText As String, Optional NoMessage As Boolean = False)
            Me.FilterText = FilterText
        End Sub
        Public Sub RefreshDesign()
        End Sub
    End Class

    Public Class ctlZusatzmodule
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Sub New()
            MyBase.New("Erweiterungen")
        End Sub
        Public Sub RefreshEnabled()
        End Sub
        Public Sub Navigate(Navigation As clsEnums.eNavigation)
        End Sub
        Public Sub RefreshList(Reload As Boolean)
        End Sub
        Public Sub RefreshDesign()
        End Sub
    End Class

    Public Class ctlFFHMonitoring
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Sub New()
            MyBase.New("FFH-Monitoring")
        End Sub
        Public Sub RefreshCombos()
        End Sub
        Public Sub RefreshControl(Reload As Boolean)
        End Sub
    End Class

    Public Class ctlReferenzEditor
        Inherits ctlModul
        Public Enum eDisplayType
            Manipulate_Values = 0
            HistorieReferenzliste = 1
        End Enum
        Public Property MustCheckDataBaseStructure As Boolean
        Public Property DisplayType As eDisplayType
        Public Property ReferenzEditor As clsReferenzEditor
        Public Property ID_UF As Integer
        Public Property ID_Biotop As Integer
        Public Property Table As Tables.clsTable
        Public Property ID_Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender
        Public Property Kategorie As clsEnums.eKategorie
        Public Sub New(Application As clsApplication)
            MyBase.New("Referenzlistenpflege")
            Me.Application = Application
            ReferenzEditor = New clsReferenzEditor(Application)
        End Sub
        Public Sub SearchArt(Kategorie As clsEnums.eKategorie)
            Me.Kategorie = Kategorie
        End Sub
        Public Sub CheckDataBaseStructure()
        End Sub
        Public Sub Init()
        End Sub
        Public Sub DoCheckForSync()
        End Sub
        Public Sub RefreshGrid(Reload As Boolean, KeepPosition As Boolean)
        End Sub
    End Class

    Public Class ctlAnalysis
        Inherits ctlModul
        Public Sub New()
            MyBase.New("Auswertung")
        End Sub
        Public Property CountSeries As Integer
        Public Sub RefreshStatusBarEx()
        End Sub
    End Class

    Public Class ctlExportMap
        Inherits ctlModul
        Public Sub New(Application As clsApplication)
            MyBase.New("Kartenexport")
            Me.Application = Application
        End Sub
    End Class

    Public Class ctlEtiketten
        Inherits ctlModul
        Public Sub New()
            MyBase.New("Etikettendruck")
        End Sub
        Public Sub InitControl()
        End Sub
        Public Sub RefreshGrid()
        End Sub
    End Class

    Public Class GMapMap
        Inherits ctlModul
        Public Property ToolBarVisible As Boolean
        Public Property IdentifyLayerKey As String = ""
        Public Sub New()
            MyBase.New("WebTile-Karte")
        End Sub
        Public Sub ZoomToLayer(LayerKey As String)
        End Sub
        Public Sub ShowTable(LayerKey As String)
        End Sub
        Public Sub RefreshWMSServices()
        End Sub
        Public Sub RefreshWMTSProvider()
        End Sub
        Public Sub ZoomToProviderExtent()
        End Sub
        Public Sub RefreshMap(Reload As Boolean, ZoomToExtent As Boolean, ShowWait As Boolean)
        End Sub
    End Class

    Public Class ctlEingabe
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Property DescriptionText As String = ""
        Public Sub New()
            MyBase.New("Eingabe")
        End Sub
        Public Sub Navigate(Navigation As clsEnums.eNavigation, IsExcludeAddInData As Boolean)
        End Sub
        Public Sub ReloadData(Reload As Boolean)
        End Sub
        Public Sub Daten_Details_RefreshButtons()
        End Sub
        Public Property GUID_Daten As String = ""
        Public Property ID_Daten As Integer
        Public Property Beobachtung_IsNew As Boolean
        Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As clsEnums.eToleranz, Genauigkeit As Integer)
        End Sub
        Public Sub RefreshMap()
        End Sub
        Public Sub RefreshDesign()
        End Sub
        Public Sub RefreshDataFundpunkt(X As Double, Y As Double)
        End Sub
        Public Sub RefreshData(Reload As Boolean)
        End Sub
        Public Sub RefreshCombo_Arten()
        End Sub
        Public Sub ReLoadCombos()
        End Sub
    End Class

    Public Class ctlGruppe
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Sub New()
            MyBase.New("Gruppenansicht")
        End Sub
        Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As clsEnums.eToleranz, Genauigkeit As Integer)
        End Sub
        Public Sub RefreshDesign()
        End Sub
        Public Sub Navigate(Navigation As clsEnums.eNavigation, IsExcludeAddInData As Boolean)
        End Sub
        Public Sub RefreshData(Reload As Boolean)
        End Sub
    End Class

    Public Class OverViewMap
        Inherits ctlModul
        Public Property IsShowContextMenu As Boolean
        Public Property AllowUserMaps As Boolean
        Public Property AllowUserSelectBox As Boolean
        Public Property IsShowInfos As Boolean
        Public Property IsShowRaster As Boolean
        Public Property IsShowProgressBar As Boolean
        Public Property MaxLayers As Integer
        Public Sub New(Application As clsApplication)
            MyBase.New("Karte")
            Me.Application = Application
        End Sub
        Public Sub RefreshMap(Reload As Boolean)
        End Sub
    End Class

    Public Class ctlBatBase
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Sub New()
            MyBase.New("BatBase")
        End Sub
        Public Property Ringnummer As String = ""
        Public Sub RefreshForm(Reload As Boolean)
        End Sub
    End Class

    Public Class ctlBirdBase
        Inherits ctlModul
        Public Property NumRows As Integer
        Public Property NumSelected As Integer
        Public Sub New()
            MyBase.New("BirdBase")
        End Sub
        ''' <summary>Finds an entry by its text; the entries come with the BirdBase issue, so none is found yet.</summary>
        Public Function SearchItem(Text As String) As Boolean
            Return False
        End Function
    End Class

    Public Class Briefe_List
        Inherits ctlListModul
        Public Property RegistryType As String = ""
        Public Sub New()
            MyBase.New("Briefe")
        End Sub
    End Class

    Public Class Importe_List
        Inherits ctlListModul
        Public Sub New()
            MyBase.New("Importe")
        End Sub
        Public Property List_Filter_Jahr As Integer
        Public Property List_Filter_ID_Importtyp As Integer
    End Class

    Public Class ctlImportBirdBase
        Inherits ctlModul
        Public Property NumRows As Integer
        Public Property NumSelectedRows As Integer
        Public Sub New()
            MyBase.New("Import Bewegungsdaten")
        End Sub
        ''' <summary>True while an import runs.</summary>
        Public Property IsDoWork As Boolean
    End Class

    Public Class ctlMonitoring
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Property ID_AddIn As clsEnums.eAddInType
        Public Sub New()
            MyBase.New("Monitoring Wolf")
        End Sub
        Public Sub Navigate(Navigation As clsEnums.eNavigation, AddIn As clsEnums.eAddInType)
        End Sub
        Public Sub RefreshData(Reload As Boolean)
        End Sub
    End Class

    Public Class ctlFischkataster
        Inherits ctlModul
        Public Property IsWriteProtected As Boolean
        Public Sub New()
            MyBase.New("Fischkataster")
        End Sub
        Public Sub Navigate(Navigation As clsEnums.eNavigation)
        End Sub
        Public Sub RefreshData(Reload As Boolean)
        End Sub
    End Class

    Public Class KorrekturElemente_List
        Inherits ctlModul
        Public Property NumRows As Integer
        Public Property NumSelected As Integer
        Public Sub New()
            MyBase.New("Korrekturliste")
        End Sub
        Public Sub FillGrid(Reload As Boolean)
        End Sub
    End Class

    Public Class ctlOrteUndGebiete
        Inherits ctlModul
        Public Property List_NumFilteredRows As Integer
        Public Property List_NumSelected As Integer
        Public Property LastServerResponseTime As Double
        Public Property DisplayType As clsEnums.eOrteDisplayType
        Public Property List_Filter_ID_Ortstyp As Integer
        Public Property List_Filter_ID_Geometrietyp As Integer
        Public Property MaxListCount As Integer
        Public Sub RefreshList(Reload As Boolean)
        End Sub
        Public Sub New()
            MyBase.New("Orte und Gebiete")
        End Sub
        Public Sub RefreshList()
        End Sub
        Public Sub RefreshTreeList()
        End Sub
    End Class

    Public Class ctlRegionen
        Inherits ctlModul
        Public Property List_NumFilteredRows As Integer
        Public Property List_NumSelected As Integer
        Public Sub New()
            MyBase.New("Räumliche Einheiten")
        End Sub
    End Class

    Public Class FileManager
        Inherits ctlModul
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        Public Property WhereClauseCaption As String = ""
        Public Sub New()
            MyBase.New("Bilder und Dokumente")
        End Sub
    End Class

    Public Class ctlMasterData
        Inherits ctlModul
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        Public Sub New()
            MyBase.New("Stammdaten")
        End Sub
        Public Property MaxListCount As Integer
        Public Sub RefreshGrid(Reload As Boolean, KeepPosition As Boolean)
        End Sub
    End Class

    ''' <summary>The layers of a map, for the nav bar.</summary>
    Public Class MapLayers
        Inherits UserControl
        Public Property Application As clsApplication
        Public Property SelectedLayer As String = ""
        Public Sub SetSelectedLayer(LayerKey As String)
            SelectedLayer = LayerKey
        End Sub
    End Class

    ''' <summary>The buttons of the module bar.</summary>
    Public Class ShortcutBarButtons
        Inherits UserControl
        Public Property Application As clsApplication
    End Class

    ''' <summary>The map shared by the map modules.</summary>
    Public Class clsMap
        Implements IDisposable
        Public Enum eGeometrieTypes
            Fundpunkte = 1
            Orte = 2
            Gruppenfunde = 3
            Flächen = 4
        End Enum
        Public Property Application As clsApplication
        ''' <summary>Whether the user may move the find spot in the dialog.</summary>
        Public Property AllowEdit As Boolean
        Public Property Fundpunkt_X As Double
        Public Property Fundpunkt_Y As Double
        Public Property Fundpunkt_EPSG As Integer
        Private ReadOnly _Geometries As New List(Of NetTopologySuite.Geometries.Geometry)

        Public Sub ClearGeometries(Typ As eGeometrieTypes)
            If Typ = eGeometrieTypes.Fundpunkte Then
                Fundpunkt_X = 0
                Fundpunkt_Y = 0
            Else
                _Geometries.Clear()
            End If
        End Sub

        Public Sub SetFundpunkt(X As Double, Y As Double, EPSG As Integer)
            Fundpunkt_X = X
            Fundpunkt_Y = Y
            Fundpunkt_EPSG = EPSG
        End Sub

        Public Sub AddGeometrie(Geometry As NetTopologySuite.Geometries.Geometry, Transparency As Integer, IsZoomTo As Boolean, IsEditable As Boolean)
            If Geometry IsNot Nothing Then _Geometries.Add(Geometry)
        End Sub

        ''' <summary>Shows the find spot and the geometries (the map itself comes with the map issue); True on OK.</summary>
        Public Function ShowDialog(Owner As IWin32Window) As Boolean
            Using frm As New Form With {.Text = "Karte", .Width = 480, .Height = 320, .StartPosition = FormStartPosition.CenterParent}
                Dim x As New NumericUpDown With {.DecimalPlaces = 6, .Minimum = -100000000, .Maximum = 100000000, .Value = CDec(Fundpunkt_X), .Enabled = AllowEdit, .Dock = DockStyle.Top}
                Dim y As New NumericUpDown With {.DecimalPlaces = 6, .Minimum = -100000000, .Maximum = 100000000, .Value = CDec(Fundpunkt_Y), .Enabled = AllowEdit, .Dock = DockStyle.Top}
                Dim list As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .Text = String.Join(vbNewLine, _Geometries.Select(Function(g) g.AsText()))}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({list, y, x, ok})
                frm.AcceptButton = ok
                If frm.ShowDialog(Owner) <> DialogResult.OK Then Return False
                Fundpunkt_X = x.Value
                Fundpunkt_Y = y.Value
                Return True
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Geometries.Clear()
        End Sub
    End Class

    ''' <summary>A progress bar inside the window.</summary>
    Public Class ctlProgress
        Inherits UserControl
        Public Property Value As Integer
        Public Property ValueMaster As Integer
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>Hands out data to others (content comes with the export issues).</summary>
    Public Class clsHerausgabe
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.BaseClasses
    Public Class clsArtengruppe
    End Class

    Public Class clsSpezielleArtengruppe
    End Class

    Public Class clsBeobachtungenList
        Public Enum eFilterModus
            mFilterText = 0
        End Enum
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Forms
    ''' <summary>Edits a data file (content comes with its module issue).</summary>
    Public Class frmEditDataFile
        Inherits Form
    End Class

    ''' <summary>Edits a place (content comes with its module issue).</summary>
    Public Class frmEditOrt
        Inherits Form
        Public Property Application As clsApplication
        Public Property GUID_Ort As String
        Public Sub New(Application As clsApplication, GUID_Ort As String)
            Me.Application = Application
            Me.GUID_Ort = GUID_Ort
        End Sub
    End Class

    ''' <summary>Creates species that the reference lists lack (content comes with its module issue).</summary>
    Public Class frmCreateMissingSpecies
        Inherits Form
        Public Property Application As clsApplication
    End Class

    ''' <summary>The start screen.</summary>
    Public Class frmSplash
        Inherits Form
    End Class
End Namespace
