Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>
    ''' Imports data into the MultiBaseCS database. The importers (files, online storage and portals) come with
    ''' the import issues; until then StartImport says that the import cannot run.
    ''' </summary>
    Public Class clsImport
        Public Event ShowWaitBar(Text As String)
        Public Event CloseWaitBar()
        Public Property Application As clsApplication
        Public Property Type As BaseClasses.clsEnums.eImportTypes
        ''' <summary>The import's record in tblImporte: its key, type, date and whether it was taken over.</summary>
        Public Property GUID_Import As String = Guid.NewGuid().ToString()
        Public Property ID_Importtyp As Integer
        Public Property DateImport As Date
        Public Property Flag_Commit As Boolean

        Public Sub New()
        End Sub

        Public Sub New(Application As clsApplication)
            Me.Application = Application
        End Sub

        Public Sub Store()
            Application.Database.Execute("INSERT INTO tblImporte (GUID_Import, FileName, ID_Importtyp, DateImport, Flag_Commit) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                         GUID_Import, FileName, ID_Importtyp, DateImport, Flag_Commit)
        End Sub
        Public Property FileName As String = ""
        Public Property ShowImportErrors As Boolean
        Public Property ShowImportStat As Boolean
        Public Property ShowImportResultMsgBox As Boolean
        Public Property FailOnError As Boolean
        Public Property SkipDataMaintenance As Boolean
        Public Property UseTransaction As Boolean
        Public Property NumWorkDone As Integer
        Public ReadOnly Property Properties_Import_Artenfinder As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Cloud As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Naturgucker As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Ornitho As New clsPortalProperties
        Public ReadOnly Property Properties_Import_MBCS_MultiBaseCS As New clsImport_MBCS_Properties

        ''' <summary>The database the import reads from: the file of FileName.</summary>
        Public Sub SetImportDataBase()
        End Sub

        Public Function StartImport() As clsEnums.eImportResult
            Throw New NotSupportedException("Der Import " & Type.ToString() & " steht in dieser Version nicht zur Verfügung.")
        End Function
    End Class

    ''' <summary>Access to an online portal and the span of the data to fetch.</summary>
    Public Class clsPortalProperties
        Public Property Benutzername As String = ""
        Public Property Username As String = ""
        Public Property EMailAdresse As String = ""
        Public Property Password As String = ""
        Public Property PasswordSHA1 As String = ""
        Public Property PasswordMD5 As String = ""
        Public Property StartDatum As Date
        Public Property EndDatum As Date
        Public Property MaxItems As Integer
        Public Property Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender
        Public Property OnlyUserData As Boolean
        Public Property SplittDetails As Boolean
    End Class

    Public Class clsImport_MBCS_Properties
        Public Property MBCSStorage_ID_Storage As String = ""
        Public Property ImportMBCEAsDataset As Boolean
        Public Property ImportStorageAsDataset As Boolean
        Public Property ImportAsBulk As Boolean
        Public Property ChangedAtlas As Boolean
        Public Property ChangedAufnahmen As Boolean
        Public Property ChangedBeobachter As Boolean
        Public Property ChangedBeobachtungen As Boolean
        Public Property ChangedDetails As Boolean
        Public Property ChangedFFHBewertung As Boolean
        Public Property ChangedHerkunft As Boolean
        Public Property ChangedLiteratur As Boolean
        Public Property ChangedMode_OnlyNewer As Boolean
        Public Property ChangedOrte As Boolean
        Public Property ChangedOrtsdetails As Boolean
        Public Property ChangedRegionen As Boolean
        Public Property ChangedSammlung As Boolean
        Public Property UsedAtlas As Boolean
        Public Property UsedBeobachter As Boolean
        Public Property UsedHerkunft As Boolean
        Public Property UsedLiteratur As Boolean
        Public Property UsedOrte As Boolean
        Public Property UsedRegionen As Boolean
        Public Property UsedSammlung As Boolean
    End Class

    ''' <summary>Exports observations of the MultiBaseCS database to a file.</summary>
    Public Class clsExport
        Public Event ShowWaitBar(Text As String)
        Public Event CloseWaitBar()
        Public Property Application As clsApplication
        Public Property Type As BaseClasses.clsEnums.eExportTypes
        Public Property FileName As String = ""
        Public Property EPSG As Integer = 4326
        Public Property DataSourceMode As BaseClasses.clsEnums.eDataSourceMode
        Public Property ShowProgress As Boolean
        Public Property IsShowExportLogsForm As Boolean
        Public Property NumWorkDone As Integer
        Public Property Observations As New clsGUIDCollection
        Public Property Observations_IDs As New List(Of Integer)
        Public Property GUID_Parents As New clsGUIDCollection
        Public ReadOnly Property Properties_Export_MBCS_MultiBaseCS As New clsExport_MBCS_Properties
        Public ReadOnly Property Properties_Export_Excel_Beobachtungen As New clsExport_Beobachtungen_Properties
        Public ReadOnly Property Properties_Export_Shape_Beobachtungen As New clsExport_Beobachtungen_Properties
        Public ReadOnly Property Properties_Export_REST_Batlas As New clsPortalExport_Properties
        Public ReadOnly Property Properties_Export_REST_Werbeo As New clsPortalExport_Properties
        Public ReadOnly Property Properties_Export_BirdBase As New clsExport_BirdBase_Properties
        Public ReadOnly Property Properties_Export_CSV_BatBase As New clsExport_CSV_BatBase_Properties
        Public ReadOnly Property Properties_Export_Insectis As New clsExport_Insectis_Properties
        Public ReadOnly Property Properties_Export_MBFiles As New clsExport_MBFiles_Properties
        Public ReadOnly Property Properties_Export_Table As New clsExport_Table_Properties
        Public ReadOnly Property Properties_Export_XML_Beobachtungen As New clsExport_XML_Beobachtungen_Properties

        ''' <summary>
        ''' The export's dialog: which observations (the filtered list, the selected ones or the whole table)
        ''' and the file to write. False where the user cancels.
        ''' </summary>
        Public Function ShowAssistent() As Boolean
            Using frm As New Form With {.Text = "Export: " & Type.ToString(), .Width = 360, .Height = 200, .StartPosition = FormStartPosition.CenterParent}
                Dim Sources As New Dictionary(Of RadioButton, BaseClasses.clsEnums.eDataSourceMode) From {
                    {New RadioButton With {.Text = "Gefilterte Beobachtungen der Liste", .Checked = True, .Name = "optFilter"}, BaseClasses.clsEnums.eDataSourceMode.FilterItems},
                    {New RadioButton With {.Text = "Ausgewählte Beobachtungen der Liste", .Name = "optAuswahl"}, BaseClasses.clsEnums.eDataSourceMode.ListeAusgewaehlteEintraege},
                    {New RadioButton With {.Text = "Alle Beobachtungen", .Name = "optAlle"}, BaseClasses.clsEnums.eDataSourceMode.KompletteTabelle}}
                Dim Panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
                For Each Choice In Sources.Keys
                    Choice.AutoSize = True
                    Panel.Controls.Add(Choice)
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Panel, ok})
                frm.AcceptButton = ok
                If frm.ShowDialog(Application.System.MainWindow) <> DialogResult.OK Then Return False
                DataSourceMode = Sources.First(Function(s) s.Key.Checked).Value
            End Using
            FileName = Application.ShowSaveFileDialog("Export", "Export", "LastExport", If(IsXML, "XML-Dateien (*.xml)|*.xml", "CSV-Dateien (*.csv)|*.csv"), 1,
                                                      If(IsXML, ".xml", ".csv"), "Beobachtungen" & If(IsXML, ".xml", ".csv"))
            Return FileName <> ""
        End Function

        ''' <summary>The types written as XML; the others that this program writes are CSV.</summary>
        Private ReadOnly Property IsXML As Boolean
            Get
                Return {BaseClasses.clsEnums.eExportTypes.XML, BaseClasses.clsEnums.eExportTypes.Export_XML_MBCE}.Contains(Type)
            End Get
        End Property

        ''' <summary>
        ''' Writes the observations (Observations, Observations_IDs, else all) with species, date, observer, place,
        ''' count and remark to FileName. Formats of other programs (Access, shape files, portals) cannot be
        ''' written here: ErrorMessage says so and nothing is written.
        ''' </summary>
        Public Function StartExport(ByRef ErrorMessage As String, IsSoftwareTest As Boolean) As Boolean
            Select Case Type
                Case BaseClasses.clsEnums.eExportTypes.OBST_MDB, BaseClasses.clsEnums.eExportTypes.SAC_MDB, BaseClasses.clsEnums.eExportTypes.Shape_Covenio,
                     BaseClasses.clsEnums.eExportTypes.Shape_Covenio_Anhaenge, BaseClasses.clsEnums.eExportTypes.Shape_Projekte, BaseClasses.clsEnums.eExportTypes.GeoDBTable,
                     BaseClasses.clsEnums.eExportTypes.Export_Rest_Batlas, BaseClasses.clsEnums.eExportTypes.REST_Werbeo, BaseClasses.clsEnums.eExportTypes.IbisMonitoring,
                     BaseClasses.clsEnums.eExportTypes.IbisMonitoring_Patch, BaseClasses.clsEnums.eExportTypes.Kartenausschnitt
                    ErrorMessage = "Das Format " & Type.ToString() & " (Access-Datenbank, Shape-Datei oder Online-Portal) kann auf diesem System nicht geschrieben werden."
                    Return False
            End Select
            RaiseEvent ShowWaitBar("Beobachtungen werden exportiert... Bitte warten...")
            Try
                Dim SQL As String = "SELECT d.ID_Daten, d.GUID_Daten, a.Art_Wissenschaftlich AS Art, a.Art_Deutsch, d.Datum, b.Name AS Beobachter, o.Ortsbezeichnung AS Ort, d.Anzahl, d.Bemerkung " &
                    "FROM tblDaten d LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art LEFT JOIN tblBeobachter b ON b.GUID_Beobachter = d.GUID_Beobachter " &
                    "LEFT JOIN tblGeometrie o ON o.GUID_Ort = d.GUID_Ort WHERE d.Flag_Deleted = false"
                Dim Table As DataTable
                If Observations_IDs.Count > 0 Then
                    Table = Application.Database.GetDataTable(SQL & " AND d.ID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {Observations_IDs.ToArray()})
                ElseIf Observations.GUIDs.Count > 0 Then
                    Table = Application.Database.GetDataTable(SQL & " AND d.GUID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {Observations.GUIDs.ToArray()})
                Else
                    Table = Application.Database.GetDataTable(SQL & " ORDER BY d.ID_Daten")
                End If
                Dim Columns As String() = {"ID_Daten", "GUID_Daten", "Art", "Art_Deutsch", "Datum", "Beobachter", "Ort", "Anzahl", "Bemerkung"}
                Dim ToText As Func(Of Object, String) = Function(v) If(v Is DBNull.Value, "", If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), v.ToString()))
                If IsXML Then
                    Dim Doc As New XElement("MBCS_Beobachtungen", Table.Rows.Cast(Of DataRow)().Select(Function(r) New XElement("Beobachtung", Columns.Select(Function(c, i) New XElement(c, ToText(r(i)))))))
                    Doc.Save(FileName)
                Else
                    Dim Lines As New List(Of String) From {String.Join(";", Columns)}
                    Lines.AddRange(Table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(";", Enumerable.Range(0, Columns.Length).Select(Function(i) """" & ToText(r(i)).Replace("""", """""") & """"))))
                    IO.File.WriteAllLines(FileName, Lines, Text.Encoding.UTF8)
                End If
                NumWorkDone = Table.Rows.Count
                Return True
            Catch ex As Exception
                ErrorMessage = ex.Message
                Return False
            Finally
                RaiseEvent CloseWaitBar()
            End Try
        End Function
    End Class

    Public Class clsExport_MBCS_Properties
        Public Property AddWorkerItems As Boolean
        Public Property CreateIndexes As Boolean
        Public Property ExportReferences As Boolean
        Public Property ExportDeleted_Beobachtungen As Boolean
        Public Property ExportDeleted_Masterdata As Boolean
        Public Property ExportDocuments_ToFile As Boolean
        Public Property ExportDocuments_FileName As String = ""
        Public Property ExportKorrekturElemente As Boolean
        Public Property IsUseVerwendung As Boolean
        Public Property IsExportBehoerdenintern As Boolean
        Public Property FFH_Bundesland As Integer
        Public Property FFH_ExportBeobachtungen As Boolean
        Public Property FFH_ExportData As Boolean
        Public Property FFH_ExportSelectedOrte As Boolean
        Public Property FFH_Zeitraum_Start As String = ""
        Public Property FFH_Zeitraum_Ende As String = ""
        Public Property FFH_Arten As New List(Of Integer)
        Public Property FFH_LRT As New List(Of String)
        Public Property LockStatus_Beobachter As Boolean
        Public Property LockStatus_Beobachtungen As Boolean
        Public Property LockStatus_Herkunft As Boolean
        Public Property LockStatus_OrteUndGebiete As Boolean
        Public Property MasterData_OnlyUsed_Atlas As Boolean
        Public Property MasterData_OnlyUsed_Beobachter As Boolean
        Public Property MasterData_OnlyUsed_Herkunft As Boolean
        Public Property MasterData_OnlyUsed_Literatur As Boolean
        Public Property MasterData_OnlyUsed_OrteUndGebiete As Boolean
        Public Property MasterData_OnlyUsed_Regionen As Boolean
        Public Property MasterData_OnlyUsed_Sammlung As Boolean
        Public Property Remove_Bemerkung As Boolean
        Public Property Remove_Beobachter As Boolean
        Public Property Remove_Bestimmer As Boolean
        Public Property Remove_Ortsbezeichnung As Boolean
        Public Property Remove_Zusatzfelder_IDUF As New List(Of Integer)
        Public Property Remove_Zusatzfelder_UserItems As New List(Of String)
    End Class

    ''' <summary>Settings of an export of observations to a table or map file.</summary>
    Public Class clsExport_Beobachtungen_Properties
        Public Property AddWorkerItems As Boolean
        Public Property IsExportBehoerdenintern As Boolean
        Public Property IsUseHerausgabe As Boolean
        Public Property IsUseVerwendung As Boolean
        Public Property Genauigkeit As String = ""
        Public Property FehlendeGenauigkeit As String = ""
        Public Property Geopackage_LayerName As String = ""
        Public Property ShapeFieldList As New clsFieldList
    End Class

    ''' <summary>The fields an export writes, by name.</summary>
    Public Class clsFieldList
        Inherits List(Of String)
        Public Function ToText(Indented As Boolean) As String
            Return Newtonsoft.Json.JsonConvert.SerializeObject(Me, If(Indented, Newtonsoft.Json.Formatting.Indented, Newtonsoft.Json.Formatting.None))
        End Function
    End Class

    Public Class clsPortalExport_Properties
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property IsDry As Boolean
        Public Property GUID_Daten_Filter As New List(Of String)
    End Class

    Public Class clsExport_BirdBase_Properties
        Public Property Export_Stammdaten As Boolean
    End Class

    Public Class clsExport_CSV_BatBase_Properties
        Public Property MetaSQLSyntax As String = ""
    End Class

    Public Class clsExport_Insectis_Properties
        Public Property ExportType As clsEnums.eTypeInsectis
    End Class

    Public Class clsExport_MBFiles_Properties
        Public Enum eExportType
            ExportAsItsDirectory = 1
        End Enum
        Public Property ExportType As eExportType
    End Class

    Public Class clsExport_Table_Properties
        Public Property Table_Type As BaseClasses.clsEnums.eInterfaceTableType
    End Class

    Public Class clsExport_XML_Beobachtungen_Properties
        Public Property Export_Type As BaseClasses.clsEnums.eExport_XML_Beobachtungen_Type
    End Class
End Namespace
