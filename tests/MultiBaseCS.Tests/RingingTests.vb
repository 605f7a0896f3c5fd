Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>Ringing (BatBase, BirdBase, ring stock), movement data, letters and corrections.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class RingingTests
    ''' <summary>
    ''' Connection string of the database rebuilt for each test; Sql opens its own connections with
    ''' it, and SetUp writes it into the INI file before the main window is opened.
    ''' </summary>
    Private _Con As String
    ''' <summary>
    ''' The main window is opened anew in every SetUp, and every control lookup below searches its
    ''' PanelControlModule.
    ''' </summary>
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        ' Drops and recreates the database, then runs the schema scripts in file-name order.
        ' Because the name is fixed, the tests of this fixture cannot share the server at the same
        ' time, which NonParallelizable keeps.
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_ringing_test")
        ' Later tests insert rows with ID_Art 1 under category 3 and ID_Art 2 under category 4,
        ' matching these two species in this order. The ring-stock test expects the one observer
        ' as the ringer.
        Sql("INSERT INTO tblArten (ID_Kategorie, Art_Wissenschaftlich) VALUES (3, 'Ciconia ciconia'), (4, 'Myotis myotis'); INSERT INTO tblBeobachter VALUES ('b1', 'Anna Muster')")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        ' No answers are queued here, so each modal dialog shown at start is closed, and its texts
        ' land in StartMessages.
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' Only the window is disposed; the database remains until the next SetUp drops it.
        _Form.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing for statements that return no rows.
    ''' Several statements separated by semicolons run as one command, as in SetUp.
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
        ' First throws if no ribbon item has this menu constant as its Id. DoEvents lets the
        ' resulting module load before the caller goes on.
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub Press(Key As Keys)
        ' OnKeyDown is protected, so it is invoked by reflection on the window itself; this
        ' reaches the window's key handling without depending on keyboard focus.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Key)})
        Application.DoEvents()
    End Sub

    Private Function Control(Of T As Control)(Name As String) As T
        ' Searches every nested control depth-first and skips invisible ones, so a hidden control
        ' with the same name is passed over. First throws when none matches.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of T)().First(Function(c) c.Name = Name AndAlso c.Visible)
    End Function

    <Test>
    Public Sub BirdBase_RingingIsStoredAndFoundByItsRing_AndARecoveryIsAddedToIt()
        Click(Menu.Menu_BirdBase_Table)
        ' F3 prepares a record that is filled and saved; F4 then switches to a new recovery, as
        ' the label assertion checks, and that is saved too.
        Press(Keys.F3)
        Control(Of TextBox)("txtRingnummer").Text = "DEH 4711"
        Control(Of ComboBox)("cboArt").SelectedIndex = 0
        Control(Of Button)("cmdSpeichern").PerformClick()
        Press(Keys.F4)
        Assert.That(Control(Of Label)("lblFundart").Text, [Is].EqualTo("Neuer Wiederfund"))
        Control(Of Button)("cmdSpeichern").PerformClick()

        Dim BirdBase = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlBirdBase)().Single()
        ' With the ring number cleared, SearchItem has to locate the ring itself rather than find
        ' it already shown.
        BirdBase.Ringnummer = ""
        Assert.That(BirdBase.SearchItem("DEH 4711"), [Is].True)
        ' Both saved records are listed under the ring in order: the ringing, then the recovery.
        Assert.That(Control(Of DataGridView)("gridBeringung").Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Fundart").Value), [Is].EqualTo({"Beringung", "Wiederfund"}))
        Assert.That(BirdBase.SearchItem("DEH 0000"), [Is].False)
    End Sub

    <Test>
    Public Sub BatBase_RecoveryOfARingNeverRinged_IsRefused()
        Click(Menu.Menu_BatBase_Table)
        Dim BatBase = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlBatBase)().Single()
        ' The single queued OK answers the message; the count proves exactly one dialog appeared.
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Assert.That(BatBase.Wiederfund_Add("FMB 1", 0, 0), [Is].False)
            Assert.That(answers.Texts, Has.Count.EqualTo(1))
        End Using
        ' After the refusal the form still stands on a new ringing.
        Assert.That(Control(Of Label)("lblFundart").Text, [Is].EqualTo("Neue Beringung"))
    End Sub

    <Test>
    Public Sub BatBase_ObservationWithoutRingOpenedFromTheList_ListsTheRingings()
        ' Two category-4 rows of species 2: one ringed with FMB 1 and one without a ring.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Ringnummer, Fundart, ID_AddIn) VALUES ('11111111-1111-1111-1111-111111111111', 4, 2, 'FMB 1', 1, 3), ('22222222-2222-2222-2222-222222222222', 4, 2, NULL, 1, 3)")
        Click(Menu.Menu_Liste)
        Dim Liste = Control(Of DataGridView)("gridBeobachtungen")
        Dim Row As DataGridViewRow = Liste.Rows.Cast(Of DataGridViewRow)().Single(Function(r) r.Cells("GUID_Daten").Value.ToString() = "22222222-2222-2222-2222-222222222222")
        Liste.CurrentCell = Row.Cells("Art")
        ' OnCellDoubleClick is protected; calling it with the current cell set opens the row as a
        ' real double click would.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Liste, {New DataGridViewCellEventArgs(Row.Cells("Art").ColumnIndex, Row.Index)})
        Application.DoEvents()
        Assert.That(DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlBatBase)().Single().Ringnummer, [Is].Empty)
        Assert.That(Control(Of DataGridView)("gridBeringung").Rows.Count, [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub RingStock_RingsMadeAndIssued_AreListedWithTheirRinger()
        ' Builds the answer for the ring dialog: series DEH from 1, to 3 when making rings and to
        ' 2 when issuing them. DEH1 and DEH2 therefore get a ringer, while DEH3 stays without one.
        Dim Answer = Function(WithRinger As Boolean) As Action(Of Form)
                         Return Sub(f)
                                    DialogAnswers.AllControls(f).First(Function(c) c.Name = "txtSerie").Text = "DEH"
                                    DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = "numVon"), NumericUpDown).Value = 1
                                    DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = "numBis"), NumericUpDown).Value = If(WithRinger, 2, 3)
                                    DialogAnswers.Click("OK")(f)
                                End Sub
                     End Function
        Click(Menu.Menu_Stammdaten)
        ' Answers are applied to dialogs in the order they appear: the make-rings dialog, its
        ' confirmation, the issue dialog, and its confirmation.
        Using New DialogAnswers(Answer(False), DialogAnswers.Click("OK"), Answer(True), DialogAnswers.Click("OK"))
            Click(Menu.Ringe_Anlegen)
            Click(Menu.Ringausgabe_Oeffnen)
        End Using
        ' The stock is read through clsRingbestand, not the UI, so the check covers what was
        ' stored.
        Dim Stock = New clsRingbestand(DirectCast(_Form, MultiBaseCS.frmMain).Application).Stock()
        Assert.That(Stock.Rows.Cast(Of DataRow)().Select(Function(r) r("Ringnummer").ToString() & "=" & r("Beringer").ToString()), [Is].EqualTo({"DEH1=Anna Muster", "DEH2=Anna Muster", "DEH3="}))
    End Sub

    <Test>
    Public Sub MovementData_RowsOfARingedBirdAreImported_OthersSkipped()
        ' Only DEH 4711 is a known ringed bird, so of the two CSV rows below one is imported and
        ' the other skipped.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, Ringnummer, Fundart, ID_AddIn) VALUES ('r1', 3, 1, 'DEH 4711', 1, 4)")
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        IO.File.WriteAllLines(File, {"Ringnummer;Datum;X;Y", "DEH 4711;01.05.2024;12.33;51.34", "DEH 9999;02.05.2024;12.4;51.3"})
        ' The nav bar offers the module in the MultiMapCS edition only; the window opens it as its nav bar does.
        _Form.Select_Modul(ShortcutBar.eModule.Import_Bewegungsdaten)
        Application.DoEvents()
        ' SaveAs types the temp path into the file dialog's editable combo box and clicks Save or
        ' Open.
        Using New DialogAnswers(DialogAnswers.SaveAs(File))
            Control(Of Button)("cmdDateienhinzufügen").PerformClick()
        End Using
        Control(Of Button)("cmdImportieren").PerformClick()
        Assert.That(Control(Of DataGridView)("gridDateien").Rows(0).Cells("Status").Value, [Is].EqualTo("1 importiert, 1 übersprungen (unbekannter Ring oder ungültige Werte)"))
        ' The imported point is stored as Fundart 3 with its coordinate and linked to an import
        ' record.
        Assert.That(Sql("SELECT COUNT(*) FROM tblDaten d JOIN tblImporte i ON i.GUID_Import = d.GUID_Import WHERE d.Fundart = 3 AND d.Ringnummer = 'DEH 4711' AND d.X = 12.33"), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub Letters_AreWrittenAndListed_AndCorrectionsFilterTheListOfAnImport()
        Click(Menu.Menu_Briefe)
        Using New DialogAnswers(DialogAnswers.Fill("txtBetreff", "Wiederfund DEH 4711"))
            Control(Of Button)("cmdNeuerBrief").PerformClick()
        End Using
        Assert.That(Control(Of DataGridView)("gridListe").Rows(0).Cells("Betreff").Value, [Is].EqualTo("Wiederfund DEH 4711"))

        Dim GUID_Import As String = "1b2c3d4e-0000-4000-8000-000000000001"
        ' Both rows belong to the same import, but only 'k' receives a correction element.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Art, GUID_Import) VALUES ('k', 1, '" & GUID_Import & "'), ('o', 1, '" & GUID_Import & "'); " &
            "INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Daten, ID_Typ, Feld, Wert_Alt, Wert_Neu) VALUES ('e', 'k', 1, 'Art', 'Ciconia spec.', 'Ciconia ciconia')")
        Click(Menu.Menu_Korrekturliste)
        Assert.That(Control(Of DataGridView)("gridListe").Rows(0).Cells("Neuer Wert").Value, [Is].EqualTo("Ciconia ciconia"))
        Sql("INSERT INTO tblImporte (GUID_Import, FileName) VALUES ('" & GUID_Import & "', 'import.xlsx')")
        Click(Menu.Menu_Importe)
        Dim ImportGrid = Control(Of DataGridView)("gridListe")
        ImportGrid.Rows(0).Selected = True
        ' The context-menu item is found by the end of its text.
        ImportGrid.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text.EndsWith("mit Korrekturen anzeigen")).PerformClick()
        Application.DoEvents()
        Dim Liste = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlListe)().Single()
        ' The filter keeps only the corrected row of the import: 'k', not 'o'.
        Assert.That(Liste.FilterItems.Select(Function(b) b.GUID_Daten), [Is].EqualTo({"k"}))
    End Sub
End Class
