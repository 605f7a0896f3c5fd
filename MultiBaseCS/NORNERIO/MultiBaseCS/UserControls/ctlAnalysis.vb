Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' Counts of the observations by species or by year, as a table and as a bar chart; a double click on a
    ''' count lists its observations.
    ''' </summary>
    Public Class ctlAnalysis
        Inherits ctlModul
        Public Event SearchBeobachtungen(GUIDs_Daten As List(Of String))
        Public Event RefreshStatusBar(sStatusText As String)

        ''' <summary>
        ''' Index 0 groups by species and index 1 by year; every other member tests only whether the
        ''' index is 1, so any index other than 1 falls back to species.
        ''' </summary>
        Private ReadOnly _Mode As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top, .Name = "cboAuswertung"}
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Left, .Width = 420, .ReadOnly = True, .AllowUserToAddRows = False, .Name = "gridAuswertung",
                                                         .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Private ReadOnly _Chart As New Panel With {.Dock = DockStyle.Fill, .Name = "pnlDiagramm", .BackColor = Color.White}
        ''' <summary>
        ''' One (group label, count) pair per query row, in the query's order; the grid rows are
        ''' built from this list in the same order, so a grid row index is also an index into this
        ''' list.
        ''' </summary>
        Private _Counts As New List(Of KeyValuePair(Of String, Integer))

        ''' <summary>The number of counts (rows of the table, bars of the chart).</summary>
        Public Property CountSeries As Integer

        Public Sub New()
            MyBase.New("Auswertung")
            _Mode.Items.AddRange({"Anzahl der Beobachtungen je Art", "Anzahl der Beobachtungen je Jahr"})
            Controls.AddRange({_Chart, _Grid, _Mode})
            ' The Fill panel has to sit in front of the top combo box and the left grid in the
            ' z-order, so that docking gives it only the space those two leave.
            _Chart.BringToFront()
            AddHandler _Mode.SelectedIndexChanged, Sub() RefreshData()
            ' A row index of -1 is the column header, so a double click there lists nothing.
            AddHandler _Grid.CellDoubleClick, Sub(sender, e) If e.RowIndex >= 0 Then SearchGroup(_Counts(e.RowIndex).Key)
            AddHandler _Chart.Paint, AddressOf PaintChart
            ' Bar heights and widths are computed from the panel's size at paint time, so a resize
            ' must repaint.
            AddHandler _Chart.Resize, Sub() _Chart.Invalidate()
            ' Setting the index raises SelectedIndexChanged, so the first load happens here; an
            ' analysis already chosen is kept.
            AddHandler HandleCreated, Sub() If _Mode.SelectedIndex < 0 Then _Mode.SelectedIndex = 0
        End Sub

        ''' <summary>The grouping of the selected analysis, as SQL.</summary>
        Private ReadOnly Property GroupExpression As String
            Get
                ' The same expression serves as the GROUP BY key here and as the WHERE test in
                ' SearchGroup, so a label from the table finds exactly its own observations. This
                ' includes the placeholder labels for observations with no date or no species. The
                ' year is cast to text so that it and its placeholder share one column.
                Return If(_Mode.SelectedIndex = 1, "COALESCE(CAST(EXTRACT(YEAR FROM d.Datum) AS varchar), '(ohne Datum)')",
                          "COALESCE(a.Art_Wissenschaftlich, '(ohne Art)')")
            End Get
        End Property

        Public Sub RefreshData()
            If Application Is Nothing OrElse _Mode.SelectedIndex < 0 Then Exit Sub
            ' The LEFT JOIN keeps observations that have no species, and deleted observations are
            ' left out. "GROUP BY 1 ORDER BY 1" refer to the first selected column, so the groups
            ' are sorted by their label text.
            Dim Table As DataTable = Application.Database.GetDataTable("SELECT " & GroupExpression & " AS Gruppe, COUNT(*) AS Anzahl FROM tblDaten d " &
                "LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art WHERE d.Flag_Deleted = false GROUP BY 1 ORDER BY 1")
            ' COUNT(*) may come back as a wider integer type, so CInt converts it for the pair.
            _Counts = Table.Rows.Cast(Of DataRow)().Select(Function(r) New KeyValuePair(Of String, Integer)(r(0).ToString(), CInt(r(1)))).ToList()
            Dim View As New DataTable
            View.Columns.Add(If(_Mode.SelectedIndex = 1, "Jahr", "Art"))
            View.Columns.Add("Anzahl", GetType(Integer))
            For Each Count In _Counts
                View.Rows.Add(Count.Key, Count.Value)
            Next
            _Grid.DataSource = View
            ' RefreshStatusBarEx reads CountSeries, so CountSeries has to be set before that call.
            CountSeries = _Counts.Count
            _Chart.Invalidate()
            RefreshStatusBarEx()
        End Sub

        ''' <summary>Reports the total in the status bar.</summary>
        Public Sub RefreshStatusBarEx()
            ' Example: counts 3 and 5 give "8 Beobachtungen in 2 Gruppen"; an empty list gives "0
            ' Beobachtungen in 0 Gruppen".
            RaiseEvent RefreshStatusBar(_Counts.Sum(Function(c) c.Value) & " Beobachtungen in " & CountSeries & " Gruppen")
        End Sub

        ''' <summary>Lists the observations of one group of the analysis.</summary>
        Public Sub SearchGroup(Group As String)
            ' The label is passed as parameter @p0 and compared with the recomputed group
            ' expression, so "(ohne Art)" matches the observations whose species is missing.
            RaiseEvent SearchBeobachtungen(Application.Database.GetDataTable("SELECT d.GUID_Daten FROM tblDaten d LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art " &
                "WHERE d.Flag_Deleted = false AND " & GroupExpression & " = @p0", Group).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList())
        End Sub

        Private Sub PaintChart(sender As Object, e As PaintEventArgs)
            ' An empty list draws nothing; this also keeps the Max call below from running on an
            ' empty sequence.
            If _Counts.Count = 0 Then Exit Sub
            Dim Max As Integer = Math.Max(1, _Counts.Max(Function(c) c.Value))
            ' Example: a 500 px high panel with 10 groups gives (480/10) - 4 = 44, which is capped
            ' at 28; with 200 groups the result is negative and is raised to 4.
            Dim BarHeight As Single = Math.Max(4, Math.Min(28, (_Chart.Height - 20) / _Counts.Count - 4))
            For i As Integer = 0 To _Counts.Count - 1
                Dim Y As Single = 10 + i * (BarHeight + 4)
                ' Bars start at x = 180 and leave 40 px on the right for the number, hence the
                ' 220. Example: a 620 px panel with value 5 and maximum 10 gives a 200 px bar.
                Dim Width As Single = CSng((_Chart.Width - 220) * _Counts(i).Value / Max)
                ' The width is at least 1 px, so the smallest count still shows, even when the
                ' panel is narrower than 220 px.
                e.Graphics.FillRectangle(Brushes.SteelBlue, 180, Y, Math.Max(1, Width), BarHeight)
                e.Graphics.DrawString(_Counts(i).Key, Font, Brushes.Black, 4, Y)
                e.Graphics.DrawString(_Counts(i).Value.ToString(), Font, Brushes.Black, 184 + Width, Y)
            Next
        End Sub
    End Class
End Namespace
