Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The master data module: its lists are edited and stored in the database.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class MasterDataTests
    Private _Con As String
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_masterdata_test")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Function Grid() As DataGridView
        ' Only the first grid named gridStammdaten in the module panel is used, whichever master
        ' data list is shown.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of DataGridView)().First(Function(c) c.Name = "gridStammdaten")
    End Function

    Private Sub ClickButton(Name As String)
        DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of Button)().First(Function(b) b.Name = Name).PerformClick()
        Application.DoEvents()
    End Sub

    <Test>
    Public Sub SpeciesEnteredInTheMasterData_AreStoredAndOfferedInTheInput()
        _Form.RibbonControl.Items.First(Function(i) i.Id = Menu.Menu_Stammdaten).PerformClick()
        Application.DoEvents()
        ' Values follow the DataTable's column order; the first one is left empty. Category 4 is
        ' the one the input's cmdKategorie4 button chooses later.
        DirectCast(Grid().DataSource, DataTable).Rows.Add(Nothing, 4, "M01", "Myotis myotis", "Großes Mausohr")
        ClickButton("cmdSpeichern")
        ' The placeholder row for new entries is skipped, so exactly the one stored species must
        ' remain.
        Assert.That(Grid().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("Art_Wissenschaftlich").Value), [Is].EqualTo({"Myotis myotis"}))

        _Form.RibbonControl.Items.First(Function(i) i.Id = Menu.Menu_Eingabe).PerformClick()
        Application.DoEvents()
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Dim art = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ComboBox)().First(Function(c) c.Name = "cboArt")
        ' After the switch to the input, choosing category 4 must offer exactly the species just
        ' stored.
        Assert.That(art.Items.Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub CtrlH_ShowsTheBiotopes_AndADeletedEntryIsGone()
        ' OnKeyDown is protected and is invoked by reflection; Ctrl+H must open the biotope list,
        ' recognised by its Bezeichnung column.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Keys.H Or Keys.Control)})
        Application.DoEvents()
        Assert.That(Grid().Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name), Does.Contain("Bezeichnung"))
        ' The row is stored first, so the delete that follows works on a row that exists in the
        ' database rather than on an unsaved one.
        DirectCast(Grid().DataSource, DataTable).Rows.Add(Nothing, "A1", "Auwald")
        ClickButton("cmdSpeichern")
        Grid().Rows(0).Selected = True
        ClickButton("cmdLöschen")
        Assert.That(Grid().Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow), [Is].EqualTo(0))
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub Sql(Statement As String)
        ' Each statement gets its own connection, opened and closed around it, so the window's
        ' view of the data changes only when it reloads.
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            Using cmd As New Npgsql.NpgsqlCommand(Statement, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Clicks the nav bar's link of a master data list.</summary>
    Private Sub ShowList(List As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData)
        Click(Menu.Menu_Stammdaten)
        ' The links are named NavBarItem_Stammdaten_ plus the list's numeric value, and the nav
        ' bar only shows them once the master data module is open.
        Dim link = DialogAnswers.AllControls(_Form).OfType(Of LinkLabel)().First(Function(l) l.Name = "NavBarItem_Stammdaten_" & CInt(List))
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Application.DoEvents()
    End Sub

    Private Function Shown() As IEnumerable(Of Object)
        ' Rows hidden by a filter have Visible set to False, so this returns only the names the
        ' filter lets through, in grid order.
        Return Grid().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow AndAlso r.Visible).Select(Function(r) r.Cells("Name").Value)
    End Function

    <Test>
    Public Sub ListCommands_HideAnEntryFromTheInput_FilterTheListAndTransferIt()
        Sql("INSERT INTO tblBeobachter (GUID_Beobachter, Name) VALUES ('a', 'Anna Muster'), ('b', 'Bernd Beispiel')")
        ShowList(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Beobachter)
        ' The second row becomes current, so the hide command applies to that observer; the input
        ' must then offer only the first one.
        Grid().CurrentCell = Grid().Rows(1).Cells("Name")
        Click(Menu.Stammdaten_Ausblenden)
        Click(Menu.Menu_Eingabe)
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Dim observers = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ComboBox)().First(Function(c) c.Name = "cboBeobachter")
        Assert.That(observers.Items.Cast(Of Object)().Select(Function(o) observers.GetItemText(o)), [Is].EqualTo({"Anna Muster"}), "the hidden observer is not offered")

        Click(Menu.Menu_Stammdaten)
        Click(Menu.cmdVVK_ShowReportFilterRow)
        ' Typing into the filter row filters the grid; "bern" must match only the second name, so
        ' the match ignores case.
        DialogAnswers.AllControls(_Form.PanelControlModule).First(Function(c) c.Name = "txtFilterzeile").Text = "bern"
        Assert.That(Shown(), [Is].EqualTo({"Bernd Beispiel"}))
        Click(Menu.cmdVVK_ResetFilter)
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster", "Bernd Beispiel"}))
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            ' "Name LIKE" has no operand, so SetCondition returns False and shows one message, and
            ' the rows shown stay as they were.
            Assert.That(NORNERIO.MultiBaseCS.UserControls.clsGridTools.SetCondition(Grid(), "Name LIKE"), [Is].False)
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "the message that the filter is not valid")
        End Using
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster", "Bernd Beispiel"}))

        ' The list is exported to a temp file, one entry is deleted in the database, and importing
        ' the same file with OK confirmed must bring both entries back.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Using New DialogAnswers(DialogAnswers.SaveAs(file))
            Click(Menu.Stammdaten_Weitergabe_Export)
        End Using
        Sql("DELETE FROM tblBeobachter WHERE GUID_Beobachter = 'a'")
        ShowList(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Beobachter)
        Using answers As New DialogAnswers(DialogAnswers.SaveAs(file), DialogAnswers.Click("OK"))
            Click(Menu.Stammdaten_Weitergabe_Import)
        End Using
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster", "Bernd Beispiel"}))
    End Sub

    <Test>
    Public Sub NewEntryTypedAndStoredInItsRow_AndARefusedDeleteLeavesTheListAsStored()
        ShowList(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Beobachter)
        ClickButton("cmdNeuerEintrag")
        ' The new row's editing control takes the typed name, and the save must store it.
        Grid().EditingControl.Text = "Anna Muster"
        ClickButton("cmdSpeichern")
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster"}))
        ClickButton("cmdNeuerEintrag")
        ' A second new entry saved without any input must not be stored.
        ClickButton("cmdSpeichern")
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster"}), "a new entry left untouched is not stored")

        ' A data row now points at the stored observer, so the delete below must be refused.
        Sql("INSERT INTO tblDaten (GUID_Daten, GUID_Beobachter) SELECT 'd1', GUID_Beobachter FROM tblBeobachter")
        Grid().Rows(0).Selected = True
        ' Two OK answers are ready, but only one dialog may appear: the delete is refused, and the
        ' save that follows shows nothing.
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"), DialogAnswers.Click("OK"))
            ClickButton("cmdLöschen")
            ClickButton("cmdSpeichern")
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "only the refused delete says so")
        End Using
        Assert.That(Shown(), [Is].EqualTo({"Anna Muster"}))
    End Sub

    <Test>
    Public Sub SqlFunction_ListsTheObservationsMeetingIt_AndTheSpeciesTreeGroupsByGenus()
        ' The three species are expected to get ids 1 to 3; d2 has 9 individuals and d1 has 1, so
        ' the stored condition "Anzahl > 5" matches only d2.
        Sql("INSERT INTO tblArten (ID_Kategorie, Art_Wissenschaftlich) VALUES (4, 'Myotis myotis'), (4, 'Myotis daubentonii'), (4, 'Eptesicus serotinus'); " &
            "INSERT INTO tblDaten (GUID_Daten, ID_Art, Anzahl) VALUES ('d1', 1, 1), ('d2', 2, 9); " &
            "INSERT INTO tblSQLFunktionen (Bezeichnung, SQLText) VALUES ('Große Kolonien', 'tblDaten.Anzahl > 5')")
        ShowList(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.SQLFunctions)
        Grid().CurrentCell = Grid().Rows(0).Cells("Bezeichnung")
        ClickButton("cmdBeobachtungensuchen")
        ' The search must open the list module filtered by the SQL function.
        Dim liste = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of NORNERIO.MultiBaseCS.UserControls.ctlListe)().Single()
        Assert.That(liste.FilterItems.Select(Function(b) b.GUID_Daten), [Is].EqualTo({"d2"}))

        ShowList(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Artenbaum)
        Dim tree = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of TreeView)().First(Function(t) t.Name = "treeArten")
        Assert.That(tree.Nodes(0).Text, [Is].EqualTo("Säugetiere"))
        ' Genera appear as children of the category; with two of them, Myotis at index 1 leaves
        ' the other genus at index 0, and that genus's only species is deleted below.
        Assert.That(tree.Nodes(0).Nodes(1).Text, [Is].EqualTo("Myotis"))
        Assert.That(tree.Nodes(0).Nodes(1).Nodes.Count, [Is].EqualTo(2))
        tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
        ClickButton("cmdLöschen")
        ' Three species minus the deleted one leaves 2, which the status bar must report right
        ' after the delete.
        Assert.That(_Form.RibbonStatusBar.Controls.Cast(Of Control)().Select(Function(c) c.Text), Has.Member("Anzahl Einträge: 2 (0)"), "the count after the delete")
    End Sub

    <Test>
    Public Sub ReferenceList_ValueStored_IsWrittenToTheHistory()
        Click(Menu.Menu_Referenzlistenpflege)
        Dim Editor = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of NORNERIO.MultiBaseCS.UserControls.ctlReferenzEditor)().Single()
        ' The editor opens showing the history of the reference lists.
        Assert.That(Editor.DisplayType, [Is].EqualTo(NORNERIO.MultiBaseCS.UserControls.ctlReferenzEditor.eDisplayType.HistorieReferenzliste))
        Editor.SetList(NORNERIO.MultiBaseCS.Tables.clsTables.eTables.tblUserRefList)
        Dim Values = DialogAnswers.AllControls(Editor).OfType(Of DataGridView)().Single()
        DirectCast(Values.DataSource, DataTable).Rows.Add(1, "https://handbuch.example")
        DialogAnswers.AllControls(Editor).OfType(Of Button)().First(Function(b) b.Name = "cmdSpeichern").PerformClick()
        ' Setting DisplayType again reloads the grid with the history, whose first row records the
        ' new value as "Neu" with its fields joined by "; ".
        Editor.DisplayType = NORNERIO.MultiBaseCS.UserControls.ctlReferenzEditor.eDisplayType.HistorieReferenzliste
        Assert.That(Values.Rows(0).Cells("Aktion").Value, [Is].EqualTo("Neu"))
        Assert.That(Values.Rows(0).Cells("Wert").Value, [Is].EqualTo("1; https://handbuch.example"))

        Sql("INSERT INTO tblArten (ID_Kategorie, Art_Wissenschaftlich) VALUES (4, 'Myotis myotis'), (3, 'Parus major')")
        Editor.DisplayType = NORNERIO.MultiBaseCS.UserControls.ctlReferenzEditor.eDisplayType.Referenz
        ' Species in categories 4 and 3 are inserted; with no category chosen, both must be
        ' listed.
        Assert.That(Values.Rows.Count, [Is].EqualTo(2), "without a category the species list shows every species")
    End Sub
End Class
