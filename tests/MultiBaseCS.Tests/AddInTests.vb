Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The add-in modules (Erweiterungen, Monitoring Wolf, Fischkataster) and the FFH monitoring.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class AddInTests
    Private _Con As String
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_addin_test")
        ' Seeds two species and, for the FFH monitoring, a place with the key 'f' and a habitat
        ' type with the code '91E0'. The wolf test looks the species up by exact name. The FFH
        ' test expects this place to be the only site listed, and stores assessments against it.
        Sql("INSERT INTO tblArten (ID_Kategorie, Art_Wissenschaftlich) VALUES (4, 'Canis lupus'), (2, 'Salmo trutta'); " &
            "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, ID_Ortstyp) VALUES ('f', 'Rheinaue', 14); INSERT INTO tblFFHLRT (CodeFFH, Bezeichnung) VALUES ('91E0', 'Auenwälder')")
        ' Written before the window opens, so the main window connects to this fresh database and
        ' not to one left behind by another fixture.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' Each test gets a new window from SetUp, so the old one is disposed here and no module
        ' state carries over.
        _Form.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a short-lived connection per statement and returns the first column of the first row.
    ''' Callers that insert ignore the result. The string_agg queries return one text value, or
    ''' Nothing when no rows match.
    ''' </summary>
    Private Function Sql(Statement As String) As Object
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            Using cmd As New Npgsql.NpgsqlCommand(Statement, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Function Open(Of T As ctlModul)(Command As Integer) As T
        ' The ribbon item is found by comparing its Id with the menu constant, and First throws if
        ' there is none. DoEvents lets the click's handlers load the module before the panel is
        ' searched.
        _Form.RibbonControl.Items.First(Function(i) i.Id = Command).PerformClick()
        Application.DoEvents()
        ' Single fails if the panel holds no module of type T or more than one, so each Open call
        ' must show exactly one such module.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of T)().Single()
    End Function

    Private Shared Function Control(Of C As Control)(Modul As Control, Name As String) As C
        ' Searches all nested children, not only direct ones, and First throws when no control has
        ' that Name.
        Return DialogAnswers.AllControls(Modul).OfType(Of C)().First(Function(x) x.Name = Name)
    End Function

    ''' <summary>Enters a record of the species with one field of the add-in and stores it.</summary>
    Private Shared Sub Enter(Modul As ctlAddInModul, Art As String, Feld As String, Wert As String)
        Dim Species = Control(Of ComboBox)(Modul, "cboArt")
        ' FindStringExact returns -1 when the name is not listed, and setting -1 leaves no species
        ' selected.
        Species.SelectedIndex = Species.FindStringExact(Art)
        ' Rows.Add fills columns by position, so the grid's table must have the field name first
        ' and the value second.
        DirectCast(Control(Of DataGridView)(Modul, "gridFelder").DataSource, DataTable).Rows.Add(Feld, Wert)
        Modul.Store()
    End Sub

    <Test>
    Public Sub AddInRecords_AreStoredWithTheirFieldsByType_AndNavigated()
        Dim Wolf = Open(Of ctlMonitoring)(Menu.Menu_KartenMonitoringWolf)
        Enter(Wolf, "Canis lupus", "Nachweiskategorie", "C1")
        ' Without NewRecord, the second Enter would edit the record just stored instead of
        ' creating a second one.
        Wolf.NewRecord()
        Enter(Wolf, "Canis lupus", "Nachweiskategorie", "C2")
        ' After moving to the first record, the grid shows that record's fields, so row 0 must
        ' hold the first value, C1.
        Wolf.Navigate(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eNavigation.GoTo_First)
        Assert.That(DirectCast(Control(Of DataGridView)(Wolf, "gridFelder").DataSource, DataTable).Rows(0)("Wert"), [Is].EqualTo("C1"))

        Dim Fisch = Open(Of ctlFischkataster)(Menu.Menu_KartenFischkataster)
        Enter(Fisch, "Salmo trutta", "Länge (cm)", "31")
        ' Each entry reads add-in id:value, ordered by record. Both wolf records carry add-in 1
        ' and the fish record carries 2, giving "1:C1,1:C2,2:31". A wrong add-in id or a lost
        ' record changes the string.
        Assert.That(Sql("SELECT string_agg(ID_AddIn::text || ':' || Wert, ',' ORDER BY ID_Daten) FROM tblDaten JOIN tblDatenDetails USING (GUID_Daten)"), [Is].EqualTo("1:C1,1:C2,2:31"))
    End Sub

    ''' <summary>Types the values into the cells of the grid's last row, the last one left in edit mode.</summary>
    Private Shared Sub TypeIntoLastRow(Grid As DataGridView, ParamArray ColumnsAndValues As String())
        ' The array alternates column name and value, so i steps by 2 over the names and i + 1 is
        ' the matching value.
        For i As Integer = 0 To ColumnsAndValues.Length - 1 Step 2
            Grid.CurrentCell = Grid.Rows(Grid.Rows.Count - 1).Cells(ColumnsAndValues(i))
            Grid.BeginEdit(True)
            Grid.EditingControl.Text = ColumnsAndValues(i + 1)
            ' EndEdit runs for every pair but the last. With four arguments, i = 0 commits "Feld",
            ' and i = 2 is not below 2, so "Wert" stays in edit mode. A save button must then
            ' commit it itself.
            If i < ColumnsAndValues.Length - 2 Then Grid.EndEdit()
        Next
    End Sub

    <Test>
    Public Sub FieldsTypedIntoTheGrid_AreStored_AndANewRecordChoosesNoPlace()
        ' The place is inserted after the database was seeded; RefreshData(True) below is what
        ' puts it into the place combo box.
        Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES ('a', 'Auwald')")
        Dim Wolf = Open(Of ctlMonitoring)(Menu.Menu_KartenMonitoringWolf)
        Wolf.RefreshData(True)
        Control(Of ComboBox)(Wolf, "cboOrt").SelectedIndex = 0
        Control(Of ComboBox)(Wolf, "cboArt").SelectedIndex = 0
        TypeIntoLastRow(Control(Of DataGridView)(Wolf, "gridFelder"), "Feld", "Nachweiskategorie", "Wert", "C1")
        ' The value cell is still in edit mode here, so this asserts that saving commits the
        ' pending edit.
        Control(Of Button)(Wolf, "cmdSpeichern").PerformClick()
        Assert.That(Sql("SELECT Feld || '=' || Wert FROM tblDatenDetails"), [Is].EqualTo("Nachweiskategorie=C1"))
        Control(Of Button)(Wolf, "cmdNeu").PerformClick()
        ' A new record must not carry over the place selected for the previous one.
        Assert.That(Control(Of ComboBox)(Wolf, "cboOrt").SelectedValue, [Is].Null)
    End Sub

    <Test>
    Public Sub WriteProtection_StoresNothing()
        Dim Erweiterungen = Open(Of ctlZusatzmodule)(Menu.Menu_Erweiterungen)
        ' With write protection on, Store must refuse, show exactly one message (answered with OK)
        ' and write no row.
        Erweiterungen.IsWriteProtected = True
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Dim Species = Control(Of ComboBox)(Erweiterungen, "cboArt")
            Species.SelectedIndex = 0
            Assert.That(Erweiterungen.Store(), [Is].False)
            Assert.That(answers.Texts, Has.Count.EqualTo(1))
        End Using
        Assert.That(Sql("SELECT COUNT(*) FROM tblDaten"), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub FFHMonitoring_AnAssessmentOfTheSiteIsStored()
        Dim FFH = Open(Of ctlFFHMonitoring)(Menu.Menu_FFHMonitoring)
        Dim Sites = Control(Of DataGridView)(FFH, "gridFFHGebiete")
        ' Only the place seeded in SetUp is listed as an FFH site.
        Assert.That(Sites.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("FFH-Gebiet").Value), [Is].EqualTo({"Rheinaue"}))
        Dim Bewertungen = Control(Of DataGridView)(FFH, "gridBewertungen")
        ' The habitat type is typed as its display text. Per the assertion below, it is stored as
        ' ID_LRT 1 and the grade "B" is stored as 2.
        TypeIntoLastRow(Bewertungen, "Jahr", "2024", "ID", "91E0 Auenwälder", "Bewertung", "B", "Begruendung", "Entwässerung")
        Control(Of Button)(FFH, "cmdSpeichern").PerformClick()
        ' Lets the first save finish before typing into the grid's next new row.
        Application.DoEvents()
        ' No justification is typed for this row, so its Gutachterlich_Begruendung stays empty.
        TypeIntoLastRow(Bewertungen, "Jahr", "2025", "ID", "91E0 Auenwälder", "Bewertung", "A")
        Control(Of Button)(FFH, "cmdSpeichern").PerformClick()
        ' COALESCE is needed because || with NULL yields NULL in PostgreSQL, which would drop the
        ' 2025 row. With it, the row ends in a trailing space: "f 1 2025 1 ".
        Assert.That(Sql("SELECT string_agg(GUID_Ort || ' ' || ID_LRT || ' ' || Jahr || ' ' || Bewertung || ' ' || COALESCE(Gutachterlich_Begruendung, ''), ',' ORDER BY Jahr) FROM tblFFHBewertungen"),
                    [Is].EqualTo("f 1 2024 2 Entwässerung,f 1 2025 1 "))
    End Sub
End Class
