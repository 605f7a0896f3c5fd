Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The module Orte und Gebiete: the places as list and tree, edited and deleted.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class PlacesTests
    ''' <summary>
    ''' Connection string of the per-test database, also used by the test that inserts an extra
    ''' place.
    ''' </summary>
    Private _Con As String
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_places_test")
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            ' Teich is created as a child of Stadtpark; both inserts run in one command.
            Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES ('p', 'Stadtpark'); " &
                                                  "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, GUID_Parent) VALUES ('c', 'Teich', 'p')", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The INI has to point to this database before OpenMainWindow is called.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        _Form = OpenMainWindow()
        ' Every test starts inside the Orte und Gebiete module.
        Click(Menu.Menu_OrteUndGebiete)
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Grid() As DataGridView
        ' First throws if the module panel shows no grid named gridOrte, for example while the
        ' tree view is active.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of DataGridView)().First(Function(c) c.Name = "gridOrte")
    End Function

    Private Function Names() As IEnumerable(Of Object)
        ' Names are read in grid row order, so the assertions also check the sort order.
        Return Grid().Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Ortsbezeichnung").Value)
    End Function

    <Test>
    Public Sub Places_ShowAsListAndAsTreeOfTheirParents()
        Assert.That(Names(), [Is].EqualTo({"Stadtpark", "Teich"}))
        Click(Menu.Orte_AlsBaum)
        Dim tree = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of TreeView)().Single()
        ' Only places without a parent are roots of the tree; Teich hangs below Stadtpark.
        Assert.That(tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text), [Is].EqualTo({"Stadtpark"}))
        Assert.That(tree.Nodes(0).Nodes(0).Text, [Is].EqualTo("Teich"))
    End Sub

    <Test>
    Public Sub EditAndDelete_ChangeThePlacesAndKeepOneInUse()
        Grid().CurrentCell = Grid().Rows(1).Cells("Ortsbezeichnung")
        Using New DialogAnswers(Sub(f)
                                    ' The edit dialog's answer renames the place before confirming
                                    ' it with OK.
                                    DialogAnswers.AllControls(f).First(Function(c) c.Name = "txtOrtsbezeichnung").Text = "Teich Nord"
                                    DialogAnswers.Click("OK")(f)
                                End Sub)
            Click(Menu.Ort_Bearbeiten)
        End Using
        Assert.That(Names(), [Is].EqualTo({"Stadtpark", "Teich Nord"}))

        Grid().CurrentCell = Grid().Rows(0).Cells("Ortsbezeichnung")
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            ' Stadtpark, parent of the renamed place, is not deleted; one note says it is in use.
            Click(Menu.Ort_Loeschen)
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "the note that the place is in use")
        End Using
        Grid().CurrentCell = Grid().Rows(1).Cells("Ortsbezeichnung")
        ' The child has no place below it, and it is deleted with no dialog shown.
        Click(Menu.Ort_Loeschen)
        Assert.That(Names(), [Is].EqualTo({"Stadtpark"}))
    End Sub

    <Test>
    Public Sub FolderFirst_GeometryFilter_AndThePlacesOwnDataBesideTheList()
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            ' Aue has a geometry type and no parent.
            Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, ID_Geometrietyp) VALUES ('a', 'Aue', 5)", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Click(Menu.Orte_AlsBaum)
        Dim tree = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of TreeView)().Single()
        ' Roots are sorted by name, so Aue comes first.
        Assert.That(tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text), [Is].EqualTo({"Aue", "Stadtpark"}))
        Click(Menu.Orte_OrdnerZuerst)
        ' OrdnerZuerst places roots that have children before those that have none.
        Assert.That(tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text), [Is].EqualTo({"Stadtpark", "Aue"}), "the place holding another first")

        Click(Menu.Orte_AlsListe)
        ' The area filter keeps only Aue, the one place with a geometry type set.
        Click(Menu.Orte_Geometrietyp_Flaeche)
        Assert.That(Names(), [Is].EqualTo({"Aue"}))
        Click(Menu.Orte_Zusatzfelder)
        Click(Menu.Orte_Zusatzfelder_Erstes)
        Dim Ortsdaten = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of DataGridView)().First(Function(g) g.Name = "gridOrtsdaten")
        Assert.That(Ortsdaten.Rows(0).Cells("Bezeichnung").Value, [Is].EqualTo("Aue"))
    End Sub

    <Test>
    Public Sub Regions_AreAdded_DetailedAndDeleted()
        Click(Menu.Menu_Regionen)
        ' Fill types the name into txtRegion of the dialog opened for a new region.
        Using New DialogAnswers(DialogAnswers.Fill("txtRegion", "Sachsen"))
            Click(Menu.Regionen_Neu)
        End Using
        Dim Regions = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of NORNERIO.MultiBaseCS.UserControls.ctlRegionen)().Single()
        Dim List = DialogAnswers.AllControls(Regions).OfType(Of DataGridView)().First(Function(g) g.Name = "gridListe")
        Assert.That(List.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Räumliche Einheit").Value), [Is].EqualTo({"Sachsen"}))
        Click(Menu.Regionen_Details)
        Assert.That(DialogAnswers.AllControls(Regions).OfType(Of DataGridView)().First(Function(g) g.Name = "gridRegionDetails").Rows(0).Cells("Räumliche Einheit").Value, [Is].EqualTo("Sachsen"))
        List.Rows(0).Selected = True
        ' The selected region is deleted and the list is left empty.
        Click(Menu.Regionen_Loeschen)
        Assert.That(List.Rows.Count, [Is].EqualTo(0))
    End Sub
End Class
