Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The list of the observations (tblDaten) with their species, observer and place: at most MaxListCount
    ''' rows, filtered by FilterText and by the user's restrictions. A double click opens an observation, the
    ''' context menu holds the other actions on the selected rows.
    ''' </summary>
    Public Class ctlListe
        Inherits ctlModul
        Public Event ListLoaded(Title As String, BackCommand As String)
        Public Event SelectionChanged()
        Public Event ShowAddIn(GUID_Daten As String, ID_AddIn As Integer)
        Public Event ShowEingabe(GUID_Daten As String)
        Public Event ShowOrt(GUID_Ort As String)
        Public Event ShowInOverViewMap(Beobachtungen As List(Of clsBeobachtungData))
        Public Event ShowMasterDataSQL()
        Public Event AddToEtikettendruck(GUIDs_Daten As List(Of String))
        Public Event ShowInMap(GUID_Daten As String, GUID_Ort As String)
        Public Event RunUserCode(Prozedur As String)

        ''' <summary>The columns of the list; the names are quoted, as PostgreSQL would otherwise give them in lower case.</summary>
        Private Const cSelect As String = "SELECT tblDaten.ID_Daten AS ""ID_Daten"", tblArten.Art_Wissenschaftlich AS ""Art"", tblArten.Art_Deutsch AS ""Deutscher Name"", " &
            "tblDaten.Datum AS ""Datum"", tblBeobachter.Name AS ""Beobachter"", tblGeometrie.Ortsbezeichnung AS ""Ort"", tblDaten.Anzahl AS ""Anzahl"", " &
            "tblDaten.Bemerkung AS ""Bemerkung"", tblDaten.GUID_Daten AS ""GUID_Daten"", tblDaten.GUID_Ort AS ""GUID_Ort"", tblDaten.GUID_Group AS ""GUID_Group"", " &
            "tblDaten.ID_AddIn AS ""ID_AddIn"" FROM tblDaten " &
            "LEFT JOIN tblArten ON tblArten.ID_Art = tblDaten.ID_Art LEFT JOIN tblBeobachter ON tblBeobachter.GUID_Beobachter = tblDaten.GUID_Beobachter " &
            "LEFT JOIN tblGeometrie ON tblGeometrie.GUID_Ort = tblDaten.GUID_Ort "
        ''' <summary>
        ''' Read-only, whole-row selection and no adding or deleting rows, so the grid only displays
        ''' and selects; the GUID and add-in columns are hidden in the constructor but still read
        ''' through SelectedValues and ToData.
        ''' </summary>
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .Name = "gridBeobachtungen"}
        Private ReadOnly _Menu As New ContextMenuStrip

        Public Property CanShowFilterBar As Boolean
        ''' <summary>
        ''' A value of 0 or less lifts the cap, because RefreshList then takes Integer.MaxValue
        ''' rows; a positive value only limits the rows shown, not the rows counted or kept in
        ''' FilterItems.
        ''' </summary>
        Public Property MaxListCount As Integer
        ''' <summary>The filter of the list as a WHERE clause ("WHERE " for none).</summary>
        Public Property FilterText As String = "WHERE "
        Public Property FilterDescription As String = ""
        ''' <summary>
        ''' These four flags and DisableUserSQL are handed to the user's restriction clause on each
        ''' RefreshList, so changing them takes effect only with the next load.
        ''' </summary>
        Public Property NoFalse As Boolean
        Public Property NoIntern As Boolean
        Public Property OnlyProtected As Boolean
        Public Property DisableUserSQL As Boolean
        Public Property IsShowSQLFilter As Boolean
        ''' <summary>
        ''' Cleared at the end of a successful RefreshList; a failed load returns early and leaves
        ''' it as it was.
        ''' </summary>
        Public Property MustReload As Boolean
        ''' <summary>
        ''' Counts every observation not flagged as deleted, without filter or restrictions; it is
        ''' the "von" number of TrefferText.
        ''' </summary>
        Public Property NumRecordsAll As Integer
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        ''' <summary>The condition the list was last loaded with, filter and restrictions together.</summary>
        Public Property WhereClause As String = ""
        ''' <summary>
        ''' Seconds from the start of the count query to the end of copying the displayed rows, so
        ''' it covers both queries and the row copy; only set when the load succeeds.
        ''' </summary>
        Public Property LastServerResponseTime As Double
        ''' <summary>
        ''' For example 120 filtered of 5000 with MaxListCount 100 gives "120 von 5000 Beobachtungen
        ''' (100 angezeigt)"; without a cap the part in brackets is left off.
        ''' </summary>
        Public Property TrefferText As String = ""
        ''' <summary>The observations the filter lets through, and those the user selected.</summary>
        Private _FilterItems As New List(Of clsBeobachtungData)
        ''' <summary>
        ''' Rebuilt on each SelectionChanged of the grid and kept in grid row order, holding only
        ''' the ID and GUID of each row.
        ''' </summary>
        Private _SelectedListItems As New List(Of clsBeobachtungData)
        ''' <summary>The filtered observations; a copy each time, as the maps empty the list they are given.</summary>
        Public ReadOnly Property FilterItems As List(Of clsBeobachtungData)
            Get
                Return _FilterItems.ToList()
            End Get
        End Property
        Public ReadOnly Property SelectedListItems As List(Of clsBeobachtungData)
            Get
                Return _SelectedListItems.ToList()
            End Get
        End Property

        ''' <summary>
        ''' The grid is brought to the front so that, being docked Fill, it takes the space left
        ''' over by any controls the base class docked earlier.
        ''' </summary>
        Public Sub New()
            MyBase.New("Liste")
            Controls.Add(_Grid)
            _Grid.BringToFront()
            _Grid.ContextMenuStrip = _Menu
            _Menu.Items.Add("Beobachtung öffnen", Nothing, Sub() OpenSelected())
            ' SelectedValues gives DBNull when no row is current or the row has no place, so the
            ' event is then not raised.
            _Menu.Items.Add("Ort anzeigen", Nothing, Sub() If Not IsDBNull(SelectedValues("GUID_Ort")) Then RaiseEvent ShowOrt(SelectedValues("GUID_Ort").ToString()))
            ' Only the observation's GUID is tested; where the row has no place, the place
            ' argument is the text of DBNull, an empty string.
            _Menu.Items.Add("In der Karte anzeigen", Nothing, Sub() If Not IsDBNull(SelectedValues("GUID_Daten")) Then RaiseEvent ShowInMap(SelectedValues("GUID_Daten").ToString(), SelectedValues("GUID_Ort").ToString()))
            ' SelectedListItems hands out a copy, so the receiver may change or empty it without
            ' touching the selection kept here.
            _Menu.Items.Add("Ausgewählte in der Übersichtskarte zeichnen", Nothing, Sub() RaiseEvent ShowInOverViewMap(SelectedListItems))
            _Menu.Items.Add("Ausgewählte zum Etikettendruck hinzufügen", Nothing, Sub() RaiseEvent AddToEtikettendruck(SelectedListItems.Select(Function(b) b.GUID_Daten).ToList()))
            _Menu.Items.Add("Stammdaten der Filterabfrage anzeigen", Nothing, Sub() RaiseEvent ShowMasterDataSQL())
            HideColumns(_Grid, "GUID_Daten", "GUID_Ort", "GUID_Group", "ID_AddIn")
            ' RowIndex is -1 for a double click on the column header, which must not open
            ' anything.
            AddHandler _Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then OpenSelected()
            AddHandler _Grid.SelectionChanged, Sub()
                                                   ' SelectedRows lists the rows in the order they were
                                                   ' selected, so sorting by Index puts the items in
                                                   ' the order shown in the grid.
                                                   _SelectedListItems = _Grid.SelectedRows.Cast(Of DataGridViewRow)().OrderBy(Function(r) r.Index).Select(Function(r) ToData(r)).ToList()
                                                   ' Counted from the list just rebuilt, before
                                                   ' listeners are told of the change.
                                                   NumSelected = SelectedListItems.Count
                                                   RaiseEvent SelectionChanged()
                                               End Sub
        End Sub

        ''' <summary>
        ''' Only the GUID and ID of the row are carried over; the other members of
        ''' clsBeobachtungData keep their defaults.
        ''' </summary>
        Private Shared Function ToData(Row As DataGridViewRow) As clsBeobachtungData
            Return New clsBeobachtungData With {.GUID_Daten = Row.Cells("GUID_Daten").Value.ToString(), .ID_Daten = CInt(Row.Cells("ID_Daten").Value)}
        End Function

        ''' <summary>Opens the selected observation: in its add-in where it belongs to one, else in the input.</summary>
        Private Sub OpenSelected()
            ' Works on the grid's current row, so with several rows selected it opens only the one
            ' holding the focus.
            If IsDBNull(SelectedValues("GUID_Daten")) Then Exit Sub
            ' A row without an add-in number counts as 0 and is opened in the input form.
            Dim ID_AddIn As Integer = CInt(Standard.Components.NZ(SelectedValues("ID_AddIn"), 0))
            If ID_AddIn > 0 Then
                RaiseEvent ShowAddIn(SelectedValues("GUID_Daten").ToString(), ID_AddIn)
            Else
                RaiseEvent ShowEingabe(SelectedValues("GUID_Daten").ToString())
            End If
        End Sub

        ''' <summary>The value of a column in the selected row (DBNull where it has none or no row is selected).</summary>
        Public ReadOnly Property SelectedValues(Column As String) As Object
            Get
                ' Checking the column first keeps a wrong column name from throwing; it is
                ' answered with DBNull like an empty cell.
                If _Grid.CurrentRow Is Nothing OrElse Not _Grid.Columns.Contains(Column) Then Return DBNull.Value
                ' An empty cell can hold Nothing; it is turned into DBNull so that callers only
                ' ever test IsDBNull.
                Return If(_Grid.CurrentRow.Cells(Column).Value, DBNull.Value)
            End Get
        End Property

        ''' <summary>
        ''' Built from FilterItems, so it holds the GUIDs of all filtered observations, including
        ''' those beyond MaxListCount that the grid does not show.
        ''' </summary>
        Public ReadOnly Property FilterItems_List As List(Of String)
            Get
                Return FilterItems.Select(Function(i) i.GUID_Daten).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Filters the list: Modus tells what FilterText holds (a condition, a species' system code, the
        ''' keys of imports); Description names the filter in the title.
        ''' </summary>
        Public Sub SetFilter(Modus As clsBeobachtungenList.eFilterModus, FilterText As String, Optional Description As String = "", Optional BackCommand As String = "", Optional NoMessage As Boolean = False)
            ' The case picks how FilterText becomes a condition; the result is stored as
            ' FilterText and FilterDescription before the list is loaded.
            Dim Condition As String
            Select Case Modus
                Case clsBeobachtungenList.eFilterModus.mFilterText
                    ' A leading WHERE is stripped in any letter case, so "WHERE Anzahl > 5" and
                    ' "Anzahl > 5" give the same condition; the word boundary keeps a column name
                    ' merely starting with those letters intact.
                    Condition = System.Text.RegularExpressions.Regex.Replace(FilterText.Trim(), "^WHERE\b", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Trim()
                Case clsBeobachtungenList.eFilterModus.ArtenSQL
                    Condition = Application.Database.FormatCondition("tblArten.SystemCode = %L", FilterText)
                Case clsBeobachtungenList.eFilterModus.ArtSQLChilds
                    ' The appended % makes this a prefix match: a code of "12" matches "12" itself
                    ' and every code starting with "12", such as "1203".
                    Condition = Application.Database.FormatCondition("tblArten.SystemCode LIKE %L", FilterText & "%")
                Case clsBeobachtungenList.eFilterModus.BeobachtungenImport
                    ' FilterText goes into the IN list unchanged, so it must already be a
                    ' comma-separated list of SQL values.
                    Condition = "tblDaten.GUID_Import IN (" & FilterText & ")"
                Case clsBeobachtungenList.eFilterModus.KorrekturElementeNachImport, clsBeobachtungenList.eFilterModus.KorrekturInformationenNachImport
                    ' The observations of the imports with corrected values (type 1) or with notes (type 2).
                    Condition = "tblDaten.GUID_Import IN (" & FilterText & ") AND tblDaten.GUID_Daten IN (SELECT GUID_Daten FROM tblKorrekturElemente WHERE ID_Typ = " &
                                If(Modus = clsBeobachtungenList.eFilterModus.KorrekturElementeNachImport, 1, 2) & ")"
                Case clsBeobachtungenList.eFilterModus.BeobachtungenRingnummern
                    ' Matches every observation that shares a ring number with an observation of
                    ' those imports, including observations from other imports.
                    Condition = "tblDaten.Ringnummer IN (SELECT Ringnummer FROM tblDaten WHERE GUID_Import IN (" & FilterText & "))"
                Case Else
                    ' Any other mode takes FilterText as a ready condition, only trimmed.
                    Condition = FilterText.Trim()
            End Select
            ' With an empty condition this leaves just "WHERE ", which RefreshList reads as no
            ' filter at all.
            Me.FilterText = "WHERE " & Condition
            ' Without a description the title shows the bare condition.
            FilterDescription = If(Description <> "", Description, Condition)
            ' Loads with the database's own timeout and without a wait display; NumFilteredRows
            ' then tells whether anything matched.
            RefreshList(True, 0, False)
            If NumFilteredRows = 0 AndAlso Not NoMessage Then Application.ShowMsgBox_Info("Es sind keine Beobachtungen vorhanden, die dem Filter entsprechen.")
        End Sub

        ''' <summary>Loads the observations anew; Timeout (seconds, 0 = the database's) bounds the query.</summary>
        Public Sub RefreshList(Reload As Boolean, Timeout As Integer, ShowWait As Boolean)
            ' Observations flagged as deleted (the recycle bin) are never listed, whatever the
            ' filter.
            Dim Conditions As New List(Of String) From {"tblDaten.Flag_Deleted = false"}
            ' The same WHERE stripping as in SetFilter, so FilterText set directly works with or
            ' without the keyword.
            Dim Filter As String = System.Text.RegularExpressions.Regex.Replace(FilterText.Trim(), "^WHERE\b", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Trim()
            ' The brackets keep an OR inside the filter from escaping the AND: "a OR b" becomes
            ' "(a OR b)" and the deleted flag still applies to both parts.
            If Filter <> "" Then Conditions.Add("(" & Filter & ")")
            ' The restriction clause for the current user comes from the user object; an empty or
            ' blank answer adds no condition.
            Dim UserWhere As String = Application.User.UserWhereClause(DisableUserSQL, OnlyProtected, NoIntern, NoFalse, Application.System.Bundesland)
            If UserWhere.Trim() <> "" Then Conditions.Add("(" & UserWhere & ")")
            ' For example "tblDaten.Flag_Deleted = false AND (Anzahl > 5) AND (restriction)";
            ' WhereClause holds this even if the queries below then fail.
            WhereClause = String.Join(" AND ", Conditions)

            Dim Watch As Stopwatch = Stopwatch.StartNew()
            Dim Table As DataTable
            Try
                ' A separate count over all non-deleted observations, independent of filter and
                ' restrictions.
                NumRecordsAll = CInt(Query("SELECT COUNT(*) FROM tblDaten WHERE Flag_Deleted = false", Timeout).Rows(0)(0))
                ' The whole filtered set is fetched, ordered by ID; the cap is applied only
                ' afterwards, so counts and FilterItems cover every matching row.
                Dim All As DataTable = Query(cSelect & "WHERE " & WhereClause & " ORDER BY tblDaten.ID_Daten", Timeout)
                ' FilterItems is replaced here only, after the query succeeded, and holds every
                ' filtered row, not just those displayed.
                _FilterItems = All.Rows.Cast(Of DataRow)().Select(Function(r) New clsBeobachtungData With {.GUID_Daten = r("GUID_Daten").ToString(), .ID_Daten = CInt(r("ID_Daten"))}).ToList()
                NumFilteredRows = All.Rows.Count
                ' Clone copies the columns but no rows; the first MaxListCount rows are then
                ' imported, e.g. 100 of 120.
                Table = All.Clone()
                For Each Row As DataRow In All.Rows.Cast(Of DataRow)().Take(If(MaxListCount > 0, MaxListCount, Integer.MaxValue))
                    Table.ImportRow(Row)
                Next
            Catch ex As Data.Common.DbException
                Application.ShowMsgBox_Error("Die Beobachtungen können nicht geladen werden: " & ex.Message)
                Exit Sub
            End Try
            LastServerResponseTime = Watch.Elapsed.TotalSeconds

            ' Binding the capped table replaces the grid's rows, and the grid raises
            ' SelectionChanged, which rebuilds the selected items.
            _Grid.DataSource = Table
            TrefferText = NumFilteredRows & " von " & NumRecordsAll & " Beobachtungen" & If(Table.Rows.Count < NumFilteredRows, " (" & Table.Rows.Count & " angezeigt)", "")
            MustReload = False
            ' For example "Liste: 120 von 5000 Beobachtungen (100 angezeigt) - Filter: Anzahl >
            ' 5", with the description in place of the condition where one is set.
            RaiseEvent ListLoaded("Liste: " & TrefferText & If(Filter <> "", " - Filter: " & If(FilterDescription <> "", FilterDescription, Filter), ""), "")
        End Sub

        ''' <summary>
        ''' Runs one query into a new table; a Timeout of 0 or less leaves the command's default
        ''' timeout in place.
        ''' </summary>
        Private Function Query(SQL As String, Timeout As Integer) As DataTable
            Dim Table As New DataTable
            Using cmd As Data.Common.DbCommand = Application.Database.CreateCommand(SQL)
                If Timeout > 0 Then cmd.CommandTimeout = Timeout
                Table.Load(cmd.ExecuteReader())
            End Using
            Return Table
        End Function

        Public Sub RefreshDesign()
        End Sub
    End Class

    ''' <summary>
    ''' One observation in a form: species, date, observer, place, count and remark, with the navigation
    ''' through the observations, new entries, storing, undo, duplicating and deleting (to the recycle bin).
    ''' </summary>
    Public Class ctlEingabe
        Inherits ctlModul
        ''' <summary>
        ''' Raised each time DescriptionText is set, after the heading label has been updated.
        ''' </summary>
        Public Event ShowDescriptionText()
        Public Event LockStatusChanged()

        ''' <summary>
        ''' The top padding of 40 leaves room above the first row of fields.
        ''' </summary>
        Private ReadOnly _Form As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True, .Padding = New Padding(12, 40, 12, 12)}
        ''' <summary>The categories are numbered as the nav bar's new-entry buttons (1 Amphibien / Reptilien to 7 Pilze).</summary>
        Private ReadOnly _Kategorie As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300, .Name = "cboKategorie", .FormattingEnabled = True}
        Private ReadOnly _Art As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300, .Name = "cboArt"}
        Private ReadOnly _Datum As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 150, .Name = "dtpDatum"}
        Private ReadOnly _Beobachter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300, .Name = "cboBeobachter"}
        Private ReadOnly _Ort As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300, .Name = "cboOrt"}
        Private ReadOnly _Anzahl As New CountBox With {.Maximum = 1000000, .Width = 100, .Name = "numAnzahl"}
        ''' <summary>The find spot in WGS 84 (longitude, latitude); 0/0 is none.</summary>
        Private ReadOnly _X As New NumericUpDown With {.Minimum = -180, .Maximum = 180, .DecimalPlaces = 6, .Width = 120, .Name = "numX"}
        ''' <summary>
        ''' Latitude is bounded to ±90 and longitude to ±180; a value outside these ranges makes the
        ''' NumericUpDown throw when Set_Fundpunkt assigns it.
        ''' </summary>
        Private ReadOnly _Y As New NumericUpDown With {.Minimum = -90, .Maximum = 90, .DecimalPlaces = 6, .Width = 120, .Name = "numY"}
        Private ReadOnly _Bemerkung As New TextBox With {.Multiline = True, .Width = 300, .Height = 60, .Name = "txtBemerkung"}
        ''' <summary>
        ''' Shows DescriptionText; it is added after all fields and spans both columns, so it forms
        ''' the last row of the layout.
        ''' </summary>
        Private ReadOnly _Kopf As New Label With {.AutoSize = True, .Name = "lblBeobachtung"}
        ''' <summary>The further fields of an observation (tblDatenDetails), by name; the first ones are shown only when switched on.</summary>
        Private Shared ReadOnly cSwitchedFields As String() = {"Genauigkeit (Datum)", "Bestimmer", "Weitere Beobachter", "Quelle", "Sammlung", "Herkunft", "Synchronisation",
            "Herausgabe", "Verwendung", "Literatur", "Synonyme/Nummer", "Region", "Shape-Informationen", "Höhe", "Biotop", "Alter", "Qualität", "Allochthonie/Quartier",
            "Einheit", "Nachweissicherheit", "Anzahl männlich/weiblich", "Anzahl blühend/nicht blühend (Pflanzen, Pilze)", "Details zur Anzahl"}
        ''' <summary>
        ''' 23 switched fields plus 8 that are always shown, 31 in all; each name is also the Feld
        ''' value under which its text is stored in tblDatenDetails.
        ''' </summary>
        Private Shared ReadOnly cFields As String() = cSwitchedFields.Concat({"Nachweistyp", "Verhalten", "Reproduktion", "Quartiertyp", "Substrat", "Substratzustand",
            "Trägerbaum", "Deckungsgrad"}).ToArray()
        ''' <summary>
        ''' One text box per name of cFields; Store writes each non-blank one as a detail row of the
        ''' observation.
        ''' </summary>
        Private ReadOnly _Fields As New Dictionary(Of String, TextBox)
        ''' <summary>The views beside the form (Ansicht Zusatzfelder), shown while "Sichtbarkeit Zusatzfelder" is on.</summary>
        Private ReadOnly _Zusatz As New ctlZusatzfelder
        ''' <summary>The observation's further fields that the form has no field for; stored with it.</summary>
        Private ReadOnly _Zusatzfelder As New DataGridView With {.Dock = DockStyle.Fill, .Name = "gridZusatzfelder"}
        ''' <summary>
        ''' The observation's detail rows with names the form has no field for; bound to the
        ''' Zusatzfelder grid, where the user can edit them, and written back by Store.
        ''' </summary>
        Private _Extras As New DataTable
        Private ReadOnly _FieldLabels As New Dictionary(Of String, Label)
        ''' <summary>The fields whose values a new observation takes over from the one shown (the names of the form's fields).</summary>
        Private ReadOnly _KeepFields As New HashSet(Of String)
        ''' <summary>
        ''' The GUIDs of all non-deleted observations in ID order; Position indexes into this list,
        ''' and it is reloaded before each navigation.
        ''' </summary>
        Private _IDs As New List(Of String)
        Private _IsWriteProtected As Boolean
        Private _DescriptionText As String = ""

        Public Property GUID_Group As String = ""
        Public Property Beobachtung_IsNew As Boolean
        Private _ID_Daten As Integer

        ''' <summary>The ID of the observation shown; setting it loads that observation.</summary>
        Public Property ID_Daten As Integer
            Get
                Return _ID_Daten
            End Get
            Set(value As Integer)
                ' The ID is kept even when no observation has it; 0 only stores the value and
                ' loads nothing.
                _ID_Daten = value
                If value = 0 Then Exit Property
                ' Where no row has this ID, GUID_Daten is not set, so the form keeps showing what
                ' it showed before.
                Dim Found As DataTable = Application.Database.GetDataTable("SELECT GUID_Daten FROM tblDaten WHERE ID_Daten = @p0", value)
                If Found.Rows.Count > 0 Then GUID_Daten = Found.Rows(0)(0).ToString()
            End Set
        End Property

        Public Sub New()
            MyBase.New("Eingabe")
            ' GetValues can list one value several times where names share it; Distinct keeps each
            ' category once, and values of 0 or less are left out.
            _Kategorie.Items.AddRange([Enum].GetValues(GetType(clsEnums.eKategorie)).Cast(Of clsEnums.eKategorie)().Where(Function(k) k > 0).Distinct().Cast(Of Object)().ToArray())
            ' The list holds enum values; Format shows each one's description instead of its name.
            AddHandler _Kategorie.Format, Sub(sender, e) e.Value = clsEnums.GetEnumDescription(CType(e.ListItem, clsEnums.eKategorie))
            ' Changing the category refills the species list with that category's species.
            AddHandler _Kategorie.SelectedIndexChanged, Sub() RefreshCombo_Arten()
            ' A label and its control are added in turn; with two columns each pair forms one row.
            For Each Field In {({"Kategorie", _Kategorie}), ({"Art *", _Art}), ({"Datum", _Datum}), ({"Beobachter", _Beobachter}), ({"Ort", _Ort}), ({"Fundpunkt Länge (WGS 84)", _X}), ({"Fundpunkt Breite (WGS 84)", _Y}), ({"Anzahl", _Anzahl}), ({"Bemerkung", _Bemerkung})}
                _Form.Controls.Add(New Label With {.Text = CStr(Field(0)), .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)})
                _Form.Controls.Add(CType(Field(1), Control))
            Next
            For Each Name As String In cFields
                ' The switched fields start hidden; the eight others are visible from the start.
                _FieldLabels(Name) = New Label With {.Text = Name, .AutoSize = True, .Margin = New Padding(3, 6, 3, 3), .Visible = Not cSwitchedFields.Contains(Name)}
                ' The text box takes the visibility of its label, so both are shown or hidden
                ' together.
                _Fields(Name) = New TextBox With {.Width = 300, .Name = "txt" & Name, .Visible = _FieldLabels(Name).Visible}
                _Form.Controls.Add(_FieldLabels(Name))
                _Form.Controls.Add(_Fields(Name))
            Next
            _Form.Controls.Add(_Kopf)
            _Form.SetColumnSpan(_Kopf, 2)
            ' _Zusatz (docked right) is added before the form, and the form brought to the front,
            ' so the Fill form takes the space left beside it.
            Controls.Add(_Zusatz)
            Controls.Add(_Form)
            _Form.BringToFront()
        End Sub

        ''' <summary>The observation shown; setting it loads that observation.</summary>
        Public Property GUID_Daten As String
            Get
                ' An existing observation gives its GUID from the list; a new one, or no valid
                ' position, gives _GUID_New, which is empty until AddNew or Duplicate sets it.
                Return If(_IDs.Count > 0 AndAlso Position >= 0 AndAlso Not Beobachtung_IsNew, _IDs(Position), _GUID_New)
            End Get
            Set(value As String)
                ' The list is reloaded first so that a just inserted observation is found; a GUID
                ' not in it (unknown or deleted) gives -1, and LoadRecord then starts a new
                ' observation.
                LoadIDs()
                Position = _IDs.IndexOf(value)
                LoadRecord()
            End Set
        End Property
        Private _GUID_New As String = ""
        ''' <summary>
        ''' -1 means no observation is positioned; LoadRecord treats any value outside the list as a
        ''' request for a new one.
        ''' </summary>
        Private Position As Integer = -1

        ''' <summary>While set, nothing can be stored or deleted.</summary>
        Public Property IsWriteProtected As Boolean
            Get
                Return _IsWriteProtected
            End Get
            Set(value As Boolean)
                _IsWriteProtected = value
                ' All controls of the form are enabled or disabled together.
                EnableFields(_Form, Not value)
                RaiseEvent LockStatusChanged()
            End Set
        End Property

        ''' <summary>The line describing the observation shown ("Beobachtung 2 von 5").</summary>
        Public Property DescriptionText As String
            Get
                Return _DescriptionText
            End Get
            Set(value As String)
                _DescriptionText = value
                _Kopf.Text = value
                RaiseEvent ShowDescriptionText()
            End Set
        End Property

        Private Sub LoadIDs()
            ' Deleted observations are left out, so navigation never reaches the recycle bin.
            _IDs = Application.Database.GetDataTable("SELECT GUID_Daten FROM tblDaten WHERE Flag_Deleted = false ORDER BY ID_Daten").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
        End Sub

        ''' <summary>
        ''' Up moves to the next higher ID and Down to the next lower one, both held inside the
        ''' list: with 5 IDs at Position 4, Up stays at 4; from -1, Up and Down both give 0. Any
        ''' other choice keeps a valid Position or else goes to the last.
        ''' </summary>
        Public Sub Navigate(Navigation As clsEnums.eNavigation, IsExcludeAddInData As Boolean)
            LoadIDs()
            ' The choice lists are filled on first use only.
            If _Art.Items.Count = 0 Then ReLoadCombos()
            Select Case Navigation
                Case clsEnums.eNavigation.GoTo_First : Position = 0
                Case clsEnums.eNavigation.GoTo_Last : Position = _IDs.Count - 1
                Case clsEnums.eNavigation.Up : Position = Math.Min(_IDs.Count - 1, Position + 1)
                Case clsEnums.eNavigation.Down : Position = Math.Max(0, Position - 1)
                Case Else : If Position < 0 OrElse Position >= _IDs.Count Then Position = _IDs.Count - 1
            End Select
            LoadRecord()
        End Sub

        Private Sub LoadRecord()
            Beobachtung_IsNew = False
            ' An empty list or a position outside it (e.g. GoTo_Last on no IDs gives -1) starts a
            ' new observation of the first category.
            If Position < 0 OrElse Position >= _IDs.Count Then
                AddNew(clsEnums.eKategorie.Amphibien, 0, 0)
                Exit Sub
            End If
            If _Art.Items.Count = 0 Then ReLoadCombos()
            ' The record is fetched by GUID; it must exist, as Rows(0) is read without a check.
            Dim Row As DataRow = Application.Database.GetDataTable("SELECT * FROM tblDaten WHERE GUID_Daten = @p0", _IDs(Position)).Rows(0)
            _ID_Daten = CInt(Row("ID_Daten"))
            GUID_Group = Standard.Components.NZ(Row("GUID_Group"), "").ToString()
            ' An observation without a category is shown as category 1.
            _Kategorie.SelectedItem = CType(CInt(Standard.Components.NZ(Row("ID_Kategorie"), 1)), clsEnums.eKategorie)
            ' SelectValue also offers a hidden species, observer or place that this observation
            ' uses.
            SelectValue(_Art, Row("ID_Art"))
            SetValue(_Datum, Row("Datum"))
            SelectValue(_Beobachter, Row("GUID_Beobachter"))
            SelectValue(_Ort, Row("GUID_Ort"))
            ' Missing coordinates become 0/0, which the form takes as no find spot.
            Set_Fundpunkt(CDbl(Standard.Components.NZ(Row("X"), 0)), CDbl(Standard.Components.NZ(Row("Y"), 0)), clsEnums.eToleranz.NoTolerance, 0)
            SetValue(_Anzahl, Row("Anzahl"))
            _Bemerkung.Text = Standard.Components.NZ(Row("Bemerkung"), "").ToString()
            ' All field boxes are emptied first, so a field the new observation has no detail row
            ' for does not keep the previous observation's text.
            For Each Field As TextBox In _Fields.Values
                Field.Text = ""
            Next
            ' The further fields go into the form; those it has no field for into the Zusatzfelder view.
            Dim Details As DataTable = Application.Database.GetDataTable("SELECT Feld AS ""Feld"", Wert AS ""Wert"" FROM tblDatenDetails WHERE GUID_Daten = @p0 ORDER BY Feld", _IDs(Position))
            ' Clone gives the columns without rows; the details that no form field takes are
            ' imported one by one.
            _Extras = Details.Clone()
            For Each Detail As DataRow In Details.Rows
                ' A detail goes to the form field whose name it matches exactly; any other name
                ' goes into _Extras.
                If _Fields.ContainsKey(Detail(0).ToString()) Then _Fields(Detail(0).ToString()).Text = Standard.Components.NZ(Detail(1), "").ToString() Else _Extras.ImportRow(Detail)
            Next
            ' For example "Beobachtung 3 von 120 (ID 57) - Lesezeichen", the position counting
            ' from 1.
            DescriptionText = "Beobachtung " & (Position + 1) & " von " & _IDs.Count & " (ID " & ID_Daten & ")" & If(CBool(Row("Flag_Lesezeichen")), " - Lesezeichen", "")
            RefreshZusatz()
        End Sub

        ''' <summary>Selects the value; an entry hidden from the choice list is offered while an observation uses it.</summary>
        Private Shared Sub SelectValue(Combo As ComboBox, Value As Object)
            ' Only combos filled from a query with an Ausgeblendet column are bound to a DataView
            ' (see Fill); the place combo gets a table, so it skips the filter step.
            Dim Rows As DataView = TryCast(Combo.DataSource, DataView)
            ' The filter replaces the previous one, so a hidden entry is offered only for the
            ' observation using it: value 42 gives "Ausgeblendet = false OR Wert = 42", and a text
            ' O'x becomes 'O''x'; DBNull shows only the entries not hidden.
            If Rows IsNot Nothing Then Rows.RowFilter = "Ausgeblendet = false" & If(Value Is DBNull.Value, "", " OR Wert = " & If(TypeOf Value Is String, "'" & Value.ToString().Replace("'", "''") & "'", Value.ToString()))
            SetValue(Combo, Value)
        End Sub

        ''' <summary>Starts a new observation of the category (1 to 7) in the group of the one shown when ID_Gruppe is set.</summary>
        Public Sub AddNew(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer)
            ' AddNew keeps the same form and changes its identity and values; ID_Gruppe decides
            ' the group below.
            If _Art.Items.Count = 0 Then ReLoadCombos()
            Beobachtung_IsNew = True
            ' The fresh GUID is what GUID_Daten returns while the observation is new, and Store
            ' inserts the row under it.
            _GUID_New = Guid.NewGuid().ToString()
            _ID_Daten = 0
            ' With ID_Gruppe set, GUID_Group is left as it was, so the new observation joins the
            ' group of the one shown.
            If ID_Gruppe = 0 Then GUID_Group = ""
            ' A category of 0 or less becomes 1; a change of category refills the species list
            ' through SelectedIndexChanged.
            _Kategorie.SelectedItem = CType(If(ID_Kategorie > 0, ID_Kategorie, 1), clsEnums.eKategorie)
            ' Each field named in _KeepFields keeps the current value; keeping "Ort" keeps both
            ' the place and the find spot.
            If Not _KeepFields.Contains("Art") Then SetValue(_Art, DBNull.Value)
            If Not _KeepFields.Contains("Datum") Then SetValue(_Datum, Today)
            If Not _KeepFields.Contains("Beobachter") Then SetValue(_Beobachter, DBNull.Value)
            If Not _KeepFields.Contains("Ort") Then
                SetValue(_Ort, DBNull.Value)
                Set_Fundpunkt(0, 0, clsEnums.eToleranz.NoTolerance, 0)
            End If
            ' The count of a new observation starts at 1.
            If Not _KeepFields.Contains("Anzahl") Then SetValue(_Anzahl, 1)
            If Not _KeepFields.Contains("Bemerkung") Then _Bemerkung.Text = ""
            For Each Field In _Fields
                If Not _KeepFields.Contains(Field.Key) Then Field.Value.Text = ""
            Next
            ' Cloning drops all rows of _Extras, so the unmatched details are never carried into a
            ' new observation.
            _Extras = _Extras.Clone()
            DescriptionText = "Neue Beobachtung"
            RefreshZusatz()
        End Sub

        ''' <summary>Stores the observation shown; the species is required. False where nothing was stored.</summary>
        Public Function Store() As Boolean
            If IsWriteProtected Then
                Application.ShowMsgBox_Error("Die Eingabe ist schreibgeschützt; die Beobachtung wird nicht gespeichert.")
                Return False
            End If
            ' SelectedValue is Nothing while no species is chosen, as after Fill sets
            ' SelectedIndex to -1.
            If _Art.SelectedValue Is Nothing Then
                Application.ShowMsgBox_Error("Bitte wählen Sie eine Art aus; ohne Art kann die Beobachtung nicht gespeichert werden.")
                Return False
            End If
            ' Called on the extras grid before its rows are read below.
            EndGridEdit(_Zusatzfelder)
            ' The order of this array is the @p0 to @p10 order of both statements; an empty group
            ' and a 0/0 find spot are passed as Nothing instead of a value.
            Dim Values As Object() = {GUID_Daten, CInt(_Kategorie.SelectedItem), _Art.SelectedValue, GetValue(_Datum), _Beobachter.SelectedValue, _Ort.SelectedValue,
                                      GetValue(_Anzahl), _Bemerkung.Text, If(GUID_Group = "", Nothing, GUID_Group),
                                      If(_X.Value = 0 AndAlso _Y.Value = 0, Nothing, CObj(CDbl(_X.Value))), If(_X.Value = 0 AndAlso _Y.Value = 0, Nothing, CObj(CDbl(_Y.Value)))}
            ' Both statements use the same values; the UPDATE finds the row through @p0, the GUID.
            If Beobachtung_IsNew Then
                Application.Database.Execute("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, GUID_Beobachter, GUID_Ort, Anzahl, Bemerkung, GUID_Group, X, Y) " &
                                             "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", Values)
            Else
                Application.Database.Execute("UPDATE tblDaten SET ID_Kategorie = @p1, ID_Art = @p2, Datum = @p3, GUID_Beobachter = @p4, GUID_Ort = @p5, Anzahl = @p6, " &
                                             "Bemerkung = @p7, GUID_Group = @p8, X = @p9, Y = @p10 WHERE GUID_Daten = @p0", Values)
            End If
            ' The details are replaced as a whole: all rows of the observation are deleted, then
            ' the current ones written again.
            Application.Database.Execute("DELETE FROM tblDatenDetails WHERE GUID_Daten = @p0", Values(0))
            ' Blank fields are not written, so clearing a field removes its detail row.
            For Each Field In _Fields.Where(Function(f) f.Value.Text.Trim() <> "")
                Application.Database.Execute("INSERT INTO tblDatenDetails (GUID_Daten, Feld, Wert) VALUES (@p0, @p1, @p2)", Values(0), Field.Key, Field.Value.Text.Trim())
            Next
            ' Deleted grid rows, rows without a field name and names that belong to a form field
            ' are skipped, so the form's value wins over an extra row of the same name.
            For Each Extra As DataRow In _Extras.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Standard.Components.NZ(r("Feld"), "").ToString().Trim() <> "" AndAlso
                                                                                       Not _Fields.ContainsKey(r("Feld").ToString().Trim()))
                ' Where the table's constraints reject a row, ON CONFLICT DO NOTHING skips it
                ' instead of failing the store.
                Application.Database.Execute("INSERT INTO tblDatenDetails (GUID_Daten, Feld, Wert) VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING", Values(0), Extra("Feld").ToString().Trim(), Extra("Wert"))
            Next
            ' Setting GUID_Daten reloads the list and the record, which places the form on the
            ' stored observation and sets Beobachtung_IsNew back to False.
            GUID_Daten = CStr(Values(0))
            Return True
        End Function

        ''' <summary>Shows or hides a further field of the form (by its name).</summary>
        Public Sub SetFieldVisible(Name As String, Visible As Boolean)
            ' Names that are not among the form's further fields are ignored.
            If Not _Fields.ContainsKey(Name) Then Exit Sub
            _Fields(Name).Visible = Visible
            _FieldLabels(Name).Visible = Visible
        End Sub

        ''' <summary>The user chooses which of the switched fields the form shows.</summary>
        Public Sub CustomizeFieldVisibility()
            Using frm As New Form With {.Text = "Sichtbarkeit anpassen", .Width = 360, .Height = 480, .StartPosition = FormStartPosition.CenterParent}
                Dim List As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .Name = "lstFelder"}
                For Each Name As String In cSwitchedFields
                    ' Each entry starts checked where its field is visible now.
                    List.Items.Add(Name, _Fields(Name).Visible)
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({List, ok})
                If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                ' Item i matches cSwitchedFields(i) because the entries were added in that order.
                For i As Integer = 0 To cSwitchedFields.Length - 1
                    SetFieldVisible(cSwitchedFields(i), List.GetItemChecked(i))
                Next
            End Using
        End Sub

        ''' <summary>Whether a new observation takes over the value of the field (Datum, Beobachter, Ort, Art, Anzahl, Bemerkung or a further field).</summary>
        Public Sub SetKeepField(Name As String, Keep As Boolean)
            ' The set ignores a repeated Add; only the names AddNew checks (Art, Datum,
            ' Beobachter, Ort, Anzahl, Bemerkung and the names of cFields) have any effect.
            If Keep Then _KeepFields.Add(Name) Else _KeepFields.Remove(Name)
        End Sub

        ''' <summary>The observation shown carries a bookmark or not.</summary>
        Public Sub ToggleBookmark()
            If Beobachtung_IsNew Then Exit Sub
            ' The flag is flipped in the database; LoadRecord then brings the heading's
            ' "Lesezeichen" up to date.
            Application.Database.Execute("UPDATE tblDaten SET Flag_Lesezeichen = NOT Flag_Lesezeichen WHERE GUID_Daten = @p0", GUID_Daten)
            LoadRecord()
        End Sub

        ''' <summary>Goes to the next (or previous) observation with a bookmark; False where there is none.</summary>
        Public Function NavigateBookmark(Forward As Boolean) As Boolean
            LoadIDs()
            Dim Marked As List(Of String) = Application.Database.GetDataTable("SELECT GUID_Daten FROM tblDaten WHERE Flag_Lesezeichen AND Flag_Deleted = false").
                Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
            ' Pairs each GUID with its index and keeps the bookmarked ones after (or before)
            ' Position: with marks at 2 and 7 and Position 5, forward gives 7 and back gives 2;
            ' from Position -1, forward gives the first mark.
            Dim Candidates = _IDs.Select(Function(id, i) New With {id, i}).Where(Function(x) Marked.Contains(x.id) AndAlso If(Forward, x.i > Position, x.i < Position)).ToList()
            If Candidates.Count = 0 Then Return False
            Position = If(Forward, Candidates.First().i, Candidates.Last().i)
            LoadRecord()
            Return True
        End Function

        Public Sub ClearBookmarks()
            ' Removes every bookmark in the database, not only that of the observation shown.
            Application.Database.Execute("UPDATE tblDaten SET Flag_Lesezeichen = false WHERE Flag_Lesezeichen")
            ' The heading is refreshed only where an existing observation is shown.
            If Not Beobachtung_IsNew AndAlso Position >= 0 Then LoadRecord()
        End Sub

        ''' <summary>The user chooses another category for the observation shown; it is stored with the next Store.</summary>
        Public Sub ChangeKategorie()
            Using frm As New Form With {.Text = "Kategorie ändern", .Width = 320, .Height = 140, .StartPosition = FormStartPosition.CenterParent}
                Dim Combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top, .FormattingEnabled = True, .Name = "cboNeueKategorie"}
                ' The dialog offers the same enum values as the form's list and shows them through
                ' the same description.
                Combo.Items.AddRange(_Kategorie.Items.Cast(Of Object)().ToArray())
                AddHandler Combo.Format, Sub(sender, e) e.Value = clsEnums.GetEnumDescription(CType(e.ListItem, clsEnums.eKategorie))
                Combo.SelectedItem = _Kategorie.SelectedItem
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Combo, ok})
                ' Setting the form's category refills the species list through
                ' SelectedIndexChanged; the database changes only with Store.
                If frm.ShowDialog(Me) = DialogResult.OK AndAlso Combo.SelectedItem IsNot Nothing Then _Kategorie.SelectedItem = Combo.SelectedItem
            End Using
        End Sub

        ''' <summary>Discards the changes: shows the stored state of the observation again.</summary>
        Public Sub Undo()
            ' A new observation is dropped and the form returns to the stored observation at
            ' Position, or to the last one where Position is not valid.
            If Beobachtung_IsNew Then Navigate(clsEnums.eNavigation.GoTo_Position, False) Else LoadRecord()
        End Sub

        ''' <summary>A new observation with the values of the one shown, not yet stored.</summary>
        Public Sub Duplicate()
            ' The form's values, the group and the extra rows stay; only the identity is new, so
            ' the next Store inserts a copy.
            Beobachtung_IsNew = True
            _GUID_New = Guid.NewGuid().ToString()
            _ID_Daten = 0
            DescriptionText = "Neue Beobachtung (Kopie)"
        End Sub

        ''' <summary>Moves the observation shown to the recycle bin (Flag_Deleted).</summary>
        Public Function Delete() As Boolean
            If IsWriteProtected Then
                Application.ShowMsgBox_Error("Die Eingabe ist schreibgeschützt; die Beobachtung wird nicht gelöscht.")
                Return False
            End If
            ' A new observation is not in the database yet, so there is nothing to delete.
            If Beobachtung_IsNew Then Return False
            ' Only the flag is set; Navigate reloads the list without it while Position stays, so
            ' deleting index 2 of 5 shows the observation that followed, and deleting the last
            ' falls back to the new last one.
            Application.Database.Execute("UPDATE tblDaten SET Flag_Deleted = true WHERE GUID_Daten = @p0", GUID_Daten)
            Navigate(clsEnums.eNavigation.GoTo_Position, False)
            Return True
        End Function

        Public Sub ReloadData(Reload As Boolean)
            ReLoadCombos()
            If Beobachtung_IsNew Then Exit Sub
            ' The GUID is read before LoadIDs, and the position is looked up again, because other
            ' observations may have been added or deleted; -1 makes Navigate go to the last.
            Dim Current As String = GUID_Daten
            LoadIDs()
            Position = _IDs.IndexOf(Current)
            Navigate(clsEnums.eNavigation.GoTo_Position, False)
        End Sub

        ''' <summary>Fills the choice lists: species of the category, observers and places.</summary>
        Public Sub ReLoadCombos()
            ' Observers carry the hidden flag and are filtered by Fill; the place query has no
            ' such column, so every place is offered.
            Fill(_Beobachter, "SELECT GUID_Beobachter AS Wert, Name AS Text, Flag_Ausgeblendet AS ""Ausgeblendet"" FROM tblBeobachter ORDER BY Name")
            Fill(_Ort, "SELECT GUID_Ort AS Wert, Ortsbezeichnung AS Text FROM tblGeometrie ORDER BY Ortsbezeichnung")
            RefreshCombo_Arten()
        End Sub

        Public Sub RefreshCombo_Arten()
            ' Before an application is attached nothing is loaded; without a category all species
            ' are offered.
            If Application Is Nothing OrElse _Kategorie.SelectedItem Is Nothing Then
                If Application IsNot Nothing Then Fill(_Art, "SELECT ID_Art AS Wert, Art_Wissenschaftlich AS Text, Flag_Ausgeblendet AS ""Ausgeblendet"" FROM tblArten ORDER BY Art_Wissenschaftlich")
                Exit Sub
            End If
            ' The species chosen is remembered so it can be selected again after the list is
            ' refilled.
            Dim Current As Object = _Art.SelectedValue
            Dim Text As String
            ' With "Erdkröte" and "Bufo bufo" the first case gives "Erdkröte - Bufo bufo" and the
            ' third "Bufo bufo - Erdkröte"; a missing German name makes the || part NULL, COALESCE
            ' turns it into '', and only "Bufo bufo" remains. ORDER BY 2 sorts by this displayed
            ' text.
            Select Case Application.Optionen.Options.ArtDisplayModus
                Case clsEnums.eArtDisplayModus.NachName_V_Art_W, clsEnums.eArtDisplayModus.NachDeutschenName_W
                    Text = "COALESCE(Art_Deutsch || ' - ', '') || Art_Wissenschaftlich"
                Case clsEnums.eArtDisplayModus.NachDeutschenName_V
                    Text = "COALESCE(Art_Deutsch, Art_Wissenschaftlich)"
                Case clsEnums.eArtDisplayModus.NachName_W_Art_V, clsEnums.eArtDisplayModus.NachArt_Name_V, clsEnums.eArtDisplayModus.NachArt_Name_W
                    Text = "Art_Wissenschaftlich || COALESCE(' - ' || Art_Deutsch, '')"
                Case Else
                    Text = "Art_Wissenschaftlich"
            End Select
            Fill(_Art, "SELECT ID_Art AS Wert, " & Text & " AS Text, Flag_Ausgeblendet AS ""Ausgeblendet"" FROM tblArten WHERE ID_Kategorie = @p0 ORDER BY 2", CInt(_Kategorie.SelectedItem))
            If Current IsNot Nothing Then _Art.SelectedValue = Current
        End Sub

        ''' <summary>
        ''' The source is cleared first so that the member names are not applied to the previous
        ''' source's columns.
        ''' </summary>
        Private Sub Fill(Combo As ComboBox, SQL As String, ParamArray Values() As Object)
            Combo.DataSource = Nothing
            Combo.DisplayMember = "Text"
            Combo.ValueMember = "Wert"
            Dim Rows As DataTable = Application.Database.GetDataTable(SQL, Values)
            ' Entries hidden in the master data (Eintrag ausblenden) are left out of the choice.
            If Rows.Columns.Contains("Ausgeblendet") Then Rows.DefaultView.RowFilter = "Ausgeblendet = false"
            ' A DataView where the filter applies, so SelectValue can change its RowFilter;
            ' otherwise the table itself.
            Combo.DataSource = If(Rows.Columns.Contains("Ausgeblendet"), CObj(Rows.DefaultView), Rows)
            ' Each refill leaves nothing selected.
            Combo.SelectedIndex = -1
        End Sub

        Public Sub Daten_Details_RefreshButtons()
        End Sub
        ''' <summary>Shows or hides the views beside the form (Sichtbarkeit Zusatzfelder).</summary>
        Public Sub ShowZusatzfelder(Visible As Boolean)
            ' Visibility is set first because RefreshViews does nothing while the views are
            ' hidden.
            _Zusatz.Visible = Visible
            RefreshZusatz()
        End Sub

        ''' <summary>
        ''' Shows or hides a view beside the form (Ansicht Zusatzfelder): the further fields, the place and the places it lies
        ''' in, the corrections, the pictures and documents, the map; "Weitere Eingabefelder" shows the form's further fields.
        ''' </summary>
        Public Sub SetZusatzAnsicht(Ansicht As String, Visible As Boolean)
            ' This caption opens no view; it shows or hides all switched fields of the form.
            If Ansicht = "Weitere Eingabefelder" Then
                For Each Name As String In cSwitchedFields
                    SetFieldVisible(Name, Visible)
                Next
                Exit Sub
            End If
            ' Captions other than the four known views show the grid of the extra fields.
            _Zusatz.SetAnsicht(Ansicht, Visible, _Zusatzfelder)
            RefreshZusatz()
        End Sub

        ''' <summary>Fills the views beside the form for the observation shown.</summary>
        Private Sub RefreshZusatz()
            ' The extras grid is bound even before an application is attached.
            _Zusatzfelder.DataSource = _Extras
            If Application Is Nothing Then Exit Sub
            _Zusatz.Application = Application
            ' A find spot of 0/0 is passed as Nothing, so the map draws no point.
            _Zusatz.RefreshViews(GUID_Daten, GUID_Ort, If(_X.Value = 0 AndAlso _Y.Value = 0, Nothing, New NetTopologySuite.Geometries.Coordinate(_X.Value, _Y.Value)))
        End Sub

        ''' <summary>Puts the find spot (WGS 84) into the form; it is stored with the observation.</summary>
        Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As clsEnums.eToleranz, Genauigkeit As Integer)
            ' Only X and Y are used; both go through Decimal into the NumericUpDown controls,
            ' whose ranges they must fit.
            _X.Value = CDec(X)
            _Y.Value = CDec(Y)
        End Sub
        Public ReadOnly Property GUID_Ort As String
            Get
                ' Gives an empty text while no place is chosen.
                Return If(_Ort.SelectedValue, "").ToString()
            End Get
        End Property
        ''' <summary>Draws the views beside the form anew, the map in the coordinate system of the options.</summary>
        Public Sub RefreshMap()
            RefreshZusatz()
        End Sub
        Public Sub RefreshDesign()
        End Sub
        ''' <summary>Puts the find spot (WGS 84) into the form and the map beside it.</summary>
        Public Sub RefreshDataFundpunkt(X As Double, Y As Double)
            Set_Fundpunkt(X, Y, clsEnums.eToleranz.NoTolerance, 0)
            RefreshZusatz()
        End Sub
        Public Sub RefreshData(Reload As Boolean)
            ReloadData(Reload)
        End Sub
    End Class

    ''' <summary>The observations of one group (tblDaten.GUID_Group); navigating moves from group to group.</summary>
    Public Class ctlGruppe
        Inherits ctlModul
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridGruppe"}
        Private _GUID_Group As String = ""
        Public Property IsWriteProtected As Boolean

        Public Sub New()
            MyBase.New("Gruppenansicht")
            Controls.Add(_Grid)
            _Grid.BringToFront()
        End Sub

        Public Property GUID_Group As String
            Get
                Return _GUID_Group
            End Get
            Set(value As String)
                _GUID_Group = value
                ' Setting the group reloads its observations at once.
                RefreshData(True)
            End Set
        End Property

        Public Sub Navigate(Navigation As clsEnums.eNavigation, IsExcludeAddInData As Boolean)
            ' Groups are ordered by their GUID text, so Up and Down move through that order, not
            ' through the order the groups were made in.
            Dim Groups As List(Of String) = Application.Database.GetDataTable("SELECT DISTINCT GUID_Group FROM tblDaten WHERE GUID_Group IS NOT NULL AND Flag_Deleted = false ORDER BY GUID_Group").
                Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
            ' Without any group the view is cleared.
            If Groups.Count = 0 Then
                GUID_Group = ""
                Exit Sub
            End If
            ' IndexOf gives -1 where the current group is gone or none is set; Up then gives 0,
            ' Down stays at 0, and the other choices start at the first group.
            Dim Index As Integer = Groups.IndexOf(_GUID_Group)
            Select Case Navigation
                Case clsEnums.eNavigation.GoTo_First : Index = 0
                Case clsEnums.eNavigation.GoTo_Last : Index = Groups.Count - 1
                Case clsEnums.eNavigation.Up : Index = Math.Min(Groups.Count - 1, Index + 1)
                Case clsEnums.eNavigation.Down : Index = Math.Max(0, Index - 1)
                Case Else : If Index < 0 Then Index = 0
            End Select
            GUID_Group = Groups(Index)
        End Sub

        Public Sub RefreshData(Reload As Boolean)
            ' Nothing is loaded before an application is attached.
            If Application Is Nothing Then Exit Sub
            _Grid.DataSource = Application.Database.GetDataTable("SELECT tblDaten.ID_Daten AS ""ID_Daten"", tblArten.Art_Wissenschaftlich AS ""Art"", tblDaten.Datum AS ""Datum"", tblDaten.Anzahl AS ""Anzahl"", tblDaten.Bemerkung AS ""Bemerkung"" " &
                "FROM tblDaten LEFT JOIN tblArten ON tblArten.ID_Art = tblDaten.ID_Art WHERE tblDaten.GUID_Group = @p0 AND tblDaten.Flag_Deleted = false ORDER BY tblDaten.ID_Daten", _GUID_Group)
        End Sub

        ''' <summary>The find spot (WGS 84) of the group: it is stored with each of its observations.</summary>
        Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As clsEnums.eToleranz, Genauigkeit As Integer)
            ' Writes the point to every row of the group, deleted ones included, as the statement
            ' does not test Flag_Deleted.
            Application.Database.Execute("UPDATE tblDaten SET X = @p1, Y = @p2 WHERE GUID_Group = @p0", _GUID_Group, X, Y)
        End Sub
        Public Sub RefreshDesign()
        End Sub
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The views beside an observation or a place (Ansicht Zusatzfelder), a tab each, shown while "Sichtbarkeit
    ''' Zusatzfelder" is on: the record's own fields, the place and the places it lies in, the corrections, the pictures
    ''' and documents, and the map.
    ''' </summary>
    Public Class ctlZusatzfelder
        Inherits TabControl
        ''' <summary>
        ''' Each view exists once and is reused; a tab shown again gets a new page holding the same
        ''' control.
        ''' </summary>
        Private ReadOnly _Dateien As New FileManager With {.Dock = DockStyle.Fill}
        Private ReadOnly _Korrekturen As New KorrekturElemente_List With {.Dock = DockStyle.Fill}
        Private ReadOnly _Orte As New ListBox With {.Dock = DockStyle.Fill, .Name = "lstGeographischeElemente"}
        Private ReadOnly _Karte As New ctlMapView
        Public Property Application As clsApplication

        Public Sub New()
            ' Docked right at 420 pixels and hidden until the owner switches the views on.
            Dock = DockStyle.Right
            Width = 420
            Visible = False
            Name = "tabZusatzfelder"
        End Sub

        ''' <summary>Shows or hides the view of that caption; Own is the view of the record's own fields.</summary>
        Public Sub SetAnsicht(Ansicht As String, Visible As Boolean, Own As Control)
            ' Pages are found by their caption, so there is at most one page per view.
            Dim Page As TabPage = TabPages.Cast(Of TabPage)().FirstOrDefault(Function(p) p.Text = Ansicht)
            If Visible AndAlso Page Is Nothing Then
                Page = New TabPage(Ansicht)
                Select Case Ansicht
                    Case "Geographische Elemente" : Page.Controls.Add(_Orte)
                    Case "Korrekturliste" : Page.Controls.Add(_Korrekturen)
                    Case "Bilder und Dokumente" : Page.Controls.Add(_Dateien)
                    Case "Karte" : Page.Controls.Add(_Karte)
                    ' Any unknown caption shows the caller's own control, e.g. the extra fields
                    ' grid of the input form.
                    Case Else : Page.Controls.Add(Own)
                End Select
                TabPages.Add(Page)
            ElseIf Not Visible AndAlso Page IsNot Nothing Then
                ' Only the page is removed; its view stays in its field and is put on a new page
                ' when shown again.
                TabPages.Remove(Page)
            End If
        End Sub

        ''' <summary>Fills the views for the record GUID_Parent (an observation or a place) at the place GUID_Ort, with its find spot (WGS 84) where it has one.</summary>
        Public Sub RefreshViews(GUID_Parent As String, GUID_Ort As String, Fundpunkt As NetTopologySuite.Geometries.Coordinate)
            ' Nothing is loaded while the control is hidden, so it must be refreshed after being
            ' shown.
            If Not Visible OrElse Application Is Nothing Then Exit Sub
            _Dateien.Application = Application
            _Dateien.GUID_Parent = GUID_Parent
            _Dateien.RefreshData(False)
            _Korrekturen.Application = Application
            ' Where the parent is the place itself, the corrections are listed for the place;
            ' otherwise for the observation, with the place left empty.
            _Korrekturen.GUID_Daten = If(GUID_Parent = GUID_Ort, "", GUID_Parent)
            _Korrekturen.GUID_Ort = If(GUID_Parent = GUID_Ort, GUID_Ort, "")
            _Korrekturen.FillGrid(True)
            ' The recursive query climbs GUID_Parent from the place upward, Ebene 0 being the
            ' place itself; sorting by Ebene downward lists the outermost place first and the
            ' place last.
            _Orte.DataSource = Application.Database.GetDataTable("WITH RECURSIVE Kette AS (SELECT GUID_Parent, Ortsbezeichnung, 0 AS Ebene FROM tblGeometrie WHERE GUID_Ort = @p0 " &
                "UNION ALL SELECT g.GUID_Parent, g.Ortsbezeichnung, k.Ebene + 1 FROM tblGeometrie g JOIN Kette k ON g.GUID_Ort = k.GUID_Parent) " &
                "SELECT Ortsbezeichnung FROM Kette ORDER BY Ebene DESC", GUID_Ort)
            ' Lower case, because the unquoted column name comes back from PostgreSQL in lower
            ' case.
            _Orte.DisplayMember = "ortsbezeichnung"
            _Karte.Items.Clear()
            ' Where the options' coordinate system is refused, the map falls back to EPSG 4326
            ' (WGS 84).
            If Not _Karte.SetEPSG(Application.Optionen.ViewSettings.EPSG) Then _Karte.SetEPSG(4326)
            ' Without a place no outline is looked up.
            Dim Outline As NetTopologySuite.Geometries.Geometry = If(GUID_Ort = "", Nothing, New clsFunctions().GetGeometryFromGUID_Ort(Application.Database, GUID_Ort))
            If Outline IsNot Nothing Then _Karte.AddItem(GUID_Ort, "", Outline, Color.SeaGreen, 10)
            If Fundpunkt IsNot Nothing Then _Karte.AddItem(GUID_Parent, "", New NetTopologySuite.Geometries.Point(Fundpunkt), Color.Red, 12)
            ' Zooms to whatever was added: the outline, the find spot, both or neither.
            _Karte.ZoomToItems()
        End Sub
    End Class
End Namespace
