Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The places (tblGeometrie) as a list or as a tree of their parent places, filtered by place type and
    ''' geometry type; new, edit, delete, search and show in the map.
    ''' </summary>
    Public Class ctlOrteUndGebiete
        Inherits ctlModul
        ''' <summary>
        ''' Raised after the list or tree has been loaded again, once Query has already set
        ''' List_NumFilteredRows and LastServerResponseTime.
        ''' </summary>
        Public Event DatasetChanged()
        Public Event DisplayTypeChanged()
        ''' <summary>
        ''' Carries the GUID_Ort of the place picked in the grid or tree; the grid raises it only
        ''' when a row is current.
        ''' </summary>
        Public Event OrtSelected(GUID_Ort As String)
        ''' <summary>
        ''' Raised on every grid selection change so the host can enable or disable its buttons; a
        ''' tree selection does not raise it.
        ''' </summary>
        Public Event RefreshButtons()
        Public Event ShowInGMapMap(ItemsKey As String, LayerCaption As String)

        ''' <summary>
        ''' Its columns come from Query; GUID_SelectedOrt finds the GUID_Ort and Ortsbezeichnung
        ''' columns by name, so those aliases in the SQL must keep their names.
        ''' </summary>
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridOrte",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        ''' <summary>
        ''' Hidden until DisplayType is set to Treelist; each node's Tag holds the place's GUID_Ort
        ''' as text.
        ''' </summary>
        Private ReadOnly _Tree As New TreeView With {.Dock = DockStyle.Fill, .Name = "treeOrte", .Visible = False}
        ''' <summary>The views beside the list (Ansicht Zusatzfelder) and the place's own data among them.</summary>
        Private ReadOnly _Zusatz As New ctlZusatzfelder
        ''' <summary>
        ''' RefreshZusatz fills it with one row for the selected place, and SetZusatzAnsicht hands
        ''' it to _Zusatz.
        ''' </summary>
        Private ReadOnly _Ortsdaten As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridOrtsdaten"}
        Private _DisplayType As clsEnums.eOrteDisplayType

        Public Property List_NumFilteredRows As Integer
        Public Property List_NumSelected As Integer
        Public Property LastServerResponseTime As Double
        ''' <summary>
        ''' Zero in either filter means no filter, because the WHERE clause in Query tests the
        ''' parameter against 0 first.
        ''' </summary>
        Public Property List_Filter_ID_Ortstyp As Integer
        Public Property List_Filter_ID_Geometrietyp As Integer
        ''' <summary>
        ''' Zero or less loads all rows; a positive value such as 500 appends " LIMIT 500" after the
        ''' ORDER BY, so only the first 500 names alphabetically are loaded.
        ''' </summary>
        Public Property MaxListCount As Integer

        Public Sub New()
            MyBase.New("Orte und Gebiete")
            Controls.Add(_Zusatz)
            Controls.Add(_Grid)
            Controls.Add(_Tree)
            ' The Fill-docked tree and grid are brought to the front of the z-order so they take
            ' only the space the other docked control leaves; only one of them is visible at a
            ' time.
            _Tree.BringToFront()
            _Grid.BringToFront()
            AddHandler _Grid.SelectionChanged, Sub()
                                                   List_NumSelected = _Grid.SelectedRows.Count
                                                   ' Skipped when no row is current, so listeners never
                                                   ' get an empty GUID from the grid.
                                                   If GUID_SelectedOrt <> "" Then RaiseEvent OrtSelected(GUID_SelectedOrt)
                                                   RefreshZusatz()
                                                   RaiseEvent RefreshButtons()
                                               End Sub
            ' RowIndex is -1 on the header row, so double-clicking a column header does not open
            ' the edit dialog.
            AddHandler _Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then EditOrt()
            HideColumns(_Grid, "GUID_Ort", "GUID_Parent")
            AddHandler _Tree.AfterSelect, Sub(sender, e)
                                              RaiseEvent OrtSelected(CStr(e.Node.Tag))
                                              RefreshZusatz()
                                          End Sub
        End Sub

        ''' <summary>Shows or hides the views beside the list (Sichtbarkeit Zusatzfelder).</summary>
        Public Sub ShowZusatzfelder(Visible As Boolean)
            _Zusatz.Visible = Visible
            RefreshZusatz()
        End Sub

        ''' <summary>Shows or hides a view beside the list (Ansicht Zusatzfelder); "Ortsdaten / Ortsdetails" is the place's own data.</summary>
        Public Sub SetZusatzAnsicht(Ansicht As String, Visible As Boolean)
            _Zusatz.SetAnsicht(Ansicht, Visible, _Ortsdaten)
            RefreshZusatz()
        End Sub

        Private Sub RefreshZusatz()
            ' Nothing is loaded while the side views are hidden or before the host has set
            ' Application; ShowZusatzfelder and SetZusatzAnsicht call this again once that
            ' changes.
            If Not _Zusatz.Visible OrElse Application Is Nothing Then Exit Sub
            Dim GUID_Ort As String = GUID_SelectedOrt
            ' With no place selected, GUID_Ort is "", the query returns no row and the grid stays
            ' empty; the LEFT JOIN keeps places without a parent, and Beobachtungen counts the
            ' place's tblDaten rows.
            _Ortsdaten.DataSource = Application.Database.GetDataTable("SELECT o.Ortsbezeichnung AS ""Bezeichnung"", p.Ortsbezeichnung AS ""Übergeordneter Ort"", o.ID_Ortstyp AS ""Ortstyp"", " &
                "o.ID_Geometrietyp AS ""Geometrietyp"", o.Geometrie AS ""Geometrie (WKT)"", (SELECT COUNT(*) FROM tblDaten d WHERE d.GUID_Ort = o.GUID_Ort) AS ""Beobachtungen"" " &
                "FROM tblGeometrie o LEFT JOIN tblGeometrie p ON p.GUID_Ort = o.GUID_Parent WHERE o.GUID_Ort = @p0", GUID_Ort)
            ' Application is passed on before RefreshViews, because the side views load their data
            ' through it.
            _Zusatz.Application = Application
            _Zusatz.RefreshViews(GUID_Ort, GUID_Ort, Nothing)
        End Sub

        Public Property DisplayType As clsEnums.eOrteDisplayType
            Get
                Return _DisplayType
            End Get
            Set(value As clsEnums.eOrteDisplayType)
                _DisplayType = value
                ' Visibility is switched before reloading because GUID_SelectedOrt reads from
                ' whichever of tree and grid is visible.
                _Tree.Visible = value = clsEnums.eOrteDisplayType.Treelist
                _Grid.Visible = Not _Tree.Visible
                ' Only the view now shown is reloaded; the hidden one keeps its old content until
                ' it is shown again.
                If _Tree.Visible Then RefreshTreeList() Else RefreshList()
                RaiseEvent DisplayTypeChanged()
            End Set
        End Property

        ''' <summary>The place selected in the list or tree; setting it selects that place.</summary>
        Public Property GUID_SelectedOrt As String
            Get
                ' Both branches give "" rather than Nothing when nothing is selected, so callers
                ' compare with "".
                If _Tree.Visible Then Return If(CStr(_Tree.SelectedNode?.Tag), "")
                Return If(_Grid.CurrentRow?.Cells("GUID_Ort").Value?.ToString(), "")
            End Get
            Set(value As String)
                ' Only grid rows are searched, and the current row stays as it was when no row has
                ' the GUID; setting CurrentCell moves the selection and so fires SelectionChanged.
                For Each Row As DataGridViewRow In _Grid.Rows
                    If CStr(Row.Cells("GUID_Ort").Value) = value Then _Grid.CurrentCell = Row.Cells("Ortsbezeichnung")
                Next
            End Set
        End Property

        Private Function Query() As DataTable
            ' The time covers the query and the filling of the table, in seconds.
            Dim Watch As Stopwatch = Stopwatch.StartNew()
            ' The names are quoted, as PostgreSQL gives them in lower case otherwise.
            Dim Table As DataTable = Application.Database.GetDataTable("SELECT o.GUID_Ort AS ""GUID_Ort"", o.Ortsbezeichnung AS ""Ortsbezeichnung"", p.Ortsbezeichnung AS ""Übergeordneter Ort"", " &
                "o.GUID_Parent AS ""GUID_Parent"", o.ID_Ortstyp AS ""ID_Ortstyp"", o.ID_Geometrietyp AS ""ID_Geometrietyp"" " &
                "FROM tblGeometrie o LEFT JOIN tblGeometrie p ON p.GUID_Ort = o.GUID_Parent WHERE (@p0 = 0 OR o.ID_Ortstyp = @p0) AND (@p1 = 0 OR o.ID_Geometrietyp = @p1) " &
                "ORDER BY o.Ortsbezeichnung" & If(MaxListCount > 0, " LIMIT " & MaxListCount, ""), List_Filter_ID_Ortstyp, List_Filter_ID_Geometrietyp)
            LastServerResponseTime = Watch.Elapsed.TotalSeconds
            ' Counted after the LIMIT, so it never exceeds a positive MaxListCount.
            List_NumFilteredRows = Table.Rows.Count
            Return Table
        End Function

        Public Sub RefreshList(Reload As Boolean)
            RefreshList()
        End Sub

        Public Sub RefreshList()
            If Application Is Nothing Then Exit Sub
            ' Replacing the DataSource rebuilds the rows and moves the current row, so Refresh
            ' sets GUID_SelectedOrt again afterwards.
            _Grid.DataSource = Query()
            RaiseEvent DatasetChanged()
        End Sub

        Private _FolderFirst As Boolean
        ''' <summary>Ordner zuerst: in the tree, the places that hold other places come before the others.</summary>
        Public Property FolderFirst As Boolean
            Get
                Return _FolderFirst
            End Get
            Set(value As Boolean)
                _FolderFirst = value
                ' Reloads only while the tree is shown; in list mode the flag takes effect at the
                ' next RefreshTreeList.
                If DisplayType = clsEnums.eOrteDisplayType.Treelist Then RefreshTreeList()
            End Set
        End Property

        ''' <summary>The places under their parent places.</summary>
        Public Sub RefreshTreeList()
            If Application Is Nothing Then Exit Sub
            ' Columns are read by position below (0 is GUID_Ort, 1 Ortsbezeichnung, 3
            ' GUID_Parent), matching the SELECT order in Query, so that order must stay.
            Dim Rows As List(Of DataRow) = Query().Rows.Cast(Of DataRow)().ToList()
            _Tree.Nodes.Clear()
            ' Holds the GUIDs of all places that are the parent of at least one loaded place;
            ' FolderFirst uses it to tell places with children from leaves.
            Dim Parents As New HashSet(Of String)(Rows.Where(Function(r) r(3) IsNot DBNull.Value).Select(Function(r) r(3).ToString()))
            Dim Add As Action(Of TreeNodeCollection, Object) = Nothing
            Add = Sub(Nodes, Parent)
                      ' DBNull parents become Nothing so the root call with Nothing matches places
                      ' without a parent; OrderBy is stable, so with FolderFirst the children A
                      ' (leaf), B (has children), C (leaf) come out as B, A, C.
                      For Each Row In Rows.Where(Function(r) Object.Equals(If(r(3) Is DBNull.Value, Nothing, r(3)), Parent)).OrderBy(Function(r) If(FolderFirst AndAlso Parents.Contains(r(0).ToString()), 0, 1))
                          Dim Node As TreeNode = Nodes.Add(Row(1).ToString())
                          Node.Tag = Row(0).ToString()
                          ' Recursing with the node's own GUID adds its children below it, depth
                          ' first; a place whose parent is not among the loaded rows is reached
                          ' from no root and is not shown.
                          Add(Node.Nodes, Row(0).ToString())
                      Next
                  End Sub
            Add(_Tree.Nodes, Nothing)
            _Tree.ExpandAll()
            RaiseEvent DatasetChanged()
        End Sub

        Private Sub Refresh(GUID_Ort As String)
            If DisplayType = clsEnums.eOrteDisplayType.Treelist Then RefreshTreeList() Else RefreshList()
            ' After the reload the given place is selected again; Refresh("") selects nothing new.
            GUID_SelectedOrt = GUID_Ort
        End Sub

        ''' <summary>A new place, below the place selected.</summary>
        Public Sub NewOrt()
            ' InputBox returns "" on cancel, so cancelling and a blank name both end here without
            ' an insert.
            Dim Name As String = InputBox("Bezeichnung des neuen Ortes:", "Neuer Ort").Trim()
            If Name = "" Then Exit Sub
            ' The key is made here so that Refresh can select the new row by it afterwards.
            Dim GUID_Ort As String = Guid.NewGuid().ToString()
            ' The selected place becomes the parent; with none selected Nothing is passed, so the
            ' new place is a root, and Ortstyp and Geometrietyp are left out of the insert.
            Application.Database.Execute("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, GUID_Parent) VALUES (@p0, @p1, @p2)", GUID_Ort, Name,
                                         If(GUID_SelectedOrt = "", Nothing, GUID_SelectedOrt))
            Refresh(GUID_Ort)
        End Sub

        Public Sub EditOrt()
            If GUID_SelectedOrt = "" Then Exit Sub
            ' The GUID is kept before the dialog because the reload in Refresh changes what
            ' GUID_SelectedOrt returns.
            Dim GUID_Ort As String = GUID_SelectedOrt
            Using frm As New Forms.frmEditOrt(Application, GUID_Ort)
                ' frmEditOrt writes the changes itself when it closes with OK, so only a reload is
                ' left here.
                If frm.ShowDialog(Me) = DialogResult.OK Then Refresh(GUID_Ort)
            End Using
        End Sub

        ''' <summary>Deletes the place selected; a place that observations or other places use is kept.</summary>
        Public Sub DeleteOrt()
            If GUID_SelectedOrt = "" Then Exit Sub
            ' Both counts come back in one row, and CLng covers whatever integer type the database
            ' gives for COUNT; for example, 2 observations and 1 child place give 3, so the place
            ' is kept.
            If CLng(Application.Database.GetDataTable("SELECT (SELECT COUNT(*) FROM tblDaten WHERE GUID_Ort = @p0) + (SELECT COUNT(*) FROM tblGeometrie WHERE GUID_Parent = @p0)",
                                                    GUID_SelectedOrt).Rows(0)(0)) > 0 Then
                Application.ShowMsgBox_Error("Der Ort wird von Beobachtungen oder untergeordneten Orten verwendet und kann nicht gelöscht werden.")
                Exit Sub
            End If
            Application.Database.Execute("DELETE FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_SelectedOrt)
            Refresh("")
        End Sub

        ''' <summary>Selects the first place whose name holds the text; False where none does.</summary>
        Public Function SearchOrt(Text As String) As Boolean
            ' ILIKE ignores case, and the % on both sides makes "bach" find "Erlenbach"; any % or
            ' _ in Text also act as wildcards, and the first match in name order wins.
            Dim Found As DataRow = Application.Database.GetDataTable("SELECT GUID_Ort FROM tblGeometrie WHERE Ortsbezeichnung ILIKE @p0 ORDER BY Ortsbezeichnung", "%" & Text & "%").
                Rows.Cast(Of DataRow)().FirstOrDefault()
            If Found Is Nothing Then Return False
            ' Switching to the list reloads it with the current filters before the row is selected
            ' in the grid.
            DisplayType = clsEnums.eOrteDisplayType.List
            GUID_SelectedOrt = Found(0).ToString()
            Return True
        End Function

        Public Sub ShowSelectedInMap()
            ' The place's GUID goes out as ItemsKey with this control's caption as layer name;
            ' nothing is raised when no place is selected.
            If GUID_SelectedOrt <> "" Then RaiseEvent ShowInGMapMap(GUID_SelectedOrt, "Orte und Gebiete")
        End Sub
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Forms
    ''' <summary>Edits a place: its name and its parent place.</summary>
    Public Class frmEditOrt
        Inherits Form
        Private ReadOnly _Name As New TextBox With {.Dock = DockStyle.Top, .Name = "txtOrtsbezeichnung"}
        Private ReadOnly _Parent As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .Name = "cboUebergeordnet"}
        Public Property Application As clsApplication
        Public Property GUID_Ort As String

        Public Sub New(Application As clsApplication, GUID_Ort As String)
            Me.Application = Application
            Me.GUID_Ort = GUID_Ort
            Text = "Ort bearbeiten"
            Width = 380
            Height = 170
            StartPosition = FormStartPosition.CenterParent
            ' Rows(0) requires the place to exist; column 0 is the name and column 1 the parent
            ' GUID.
            Dim Row As DataRow = Application.Database.GetDataTable("SELECT Ortsbezeichnung, GUID_Parent FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_Ort).Rows(0)
            _Name.Text = Row(0).ToString()
            _Parent.DisplayMember = "Text"
            _Parent.ValueMember = "Wert"
            ' The first row, with an empty value, stands for no parent; the place itself is left
            ' out so it cannot be chosen as its own parent.
            Dim Places As DataTable = Application.Database.GetDataTable("SELECT '' AS Wert, '(kein übergeordneter Ort)' AS Text UNION ALL " &
                "(SELECT GUID_Ort, Ortsbezeichnung FROM tblGeometrie WHERE GUID_Ort <> @p0 ORDER BY Ortsbezeichnung)", GUID_Ort)
            _Parent.DataSource = Places
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            ' Docking starts from the back of the z-order, so ok docks at the bottom first, then
            ' _Name at the top and _Parent below it.
            Controls.AddRange({_Parent, _Name, ok})
            AcceptButton = ok
            ' The parent is selected in Load because a bound ComboBox has its items only once its
            ' binding context exists; a null parent selects the empty first row.
            AddHandler Load, Sub() _Parent.SelectedValue = If(Row(1) Is DBNull.Value, "", Row(1).ToString())
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If DialogResult = DialogResult.OK Then
                If _Name.Text.Trim() = "" Then
                    Application.ShowMsgBox_Error("Bitte geben Sie eine Bezeichnung für den Ort ein.")
                    ' Cancelling the close keeps the dialog open so a name can be entered, and
                    ' nothing is written.
                    e.Cancel = True
                    Exit Sub
                End If
                ' The empty value of the first combo row is written as NULL, making the place a
                ' root; CStr of Nothing also gives "".
                Application.Database.Execute("UPDATE tblGeometrie SET Ortsbezeichnung = @p1, GUID_Parent = @p2 WHERE GUID_Ort = @p0", GUID_Ort, _Name.Text.Trim(),
                                             If(CStr(_Parent.SelectedValue) = "", Nothing, _Parent.SelectedValue))
            End If
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
