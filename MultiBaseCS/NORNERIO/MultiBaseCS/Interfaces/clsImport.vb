Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>
    ''' Imports data into the MultiBaseCS database (StartImport) and keeps the import's record in tblImporte.
    ''' </summary>
    Public Class clsImport
        ''' <summary>
        ''' StartImport raises ShowWaitBar only after the file has been read and raises CloseWaitBar
        ''' in its Finally, so every bar it shows is closed; a failure before reading raises
        ''' neither.
        ''' </summary>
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

        ''' <summary>
        ''' Inserts one new row into tblImporte with the current values. StartImport sets
        ''' ID_Importtyp, DateImport and Flag_Commit first and calls this once per run, so every row
        ''' imported afterwards can carry this GUID_Import.
        ''' </summary>
        Public Sub Store()
            Application.Database.Execute("INSERT INTO tblImporte (GUID_Import, FileName, ID_Importtyp, DateImport, Flag_Commit) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                         GUID_Import, FileName, ID_Importtyp, DateImport, Flag_Commit)
        End Sub
        ''' <summary>
        ''' ReadRows picks the reader by extension: .xlsx and .xml have their own readers, and any
        ''' other extension is read as CSV. .mdb and .accdb stop StartImport before anything is
        ''' read.
        ''' </summary>
        Public Property FileName As String = ""
        ''' <summary>
        ''' With ShowImportErrors, a failure that stops the whole import is shown in a box at once,
        ''' and after a run all skipped rows are shown together in one box.
        ''' </summary>
        Public Property ShowImportErrors As Boolean
        Public Property ShowImportStat As Boolean
        Public Property ShowImportResultMsgBox As Boolean
        Public Property FailOnError As Boolean
        Public Property SkipDataMaintenance As Boolean
        Public Property UseTransaction As Boolean
        ''' <summary>
        ''' The number of rows taken by the last StartImport; it is reset at the start of each run.
        ''' </summary>
        Public Property NumWorkDone As Integer
        Public ReadOnly Property Properties_Import_Artenfinder As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Cloud As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Naturgucker As New clsPortalProperties
        Public ReadOnly Property Properties_Import_Ornitho As New clsPortalProperties
        Public ReadOnly Property Properties_Import_MBCS_MultiBaseCS As New clsImport_MBCS_Properties

        ''' <summary>The database the import reads from: the file of FileName.</summary>
        Public Sub SetImportDataBase()
        End Sub

        ''' <summary>The rows of the last import not taken, each with its line and reason, or why nothing was imported.</summary>
        Public ReadOnly Property ImportErrors As New List(Of String)

        ''' <summary>
        ''' Imports FileName: a file of the program's own import templates (.xlsx) or of its own exports (.csv, .xml), as
        ''' observations, as places (template Orte: column Ortsbezeichnung) or as ringings (template BatBase: column
        ''' Ringnummer), recorded in tblImporte. A row that cannot be taken (unknown species, missing name, invalid value)
        ''' is skipped and listed in ImportErrors; with FailOnError the import stops there. Portals and online storage
        ''' cannot be reached from here, nor Access files read: those imports fail and say so.
        ''' </summary>
        Public Function StartImport() As clsEnums.eImportResult
            ' Both values are reset on every call, so ImportErrors and NumWorkDone describe only
            ' this run.
            ImportErrors.Clear()
            NumWorkDone = 0
            ' The Access check comes first, so an .mdb or .accdb file fails with its own message
            ' whatever Type says. The extension is compared in lower case, so ".MDB" is caught as
            ' well.
            If Type = BaseClasses.clsEnums.eImportTypes.FFHBw OrElse {".mdb", ".accdb"}.Contains(IO.Path.GetExtension(FileName).ToLower()) Then
                Return Failed("Access-Datenbanken (" & FileName & ") können auf diesem System nicht gelesen werden.")
            End If
            Select Case Type
                ' Only these two types go on to read FileName. The empty case body just lets them
                ' through the Select; every other type returns Failed with the portal message.
                Case BaseClasses.clsEnums.eImportTypes.Import_MBCS_MultiBaseCS, BaseClasses.clsEnums.eImportTypes.Import_MBCE
                Case Else
                    Return Failed("Der Import " & Type.ToString() & " holt die Daten aus einem Online-Portal; das Portal ist von diesem System aus nicht erreichbar.")
            End Select
            Dim Rows As List(Of Dictionary(Of String, String))
            Try
                ' Any error while reading becomes one Failed message before anything is written or
                ' the wait bar appears. This covers a missing file, a broken workbook or XML, and
                ' a CSV with no non-blank line.
                Rows = ReadRows(FileName)
            Catch ex As Exception
                Return Failed("Die Datei " & FileName & " kann nicht gelesen werden: " & ex.Message)
            End Try
            RaiseEvent ShowWaitBar("Daten werden importiert... Bitte warten...")
            ' From here on, the Finally below always closes the wait bar and calls OnImportDone,
            ' even if an insert throws; such an exception is not caught here and leaves
            ' StartImport.
            Application.OnImportStarted()
            Try
                ' The record in tblImporte is written before any row, so every inserted row can
                ' refer to it through GUID_Import. Flag_Commit is set to True here whatever the
                ' later rows do.
                ID_Importtyp = Type
                DateImport = Now
                Flag_Commit = True
                Store()
                Dim Line As Integer = 1
                For Each Row As Dictionary(Of String, String) In Rows
                    Line += 1
                    ' The choice goes by which columns the file has, not by their values. With a
                    ' column Ortsbezeichnung every row goes to ImportOrt, even a row where that
                    ' cell is empty, which then fails with "fehlt". Otherwise a column Ringnummer
                    ' makes each row a ringing, and any other file gives plain observations.
                    Dim Reason As String = If(Row.ContainsKey("ortsbezeichnung"), ImportOrt(Row), If(Row.ContainsKey("ringnummer"), ImportBeobachtung(Row, True), ImportBeobachtung(Row, False)))
                    If Reason = "" Then
                        NumWorkDone += 1
                        Continue For
                    End If
                    ImportErrors.Add("Zeile " & Line & ": " & Reason)
                    ' Without FailOnError the loop goes on past failed rows, each of which adds
                    ' one message.
                    If FailOnError Then Exit For
                Next
            Finally
                RaiseEvent CloseWaitBar()
                Application.OnImportDone()
            End Try
            ' The box lists this run's messages one per line.
            If ShowImportErrors AndAlso ImportErrors.Count > 0 Then Application.ShowMsgBox_Error("Nicht importiert:" & vbNewLine & String.Join(vbNewLine, ImportErrors))
            If ShowImportResultMsgBox Then Application.ShowMsgBox_Info(NumWorkDone & " Datensätze wurden importiert.")
            ' Skipped rows make the result Failed only with FailOnError. Otherwise an import with
            ' skipped rows still returns OK, and the caller has to look at ImportErrors to see
            ' them.
            Return If(FailOnError AndAlso ImportErrors.Count > 0, clsEnums.eImportResult.Failed, clsEnums.eImportResult.OK)
        End Function

        Private Function Failed(Message As String) As clsEnums.eImportResult
            ' Used for failures that stop the whole import before any row is read; the message
            ' goes into ImportErrors whether or not it is shown.
            ImportErrors.Add(Message)
            If ShowImportErrors Then Application.ShowMsgBox_Error(Message)
            Return clsEnums.eImportResult.Failed
        End Function

        ''' <summary>The rows of an Excel workbook, a CSV file (separated by semicolons, values in quotes) or an XML file of the export, by lower-case column name.</summary>
        Private Shared Function ReadRows(FileName As String) As List(Of Dictionary(Of String, String))
            ' ToRow turns one record's name/value pairs into the row dictionary. Pairs with an
            ' empty name are dropped; names are trimmed and lower-cased; values are trimmed, and
            ' Nothing becomes "". Where two columns give the same name, the first one's value is
            ' kept: columns "Art" and " ART " both become key "art" with the value of "Art".
            Dim ToRow = Function(Pairs As IEnumerable(Of KeyValuePair(Of String, String))) Pairs.Where(Function(p) p.Key <> "").GroupBy(Function(p) p.Key.Trim().ToLower()).
                ToDictionary(Function(g) g.Key, Function(g) If(g.First().Value, "").Trim())
            Select Case IO.Path.GetExtension(FileName).ToLower()
                Case ".xlsx"
                    ' Query with True takes the first row as column names. Each cell becomes text:
                    ' dates as yyyy-MM-dd, and other values in invariant culture, so numbers have
                    ' a dot that ToNumber reads back. Rows whose values are all empty are left
                    ' out.
                    Return MiniExcelLibs.MiniExcel.Query(FileName, True).Cast(Of IDictionary(Of String, Object))().
                        Select(Function(r) ToRow(r.Select(Function(p) New KeyValuePair(Of String, String)(p.Key, If(p.Value Is Nothing, "", If(TypeOf p.Value Is Date, CDate(p.Value).ToString("yyyy-MM-dd"), Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture))))))).
                        Where(Function(r) r.Values.Any(Function(v) v <> "")).ToList()
                Case ".xml"
                    ' Each child element of the root is one row, and the row's own child elements
                    ' give its columns by local name. This is the layout StartExport writes for
                    ' XML.
                    Return XElement.Load(FileName).Elements().Select(Function(e) ToRow(e.Elements().Select(Function(c) New KeyValuePair(Of String, String)(c.Name.LocalName, c.Value)))).ToList()
                Case Else
                    ' Split appends a ";" so that every field, the last one included, ends in a
                    ' separator. A quoted field may hold ";" and doubled quotes, which become
                    ' single quotes; an unquoted field runs to the next ";". Example: the line
                    ' "x;y";3 gives the two fields x;y and 3.
                    Dim Split = Function(Text As String) System.Text.RegularExpressions.Regex.Matches(Text & ";", "(?:""((?:[^""]|"""")*)""|([^;]*));").Cast(Of System.Text.RegularExpressions.Match)().
                        Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value.Replace("""""", """"), m.Groups(2).Value)).ToList()
                    ' Lines holding only white space are dropped before the header is taken, so a
                    ' blank line above the header does not become the header. If no line is left,
                    ' Lines(0) throws, and StartImport reports the file as unreadable.
                    Dim Lines As String() = IO.File.ReadAllLines(FileName).Where(Function(l) l.Trim() <> "").ToArray()
                    Dim Header As List(Of String) = Split(Lines(0))
                    ' Values are matched to header names by position. A short line fills its
                    ' missing columns with "", and values beyond the header's count are ignored.
                    Return Lines.Skip(1).Select(Function(l) Split(l)).Select(Function(v) ToRow(Header.Select(Function(h, i) New KeyValuePair(Of String, String)(h, If(i < v.Count, v(i), ""))))).ToList()
            End Select
        End Function

        Private Shared Function Value(Row As Dictionary(Of String, String), Column As String) As String
            ' A column the file does not have reads as "", the same as an empty cell, so optional
            ' columns need no separate check.
            Return If(Row.ContainsKey(Column), Row(Column), "")
        End Function

        Private Shared Function ToNumber(Text As String, ByRef Number As Double) As Boolean
            ' Empty text counts as a valid number and leaves Number unchanged, which is 0 for the
            ' callers' fresh locals. A comma is read as the decimal point, so "1,5" gives 1.5,
            ' while "1.000,5" becomes "1.000.5" and fails.
            Return Text = "" OrElse Double.TryParse(Text.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number)
        End Function

        ''' <summary>The key of the named entry of the table (observer, place), made where there is none; Nothing for an empty name.</summary>
        Private Function KeyOf(Table As String, Key As String, NameColumn As String, Name As String) As Object
            ' Nothing lets the caller store NULL for a missing observer or place instead of
            ' creating an entry with no name.
            If Name = "" Then Return Nothing
            Dim Found As DataTable = Application.Database.GetDataTable("SELECT " & Key & " FROM " & Table & " WHERE " & NameColumn & " = @p0", Name)
            ' Names are compared exactly, including case; where several entries share a name, the
            ' first row returned gives the key.
            If Found.Rows.Count > 0 Then Return Found.Rows(0)(0)
            ' A new entry gets a fresh GUID as its key and only its name. It is written at once,
            ' so later rows of the same import find it instead of creating it again.
            Dim NewKey As String = Guid.NewGuid().ToString()
            Application.Database.Execute("INSERT INTO " & Table & " (" & Key & ", " & NameColumn & ") VALUES (@p0, @p1)", NewKey, Name)
            Return NewKey
        End Function

        ''' <summary>An observation (or with Ringing a ringing or recovery of BatBase); "" where taken, else why not.</summary>
        Private Function ImportBeobachtung(Row As Dictionary(Of String, String), Ringing As Boolean) As String
            ' The species is matched by scientific name, ignoring case. Where several rows match,
            ' the first one gives both ID_Art and ID_Kategorie, so the category always comes from
            ' the species and never from the file.
            Dim Art As DataTable = Application.Database.GetDataTable("SELECT ID_Art, ID_Kategorie FROM tblArten WHERE lower(Art_Wissenschaftlich) = lower(@p0)", Value(Row, "art"))
            If Art.Rows.Count = 0 Then Return "Die Art '" & Value(Row, "art") & "' ist nicht bekannt."
            Dim Datum As Date
            ' An empty date is allowed and is stored as NULL; any other text must parse under
            ' German culture, day before month, or the row is skipped.
            If Value(Row, "datum") <> "" AndAlso Not Date.TryParse(Value(Row, "datum"), Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None, Datum) Then Return "Das Datum '" & Value(Row, "datum") & "' ist ungültig."
            Dim Anzahl, X, Y As Double
            ' Count and both coordinates share one message, and an empty value passes as 0. The
            ' checks run as species, date, numbers, ring number, so a row reports only its first
            ' problem.
            If Not ToNumber(Value(Row, "anzahl"), Anzahl) OrElse Not ToNumber(Value(Row, "x"), X) OrElse Not ToNumber(Value(Row, "y"), Y) Then Return "Anzahl oder Koordinaten sind keine Zahlen."
            ' A ringing row with an empty Ringnummer cell is refused rather than stored as a
            ' ringing without a number.
            If Ringing AndAlso Value(Row, "ringnummer") = "" Then Return "Die Ringnummer fehlt."
            ' The values fill @p0 to @p13 in the order of the column list. Observer and place are
            ' looked up, or created through KeyOf, while the arguments are built. Anzahl goes
            ' through CInt, which rounds half to even: "2,5" stores 2 and "3,5" stores 4. Where X
            ' and Y are both 0, which includes both being empty, no coordinates are stored. A
            ' ringing gets Fundart 2 when the text starts with "wiederfund" in any case, else 1,
            ' and ID_AddIn gets BatBase's value; other rows get NULL for both ring fields and 0
            ' for ID_AddIn.
            Application.Database.Execute("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, GUID_Beobachter, GUID_Ort, Anzahl, Bemerkung, X, Y, GUID_Import, Ringnummer, Fundart, ID_AddIn) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13)", Guid.NewGuid().ToString(), Art.Rows(0)("ID_Kategorie"), Art.Rows(0)("ID_Art"), If(Value(Row, "datum") = "", Nothing, CObj(Datum)),
                KeyOf("tblBeobachter", "GUID_Beobachter", "Name", Value(Row, "beobachter")), KeyOf("tblGeometrie", "GUID_Ort", "Ortsbezeichnung", Value(Row, "ort")),
                If(Value(Row, "anzahl") = "", Nothing, CObj(CInt(Anzahl))), Value(Row, "bemerkung"), If(X = 0 AndAlso Y = 0, Nothing, CObj(X)), If(X = 0 AndAlso Y = 0, Nothing, CObj(Y)), GUID_Import,
                If(Ringing, Value(Row, "ringnummer"), Nothing), If(Ringing, CObj(If(Value(Row, "fundart").ToLower().StartsWith("wiederfund"), 2, 1)), Nothing),
                If(Ringing, CInt(BaseClasses.clsEnums.eAddInType.BatBase), 0))
            Return ""
        End Function

        ''' <summary>A place of the template Orte; "" where taken, else why not.</summary>
        Private Function ImportOrt(Row As Dictionary(Of String, String)) As String
            ' A missing name refuses the row before anything is written, so no parent place is
            ' created for it either.
            If Value(Row, "ortsbezeichnung") = "" Then Return "Die Ortsbezeichnung fehlt."
            Dim Ortstyp As Double
            ' An empty Ortstyp is stored as 0, and a fractional value is rounded by CInt.
            If Not ToNumber(Value(Row, "ortstyp"), Ortstyp) Then Return "Der Ortstyp ist keine Zahl."
            If Value(Row, "geometrie") <> "" Then
                Try
                    ' The WKT text is parsed only to check it; what gets stored is the text
                    ' itself, not the parsed geometry.
                    Call New NetTopologySuite.IO.WKTReader().Read(Value(Row, "geometrie"))
                Catch ex As Exception
                    Return "Die Geometrie ist kein gültiger WKT-Text."
                End Try
            End If
            ' The parent is looked up by name among the places already present, including those
            ' inserted by earlier rows, and is created with only its name where none exists yet.
            ' An empty cell gives no parent.
            Dim Parent As Object = If(Value(Row, "übergeordneter ort") = "", Nothing, KeyOf("tblGeometrie", "GUID_Ort", "Ortsbezeichnung", Value(Row, "übergeordneter ort")))
            ' Each row inserts a new place with a fresh GUID; an existing place of the same name
            ' is not reused by this insert.
            Application.Database.Execute("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, GUID_Parent, ID_Ortstyp, Geometrie, GUID_Import) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                         Guid.NewGuid().ToString(), Value(Row, "ortsbezeichnung"), Parent, CInt(Ortstyp), If(Value(Row, "geometrie") = "", Nothing, Value(Row, "geometrie")), GUID_Import)
            Return ""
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
        ''' <summary>
        ''' StartExport uses these GUIDs only while Observations_IDs is empty.
        ''' </summary>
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
            ' The dialog is built in code and disposed at the end of the Using block, so its
            ' choices are read from the controls before the block ends.
            Using frm As New Form With {.Text = "Export: " & Type.ToString(), .Width = 360, .Height = 200, .StartPosition = FormStartPosition.CenterParent}
                ' Each option is paired with the data source mode it sets. The first option starts
                ' checked, and since the buttons share one panel, exactly one is checked when OK
                ' closes the dialog.
                Dim Sources As New Dictionary(Of RadioButton, BaseClasses.clsEnums.eDataSourceMode) From {
                    {New RadioButton With {.Text = "Gefilterte Beobachtungen der Liste", .Checked = True, .Name = "optFilter"}, BaseClasses.clsEnums.eDataSourceMode.FilterItems},
                    {New RadioButton With {.Text = "Ausgewählte Beobachtungen der Liste", .Name = "optAuswahl"}, BaseClasses.clsEnums.eDataSourceMode.ListeAusgewaehlteEintraege},
                    {New RadioButton With {.Text = "Alle Beobachtungen", .Name = "optAlle"}, BaseClasses.clsEnums.eDataSourceMode.KompletteTabelle}}
                Dim Panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
                For Each Choice In Sources.Keys
                    Choice.AutoSize = True
                    Panel.Controls.Add(Choice)
                Next
                ' The program's own formats can run as background jobs (worker items), in files of WorkerItem_SplitterRows observations each.
                Dim Hintergrund As New CheckBox With {.Text = "Als Hintergrundauftrag exportieren", .AutoSize = True, .Name = "chkHintergrund",
                                                      .Visible = {BaseClasses.clsEnums.eExportTypes.MBCS, BaseClasses.clsEnums.eExportTypes.Excel, BaseClasses.clsEnums.eExportTypes.Shape_Covenio}.Contains(Type)}
                Panel.Controls.Add(Hintergrund)
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Panel, ok})
                frm.AcceptButton = ok
                ' Cancelling or closing the window returns False before DataSourceMode, the worker
                ' flags or FileName are changed.
                If frm.ShowDialog(Application.System.MainWindow) <> DialogResult.OK Then Return False
                DataSourceMode = Sources.First(Function(s) s.Key.Checked).Value
                ' A hidden check box keeps its unchecked state, so for the other types these three
                ' flags are set to False.
                Properties_Export_MBCS_MultiBaseCS.AddWorkerItems = Hintergrund.Checked
                Properties_Export_Excel_Beobachtungen.AddWorkerItems = Hintergrund.Checked
                Properties_Export_Shape_Beobachtungen.AddWorkerItems = Hintergrund.Checked
            End Using
            ' IsXML is tested before IsExcel, so both the extension and the file filter agree with
            ' the branch StartExport writes.
            Dim Extension As String = If(IsXML, ".xml", If(IsExcel, ".xlsx", ".csv"))
            FileName = Application.ShowSaveFileDialog("Export", "Export", "LastExport", If(IsXML, "XML-Dateien (*.xml)|*.xml", If(IsExcel, "Microsoft Excel-Dateien (*.xlsx)|*.xlsx", "CSV-Dateien (*.csv)|*.csv")), 1,
                                                      Extension, "Beobachtungen" & Extension)
            ' An empty name from the save dialog counts as cancelled.
            Return FileName <> ""
        End Function

        ''' <summary>The types written as XML (the program's own format MBCS among them), as Excel workbooks; the others that this program writes are CSV.</summary>
        Private ReadOnly Property IsXML As Boolean
            Get
                ' The same test picks the XML branch in StartExport and the .xml extension in
                ' ShowAssistent.
                Return {BaseClasses.clsEnums.eExportTypes.XML, BaseClasses.clsEnums.eExportTypes.Export_XML_MBCE, BaseClasses.clsEnums.eExportTypes.MBCS}.Contains(Type)
            End Get
        End Property

        Private ReadOnly Property IsExcel As Boolean
            Get
                Return {BaseClasses.clsEnums.eExportTypes.Excel, BaseClasses.clsEnums.eExportTypes.Excel_Tabelle, BaseClasses.clsEnums.eExportTypes.Excel_Anhaenge,
                        BaseClasses.clsEnums.eExportTypes.Excel_Projekte}.Contains(Type)
            End Get
        End Property

        ''' <summary>
        ''' Writes the observations (Observations, Observations_IDs, else all the user may see) with species, date, observer,
        ''' place, count and remark to FileName. Formats of other programs (Access, shape files, portals, their own layouts)
        ''' cannot be written here: ErrorMessage says so and nothing is written.
        ''' </summary>
        Public Function StartExport(ByRef ErrorMessage As String, IsSoftwareTest As Boolean) As Boolean
            ' Only these types pass. For any other type the wait bar is never shown, nothing is
            ' written and FileName is left untouched.
            If Not {BaseClasses.clsEnums.eExportTypes.ohneVorgabe, BaseClasses.clsEnums.eExportTypes.MBCS, BaseClasses.clsEnums.eExportTypes.XML, BaseClasses.clsEnums.eExportTypes.Export_XML_MBCE,
                    BaseClasses.clsEnums.eExportTypes.CSV_OBS, BaseClasses.clsEnums.eExportTypes.Excel, BaseClasses.clsEnums.eExportTypes.Excel_Tabelle}.Contains(Type) Then
                ErrorMessage = "Das Format " & Type.ToString() & " (eines anderen Programms, einer Access-Datenbank, Shape-Datei oder eines Online-Portals) kann auf diesem System nicht geschrieben werden."
                Return False
            End If
            RaiseEvent ShowWaitBar("Beobachtungen werden exportiert... Bitte warten...")
            Try
                ' The LEFT JOINs keep observations whose species, observer or place is missing;
                ' those fields are then NULL and are written as empty text.
                Dim SQL As String = "SELECT d.ID_Daten, d.GUID_Daten, a.Art_Wissenschaftlich AS Art, a.Art_Deutsch, d.Datum, b.Name AS Beobachter, o.Ortsbezeichnung AS Ort, d.Anzahl, d.Bemerkung, d.X, d.Y " &
                    "FROM tblDaten d LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art LEFT JOIN tblBeobachter b ON b.GUID_Beobachter = d.GUID_Beobachter " &
                    "LEFT JOIN tblGeometrie o ON o.GUID_Ort = d.GUID_Ort WHERE d.Flag_Deleted = false"
                Dim Table As DataTable
                ' The GUIDs are used only when no IDs are set; with neither, every ID from
                ' AllIDsToListOfInteger is exported. Either way, rows marked Flag_Deleted are left
                ' out and the rest come ordered by ID_Daten.
                If Observations_IDs.Count = 0 AndAlso Observations.GUIDs.Count > 0 Then
                    Table = Application.Database.GetDataTable(SQL & " AND d.GUID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {Observations.GUIDs.ToArray()})
                Else
                    Dim IDs As List(Of Integer) = If(Observations_IDs.Count > 0, Observations_IDs, Application.NetObjects.Functions.AllIDsToListOfInteger(Application, Nothing))
                    Table = Application.Database.GetDataTable(SQL & " AND d.ID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {IDs.ToArray()})
                End If
                ' These names follow the SELECT's columns one for one, so the index i used below
                ' reads the matching field; a column added to the SELECT needs its name here at
                ' the same position.
                Dim Columns As String() = {"ID_Daten", "GUID_Daten", "Art", "Art_Deutsch", "Datum", "Beobachter", "Ort", "Anzahl", "Bemerkung", "X", "Y"}
                ' NULL becomes empty text, dates are written as yyyy-MM-dd and doubles with a dot,
                ' which ToNumber in clsImport reads back; other values use their own ToString.
                Dim ToText As Func(Of Object, String) = Function(v) If(v Is DBNull.Value, "", If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), If(TypeOf v Is Double, CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture), v.ToString())))
                If IsExcel Then
                    For i As Integer = 0 To Columns.Length - 1
                        ' The worksheet's header row takes these names, position for position.
                        Table.Columns(i).ColumnName = Columns(i)
                    Next
                    ' Any file already at the path is removed first, so SaveAs writes into a new
                    ' file.
                    If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
                    MiniExcelLibs.MiniExcel.SaveAs(FileName, Table)
                ElseIf IsXML Then
                    ' Each row becomes a Beobachtung element with one child per column, the layout
                    ' ReadRows reads back for .xml files.
                    Dim Doc As New XElement("MBCS_Beobachtungen", Table.Rows.Cast(Of DataRow)().Select(Function(r) New XElement("Beobachtung", Columns.Select(Function(c, i) New XElement(c, ToText(r(i)))))))
                    Doc.Save(FileName)
                Else
                    Dim Lines As New List(Of String) From {String.Join(";", Columns)}
                    ' Every value is quoted and its inner quotes are doubled, so a ";" in a remark
                    ' stays inside its field when ReadRows splits the line again.
                    Lines.AddRange(Table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(";", Enumerable.Range(0, Columns.Length).Select(Function(i) """" & ToText(r(i)).Replace("""", """""") & """"))))
                    IO.File.WriteAllLines(FileName, Lines, Text.Encoding.UTF8)
                End If
                ' NumWorkDone counts the rows actually written, not the IDs asked for; IDs of
                ' deleted or missing rows add nothing.
                NumWorkDone = Table.Rows.Count
                Return True
            Catch ex As Exception
                ' Any failure while reading or writing ends in ErrorMessage and a return of False,
                ' and the wait bar is still closed by the Finally.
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
            ' Writes the names as a JSON array such as ["Art","Datum"], spread over indented lines
            ' when Indented is True.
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
