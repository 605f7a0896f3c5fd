' Closes a module of the main ribbon form, and fills and reacts to the filter and row-limit combo
' boxes on the module tabs. CloseModul first asks the module whether it may close and optionally
' stores its data. It then moves the shortcut-bar selection away, and only after that disposes the
' module's instance field and sets it to Nothing. The Set… methods bind DataTables or
' ListViewItems whose value column or Tag carries the filter value. The Handler_… methods compare
' that value with the module's current filter or the stored _Max_Count_* field and push it only
' when it differs; SetChartSeries and ChangeChartSerie keep _ChartSerie in step with the series
' combo.
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.BaseClasses

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Modul schließen"

    ''' <summary>
    ''' Closes one module; passing nothing (eModule.Null) closes the page currently selected in the
    ''' shortcut bar. The method returns without changing anything when Get_ModulCanClose refuses,
    ''' when StoreModulData fails, or when the BirdBase import is still working.
    ''' </summary>
    Public Sub CloseModul(Optional ByVal nModul As eModule = eModule.Null, Optional IsSelectLastModul As Boolean = True, Optional IsStoreModulData As Boolean = True)

        If nModul = eModule.Null Then nModul = _ShortcutBar.SelectedPage
        ' The module's veto comes before any data is stored, so a refused close leaves no side
        ' effects.
        If Not Get_ModulCanClose(nModul) Then Exit Sub

        ' With IsStoreModulData False the store step is skipped entirely, so unsaved module data
        ' is not written before the dispose below.
        If IsStoreModulData Then
            If Not StoreModulData(nModul) Then Exit Sub
        End If

        Select Case nModul
            ' The busy check runs before the selection moves, so closing during a running import
            ' leaves both the UI and the import instance untouched.
            Case eModule.ImportBirdBase
                If _ImportBirdBase IsNot Nothing Then
                    If _ImportBirdBase.IsDoWork Then Exit Sub
                End If
        End Select

        ' The selection is moved away before the module's controls are disposed, so the shortcut
        ' bar never shows a disposed page. Closing the last-used module selects None; closing any
        ' other module returns to the last-used one.
        If _ShortcutBar.LastShortcut = nModul Then
            Select_Modul(eModule.None, Nothing, "")
        Else
            Select_Modul(_ShortcutBar.LastShortcut, Nothing, "")
        End If

        ' Each case disposes the module instance and clears its field so it must be created again
        ' on next use. Where an AddInSettings IsShowModul_* flag is checked, the pane stays
        ' visible when that flag is True, so the module can still be opened; panes without such a
        ' flag are hidden unconditionally.
        Select Case nModul

            ' AnalyseWolf, Erfassungstool and ExportAccess only hide their pane here; no instance
            ' field is disposed for them in this method.
            Case eModule.AnalyseWolf
                _ShortcutBar.HidePane(eModule.AnalyseWolf)

            Case eModule.BatBase
                ' Because hiding sits inside the Nothing check, a pane whose module was never
                ' created is not hidden here.
                If _BatBase IsNot Nothing Then
                    _BatBase?.Dispose()
                    _BatBase = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_BatBase Then
                        _ShortcutBar.HidePane(eModule.BatBase)
                    End If
                End If

            Case eModule.BirdBase
                If _BirdBase IsNot Nothing Then
                    ' BirdBase, Eingabe, Liste and WebTileKarte are disposed but their panes are
                    ' never hidden here, so they stay reachable in the shortcut bar.
                    CType(_BirdBase, IDisposable).Dispose()
                    _BirdBase = Nothing
                End If

            Case eModule.Briefe
                If _Briefe IsNot Nothing Then
                    _Briefe?.Dispose()
                    _Briefe = Nothing
                    _ShortcutBar.HidePane(eModule.Briefe)
                End If

            ' Eine_Überlassung, FledermausMonitoring and None have no cleanup in this method.
            Case eModule.Eine_Überlassung

            Case eModule.Eingabe
                If _Eingabe IsNot Nothing Then
                    CType(_Eingabe, IDisposable)?.Dispose()
                    _Eingabe = Nothing
                End If

            Case eModule.Erfassungstool
                _ShortcutBar.HidePane(eModule.Erfassungstool)

            Case eModule.Erweiterungen
                If _Zusatzmodule IsNot Nothing Then
                    ' Remove_Modul receives the still-live instance, so it runs before Dispose;
                    ' the same order is used for Fischkataster, Gruppe and MonitoringWolf.
                    Remove_Modul(eModule.Erweiterungen, _Zusatzmodule)
                    _Zusatzmodule?.Dispose()
                    _Zusatzmodule = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_Erweiterungen Then
                        _ShortcutBar.HidePane(eModule.Erweiterungen)
                    End If
                End If

            Case eModule.ExportAccess
                _ShortcutBar.HidePane(eModule.ExportAccess)

            Case eModule.ExportKarte
                If _ExportMap IsNot Nothing Then
                    _ExportMap?.Dispose()
                    _ExportMap = Nothing
                    _ShortcutBar.HidePane(eModule.ExportKarte)
                End If

            Case eModule.FfH_Monitoring
                If _FFHMonitoring IsNot Nothing Then
                    CType(_FFHMonitoring, IDisposable).Dispose()
                    _FFHMonitoring = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_Monitoring Then
                        _ShortcutBar.HidePane(eModule.FfH_Monitoring)
                    End If
                End If

            Case eModule.FileManager
                If _FileManager IsNot Nothing Then
                    CType(_FileManager, IDisposable).Dispose()
                    _FileManager = Nothing
                    _ShortcutBar.HidePane(eModule.FileManager)
                End If

            Case eModule.Fischkataster
                If _Fischkataster IsNot Nothing Then
                    Remove_Modul(eModule.Fischkataster, _Fischkataster)
                    _Fischkataster?.Dispose()
                    _Fischkataster = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_Fischkataster Then
                        _ShortcutBar.HidePane(eModule.Fischkataster)
                    End If
                End If

            Case eModule.FledermausMonitoring

            Case eModule.Gruppe
                If _Gruppe IsNot Nothing Then
                    Remove_Modul(eModule.Gruppe, _Gruppe)
                    CType(_Gruppe, IDisposable).Dispose()
                    _Gruppe = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_Gruppenansicht Then
                        _ShortcutBar.HidePane(eModule.Gruppe)
                    End If
                End If

            Case eModule.Importe
                If _Importe IsNot Nothing Then
                    _Importe?.Dispose()
                    _Importe = Nothing
                    _ShortcutBar.HidePane(eModule.Importe)
                End If

            Case eModule.ImportBirdBase
                If _ImportBirdBase IsNot Nothing Then
                    CType(_ImportBirdBase, IDisposable).Dispose()
                    _ImportBirdBase = Nothing
                    _ShortcutBar.HidePane(eModule.ImportBirdBase)
                End If

            Case eModule.Karte
                If _Karte IsNot Nothing Then
                    CType(_Karte, IDisposable).Dispose()
                    _Karte = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_Karte Then
                        _ShortcutBar.HidePane(eModule.Karte)
                    End If
                End If

            Case eModule.KorrekturElemente
                If _KorrekturElemente IsNot Nothing Then
                    _KorrekturElemente?.Dispose()
                    _KorrekturElemente = Nothing
                    _ShortcutBar.HidePane(eModule.KorrekturElemente)
                End If

            Case eModule.Liste
                If _Liste IsNot Nothing Then
                    CType(_Liste, IDisposable)?.Dispose()
                    _Liste = Nothing
                End If

            Case eModule.MonitoringWolf
                If _MonitoringWolf IsNot Nothing Then
                    Remove_Modul(eModule.MonitoringWolf, _MonitoringWolf)
                    CType(_MonitoringWolf, IDisposable)?.Dispose()
                    _MonitoringWolf = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_MonitoringWolf Then
                        _ShortcutBar.HidePane(eModule.MonitoringWolf)
                    End If
                End If

            Case eModule.None

            Case eModule.OrteUndGebiete
                If _OrteUndGebiete IsNot Nothing Then
                    _OrteUndGebiete?.Dispose()
                    _OrteUndGebiete = Nothing
                    If Not Optionen.AddInSettings.IsShowModul_OrteUndGebiete Then
                        _ShortcutBar.HidePane(eModule.OrteUndGebiete)
                    End If
                End If

            Case eModule.Referenzpflege
                If _Referenzpflege IsNot Nothing Then
                    CType(_Referenzpflege, IDisposable)?.Dispose()
                    _Referenzpflege = Nothing
                    _ShortcutBar.HidePane(eModule.Referenzpflege)
                End If

            Case eModule.Regionen
                If _Regionen IsNot Nothing Then
                    _Regionen?.Dispose()
                    _Regionen = Nothing
                    _ShortcutBar.HidePane(eModule.Regionen)
                End If

            Case eModule.Stammdaten
                If _Stammdaten IsNot Nothing Then
                    _Stammdaten?.Dispose()
                    _Stammdaten = Nothing
                    _ShortcutBar.HidePane(eModule.Stammdaten)
                End If

            Case eModule.WebTileKarte
                If _WebTileKarte IsNot Nothing Then
                    CType(_WebTileKarte, IDisposable).Dispose()
                    _WebTileKarte = Nothing
                End If

        End Select

    End Sub

#End Region

#Region "Combos"

    ''' <summary>
    ''' Fills the import-type filter with every distinct ID_Importtyp found in tblImporte, labelled
    ''' by its enum description, plus a "no restriction" row with value 0.
    ''' </summary>
    Private Sub SetImporttypenCombo(SelectedValue As Integer)

        Dim DTSource As DataTable = _App.Database.GetDataset("SELECT DISTINCT(ID_Importtyp) AS ID_Importtyp FROM tblImporte").Tables(0)
        ' A Nothing table leaves the combo's previous binding in place.
        If DTSource Is Nothing Then Exit Sub
        DTSource.Columns.Add("Text", Type.GetType("System.String"))
        For Each DR As DataRow In DTSource.Rows
            ' The stored ID is converted to Integer and cast to eImportTypes so that
            ' GetEnumDescription can supply the displayed text.
            DR.Item("Text") = clsEnums.GetEnumDescription(CType(CInt(DR.Item("ID_Importtyp")), clsEnums.eImportTypes))
        Next

        Dim DR_neu As DataRow = DTSource.NewRow
        DR_neu("Text") = "- keine Einschränkung -"
        DR_neu("ID_Importtyp") = 0
        ' The "no restriction" row is inserted at index 0, but the sort that follows is by Text,
        ' so its final position is set by its label, not by this insert.
        DTSource.Rows.InsertAt(DR_neu, 0)
        DTSource.DefaultView.Sort = "Text ASC"
        ' ToTable copies the rows in sorted order into a new table, and that new table is the one
        ' bound below.
        DTSource = DTSource.DefaultView.ToTable

        With _Combo_Importe_Importtypen
            .DisplayMember = "Text"
            .ValueMember = "ID_Importtyp"
            .DataSource = DTSource
            .SelectedValue = SelectedValue
        End With

    End Sub

    ''' <summary>
    ''' Fills the import-year filter with each distinct year of DateImport in tblImporte, in
    ''' ascending order, plus a leading "no restriction" row with value 0. For example, imports
    ''' dated in 2019 and 2021 give the values 0, 2019 and 2021.
    ''' </summary>
    Private Sub SetImportJahreCombo(SelectedValue As Integer)

        Dim SQL As String

        ' Year extraction is written per DBMS: TO_CHAR/TO_NUMBER for Oracle, date_part for
        ' PostgreSQL, and YEAR() for every other DBMS. Rows with a NULL DateImport are excluded in
        ' all three queries.
        Select Case _App.Database.DBMS
            Case NORNERIO.Standard.BaseClasses.Enums.eDBMS.OracleDBMS
                SQL = "SELECT TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY')) AS Jahr FROM tblImporte WHERE NOT DATEIMPORT IS NULL GROUP BY TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY')) ORDER BY TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY'))"
            Case NORNERIO.Standard.BaseClasses.Enums.eDBMS.PostgreSQL
                SQL = "SELECT date_part('year', DateImport) AS Jahr FROM tblImporte WHERE NOT DateImport IS NULL GROUP BY date_part('year', DateImport) ORDER BY date_part('year', DateImport)"
            Case Else
                SQL = "SELECT YEAR(DateImport) AS Jahr FROM tblImporte WHERE NOT DateImport IS NULL GROUP BY YEAR(DateImport) ORDER BY YEAR(DateImport)"
        End Select

        Dim DTSource As DataTable = _App.Database.GetDataset(SQL).Tables(0)
        If DTSource Is Nothing Then Exit Sub
        DTSource.Columns.Add("Text", Type.GetType("System.String"))
        For Each DR As DataRow In DTSource.Rows
            DR.Item("Text") = DR.Item("Jahr").ToString
        Next

        ' No re-sort follows, so this row stays first, ahead of the years that the query ordered.
        Dim DR_neu As DataRow = DTSource.NewRow
        DR_neu("Text") = "- keine Einschränkung -"
        ' Jahr 0 is the value Handler_ImportJahrChanged passes to the Importe module when no year
        ' is chosen.
        DR_neu("Jahr") = 0
        DTSource.Rows.InsertAt(DR_neu, 0)

        With _Combo_Importe_Jahre
            .DisplayMember = "Text"
            .ValueMember = "Jahr"
            .DataSource = DTSource
            .SelectedValue = SelectedValue
        End With

    End Sub

    ''' <summary>
    ''' Fills the place-type filter from the shared combo dataset provider. In the ConAllOO edition
    ''' the rows are limited to ID_Ortstyp 28 and 29; otherwise the full list is used.
    ''' </summary>
    Private Sub SetOrtstypenCombo(SelectedValue As Integer)

        Dim DTSource As DataTable
        If _App.Version.AppEdition = clsEnums.eAppEdition.ConAllOO Then
            DTSource = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.Orte_Ortstypen, True, 0, clsEnums.eAddInType.None, "ID_Ortstyp IN (28, 29)", "")
        Else
            DTSource = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.Orte_Ortstypen, True, 0, clsEnums.eAddInType.None)
        End If

        If DTSource Is Nothing Then Exit Sub
        With _Combo_Orte_Ortstypen
            .DisplayMember = _App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.Orte_Ortstypen)
            .ValueMember = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.Orte_Ortstypen)
            ' A copy is bound, so the combo does not bind directly to the table object returned by
            ' StdDataTable.
            .DataSource = DTSource.Copy
            .SelectedValue = SelectedValue
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds the three row-limit combos from ListViewItems whose Tag holds the limit. It resets
    ''' the list and place limits to 100, matching the preselected "100" item; _Max_Count_Stammdaten
    ''' is not reset here.
    ''' </summary>
    Private Sub SetMaxCombos()

        Dim Max As Integer = 0
        Dim pItem As ListViewItem
        Dim SelItem As ListViewItem = Nothing

        ' These fields are what the MaxRecordsChanged handlers compare against, so they must match
        ' the item preselected below.
        _Max_Count_Liste = 100
        _Max_Count_Orte = 100

        Dim IsAlleAufgenommen As Boolean = False

        If Not _Combo_Liste_MaxList Is Nothing Then

            With _Combo_Liste_MaxList

                .Items.Clear()

                ' A user limit of 0 means unlimited and is mapped to 1000000 so that every
                ' threshold test below passes.
                If _App.User.MaxListe = 0 Then
                    Max = 1000000
                Else
                    Max = _App.User.MaxListe
                End If

                ' Only unlimited users get the "all" entry, whose Tag 0 means no limit. For
                ' example, MaxListe 5000 yields 100, 1.000, 2.000, 5.000 and the help entry,
                ' without "all".
                If Max = 1000000 Then
                    pItem = New ListViewItem("Alle Beobachtungen")
                    pItem.Tag = 0
                    .Items.Add(pItem)
                End If

                If Max >= 100 Then
                    pItem = New ListViewItem("100")
                    pItem.Tag = 100
                    .Items.Add(pItem)
                    ' The 100 entry becomes the preselected item whenever the user's limit allows
                    ' it.
                    SelItem = pItem
                End If
                If Max >= 1000 Then
                    pItem = New ListViewItem("1.000")
                    pItem.Tag = 1000
                    .Items.Add(pItem)
                End If
                If Max >= 2000 Then
                    pItem = New ListViewItem("2.000")
                    pItem.Tag = 2000
                    .Items.Add(pItem)
                End If
                If Max >= 5000 Then
                    pItem = New ListViewItem("5.000")
                    pItem.Tag = 5000
                    .Items.Add(pItem)
                End If
                If Max >= 10000 Then
                    pItem = New ListViewItem("10.000")
                    pItem.Tag = 10000
                    .Items.Add(pItem)
                End If
                If Max >= 25000 Then
                    pItem = New ListViewItem("25.000")
                    pItem.Tag = 25000
                    .Items.Add(pItem)
                End If
                If Max >= 50000 Then
                    pItem = New ListViewItem("50.000")
                    pItem.Tag = 50000
                    .Items.Add(pItem)
                End If
                If Max >= 100000 Then
                    pItem = New ListViewItem("100.000")
                    pItem.Tag = 100000
                    .Items.Add(pItem)
                End If
                ' The help entry always comes last; its Tag -1 makes
                ' Handler_MaxRecordsChanged_Liste show help and restore the previous choice
                ' instead of changing the limit.
                pItem = New ListViewItem("Weshalb kann ich nicht mehr Beobachtungen anzeigen?")
                pItem.Tag = -1
                .Items.Add(pItem)

                ' "Text" and "Tag" name properties of ListViewItem, so the shown label is the item
                ' text and the value is its Tag.
                .DisplayMember = "Text"
                .ValueMember = "Tag"

                .SelectedItem = SelItem

            End With

        End If

        If Not _Combo_Orte_MaxOrte Is Nothing Then

            With _Combo_Orte_MaxOrte

                .Items.Clear()

                If _App.User.MaxListe = 0 Then
                    Max = 1000000
                Else
                    Max = _App.User.MaxListe
                End If

                If Max = 1000000 Then
                    pItem = New ListViewItem("Alle Orte")
                    pItem.Tag = 0
                    .Items.Add(pItem)
                End If

                If Max >= 100 Then
                    pItem = New ListViewItem("100")
                    pItem.Tag = 100
                    .Items.Add(pItem)
                    SelItem = pItem
                End If
                If Max >= 1000 Then
                    pItem = New ListViewItem("1.000")
                    pItem.Tag = 1000
                    .Items.Add(pItem)
                End If
                If Max >= 2000 Then
                    pItem = New ListViewItem("2.000")
                    pItem.Tag = 2000
                    .Items.Add(pItem)
                End If
                If Max >= 5000 Then
                    pItem = New ListViewItem("5.000")
                    pItem.Tag = 5000
                    .Items.Add(pItem)
                End If
                If Max >= 10000 Then
                    pItem = New ListViewItem("10.000")
                    pItem.Tag = 10000
                    .Items.Add(pItem)
                End If
                If Max >= 25000 Then
                    pItem = New ListViewItem("25.000")
                    pItem.Tag = 25000
                    .Items.Add(pItem)
                End If
                If Max >= 50000 Then
                    pItem = New ListViewItem("50.000")
                    pItem.Tag = 50000
                    .Items.Add(pItem)
                End If
                If Max >= 100000 Then
                    pItem = New ListViewItem("100.000")
                    pItem.Tag = 100000
                    .Items.Add(pItem)
                End If
                pItem = New ListViewItem("Weshalb kann ich nicht mehr Orte anzeigen?")
                pItem.Tag = -1
                .Items.Add(pItem)

                .DisplayMember = "Text"
                .ValueMember = "Tag"

                .SelectedItem = SelItem

            End With

        End If

        ' The master-data combo ignores the user's limit: it always offers every step from "all"
        ' (Tag 0) to 100.000, has no help entry, and preselects 100.
        If Not _Combo_Stammdaten_MaxList Is Nothing Then

            With _Combo_Stammdaten_MaxList

                .Items.Clear()

                pItem = New ListViewItem("Alle Einträge")
                pItem.Tag = 0
                .Items.Add(pItem)
                pItem = New ListViewItem("100")
                pItem.Tag = 100
                .Items.Add(pItem)
                SelItem = pItem
                pItem = New ListViewItem("1.000")
                pItem.Tag = 1000
                .Items.Add(pItem)
                pItem = New ListViewItem("2.000")
                pItem.Tag = 2000
                .Items.Add(pItem)
                pItem = New ListViewItem("5.000")
                pItem.Tag = 5000
                .Items.Add(pItem)
                pItem = New ListViewItem("10.000")
                pItem.Tag = 10000
                .Items.Add(pItem)
                pItem = New ListViewItem("25.000")
                pItem.Tag = 25000
                .Items.Add(pItem)
                pItem = New ListViewItem("50.000")
                pItem.Tag = 50000
                .Items.Add(pItem)
                pItem = New ListViewItem("100.000")
                pItem.Tag = 100000
                .Items.Add(pItem)

                .DisplayMember = "Text"
                .ValueMember = "Tag"

                .SelectedItem = SelItem

            End With

        End If

    End Sub

#End Region

#Region "Combos Handler"

    ''' <summary>
    ''' Copies the selected place type into the module's list filter only when it differs. This
    ''' handler does not call a refresh itself.
    ''' </summary>
    Private Sub Handler_OrtstypChanged()

        If _OrteUndGebiete Is Nothing Then Exit Sub
        If _Combo_Orte_Ortstypen.SelectedValue Is Nothing Then Exit Sub

        If _OrteUndGebiete.List_Filter_ID_Ortstyp = _Combo_Orte_Ortstypen.SelectedValue Then Exit Sub
        _OrteUndGebiete.List_Filter_ID_Ortstyp = _Combo_Orte_Ortstypen.SelectedValue

    End Sub

    ''' <summary>
    ''' Applies the chosen import year (0 for no restriction) and reloads the Importe data only when
    ''' the value actually changed, which avoids redundant reloads on repeated events.
    ''' </summary>
    Private Sub Handler_ImportJahrChanged()

        If _Importe Is Nothing Then Exit Sub
        If _Importe.List_Filter_Jahr = _Combo_Importe_Jahre.SelectedValue Then Exit Sub

        _Importe.List_Filter_Jahr = _Combo_Importe_Jahre.SelectedValue
        _Importe.RefreshData(False)

    End Sub

    ''' <summary>
    ''' Same pattern as the year handler, for the import-type filter.
    ''' </summary>
    Private Sub Handler_ImporttypChanged()

        If _Importe Is Nothing Then Exit Sub
        If _Importe.List_Filter_ID_Importtyp = _Combo_Importe_Importtypen.SelectedValue Then Exit Sub

        _Importe.List_Filter_ID_Importtyp = _Combo_Importe_Importtypen.SelectedValue
        _Importe.RefreshData(False)

    End Sub

    ''' <summary>
    ''' Reads the geometry type from the selected item's Tag rather than from SelectedValue, and
    ''' writes it to the filter only when it differs.
    ''' </summary>
    Private Sub Handler_GeometrietypChanged()

        If _OrteUndGebiete Is Nothing Then Exit Sub
        If _OrteUndGebiete.List_Filter_ID_Geometrietyp = _Combo_Orte_Geometrietypen.SelectedItem.tag Then Exit Sub

        _OrteUndGebiete.List_Filter_ID_Geometrietyp = _Combo_Orte_Geometrietypen.SelectedItem.tag

    End Sub

    ''' <summary>
    ''' Applies a new place-list limit. Picking the help entry (Tag below 0) opens the Orte/Gebiete
    ''' help and reselects the item whose Tag equals the current _Max_Count_Orte, leaving the limit
    ''' as it was.
    ''' </summary>
    Private Sub Handler_MaxRecordsChanged_Orte()

        If _OrteUndGebiete Is Nothing Then Exit Sub

        Dim Item As ListViewItem = CType(_Combo_Orte_MaxOrte.SelectedItem, ListViewItem)
        If CInt(Item.Tag) < 0 Then
            _App.System.ShowHelp(clsEnums.eHelpContext.Tab_Orte_Gebiete, "")
            For Each Item In _Combo_Orte_MaxOrte.Items
                If CInt(Item.Tag) = _Max_Count_Orte Then
                    _Combo_Orte_MaxOrte.SelectedItem = Item
                    Exit Sub
                End If
            Next
        End If

        ' The comparison is done on strings. For example, Tag 1000 against a current 100 gives
        ' "1000" versus "100", so the limit is stored, passed to the module and the list reloaded.
        ' The wait cursor is shown only during that reload and is reset in every case.
        If Not Item.Tag.ToString = _Max_Count_Orte.ToString Then
            Me.UseWaitCursor = True
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            _Max_Count_Orte = CInt(Item.Tag)
            _OrteUndGebiete.MaxListCount = _Max_Count_Orte
            _OrteUndGebiete.RefreshList()
        End If
        Me.UseWaitCursor = False
        Me.Cursor = Windows.Forms.Cursors.Default

        RefreshStatusBar("")

    End Sub

    ''' <summary>
    ''' Applies a new master-data limit. This combo has no help entry, so there is no negative-Tag
    ''' branch. RefreshButtons runs even when the limit is unchanged.
    ''' </summary>
    Private Sub Handler_MaxRecordsChanged_Stammdaten()

        If _Stammdaten Is Nothing Then Exit Sub

        Dim Item As ListViewItem = CType(_Combo_Stammdaten_MaxList.SelectedItem, ListViewItem)

        If Not Item.Tag.ToString = _Max_Count_Stammdaten.ToString Then
            Me.UseWaitCursor = True
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            _Max_Count_Stammdaten = CInt(Item.Tag)
            _Stammdaten.MaxListCount = _Max_Count_Stammdaten
            _Stammdaten.RefreshGrid(True, True)
        End If

        RefreshButtons()
        Me.UseWaitCursor = False
        Me.Cursor = Windows.Forms.Cursors.Default

        RefreshStatusBar("")

    End Sub

    ''' <summary>
    ''' Same flow as the place handler, for the observation list. The help entry opens the
    ''' Profi_Liste help and restores the item matching _Max_Count_Liste, and a real change reloads
    ''' through RefreshList(True, 5, False).
    ''' </summary>
    Private Sub Handler_MaxRecordsChanged_Liste()

        If _Liste Is Nothing Then Exit Sub

        Dim Item As ListViewItem = CType(_Combo_Liste_MaxList.SelectedItem, ListViewItem)
        If CInt(Item.Tag) < 0 Then
            _App.System.ShowHelp(clsEnums.eHelpContext.Profi_Liste, "")
            For Each Item In _Combo_Liste_MaxList.Items
                If CInt(Item.Tag) = _Max_Count_Liste Then
                    _Combo_Liste_MaxList.SelectedItem = Item
                    Exit Sub
                End If
            Next
        End If

        If Not Item.Tag.ToString = _Max_Count_Liste.ToString Then
            Me.UseWaitCursor = True
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            _Max_Count_Liste = CInt(Item.Tag)
            _Liste.MaxListCount = _Max_Count_Liste
            _Liste.RefreshList(True, 5, False)
        End If
        Me.UseWaitCursor = False
        Me.Cursor = Windows.Forms.Cursors.Default

        RefreshStatusBar("")

    End Sub

