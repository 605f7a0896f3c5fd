Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The ringing records of one add-in (tblDaten with ID_AddIn, Fundart 1 ringing, 2 recovery, 3 position): a list of
    ''' them, filtered to one ring where Ringnummer is set, and a form for the record chosen, in which a new ringing or a
    ''' recovery of a ringed ring is entered and stored.
    ''' </summary>
    Public MustInherit Class ctlBeringung
        Inherits ctlModul
        ''' <summary>
        ''' List of the records; it is read-only with full-row selection, so the row the user picks
        ''' becomes CurrentRow and is loaded into the form by the SelectionChanged handler.
        ''' </summary>
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridBeringung",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>
        ''' Two-column panel on the right: each field gets a caption in the left column and its
        ''' control in the right. The top padding of 40 leaves room above the header label.
        ''' </summary>
        Private ReadOnly _Form As New TableLayoutPanel With {.Dock = DockStyle.Right, .Width = 420, .ColumnCount = 2, .Padding = New Padding(8, 40, 8, 8)}
        Private ReadOnly _Kopf As New Label With {.AutoSize = True, .Name = "lblFundart"}
        Private ReadOnly _Ring As New TextBox With {.Width = 200, .Name = "txtRingnummer"}
        Private ReadOnly _Art As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 240, .Name = "cboArt"}
        Private ReadOnly _Datum As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120, .Name = "dtpDatum"}
        Private ReadOnly _Ort As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 240, .Name = "cboOrt"}
        Private ReadOnly _X As New NumericUpDown With {.Minimum = -180, .Maximum = 180, .DecimalPlaces = 6, .Width = 120, .Name = "numX"}
        Private ReadOnly _Y As New NumericUpDown With {.Minimum = -90, .Maximum = 90, .DecimalPlaces = 6, .Width = 120, .Name = "numY"}
        Private ReadOnly _Bemerkung As New TextBox With {.Multiline = True, .Width = 240, .Height = 50, .Name = "txtBemerkung"}
        ''' <summary>
        ''' Ring filter for the list: "" lists every record of the add-in, and any other value
        ''' limits the list to records with exactly that ring number.
        ''' </summary>
        Private _Ringnummer As String = ""
        ''' <summary>
        ''' Key of the record in the form. "" means a new, unstored record, so Store inserts instead
        ''' of updating and Delete does nothing.
        ''' </summary>
        Private _GUID_Daten As String = ""
        ''' <summary>
        ''' Kind of the record in the form (1 ringing, 2 recovery, 3 position). It picks the header
        ''' text, decides whether the ring number can be edited, and whether Store checks for a
        ''' duplicate ringing.
        ''' </summary>
        Private _Fundart As Integer
        Private _IsWriteProtected As Boolean
        ''' <summary>
        ''' Row count of the list after the last RefreshForm.
        ''' </summary>
        Public Property NumRows As Integer
        ''' <summary>
        ''' Kept current by the grid's SelectionChanged handler.
        ''' </summary>
        Public Property NumSelected As Integer

        ''' <summary>
        ''' Builds the layout only; no data is read here, since RefreshForm needs Application.
        ''' </summary>
        Protected Sub New(ModulName As String)
            MyBase.New(ModulName)
            _Form.Controls.Add(_Kopf)
            _Form.SetColumnSpan(_Kopf, 2)
            ' Each pair is a caption and its control. Adding them in this order fills the
            ' two-column panel row by row, with the caption on the left and the control on the
            ' right. The asterisk marks the two fields Store refuses to do without.
            For Each Field In {({"Ringnummer *", _Ring}), ({"Art *", _Art}), ({"Datum", _Datum}), ({"Ort", _Ort}), ({"Länge (WGS 84)", _X}), ({"Breite (WGS 84)", _Y}), ({"Bemerkung", _Bemerkung})}
                ' The top margin of 6 lowers the caption to line up with the text of the control
                ' beside it.
                _Form.Controls.Add(New Label With {.Text = CStr(Field(0)), .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)})
                _Form.Controls.Add(CType(Field(1), Control))
            Next
            Dim Tools As New FlowLayoutPanel With {.AutoSize = True}
            AddToolButton(Tools, "Speichern", Sub() Store())
            AddToolButton(Tools, "Löschen", Sub() Delete())
            _Form.Controls.Add(Tools)
            _Form.SetColumnSpan(Tools, 2)
            ' A Fill control only takes the space left over by the right-docked form when it is
            ' docked last. Bringing the grid to the front of the z-order makes WinForms dock it
            ' last.
            Controls.Add(_Form)
            Controls.Add(_Grid)
            _Grid.BringToFront()
            ' The GUID column is still read from the cells by the SelectionChanged handler and by
            ' LoadBeobachtung.
            HideColumns(_Grid, "guid_daten")
            ' Every change of the current row reloads the form from the database. LoadBeobachtung
            ' and Navigate move the selection by setting CurrentCell and rely on this handler to
            ' fill the form.
            AddHandler _Grid.SelectionChanged, Sub()
                                                   NumSelected = _Grid.SelectedRows.Count
                                                   ' CurrentRow is Nothing while the list is empty, and
                                                   ' then the form keeps what it shows.
                                                   If _Grid.CurrentRow IsNot Nothing Then LoadRecord(_Grid.CurrentRow.Cells("guid_daten").Value.ToString())
                                               End Sub
        End Sub

        ''' <summary>The add-in whose records these are, and the category of its species.</summary>
        Protected MustOverride ReadOnly Property AddIn As clsEnums.eAddInType
        ''' <summary>
        ''' Filters the species list and is written as ID_Kategorie when a new record is inserted.
        ''' </summary>
        Protected MustOverride ReadOnly Property Kategorie As clsEnums.eKategorie

        ''' <summary>The ring shown; setting it lists that ring's records and shows the first.</summary>
        Public Property Ringnummer As String
            Get
                Return _Ringnummer
            End Get
            Set(value As String)
                ' Nothing becomes "". Every assignment, even of the same value, requeries both
                ' combo lists and the record list.
                _Ringnummer = If(value, "").Trim()
                RefreshForm(True)
            End Set
        End Property

        ''' <summary>
        ''' Enables or disables every control on the form panel. Store and Delete also check the
        ''' flag, so they do nothing while it is set, even when called directly.
        ''' </summary>
        Public Property IsWriteProtected As Boolean
            Get
                Return _IsWriteProtected
            End Get
            Set(value As Boolean)
                _IsWriteProtected = value
                EnableFields(_Form, Not value)
            End Set
        End Property

        ''' <summary>Lists the records (of the ring shown, else all) and shows the current one.</summary>
        Public Sub RefreshForm(Reload As Boolean)
            ' Without an application there is no database to read, so nothing is shown.
            If Application Is Nothing Then Exit Sub
            ' The combo lists are filled on the first call and again whenever Reload is True.
            ' Delete passes False, so the lists are not requeried.
            If _Art.DataSource Is Nothing OrElse Reload Then
                ' Only species of this control's category that are not hidden are offered. ORDER
                ' BY 2 sorts by the displayed name.
                Fill(_Art, "SELECT ID_Art AS Wert, Art_Wissenschaftlich AS Text FROM tblArten WHERE ID_Kategorie = @p0 AND NOT Flag_Ausgeblendet ORDER BY 2", CInt(Kategorie))
                Fill(_Ort, "SELECT GUID_Ort AS Wert, Ortsbezeichnung AS Text FROM tblGeometrie ORDER BY 2")
            End If
            ' The CASE shows Fundart 1 and 2 by name and any other value as Ortung. The LEFT JOINs
            ' keep records that have no species or place. When @p1 is "", the condition @p1 = ''
            ' is true and the ring filter has no effect. Sorting by ring, then date, then ID keeps
            ' each ring's records together in time order.
            _Grid.DataSource = Application.Database.GetDataTable("SELECT d.ID_Daten AS ""ID"", d.Ringnummer AS ""Ringnummer"", CASE d.Fundart WHEN 1 THEN 'Beringung' WHEN 2 THEN 'Wiederfund' " &
                "ELSE 'Ortung' END AS ""Fundart"", a.Art_Wissenschaftlich AS ""Art"", d.Datum AS ""Datum"", o.Ortsbezeichnung AS ""Ort"", d.GUID_Daten FROM tblDaten d " &
                "LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art LEFT JOIN tblGeometrie o ON o.GUID_Ort = d.GUID_Ort " &
                "WHERE d.ID_AddIn = @p0 AND d.Flag_Deleted = false AND (@p1 = '' OR d.Ringnummer = @p1) ORDER BY d.Ringnummer, d.Datum, d.ID_Daten", CInt(AddIn), _Ringnummer)
            ' With rows present, binding selects a row and the SelectionChanged handler loads it
            ' into the form.
            NumRows = _Grid.Rows.Count
            OnListRefreshed()
            ' With an empty list the form turns into a blank new ringing, so it never shows a
            ' record that is no longer listed.
            If NumRows = 0 Then Beringung_Add()
        End Sub

        ''' <summary>
        ''' Binds the combo to a query whose columns are named Wert (value) and Text (display). The
        ''' members are set before DataSource so the binding uses them straight away.
        ''' </summary>
        Private Sub Fill(Combo As ComboBox, SQL As String, ParamArray Values() As Object)
            Combo.DisplayMember = "Text"
            Combo.ValueMember = "Wert"
            Combo.DataSource = Application.Database.GetDataTable(SQL, Values)
        End Sub

        Private Sub LoadRecord(GUID_Daten As String)
            ' Rows(0) expects the GUID to exist in tblDaten.
            Dim Row As DataRow = Application.Database.GetDataTable("SELECT * FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten).Rows(0)
            _GUID_Daten = GUID_Daten
            ' A missing Fundart counts as a ringing.
            _Fundart = CInt(Standard.Components.NZ(Row("Fundart"), 1))
            ' The three names are indexed by _Fundart - 1, so Fundart 2 with ID_Daten 17 gives
            ' "Wiederfund (ID 17)". This expects Fundart to be 1 to 3.
            _Kopf.Text = {"Beringung", "Wiederfund", "Ortung"}(_Fundart - 1) & " (ID " & Row("ID_Daten").ToString() & ")"
            _Ring.Text = Standard.Components.NZ(Row("Ringnummer"), "").ToString()
            ' Only a ringing may change its ring number; recoveries and positions keep the ring of
            ' their ringing.
            _Ring.ReadOnly = _Fundart <> 1
            SetValue(_Art, Row("ID_Art"))
            SetValue(_Datum, Row("Datum"))
            SetValue(_Ort, Row("GUID_Ort"))
            ' Missing coordinates are shown as 0. This matches Store, which writes 0/0 as no
            ' position.
            _X.Value = CDec(Standard.Components.NZ(Row("X"), 0))
            _Y.Value = CDec(Standard.Components.NZ(Row("Y"), 0))
            _Bemerkung.Text = Standard.Components.NZ(Row("Bemerkung"), "").ToString()
        End Sub

        ''' <summary>Opens the record (e.g. from the list of observations).</summary>
        Public Sub LoadBeobachtung(GUID_Daten As String, ID_Daten As Integer)
            ' The ID is only looked up when no GUID is given, as in LoadBeobachtung("", 17).
            If GUID_Daten = "" Then GUID_Daten = Application.Database.GetDataTable("SELECT GUID_Daten FROM tblDaten WHERE ID_Daten = @p0", ID_Daten).Rows(0)(0).ToString()
            ' Setting the property filters the list to this record's ring and refreshes it. A
            ' record without a ring gives "", which lists all records.
            Ringnummer = Standard.Components.NZ(Application.Database.GetDataTable("SELECT Ringnummer FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten).Rows(0)(0), "").ToString()
            ' Setting CurrentCell fires SelectionChanged and so loads the matching record. If the
            ' GUID is not in the list, for example because it is deleted or belongs to another
            ' add-in, the row chosen by the refresh stays current.
            For Each Row As DataGridViewRow In _Grid.Rows
                If Row.Cells("guid_daten").Value.ToString() = GUID_Daten Then _Grid.CurrentCell = Row.Cells("Ringnummer")
            Next
        End Sub

        ''' <summary>Shows the records of the ring; False where no record holds that ring number.</summary>
        Public Function SearchItem(Text As String) As Boolean
            ' Counts the undeleted records of any Fundart with this ring in this add-in. On zero
            ' the filter is left unchanged and False is returned.
            If CLng(Application.Database.GetDataTable("SELECT COUNT(*) FROM tblDaten WHERE ID_AddIn = @p0 AND Ringnummer = @p1 AND Flag_Deleted = false", CInt(AddIn), Text.Trim()).Rows(0)(0)) = 0 Then Return False
            Ringnummer = Text
            Return True
        End Function

        ''' <summary>A new ringing in the form; KeepValues takes over species, date and place of the record shown.</summary>
        Private Sub NewRecord(Fundart As Integer, Ring As String, KeepValues As Boolean, X As Double, Y As Double)
            ' An empty key makes the next Store insert a new record.
            _GUID_Daten = ""
            _Fundart = Fundart
            ' Fundart 1 gives "Neue Beringung"; any other value gives "Neuer Wiederfund".
            _Kopf.Text = If(Fundart = 1, "Neue Beringung", "Neuer Wiederfund")
            _Ring.Text = Ring
            _Ring.ReadOnly = Fundart <> 1
            ' KeepValues keeps species, date, place and remark, while the coordinates are always
            ' replaced by the arguments.
            If Not KeepValues Then
                SetValue(_Art, DBNull.Value)
                SetValue(_Datum, Today)
                SetValue(_Ort, DBNull.Value)
                _Bemerkung.Text = ""
            End If
            _X.Value = CDec(X)
            _Y.Value = CDec(Y)
        End Sub

        ''' <summary>
        ''' Coordinates 0/0 mean the new ringing is stored without a position unless the user enters
        ''' one.
        ''' </summary>
        Public Sub Beringung_Add()
            NewRecord(1, "", False, 0, 0)
        End Sub

        ''' <summary>A new ringing; IsNewForm empties the form, else the values of the record shown stay.</summary>
        Public Sub Beringung_Create(IsNewForm As Boolean)
            ' IsNewForm True means the form is emptied, so it is passed on as KeepValues False.
            NewRecord(1, "", Not IsNewForm, 0, 0)
        End Sub

        ''' <summary>A recovery of the ring (at X/Y, WGS 84); refused with a message where the ring was never ringed.</summary>
        Public Function Wiederfund_Add(Ringnummer As String, X As Double, Y As Double) As Boolean
            ' Only an undeleted ringing (Fundart 1) of the same ring in this add-in permits a
            ' recovery. A Nothing ring is queried as "".
            If CLng(Application.Database.GetDataTable("SELECT COUNT(*) FROM tblDaten WHERE ID_AddIn = @p0 AND Fundart = 1 AND Ringnummer = @p1 AND Flag_Deleted = false",
                                                     CInt(AddIn), If(Ringnummer, "").Trim()).Rows(0)(0)) = 0 Then
                Application.ShowMsgBox_Error("Zur Ringnummer '" & Ringnummer & "' ist keine Beringung vorhanden; ein Wiederfund kann nicht erfasst werden.")
                Return False
            End If
            ' Species, place and remark of the record shown carry over, and the ring box becomes
            ' read-only because Fundart is 2.
            NewRecord(2, Ringnummer.Trim(), True, X, Y)
            Return True
        End Function

        ''' <summary>A recovery of the ring shown (or of the record shown); IsNewForm empties the other fields.</summary>
        Public Sub Wiederfund_Create(IsNewForm As Boolean, X As Double, Y As Double)
            ' The ring of the filter wins. When the list is unfiltered, the ring number in the
            ' form box is used.
            Dim Ring As String = If(_Ringnummer <> "", _Ringnummer, _Ring.Text)
            ' Date and remark are reset only when the recovery was accepted. Species and place
            ' stay in both cases.
            If Wiederfund_Add(Ring, X, Y) AndAlso IsNewForm Then
                SetValue(_Datum, Today)
                _Bemerkung.Text = ""
            End If
        End Sub

        ''' <summary>Stores the record of the form; a ringing needs a ring number not ringed before, every record a species.</summary>
        Public Function Store() As Boolean
            If IsWriteProtected Then Return False
            Dim Ring As String = _Ring.Text.Trim()
            ' SelectedValue is Nothing after NewRecord cleared the species with DBNull.
            If Ring = "" OrElse _Art.SelectedValue Is Nothing Then
                Application.ShowMsgBox_Error("Bitte geben Sie die Ringnummer und die Art an.")
                Return False
            End If
            ' Only ringings are checked, because recoveries and positions share their ring by
            ' design. The GUID condition excludes the record itself when it is updated; for a new
            ' record the key is "" and excludes nothing.
            If _Fundart = 1 AndAlso CLng(Application.Database.GetDataTable("SELECT COUNT(*) FROM tblDaten WHERE ID_AddIn = @p0 AND Fundart = 1 AND Ringnummer = @p1 AND GUID_Daten <> @p2 AND Flag_Deleted = false",
                                                                          CInt(AddIn), Ring, _GUID_Daten).Rows(0)(0)) > 0 Then
                Application.ShowMsgBox_Error("Der Ring '" & Ring & "' ist bereits beringt worden.")
                Return False
            End If
            ' Entries 0 to 10 match @p0 to @p10. Coordinates are stored as null only when both are
            ' 0: X 8.5 with Y 0 is stored as 8.5 and 0.
            Dim Values As Object() = {If(_GUID_Daten = "", Guid.NewGuid().ToString(), _GUID_Daten), CInt(Kategorie), _Art.SelectedValue, GetValue(_Datum), _Ort.SelectedValue,
                                      If(_X.Value = 0 AndAlso _Y.Value = 0, Nothing, CObj(CDbl(_X.Value))), If(_X.Value = 0 AndAlso _Y.Value = 0, Nothing, CObj(CDbl(_Y.Value))), _Bemerkung.Text, Ring, _Fundart, CInt(AddIn)}
            If _GUID_Daten = "" Then
                Application.Database.Execute("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, GUID_Ort, X, Y, Bemerkung, Ringnummer, Fundart, ID_AddIn) " &
                                             "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", Values)
            Else
                ' @p1, @p9 and @p10 are passed but not referenced, so category, Fundart and add-in
                ' of a stored record stay as they were.
                Application.Database.Execute("UPDATE tblDaten SET ID_Art = @p2, Datum = @p3, GUID_Ort = @p4, X = @p5, Y = @p6, Bemerkung = @p7, Ringnummer = @p8 WHERE GUID_Daten = @p0", Values)
            End If
            ' The field is set directly rather than through the property to avoid an extra
            ' refresh. LoadBeobachtung then sets the property, which lists this ring and selects
            ' the stored record by its GUID, new or old. The ID 0 is ignored because the GUID is
            ' never empty here.
            _Ringnummer = Ring
            LoadBeobachtung(CStr(Values(0)), 0)
            Return True
        End Function

        ''' <summary>Moves the record shown to the recycle bin.</summary>
        Public Sub Delete()
            ' A new, unstored record has nothing to delete.
            If IsWriteProtected OrElse _GUID_Daten = "" Then Exit Sub
            ' The record stays in the table with the flag set; every query in this control leaves
            ' out flagged records.
            Application.Database.Execute("UPDATE tblDaten SET Flag_Deleted = true WHERE GUID_Daten = @p0", _GUID_Daten)
            ' False keeps the combo lists. If the deleted record was the last one listed, the form
            ' becomes a new ringing.
            RefreshForm(False)
        End Sub

        ''' <summary>The next (Up) or previous (Down) record of the list.</summary>
        Public Sub Navigate(Navigation As clsEnums.eNavigation)
            If _Grid.Rows.Count = 0 Then Exit Sub
            ' Without a current row the index starts at -1, so either direction lands on the first
            ' row.
            Dim Index As Integer = If(_Grid.CurrentRow?.Index, -1)
            ' Up moves to the next row and Down to the previous one, clamped to the list: with 5
            ' rows and the last one current, Up stays on index 4.
            Index = If(Navigation = clsEnums.eNavigation.Up, Math.Min(_Grid.Rows.Count - 1, Index + 1), Math.Max(0, Index - 1))
            ' Setting CurrentCell fires SelectionChanged, which loads the record.
            _Grid.CurrentCell = _Grid.Rows(Index).Cells("Ringnummer")
        End Sub
    End Class

    ''' <summary>
    ''' Binds the ringing control to the BatBase add-in and the Saeugetiere category.
    ''' </summary>
    Public Class ctlBatBase
        Inherits ctlBeringung
        Public Sub New()
            MyBase.New("BatBase")
        End Sub
        Protected Overrides ReadOnly Property AddIn As clsEnums.eAddInType = clsEnums.eAddInType.BatBase
        Protected Overrides ReadOnly Property Kategorie As clsEnums.eKategorie = clsEnums.eKategorie.Saeugetiere
    End Class

    ''' <summary>
    ''' Binds the ringing control to the BirdBase add-in and the Voegel category.
    ''' </summary>
    Public Class ctlBirdBase
        Inherits ctlBeringung
        Public Sub New()
            MyBase.New("BirdBase")
        End Sub
        Protected Overrides ReadOnly Property AddIn As clsEnums.eAddInType = clsEnums.eAddInType.BirdBase
        Protected Overrides ReadOnly Property Kategorie As clsEnums.eKategorie = clsEnums.eKategorie.Voegel
    End Class
    ''' <summary>
    ''' Import Bewegungsdaten: the files of movement data to import (CSV with the columns Ringnummer, Datum, X and Y in
    ''' WGS 84, separated by semicolons or commas). "Importieren" stores each row as a position (Fundart 3) of the ringed
    ''' bird (BirdBase) and records the import; rows of a ring never ringed are skipped and counted.
    ''' </summary>
    Public Class ctlImportBirdBase
        Inherits ctlModul
        ''' <summary>
        ''' Files waiting for import or already imported. Status "bereit" marks a pending file;
        ''' after an import it holds the result text.
        ''' </summary>
        Private ReadOnly _Files As New DataTable
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridDateien",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>True while an import runs.</summary>
        Public Property IsDoWork As Boolean

        Public Sub New()
            MyBase.New("Import Bewegungsdaten")
            _Files.Columns.Add("Datei")
            _Files.Columns.Add("Status")
            _Grid.DataSource = _Files
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            AddToolButton(Tools, "Dateien hinzufügen", Sub()
                                                           ' Both filter choices allow several files at once,
                                                           ' and every chosen file is listed as pending.
                                                           Using Dialog As New OpenFileDialog With {.Multiselect = True, .Filter = "Bewegungsdaten (*.csv;*.txt)|*.csv;*.txt|Alle Dateien|*.*"}
                                                               If Dialog.ShowDialog(Me) = DialogResult.OK Then AddFiles(Dialog.FileNames)
                                                           End Using
                                                       End Sub)
            AddToolButton(Tools, "Entfernen", Sub()
                                                  ' Deleting the bound rows and then calling
                                                  ' AcceptChanges leaves the table holding only the
                                                  ' rows still shown.
                                                  For Each Row As DataGridViewRow In _Grid.SelectedRows
                                                      DirectCast(Row.DataBoundItem, DataRowView).Row.Delete()
                                                  Next
                                                  _Files.AcceptChanges()
                                              End Sub)
            AddToolButton(Tools, "Importieren", Sub() Import())
            Controls.Add(_Grid)
            ' The tool strip is docked at the top and the grid brought to the front, so the grid
            ' docks last and fills the space below.
            Controls.Add(Tools)
            _Grid.BringToFront()
        End Sub

        Public ReadOnly Property NumRows As Integer
            Get
                Return _Files.Rows.Count
            End Get
        End Property

        Public ReadOnly Property NumSelectedRows As Integer
            Get
                Return _Grid.SelectedRows.Count
            End Get
        End Property

        Public Sub AddFiles(FileNames As IEnumerable(Of String))
            For Each FileName As String In FileNames
                _Files.Rows.Add(FileName, "bereit")
            Next
        End Sub

        ''' <summary>Imports the files not imported yet; each file's status says how many rows were taken and skipped.</summary>
        Public Sub Import()
            ' The Finally block clears the flag even when a file cannot be read. The exception
            ' then ends the loop, and the files after it stay "bereit".
            IsDoWork = True
            Try
                ' The rows are copied to a list before their Status is changed inside the loop.
                ' Files whose status is a result, including "leer" or a missing-columns message,
                ' are not imported again on a later click.
                For Each File As DataRow In _Files.Rows.Cast(Of DataRow)().Where(Function(r) r("Status").ToString() = "bereit").ToList()
                    File("Status") = ImportFile(File("Datei").ToString())
                Next
            Finally
                IsDoWork = False
            End Try
        End Sub

        Private Function ImportFile(FileName As String) As String
            ' Blank lines are dropped, so the first non-blank line is taken as the header.
            Dim Lines As String() = IO.File.ReadAllLines(FileName).Where(Function(l) l.Trim() <> "").ToArray()
            If Lines.Length = 0 Then Return "leer"
            ' A semicolon anywhere in the header selects ";", otherwise "," is used:
            ' "Ringnummer;Datum;X;Y" gives ';'.
            Dim Separator As Char = If(Lines(0).Contains(";"), ";"c, ","c)
            Dim Header As List(Of String) = Lines(0).Split(Separator).Select(Function(h) h.Trim().ToLower()).ToList()
            ' Column order is free and matching ignores case: the header "Datum,Ringnummer,X,Y"
            ' gives the indexes {1, 0, 2, 3}.
            Dim Columns As Integer() = {"ringnummer", "datum", "x", "y"}.Select(Function(c) Header.IndexOf(c)).ToArray()
            If Columns.Contains(-1) Then Return "Spalten Ringnummer, Datum, X und Y fehlen"
            ' The import record is stored before any row is read, so a file whose rows are all
            ' skipped still leaves an import record. Its GUID_Import is written to every row
            ' inserted from the file.
            Dim Record As New Interfaces.clsImport(Application) With {.FileName = FileName, .ID_Importtyp = clsEnums.eImportTypes.Bewegungsdaten, .DateImport = Now, .Flag_Commit = True}
            Record.Store()
            Dim Taken, Skipped As Integer
            For Each Line As String In Lines.Skip(1)
                Dim Values As String() = Line.Split(Separator).Select(Function(v) v.Trim()).ToArray()
                ' The ringing is looked up for each row; its species and category are copied to
                ' the position.
                Dim Ringing As DataTable = Application.Database.GetDataTable("SELECT ID_Art, ID_Kategorie FROM tblDaten WHERE ID_AddIn = @p0 AND Fundart = 1 AND Ringnummer = @p1 AND Flag_Deleted = false",
                                                                             CInt(clsEnums.eAddInType.BirdBase), Values(Columns(0)))
                Dim Datum As Date, X, Y As Double
                ' Dates are parsed in German day.month.year form and coordinates with a decimal
                ' point. A value such as "8,4" fails to parse and its row is skipped.
                If Ringing.Rows.Count = 0 OrElse Not Date.TryParse(Values(Columns(1)), Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None, Datum) OrElse
                   Not Double.TryParse(Values(Columns(2)), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, X) OrElse
                   Not Double.TryParse(Values(Columns(3)), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Y) Then
                    Skipped += 1
                    Continue For
                End If
                ' Fundart 3 is written as a literal. Place and remark are left unset.
                Application.Database.Execute("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, X, Y, Ringnummer, Fundart, ID_AddIn, GUID_Import) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 3, @p7, @p8)",
                                             Guid.NewGuid().ToString(), Ringing.Rows(0)("ID_Kategorie"), Ringing.Rows(0)("ID_Art"), Datum, X, Y, Values(Columns(0)), CInt(clsEnums.eAddInType.BirdBase), Record.GUID_Import)
                Taken += 1
            Next
            ' Taken 10 and Skipped 2 give "10 importiert, 2 übersprungen (…)"; the skipped part is
            ' left out when nothing was skipped.
            Return Taken & " importiert" & If(Skipped > 0, ", " & Skipped & " übersprungen (unbekannter Ring oder ungültige Werte)", "")
        End Function
    End Class
    ''' <summary>The ring stock (tblRinge): rings made in series, issued to ringers (observers), listed and printed.</summary>
    Public Class clsRingbestand
        Public Property Application As clsApplication

        Public Sub New(Application As clsApplication)
            Me.Application = Application
        End Sub

        ''' <summary>Ringe anlegen: the rings Serie + number for each number from Von to Bis; returns how many were new.</summary>
        Public Function CreateRings(Serie As String, Von As Integer, Bis As Integer) As Integer
            ' Sums the affected-row counts. An existing ring hits ON CONFLICT DO NOTHING and adds
            ' 0, so the result counts only new rings. Serie "AB" from 5 to 7 gives AB5, AB6 and
            ' AB7; numbers are not zero-padded. When Von is greater than Bis the loop does not run
            ' and 0 is returned.
            Dim Count As Integer
            For Nummer As Integer = Von To Bis
                Count += Application.Database.Execute("INSERT INTO tblRinge (Ringnummer, Serie) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", Serie & Nummer, Serie)
            Next
            Return Count
        End Function

        ''' <summary>Ringausgabe: the rings of the series from Von to Bis go to the ringer; returns how many rings of the stock were issued.</summary>
        Public Function IssueRings(Serie As String, Von As Integer, Bis As Integer, GUID_Beobachter As String) As Integer
            ' Builds the ring numbers as CreateRings does. Math.Max turns a reversed range into an
            ' empty array, since Enumerable.Range throws on a negative count. Numbers not in the
            ' stock are not counted, and rings already issued get the new ringer and today's date.
            Return Application.Database.Execute("UPDATE tblRinge SET GUID_Beobachter = @p0, Datum_Ausgabe = current_date WHERE Ringnummer = ANY(@p1)", GUID_Beobachter,
                                                Enumerable.Range(Von, Math.Max(0, Bis - Von + 1)).Select(Function(n) Serie & n).ToArray())
        End Function

        ''' <summary>The stock: each ring, its ringer and whether a ringing uses it.</summary>
        Public Function Stock() As DataTable
            ' The Beringt flag looks at ringings of every add-in. Sorting by length before text
            ' puts AB9 ahead of AB10.
            Return Application.Database.GetDataTable("SELECT r.Ringnummer AS ""Ringnummer"", r.Serie AS ""Serie"", b.Name AS ""Beringer"", r.Datum_Ausgabe AS ""Ausgegeben am"", " &
                "EXISTS (SELECT 1 FROM tblDaten d WHERE d.Ringnummer = r.Ringnummer AND d.Fundart = 1 AND d.Flag_Deleted = false) AS ""Beringt"" " &
                "FROM tblRinge r LEFT JOIN tblBeobachter b ON b.GUID_Beobachter = r.GUID_Beobachter ORDER BY r.Serie, length(r.Ringnummer), r.Ringnummer")
        End Function

        ''' <summary>Asks for the series and numbers (and for an issue the ringer); False where cancelled.</summary>
        Private Function AskRange(Owner As IWin32Window, Title As String, WithRinger As Boolean, ByRef Serie As String, ByRef Von As Integer, ByRef Bis As Integer, ByRef GUID_Beobachter As String) As Boolean
            Using frm As New Form With {.Text = Title, .Width = 360, .Height = 230, .StartPosition = FormStartPosition.CenterParent}
                Dim SerieBox As New TextBox With {.Dock = DockStyle.Top, .Name = "txtSerie"}
                ' NumericUpDown starts at a minimum of 0, so both numbers are non-negative; the
                ' maximum fits in Integer for CInt.
                Dim VonBox As New NumericUpDown With {.Dock = DockStyle.Top, .Maximum = 999999999, .Name = "numVon"}
                Dim BisBox As New NumericUpDown With {.Dock = DockStyle.Top, .Maximum = 999999999, .Name = "numBis"}
                Dim Beringer As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .Name = "cboBeringer", .Visible = WithRinger,
                                                   .DisplayMember = "name", .ValueMember = "guid_beobachter"}
                ' The ringer list is only queried when the dialog is for an issue.
                If WithRinger Then Beringer.DataSource = Application.Database.GetDataTable("SELECT GUID_Beobachter, Name FROM tblBeobachter ORDER BY Name")
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                ' WinForms docks the last control in the collection first. In this reversed order
                ' the label ends up at the top, followed by Serie, Von, Bis and the ringer, with
                ' OK at the bottom.
                frm.Controls.AddRange({Beringer, BisBox, VonBox, SerieBox, New Label With {.Text = "Serie, erste und letzte Nummer" & If(WithRinger, ", Beringer", ""), .Dock = DockStyle.Top}, ok})
                ' On cancel, or when an issue has no ringer chosen, False is returned and the
                ' ByRef arguments keep their values.
                If frm.ShowDialog(Owner) <> DialogResult.OK OrElse (WithRinger AndAlso Beringer.SelectedValue Is Nothing) Then Return False
                Serie = SerieBox.Text.Trim()
                Von = CInt(VonBox.Value)
                Bis = CInt(BisBox.Value)
                ' "" when the ringer box is unused, as in the create dialog.
                GUID_Beobachter = If(Beringer.SelectedValue, "").ToString()
                Return True
            End Using
        End Function

        Public Sub ShowCreateDialog(Owner As IWin32Window)
            Dim Serie As String = "", Von, Bis As Integer, Beringer As String = ""
            If AskRange(Owner, "Ringe anlegen", False, Serie, Von, Bis, Beringer) Then Application.ShowMsgBox_Info(CreateRings(Serie, Von, Bis) & " Ringe wurden angelegt.")
        End Sub

        Public Sub ShowIssueDialog(Owner As IWin32Window)
            Dim Serie As String = "", Von, Bis As Integer, Beringer As String = ""
            If AskRange(Owner, "Ringausgabe", True, Serie, Von, Bis, Beringer) Then Application.ShowMsgBox_Info(IssueRings(Serie, Von, Bis, Beringer) & " Ringe wurden ausgegeben.")
        End Sub

        ''' <summary>Ringbestand öffnen: the stock in a list.</summary>
        Public Sub ShowStock(Owner As IWin32Window)
            Using frm As New Form With {.Text = "Ringbestand", .Width = 600, .Height = 420, .StartPosition = FormStartPosition.CenterParent}
                frm.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = Stock(), .Name = "gridRingbestand"})
                frm.ShowDialog(Owner)
            End Using
        End Sub

        ''' <summary>Ringliste: the issued rings by ringer in the system's print preview.</summary>
        Public Sub PrintRingList(Owner As IWin32Window)
            ' Rings without a ringer are left out. Each ringer gives a heading line followed by
            ' its indented rings, with "(beringt)" added where a ringing uses the ring. Groups
            ' appear in the order of the sorted stock.
            Dim Lines As List(Of String) = Stock().Rows.Cast(Of DataRow)().Where(Function(r) r("Beringer") IsNot DBNull.Value).GroupBy(Function(r) r("Beringer").ToString()).
                SelectMany(Function(g) {g.Key & ":"}.Concat(g.Select(Function(r) "    " & r("Ringnummer").ToString() & If(CBool(r("Beringt")), "  (beringt)", "")))).ToList()
            ' Shared by both handlers, so printing carries on over pages where the previous page
            ' stopped.
            Dim NextLine As Integer
            Using Document As New Drawing.Printing.PrintDocument, Preview As New PrintPreviewDialog With {.Document = Document, .Width = 800, .Height = 600}
                ' Resetting at BeginPrint makes every print run, such as the preview and then
                ' printing from it, start at the first line.
                AddHandler Document.BeginPrint, Sub() NextLine = 0
                AddHandler Document.PrintPage, Sub(sender, e)
                                                   Dim Y As Single = e.MarginBounds.Top
                                                   ' Lines are drawn until the list ends or the next
                                                   ' line would start below the bottom margin; each
                                                   ' line advances by the font height plus 2.
                                                   While NextLine < Lines.Count AndAlso Y < e.MarginBounds.Bottom
                                                       e.Graphics.DrawString(Lines(NextLine), SystemFonts.DefaultFont, Brushes.Black, e.MarginBounds.Left, Y)
                                                       Y += SystemFonts.DefaultFont.GetHeight(e.Graphics) + 2
                                                       NextLine += 1
                                                   End While
                                                   e.HasMorePages = NextLine < Lines.Count
                                               End Sub
                Preview.ShowDialog(Owner)
            End Using
        End Sub
    End Class
End Namespace
