Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>Events of the module controls reach the window's handlers (the Handles clauses of the frmMain pieces).</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class ModuleEventTests
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        ' The database is created and its connection string written to the INI in one step, before
        ' the window opens.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_event_test"))
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Function OpenModule(Command As Menu) As Control
        _Form.RibbonControl.Items.First(Function(i) i.Id = Command).PerformClick()
        Application.DoEvents()
        ' Single requires exactly one module control whose parent is visible, namely the module
        ' the command opened.
        Return DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlModul)().Single(Function(c) c.Parent.Visible)
    End Function

    ''' <summary>Raises the control's event as the control itself does.</summary>
    Private Shared Sub Raise(Source As Object, EventName As String, ParamArray Args As Object())
        ' For an event declared without Custom, VB keeps the handlers in a private field named
        ' after the event plus "Event"; it is Nothing when no handler is attached, so the invoke
        ' then throws and the test fails.
        Dim handler = DirectCast(Source.GetType().GetField(EventName & "Event", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Source), [Delegate])
        handler.DynamicInvoke(Args)
        Application.DoEvents()
    End Sub

    Private Function Texts() As IEnumerable(Of String)
        Return DialogAnswers.AllControls(_Form).Where(Function(c) c.Visible).Select(Function(c) c.Text)
    End Function

    <Test>
    Public Sub ListEvents_SetTheModuleTitleAndOpenTheMap()
        Dim liste = OpenModule(Menu.Menu_Liste)
        ' The event carries the title and a second, empty text; the visible title must change to
        ' the first.
        Raise(liste, "ListLoaded", "Beobachtungen: 3 Treffer", "")
        Assert.That(Texts(), Does.Contain("Beobachtungen: 3 Treffer"))

        ' Even an empty list of observations must open and show the overview map.
        Raise(liste, "ShowInOverViewMap", New List(Of clsBeobachtungData))
        Assert.That(DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of OverViewMap)().Single().Parent.Visible, [Is].True)
    End Sub

    <Test>
    Public Sub ImportSearch_OpensTheListFilteredToTheImport()
        Dim importe = OpenModule(Menu.Menu_Importe)
        ' A fresh GUID matches no import, so the search shows one message, and the list opened
        ' afterwards must still carry the GUID in its filter.
        Dim guid As String = System.Guid.NewGuid().ToString()
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Raise(importe, "SearchBeobachtungen", New List(Of String) From {guid})
            Assert.That(answers.Texts, Has.Count.EqualTo(1), "the note that no observation matches")
        End Using
        Dim liste = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlListe)().Single()
        Assert.That(liste.Parent.Visible, [Is].True)
        Assert.That(liste.FilterText, Does.Contain(guid))
    End Sub

    <Test>
    Public Sub AddInTypeChanged_NamesTheAddInInTheModuleTitle()
        Dim zusatzmodule = DirectCast(OpenModule(Menu.Menu_Erweiterungen), ctlZusatzmodule)
        ' The type is set before the event is raised, because the handler reads it to build the
        ' title.
        zusatzmodule.AddInType = clsEnums.eAddInType.Monitoring_Wolf
        Raise(zusatzmodule, "AddInTypeChanged")
        Assert.That(Texts(), Does.Contain("Erweiterungen: Monitoring Wolf"))
    End Sub

    <Test>
    Public Sub ImportFileSearch_OpensTheFileManagerWithTheImportsFiles()
        ' Pooling is off, so the connection is really closed when it is disposed instead of
        ' staying open in a pool.
        Using conn As New Npgsql.NpgsqlConnection(TestDatabase.Server & ";Database=mbcs_event_test;Pooling=false")
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO tblFiles (GUID_File, FileName, Inhalt, GUID_Import) VALUES ('f1', 'Liste.csv', '\x41', '0c9a1e2b-0000-4000-8000-000000000001'), ('f2', 'Foto.jpg', '\x42', NULL)", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim importe = OpenModule(Menu.Menu_Importe)
        ' Of the two files only f1 belongs to the import searched for, so the file manager must
        ' show one row under the import filter.
        Raise(importe, "SearchFiles", New List(Of String) From {"0c9a1e2b-0000-4000-8000-000000000001"})
        Dim files = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of FileManager)().Single()
        Assert.That(files.Parent.Visible, [Is].True)
        Assert.That(files.NumFilteredRows, [Is].EqualTo(1))
        Assert.That(files.WhereClauseCaption, [Is].EqualTo("Filter nach Import"))
    End Sub
End Class
