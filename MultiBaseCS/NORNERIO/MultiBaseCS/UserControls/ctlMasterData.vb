Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' A master data list (nets, species, biotopes, SQL functions, observers, users) in an editable grid, or the species
    ''' as a tree (Artenbaum): "Neuer Eintrag" adds a row at its end, "Speichern" stores the changes, "Löschen" removes the
    ''' selected entries, "Beobachtungen suchen" lists the observations of the selected entry (of a SQL function: those
    ''' that meet its condition).
    ''' </summary>
    Public Class ctlMasterData
        Inherits ctlModul
        Public Event ShowInGMapMap(IDs_GeographicItems As List(Of String))
        Public Event ItemDeleted(GUIDItem As String, IDItem As Integer)
        Public Event SearchFiles(GUIDs As List(Of String))
        Public Event SearchBeobachtungen(WhereClause As String)

        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .Name = "gridStammdaten", .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Private ReadOnly _Tree As New TreeView With {.Dock = DockStyle.Fill, .Name = "treeArten", .Visible = False}
        Private ReadOnly _Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        Private _Adapter As DbDataAdapter
        Private _Table As DataTable

        Public ReadOnly Property Data As New clsMasterDataInfo
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        Public Property MaxListCount As Integer

        Public Sub New()
            MyBase.New("Stammdaten")
            AddToolButton(_Tools, "Neuer Eintrag", AddressOf NewItem)
            AddToolButton(_Tools, "Speichern", Sub() Store())
            AddToolButton(_Tools, "Löschen", AddressOf DeleteSelected)
            AddToolButton(_Tools, "Beobachtungen suchen", AddressOf SearchSelected)
            Controls.Add(_Grid)
            Controls.Add(_Tree)
            Controls.Add(_Tools)
            _Grid.BringToFront()
            _Tree.BringToFront()
            AddHandler _Grid.SelectionChanged, Sub() NumSelected = _Grid.SelectedRows.Count
        End Sub

        ''' <summary>The table, key and query of each list; Nothing for a list this database does not hold.</summary>
        Private ReadOnly Property Source As String()
            Get
                Select Case Data.MasterData
                    Case clsEnums.eMasterData.Artnamen
                        Return {"tblArten", "ID_Art", "SELECT ID_Art, ID_Kategorie, SystemCode, Art_Wissenschaftlich, Art_Deutsch, Flag_Ausgeblendet FROM tblArten ORDER BY Art_Wissenschaftlich"}
                    Case clsEnums.eMasterData.Beobachter
                        Return {"tblBeobachter", "GUID_Beobachter", "SELECT GUID_Beobachter, Name, Flag_Ausgeblendet FROM tblBeobachter ORDER BY Name"}
                    Case clsEnums.eMasterData.Benutzer
                        Return {"tblBenutzer", "Login", "SELECT Login, Benutzername, Benutzergruppe, UserSQL FROM tblBenutzer ORDER BY Login"}
                    Case clsEnums.eMasterData.Biotope
                        Return {"tblBiotope", "ID_Biotop", "SELECT ID_Biotop, Code, Bezeichnung, Flag_Ausgeblendet FROM tblBiotope ORDER BY Code"}
                    Case clsEnums.eMasterData.Netze
                        Return {"tblNetze", "GUID_Netz", "SELECT GUID_Netz, Bezeichnung, Laenge_m, Bemerkung, Flag_Ausgeblendet FROM tblNetze ORDER BY Bezeichnung"}
                    Case clsEnums.eMasterData.SQLFunctions
                        Return {"tblSQLFunktionen", "ID_SQLFunktion", "SELECT ID_SQLFunktion, Bezeichnung, SQLText FROM tblSQLFunktionen ORDER BY Bezeichnung"}
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>Shows a master data list.</summary>
        Public Sub ShowMasterData(MasterData As clsEnums.eMasterData)
            Data.MasterData = MasterData
            RefreshGrid(True, False)
        End Sub

        Public Sub RefreshGrid(Reload As Boolean, KeepPosition As Boolean)
            _Grid.DataSource = Nothing
            _Table = Nothing
            _Tree.Visible = Data.MasterData = clsEnums.eMasterData.Artenbaum
            _Grid.Visible = Not _Tree.Visible
            If _Tree.Visible Then
                FillArtenbaum()
                OnListRefreshed()
                Exit Sub
            End If
            If Source Is Nothing Then
                NumFilteredRows = 0
                OnListRefreshed()
                Exit Sub
            End If
            Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(Application.Database.OLEDBConnection)
            _Adapter = Factory.CreateDataAdapter()
            _Adapter.SelectCommand = Application.Database.CreateCommand(Source(2))
            Dim Builder As DbCommandBuilder = Factory.CreateCommandBuilder()
            Builder.DataAdapter = _Adapter
            _Table = New DataTable
            _Adapter.Fill(_Table)
            ' PostgreSQL gives the names in lower case; the columns show them as the query writes them.
            For Each Column As DataColumn In _Table.Columns
                Column.ColumnName = System.Text.RegularExpressions.Regex.Match(Source(2), "\b" & Column.ColumnName & "\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Value
            Next
            ' A new row of a list with a GUID key (observers, nets) gets its key when it is made.
            If Source(1).StartsWith("GUID_") Then AddHandler _Table.TableNewRow, Sub(sender, e) e.Row(Source(1)) = Guid.NewGuid().ToString()
            _Grid.DataSource = _Table
            NumFilteredRows = _Table.Rows.Count
            OnListRefreshed()
        End Sub

        ''' <summary>The species by category and genus.</summary>
        Private Sub FillArtenbaum()
            _Tree.Nodes.Clear()
            Dim Species As DataTable = Application.Database.GetDataTable("SELECT ID_Art, ID_Kategorie, Art_Wissenschaftlich, Art_Deutsch FROM tblArten ORDER BY ID_Kategorie, Art_Wissenschaftlich")
            For Each Kategorie In Species.Rows.Cast(Of DataRow)().GroupBy(Function(r) CInt(Standard.Components.NZ(r("ID_Kategorie"), 0)))
                Dim KategorieNode As TreeNode = _Tree.Nodes.Add(clsEnums.GetEnumDescription(CType(Kategorie.Key, clsEnums.eKategorie)))
                For Each Gattung In Kategorie.GroupBy(Function(r) Standard.Components.NZ(r("Art_Wissenschaftlich"), "").ToString().Split(" "c)(0))
                    Dim GattungNode As TreeNode = KategorieNode.Nodes.Add(Gattung.Key)
                    For Each Art As DataRow In Gattung
                        GattungNode.Nodes.Add(New TreeNode(Art("Art_Wissenschaftlich").ToString() & If(Art("Art_Deutsch") Is DBNull.Value, "", " (" & Art("Art_Deutsch").ToString() & ")")) With {.Tag = Art("ID_Art")})
                    Next
                Next
            Next
            NumFilteredRows = Species.Rows.Count
        End Sub

        ''' <summary>Neuer Eintrag: a new row of the table at the end of the list, its first value in edit mode.</summary>
        Public Sub NewItem()
            If _Table Is Nothing Then Exit Sub
            Dim Column As DataGridViewColumn = _Grid.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(c) c.Visible AndAlso Not c.ReadOnly AndAlso c.Name <> Source(1))
            If Column Is Nothing Then Exit Sub
            _Table.Rows.Add(_Table.NewRow())
            _Grid.CurrentCell = _Grid.Rows(_Grid.Rows.Count - 1).Cells(Column.Index)
            _Grid.BeginEdit(True)
        End Sub

        ''' <summary>Eintrag bearbeiten: the current cell goes into edit mode.</summary>
        Public Sub EditItem()
            If _Grid.CurrentCell IsNot Nothing Then _Grid.BeginEdit(True)
        End Sub

        ''' <summary>Eintrag anzeigen / ausblenden: the selected entries are shown in the choice lists or hidden from them.</summary>
        Public Sub SetVisibleSelected(Visible As Boolean)
            If _Table Is Nothing OrElse Not _Table.Columns.Contains("Flag_Ausgeblendet") Then Exit Sub
            For Each Row As DataGridViewRow In _Grid.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow)
                DirectCast(Row.DataBoundItem, DataRowView)("Flag_Ausgeblendet") = Not Visible
            Next
            Store()
        End Sub

        ''' <summary>The ID of the species selected in the list or the tree; 0 where none is.</summary>
        Public ReadOnly Property Selected_ID_Art As Integer
            Get
                If _Tree.Visible Then Return CInt(If(_Tree.SelectedNode?.Tag, 0))
                If Data.MasterData <> clsEnums.eMasterData.Artnamen OrElse SelectedRow Is Nothing Then Return 0
                Return CInt(Standard.Components.NZ(SelectedRow.Cells("ID_Art").Value, 0))
            End Get
        End Property

        ''' <summary>The first selected row (chosen by its header or a cell), else the row of the current cell.</summary>
        Private ReadOnly Property SelectedRow As DataGridViewRow
            Get
                Return If(_Grid.SelectedRows.Count > 0, _Grid.SelectedRows(0), _Grid.CurrentRow)
            End Get
        End Property

        ''' <summary>Literaturzitate: the citations of the selected species, one a line, edited and stored.</summary>
        Public Sub ShowLiteraturzitate()
            Dim ID_Art As Integer = Selected_ID_Art
            If ID_Art = 0 Then Exit Sub
            Using frm As New Form With {.Text = "Literaturzitate", .Width = 520, .Height = 320, .StartPosition = FormStartPosition.CenterParent}
                Dim Zitate As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical, .Name = "txtZitate",
                    .Lines = Application.Database.GetDataTable("SELECT Zitat FROM tblLiteraturzitate WHERE ID_Art = @p0 ORDER BY ID_Zitat", ID_Art).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray()}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Zitate, ok})
                If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Application.Database.Execute("DELETE FROM tblLiteraturzitate WHERE ID_Art = @p0", ID_Art)
                For Each Zitat As String In Zitate.Lines.Where(Function(l) l.Trim() <> "")
                    Application.Database.Execute("INSERT INTO tblLiteraturzitate (ID_Art, Zitat) VALUES (@p0, @p1)", ID_Art, Zitat.Trim())
                Next
            End Using
        End Sub

        ''' <summary>Artensuche: selects in the species list the species chosen in the search of the category.</summary>
        Public Sub SearchArt(Kategorie As clsEnums.eKategorie)
            If Data.MasterData <> clsEnums.eMasterData.Artnamen Then ShowMasterData(clsEnums.eMasterData.Artnamen)
            Using frm As New Forms.frmSearchArt(Application) With {.Root_Gruppe = Kategorie, .CanSearchChilds = False}
                frm.RefreshForm()
                If frm.ShowDialog(Me) <> DialogResult.OK OrElse frm.Selected_ID_Art = 0 Then Exit Sub
                For Each Row As DataGridViewRow In _Grid.Rows
                    If Not Row.IsNewRow AndAlso CInt(Row.Cells("ID_Art").Value) = frm.Selected_ID_Art Then _Grid.CurrentCell = Row.Cells("Art_Wissenschaftlich")
                Next
            End Using
        End Sub

        ''' <summary>Daten exportieren: the entries of the list as an XML transfer file, which another database imports.</summary>
        Public Sub ExportWeitergabe(FileName As String)
            If _Table Is Nothing Then Exit Sub
            _Table.TableName = Source(0)
            _Table.WriteXml(FileName, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>Daten importieren: the entries of a transfer file of this list that it does not hold yet are added; returns how many.</summary>
        Public Function ImportWeitergabe(FileName As String) As Integer
            If _Table Is Nothing Then Return 0
            Dim Import As New DataTable
            Import.ReadXml(FileName)
            If Import.TableName <> Source(0) Then
                Application.ShowMsgBox_Error("Die Datei enthält keine Einträge dieser Liste (" & Data.MasterDataNameEx & ").")
                Return 0
            End If
            ' An entry is known by its GUID; where the list numbers its entries, by its values (the numbers of another database mean nothing here).
            Dim IsGuidKey As Boolean = Source(1).StartsWith("GUID_")
            Dim Columns As List(Of String) = _Table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).
                Where(Function(c) Import.Columns.Contains(c) AndAlso (IsGuidKey OrElse c <> Source(1))).ToList()
            Dim Signature As Func(Of DataRow, String) = Function(r) If(IsGuidKey, r(Source(1)).ToString(), String.Join(vbTab, Columns.Select(Function(c) r(c).ToString())))
            Dim Known As New HashSet(Of String)(_Table.Rows.Cast(Of DataRow)().Select(Signature))
            Dim Count As Integer
            For Each Row As DataRow In Import.Rows.Cast(Of DataRow)().Where(Function(r) Known.Add(Signature(r)))
                Dim NewRow As DataRow = _Table.NewRow()
                For Each Column As String In Columns
                    NewRow(Column) = Row(Column)
                Next
                _Table.Rows.Add(NewRow)
                Count += 1
            Next
            If Count > 0 AndAlso Not Store() Then Return 0
            Return Count
        End Function

        ''' <summary>Stores the new, changed and deleted entries; False where the database refused them.</summary>
        Public Function Store() As Boolean
            If _Table Is Nothing Then Return False
            EndGridEdit(_Grid)
            Try
                ' A new entry left untouched (nothing typed but the key it was given) is not stored, as the grid's own new row.
                _Adapter.Update(_Table.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Added OrElse _Table.Columns.Cast(Of DataColumn)().
                    Any(Function(c) Not (c.ColumnName = Source(1) AndAlso Source(1).StartsWith("GUID_")) AndAlso Standard.Components.NZ(r(c), "").ToString() <> "")).ToArray())
            Catch ex As DbException
                Application.ShowMsgBox_Error("Die Stammdaten können nicht gespeichert werden: " & ex.Message)
                Return False
            End Try
            RefreshGrid(True, True)
            Return True
        End Function

        ''' <summary>Removes the selected entries; an entry still used by observations is kept, and the list shows the table as stored.</summary>
        Public Sub DeleteSelected()
            If _Tree.Visible AndAlso Selected_ID_Art > 0 Then
                Try
                    Application.Database.Execute("DELETE FROM tblArten WHERE ID_Art = @p0", Selected_ID_Art)
                Catch ex As DbException
                    Application.ShowMsgBox_Error("Die Art kann nicht gelöscht werden: " & ex.Message)
                End Try
                FillArtenbaum()
                OnListRefreshed()
                Exit Sub
            End If
            If _Table Is Nothing Then Exit Sub
            Dim Deleted As New List(Of Object)
            For Each Row As DataGridViewRow In _Grid.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToList()
                Deleted.Add(Row.Cells(Source(1)).Value)
                DirectCast(Row.DataBoundItem, DataRowView).Row.Delete()
            Next
            If Not Store() Then
                RefreshGrid(True, True)
                Exit Sub
            End If
            For Each Key As Object In Deleted
                RaiseEvent ItemDeleted(If(TypeOf Key Is String, CStr(Key), ""), If(TypeOf Key Is String, 0, CInt(Key)))
            Next
        End Sub

        ''' <summary>Lists the observations of the selected species or observer.</summary>
        Public Sub SearchSelected()
            If Selected_ID_Art > 0 Then
                RaiseEvent SearchBeobachtungen(Application.Database.FormatCondition("tblDaten.ID_Art = %s", Selected_ID_Art))
                Exit Sub
            End If
            If _Tree.Visible OrElse SelectedRow Is Nothing Then Exit Sub
            Dim Key As Object = SelectedRow.Cells(Source(1)).Value
            Select Case Data.MasterData
                Case clsEnums.eMasterData.Beobachter : RaiseEvent SearchBeobachtungen(Application.Database.FormatCondition("tblDaten.GUID_Beobachter = %L", CStr(Key)))
                Case clsEnums.eMasterData.SQLFunctions : RaiseEvent SearchBeobachtungen(SelectedRow.Cells("SQLText").Value.ToString())
            End Select
        End Sub
    End Class
End Namespace
