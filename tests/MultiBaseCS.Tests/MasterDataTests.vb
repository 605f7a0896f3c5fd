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
        DirectCast(Grid().DataSource, DataTable).Rows.Add(Nothing, 4, "M01", "Myotis myotis", "Großes Mausohr")
        ClickButton("cmdSpeichern")
        Assert.That(Grid().Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("Art_Wissenschaftlich").Value), [Is].EqualTo({"Myotis myotis"}))

        _Form.RibbonControl.Items.First(Function(i) i.Id = Menu.Menu_Eingabe).PerformClick()
        Application.DoEvents()
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "cmdKategorie4"), Button).PerformClick()
        Dim art = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ComboBox)().First(Function(c) c.Name = "cboArt")
        Assert.That(art.Items.Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub CtrlH_ShowsTheBiotopes_AndADeletedEntryIsGone()
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Keys.H Or Keys.Control)})
        Application.DoEvents()
        Assert.That(Grid().Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name), Does.Contain("Bezeichnung"))
        DirectCast(Grid().DataSource, DataTable).Rows.Add(Nothing, "A1", "Auwald")
        ClickButton("cmdSpeichern")
        Grid().Rows(0).Selected = True
        ClickButton("cmdLöschen")
        Assert.That(Grid().Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow), [Is].EqualTo(0))
    End Sub
End Class
