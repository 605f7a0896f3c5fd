Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The records of the add-ins (tblDaten with ID_AddIn) of the types the module offers: a list of the records of the
    ''' type chosen (of the group GUID_Aufnahme and the place GUID_Ort where these are set) and a form for the record
    ''' shown: species, date, place, count, remark and the add-in's own fields (name and value, tblDatenDetails).
    ''' </summary>
    Public MustInherit Class ctlAddInModul
        Inherits ctlModul
        Private ReadOnly _Typen As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260, .Name = "cboAddInTyp", .FormattingEnabled = True}
        ''' <summary>
        ''' The hidden guid_daten column carries the key that a selection hands to LoadData; the
        ''' grid stays read-only, so editing happens only in the form beside it.
        ''' </summary>
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridAddIn",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Private ReadOnly _Form As New TableLayoutPanel With {.Dock = DockStyle.Right, .Width = 440, .ColumnCount = 2, .Padding = New Padding(8)}
        Private ReadOnly _Kopf As New Label With {.AutoSize = True, .Name = "lblAddIn"}
        Private ReadOnly _Art As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260, .Name = "cboArt"}
        Private ReadOnly _Datum As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120, .Name = "dtpDatum"}
        Private ReadOnly _Ort As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260, .Name = "cboOrt"}
        Private ReadOnly _Anzahl As New CountBox With {.Maximum = 1000000, .Width = 100, .Name = "numAnzahl"}
        Private ReadOnly _Bemerkung As New TextBox With {.Multiline = True, .Width = 260, .Height = 50, .Name = "txtBemerkung"}
        ''' <summary>
        ''' Free name/value pairs of the record, bound to _Werte; Store rewrites them all from this
        ''' table.
        ''' </summary>
        Private ReadOnly _Felder As New DataGridView With {.Width = 400, .Height = 160, .Name = "gridFelder"}
        ''' <summary>
        ''' Replaced by LoadData and NewRecord, both with the columns Feld and Wert, so Store can
        ''' read either the same way.
        ''' </summary>
        Private _Werte As New DataTable
        Private _AddInType As clsEnums.eAddInType
        ''' <summary>
        ''' Key of the record in the form; "" means an unsaved new record, which makes Store insert
        ''' under a fresh GUID instead of updating.
        ''' </summary>
        Private _GUID_Daten As String = ""
        Private _IsWriteProtected As Boolean
        Public Property GUID_Aufnahme As String = ""
        ''' <summary>
        ''' "" lists the records of every place; otherwise NewRecord also preselects this place.
        ''' </summary>
        Public Property GUID_Ort As String = ""

        Protected Sub New(ModulName As String)
            MyBase.New(ModulName)
            ' AddInTypes is read here, before any constructor of the derived class has run, so the
            ' overrides must return fixed values that need none of their own fields.
            _Typen.Items.AddRange(AddInTypes.Cast(Of Object)().ToArray())
            ' Shows each type by its Description instead of its member name.
            AddHandler _Typen.Format, Sub(sender, e) e.Value = clsEnums.GetEnumDescription(CType(e.ListItem, clsEnums.eAddInType))
            ' Only a choice the user commits goes through the AddInType setter; the setter's own
            ' assignment to SelectedItem raises no SelectionChangeCommitted, so there is no loop.
            AddHandler _Typen.SelectionChangeCommitted, Sub() AddInType = CType(_Typen.SelectedItem, clsEnums.eAddInType)
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            Tools.Controls.Add(_Typen)
            AddToolButton(Tools, "Neu", Sub() NewRecord())
            AddToolButton(Tools, "Speichern", Sub() Store())
            _Form.Controls.Add(_Kopf)
            _Form.SetColumnSpan(_Kopf, 2)
            ' Each pair is a caption and its editor; with two columns the panel puts each caption
            ' at the left and its editor at the right, one row per field. The asterisk marks the
            ' species, the one field Store requires.
            For Each Field In {({"Art *", _Art}), ({"Datum", _Datum}), ({"Ort", _Ort}), ({"Anzahl", _Anzahl}), ({"Bemerkung", _Bemerkung}), ({"Felder", _Felder})}
                _Form.Controls.Add(New Label With {.Text = CStr(Field(0)), .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)})
                _Form.Controls.Add(CType(Field(1), Control))
            Next
            Controls.Add(_Form)
            Controls.Add(_Grid)
            Controls.Add(Tools)
            ' Docking is laid out from the last control in Controls to the first, so bringing the
            ' fill grid to the front makes it dock last and take only the space the toolbar and
            ' the form leave.
            _Grid.BringToFront()
            ' The unquoted GUID_Daten of the query comes back as guid_daten, while the quoted
            ' aliases keep their case; all lookups of this column use the lower-case name.
            HideColumns(_Grid, "guid_daten")
            AddHandler _Grid.SelectionChanged, Sub() If _Grid.CurrentRow IsNot Nothing Then LoadData(_Grid.CurrentRow.Cells("guid_daten").Value.ToString())
            KeepEmptyRow(_Felder, "Feld")
            ' Sets the field directly instead of the property, so nothing is queried while the
            ' control is built; the first list appears only when RefreshData is called.
            _AddInType = AddInTypes.First()
            _Typen.SelectedItem = _AddInType
        End Sub

        ''' <summary>The add-in types this module keeps; the first is shown at start.</summary>
        Protected MustOverride ReadOnly Property AddInTypes As clsEnums.eAddInType()

        ''' <summary>
        ''' Called by the AddInType setter after the new type is listed, and only when the value
        ''' really changed.
        ''' </summary>
        Protected Overridable Sub OnAddInTypeChanged()
        End Sub

        ''' <summary>The type whose records are shown; a change lists them.</summary>
        Public Property AddInType As clsEnums.eAddInType
            Get
                Return _AddInType
            End Get
            Set(value As clsEnums.eAddInType)
                ' Computed before the assignment; setting the same type still reloads the list and
                ' combos, but the hook then stays silent.
                Dim Changed As Boolean = value <> _AddInType
                _AddInType = value
                _Typen.SelectedItem = value
                RefreshData(True)
                If Changed Then OnAddInTypeChanged()
            End Set
        End Property

        Public Property IsWriteProtected As Boolean
            Get
                Return _IsWriteProtected
            End Get
            Set(value As Boolean)
                _IsWriteProtected = value
                RefreshEnabled()
            End Set
        End Property

        ''' <summary>The form can be edited unless write protection is on.</summary>
        Public Sub RefreshEnabled()
            ' Only the form is switched; the grid stays usable, so records can still be browsed
            ' under write protection.
            EnableFields(_Form, Not _IsWriteProtected)
        End Sub

        Public Sub RefreshDesign()
            _Typen.SelectedItem = _AddInType
        End Sub

        ''' <summary>Lists the records of the type and shows the current one (a new one where there is none).</summary>
        Public Sub RefreshData(Reload As Boolean)
            ' Without an application (e.g. in the designer) nothing is loaded.
            If Application Is Nothing Then Exit Sub
            ' The species and place lists are read on the first call or when Reload is set; hidden
            ' species are left out of the choice.
            If _Art.DataSource Is Nothing OrElse Reload Then
                _Art.DisplayMember = "text"
                _Art.ValueMember = "wert"
                _Art.DataSource = Application.Database.GetDataTable("SELECT ID_Art AS Wert, Art_Wissenschaftlich AS Text FROM tblArten WHERE NOT Flag_Ausgeblendet ORDER BY 2")
                _Ort.DisplayMember = "text"
                _Ort.ValueMember = "wert"
                _Ort.DataSource = Application.Database.GetDataTable("SELECT GUID_Ort AS Wert, Ortsbezeichnung AS Text FROM tblGeometrie ORDER BY 2")
            End If
            ' Taken before the grid is refilled, so the record shown can be chosen again
            ' afterwards.
            Dim Current As String = _GUID_Daten
            ' Deleted records are left out and the list runs by ID_Daten. E.g. GUID_Aufnahme ""
            ' and GUID_Ort "X" list the records of the type at place X from every group.
            _Grid.DataSource = Application.Database.GetDataTable("SELECT d.ID_Daten AS ""ID"", a.Art_Wissenschaftlich AS ""Art"", d.Datum AS ""Datum"", o.Ortsbezeichnung AS ""Ort"", " &
                "d.Anzahl AS ""Anzahl"", d.GUID_Daten FROM tblDaten d LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art LEFT JOIN tblGeometrie o ON o.GUID_Ort = d.GUID_Ort " &
                "WHERE d.ID_AddIn = @p0 AND d.Flag_Deleted = false AND (@p1 = '' OR d.GUID_Group = @p1) AND (@p2 = '' OR d.GUID_Ort = @p2) ORDER BY d.ID_Daten",
                CInt(_AddInType), GUID_Aufnahme, GUID_Ort)
            If _Grid.Rows.Count = 0 Then
                ' With nothing to list, the form switches to an empty new record instead of
                ' keeping the last one shown.
                NewRecord()
            Else
                ' Keeps the record shown if it is still listed, else shows the first row; after
                ' Store this reselects the record just saved.
                LoadData(If(_Grid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) r.Cells("guid_daten").Value.ToString() = Current), Current, _Grid.Rows(0).Cells("guid_daten").Value.ToString()))
            End If
        End Sub

        Public Sub RefreshList(Reload As Boolean)
            RefreshData(Reload)
        End Sub

        ''' <summary>Shows the record; its type becomes the type shown.</summary>
        Public Sub LoadData(GUID_Daten As String)
            Dim Found As DataTable = Application.Database.GetDataTable("SELECT * FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten)
            ' An unknown key leaves the form as it was.
            If Found.Rows.Count = 0 Then Exit Sub
            Dim Row As DataRow = Found.Rows(0)
            ' A record of another type that this module offers: the key is set first, then the
            ' setter lists the new type, and its RefreshData finds the key and calls LoadData
            ' again, which then passes this test and fills the form. Records of types the module
            ' does not offer are shown under the current type.
            If CInt(Row("ID_AddIn")) <> _AddInType AndAlso AddInTypes.Contains(CType(CInt(Row("ID_AddIn")), clsEnums.eAddInType)) Then
                _GUID_Daten = GUID_Daten
                AddInType = CType(CInt(Row("ID_AddIn")), clsEnums.eAddInType)
                Exit Sub
            End If
            _GUID_Daten = GUID_Daten
            ' E.g. the type's description followed by " (ID 42)".
            _Kopf.Text = clsEnums.GetEnumDescription(_AddInType) & " (ID " & Row("ID_Daten").ToString() & ")"
            SetValue(_Art, Row("ID_Art"))
            SetValue(_Datum, Row("Datum"))
            SetValue(_Ort, Row("GUID_Ort"))
            SetValue(_Anzahl, Row("Anzahl"))
            _Bemerkung.Text = Standard.Components.NZ(Row("Bemerkung"), "").ToString()
            ' The quoted aliases keep the names Feld and Wert that Store reads back.
            _Werte = Application.Database.GetDataTable("SELECT Feld AS ""Feld"", Wert AS ""Wert"" FROM tblDatenDetails WHERE GUID_Daten = @p0 ORDER BY Feld", GUID_Daten)
            _Felder.DataSource = _Werte
        End Sub

        Public Sub LoadBeobachtung(GUID_Daten As String)
            LoadData(GUID_Daten)
        End Sub

        ''' <summary>An empty record of the type shown, at the place GUID_Ort where it is set.</summary>
        Public Sub NewRecord()
            _GUID_Daten = ""
            _Kopf.Text = "Neu: " & clsEnums.GetEnumDescription(_AddInType)
            SetValue(_Art, DBNull.Value)
            SetValue(_Datum, Today)
            ' The place defaults to the GUID_Ort filter, or to none where it is "".
            SetValue(_Ort, If(GUID_Ort = "", DBNull.Value, CObj(GUID_Ort)))
            SetValue(_Anzahl, 1)
            _Bemerkung.Text = ""
            _Werte = New DataTable
            _Werte.Columns.Add("Feld")
            _Werte.Columns.Add("Wert")
            _Felder.DataSource = _Werte
        End Sub

        ''' <summary>Stores the record of the form with its fields; the species is required, nothing is stored under write protection.</summary>
        Public Function Store() As Boolean
            If _IsWriteProtected Then
                Application.ShowMsgBox_Error("Die Daten sind schreibgeschützt und werden nicht gespeichert.")
                Return False
            End If
            If _Art.SelectedValue Is Nothing Then
                Application.ShowMsgBox_Error("Bitte wählen Sie eine Art aus.")
                Return False
            End If
            EndGridEdit(_Felder)
            ' The indices match the parameters: @p0 the key (a new GUID for a new record), @p1
            ' species, @p2 date, @p3 place, @p4 count, @p5 remark, @p6 type, @p7 group. The UPDATE
            ' uses only @p0 to @p5, so the type and group of an existing record never change.
            Dim Values As Object() = {If(_GUID_Daten = "", Guid.NewGuid().ToString(), _GUID_Daten), _Art.SelectedValue, GetValue(_Datum), _Ort.SelectedValue, GetValue(_Anzahl),
                                      _Bemerkung.Text, CInt(_AddInType), If(GUID_Aufnahme = "", Nothing, GUID_Aufnahme)}
            If _GUID_Daten = "" Then
                ' INSERT ... SELECT copies ID_Kategorie from the species' row; where no tblArten
                ' row has this ID_Art, no record is inserted.
                Application.Database.Execute("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, GUID_Ort, Anzahl, Bemerkung, ID_AddIn, GUID_Group) " &
                                             "SELECT @p0, ID_Kategorie, @p1, @p2, @p3, @p4, @p5, @p6, @p7 FROM tblArten WHERE ID_Art = @p1", Values)
            Else
                Application.Database.Execute("UPDATE tblDaten SET ID_Art = @p1, Datum = @p2, GUID_Ort = @p3, Anzahl = @p4, Bemerkung = @p5 WHERE GUID_Daten = @p0", Values)
            End If
            ' The details are replaced as a whole: all old rows go, then the current ones are
            ' inserted.
            Application.Database.Execute("DELETE FROM tblDatenDetails WHERE GUID_Daten = @p0", Values(0))
            ' Deleted rows are skipped because their fields can no longer be read; rows with a
            ' blank name are dropped and names are trimmed.
            For Each Feld As DataRow In _Werte.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Standard.Components.NZ(r("Feld"), "").ToString().Trim() <> "")
                ' A row that conflicts with one already stored is skipped instead of raising an
                ' error.
                Application.Database.Execute("INSERT INTO tblDatenDetails (GUID_Daten, Feld, Wert) VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING", Values(0), Feld("Feld").ToString().Trim(), Feld("Wert"))
            Next
            ' Keeps the key, so a second Store updates instead of inserting again and RefreshData
            ' reselects this record.
            _GUID_Daten = CStr(Values(0))
            ' Refreshes the list without reading the species and place lists again.
            RefreshData(False)
            Return True
        End Function

        ''' <summary>Moves through the records of the type: first, last, next (Up), previous (Down); GoTo_Position shows the current one.</summary>
        Public Sub Navigate(Navigation As clsEnums.eNavigation)
            If _Grid.Rows.Count = 0 Then
                ' With an empty list RefreshData opens a new record, or shows the first one if
                ' records have appeared since.
                RefreshData(False)
                Exit Sub
            End If
            ' Without a current row the count starts from row 0.
            Dim Index As Integer = If(_Grid.CurrentRow?.Index, 0)
            Select Case Navigation
                Case clsEnums.eNavigation.GoTo_First : Index = 0
                Case clsEnums.eNavigation.GoTo_Last : Index = _Grid.Rows.Count - 1
                ' Up moves to the next row and Down to the previous one, each clamped. E.g. with 5
                ' rows, Up at index 4 stays at 4 and Down at 0 stays at 0; GoTo_Position keeps the
                ' index and so reselects the current row.
                Case clsEnums.eNavigation.Up : Index = Math.Min(_Grid.Rows.Count - 1, Index + 1)
                Case clsEnums.eNavigation.Down : Index = Math.Max(0, Index - 1)
            End Select
            ' Moving the current cell to another row changes the selection, and the
            ' SelectionChanged handler then loads that record.
            _Grid.CurrentCell = _Grid.Rows(Index).Cells("ID")
        End Sub

        Public Sub Navigate(Navigation As clsEnums.eNavigation, AddIn As clsEnums.eAddInType)
            ' A type this module does not offer is ignored, and the move happens in the current
            ' type.
            If AddIn <> _AddInType AndAlso AddInTypes.Contains(AddIn) Then AddInType = AddIn
            Navigate(Navigation)
        End Sub
    End Class

    ''' <summary>Erweiterungen: the records of the other add-ins.</summary>
    Public Class ctlZusatzmodule
        Inherits ctlAddInModul
        ''' <summary>
        ''' Raised through OnAddInTypeChanged, so only on a real change of type.
        ''' </summary>
        Public Event AddInTypeChanged()
        Public Sub New()
            MyBase.New("Erweiterungen")
        End Sub
        Protected Overrides ReadOnly Property AddInTypes As clsEnums.eAddInType()
            Get
                Return {clsEnums.eAddInType.Knalfroschtierbeobachtung, clsEnums.eAddInType.Knallfroschlaichzeitenkarte}
            End Get
        End Property
        Protected Overrides Sub OnAddInTypeChanged()
            RaiseEvent AddInTypeChanged()
        End Sub
    End Class

    ''' <summary>Monitoring Wolf: the wolf records of their kinds (details, nests, territories, dead finds, ...).</summary>
    Public Class ctlMonitoring
        Inherits ctlAddInModul
        Public Sub New()
            MyBase.New("Monitoring Wolf")
        End Sub
        Protected Overrides ReadOnly Property AddInTypes As clsEnums.eAddInType()
            Get
                ' Monitoring_Wolf comes first, so it is the start type, followed by every other
                ' member whose name begins with "Monitoring", in the order of the enum values.
                Return {clsEnums.eAddInType.Monitoring_Wolf}.Concat(
                    [Enum].GetValues(GetType(clsEnums.eAddInType)).Cast(Of clsEnums.eAddInType)().Where(Function(t) t.ToString().StartsWith("Monitoring") AndAlso t <> clsEnums.eAddInType.Monitoring_Wolf)).ToArray()
            End Get
        End Property
        ''' <summary>
        ''' Another name for AddInType, with the same reload on assignment.
        ''' </summary>
        Public Property ID_AddIn As clsEnums.eAddInType
            Get
                Return AddInType
            End Get
            Set(value As clsEnums.eAddInType)
                AddInType = value
            End Set
        End Property
    End Class

    ''' <summary>Fischkataster: the records of surveys and fish observations.</summary>
    Public Class ctlFischkataster
        Inherits ctlAddInModul
        Public Sub New()
            MyBase.New("Fischkataster")
        End Sub
        Protected Overrides ReadOnly Property AddInTypes As clsEnums.eAddInType()
            Get
                ' Fischkataster comes first and is shown at start.
                Return {clsEnums.eAddInType.Fischkataster, clsEnums.eAddInType.FischkatasterAufnahme, clsEnums.eAddInType.FischkatasterBeobachtung}
            End Get
        End Property
    End Class
    ''' <summary>
    ''' FFH-Monitoring: the monitoring sites (places of the type FFH site, ID_Ortstyp 14) and the assessments of the site
    ''' chosen (tblFFHBewertungen), of its habitat types (Lebensraumtypen) or of its species (Arten): year, habitat type or
    ''' species, assessment A/B/C, expert assessment with its reason and value; edited in the grid and stored.
    ''' </summary>
    Public Class ctlFFHMonitoring
        Inherits ctlModul
        Public Event MonitoringTypeChanged()
        Public Event BewertungenLoaded()
        ''' <summary>
        ''' Raised only when the user commits a state; the control does not change the program's
        ''' state itself.
        ''' </summary>
        Public Event SetBundesland(Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender)
        ''' <summary>The place type of the FFH sites.</summary>
        Public Const cOrtstypFFHGebiet As Integer = 14
        Private ReadOnly _Bundesland As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200, .Name = "cboBundesland", .FormattingEnabled = True}
        Private ReadOnly _Typ As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180, .Name = "cboMonitoringtyp"}
        Private ReadOnly _Gebiete As New DataGridView With {.Dock = DockStyle.Left, .Width = 300, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridFFHGebiete",
                                                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>
        ''' Columns are not generated; RefreshCombos defines them, so GUID_Bewertung stays in the
        ''' data but is never shown.
        ''' </summary>
        Private ReadOnly _Bewertungen As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .Name = "gridBewertungen"}
        ''' <summary>
        ''' Holds the assessments of one site; Store reads the state of its rows (added, changed,
        ''' deleted).
        ''' </summary>
        Private _Werte As New DataTable
        Public Property IsWriteProtected As Boolean

        Public Sub New()
            MyBase.New("FFH-Monitoring")
            ' Distinct drops repeated values, so members that share one number appear only once.
            _Bundesland.Items.AddRange([Enum].GetValues(GetType(NORNERIO.Standard.BaseClasses.Enums.eBundeslaender)).Cast(Of Object)().Distinct().ToArray())
            AddHandler _Bundesland.Format, Sub(sender, e) e.Value = clsEnums.GetEnumDescription(CType(e.ListItem, NORNERIO.Standard.BaseClasses.Enums.eBundeslaender))
            AddHandler _Bundesland.SelectionChangeCommitted, Sub() RaiseEvent SetBundesland(CType(_Bundesland.SelectedItem, NORNERIO.Standard.BaseClasses.Enums.eBundeslaender))
            _Typ.Items.AddRange({"Lebensraumtypen", "Arten"})
            ' Starts with the habitat types.
            _Typ.SelectedIndex = 0
            ' A change of kind rebuilds the columns, since the ID column's header and choice list
            ' depend on it, and reloads the assessments.
            AddHandler _Typ.SelectionChangeCommitted, Sub()
                                                          RefreshControl(True)
                                                          RaiseEvent MonitoringTypeChanged()
                                                      End Sub
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            Tools.Controls.AddRange({_Bundesland, _Typ})
            AddToolButton(Tools, "Speichern", Sub() Store())
            HideColumns(_Gebiete, "guid_ort")
            ' Choosing a site loads its assessments.
            AddHandler _Gebiete.SelectionChanged, Sub() LoadBewertungen()
            KeepEmptyRow(_Bewertungen, "ID")
            Controls.Add(_Bewertungen)
            Controls.Add(_Gebiete)
            Controls.Add(Tools)
            ' As in the add-in module, the fill grid is brought to the front so it docks last,
            ' beside the list of sites.
            _Bewertungen.BringToFront()
        End Sub

        ''' <summary>
        ''' A choice cell (habitat type, species, A/B/C) that shows the text of its value and stores the value of the text
        ''' chosen or typed (Mono's own shows the value and reads the text as the value).
        ''' </summary>
        Private Class ChoiceCell
            Inherits DataGridViewComboBoxCell

            ''' <summary>The entry of the column's choice list whose column Member holds Value; Nothing where none does.</summary>
            Private Function Entry(Member As String, Value As Object) As DataRow
                ' Equals compares the boxed values by type as well as value, so the cell value and
                ' the list value must have the same type: Integer 2 does not equal Long 2 or "2".
                ' This is why the grade list has an Integer column and the query casts the grades
                ' to integer.
                Return DirectCast(DirectCast(OwningColumn, DataGridViewComboBoxColumn).DataSource, DataTable).Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) r(Member).Equals(Value))
            End Function

            Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As ComponentModel.TypeConverter,
                                                           formattedValueTypeConverter As ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
                ' E.g. value 2 in the Bewertung column finds the row {2, "B"} and shows "B"; a
                ' value not in the list falls back to the base formatting.
                Dim Match As DataRow = If(value Is Nothing, Nothing, Entry(ValueMember, value))
                Return If(Match Is Nothing, MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context), Match(DisplayMember).ToString())
            End Function

            Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As ComponentModel.TypeConverter, valueTypeConverter As ComponentModel.TypeConverter) As Object
                ' E.g. "B" gives 2; text that is not in the list gives DBNull, which clears the
                ' cell.
                Dim Match As DataRow = Entry(DisplayMember, If(formattedValue, "").ToString())
                Return If(Match Is Nothing, DBNull.Value, Match(ValueMember))
            End Function
        End Class

        ''' <summary>Whether the species are assessed (else the habitat types).</summary>
        Public ReadOnly Property IsArten As Boolean
            Get
                ' Index 1 is "Arten" in the order the items were added.
                Return _Typ.SelectedIndex = 1
            End Get
        End Property

        Private ReadOnly Property GUID_Ort As String
            Get
                ' "" where no site row is current or its key is empty.
                Return If(_Gebiete.CurrentRow?.Cells("guid_ort").Value?.ToString(), "")
            End Get
        End Property

        ''' <summary>The state of the program, and the habitat types or species the assessments choose from.</summary>
        Public Sub RefreshCombos()
            If Application Is Nothing Then Exit Sub
            ' Selecting in code raises no SelectionChangeCommitted, so SetBundesland is not raised
            ' here.
            _Bundesland.SelectedItem = Application.System.Bundesland
            ' The columns are rebuilt each time, since the ID column depends on IsArten.
            _Bewertungen.Columns.Clear()
            Dim Bewertungen As DataTable = New DataTable
            Bewertungen.Columns.Add("Wert", GetType(Integer))
            Bewertungen.Columns.Add("Text")
            ' The grades A, B and C are stored as 1, 2 and 3.
            For Each Stufe In {({1, "A"}), ({2, "B"}), ({3, "C"})}
                Bewertungen.Rows.Add(Stufe)
            Next
            _Bewertungen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Jahr", .HeaderText = "Jahr", .Name = "Jahr"})
            ' The species list includes hidden species, unlike the add-in form; COALESCE keeps the
            ' code as the label where a habitat type has no Bezeichnung, since concatenating with
            ' NULL gives NULL.
            _Bewertungen.Columns.Add(New DataGridViewComboBoxColumn With {.CellTemplate = New ChoiceCell, .DataPropertyName = "ID", .HeaderText = If(IsArten, "Art", "Lebensraumtyp"), .Name = "ID", .Width = 220,
                .DisplayMember = "text", .ValueMember = "wert", .DataSource = Application.Database.GetDataTable(If(IsArten,
                "SELECT ID_Art AS Wert, Art_Wissenschaftlich AS Text FROM tblArten ORDER BY 2", "SELECT ID_LRT AS Wert, CodeFFH || ' ' || COALESCE(Bezeichnung, '') AS Text FROM tblFFHLRT ORDER BY CodeFFH"))})
            _Bewertungen.Columns.Add(New DataGridViewComboBoxColumn With {.CellTemplate = New ChoiceCell, .DataPropertyName = "Bewertung", .HeaderText = "Bewertung", .Name = "Bewertung", .DisplayMember = "Text", .ValueMember = "Wert", .DataSource = Bewertungen})
            _Bewertungen.Columns.Add(New DataGridViewComboBoxColumn With {.CellTemplate = New ChoiceCell, .DataPropertyName = "Gutachterlich", .HeaderText = "Gutachterlich", .Name = "Gutachterlich", .DisplayMember = "Text", .ValueMember = "Wert", .DataSource = Bewertungen.Copy()})
            _Bewertungen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Begruendung", .HeaderText = "Begründung", .Name = "Begruendung", .Width = 200})
            _Bewertungen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Wert", .HeaderText = "Wert", .Name = "Wert"})
        End Sub

        ''' <summary>The sites, and the assessments of the site chosen.</summary>
        Public Sub RefreshControl(Reload As Boolean)
            If Application Is Nothing Then Exit Sub
            ' The columns are built on the first call or when Reload is set.
            If Reload OrElse _Bewertungen.Columns.Count = 0 Then RefreshCombos()
            ' Taken before the site list is replaced, so the same site can be selected again by
            ' its key.
            Dim Current As String = GUID_Ort
            _Gebiete.DataSource = Application.Database.GetDataTable("SELECT Ortsbezeichnung AS ""FFH-Gebiet"", GUID_Ort FROM tblGeometrie WHERE ID_Ortstyp = @p0 ORDER BY Ortsbezeichnung", cOrtstypFFHGebiet)
            For Each Row As DataGridViewRow In _Gebiete.Rows
                If Row.Cells("guid_ort").Value.ToString() = Current Then _Gebiete.CurrentCell = Row.Cells("FFH-Gebiet")
            Next
            ' Loads the assessments of whatever site is current after the reselection.
            LoadBewertungen()
        End Sub

        Private Sub LoadBewertungen()
            ' Without columns there is nothing to bind them to.
            If Application Is Nothing OrElse _Bewertungen.Columns.Count = 0 Then Exit Sub
            ' Lists only the rows of the kind shown, those with ID_Art for species or with ID_LRT
            ' for habitat types, newest year first.
            _Werte = Application.Database.GetDataTable("SELECT GUID_Bewertung AS ""GUID_Bewertung"", Jahr AS ""Jahr"", " & If(IsArten, "ID_Art", "ID_LRT") & " AS ""ID"", Bewertung::integer AS ""Bewertung"", " &
                "Bewertung_Gutachterlich::integer AS ""Gutachterlich"", Gutachterlich_Begruendung AS ""Begruendung"", Wert AS ""Wert"" FROM tblFFHBewertungen " &
                "WHERE GUID_Ort = @p0 AND " & If(IsArten, "ID_Art", "ID_LRT") & " IS NOT NULL ORDER BY Jahr DESC", GUID_Ort)
            _Bewertungen.DataSource = _Werte
            ' The grid can be edited only with a site chosen and write protection off.
            _Bewertungen.ReadOnly = GUID_Ort = "" OrElse IsWriteProtected
            RaiseEvent BewertungenLoaded()
        End Sub

        ''' <summary>Stores the new and changed assessments of the site and removes the deleted ones; nothing under write protection.</summary>
        Public Function Store() As Boolean
            ' Returns False without a message, unlike the add-in module.
            If IsWriteProtected OrElse GUID_Ort = "" Then Return False
            EndGridEdit(_Bewertungen)
            ' The rows are copied to a list before any are changed, so the loop runs over a fixed
            ' set.
            For Each Row As DataRow In _Werte.Rows.Cast(Of DataRow)().ToList()
                Select Case Row.RowState
                    Case DataRowState.Deleted
                        ' A deleted row keeps only its Original version, so the key is read from
                        ' there.
                        Application.Database.Execute("DELETE FROM tblFFHBewertungen WHERE GUID_Bewertung = @p0", Row("GUID_Bewertung", DataRowVersion.Original))
                    Case DataRowState.Added, DataRowState.Modified
                        ' Rows with no species or habitat type are not stored, and the reload
                        ' below discards them.
                        If Row("ID") Is DBNull.Value Then Continue For
                        ' A new row passes its empty key; an empty year becomes the current year
                        ' and an empty grade becomes 0.
                        Dim Bewertung As New clsFFHLRTBewertung(Application, Standard.Components.NZ(Row("GUID_Bewertung"), "").ToString()) With {
                            .GUID_Ort = GUID_Ort, .Jahr = CInt(Standard.Components.NZ(Row("Jahr"), Today.Year)), .Bewertung = CInt(Standard.Components.NZ(Row("Bewertung"), 0)),
                            .Bewertung_Gutachterlich = CInt(Standard.Components.NZ(Row("Gutachterlich"), 0)), .Gutachterlich_Begruendung = Standard.Components.NZ(Row("Begruendung"), "").ToString(),
                            .Wert = Standard.Components.NZ(Row("Wert"), "").ToString()}
                        ' The chosen ID is stored as a species or as a habitat type, depending on
                        ' the kind shown.
                        If IsArten Then Bewertung.ID_Art = CInt(Row("ID")) Else Bewertung.ID_LRT = CInt(Row("ID"))
                        Bewertung.Store()
                End Select
            Next
            ' Reloading clears the row states, so a second Store writes nothing again.
            LoadBewertungen()
            Return True
        End Function
    End Class
End Namespace
