Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The observation modules: list, input and group view.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class ObservationTests
    ''' <summary>
    ''' Connection string of the database created for the current test. SetUp sets it before
    ''' anything else runs, and Sql opens a new connection with it for every statement.
    ''' </summary>
    Private _Con As String
    ''' <summary>
    ''' Main window under test. Each test assigns it through OpenMainWindow. The ?. in TearDown
    ''' keeps a test that fails before that point from raising a second error on Nothing.
    ''' </summary>
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        ' Every test gets a freshly created database, so rows and counts from one test cannot leak
        ' into another.
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_observation_test")
        ' Seeds two species, one in category 4 and one in category 3. The tests below insert
        ' ID_Art 1 and 2 and expect Myotis myotis and Parus major for them, so they rely on the
        ' IDs following this insertion order.
        Sql("INSERT INTO tblArten (ID_Kategorie, SystemCode, Art_Wissenschaftlich, Art_Deutsch) VALUES (4, 'M01', 'Myotis myotis', 'Großes Mausohr'), (3, 'V01', 'Parus major', 'Kohlmeise')")
        Sql("INSERT INTO tblBeobachter VALUES ('b1', 'Anna Muster')")
        ' The INI has to be written before OpenMainWindow is called, or the main window would not
        ' connect to this test database.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form?.Dispose()
    End Sub

    ''' <summary>
    ''' Each statement runs on its own connection and returns the first column of the first row.
    ''' Some callers pass several statements separated by semicolons in one call, and count results
    ''' are wrapped in CLng where a Long is compared.
    ''' </summary>
    Private Function Sql(Statement As String) As Object
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            Using cmd As New Npgsql.NpgsqlCommand(Statement, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Sub Click(Id As Integer)
        ' Looks up the ribbon item by its menu id and clicks it. First throws when no item has
        ' that id, so an unknown id fails the test at once. DoEvents lets the messages queued by
        ' the click run before the next assertion reads the form.
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Control(Of T As Control)(Name As String) As T
        ' Searches only below the module panel, so it finds controls of the module currently
        ' shown. First throws if no control of type T has that name.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of T)().First(Function(c) c.Name = Name)
    End Function

    ''' <summary>
    ''' Builds an answer for a modal dialog. It clicks the button whose DialogResult matches, or
    ''' whose text without the &amp; mnemonic equals the result's name, for example "&amp;Yes"
    ''' becoming "Yes". If there is no such button, it sets the form's DialogResult directly, which
    ''' closes the dialog.
    ''' </summary>
    Private Shared Function Answer(Result As DialogResult) As Action(Of Form)
        Return Sub(f)
                   Dim Button = DialogAnswers.AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = Result OrElse b.Text.Replace("&", "") = Result.ToString())
                   If Button IsNot Nothing Then Button.PerformClick() Else f.DialogResult = Result
               End Sub
    End Function

    ''' <summary>A new Säugetiere observation of Myotis myotis entered in the input and stored.</summary>
    Private Sub EnterObservation(Bemerkung As String)
        ' The category buttons are searched on the whole form rather than the module panel, unlike
        ' the controls found by Control.
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Application.DoEvents()
        ' Index 0 is the first species offered for category 4; the summary of this helper relies
        ' on that being Myotis myotis.
        Control(Of ComboBox)("cboArt").SelectedIndex = 0
        Control(Of TextBox)("txtBemerkung").Text = Bemerkung
        Click(Menu.Eingabe_Speichern)
    End Sub

    <Test>
    Public Sub ObservationStoredInTheInput_IsFoundInTheList()
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        EnterObservation("am Teich")
        ' "1 von 1" shows that the stored observation is the only one the input navigates over.
        Assert.That(Control(Of Label)("lblBeobachtung").Text, Does.StartWith("Beobachtung 1 von 1"))

        Click(Menu.Menu_Liste)
        Dim grid = Control(Of DataGridView)("gridBeobachtungen")
        Assert.That(grid.Rows.Count, [Is].EqualTo(1))
        Assert.That(grid.Rows(0).Cells("Art").Value, [Is].EqualTo("Myotis myotis"))
        Assert.That(grid.Rows(0).Cells("Bemerkung").Value, [Is].EqualTo("am Teich"))
        ' The input sets no find spot here, so exactly one stored row must have both X and Y NULL.
        Assert.That(Sql("SELECT COUNT(*) FROM tblDaten WHERE X IS NULL AND Y IS NULL"), [Is].EqualTo(1), "an observation without a find spot has no coordinates")
    End Sub

    <Test>
    Public Sub MissingSpeciesAndWriteProtection_StoreNothing()
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        ' DialogAnswers answers each dialog with OK and records its text in Texts. Exactly one
        ' message must appear: the refusal to save without a species.
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
            Click(Menu.Eingabe_Speichern)
            Assert.That(answers.Texts, Has.Count.EqualTo(1), String.Join(" // ", answers.Texts))
        End Using
        ' With write protection on, the species box is disabled and a second save attempt again
        ' produces exactly one message.
        Click(Menu.Eingabe_Schreibschutz)
        Assert.That(Control(Of ComboBox)("cboArt").Enabled, [Is].False)
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Click(Menu.Eingabe_Speichern)
            Assert.That(answers.Texts, Has.Count.EqualTo(1), String.Join(" // ", answers.Texts))
        End Using
        ' Neither refused save may have written a row.
        Assert.That(CLng(Sql("SELECT COUNT(*) FROM tblDaten")), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub NewObservationOfTheCategoryShown_StoresNoSpeciesNorDateNorCountItWasNotGiven()
        ' d0 carries a date and a count of 7; d1 carries neither. Navigating to the first and then
        ' the next record opens d0 and then d1.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Datum) VALUES ('d0', 4, 1, 7, '2024-05-01')")
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Bemerkung) VALUES ('d1', 4, 1, 'ohne Datum')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        Click(Menu.Navigation_Erste)
        Click(Menu.Navigation_Naechste)
        Dim Anzahl As NumericUpDown = Control(Of NumericUpDown)("numAnzahl")
        ' Focusing the count and then leaving it is what makes the NumericUpDown commit its text.
        ' The field must stay empty instead of keeping the 7 shown for d0.
        Anzahl.Focus()
        Control(Of TextBox)("txtBemerkung").Focus()
        Application.DoEvents()
        Assert.That(Anzahl.Text, [Is].Empty, "the count of the observation before")
        Click(Menu.Eingabe_Speichern)
        ' COALESCE turns NULL into '-', so "-/-" means saving d1 wrote neither a date nor a count.
        Assert.That(Sql("SELECT COALESCE(Datum::text, '-') || '/' || COALESCE(Anzahl::text, '-') FROM tblDaten WHERE GUID_Daten = 'd1'"), [Is].EqualTo("-/-"))
        ' A count the user deletes stays empty when the field is left.
        Click(Menu.Navigation_Erste)
        Anzahl.Focus()
        ' Clears the count of d0 before leaving the field; the save must then store NULL instead
        ' of restoring 7.
        Anzahl.Text = ""
        Control(Of TextBox)("txtBemerkung").Focus()
        Application.DoEvents()
        Click(Menu.Eingabe_Speichern)
        Assert.That(Sql("SELECT COALESCE(Anzahl::text, '-') FROM tblDaten WHERE GUID_Daten = 'd0'"), [Is].EqualTo("-"))
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            ' Starts a new observation without a species; the save is refused with one message.
            DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
            Application.DoEvents()
            Click(Menu.Eingabe_Speichern)
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "the species is required")
        End Using
        ' Only d0 and d1 remain, so the refused save added no row.
        Assert.That(CLng(Sql("SELECT COUNT(*) FROM tblDaten")), [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub Delete_MovesTheObservationToTheRecycleBin()
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        EnterObservation("erste")
        EnterObservation("zweite")
        ' Answers the delete confirmation with Yes.
        Using New DialogAnswers(Answer(DialogResult.Yes))
            Click(Menu.Eingabe_Loeschen)
        End Using
        ' Deleting sets Flag_Deleted instead of removing the row. The row flagged is the second
        ' one, the observation shown after it was saved.
        Assert.That(Sql("SELECT Bemerkung FROM tblDaten WHERE Flag_Deleted"), [Is].EqualTo("zweite"))
        ' The navigation count now leaves out the flagged observation.
        Assert.That(Control(Of Label)("lblBeobachtung").Text, Does.StartWith("Beobachtung 1 von 1"))
        Click(Menu.Navigation_Letzte)
        Assert.That(Control(Of TextBox)("txtBemerkung").Text, [Is].EqualTo("erste"))
    End Sub

    <Test>
    Public Sub ListWithTheUsersRestriction_ShowsOnlyItsRowsAndOpensOneInTheInput()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Datum, Anzahl, Bemerkung) VALUES ('d1', 4, 1, '2024-05-01', 1, 'einzeln'), ('d2', 4, 1, '2024-05-02', 7, 'Kolonie')")
        ' current_user is the PostgreSQL role of the connection, so this user row applies to the
        ' program's own login. Its UserSQL condition restricts the list, and the list announces
        ' that with a "Filter aktiv" message.
        Sql("INSERT INTO tblBenutzer (Login, Benutzergruppe, UserSQL) VALUES (current_user, 3, 'tblDaten.Anzahl > 1')")
        _Form = OpenMainWindow()
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Click(Menu.Menu_Liste)
            Assert.That(answers.Texts, Has.Some.Contains("Filter aktiv"))
        End Using
        Dim grid = Control(Of DataGridView)("gridBeobachtungen")
        ' Of the counts 1 and 7, only the 7 passes Anzahl > 1, so only the row with note "Kolonie"
        ' is listed.
        Assert.That(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Bemerkung").Value), [Is].EqualTo({"Kolonie"}))

        grid.CurrentCell = grid.Rows(0).Cells("Art")
        ' OnCellDoubleClick is protected, so reflection raises the double click on column 1, row
        ' 0. That opens the row in the input.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {New DataGridViewCellEventArgs(1, 0)})
        Application.DoEvents()
        Assert.That(Control(Of TextBox)("txtBemerkung").Text, [Is].EqualTo("Kolonie"))
    End Sub

    <Test>
    Public Sub EmptyFilterResult_SaysSoAndListsNothing()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl) VALUES ('d1', 4, 1, 1)")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Liste)
        Dim liste = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlListe)().Single()
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            ' Filters on system code V01, the category 3 species, while the only observation is of
            ' the other species. The empty result is reported in exactly one message.
            liste.SetFilter(NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtungenList.eFilterModus.ArtenSQL, "V01")
            Assert.That(answers.Texts, Has.Count.EqualTo(1), String.Join(" // ", answers.Texts))
        End Using
        Assert.That(Control(Of DataGridView)("gridBeobachtungen").Rows.Count, [Is].EqualTo(0))
        ' TrefferText reports hits out of the total, here 0 of the 1 stored observation.
        Assert.That(liste.TrefferText, Does.StartWith("0 von 1"))
    End Sub

    <Test>
    Public Sub GroupView_ShowsTheObservationsOfTheGroup()
        ' d1 and d2 share group g1; d3 is in g2 and must not appear in the grid.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, GUID_Group) VALUES ('d1', 4, 1, 1, 'g1'), ('d2', 3, 2, 2, 'g1'), ('d3', 4, 1, 3, 'g2')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Gruppe)
        Dim grid = Control(Of DataGridView)("gridGruppe")
        Assert.That(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Art").Value), [Is].EquivalentTo({"Myotis myotis", "Parus major"}))

        ' Ctrl+4 in the group view starts a Säugetiere observation of this group.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Keys.D4 Or Keys.Control)})
        Application.DoEvents()
        Control(Of ComboBox)("cboArt").SelectedIndex = 0
        Click(Menu.Eingabe_Speichern)
        ' The two existing g1 rows plus the newly stored one make 3.
        Assert.That(CLng(Sql("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = 'g1'")), [Is].EqualTo(3))
    End Sub
    <Test>
    Public Sub SwitchedFieldAndKeptValue_AreStoredAndTakenOver()
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        ' Two ribbon items carry the caption "Bestimmer". The one with an id below Erhalten_Erstes
        ' switches the field's visibility; the one above it is among the kept-values entries. The
        ' id comparison tells them apart.
        Dim Bestimmer As Integer = _Form.RibbonControl.Items.First(Function(i) i.Caption = "Bestimmer" AndAlso i.Id < Menu.Erhalten_Erstes).Id
        Assert.That(Control(Of TextBox)("txtBestimmer").Visible, [Is].False)
        Click(Bestimmer)
        Assert.That(Control(Of TextBox)("txtBestimmer").Visible, [Is].True)
        ' Ticks Bestimmer as a value to carry into the next new observation.
        Click(_Form.RibbonControl.Items.First(Function(i) i.Caption = "Bestimmer" AndAlso i.Id > Menu.Erhalten_Erstes).Id)

        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Control(Of ComboBox)("cboArt").SelectedIndex = 0
        Control(Of TextBox)("txtBestimmer").Text = "B. Kundig"
        Click(Menu.Eingabe_Speichern)
        ' The switched-in field is stored as a Feld/Wert row in tblDatenDetails, not as a column
        ' of tblDaten.
        Assert.That(Sql("SELECT Wert FROM tblDatenDetails WHERE Feld = 'Bestimmer'"), [Is].EqualTo("B. Kundig"))

        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        ' The kept field brings its value into the new observation, while the species is not kept,
        ' so no species is selected (-1).
        Assert.That(Control(Of TextBox)("txtBestimmer").Text, [Is].EqualTo("B. Kundig"))
        Assert.That(Control(Of ComboBox)("cboArt").SelectedIndex, [Is].EqualTo(-1))

        ' "Daten der aktuellen Beobachtung verwenden" ticks the fields it keeps; one click on an entry stops keeping its field.
        Control(Of NumericUpDown)("numAnzahl").Value = 5
        Click(Menu.Erhalten_Alle)
        ' Entries are the items with ids from Erhalten_Erstes up to, but not including,
        ' Erhalten_Alle; after Erhalten_Alle every one of them must be pressed.
        Dim Entries = _Form.RibbonControl.Items.OfType(Of DevExpress.XtraBars.BarBaseButtonItem)().Where(Function(i) i.Id >= Menu.Erhalten_Erstes AndAlso i.Id < Menu.Erhalten_Alle).ToList()
        Assert.That(Entries.All(Function(i) i.Down))
        ' One click unticks Anzahl, so the next new observation shows "1" instead of the 5 set
        ' above.
        Click(Entries.First(Function(i) i.Caption = "Anzahl").Id)
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Assert.That(Control(Of NumericUpDown)("numAnzahl").Text, [Is].EqualTo("1"))
    End Sub
    <Test>
    Public Sub InputKeys_PageDownGoesToTheNextAndCtrlDigitStartsANewObservationOfTheCategory()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Bemerkung) VALUES ('d1', 4, 1, 1, 'erste'), ('d2', 3, 2, 2, 'zweite')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        Click(Menu.Navigation_Erste)
        ' Press raises OnKeyDown on the form through reflection, then pumps messages so the module
        ' reacts before the next assertion.
        Dim Press = Sub(Key As Keys)
                        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Key)})
                        Application.DoEvents()
                    End Sub
        ' PageDown moves from d1 to d2.
        Press(Keys.PageDown)
        Assert.That(Control(Of TextBox)("txtBemerkung").Text, [Is].EqualTo("zweite"))
        ' Ctrl+3 starts a new observation of category 3, which the category box shows as "Vögel".
        Press(Keys.D3 Or Keys.Control)
        Assert.That(Control(Of Label)("lblBeobachtung").Text, [Is].EqualTo("Neue Beobachtung"))
        Assert.That(Control(Of ComboBox)("cboKategorie").Text, [Is].EqualTo("Vögel"))
    End Sub
    <Test>
    Public Sub IdSearch_OpensTheObservationOrSaysThatNoneWasFound()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Bemerkung) VALUES ('d1', 4, 1, 1, 'erste'), ('d2', 3, 2, 2, 'zweite')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        Dim SearchBox = DirectCast(_Form.RibbonControl.Items.First(Function(i) i.Name = "Eingabe_SearchBox"), DevExpress.XtraBars.BarEditItem)
        ' Setting EditValue starts the search; "1" opens d1, the first inserted row.
        SearchBox.EditValue = "1"
        Application.DoEvents()
        Assert.That(Control(Of TextBox)("txtBemerkung").Text, [Is].EqualTo("erste"))
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            ' 99 matches no observation. One message says so, and the observation shown stays the
            ' same.
            SearchBox.EditValue = "99"
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "the note that nothing was found")
        End Using
        Assert.That(Control(Of TextBox)("txtBemerkung").Text, [Is].EqualTo("erste"))
    End Sub
    <Test>
    Public Sub Export_WritesTheFilteredObservationsToTheFile()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Bemerkung) VALUES ('d1', 4, 1, 1, 'erste'), ('d2', 3, 2, 2, 'zweite')")
        Sql("INSERT INTO tblBenutzer (Login, Benutzergruppe) VALUES (current_user, 1)")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Liste)
        Dim Liste = Control(Of DataGridView)("gridBeobachtungen")
        Liste.ClearSelection()
        ' Exactly the first row is selected, so the export below with optAuswahl covers only that
        ' row.
        Liste.Rows(0).Selected = True
        ' The dialogs are answered in order: the export choice, the target file, then the final
        ' OK.
        Using New DialogAnswers(Choose("optAuswahl"), DialogAnswers.SaveAs(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")), DialogAnswers.Click("OK"))
            _Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.MBCS)
        End Using
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "mbcs_export_test.csv")
        ' With bSoftwareTest and a fixed file name, this export is called with no dialog answers
        ' registered, and it returns True.
        Assert.That(_Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.CSV_OBS, bSoftwareTest:=True, sTestFileName:=FileName), [Is].True)
        Dim Lines As String() = IO.File.ReadAllLines(FileName)
        Assert.That(Lines(0), Does.StartWith("ID_Daten;GUID_Daten;Art"))
        ' The third column, quoted, must list both species; the single-row selection from the
        ' export above must not carry over.
        Assert.That(Lines.Skip(1).Select(Function(l) l.Split(";"c)(2)), [Is].EqualTo({"""Myotis myotis""", """Parus major"""}), "none left from the export of the row before")
    End Sub
    <Test>
    Public Sub ImportList_OpensTheObservationsOfAnImport()
        ' One import record, linked only to d1; d2 was entered by hand and has no import.
        Sql("INSERT INTO tblImporte (GUID_Import, FileName, ID_Importtyp, DateImport) VALUES ('0b0f7d9e-6a7c-4c8e-9e21-1d2f3a4b5c6d', 'fledermaus.xlsx', 3, '2024-05-03')")
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Bemerkung, GUID_Import) VALUES ('d1', 4, 1, 1, 'importiert', '0b0f7d9e-6a7c-4c8e-9e21-1d2f3a4b5c6d'), ('d2', 3, 2, 2, 'eingegeben', NULL)")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Importe)
        Dim ImportGrid = Control(Of DataGridView)("gridListe")
        Assert.That(ImportGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Datei").Value), [Is].EqualTo({"fledermaus.xlsx"}))
        ImportGrid.Rows(0).Selected = True
        ' The first context-menu item opens the observations of the selected import, which is only
        ' the one noted "importiert".
        ImportGrid.ContextMenuStrip.Items(0).PerformClick()
        Application.DoEvents()
        Dim Liste = Control(Of DataGridView)("gridBeobachtungen")
        Assert.That(Liste.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Bemerkung").Value), [Is].EqualTo({"importiert"}))
    End Sub
    <Test>
    Public Sub Analysis_CountsBySpeciesAndListsTheObservationsOfACount()
        ' Myotis myotis has two observations with counts 1 and 3, and Parus major has one.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, Datum) VALUES ('11111111-1111-1111-1111-111111111111', 4, 1, 1, '2023-05-01'), " &
            "('22222222-2222-2222-2222-222222222222', 4, 1, 3, '2024-05-01'), ('33333333-3333-3333-3333-333333333333', 3, 2, 2, '2024-06-01')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_KATIS)
        Dim Counts = Control(Of DataGridView)("gridAuswertung")
        ' The Anzahl column counts observations (2 and 1), not the sum of their counts (which
        ' would be 4 for Myotis myotis).
        Assert.That(Counts.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Art").Value & "=" & r.Cells("Anzahl").Value), [Is].EqualTo({"Myotis myotis=2", "Parus major=1"}))

        ' Double-clicking the first count row lists the 2 observations behind it.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Counts, {New DataGridViewCellEventArgs(0, 0)})
        Application.DoEvents()
        Assert.That(Control(Of DataGridView)("gridBeobachtungen").Rows.Count, [Is].EqualTo(2))
    End Sub
    <Test>
    Public Sub LabelsChosenInTheList_AppearInTheLabelModule()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl) VALUES ('11111111-1111-1111-1111-111111111111', 4, 1, 1), ('22222222-2222-2222-2222-222222222222', 3, 2, 2)")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Liste)
        Dim Liste = Control(Of DataGridView)("gridBeobachtungen")
        Liste.ClearSelection()
        ' Selects the second row, Parus major. The context-menu item whose text contains
        ' "Etikettendruck" hands this selection to the label module.
        Liste.Rows(1).Selected = True
        Liste.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text.Contains("Etikettendruck")).PerformClick()
        Application.DoEvents()
        Assert.That(Control(Of DataGridView)("gridEtiketten").Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Art").Value), [Is].EqualTo({"Parus major"}))
    End Sub
    <Test>
    Public Sub Zusatzfelder_ShowFurtherFieldsPlacesCorrectionsAndFilesBesideTheInput()
        ' Teich is a child of Stadtpark through GUID_Parent; both statements run in one command.
        Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES ('p', 'Stadtpark'); INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, GUID_Parent) VALUES ('c', 'Teich', 'p')")
        ' Observation d lies at Teich and has one detail field and one correction of its species.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, GUID_Ort) VALUES ('d', 4, 1, 'c'); INSERT INTO tblDatenDetails VALUES ('d', 'Fundumstände', 'Totfund'); " &
            "INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Daten, Feld, Wert_Alt, Wert_Neu) VALUES ('k', 'd', 'Art', 'Myotis spec.', 'Myotis myotis')")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Eingabe)
        Click(Menu.Navigation_Erste)
        Click(Menu.Eingabe_Zusatzfelder)
        Dim Views As String() = {"Zusatzfelder", "Geographische Elemente", "Korrekturliste", "Bilder und Dokumente"}
        For Each View As String In Views
            ' Each view is switched on by its ribbon item in the Zusatzfelder id range. The tabs
            ' must appear in the same order as Views.
            Click(_Form.RibbonControl.Items.First(Function(i) i.Caption = View AndAlso i.Id >= Menu.Zusatzfelder_Erstes AndAlso i.Id <= Menu.Zusatzfelder_Letztes).Id)
        Next
        Assert.That(Control(Of TabControl)("tabZusatzfelder").TabPages.Cast(Of TabPage)().Select(Function(p) p.Text), [Is].EqualTo(Views))
        Assert.That(Control(Of DataGridView)("gridZusatzfelder").Rows(0).Cells("Wert").Value, [Is].EqualTo("Totfund"))
        Dim Places = Control(Of ListBox)("lstGeographischeElemente")
        ' The place list shows the chain from the parent Stadtpark down to Teich.
        Assert.That(Places.Items.Cast(Of Object)().Select(Function(o) Places.GetItemText(o)), [Is].EqualTo({"Stadtpark", "Teich"}))
        Dim Corrections = DialogAnswers.AllControls(Control(Of TabControl)("tabZusatzfelder")).OfType(Of KorrekturElemente_List)().Single()
        Assert.That(DialogAnswers.AllControls(Corrections).OfType(Of DataGridView)().Single().Rows(0).Cells("Neuer Wert").Value, [Is].EqualTo("Myotis myotis"))

        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), "Foto.txt")
        IO.File.WriteAllText(File, "Bild")
        ' Index 3 is "Bilder und Dokumente", following the order of Views.
        Control(Of TabControl)("tabZusatzfelder").SelectedIndex = 3
        ' The SaveAs answer hands the path of the temporary file to the file dialog opened by
        ' cmdHinzufügen.
        Using New DialogAnswers(DialogAnswers.SaveAs(File))
            Control(Of Button)("cmdHinzufügen").PerformClick()
        End Using
        Click(Menu.Eingabe_Speichern)
        ' The stored file is linked to observation d through tblFilesMapping.GUID_Parent.
        Assert.That(Sql("SELECT f.FileName FROM tblFiles f JOIN tblFilesMapping m ON m.GUID_File = f.GUID_File WHERE m.GUID_Parent = 'd'"), [Is].EqualTo("Foto.txt"))
        Assert.That(Sql("SELECT Wert FROM tblDatenDetails WHERE GUID_Daten = 'd' AND Feld = 'Fundumstände'"), [Is].EqualTo("Totfund"), "kept when the observation is stored")
    End Sub

    <Test>
    Public Sub BackgroundExport_IsQueued_AndTheQueueWritesTheWorkbook()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl, X, Y) VALUES ('d1', 4, 1, 3, 12.33, 51.34)")
        Sql("INSERT INTO tblBenutzer (Login, Benutzergruppe) VALUES (current_user, 1)")
        _Form = OpenMainWindow()
        Click(Menu.Menu_Liste)
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using New DialogAnswers(Sub(f)
                                    ' The first answer ticks background processing in the export
                                    ' dialog and then confirms it.
                                    DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = "chkHintergrund"), CheckBox).Checked = True
                                    DialogAnswers.Click("OK")(f)
                                End Sub, DialogAnswers.SaveAs(FileName), DialogAnswers.Click("OK"))
            ' ExportData returns False because the export is only queued as a worker item.
            Assert.That(_Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.Excel), [Is].False, "queued, not written")
        End Using
        Assert.That(Sql("SELECT Status FROM tblWorkerItems"), [Is].EqualTo("Offen"))
        ' RunPending processes the queued items and returns how many it ran, here the 1 queued
        ' above.
        Assert.That(NORNERIO.MultiBaseCS.BaseClasses.clsWorkerItem.RunPending(_Form.Application), [Is].EqualTo(1))
        Assert.That(Sql("SELECT Status FROM tblWorkerItems"), [Is].EqualTo("Erledigt"))
        ' Backslashes in the stored path are turned into slashes before MiniExcel reads the file.
        ' True reads the first row as headers, so the cells can be looked up by the column name
        ' "Art".
        Dim Written = MiniExcelLibs.MiniExcel.Query(Sql("SELECT FileName FROM tblWorkerItems").ToString().Replace("\", "/"), True).Cast(Of IDictionary(Of String, Object))().Single()
        Assert.That(Written("Art"), [Is].EqualTo("Myotis myotis"))
    End Sub

    <Test>
    Public Sub TemplateFilledIn_IsImportedAndFoundInTheList_ABadRowIsReported()
        _Form = OpenMainWindow()
        Click(Menu.Menu_Importe)
        Dim Template As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Using New DialogAnswers(DialogAnswers.SaveAs(Template))
            Control(Of Button)("cmdImportvorlageBeobachtungen").PerformClick()
        End Using
        ' A folder the system does not let the user write to: the program says so.
        Using answers As New DialogAnswers(DialogAnswers.SaveAs("/proc/version"), DialogAnswers.Click("OK"))
            Control(Of Button)("cmdImportvorlageBeobachtungen").PerformClick()
            ' The last message names the program, telling the user that the file could not be
            ' written.
            Assert.That(answers.Texts.Last(), Does.Contain("MultiBaseCS"))
        End Using
        ' Without the header flag, the first row read holds the column names of the template as
        ' its values.
        Dim Columns As List(Of String) = MiniExcelLibs.MiniExcel.Query(Template).Cast(Of IDictionary(Of String, Object))().First().Values.Select(Function(v) v.ToString()).ToList()
        Assert.That(Columns, Does.Contain("Art").And.Contain("Datum").And.Contain("X"))
        Dim Filled As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Dim Rows As New DataTable
        For Each Column As String In Columns
            Rows.Columns.Add(Column)
        Next
        Dim Values As New Dictionary(Of String, String) From {{"Art", "Myotis myotis"}, {"Datum", "03.05.2024"}, {"Beobachter", "Anna Muster"}, {"Anzahl", "12"}}
        ' The good row fills the known columns by name and leaves every other column blank.
        Rows.Rows.Add(Columns.Select(Function(c) CObj(If(Values.ContainsKey(c), Values(c), ""))).ToArray())
        ' The second row gives only a species the database does not hold, so the import must
        ' reject it.
        Rows.Rows.Add(Columns.Select(Function(c) CObj(If(c = "Art", "Myotis unbekannt", ""))).ToArray())
        MiniExcelLibs.MiniExcel.SaveAs(Filled, Rows)
        ' The three answers cover the file dialog, the note about the rejected row and the result
        ' message.
        Using answers As New DialogAnswers(DialogAnswers.SaveAs(Filled), DialogAnswers.Click("OK"), DialogAnswers.Click("OK"))
            Control(Of Button)("cmdDateiimportieren").PerformClick()
            Assert.That(answers.Texts, Has.Count.EqualTo(3), "the file, the row not taken, the result")
        End Using
        Dim ImportGrid = Control(Of DataGridView)("gridListe")
        ImportGrid.Rows(0).Selected = True
        ImportGrid.ContextMenuStrip.Items(0).PerformClick()
        Application.DoEvents()
        Dim Liste = Control(Of DataGridView)("gridBeobachtungen")
        ' Only the good row was imported, with its count and observer.
        Assert.That(Liste.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Anzahl").Value.ToString() & " " & r.Cells("Beobachter").Value.ToString()), [Is].EqualTo({"12 Anna Muster"}))
    End Sub

    <Test>
    Public Sub PortalAndAccessImports_FailAndSayWhy()
        _Form = OpenMainWindow()
        ' The portal import cannot reach its service, so StartImport reports Failed with one error
        ' saying so.
        Dim Import As New NORNERIO.MultiBaseCS.Interfaces.clsImport(_Form.Application) With {.Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_REST_Ornitho}
        Assert.That(Import.StartImport(), [Is].EqualTo(NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Failed))
        Assert.That(Import.ImportErrors.Single(), Does.Contain("nicht erreichbar"))

        Dim Access As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb")
        ' A .mdb file containing text; the MultiBaseCS import refuses Access databases with a
        ' single error.
        IO.File.WriteAllText(Access, "Art;Datum")
        Import = New NORNERIO.MultiBaseCS.Interfaces.clsImport(_Form.Application) With {.Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_MBCS_MultiBaseCS, .FileName = Access}
        Assert.That(Import.StartImport(), [Is].EqualTo(NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Failed))
        Assert.That(Import.ImportErrors.Single(), Does.Contain("Access-Datenbanken"))
        ' Neither failed import left a record in tblImporte.
        Assert.That(CLng(Sql("SELECT COUNT(*) FROM tblImporte")), [Is].EqualTo(0))
    End Sub

    ''' <summary>An answer that chooses the observations to export (optFilter, optAuswahl, optAlle) and confirms.</summary>
    Private Shared Function Choose(Source As String) As Action(Of Form)
        Return Sub(f)
                   ' Ticks the named radio button before confirming the dialog with OK.
                   DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = Source), RadioButton).Checked = True
                   DialogAnswers.Click("OK")(f)
               End Sub
    End Function

    <Test>
    Public Sub Export_AnEmptyChoiceWritesNothing_AllKeepsTheUsersRestriction_AndAForeignLayoutIsRefused()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Anzahl) VALUES ('d1', 4, 1, 1), ('d2', 4, 1, 7)")
        ' The user is restricted to Anzahl > 1, so of the counts 1 and 7 only d2 qualifies.
        Sql("INSERT INTO tblBenutzer (Login, Benutzergruppe, UserSQL) VALUES (current_user, 2, 'tblDaten.Anzahl > 1')")
        _Form = OpenMainWindow()
        ' Dismisses the message announcing the active filter.
        Using New DialogAnswers(DialogAnswers.Click("OK"))
            Click(Menu.Menu_Liste)
        End Using
        Control(Of DataGridView)("gridBeobachtungen").ClearSelection()
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Using answers As New DialogAnswers(Choose("optAuswahl"), DialogAnswers.SaveAs(FileName), DialogAnswers.Click("OK"))
            ' Choosing the selection while no row is selected returns False, and no file is
            ' written.
            Assert.That(_Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.CSV_OBS), [Is].False)
        End Using
        Assert.That(IO.File.Exists(FileName), [Is].False, "no row chosen, nothing written")

        Using New DialogAnswers(Choose("optAlle"), DialogAnswers.SaveAs(FileName), DialogAnswers.Click("OK"))
            _Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.CSV_OBS)
        End Using
        ' optAlle still applies the user's restriction, so the second column, with its quotes
        ' trimmed, holds only d2.
        Assert.That(IO.File.ReadAllLines(FileName).Skip(1).Select(Function(l) l.Split(";"c)(1).Trim(""""c)), [Is].EqualTo({"d2"}))

        ' Deletes the file so the existence check below reflects only the next export.
        IO.File.Delete(FileName)
        Using New DialogAnswers(Choose("optAlle"), DialogAnswers.SaveAs(FileName), DialogAnswers.Click("OK"))
            _Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.LinearProj_Oekokartierung)
        End Using
        Assert.That(IO.File.Exists(FileName), [Is].False, "a layout these sources do not hold is not written")
    End Sub
End Class
