Imports System.Data
Imports NORNERIO.MultiBaseCS.Tables

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>A list of record GUIDs, as exports and worker jobs take them.</summary>
    Public Class clsGUIDCollection
        Public Property GUIDs As New List(Of String)

        ''' <summary>Adds the GUIDs of one column of a table.</summary>
        Public Sub AddDataTable(Table As DataTable, ColumnName As String)
            For Each Row As DataRow In Table.Rows
                GUIDs.Add(Row(ColumnName).ToString())
            Next
        End Sub
    End Class

    ''' <summary>One observation of a list: its GUID and its number.</summary>
    Public Class clsBeobachtungData
        Public Property GUID_Daten As String = ""
        Public Property ID_Daten As Integer

        Public Overrides Function ToString() As String
            Return GUID_Daten
        End Function

        Public Function ToInteger() As Integer
            Return ID_Daten
        End Function
    End Class

    ''' <summary>
    ''' Functions on the observations and places of the database.
    ''' </summary>
    Public Class clsFunctions
        ''' <summary>Where an observation opens: its add-in, its group or the input.</summary>
        Public Structure udtModulData
            Public GUID_Daten As String
            Public ID_AddIn As Integer
            Public GUID_Group As String
        End Structure

        Public Function GetModulData(App As clsApplication, GUID_Daten As String) As udtModulData
            Dim Data As New udtModulData With {.GUID_Daten = GUID_Daten, .GUID_Group = ""}
            For Each Row As DataRow In App.Database.GetDataTable("SELECT ID_AddIn, GUID_Group FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten).Rows
                Data.ID_AddIn = CInt(Standard.Components.NZ(Row("ID_AddIn"), 0))
                Data.GUID_Group = Standard.Components.NZ(Row("GUID_Group"), "").ToString()
            Next
            Return Data
        End Function

        ''' <summary>Widens a combo box's list to its longest entry.</summary>
        Public Shared Sub AdjustWidthComboBox(Combo As Object)
            Dim box As ComboBox = If(TryCast(Combo, ComboBox), TryCast(Combo?.ComboBox, ComboBox))
            If box Is Nothing Then Exit Sub
            Dim width As Integer = box.Width
            For Each item As Object In box.Items
                width = Math.Max(width, TextRenderer.MeasureText(box.GetItemText(item), box.Font).Width + SystemInformation.VerticalScrollBarWidth)
            Next
            box.DropDownWidth = width
        End Sub

        ''' <summary>The key of a group of FFH assessment items; the database holds no such items (0).</summary>
        Public Function GetIDKBSLRT(Gruppe As clsEnums.eKBSLRTGruppe) As Integer
            Return 0
        End Function

        Public Function GetFFHLRTArten(App As clsApplication, ID_LRT As Integer, ID_LRTArtenliste As Integer, Jahr As Integer,
                                       Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender, Region As clsEnums.eBioGeogrRegion, Filter As String) As DataTable
            Return New DataTable
        End Function

        Public Sub CheckFFHLRTBewertungen(App As clsApplication, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer,
                                          Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender, IsSilent As Boolean)
        End Sub

        ''' <summary>The IDs of all observations that are not deleted and that the user may see.</summary>
        Public Function AllIDsToListOfInteger(App As clsApplication, Progress As Object) As List(Of Integer)
            Return App.Database.GetDataTable(AllObservationsSQL(App, "ID_Daten")).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0))).ToList()
        End Function

        Public Function AllGUIDsToGUIDCollection(App As clsApplication, Progress As Object) As clsGUIDCollection
            Dim Result As New clsGUIDCollection
            Result.AddDataTable(App.Database.GetDataTable(AllObservationsSQL(App, "GUID_Daten")), "GUID_Daten")
            Return Result
        End Function

        ''' <summary>The query of a column of all observations the user may see (the user's own condition holds).</summary>
        Private Shared Function AllObservationsSQL(App As clsApplication, Column As String) As String
            Dim UserWhere As String = App.User.UserWhereClause(False, False, False, False, App.System.Bundesland)
            Return "SELECT " & Column & " FROM tblDaten WHERE Flag_Deleted = false" & If(UserWhere = "", "", " AND " & UserWhere) & " ORDER BY ID_Daten"
        End Function

        ''' <summary>Whether an observation exists, and whether it lies in the recycle bin.</summary>
        Public Function GetStatus_Daten(GUID_Daten As String, App As clsApplication) As clsEnums.eDataStatus
            Return Status(App.Database.GetDataTable("SELECT Flag_Deleted FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten))
        End Function

        Public Function GetStatus_Daten(ID_Daten As Integer, App As clsApplication) As clsEnums.eDataStatus
            Return Status(App.Database.GetDataTable("SELECT Flag_Deleted FROM tblDaten WHERE ID_Daten = @p0", ID_Daten))
        End Function

        Private Shared Function Status(Rows As DataTable) As clsEnums.eDataStatus
            If Rows.Rows.Count = 0 Then Return clsEnums.eDataStatus.NotFound
            Return If(CBool(Rows.Rows(0)(0)), clsEnums.eDataStatus.Recyclebin, clsEnums.eDataStatus.Active)
        End Function

        ''' <summary>The find spot of an observation in WGS 84 (EPSG:4326), or Nothing where it has no coordinates.</summary>
        Public Function GetFundpunktFromGUID_Daten(App As clsApplication, GUID_Daten As String) As NetTopologySuite.Geometries.Coordinate
            Dim Found As DataTable = App.Database.GetDataTable("SELECT X, Y FROM tblDaten WHERE GUID_Daten = @p0 AND X IS NOT NULL AND Y IS NOT NULL", GUID_Daten)
            If Found.Rows.Count = 0 Then Return Nothing
            Return New NetTopologySuite.Geometries.Coordinate(CDbl(Found.Rows(0)(0)), CDbl(Found.Rows(0)(1)))
        End Function

        ''' <summary>The outline of a place in WGS 84 (EPSG:4326), or Nothing where it has none.</summary>
        Public Function GetGeometryFromGUID_Ort(Database As clsDatabase, GUID_Ort As String) As NetTopologySuite.Geometries.Geometry
            Dim Found As DataTable = Database.GetDataTable("SELECT Geometrie FROM tblGeometrie WHERE GUID_Ort = @p0 AND Geometrie IS NOT NULL", GUID_Ort)
            If Found.Rows.Count = 0 Then Return Nothing
            Dim Geometry As NetTopologySuite.Geometries.Geometry = New NetTopologySuite.IO.WKTReader().Read(Found.Rows(0)(0).ToString())
            Geometry.SRID = 4326
            Return Geometry
        End Function
    End Class

    ''' <summary>The tables that fill the program's choice lists.</summary>
    Public Class clsComboBoxDatasets
        Public Enum eComboDatasetTyp
            Orte_Ortstypen = 1
        End Enum

        Public Function DisplayMember(Typ As eComboDatasetTyp) As String
            Return "Bezeichnung"
        End Function

        Public Function ValueMember(Typ As eComboDatasetTyp) As String
            Return "ID"
        End Function

        ''' <summary>The entries of a choice list of these types, which the database does not hold: only the empty entry where it is asked for.</summary>
        Public Function StdDataTable(Typ As eComboDatasetTyp, WithEmptyEntry As Boolean, ID_Kategorie As Integer, AddInType As clsEnums.eAddInType,
                                     Optional Where As String = "", Optional OrderBy As String = "") As DataTable
            Dim Table As New DataTable
            Table.Columns.Add(ValueMember(Typ), GetType(Integer))
            Table.Columns.Add(DisplayMember(Typ), GetType(String))
            If WithEmptyEntry Then Table.Rows.Add(0, "- Keine Auswahl -")
            Return Table
        End Function
    End Class

    ''' <summary>A job for the background worker: its type, file, settings and records.</summary>
    Public Class clsWorkerItem
        Public Property Application As clsApplication
        Public Property ID_WorkerTyp As Integer
        Public Property FileName As String = ""
        Public ReadOnly Property Properties As New Dictionary(Of String, String)
        Public ReadOnly Property GUIDs As New Dictionary(Of clsTables.eTables, List(Of String))
        Public ReadOnly Property IDs As New Dictionary(Of clsTables.eTables, List(Of Integer))

        Public Sub New(Application As clsApplication)
            Me.Application = Application
        End Sub

        Public Sub AddPropertyItem(Key As String, Value As Object)
            Properties(Key) = If(Value, "").ToString()
        End Sub

        Public Sub AddGUIDs(Table As clsTables.eTables, List As List(Of String))
            GUIDs(Table) = List
        End Sub

        Public Sub AddIDs(Table As clsTables.eTables, List As List(Of Integer))
            IDs(Table) = List
        End Sub

        ''' <summary>Puts the job into the queue (tblWorkerItems); the program runs it in the background (RunPending).</summary>
        Public Function Store() As Boolean
            Return Application.Database.Execute("INSERT INTO tblWorkerItems (ID_WorkerTyp, FileName, Properties, GUIDs_Daten, IDs_Daten) VALUES (@p0, @p1, @p2, @p3, @p4)",
                ID_WorkerTyp, FileName, Newtonsoft.Json.JsonConvert.SerializeObject(Properties), GUIDs.Values.SelectMany(Function(l) l).ToArray(), IDs.Values.SelectMany(Function(l) l).ToArray()) = 1
        End Function

        ''' <summary>
        ''' Runs the open jobs of the queue: each writes its observations to its file in the format of its type (shape
        ''' files cannot be written here) and is marked done or failed with the message. Returns how many ran.
        ''' </summary>
        Public Shared Function RunPending(Application As clsApplication) As Integer
            Dim Jobs As DataTable = Application.Database.GetDataTable("SELECT ID_WorkerItem, ID_WorkerTyp, FileName, GUIDs_Daten, IDs_Daten FROM tblWorkerItems WHERE Status = 'Offen' ORDER BY ID_WorkerItem")
            For Each Job As DataRow In Jobs.Rows
                Dim Export As New Interfaces.clsExport With {.Application = Application, .FileName = Job("FileName").ToString()}
                Select Case CType(CInt(Job("ID_WorkerTyp")), clsEnums.eWorkerItemType)
                    Case clsEnums.eWorkerItemType.Export_Excel, clsEnums.eWorkerItemType.Export_Excel_Beobachtungen : Export.Type = clsEnums.eExportTypes.Excel
                    Case clsEnums.eWorkerItemType.Export_shape, clsEnums.eWorkerItemType.Export_Shape_Beobachtungen : Export.Type = clsEnums.eExportTypes.Shape_Covenio
                    Case Else : Export.Type = clsEnums.eExportTypes.XML
                End Select
                If Job("GUIDs_Daten") IsNot DBNull.Value Then Export.Observations.GUIDs.AddRange(CType(Job("GUIDs_Daten"), String()))
                If Job("IDs_Daten") IsNot DBNull.Value Then Export.Observations_IDs.AddRange(CType(Job("IDs_Daten"), Integer()))
                Dim Message As String = ""
                Dim Done As Boolean = (Export.Observations.GUIDs.Count > 0 OrElse Export.Observations_IDs.Count > 0) AndAlso Export.StartExport(Message, False)
                Application.Database.Execute("UPDATE tblWorkerItems SET Status = @p1, Meldung = @p2, DateDone = now() WHERE ID_WorkerItem = @p0",
                                             Job("ID_WorkerItem"), If(Done, "Erledigt", "Fehler"), If(Done, Export.NumWorkDone & " Beobachtungen exportiert", Message))
            Next
            Return Jobs.Rows.Count
        End Function
    End Class
End Namespace
