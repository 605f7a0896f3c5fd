Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>A module of the main window; it shows its name until it shows content of its own.</summary>
    Public MustInherit Class ctlModul
        Inherits UserControl
        ''' <summary>
        ''' Set by the owner of the module or by a subclass's constructor; the list, label and map
        ''' modules below leave their loads early while it is Nothing, so such a module shows an
        ''' empty grid or map.
        ''' </summary>
        Public Property Application As clsApplication
        ''' <summary>Raised when the module's list was loaded anew, so that the window's status bar follows its count.</summary>
        Public Event ListRefreshed()

        ''' <summary>
        ''' Called by ctlListModul.RefreshData only after the grid holds its new rows and NumRows
        ''' and OnRefreshed have run, so a handler of ListRefreshed already reads the new count.
        ''' </summary>
        Protected Sub OnListRefreshed()
            RaiseEvent ListRefreshed()
        End Sub

        Protected Sub New(ModulName As String)
            ' The control's Name becomes the runtime type's name, e.g. "Briefe_List" for the
            ' letters module, not the text passed in; that text only goes to the label.
            Name = [GetType]().Name
            ' The label is named "ModulName" so that OnControlAdded can tell it apart from the
            ' module's own controls and find it again by key.
            Controls.Add(New Label With {.Text = ModulName, .Name = "ModulName", .AutoSize = True, .Location = New Point(12, 12),
                                         .Font = New Font(SystemFonts.DefaultFont.FontFamily, 14)})
        End Sub

        ''' <summary>The name stays only while the module shows nothing else.</summary>
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            ' The base call comes first so that ControlAdded handlers run as usual before the
            ' label is hidden.
            MyBase.OnControlAdded(e)
            ' Any control with another name hides the label, while the label's own addition in the
            ' constructor is passed over by the name test. Nothing here shows it again, so a
            ' module that adds its grid or map in its constructor hides its name at once.
            ' ContainsKey guards the lookup where the label was removed.
            If e.Control.Name <> "ModulName" AndAlso Controls.ContainsKey("ModulName") Then Controls("ModulName").Visible = False
        End Sub

        ''' <summary>The key columns stay in the grid's rows for the actions but are not shown.</summary>
        Protected Shared Sub HideColumns(Grid As DataGridView, ParamArray Names() As String)
            ' The columns are hidden on DataBindingComplete rather than at once, because a grid
            ' builds its columns anew on each binding; the handler runs after every change of
            ' DataSource, so each reload in RefreshData hides them again. Each call adds one more
            ' handler for the grid's lifetime.
            AddHandler Grid.DataBindingComplete, Sub()
                                                     For Each Column As DataGridViewColumn In Grid.Columns
                                                         ' The match is by exact, case-sensitive column name,
                                                         ' as the database returns it (hence the lower-case
                                                         ' names used by several lists). Every column not
                                                         ' named is made visible, so a column hidden by other
                                                         ' code shows again after the next binding.
                                                         Column.Visible = Not Names.Contains(Column.Name)
                                                     Next
                                                 End Sub
        End Sub

        ''' <summary>Enables or disables the fields of a form (all its controls but the labels), e.g. for write protection.</summary>
        Protected Shared Sub EnableFields(Form As Control, Enabled As Boolean)
            ' Only the direct children are visited; a field inside a panel is not set itself, but
            ' setting the panel's Enabled disables it with its contents.
            For Each c As Control In Form.Controls
                ' Labels are skipped so that their captions keep their normal look while the
                ' fields are locked.
                If Not TypeOf c Is Label Then c.Enabled = Enabled
            Next
        End Sub

        ''' <summary>Ends the edit of the grid's cell and row, so that the values typed are in its table (the grid's own new row stays out).</summary>
        Protected Shared Sub EndGridEdit(Grid As DataGridView)
            ' Commits the value of the cell being edited to the row it is bound to; the row's own
            ' edit can still be pending after this.
            Grid.EndEdit()
            ' EndCurrentEdit on the binding manager of the DataSource ends the row's pending edit,
            ' so the typed values reach the DataRow and its RowState changes. It is skipped
            ' without a source or current row, and on the grid's own new row, which would
            ' otherwise be committed into the table as a real row.
            If Grid.DataSource IsNot Nothing AndAlso Grid.CurrentRow IsNot Nothing AndAlso Not Grid.CurrentRow.IsNewRow Then Grid.BindingContext(Grid.DataSource).EndCurrentEdit()
        End Sub

        ''' <summary>
        ''' Keeps an empty row at the end of the grid's table, into which a new entry is typed (the grid's own new row fails
        ''' under Mono); a row counts as empty while its column Key is.
        ''' </summary>
        Protected Shared Sub KeepEmptyRow(Grid As DataGridView, Key As String)
            ' The grid's own new row is switched off; a real DataRow added to the table plays its
            ' part, so an entry typed into it is an ordinary row of the table.
            Grid.AllowUserToAddRows = False
            ' Offer adds one blank DataRow when every row not deleted has a non-blank Key. Keys
            ' "A" and "B" give a new row; "A" and a blank one add nothing, as the blank row is
            ' still waiting. An empty table also gets one, since All is True for no rows; a source
            ' that is not a DataTable gets none.
            Dim Offer As Action = Sub()
                                      Dim Table As DataTable = TryCast(Grid.DataSource, DataTable)
                                      ' Deleted rows count as filled before their Key is read,
                                      ' because reading the current value of a deleted DataRow
                                      ' raises an exception.
                                      If Table IsNot Nothing AndAlso Table.Rows.Cast(Of DataRow)().All(Function(r) r.RowState = DataRowState.Deleted OrElse Standard.Components.NZ(r(Key), "").ToString().Trim() <> "") Then Table.Rows.Add()
                                  End Sub
            ' Each new data source is checked at once, so a freshly bound table gets its blank
            ' row.
            AddHandler Grid.DataSourceChanged, Sub() Offer()
            ' BeginInvoke posts Offer to the message queue, so the table is checked once the grid
            ' has finished ending the edit rather than from inside the CellEndEdit event.
            AddHandler Grid.CellEndEdit, Sub() Grid.BeginInvoke(Offer)
        End Sub

        ''' <summary>Shows a date of the database; an empty one (DBNull) leaves the field unchecked, so that it stays empty.</summary>
        Protected Shared Sub SetValue(Field As DateTimePicker, Value As Object)
            ' Without the check box the picker could not express an empty date; GetValue reads
            ' Checked to tell empty from set.
            Field.ShowCheckBox = True
            ' Checked is set before Value. For DBNull the picker keeps its previous date in Value,
            ' hidden behind the cleared box; GetValue ignores it while unchecked.
            Field.Checked = Value IsNot DBNull.Value
            ' CDate converts what the database gave; a value that is not a date raises an
            ' InvalidCastException here.
            If Field.Checked Then Field.Value = CDate(Value)
        End Sub

        ''' <summary>Shows a number of the database; an empty one (DBNull) leaves the field blank.</summary>
        Protected Shared Sub SetValue(Field As NumericUpDown, Value As Object)
            ' Only a real number reaches Value; a number outside Minimum..Maximum makes the
            ' control raise an ArgumentOutOfRangeException. For DBNull the previous Value stays
            ' and only the text is blanked.
            If Value IsNot DBNull.Value Then Field.Value = CDec(Value)
            ' The text is written after Value so that the field ends showing either the number or
            ' nothing; a blank text is what GetValue takes as empty. A plain NumericUpDown may
            ' write its Value back over the blank when it validates; CountBox keeps it blank.
            Field.Text = If(Value Is DBNull.Value, "", CDec(Value).ToString())
        End Sub

        ''' <summary>Selects the value of the database in a choice; an empty one (DBNull) selects nothing.</summary>
        Protected Shared Sub SetValue(Field As ComboBox, Value As Object)
            ' Only DBNull takes this branch; a Nothing value goes to SelectedValue like any other.
            If Value Is DBNull.Value Then
                ' A bound list that showed an entry goes back to its first entry at the first -1 (Mono); the second empties it.
                Field.SelectedIndex = -1
                Field.SelectedIndex = -1
            Else
                ' SelectedValue is matched against the list's ValueMember, so the ComboBox must be
                ' bound with a ValueMember for this branch to select anything.
                Field.SelectedValue = Value
            End If
        End Sub

        ''' <summary>The date of the field for the database; Nothing where it is empty.</summary>
        Protected Shared Function GetValue(Field As DateTimePicker) As Object
            ' Only the date part is returned, so a picker showing 14:30 gives midnight of that
            ' day. CObj makes the If an Object; without it the If would be typed Date and Nothing
            ' would become the default date instead of an empty value.
            Return If(Field.Checked, CObj(Field.Value.Date), Nothing)
        End Function

        ''' <summary>The number of the field for the database; Nothing where it is empty.</summary>
        Protected Shared Function GetValue(Field As NumericUpDown) As Object
            ' A blank text (after trimming) gives Nothing. Otherwise Value goes through CInt,
            ' which rounds to the nearest whole number with halves to even: 2.5 gives 2, 3.5 gives
            ' 4, so decimal places are lost. Reading Value first validates any text the user
            ' typed.
            Return If(Field.Text.Trim() = "", Nothing, CObj(CInt(Field.Value)))
        End Function

        ''' <summary>
        ''' A count that may be empty: a NumericUpDown shows its Value again whenever it validates its text (on leaving it,
        ''' on reading Value); this one leaves an empty text empty.
        ''' </summary>
        Protected Class CountBox
            Inherits NumericUpDown

            ''' <summary>
            ''' For a blank text only UserEdit is cleared, so the base validation, which would parse
            ''' the text and write Value back into it, does not run; later reads of Value then see
            ''' no pending edit. Any other text is validated as usual.
            ''' </summary>
            Protected Overrides Sub ValidateEditText()
                If Text.Trim() = "" Then UserEdit = False Else MyBase.ValidateEditText()
            End Sub

            ''' <summary>
            ''' The base method writes the formatted Value into Text. For a blank text the user
            ''' typed, this is skipped once and UserEdit cleared, so the field stays blank; in every
            ''' other case the text is rebuilt from Value.
            ''' </summary>
            Protected Overrides Sub UpdateEditText()
                If Text.Trim() = "" AndAlso UserEdit Then UserEdit = False Else MyBase.UpdateEditText()
            End Sub
        End Class

        ''' <summary>Adds a button of the module's tool bar, named "cmd" and its text without spaces.</summary>
        Protected Shared Sub AddToolButton(Tools As Control, Text As String, Click As Action)
            ' Only spaces are removed from the name: "Karte speichern" gives "cmdKartespeichern"
            ' and "Löschen" gives "cmdLöschen". Two buttons with the same text in one panel share
            ' a Name, which matters where controls are looked up by key.
            Dim Button As New Button With {.Text = Text, .AutoSize = True, .Name = "cmd" & Text.Replace(" ", "")}
            ' The lambda drops sender and event arguments, so callers pass a plain Action.
            AddHandler Button.Click, Sub() Click()
            ' Buttons appear in the order added, as the modules place them in a FlowLayoutPanel.
            Tools.Controls.Add(Button)
        End Sub
    End Class

    ''' <summary>A module that lists rows of the query SelectSQL, restricted by WhereClause and Conditions, at most MaxItems.</summary>
    Public MustInherit Class ctlListModul
        Inherits ctlModul
        ''' <summary>
        ''' The context menu starts empty so that subclasses add their own entries (Importe_List
        ''' does); with AllowUserToAddRows off, Grid.Rows.Count is exactly the number of data rows,
        ''' which RefreshData stores in NumRows.
        ''' </summary>
        Protected ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridListe",
                                                          .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .ContextMenuStrip = New ContextMenuStrip}
        ''' <summary>
        ''' A value of 0 or less adds no LIMIT, so the whole result is loaded.
        ''' </summary>
        Public Property MaxItems As Integer
        ''' <summary>
        ''' Set from outside (FileManager.SetFilter does); RefreshData adds it in parentheses after
        ''' the subclass's own conditions, joined with AND.
        ''' </summary>
        Public Property WhereClause As String = ""
        ''' <summary>
        ''' Updated only by RefreshData after each load; read through NumFilteredRows and
        ''' List_NumFilteredRows in subclasses.
        ''' </summary>
        Public Property NumRows As Integer
        ''' <summary>
        ''' Kept current by the SelectionChanged handler in the constructor rather than computed on
        ''' demand.
        ''' </summary>
        Public Property NumSelected As Integer
        Protected Sub New(ModulName As String)
            MyBase.New(ModulName)
            Controls.Add(Grid)
            ' BringToFront puts the Fill-docked grid first in the z-order, so it is docked last
            ' and takes only the space left by tool bars docked at the top.
            Grid.BringToFront()
            AddHandler Grid.SelectionChanged, Sub() NumSelected = Grid.SelectedRows.Count
        End Sub

        ''' <summary>The query of the list ("" for a list this database does not hold) and its own conditions, whose values are the parameters @p0, @p1, ...</summary>
        Protected Overridable ReadOnly Property SelectSQL As String = ""
        ''' <summary>
        ''' The default is one list object kept by the property; RefreshData copies it before adding
        ''' to it, so it never grows.
        ''' </summary>
        Protected Overridable ReadOnly Property Conditions As List(Of String) = New List(Of String)
        Protected Overridable ReadOnly Property Parameters As Object() = {}

        Public Sub RefreshData(ShowWait As Boolean)
            ' Without an application or a query the grid keeps what it showed, and neither
            ' OnRefreshed nor ListRefreshed is raised.
            If Application Is Nothing OrElse SelectSQL = "" Then Exit Sub
            ' ToList copies the conditions; adding to the default list itself would gather one
            ' more WhereClause on each refresh.
            Dim Where As List(Of String) = Conditions.ToList()
            ' A blank or all-space WhereClause adds nothing.
            If WhereClause.Trim() <> "" Then Where.Add("(" & WhereClause & ")")
            Grid.DataSource = Application.Database.GetDataTable(SelectSQL & If(Where.Count > 0, " WHERE " & String.Join(" AND ", Where), "") &
                                                                 If(MaxItems > 0, " LIMIT " & MaxItems, ""), Parameters)
            ' Counted after binding, so it is the number of rows loaded, at most MaxItems where
            ' that is set.
            NumRows = Grid.Rows.Count
            ' OnRefreshed runs before ListRefreshed, so a subclass's own event (e.g.
            ' Grid_Refreshed) fires before the window reads the count.
            OnRefreshed()
            OnListRefreshed()
        End Sub

        ''' <summary>
        ''' Empty hook for subclasses; KorrekturElemente_List raises its own event from it.
        ''' </summary>
        Protected Overridable Sub OnRefreshed()
        End Sub

        ''' <summary>The values of a column in the selected rows.</summary>
        Protected Function SelectedValues(Column As String) As List(Of String)
            ' The column is found by the name the grid gives it; a DBNull cell gives "" through
            ' ToString. The values come in the order of the grid's SelectedRows collection.
            Return Grid.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(Column).Value.ToString()).ToList()
        End Function
    End Class

    ''' <summary>
    ''' The reference lists the user may edit (clsReferenzEditor.User_EditReferenceTables): the values of the list chosen,
    ''' in an editable grid stored with "Speichern" (Manipulate_Values); the species of a category (Referenz; Flora: the
    ''' plants); or the history of the changes stored (HistorieReferenzliste).
    ''' </summary>
    Public Class ctlReferenzEditor
        Inherits ctlModul
        ''' <summary>
        ''' Raised at the end of the DisplayType setter, after the grid has been reloaded for the
        ''' new view.
        ''' </summary>
        Public Event RefreshButtonsMinimum()
        ''' <summary>
        ''' The Description texts are what the view chooser shows, through the Format handler in the
        ''' constructor.
        ''' </summary>
        Public Enum eDisplayType
            <ComponentModel.Description("Werte bearbeiten")> Manipulate_Values = 0
            <ComponentModel.Description("Historie der Referenzlisten")> HistorieReferenzliste = 1
            <ComponentModel.Description("Artenreferenzliste")> Referenz = 2
            <ComponentModel.Description("Flora")> Flora = 3
        End Enum
        Private ReadOnly _Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        Private ReadOnly _Ansicht As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200, .Name = "cboAnsicht", .FormattingEnabled = True}
        ''' <summary>
        ''' Holds clsTable objects of the editable lists, shown by their Caption; Init fills it.
        ''' </summary>
        Private ReadOnly _Listen As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 240, .Name = "cboReferenzliste"}
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .Name = "gridReferenz"}
        ''' <summary>
        ''' Made anew on each load of the values view; Store writes the edited rows back through it.
        ''' </summary>
        Private _Adapter As DbDataAdapter
        ''' <summary>
        ''' The table of the values view; it is Nothing in every other view, so Store returns False
        ''' there.
        ''' </summary>
        Private _Werte As DataTable
        Private _DisplayType As eDisplayType
        ''' <summary>
        ''' True while the database lacks tblReferenzHistorie; the history view then shows nothing
        ''' and Store creates the table before its first history entry.
        ''' </summary>
        Public Property MustCheckDataBaseStructure As Boolean
        Public Property ReferenzEditor As clsReferenzEditor
        Public Property ID_UF As Integer
        Public Property ID_Biotop As Integer
        Public Property Table As Tables.clsTable
        Public Property ID_Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender
        Public Property Kategorie As clsEnums.eKategorie
        Public Property EditMode As Integer
        Public Property ID_ArtenDetailGruppe As Integer

        Public Sub New(Application As clsApplication)
            MyBase.New("Referenzlistenpflege")
            Me.Application = Application
            ReferenzEditor = New clsReferenzEditor(Application)
            ' The table name is compared in lower case, as PostgreSQL keeps unquoted names; CLng
            ' takes the count as it comes from the database. A count of 0 sets the flag.
            MustCheckDataBaseStructure = CLng(Application.Database.GetDataTable("SELECT COUNT(*) FROM information_schema.tables WHERE table_name = 'tblreferenzhistorie'").Rows(0)(0)) = 0
            ' The enum values go into the chooser boxed, in the order GetValues gives them (by
            ' value).
            _Ansicht.Items.AddRange([Enum].GetValues(GetType(eDisplayType)).Cast(Of Object)().ToArray())
            ' Format swaps each item's display text for its Description, so the chooser shows
            ' "Werte bearbeiten" etc. while SelectedItem stays the enum value.
            AddHandler _Ansicht.Format, Sub(sender, e) e.Value = clsEnums.GetEnumDescription(CType(e.ListItem, eDisplayType))
            ' SelectionChangeCommitted fires only on a choice by the user, so the DisplayType
            ' setter, which sets SelectedItem itself, does not call back into itself.
            AddHandler _Ansicht.SelectionChangeCommitted, Sub() DisplayType = CType(_Ansicht.SelectedItem, eDisplayType)
            ' Also user-only; the chosen clsTable's Table value goes to SetList, which reloads the
            ' values view.
            AddHandler _Listen.SelectionChangeCommitted, Sub() SetList(CType(_Listen.SelectedItem, Tables.clsTable).Table)
            _Listen.DisplayMember = "Caption"
            _Tools.Controls.AddRange({_Ansicht, _Listen})
            ' The Boolean result of Store is dropped here; failures are shown by Store itself.
            AddToolButton(_Tools, "Speichern", Sub() Store())
            Controls.Add(_Grid)
            Controls.Add(_Tools)
            ' Grid added before the tool bar and then brought to the front, so the tool bar is
            ' docked first at the top and the Fill grid takes the rest.
            _Grid.BringToFront()
        End Sub

        Public Property DisplayType As eDisplayType
            Get
                Return _DisplayType
            End Get
            Set(value As eDisplayType)
                _DisplayType = value
                ' Keeps the chooser in step when the view is set from code.
                _Ansicht.SelectedItem = value
                ' The list chooser is only enabled in the values view; the other views do not use
                ' it.
                _Listen.Enabled = value = eDisplayType.Manipulate_Values
                ' The grid is reloaded on every set, even where the view stays the same.
                RefreshGrid(True, False)
                RaiseEvent RefreshButtonsMinimum()
            End Set
        End Property

        ''' <summary>Shows a reference list: its table (0 = unchanged), user reference list and biotope list.</summary>
        Public Sub SetList(Optional Table As Object = Nothing, Optional ID_UF As Integer = 0, Optional ID_Biotop As Integer = 0)
            ' A value of 0 keeps the current unit, so SetList(0, 12) changes only the biotope
            ' list... wait SetList(Nothing, 12) would change ID_UF to 12 and leave ID_Biotop; 0
            ' always means unchanged for both.
            If ID_UF <> 0 Then Me.ID_UF = ID_UF
            If ID_Biotop <> 0 Then Me.ID_Biotop = ID_Biotop
            ' Nothing or 0 keeps the current table. SetList(3) takes the table of the enum value 3
            ' from the editor's database tables; CInt works on the boxed value the list chooser
            ' passes in.
            If Table IsNot Nothing AndAlso CInt(Table) <> 0 Then Me.Table = ReferenzEditor.DataBase_Tables.Table(CType(CInt(Table), Tables.clsTables.eTables))
            ' Brings the list chooser in line with the table now shown.
            _Listen.SelectedItem = Me.Table
            ' Every call switches to the values view, and the setter reloads the grid for the new
            ' table.
            DisplayType = eDisplayType.Manipulate_Values
        End Sub

        ''' <summary>The species of the category in the species reference list.</summary>
        Public Sub SearchArt(Kategorie As clsEnums.eKategorie)
            Me.Kategorie = Kategorie
            ' The plants category goes to the Flora view, which always filters on plants; every
            ' other category uses the Referenz view, which filters on Kategorie.
            DisplayType = If(Kategorie = clsEnums.eKategorie.Pflanzen, eDisplayType.Flora, eDisplayType.Referenz)
        End Sub

        ''' <summary>Adds the history of the reference lists where a database of an earlier build lacks it.</summary>
        Public Sub CheckDataBaseStructure()
            Application.Database.CreateSchema()
            ' Cleared so that Store does not create the schema again and the history view starts
            ' to load.
            MustCheckDataBaseStructure = False
        End Sub

        ''' <summary>The lists the user may edit.</summary>
        Public Sub Init()
            _Listen.Items.Clear()
            ' Each table the user may edit is turned into its clsTable object, so the chooser
            ' holds objects, not numbers.
            _Listen.Items.AddRange(ReferenzEditor.User_EditReferenceTables.Select(Function(t) CObj(ReferenzEditor.DataBase_Tables.Table(t))).ToArray())
            ' Without a chosen table the first list is taken; with no editable lists Table stays
            ' Nothing and the values view loads nothing.
            If Table Is Nothing AndAlso _Listen.Items.Count > 0 Then Table = CType(_Listen.Items(0), Tables.clsTable)
            _Listen.SelectedItem = Table
        End Sub

        ''' <summary>The central reference lists, against which the lists would be synchronised, cannot be reached from here.</summary>
        Public Sub DoCheckForSync()
        End Sub

        Public Sub RefreshGrid(Reload As Boolean, KeepPosition As Boolean)
            ' The grid and _Werte are cleared first, so a view that loads nothing shows an empty
            ' grid and Store returns False outside the values view.
            _Grid.DataSource = Nothing
            _Werte = Nothing
            ' Only the values view is editable; history and species lists are read-only.
            _Grid.ReadOnly = DisplayType <> eDisplayType.Manipulate_Values
            ' Follows ReadOnly, so the grid's new row appears only in the values view.
            _Grid.AllowUserToAddRows = Not _Grid.ReadOnly
            Select Case DisplayType
                Case eDisplayType.HistorieReferenzliste
                    ' Loaded only once the history table exists; newest first, and among entries
                    ' with the same Datum the higher ID_Historie first.
                    If Not MustCheckDataBaseStructure Then _Grid.DataSource = Application.Database.GetDataTable("SELECT Datum AS ""Datum"", Tabelle AS ""Referenzliste"", " &
                        "Aktion AS ""Aktion"", Wert AS ""Wert"", Benutzer AS ""Benutzer"" FROM tblReferenzHistorie ORDER BY Datum DESC, ID_Historie DESC")
                Case eDisplayType.Referenz, eDisplayType.Flora
                    ' With @p0 at 0 or below the first test is true for every row, so all species
                    ' are listed; otherwise only those of that category. The Flora view always
                    ' passes the plants category, whatever Kategorie holds.
                    _Grid.DataSource = Application.Database.GetDataTable("SELECT SystemCode AS ""Code"", Art_Wissenschaftlich AS ""Art"", Art_Deutsch AS ""Deutscher Name"" " &
                        "FROM tblArten WHERE @p0 <= 0 OR ID_Kategorie = @p0 ORDER BY Art_Wissenschaftlich", CInt(If(DisplayType = eDisplayType.Flora, clsEnums.eKategorie.Pflanzen, Kategorie)))
                Case eDisplayType.Manipulate_Values
                    ' Without a chosen table the grid stays empty and _Werte stays Nothing.
                    If Table Is Nothing Then Exit Sub
                    ' The factory is taken from the connection itself, so adapter and command
                    ' builder belong to the same provider as the database.
                    Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(Application.Database.OLEDBConnection)
                    _Adapter = Factory.CreateDataAdapter()
                    ' SELECT * takes every column of the table, so the command builder sees its
                    ' key columns too.
                    _Adapter.SelectCommand = Application.Database.CreateCommand("SELECT * FROM " & Table.TableName)
                    Dim Builder As DbCommandBuilder = Factory.CreateCommandBuilder()
                    ' Attached to the adapter, the builder creates the INSERT, UPDATE and DELETE
                    ' commands when Update runs; these need the table to have a primary key or
                    ' unique column.
                    Builder.DataAdapter = _Adapter
                    _Werte = New DataTable
                    ' After Fill all rows are Unchanged, so Store sees only the changes made in
                    ' the grid since this load.
                    _Adapter.Fill(_Werte)
                    _Grid.DataSource = _Werte
            End Select
        End Sub

        ''' <summary>Stores the changed values of the list shown and writes each change to the history; False where the database refused them.</summary>
        Public Function Store() As Boolean
            If _Werte Is Nothing Then Return False
            ' Commits the cell still being edited, so its value counts as a change.
            _Grid.EndEdit()
            ' The changes are read before Update, because Update accepts them: RowState returns to
            ' Unchanged and deleted rows leave the table, after which nothing would tell what
            ' changed. Each row gives {action, values}: an added row with 7 and "Moos" gives
            ' {"Neu", "7; Moos"}. A deleted row is read from its Original version, as its current
            ' values cannot be read.
            Dim Changes As List(Of String()) = _Werte.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Unchanged).
                Select(Function(r) {If(r.RowState = DataRowState.Added, "Neu", If(r.RowState = DataRowState.Deleted, "Gelöscht", "Geändert")),
                                    String.Join("; ", r.Table.Columns.Cast(Of DataColumn)().Select(Function(c) r(c, If(r.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current)).ToString()))}).ToList()
            Try
                ' All added, changed and deleted rows are written in one call with the builder's
                ' commands.
                _Adapter.Update(_Werte)
            Catch ex As DbException
                ' On a database refusal no history is written and the grid keeps the edits, so the
                ' user can correct them.
                Application.ShowMsgBox_Error("Die Referenzliste kann nicht gespeichert werden: " & ex.Message)
                Return False
            End Try
            ' The history table is created only now, just before its first entry.
            If MustCheckDataBaseStructure Then CheckDataBaseStructure()
            For Each Change As String() In Changes
                ' One history row per changed row: the list's caption, the action, the joined
                ' values and the user's login.
                Application.Database.Execute("INSERT INTO tblReferenzHistorie (Tabelle, Aktion, Wert, Benutzer) VALUES (@p0, @p1, @p2, @p3)", Table.Caption, Change(0), Change(1), Application.User.Login)
            Next
            ' Reloads the table, so new rows show the values the database gave them.
            RefreshGrid(True, True)
            Return True
        End Function
    End Class


    ''' <summary>The map for export: the observations drawn with the caption, written to an image file.</summary>
    Public Class ctlExportMap
        Inherits ctlMapModul
        Public Sub New(Application As clsApplication)
            MyBase.New("Kartenexport")
            Me.Application = Application
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            ' The default name ends in .png; the button's Click runs the dialog and passes the
            ' chosen path on to SaveImage.
            AddToolButton(Tools, "Karte speichern", Sub()
                                                        Using Dialog As New SaveFileDialog With {.Filter = "PNG-Bild (*.png)|*.png|JPEG-Bild (*.jpg)|*.jpg|Bitmap (*.bmp)|*.bmp", .FileName = "Verbreitungskarte.png"}
                                                            If Dialog.ShowDialog(Me) = DialogResult.OK Then SaveImage(Dialog.FileName)
                                                        End Using
                                                    End Sub)
            ' Added after the map, the panel is docked first and stays above the map.
            Controls.Add(Tools)
        End Sub
        Public Property Caption_Text As String = ""
        Public Sub ClearData()
            ' The keys are copied with ToList first, because Clear_Layer removes entries from both
            ' dictionaries and a dictionary cannot change while it is enumerated.
            For Each Key As String In _Layers.Keys.Concat(_Orte.Keys).ToList()
                Clear_Layer(Key)
            Next
        End Sub
        ''' <summary>Takes the observations for the map; Count is how many there are.</summary>
        Public Overloads Function Add_Beobachtungen(Items As List(Of clsBeobachtungData), ByRef Count As Integer) As Boolean
            ' Every observation of the export goes to the one layer "Beobachtungen"; Count is its
            ' total after adding.
            Return Add_Beobachtungen("Beobachtungen", Items, Count)
        End Function
        Public Sub CreateMap(Reload As Boolean)
            ' The caption is set before drawing so that it appears on the map and in the saved
            ' image.
            View.Title = Caption_Text
            ' Always zooms to the drawn items, whatever Reload says.
            DrawLayers(True)
        End Sub
        ''' <summary>Writes the map with its points to an image file.</summary>
        Public Sub SaveImage(FileName As String)
            View.SaveImage(FileName)
        End Sub
    End Class

    ''' <summary>The observations chosen for labels, in a list; "Drucken" shows the labels in a print preview, from which they are printed.</summary>
    Public Class ctlEtiketten
        Inherits ctlModul
        ''' <summary>
        ''' Read-only, whole-row selection; "Entfernen" works on the selected rows.
        ''' </summary>
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridEtiketten",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>
        ''' Stays empty until InitControl adds the buttons.
        ''' </summary>
        Private ReadOnly _Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        ''' <summary>
        ''' Starts as an empty table, so PrintPreview does nothing before the first load.
        ''' </summary>
        Private _Labels As New DataTable
        ''' <summary>
        ''' Index of the next label to draw; it runs across the pages of one print run.
        ''' </summary>
        Private _NextLabel As Integer

        Public Sub New()
            MyBase.New("Etikettendruck")
            Controls.Add(_Grid)
            Controls.Add(_Tools)
            _Grid.BringToFront()
            ' The key stays in the rows for "Entfernen" but is not shown.
            HideColumns(_Grid, "GUID_Daten")
        End Sub

        ''' <summary>The observations chosen for labels.</summary>
        Public ReadOnly Property GUIDs_Daten As New List(Of String)

        Public Sub Add_GUID_Daten(GUID_Daten As String)
            ' A GUID already chosen is not added twice; the grid is reloaded either way.
            If Not GUIDs_Daten.Contains(GUID_Daten) Then GUIDs_Daten.Add(GUID_Daten)
            RefreshGrid()
        End Sub

        ''' <summary>The buttons of the module: print (preview), remove the selected labels, remove all.</summary>
        Public Sub InitControl()
            ' The buttons are added only once, on the first call.
            If _Tools.Controls.Count > 0 Then Exit Sub
            AddToolButton(_Tools, "Drucken", AddressOf PrintPreview)
            AddToolButton(_Tools, "Entfernen", Sub()
                                                   For Each Row As DataGridViewRow In _Grid.SelectedRows
                                                       ' Only the choice is changed; the observations stay
                                                       ' in the database.
                                                       GUIDs_Daten.Remove(Row.Cells("GUID_Daten").Value.ToString())
                                                   Next
                                                   RefreshGrid()
                                               End Sub)
            AddToolButton(_Tools, "Alle entfernen", Sub()
                                                        GUIDs_Daten.Clear()
                                                        RefreshGrid()
                                                    End Sub)
        End Sub

        Public Sub RefreshGrid()
            If Application Is Nothing Then Exit Sub
            ' LEFT JOINs keep an observation whose species, place or observer is missing, with
            ' blank fields on its label. ANY(@p0) takes the GUIDs as one array parameter, so an
            ' empty choice gives an empty table; rows come in the order of ID_Daten.
            _Labels = Application.Database.GetDataTable("SELECT a.Art_Wissenschaftlich AS ""Art"", d.Datum AS ""Datum"", o.Ortsbezeichnung AS ""Ort"", " &
                "b.Name AS ""Beobachter"", d.Anzahl AS ""Anzahl"", d.GUID_Daten AS ""GUID_Daten"" FROM tblDaten d LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art " &
                "LEFT JOIN tblGeometrie o ON o.GUID_Ort = d.GUID_Ort LEFT JOIN tblBeobachter b ON b.GUID_Beobachter = d.GUID_Beobachter " &
                "WHERE d.GUID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {GUIDs_Daten.ToArray()})
            ' The same table feeds the grid and PrintLabels, so the labels follow the list as
            ' shown.
            _Grid.DataSource = _Labels
        End Sub

        ''' <summary>The labels, three across, in the system's print preview.</summary>
        Public Sub PrintPreview()
            ' Without rows the preview is not opened.
            If _Labels.Rows.Count = 0 Then Exit Sub
            Using Document As New Drawing.Printing.PrintDocument, Preview As New PrintPreviewDialog With {.Document = Document, .Width = 800, .Height = 600}
                ' Reset once before the preview draws its pages.
                _NextLabel = 0
                ' The Using disposes document and dialog when the preview closes.
                AddHandler Document.PrintPage, AddressOf PrintLabels
                Preview.ShowDialog(Me)
            End Using
        End Sub

        Private Sub PrintLabels(sender As Object, e As Drawing.Printing.PrintPageEventArgs)
            ' Three columns fill the margin width: 650 units give 216.67 each, and each box is 6
            ' smaller to leave a gap.
            Dim Width As Single = e.MarginBounds.Width / 3.0F
            ' The page's Graphics measures in hundredths of an inch, so a row of labels is 0.9
            ' inch high.
            Const Height As Single = 90
            Dim Y As Single = e.MarginBounds.Top
            ' A row is drawn only while it fits: with top 100 and bottom 1000 the rows start at
            ' 100, 190, ... 910 (910 + 90 = 1000 still fits), giving 10 rows and 30 labels a page.
            While _NextLabel < _Labels.Rows.Count AndAlso Y + Height <= e.MarginBounds.Bottom
                For Column As Integer = 0 To 2
                    ' The last row may be partly filled when the labels run out.
                    If _NextLabel >= _Labels.Rows.Count Then Exit For
                    Dim Row As DataRow = _Labels.Rows(_NextLabel)
                    Dim Box As New RectangleF(e.MarginBounds.Left + Column * Width, Y, Width - 6, Height - 6)
                    e.Graphics.DrawRectangle(Pens.Black, Box.X, Box.Y, Box.Width, Box.Height)
                    ' Lines: species, date (blank for DBNull), place, observer, then ", n Ind."
                    ' where a count is stored; the text is drawn 4 units inside the frame in the
                    ' module's Font.
                    e.Graphics.DrawString(Row("Art").ToString() & vbNewLine & If(Row("Datum") Is DBNull.Value, "", CDate(Row("Datum")).ToShortDateString()) & vbNewLine &
                                          Row("Ort").ToString() & vbNewLine & Row("Beobachter").ToString() & If(Row("Anzahl") Is DBNull.Value, "", ", " & Row("Anzahl").ToString() & " Ind."),
                                          Font, Brushes.Black, RectangleF.Inflate(Box, -4, -4))
                    _NextLabel += 1
                Next
                Y += Height
            End While
            ' Another page is asked for while labels remain.
            e.HasMorePages = _NextLabel < _Labels.Rows.Count
        End Sub
    End Class

    ''' <summary>
    ''' A map module: its layers of observations, each with its drawing properties, and its places, drawn
    ''' by ctlMapView in the coordinate system EPSG from the coordinates stored with them (tblDaten.X/Y,
    ''' tblGeometrie.Geometrie).
    ''' </summary>
    Public MustInherit Class ctlMapModul
        Inherits ctlModul
        ''' <summary>
        ''' Keyed by layer caption; each list holds the observations added to that layer, in the
        ''' order added.
        ''' </summary>
        Protected ReadOnly _Layers As New Dictionary(Of String, List(Of clsBeobachtungData))
        ''' <summary>
        ''' Filled lazily by LayerProperties, so a layer without settings gets defaults when it is
        ''' first drawn.
        ''' </summary>
        Private ReadOnly _LayerProperties As New Dictionary(Of String, clsLayerProperties)
        ''' <summary>The places shown, by the caption of their layer.</summary>
        Protected ReadOnly _Orte As New Dictionary(Of String, List(Of String))
        Protected ReadOnly View As New ctlMapView
        ''' <summary>
        ''' Set by every change of layers or places and cleared after drawing; while set, DrawLayers
        ''' zooms to all items.
        ''' </summary>
        Private _LayersChanged As Boolean
        Public Property MapLayers As New Global.NORNERIO.MultiBaseCS.UserControls.MapLayers
        Private _EPSG As Integer
        ''' <summary>The coordinate system the map is drawn in.</summary>
        Public Property EPSG As Integer
            Get
                Return _EPSG
            End Get
            Set(value As Integer)
                _EPSG = value
                ' The view gets the new system at once; DrawLayers sets it again and checks
                ' whether the system is known.
                View.SetEPSG(value)
            End Set
        End Property
        Protected Sub New(ModulName As String)
            MyBase.New(ModulName)
            ' Set before the controls are added; subclasses may set another system after this
            ' constructor (GMapMap does).
            EPSG = Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.ETRS89_UTM32N
            Controls.Add(MapLayers)
            Controls.Add(View)
            ' The map is brought to the front so it is docked last and fills what the layer list
            ' leaves.
            View.BringToFront()
            View.AreasClickable = True
            ' A clicked key found in any place list is a place; every other key is an observation,
            ' as points are added with their GUID_Daten as key.
            AddHandler View.ItemClicked, Sub(Item) If _Orte.Values.Any(Function(l) l.Contains(Item.Key)) Then OnOrtClicked(Item.Key) Else OnPointClicked(Item.Key)
        End Sub
        Public Sub ZoomToLayer(LayerKey As String)
            ' Points carry the layer key as their caption, but places carry their own name, so
            ' places are found through the place list of that key instead.
            View.ZoomToItems(View.Items.Where(Function(i) i.Caption = LayerKey OrElse (_Orte.ContainsKey(LayerKey) AndAlso _Orte(LayerKey).Contains(i.Key))))
        End Sub
        ''' <summary>The observations of the layer as a table.</summary>
        Public Sub ShowTable(LayerKey As String)
            ' Only observation layers have a table; a place layer does nothing.
            If Not _Layers.ContainsKey(LayerKey) Then Exit Sub
            Using frm As New Form With {.Text = LayerKey, .Width = 600, .Height = 400, .StartPosition = FormStartPosition.CenterParent}
                ' The layer's observations are read by their GUIDs, so each appears once even
                ' where it was added twice, ordered by ID_Daten.
                frm.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .DataSource = Application.Database.GetDataTable(
                    "SELECT d.ID_Daten AS ""ID"", a.Art_Wissenschaftlich AS ""Art"", d.Datum AS ""Datum"", d.X AS ""X"", d.Y AS ""Y"" FROM tblDaten d " &
                    "LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art WHERE d.GUID_Daten = ANY(@p0) ORDER BY d.ID_Daten", New Object() {_Layers(LayerKey).Select(Function(b) b.GUID_Daten).ToArray()})})
                frm.ShowDialog(Me)
            End Using
        End Sub
        Public ReadOnly Property LayerCount As Integer
            Get
                ' Counts observation layers only; place layers are not included.
                Return _Layers.Count
            End Get
        End Property
        Public Function ExistLayer(LayerKey As String) As Boolean
            Return _Layers.ContainsKey(LayerKey)
        End Function
        Public ReadOnly Property LayerProperties(LayerKey As String) As clsLayerProperties
            Get
                ' A layer without settings gets a new default object (icon size 10), which is
                ' kept, so later changes to it persist.
                If Not _LayerProperties.ContainsKey(LayerKey) Then _LayerProperties(LayerKey) = New clsLayerProperties
                Return _LayerProperties(LayerKey)
            End Get
        End Property
        ''' <summary>Adds the observations to the layer; Count is how many the layer holds.</summary>
        Public Function Add_Beobachtungen(LayerKey As String, Items As List(Of clsBeobachtungData), ByRef Count As Integer) As Boolean
            ' A new key makes an empty layer; Items of Nothing adds nothing but still creates the
            ' layer.
            If Not _Layers.ContainsKey(LayerKey) Then _Layers(LayerKey) = New List(Of clsBeobachtungData)
            ' Items are appended, so the same observation may be in the list more than once; Count
            ' then includes it twice.
            If Items IsNot Nothing Then _Layers(LayerKey).AddRange(Items)
            Count = _Layers(LayerKey).Count
            ' Always returns True; the change is only drawn by the next DrawLayers.
            _LayersChanged = True
            Return True
        End Function
        Public Sub Clear_Layer(LayerKey As String)
            ' Removes the key from observations, settings and places alike; a key found in only
            ' some of them is removed where it is.
            _Layers.Remove(LayerKey)
            _LayerProperties.Remove(LayerKey)
            _Orte.Remove(LayerKey)
            _LayersChanged = True
        End Sub

        ''' <summary>The place and the places within it, as the layer Caption.</summary>
        Public Overridable Sub Add_Orte(ItemsKey As String, Caption As String)
            ' The place itself and the places whose GUID_Parent is it, one level down; an earlier
            ' list under the same Caption is replaced.
            _Orte(Caption) = Application.Database.GetDataTable("SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Ort = @p0 OR GUID_Parent = @p0", ItemsKey).
                Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
            _LayersChanged = True
        End Sub

        ''' <summary>
        ''' Empty hooks for the subclasses' click handling.
        ''' </summary>
        Protected Overridable Sub OnPointClicked(GUID_Daten As String)
        End Sub
        Protected Overridable Sub OnOrtClicked(GUID_Ort As String)
        End Sub

        Private Shared Function FundpunktColor(Icon As Standard.RessourcenFiles.eFundpunkte) As Color
            Select Case Icon
                Case Standard.RessourcenFiles.eFundpunkte.IconRot : Return Color.Red
                Case Standard.RessourcenFiles.eFundpunkte.IconGelb : Return Color.Gold
                Case Standard.RessourcenFiles.eFundpunkte.IconGrau : Return Color.Gray
                Case Standard.RessourcenFiles.eFundpunkte.IconViolett : Return Color.DarkViolet
                Case Standard.RessourcenFiles.eFundpunkte.IconGruen : Return Color.Green
                Case Standard.RessourcenFiles.eFundpunkte.IconBlau : Return Color.Blue
                Case Standard.RessourcenFiles.eFundpunkte.IconGelbgruen : Return Color.YellowGreen
                Case Standard.RessourcenFiles.eFundpunkte.IconNatur : Return Color.Tan
                Case Standard.RessourcenFiles.eFundpunkte.IconHellgruen : Return Color.LightGreen
                ' Every icon value not listed falls to black.
                Case Standard.RessourcenFiles.eFundpunkte.IconPistazin : Return Color.FromArgb(147, 197, 114)
                Case Standard.RessourcenFiles.eFundpunkte.kreisWeiss : Return Color.White
                Case Else : Return Color.Black
            End Select
        End Function

        ''' <summary>
        ''' Draws the layers anew: each observation with coordinates as a point in its layer's colour and size,
        ''' each place with an outline. The status line counts the points and the observations without
        ''' coordinates, or says that the map's coordinate system is not known.
        ''' </summary>
        Protected Sub DrawLayers(ZoomToExtent As Boolean)
            ' All items are removed first, so each drawing starts from an empty map.
            View.Items.Clear()
            ' An unknown system leaves the map empty with a message, but the layer list and zoom
            ' below still run.
            If Not View.SetEPSG(EPSG) Then
                View.StatusText = "Das Koordinatensystem EPSG:" & EPSG & " ist nicht bekannt; die Karte kann nicht gezeichnet werden."
            ElseIf Application IsNot Nothing Then
                Dim Missing As Integer
                ' Every layer is read with one query of its GUIDs, so a GUID listed twice in a
                ' layer gives one point.
                For Each Layer In _Layers
                    For Each Row As DataRow In Application.Database.GetDataTable("SELECT GUID_Daten, X, Y FROM tblDaten WHERE GUID_Daten = ANY(@p0)",
                                                                                 New Object() {Layer.Value.Select(Function(b) b.GUID_Daten).ToArray()}).Rows
                        ' Rows lacking X or Y are counted, not drawn; the coordinates are used as
                        ' stored.
                        If Row("X") Is DBNull.Value OrElse Row("Y") Is DBNull.Value Then
                            Missing += 1
                        Else
                            ' The key is the GUID_Daten and the caption the layer key, which is
                            ' what ZoomToLayer and the click handler rely on.
                            View.AddItem(Row("GUID_Daten").ToString(), Layer.Key, New NetTopologySuite.Geometries.Point(CDbl(Row("X")), CDbl(Row("Y"))),
                                         FundpunktColor(LayerProperties(Layer.Key).Icon_Farbe), LayerProperties(Layer.Key).IconSize)
                        End If
                    Next
                Next
                For Each Layer In _Orte
                    ' Places without geometry are left out by the query and are not counted as
                    ' missing.
                    For Each Row As DataRow In Application.Database.GetDataTable("SELECT GUID_Ort, Ortsbezeichnung, Geometrie FROM tblGeometrie WHERE GUID_Ort = ANY(@p0) AND Geometrie IS NOT NULL",
                                                                                 New Object() {Layer.Value.ToArray()}).Rows
                        ' The geometry is read from its WKT text; the caption is the place's name.
                        View.AddItem(Row(0).ToString(), Row(1).ToString(), New NetTopologySuite.IO.WKTReader().Read(Row(2).ToString()), Color.SeaGreen, 10)
                    Next
                Next
                ' The count includes both points and places: 12 items and 3 rows without
                ' coordinates give "12 Objekte, 3 Beobachtungen ohne Koordinaten nicht
                ' gezeichnet".
                View.StatusText = View.Items.Count & " Objekte" & If(Missing > 0, ", " & Missing & " Beobachtungen ohne Koordinaten nicht gezeichnet", "")
            End If
            ' Observation layers first, then place layers; the list keeps its selection where that
            ' layer still exists.
            MapLayers.Layers = _Layers.Keys.Concat(_Orte.Keys).ToList()
            ' Zooms when asked or when layers changed since the last drawing, then clears the
            ' flag.
            If ZoomToExtent OrElse _LayersChanged Then View.ZoomToItems()
            _LayersChanged = False
            View.Invalidate()
        End Sub
    End Class

    ''' <summary>How a layer is drawn.</summary>
    Public Class clsLayerProperties
        Public Property Bezeichnung As String = ""
        Public Property Caption As String = ""
        ''' <summary>
        ''' The colour DrawLayers gives a layer's points, through FundpunktColor.
        ''' </summary>
        Public Property Icon_Farbe As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        ''' <summary>
        ''' The point size DrawLayers uses; defaults to 10.
        ''' </summary>
        Public Property IconSize As Integer = 10
        ''' <summary>Whether the points are drawn with a colour gradient.</summary>
        Public Property Icon_Verlauf As Boolean
        Public Property Diagramm_Farbe As clsEnums.eTortendiagrammColor
        ''' <summary>
        ''' Another name for Icon_Farbe: both read and write the same value.
        ''' </summary>
        Public Property IconFundpunkt As NORNERIO.Standard.RessourcenFiles.eFundpunkte
            Get
                Return Icon_Farbe
            End Get
            Set(value As NORNERIO.Standard.RessourcenFiles.eFundpunkte)
                Icon_Farbe = value
            End Set
        End Property
        ''' <summary>
        ''' Another name for Icon_Verlauf, sharing its value.
        ''' </summary>
        Public Property IconVerlauf As Boolean
            Get
                Return Icon_Verlauf
            End Get
            Set(value As Boolean)
                Icon_Verlauf = value
            End Set
        End Property
        ''' <summary>
        ''' One dictionary per object; it cannot be replaced, only its contents changed.
        ''' </summary>
        Public ReadOnly Property ZeitraumList As New Dictionary(Of Integer, Integer)
        Public Property Zeitraum_0_Icon As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        Public Property Zeitraum_1_Icon As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        Public Property Zeitraum_2_Icon As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        Public Property Zeitraum_3_Icon As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        Public Property Zeitraum_4_Icon As NORNERIO.Standard.RessourcenFiles.eFundpunkte
        Public Property Zeitraum_0_Icon_Groesse As Integer
        Public Property Zeitraum_1_Icon_Groesse As Integer
        Public Property Zeitraum_2_Icon_Groesse As Integer
        Public Property Zeitraum_3_Icon_Groesse As Integer
        Public Property Zeitraum_4_Icon_Groesse As Integer
    End Class

    ''' <summary>The web map (WGS 84 / Pseudo-Mercator): observations and places on a blank background, as tiles cannot be fetched here.</summary>
    Public Class GMapMap
        Inherits ctlMapModul
        Public Event MapRefreshed()
        Public Event ShowInMap(GUID_Daten As String)
        Public Event RefreshButtons()
        Public Event EditOrt(GUID_Ort As String)
        Public Property ToolBarVisible As Boolean
        Public Property IdentifyLayerKey As String = ""
        Public Sub New()
            MyBase.New("WebTile-Karte")
            ' Overrides the UTM system set by the base constructor.
            EPSG = Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.WGS84_Pseudo_Mercator
        End Sub
        ''' <summary>The tile provider chosen; tiles cannot be fetched here, the points are drawn on a blank map.</summary>
        Public Property MapProvider As GMap.NET.MapProviders.GMapProvider
        Public Sub SetMapProvider(Provider As GMap.NET.MapProviders.GMapProvider)
            ' Only stored; the drawing itself does not read it.
            MapProvider = Provider
        End Sub
        Public Sub ClearOverlay(LayerKey As String)
            ' Removes the observations, settings and places of that key.
            Clear_Layer(LayerKey)
        End Sub
        Public Sub ZoomToGeometries()
            View.ZoomToItems()
        End Sub
        Public Overrides Sub Add_Orte(ItemsKey As String, Caption As String)
            ' RefreshButtons is raised after the places are read, so handlers see the new layer.
            MyBase.Add_Orte(ItemsKey, Caption)
            RaiseEvent RefreshButtons()
        End Sub
        Public Sub Add_GeographicItems(IDs As Object)
            ' IDs must hold strings; they replace the earlier geographic objects. Unlike Add_Orte
            ' this does not mark the layers changed, so the next DrawLayers zooms only where
            ' asked.
            _Orte("Geographische Objekte") = CType(IDs, IEnumerable(Of String)).ToList()
            RaiseEvent RefreshButtons()
        End Sub
        Public Sub RefreshWMSServices()
        End Sub
        Public Sub RefreshWMTSProvider()
        End Sub
        ''' <summary>Germany, as the providers' start view.</summary>
        Public Sub ZoomToProviderExtent()
            ' Longitude/latitude corners of a box from 5.5°E 47°N to 15.5°E 55.5°N.
            Dim Corner1 As Double() = {5.5, 47}, Corner2 As Double() = {15.5, 55.5}
            Dim Transform = Standard.GIS.clsProjection.Transformation(4326, EPSG)
            ' Where no transformation from WGS 84 to the map's system exists, the view is left as
            ' it is.
            If Transform Is Nothing Then Exit Sub
            Corner1 = Transform.MathTransform.Transform(Corner1)
            Corner2 = Transform.MathTransform.Transform(Corner2)
            ' The Envelope takes x1, x2, y1, y2, so the corners are split into their x and y
            ' parts.
            View.Extent = New NetTopologySuite.Geometries.Envelope(Corner1(0), Corner2(0), Corner1(1), Corner2(1))
            View.Invalidate()
        End Sub
        Public Sub RefreshMap(Reload As Boolean, ZoomToExtent As Boolean, ShowWait As Boolean)
            ' MapRefreshed follows the drawing; Reload and ShowWait do not change it.
            DrawLayers(ZoomToExtent)
            RaiseEvent MapRefreshed()
        End Sub
        Protected Overrides Sub OnPointClicked(GUID_Daten As String)
            ' A point click asks for the observation to be shown; a place click asks for the place
            ' to be edited.
            RaiseEvent ShowInMap(GUID_Daten)
        End Sub
        Protected Overrides Sub OnOrtClicked(GUID_Ort As String)
            RaiseEvent EditOrt(GUID_Ort)
        End Sub
    End Class

    ''' <summary>The overview map: the layers of observations in the coordinate system EPSG (ETRS89 / UTM 32N), with the TK25 grid where IsShowRaster is set.</summary>
    Public Class OverViewMap
        Inherits ctlMapModul
        Public Event ShowBeobachtung(GUID_Daten As String)
        Public Event MapRefreshed()
        Public Event ShowInMap(GUID_Daten As String)
        Public Property Caption_Text As String = ""
        Public Property FileName As String = ""
        Public Property Genauigkeit As clsEnums.eToleranz_Fundpunktkarte
        Public Property MapType As clsEnums.eMapType
        Public Property IsShowContextMenu As Boolean
        Public Property AllowUserMaps As Boolean
        Public Property AllowUserSelectBox As Boolean
        Public Property IsShowInfos As Boolean
        Public Property IsShowRaster As Boolean
        Public Property IsShowProgressBar As Boolean
        Public Property MaxLayers As Integer
        ''' <summary>
        ''' The item under the cursor when the menu opened; Nothing where the menu opened over empty
        ''' map.
        ''' </summary>
        Private _MenuItem As ctlMapView.clsMapItem
        Public Sub New(Application As clsApplication)
            MyBase.New("Karte")
            Me.Application = Application
            View.ContextMenuStrip = New ContextMenuStrip
            ' With no item under the cursor the first two entries do nothing.
            View.ContextMenuStrip.Items.Add("Fundpunkt in Karte anzeigen", Nothing, Sub() If _MenuItem IsNot Nothing Then RaiseEvent ShowInMap(_MenuItem.Key))
            View.ContextMenuStrip.Items.Add("Beobachtung öffnen", Nothing, Sub() If _MenuItem IsNot Nothing Then RaiseEvent ShowBeobachtung(_MenuItem.Key))
            View.ContextMenuStrip.Items.Add("Gesamtansicht", Nothing, Sub() View.ZoomToItems())
            AddHandler View.ContextMenuStrip.Opening, Sub(sender, e)
                                                          ' The cursor's screen position is turned into view
                                                          ' coordinates before the item under it is looked up.
                                                          _MenuItem = View.ItemAt(View.PointToClient(Cursor.Position))
                                                          ' The item is looked up before the cancel test, but
                                                          ' the menu only opens where IsShowContextMenu is
                                                          ' set.
                                                          e.Cancel = Not IsShowContextMenu
                                                      End Sub
        End Sub
        Public Sub RefreshMap(Reload As Boolean)
            View.Title = Caption_Text
            ' The grid is switched before drawing so that it follows the current setting.
            View.ShowGrid = IsShowRaster
            ' Reload decides whether the map zooms to all items.
            DrawLayers(Reload)
            RaiseEvent MapRefreshed()
        End Sub
        Protected Overrides Sub OnPointClicked(GUID_Daten As String)
            ' A point click opens the observation; a place click goes to the empty base method.
            RaiseEvent ShowBeobachtung(GUID_Daten)
        End Sub
    End Class

    ''' <summary>The letters (tblBriefe): written, edited, deleted and printed (print preview).</summary>
    Public Class Briefe_List
        Inherits ctlListModul
        Public Property RegistryType As String = ""
        Public Sub New()
            MyBase.New("Briefe")
            ' The key column comes back in lower case, as it is not quoted in SelectSQL.
            HideColumns(Grid, "guid_brief")
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            AddToolButton(Tools, "Neuer Brief", Sub() EditBrief(""))
            ' With no selected row "" is passed, which opens a new letter.
            AddToolButton(Tools, "Bearbeiten", Sub() EditBrief(If(SelectedValues("guid_brief").FirstOrDefault(), "")))
            AddToolButton(Tools, "Löschen", Sub()
                                                ' All selected letters go in one statement as an
                                                ' array parameter.
                                                Application.Database.Execute("DELETE FROM tblBriefe WHERE GUID_Brief = ANY(@p0)", New Object() {SelectedValues("guid_brief").ToArray()})
                                                RefreshData(False)
                                            End Sub)
            AddToolButton(Tools, "Drucken", Sub() PrintPreview())
            Controls.Add(Tools)
            ' A double click on the header (row -1) is ignored.
            AddHandler Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then EditBrief(SelectedValues("guid_brief").First())
        End Sub
        Protected Overrides ReadOnly Property SelectSQL As String
            Get
                ' Only the shown names are quoted; GUID_Brief stays unquoted and so reaches the
                ' grid as guid_brief.
                Return "SELECT * FROM (SELECT Datum AS ""Datum"", Empfaenger AS ""Empfänger"", Betreff AS ""Betreff"", GUID_Brief FROM tblBriefe ORDER BY Datum DESC) AS Briefe"
            End Get
        End Property

        ''' <summary>A new letter ("") or the one of that key, in a dialog: date, recipient, subject, text.</summary>
        Public Sub EditBrief(GUID_Brief As String)
            ' "" gives a new letter with no row to read; the fields below then start empty and
            ' with today's date.
            Dim Row As DataRow = If(GUID_Brief = "", Nothing, Application.Database.GetDataTable("SELECT Datum, Empfaenger, Betreff, Brieftext FROM tblBriefe WHERE GUID_Brief = @p0", GUID_Brief).Rows(0))
            Using frm As New Form With {.Text = If(Row Is Nothing, "Neuer Brief", "Brief bearbeiten"), .Width = 520, .Height = 460, .StartPosition = FormStartPosition.CenterParent}
                Dim Datum As New DateTimePicker With {.Dock = DockStyle.Top, .Format = DateTimePickerFormat.Short, .Name = "dtpDatum", .Value = If(Row Is Nothing, Today, CDate(Row(0)))}
                Dim Empfaenger As New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .Height = 70, .Name = "txtEmpfaenger", .Text = If(Row Is Nothing, "", Standard.Components.NZ(Row(1), "").ToString())}
                Dim Betreff As New TextBox With {.Dock = DockStyle.Top, .Name = "txtBetreff", .Text = If(Row Is Nothing, "", Standard.Components.NZ(Row(2), "").ToString())}
                Dim Brieftext As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Name = "txtBrieftext", .Text = If(Row Is Nothing, "", Standard.Components.NZ(Row(3), "").ToString())}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                ' Docking runs from the back of the z-order: OK docks at the bottom, then date,
                ' recipient and subject from the top, and the text fills the rest.
                frm.Controls.AddRange({Brieftext, Betreff, Empfaenger, Datum, ok})
                ' A closed or cancelled dialog writes nothing and does not refresh.
                If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                If GUID_Brief = "" Then
                    ' A new letter gets a new GUID; only the date part of the picker is stored.
                    Application.Database.Execute("INSERT INTO tblBriefe (GUID_Brief, Datum, Empfaenger, Betreff, Brieftext) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                                 Guid.NewGuid().ToString(), Datum.Value.Date, Empfaenger.Text, Betreff.Text, Brieftext.Text)
                Else
                    Application.Database.Execute("UPDATE tblBriefe SET Datum = @p1, Empfaenger = @p2, Betreff = @p3, Brieftext = @p4 WHERE GUID_Brief = @p0",
                                                 GUID_Brief, Datum.Value.Date, Empfaenger.Text, Betreff.Text, Brieftext.Text)
                End If
            End Using
            ' Reloads the list to show the change.
            RefreshData(False)
        End Sub

        ''' <summary>The selected letters in the system's print preview, one a page.</summary>
        Public Sub PrintPreview()
            ' Selected letters are read again by GUID, oldest first.
            Dim Letters As DataTable = Application.Database.GetDataTable("SELECT Datum, Empfaenger, Betreff, Brieftext FROM tblBriefe WHERE GUID_Brief = ANY(@p0) ORDER BY Datum",
                                                                         New Object() {SelectedValues("guid_brief").ToArray()})
            If Letters.Rows.Count = 0 Then Exit Sub
            ' Shared by the two handlers below; the lambdas keep it for the whole preview.
            Dim NextLetter As Integer
            Using Document As New Drawing.Printing.PrintDocument, Preview As New PrintPreviewDialog With {.Document = Document, .Width = 800, .Height = 600}
                AddHandler Document.PrintPage, Sub(sender, e)
                                                   ' One letter a page: recipient, date, subject and
                                                   ' text, drawn within the margins.
                                                   Dim Letter As DataRow = Letters.Rows(NextLetter)
                                                   e.Graphics.DrawString(Letter(1).ToString() & vbNewLine & vbNewLine & CDate(Letter(0)).ToShortDateString() & vbNewLine & vbNewLine &
                                                                         Letter(2).ToString() & vbNewLine & vbNewLine & Letter(3).ToString(), Font, Brushes.Black, e.MarginBounds)
                                                   NextLetter += 1
                                                   e.HasMorePages = NextLetter < Letters.Rows.Count
                                               End Sub
                ' Reset at the start of every print run, so the preview and a print started from
                ' it both begin with the first letter.
                AddHandler Document.BeginPrint, Sub() NextLetter = 0
                Preview.ShowDialog(Me)
            End Using
        End Sub
    End Class

    Public Class Importe_List
        Inherits ctlListModul
        Public Event SearchBeobachtungen(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenRingnummern(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenWithKorrekturElemente(GUIDs_Import As List(Of String))
        Public Event SearchBeobachtungenWithKorrekturInformationen(GUIDs_Import As List(Of String))
        Public Event SearchFiles(GUIDs_Import As List(Of String))
        Public Event SearchFilesExtended(GUIDs_Import As List(Of String))
        ''' <summary>The user asks for an import template (BB9510 BatBase, MB_Localizer observations, MB_LocImpOrt places) to be saved.</summary>
        Public Event SaveTemplate(Resource As clsEnums.eMenuConstants)
        Public Sub New()
            MyBase.New("Importe")
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            ' The list is reloaded after the import returns.
            AddToolButton(Tools, "Datei importieren", Sub() ImportFile())
            AddToolButton(Tools, "Importvorlage Beobachtungen", Sub() RaiseEvent SaveTemplate(clsEnums.eMenuConstants.MB_Localizer))
            AddToolButton(Tools, "Importvorlage Orte", Sub() RaiseEvent SaveTemplate(clsEnums.eMenuConstants.MB_LocImpOrt))
            AddToolButton(Tools, "Importvorlage BatBase", Sub() RaiseEvent SaveTemplate(clsEnums.eMenuConstants.BB9510))
            Controls.Add(Tools)
            ' Hidden, but kept for the context menu entries below.
            HideColumns(Grid, "GUID_Import")
            ' Each entry raises its event with the GUIDs of the selected imports, so the handler
            ' receives them all at once.
            Grid.ContextMenuStrip.Items.Add("Beobachtungen des Imports anzeigen", Nothing, Sub() RaiseEvent SearchBeobachtungen(SelectedValues("GUID_Import")))
            Grid.ContextMenuStrip.Items.Add("Beobachtungen der Ringnummern des Imports anzeigen", Nothing, Sub() RaiseEvent SearchBeobachtungenRingnummern(SelectedValues("GUID_Import")))
            Grid.ContextMenuStrip.Items.Add("Beobachtungen des Imports mit Korrekturen anzeigen", Nothing, Sub() RaiseEvent SearchBeobachtungenWithKorrekturElemente(SelectedValues("GUID_Import")))
            Grid.ContextMenuStrip.Items.Add("Beobachtungen des Imports mit Korrekturinformationen anzeigen", Nothing, Sub() RaiseEvent SearchBeobachtungenWithKorrekturInformationen(SelectedValues("GUID_Import")))
            Grid.ContextMenuStrip.Items.Add("Dateien des Imports anzeigen", Nothing, Sub() RaiseEvent SearchFiles(SelectedValues("GUID_Import")))
            Grid.ContextMenuStrip.Items.Add("Dateien des Imports, seiner Beobachtungen und Orte anzeigen", Nothing, Sub() RaiseEvent SearchFilesExtended(SelectedValues("GUID_Import")))
        End Sub
        Public Property List_Filter_Jahr As Integer
        Public Property List_Filter_ID_Importtyp As Integer

        ''' <summary>Imports a file of the import templates or of the program's exports and lists the import; the rows not taken are reported.</summary>
        Public Sub ImportFile()
            Using Dialog As New OpenFileDialog With {.Filter = "Importdateien (*.xlsx;*.csv;*.xml)|*.xlsx;*.csv;*.xml"}
                If Dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                ' The import runs with its own error and result messages.
                Dim Import As New Interfaces.clsImport(Application) With {.Type = clsEnums.eImportTypes.Import_MBCS_MultiBaseCS, .FileName = Dialog.FileName,
                                                                          .ShowImportErrors = True, .ShowImportResultMsgBox = True}
                Import.StartImport()
            End Using
            ' Reached only after a file was chosen; a cancelled dialog leaves the list as it was.
            RefreshData(False)
        End Sub

        ''' <summary>The imports recorded in tblImporte, newest first; the names are quoted, as PostgreSQL gives them in lower case otherwise.</summary>
        Protected Overrides ReadOnly Property SelectSQL As String
            Get
                Return "SELECT * FROM (SELECT GUID_Import AS ""GUID_Import"", DateImport AS ""Importiert am"", ID_Importtyp AS ""Importtyp"", FileName AS ""Datei"", " &
                       "Flag_Commit AS ""Übernommen"" FROM tblImporte ORDER BY DateImport DESC) AS Importe"
            End Get
        End Property

        Protected Overrides ReadOnly Property Conditions As List(Of String)
            Get
                Dim Result As New List(Of String)
                ' Filters on the alias of the subquery; @p0 is the year.
                If List_Filter_Jahr > 0 Then Result.Add("EXTRACT(YEAR FROM ""Importiert am"") = @p0")
                ' @p1 is the import type; it stays @p1 even when the year filter is off.
                If List_Filter_ID_Importtyp > 0 Then Result.Add("""Importtyp"" = @p1")
                Return Result
            End Get
        End Property

        Protected Overrides ReadOnly Property Parameters As Object()
            Get
                ' Both values are always passed in this order, so @p0 and @p1 keep their meaning:
                ' year 0 and type 2 give {0, 2} for the condition on @p1 alone.
                Return {List_Filter_Jahr, List_Filter_ID_Importtyp}
            End Get
        End Property
    End Class

    ''' <summary>The corrections of the observations (tblKorrekturElemente): values changed and notes, e.g. by an import; of one observation where GUID_Daten is set.</summary>
    Public Class KorrekturElemente_List
        Inherits ctlListModul
        Public Event Grid_Refreshed()
        Public Property GUID_Daten As String = ""
        ''' <summary>The place whose observations' corrections are listed, where GUID_Daten is not set.</summary>
        Public Property GUID_Ort As String = ""
        Public Sub New()
            MyBase.New("Korrekturliste")
            HideColumns(Grid, "guid_daten", "guid_ort")
        End Sub
        Protected Overrides ReadOnly Property SelectSQL As String
            Get
                ' Type 1 is shown as "Korrektur", every other type as "Information". GUID_Daten
                ' and GUID_Ort are unquoted and so reach the grid and the conditions in lower
                ' case.
                Return "SELECT * FROM (SELECT d.ID_Daten AS ""ID_Daten"", CASE k.ID_Typ WHEN 1 THEN 'Korrektur' ELSE 'Information' END AS ""Typ"", k.Feld AS ""Feld"", " &
                       "k.Wert_Alt AS ""Bisheriger Wert"", k.Wert_Neu AS ""Neuer Wert"", k.Information AS ""Information"", k.GUID_Daten, d.GUID_Ort FROM tblKorrekturElemente k " &
                       "JOIN tblDaten d ON d.GUID_Daten = k.GUID_Daten ORDER BY d.ID_Daten) AS Korrekturen"
            End Get
        End Property
        Protected Overrides ReadOnly Property Conditions As List(Of String)
            Get
                ' GUID_Daten comes first: where it is set, GUID_Ort is not used; with neither set
                ' all corrections are listed.
                Return If(GUID_Daten <> "", New List(Of String) From {"guid_daten = @p0"}, If(GUID_Ort <> "", New List(Of String) From {"guid_ort = @p1"}, New List(Of String)))
            End Get
        End Property
        Protected Overrides ReadOnly Property Parameters As Object()
            Get
                ' Positional: @p0 is GUID_Daten, @p1 GUID_Ort.
                Return {GUID_Daten, GUID_Ort}
            End Get
        End Property
        Public Sub FillGrid(Reload As Boolean)
            ' Reload and the wait flag do not change the load.
            RefreshData(False)
        End Sub
        Protected Overrides Sub OnRefreshed()
            ' Fires before ListRefreshed, as RefreshData calls OnRefreshed first.
            RaiseEvent Grid_Refreshed()
        End Sub
    End Class


    ''' <summary>The spatial units (tblRegionen: states, countries, districts, ...): new, edit, delete (to the recycle bin), search, and their details beside the list.</summary>
    Public Class ctlRegionen
        Inherits ctlListModul
        ''' <summary>
        ''' Hidden until ShowDetails is called; docked right, beside the list.
        ''' </summary>
        Private ReadOnly _Details As New DataGridView With {.Dock = DockStyle.Right, .Width = 360, .ReadOnly = True, .AllowUserToAddRows = False, .Visible = False, .Name = "gridRegionDetails"}
        Public Sub New()
            MyBase.New("Räumliche Einheiten")
            HideColumns(Grid, "guid_region")
            Controls.Add(_Details)
            ' Brought to the front so the list fills what the details leave.
            Grid.BringToFront()
            ' Every selection change reloads the details, where they are shown.
            AddHandler Grid.SelectionChanged, Sub() RefreshDetails()
            ' Double click on a row edits it; the header row is ignored.
            AddHandler Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then EditRegion(False)
        End Sub
        Public ReadOnly Property List_NumFilteredRows As Integer
            Get
                Return NumRows
            End Get
        End Property
        Public ReadOnly Property List_NumSelected As Integer
            Get
                Return NumSelected
            End Get
        End Property
        Protected Overrides ReadOnly Property SelectSQL As String
            Get
                ' Units in the recycle bin are left out; GUID_Region comes back as guid_region.
                Return "SELECT * FROM (SELECT Region AS ""Räumliche Einheit"", ID_Regiontyp AS ""Typ"", Bemerkung AS ""Bemerkung"", GUID_Region FROM tblRegionen " &
                       "WHERE Flag_Deleted = false ORDER BY Region) AS Regionen"
            End Get
        End Property
        Private ReadOnly Property GUID_Region As String
            Get
                ' The first selected row wins; otherwise the current row; otherwise "".
                Return If(SelectedValues("guid_region").FirstOrDefault(), If(Grid.CurrentRow?.Cells("guid_region").Value?.ToString(), ""))
            End Get
        End Property

        ''' <summary>Details zum Eintrag: the data of the unit shown beside the list.</summary>
        Public Sub ShowDetails(Visible As Boolean)
            ' Reloads only where the details are shown.
            _Details.Visible = Visible
            RefreshDetails()
        End Sub

        Private Sub RefreshDetails()
            If Not _Details.Visible OrElse Application Is Nothing Then Exit Sub
            ' The details show the single unit of GUID_Region.
            _Details.DataSource = Application.Database.GetDataTable("SELECT Region AS ""Räumliche Einheit"", ID_Regiontyp AS ""Typ"", Bemerkung AS ""Bemerkung"" FROM tblRegionen WHERE GUID_Region = @p0", GUID_Region)
        End Sub

        ''' <summary>A new unit (IsNew) or the selected one, in a dialog: name (required), type, remark.</summary>
        Public Sub EditRegion(IsNew As Boolean)
            ' Editing with no unit chosen does nothing.
            If Not IsNew AndAlso GUID_Region = "" Then Exit Sub
            Dim Row As DataRow = If(IsNew, Nothing, Application.Database.GetDataTable("SELECT Region, ID_Regiontyp, Bemerkung FROM tblRegionen WHERE GUID_Region = @p0", GUID_Region).Rows(0))
            Using frm As New Form With {.Text = If(IsNew, "Neue räumliche Einheit", "Räumliche Einheit bearbeiten"), .Width = 380, .Height = 200, .StartPosition = FormStartPosition.CenterParent}
                Dim Name As New TextBox With {.Dock = DockStyle.Top, .Name = "txtRegion", .Text = If(Row Is Nothing, "", Row(0).ToString())}
                ' A missing type starts at 0.
                Dim Typ As New NumericUpDown With {.Dock = DockStyle.Top, .Name = "numRegiontyp", .Value = If(Row Is Nothing, 0, CDec(Standard.Components.NZ(Row(1), 0)))}
                Dim Bemerkung As New TextBox With {.Dock = DockStyle.Top, .Name = "txtBemerkung", .Text = If(Row Is Nothing, "", Standard.Components.NZ(Row(2), "").ToString())}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                ' Added in this order so docking lists name, type and remark from the top, with OK
                ' at the bottom.
                frm.Controls.AddRange({Bemerkung, Typ, Name, ok})
                frm.AcceptButton = ok
                ' An OK with a blank name is refused and the dialog stays open.
                AddHandler frm.FormClosing, Sub(sender, e)
                                                If frm.DialogResult = DialogResult.OK AndAlso Name.Text.Trim() = "" Then
                                                    Application.ShowMsgBox_Error("Bitte geben Sie eine Bezeichnung für die räumliche Einheit ein.")
                                                    e.Cancel = True
                                                End If
                                            End Sub
                If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                If IsNew Then
                    ' A new unit gets a new GUID; the name is stored trimmed.
                    Application.Database.Execute("INSERT INTO tblRegionen (GUID_Region, Region, ID_Regiontyp, Bemerkung) VALUES (@p0, @p1, @p2, @p3)", Guid.NewGuid().ToString(), Name.Text.Trim(), CInt(Typ.Value), Bemerkung.Text)
                Else
                    Application.Database.Execute("UPDATE tblRegionen SET Region = @p1, ID_Regiontyp = @p2, Bemerkung = @p3 WHERE GUID_Region = @p0", GUID_Region, Name.Text.Trim(), CInt(Typ.Value), Bemerkung.Text)
                End If
            End Using
            RefreshData(False)
        End Sub

        ''' <summary>Moves the selected units to the recycle bin (Flag_Deleted).</summary>
        Public Sub DeleteRegion()
            ' The units are only flagged, so they leave the list but stay in the table.
            Application.Database.Execute("UPDATE tblRegionen SET Flag_Deleted = true WHERE GUID_Region = ANY(@p0)", New Object() {SelectedValues("guid_region").ToArray()})
            RefreshData(False)
        End Sub

        ''' <summary>Selects the first unit whose name holds the text; False where none does.</summary>
        Public Function SearchRegion(Text As String) As Boolean
            ' Rows are checked in grid order, case-insensitive; an empty text matches the first
            ' row, as IndexOf("") is 0.
            For Each Row As DataGridViewRow In Grid.Rows
                If Row.Cells("Räumliche Einheit").Value.ToString().IndexOf(Text, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    ' Setting the current cell also selects its row, as the grid selects whole
                    ' rows.
                    Grid.CurrentCell = Row.Cells("Räumliche Einheit")
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The pictures and documents stored in the database (tblFiles), with what they belong to (tblFilesMapping); of one
    ''' observation, place or import where GUID_Parent is set, to which a new file is then attached. A double click opens a file.
    ''' </summary>
    Public Class FileManager
        Inherits ctlListModul
        Public Property WhereClauseCaption As String = ""
        Public Property GUID_Parent As String = ""
        Public Sub New()
            MyBase.New("Bilder und Dokumente")
            ' Both keys are hidden; guid_file stays in the rows for opening and deleting.
            HideColumns(Grid, "guid_file", "guid_import")
            Dim Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
            AddToolButton(Tools, "Hinzufügen", Sub()
                                                   Using Dialog As New OpenFileDialog With {.Title = "Datei hinzufügen"}
                                                       If Dialog.ShowDialog(Me) = DialogResult.OK Then AddFile(Dialog.FileName)
                                                   End Using
                                               End Sub)
            AddToolButton(Tools, "Öffnen", Sub() OpenFile())
            AddToolButton(Tools, "Löschen", Sub()
                                                ' Each file is deleted by its own statement.
                                                For Each GUID_File As String In SelectedValues("guid_file")
                                                    Application.Database.Execute("DELETE FROM tblFiles WHERE GUID_File = @p0", GUID_File)
                                                Next
                                                RefreshData(False)
                                            End Sub)
            Controls.Add(Tools)
            ' A double click opens the selected file.
            AddHandler Grid.CellDoubleClick, Sub() OpenFile()
        End Sub
        Public ReadOnly Property NumFilteredRows As Integer
            Get
                Return NumRows
            End Get
        End Property
        Public Sub SetFilter(WhereClause As String, Caption As String)
            ' The clause is added to the query by RefreshData; the caption only describes it.
            Me.WhereClause = WhereClause
            WhereClauseCaption = Caption
            RefreshData(False)
        End Sub
        Protected Overrides ReadOnly Property SelectSQL As String
            Get
                ' The size comes from the length of the stored bytes.
                Return "SELECT * FROM (SELECT FileName AS ""Datei"", octet_length(Inhalt) AS ""Größe (Bytes)"", DateInsert AS ""Hinzugefügt am"", GUID_File, GUID_Import " &
                       "FROM tblFiles ORDER BY DateInsert DESC) AS Dateien"
            End Get
        End Property
        Protected Overrides ReadOnly Property Conditions As List(Of String)
            Get
                ' Only files mapped to GUID_Parent; without GUID_Parent all files.
                Return If(GUID_Parent = "", New List(Of String), New List(Of String) From {"guid_file IN (SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent = @p0)"})
            End Get
        End Property
        Protected Overrides ReadOnly Property Parameters As Object()
            Get
                Return {GUID_Parent}
            End Get
        End Property

        ''' <summary>Stores the file in the database, attached to GUID_Parent where that is set.</summary>
        Public Sub AddFile(FileName As String)
            Dim GUID_File As String = Guid.NewGuid().ToString()
            ' The whole file is read into memory and stored with its name only.
            Application.Database.Execute("INSERT INTO tblFiles (GUID_File, FileName, Inhalt) VALUES (@p0, @p1, @p2)", GUID_File, IO.Path.GetFileName(FileName), IO.File.ReadAllBytes(FileName))
            ' Attached only where a parent is set; otherwise the file has no mapping.
            If GUID_Parent <> "" Then Application.Database.Execute("INSERT INTO tblFilesMapping (GUID_File, GUID_Parent) VALUES (@p0, @p1)", GUID_File, GUID_Parent)
            ' Reloads so the new file shows.
            RefreshData(False)
        End Sub

        ''' <summary>Writes the selected file to a temporary folder and opens it with the program the system gives it; returns its path.</summary>
        Public Function OpenFile() As String
            Dim GUID_File As String = SelectedValues("guid_file").FirstOrDefault()
            ' No selection gives "" and opens nothing.
            If GUID_File Is Nothing Then Return ""
            Dim Row As DataRow = Application.Database.GetDataTable("SELECT FileName, Inhalt FROM tblFiles WHERE GUID_File = @p0", GUID_File).Rows(0)
            ' One folder per file GUID, so two files of the same name do not overwrite each other.
            Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "MultiBaseCS", GUID_File)
            IO.Directory.CreateDirectory(Folder)
            Dim Path As String = IO.Path.Combine(Folder, Row("FileName").ToString())
            ' Overwrites an earlier copy from an earlier opening.
            IO.File.WriteAllBytes(Path, CType(Row("Inhalt"), Byte()))
            Try
                Application.System.OpenWithSystem(Path)
            Catch ex As Exception
                ' The path is shown so the user can open the file by hand.
                Application.ShowMsgBox_Error("Die Datei kann nicht geöffnet werden: " & ex.Message & vbNewLine & Path)
            End Try
            ' The path is returned even where opening failed.
            Return Path
        End Function
    End Class


    ''' <summary>The master data list shown.</summary>
    Public Class clsMasterDataInfo
        Public Property MasterData As clsEnums.eMasterData
        Public ReadOnly Property MasterDataNameEx As String
            Get
                ' The description text of the enum value.
                Return clsEnums.GetEnumDescription(MasterData)
            End Get
        End Property
    End Class

    ''' <summary>The layers of a map as a list beside it; the nav bar passes on the choice of a layer, its zoom and its table.</summary>
    Public Class MapLayers
        Inherits UserControl
        Public Event SelectedLayerChanged()
        Public Event Zoom(LayerKey As String)
        Public Event ShowTable(LayerKey As String)
        Private ReadOnly _List As New ListBox With {.Dock = DockStyle.Fill, .Name = "lstLayer", .ContextMenuStrip = New ContextMenuStrip, .IntegralHeight = False}
        Public Property Application As clsApplication
        Public Sub New()
            Dock = DockStyle.Left
            ' Docked left, 160 wide.
            Width = 160
            Controls.Add(_List)
            ' The events pass the selected layer, "" where none is chosen.
            _List.ContextMenuStrip.Items.Add("Auf den Layer zoomen", Nothing, Sub() RaiseEvent Zoom(SelectedLayer))
            _List.ContextMenuStrip.Items.Add("Tabelle anzeigen", Nothing, Sub() RaiseEvent ShowTable(SelectedLayer))
            AddHandler _List.SelectedIndexChanged, Sub() RaiseEvent SelectedLayerChanged()
        End Sub
        Public ReadOnly Property SelectedLayer As String
            Get
                ' "" where nothing is selected.
                Return If(_List.SelectedItem, "").ToString()
            End Get
        End Property
        Public Property Layers As List(Of String)
            Get
                Return _List.Items.Cast(Of String)().ToList()
            End Get
            Set(value As List(Of String))
                ' The earlier selection is kept to restore it after the list is rebuilt.
                Dim Selected As String = SelectedLayer
                _List.Items.Clear()
                _List.Items.AddRange(value.ToArray())
                ' Keeps the old layer if still there, else the first; an empty list selects
                ' nothing.
                SetSelectedLayer(If(value.Contains(Selected), Selected, value.FirstOrDefault()))
            End Set
        End Property
        Public Sub SetSelectedLayer(LayerKey As String)
            ' A key not in the list selects nothing.
            _List.SelectedItem = LayerKey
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
        ''' <summary>
        ''' The shapes the dialog shows besides the find spot.
        ''' </summary>
        Private ReadOnly _Geometries As New List(Of NetTopologySuite.Geometries.Geometry)

        Public Sub ClearGeometries(Typ As eGeometrieTypes)
            ' Only the find spot is reset to 0,0; any other type clears all geometries.
            If Typ = eGeometrieTypes.Fundpunkte Then
                Fundpunkt_X = 0
                Fundpunkt_Y = 0
            Else
                _Geometries.Clear()
            End If
        End Sub

        ''' <summary>The find spot, given in the system EPSG, kept in WGS 84.</summary>
        Public Sub SetFundpunkt(X As Double, Y As Double, EPSG As Integer)
            ' For any system but 4326 the coordinates go through ProjectPoint first; for 4326 they
            ' are kept as given.
            If EPSG <> 4326 Then Call New Standard.GIS.clsProjection().ProjectPoint(X, Y, EPSG, 4326)
            Fundpunkt_X = X
            Fundpunkt_Y = Y
        End Sub

        Public Sub AddGeometrie(Geometry As NetTopologySuite.Geometries.Geometry, Transparency As Integer, IsZoomTo As Boolean, IsEditable As Boolean)
            ' Nothing is ignored.
            If Geometry IsNot Nothing Then _Geometries.Add(Geometry)
        End Sub

        ''' <summary>
        ''' Shows the find spot (WGS 84) and the geometries on a map in the reference system of the options (in WGS 84
        ''' where that is not known); where AllowEdit is set, a click on the map or the fields move the find spot. True on OK.
        ''' </summary>
        Public Function ShowDialog(Owner As IWin32Window) As Boolean
            Using frm As New Form With {.Text = "Karte", .Width = 640, .Height = 520, .StartPosition = FormStartPosition.CenterParent}
                ' The range fits longitude; the latitude field below fits ±90.
                Dim x As New NumericUpDown With {.DecimalPlaces = 6, .Minimum = -180, .Maximum = 180, .Value = CDec(Fundpunkt_X), .Enabled = AllowEdit, .Dock = DockStyle.Top, .Name = "numX"}
                Dim y As New NumericUpDown With {.DecimalPlaces = 6, .Minimum = -90, .Maximum = 90, .Value = CDec(Fundpunkt_Y), .Enabled = AllowEdit, .Dock = DockStyle.Top, .Name = "numY"}
                Dim Map As New ctlMapView
                ' Where the options' system is not known, the map uses WGS 84.
                If Application Is Nothing OrElse Not Map.SetEPSG(Application.Optionen.ViewSettings.EPSG) Then Map.SetEPSG(4326)
                Dim Draw = Sub()
                               Map.Items.Clear()
                               For Each Geometry In _Geometries
                                   Map.AddItem("", "", Geometry, Color.SeaGreen, 10)
                               Next
                               ' 0,0 counts as no find spot and is not drawn.
                               If x.Value <> 0 OrElse y.Value <> 0 Then Map.AddItem("Fundpunkt", "", New NetTopologySuite.Geometries.Point(x.Value, y.Value), Color.Red, 12)
                               Map.Invalidate()
                           End Sub
                Draw()
                ' Zooms once, to the items drawn first.
                Map.ZoomToItems()
                ' Each change of a field redraws the map.
                AddHandler x.ValueChanged, Sub() Draw()
                AddHandler y.ValueChanged, Sub() Draw()
                AddHandler Map.MapClicked, Sub(Lon, Lat)
                                               If Not AllowEdit Then Exit Sub
                                               ' Rounded to the six places the fields show; setting
                                               ' them redraws through ValueChanged.
                                               x.Value = CDec(Math.Round(Lon, 6))
                                               y.Value = CDec(Math.Round(Lat, 6))
                                           End Sub
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Map, y, x, ok})
                frm.AcceptButton = ok
                ' Cancel keeps the former find spot and returns False.
                If frm.ShowDialog(Owner) <> DialogResult.OK Then Return False
                Fundpunkt_X = x.Value
                Fundpunkt_Y = y.Value
                Return True
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Clears the geometries list.
            _Geometries.Clear()
        End Sub
    End Class

    ''' <summary>A progress bar inside the window.</summary>
    Public Class ctlProgress
        Inherits UserControl
        Private ReadOnly _Bar As New ProgressBar With {.Dock = DockStyle.Top}
        ''' <summary>
        ''' Hidden until IsWithMaster is set.
        ''' </summary>
        Private ReadOnly _Master As New ProgressBar With {.Dock = DockStyle.Top, .Visible = False}
        Private ReadOnly _Info As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 40}
        Public Property IsWithLogs As Boolean
        Public Property IsShowStatusImage As Boolean
        Public Property AllowCancel As Boolean
        Public Property Increment As Integer = 1
        Public Property IncrementMaster As Integer = 1
        Public Sub New()
            ' Docking from the back puts the text at the top, then the master bar, then the bar.
            Controls.AddRange({_Bar, _Master, _Info})
        End Sub
        Public Property Value As Integer
            Get
                Return _Bar.Value
            End Get
            Set(value As Integer)
                ' Clamped to the bar's range: with 0..100, 150 gives 100 and -5 gives 0.
                _Bar.Value = Math.Max(_Bar.Minimum, Math.Min(_Bar.Maximum, value))
            End Set
        End Property
        Public Property ValueMaster As Integer
            Get
                Return _Master.Value
            End Get
            Set(value As Integer)
                ' Clamped to the master bar's range in the same way.
                _Master.Value = Math.Max(_Master.Minimum, Math.Min(_Master.Maximum, value))
            End Set
        End Property
        Public Property MinValue As Integer
            Get
                Return _Bar.Minimum
            End Get
            Set(value As Integer)
                _Bar.Minimum = value
            End Set
        End Property
        Public Property MaxValue As Integer
            Get
                Return _Bar.Maximum
            End Get
            Set(value As Integer)
                _Bar.Maximum = value
            End Set
        End Property
        Public Property MinValueMaster As Integer
            Get
                Return _Master.Minimum
            End Get
            Set(value As Integer)
                _Master.Minimum = value
            End Set
        End Property
        Public Property MaxValueMaster As Integer
            Get
                Return _Master.Maximum
            End Get
            Set(value As Integer)
                _Master.Maximum = value
            End Set
        End Property
        ''' <summary>A second bar above, for the steps of the whole job.</summary>
        Public Property IsWithMaster As Boolean
            Get
                Return _Master.Visible
            End Get
            Set(value As Boolean)
                _Master.Visible = value
            End Set
        End Property
        Public Property IsShowMarquee As Boolean
            Get
                Return _Bar.Style = ProgressBarStyle.Marquee
            End Get
            Set(value As Boolean)
                ' Turning the marquee off sets the block style.
                _Bar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            End Set
        End Property
        Public Property InfoText As String
            Get
                Return _Info.Text
            End Get
            Set(value As String)
                _Info.Text = value
            End Set
        End Property
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>Hands out data to others; the hand-out cannot run here (Start returns False).</summary>
    Public Class clsHerausgabe
        Public Property Application As BaseClasses.clsApplication
        Public Sub New(Application As BaseClasses.clsApplication)
            Me.Application = Application
        End Sub
        ''' <summary>Runs the hand-out; True where it ran to its end.</summary>
        Public Function Start() As Boolean
            Return False
        End Function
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
            ADOFilter = 1
            Query = 2
            ArtenSQL = 3
            ArtSQLChilds = 4
            BeobachtungenImport = 5
            BeobachtungenRingnummern = 6
            KorrekturElementeNachImport = 7
            KorrekturInformationenNachImport = 8
        End Enum
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Forms
    ''' <summary>The window that edits a data file; it holds no fields.</summary>
    Public Class frmEditDataFile
        Inherits Form
    End Class


    ''' <summary>The window that creates species the reference lists lack; it holds no fields.</summary>
    Public Class frmCreateMissingSpecies
        Inherits Form
        Public Property Application As clsApplication
    End Class

    ''' <summary>The start screen.</summary>
    Public Class frmSplash
        Inherits Form
    End Class
End Namespace