#End Region

#Region "Chart Serie"

    ''' <summary>
    ''' Rebuilds the chart-series combo with one "Datenreihe n" entry per series of the Auswertungen
    ''' module; Tag holds the zero-based index n-1. The last series is selected, so CountSeries 3
    ''' gives Tags 0, 1 and 2 and sets _ChartSerie to 2.
    ''' </summary>
    Private Sub SetChartSeries()

        Dim Item As ListViewItem = Nothing
        Dim SelItem As ListViewItem = Nothing
        Dim IsAlleAufgenommen As Boolean = False

        If Not _Combo_Auswertungen_ChartSeries Is Nothing Then
            If Not _Auswertungen Is Nothing Then
                With _Combo_Auswertungen_ChartSeries
                    .Items.Clear()

                    Dim i As Integer
                    For i = 1 To _Auswertungen.CountSeries
                        Item = New ListViewItem("Datenreihe " & i)
                        Item.Tag = i - 1
                        .Items.Add(Item)
                        ' SelItem ends on the last added item; with CountSeries 0 it stays
                        ' Nothing, and _ChartSerie keeps its old value.
                        SelItem = Item
                    Next
                    .DisplayMember = "Text"
                    .ValueMember = "Tag"

                    ' _NoIsBusyInfo is True only while the selection is set programmatically, and
                    ' is cleared right after the assignment.
                    _NoIsBusyInfo = True
                    .SelectedItem = SelItem
                    _NoIsBusyInfo = False

                    If SelItem IsNot Nothing Then
                        _ChartSerie = CInt(SelItem.Tag)
                    End If
                End With

            Else
                ' Without an Auswertungen module the combo still gets a single series with index
                ' 0, so _ChartSerie always has a valid value.
                With _Combo_Auswertungen_ChartSeries
                    .Items.Clear()

                    Item = New ListViewItem("Datenreihe 1")
                    Item.Tag = 0
                    .Items.Add(Item)
                    SelItem = Item

                    .DisplayMember = "Text"
                    .ValueMember = "Tag"

                    _NoIsBusyInfo = True
                    .SelectedItem = SelItem
                    _NoIsBusyInfo = False

                    _ChartSerie = CInt(SelItem.Tag)
                End With

            End If

        End If

        ' Clears the flag on every path, including when the combo itself is Nothing.
        _NoIsBusyInfo = False

    End Sub

    ''' <summary>
    ''' Takes the zero-based series index from the selected item's Tag, then logs and refreshes the
    ''' buttons. It does nothing at all while no Auswertungen module exists.
    ''' </summary>
    Private Sub ChangeChartSerie()

        If _Auswertungen Is Nothing Then Exit Sub
        Dim SelItem As ListViewItem = CType(_Combo_Auswertungen_ChartSeries.SelectedItem, ListViewItem)
        If SelItem IsNot Nothing Then
            _ChartSerie = CInt(SelItem.Tag)

        End If
        _App?.AddApplicationLog(Me.cRegistryName, NameOf(ChangeChartSerie), "Do: RefreshButtons")
        RefreshButtons()

    End Sub

#End Region

End Class
