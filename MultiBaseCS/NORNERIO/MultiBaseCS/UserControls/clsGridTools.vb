Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The list commands of the ribbon pages for a grid over a table: the filter row (a text searched in every column),
    ''' the SQL filter and the filter assistant (a condition on the columns), removing the filters, the column
    ''' configuration and widths, and the export of the rows shown as an Excel or XML file.
    ''' </summary>
    Public Class clsGridTools
        ''' <summary>The condition of the SQL filter or the filter assistant of each grid.</summary>
        Private Shared ReadOnly _Conditions As New Dictionary(Of DataGridView, String)

        Private Shared Function View(Grid As DataGridView) As DataView
            If TypeOf Grid.DataSource Is DataTable Then Return DirectCast(Grid.DataSource, DataTable).DefaultView
            Return TryCast(Grid.DataSource, DataView)
        End Function

        Private Shared Function Box(Grid As DataGridView, Name As String) As TextBox
            Return Grid.Parent?.Controls.OfType(Of TextBox)().FirstOrDefault(Function(t) t.Name = Name)
        End Function

        ''' <summary>Shows or hides a text box above the grid; Enter or a change applies it.</summary>
        Private Shared Sub ToggleBox(Grid As DataGridView, Name As String, ApplyOnChange As Boolean)
            Dim Field As TextBox = Box(Grid, Name)
            If Field Is Nothing Then
                Field = New TextBox With {.Name = Name, .Dock = DockStyle.Top}
                If ApplyOnChange Then AddHandler Field.TextChanged, Sub() ApplyFilter(Grid)
                AddHandler Field.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Enter Then ApplySQLFilter(Grid)
                Grid.Parent.Controls.Add(Field)
                Grid.BringToFront()
            Else
                Field.Visible = Not Field.Visible
                If Not Field.Visible Then Field.Text = ""
            End If
        End Sub

        ''' <summary>Filterzeile anzeigen: a text box above the grid that shows only the rows holding its text in a column.</summary>
        Public Shared Sub ToggleFilterRow(Grid As DataGridView)
            ToggleBox(Grid, "txtFilterzeile", True)
        End Sub

        ''' <summary>Filterzeile löschen.</summary>
        Public Shared Sub ClearFilterRow(Grid As DataGridView)
            Dim Field As TextBox = Box(Grid, "txtFilterzeile")
            If Field IsNot Nothing Then Field.Text = ""
            ApplyFilter(Grid)
        End Sub

        ''' <summary>SQL-Filter: a text box above the grid for a condition on the columns (e.g. Name LIKE 'M%'), applied with Enter.</summary>
        Public Shared Sub ToggleSQLFilter(Grid As DataGridView)
            ToggleBox(Grid, "txtSQLFilter", False)
        End Sub

        Private Shared Sub ApplySQLFilter(Grid As DataGridView)
            Dim Field As TextBox = Box(Grid, "txtSQLFilter")
            If Field IsNot Nothing Then SetCondition(Grid, Field.Text.Trim())
        End Sub

        ''' <summary>Filters the rows by the condition; False (and the filter as before) where the condition is not valid.</summary>
        Public Shared Function SetCondition(Grid As DataGridView, Condition As String) As Boolean
            Dim Before As String = If(_Conditions.ContainsKey(Grid), _Conditions(Grid), "")
            _Conditions(Grid) = Condition
            Try
                ApplyFilter(Grid)
                Return True
            Catch ex As Exception When TypeOf ex Is EvaluateException OrElse TypeOf ex Is SyntaxErrorException
                _Conditions(Grid) = Before
                ApplyFilter(Grid)
                MessageBox.Show("Der Filter ist nicht gültig: " & ex.Message, "Filter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try
        End Function

        Private Shared Sub ApplyFilter(Grid As DataGridView)
            Dim Rows As DataView = View(Grid)
            If Rows Is Nothing Then Exit Sub
            Dim Parts As New List(Of String)
            Dim Text As String = If(Box(Grid, "txtFilterzeile")?.Text, "").Trim().Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]")
            If Text <> "" Then Parts.Add("(" & String.Join(" OR ", Rows.Table.Columns.Cast(Of DataColumn)().Select(Function(c) "CONVERT([" & c.ColumnName & "], 'System.String') LIKE '%" & Text & "%'")) & ")")
            If _Conditions.ContainsKey(Grid) AndAlso _Conditions(Grid) <> "" Then Parts.Add("(" & _Conditions(Grid) & ")")
            Rows.RowFilter = String.Join(" AND ", Parts)
        End Sub

        ''' <summary>Filter-Assistent: builds a condition from a column, a comparison and a value.</summary>
        Public Shared Sub FilterAssistant(Grid As DataGridView, Owner As IWin32Window)
            Dim Rows As DataView = View(Grid)
            If Rows Is Nothing Then Exit Sub
            Using frm As New Form With {.Text = "Filter-Assistent", .Width = 420, .Height = 180, .StartPosition = FormStartPosition.CenterParent}
                Dim Column As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top, .Name = "cboSpalte"}
                Column.Items.AddRange(Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible AndAlso c.DataPropertyName <> "").Select(Function(c) c.DataPropertyName).ToArray())
                Dim Comparison As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top, .Name = "cboVergleich"}
                Comparison.Items.AddRange({"enthält", "beginnt mit", "=", "<>", "<", ">"})
                Comparison.SelectedIndex = 0
                Dim Value As New TextBox With {.Dock = DockStyle.Top, .Name = "txtWert"}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({Value, Comparison, Column, ok})
                frm.AcceptButton = ok
                If Column.Items.Count > 0 Then Column.SelectedIndex = 0
                If frm.ShowDialog(Owner) <> DialogResult.OK OrElse Column.SelectedItem Is Nothing Then Exit Sub
                Dim Name As String = "[" & Column.SelectedItem.ToString() & "]"
                Dim Text As String = Value.Text.Replace("'", "''")
                Dim IsText As Boolean = Rows.Table.Columns(Column.SelectedItem.ToString()).DataType Is GetType(String)
                Select Case Comparison.SelectedItem.ToString()
                    Case "enthält" : SetCondition(Grid, "CONVERT(" & Name & ", 'System.String') LIKE '%" & Text & "%'")
                    Case "beginnt mit" : SetCondition(Grid, "CONVERT(" & Name & ", 'System.String') LIKE '" & Text & "%'")
                    Case Else : SetCondition(Grid, Name & " " & Comparison.SelectedItem.ToString() & " " & If(IsText, "'" & Text & "'", If(Text = "", "0", Text)))
                End Select
            End Using
        End Sub

        ''' <summary>Whether the filter row or the SQL filter is shown or a condition is set.</summary>
        Public Shared Function IsFiltered(Grid As DataGridView) As Boolean
            Return If(Box(Grid, "txtFilterzeile")?.Visible, False) OrElse If(Box(Grid, "txtSQLFilter")?.Visible, False) OrElse
                (_Conditions.ContainsKey(Grid) AndAlso _Conditions(Grid) <> "")
        End Function

        ''' <summary>Filter entfernen: the filter row, the SQL filter and the assistant's condition.</summary>
        Public Shared Sub RemoveFilter(Grid As DataGridView)
            _Conditions.Remove(Grid)
            For Each Name As String In {"txtFilterzeile", "txtSQLFilter"}
                If Box(Grid, Name) IsNot Nothing Then Box(Grid, Name).Text = ""
            Next
            ApplyFilter(Grid)
        End Sub

        ''' <summary>Spaltenkonfiguration: the columns shown, chosen in a list.</summary>
        Public Shared Sub ConfigureColumns(Grid As DataGridView, Owner As IWin32Window)
            Using frm As New Form With {.Text = "Spaltenkonfiguration", .Width = 320, .Height = 400, .StartPosition = FormStartPosition.CenterParent}
                Dim List As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .Name = "lstSpalten"}
                Dim Columns As List(Of DataGridViewColumn) = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) Not c.Name.ToLower().StartsWith("guid_")).ToList()
                For Each Column As DataGridViewColumn In Columns
                    List.Items.Add(Column.HeaderText, Column.Visible)
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.AddRange({List, ok})
                If frm.ShowDialog(Owner) <> DialogResult.OK Then Exit Sub
                For i As Integer = 0 To Columns.Count - 1
                    Columns(i).Visible = List.GetItemChecked(i)
                Next
            End Using
        End Sub

        ''' <summary>Spaltenbreiten anpassen.</summary>
        Public Shared Sub AdjustColumnWidths(Grid As DataGridView)
            Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        ''' <summary>The rows and columns shown, as a table.</summary>
        Public Shared Function ShownRows(Grid As DataGridView) As DataTable
            Dim Rows As DataView = View(Grid)
            Dim Names As String() = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible AndAlso c.DataPropertyName <> "").OrderBy(Function(c) c.DisplayIndex).
                Select(Function(c) c.DataPropertyName).ToArray()
            Dim Result As DataTable = Rows.ToTable("Liste", False, Names)
            Return Result
        End Function

        ''' <summary>Writes the rows shown as an Excel workbook (.xlsx) or an XML file, by the file's extension.</summary>
        Public Shared Sub Export(Grid As DataGridView, FileName As String)
            Dim Rows As DataTable = ShownRows(Grid)
            If IO.Path.GetExtension(FileName).ToLower() = ".xml" Then
                Rows.WriteXml(FileName, XmlWriteMode.WriteSchema)
            Else
                If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
                MiniExcelLibs.MiniExcel.SaveAs(FileName, Rows)
            End If
        End Sub

        ''' <summary>Asks for the file and exports the rows shown.</summary>
        Public Shared Sub ExportWithDialog(Grid As DataGridView, Xml As Boolean, Owner As IWin32Window)
            Using Dialog As New SaveFileDialog With {.Filter = If(Xml, "XML-Datei (*.xml)|*.xml", "Microsoft Excel-Datei (*.xlsx)|*.xlsx"), .FileName = "Liste" & If(Xml, ".xml", ".xlsx")}
                If Dialog.ShowDialog(Owner) = DialogResult.OK Then Export(Grid, Dialog.FileName)
            End Using
        End Sub
    End Class
End Namespace
