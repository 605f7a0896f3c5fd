Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' A master data list (species, observers, biotopes) in an editable grid: new rows are added at its end,
    ''' "Speichern" stores the changes, "Löschen" removes the selected entries, "Beobachtungen suchen" lists the
    ''' observations of the selected entry.
    ''' </summary>
    Public Class ctlMasterData
        Inherits ctlModul
        Public Event ShowInGMapMap(IDs_GeographicItems As List(Of String))
        Public Event ItemDeleted(GUIDItem As String, IDItem As Integer)
        Public Event SearchFiles(GUIDs As List(Of String))
        Public Event SearchBeobachtungen(WhereClause As String)

        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .Name = "gridStammdaten", .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Private ReadOnly _Tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        Private _Adapter As DbDataAdapter
        Private _Table As DataTable

        Public ReadOnly Property Data As New clsMasterDataInfo
        Public Property NumFilteredRows As Integer
        Public Property NumSelected As Integer
        Public Property MaxListCount As Integer

        Public Sub New()
            MyBase.New("Stammdaten")
            AddToolButton(_Tools, "Speichern", Sub() Store())
            AddToolButton(_Tools, "Löschen", AddressOf DeleteSelected)
            AddToolButton(_Tools, "Beobachtungen suchen", AddressOf SearchSelected)
            Controls.Add(_Grid)
            Controls.Add(_Tools)
            _Grid.BringToFront()
            AddHandler _Grid.SelectionChanged, Sub() NumSelected = _Grid.SelectedRows.Count
        End Sub

        ''' <summary>The table, key and query of each list; Nothing for a list this database does not hold.</summary>
        Private ReadOnly Property Source As String()
            Get
                Select Case Data.MasterData
                    Case clsEnums.eMasterData.Artnamen
                        Return {"tblArten", "ID_Art", "SELECT ID_Art, ID_Kategorie, SystemCode, Art_Wissenschaftlich, Art_Deutsch FROM tblArten ORDER BY Art_Wissenschaftlich"}
                    Case clsEnums.eMasterData.Beobachter
                        Return {"tblBeobachter", "GUID_Beobachter", "SELECT GUID_Beobachter, Name FROM tblBeobachter ORDER BY Name"}
                    Case clsEnums.eMasterData.Benutzer
                        Return {"tblBenutzer", "Login", "SELECT Login, Benutzername, Benutzergruppe, UserSQL FROM tblBenutzer ORDER BY Login"}
                    Case clsEnums.eMasterData.Biotope
                        Return {"tblBiotope", "ID_Biotop", "SELECT ID_Biotop, Code, Bezeichnung FROM tblBiotope ORDER BY Code"}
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
            If Source Is Nothing Then
                NumFilteredRows = 0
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
            ' A new observer gets its key when the row is made.
            If Source(1).StartsWith("GUID_") Then AddHandler _Table.TableNewRow, Sub(sender, e) e.Row(Source(1)) = Guid.NewGuid().ToString()
            _Grid.DataSource = _Table
            NumFilteredRows = _Table.Rows.Count
        End Sub

        ''' <summary>Stores the new, changed and deleted entries; False where the database refused them.</summary>
        Public Function Store() As Boolean
            If _Table Is Nothing Then Return False
            _Grid.EndEdit()
            Try
                _Adapter.Update(_Table)
            Catch ex As DbException
                Application.ShowMsgBox_Error("Die Stammdaten können nicht gespeichert werden: " & ex.Message)
                Return False
            End Try
            RefreshGrid(True, True)
            Return True
        End Function

        ''' <summary>Removes the selected entries; an entry still used by observations is kept.</summary>
        Public Sub DeleteSelected()
            If _Table Is Nothing Then Exit Sub
            Dim Deleted As New List(Of Object)
            For Each Row As DataGridViewRow In _Grid.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToList()
                Deleted.Add(Row.Cells(Source(1)).Value)
                DirectCast(Row.DataBoundItem, DataRowView).Row.Delete()
            Next
            If Not Store() Then Exit Sub
            For Each Key As Object In Deleted
                RaiseEvent ItemDeleted(If(TypeOf Key Is String, CStr(Key), ""), If(TypeOf Key Is String, 0, CInt(Key)))
            Next
        End Sub

        ''' <summary>Lists the observations of the selected species or observer.</summary>
        Public Sub SearchSelected()
            If _Grid.CurrentRow Is Nothing OrElse _Grid.CurrentRow.IsNewRow Then Exit Sub
            Dim Key As Object = _Grid.CurrentRow.Cells(Source(1)).Value
            Select Case Data.MasterData
                Case clsEnums.eMasterData.Artnamen : RaiseEvent SearchBeobachtungen("tblDaten.ID_Art = " & CInt(Key))
                Case clsEnums.eMasterData.Beobachter : RaiseEvent SearchBeobachtungen("tblDaten.GUID_Beobachter = '" & CStr(Key).Replace("'", "''") & "'")
            End Select
        End Sub
    End Class
End Namespace
