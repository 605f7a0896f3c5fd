Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The application menu's database commands.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class ApplicationMenuTests
    Private _Form As MultiBaseCS.frmMain

    <TearDown>
    Public Sub TearDown()
        _Form?.Dispose()
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function CountTables(Con As String) As Long
        Using c As New Npgsql.NpgsqlConnection(Con)
            c.Open()
            Using cmd As New Npgsql.NpgsqlCommand("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'public'", c)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    <Test>
    Public Sub SwitchToAnEmptyDatabaseAndInitialiseIt()
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test"))
        Dim Empty As New Npgsql.NpgsqlConnectionStringBuilder(TestDatabase.Create("mbcs_appmenu_empty"))
        _Form = OpenMainWindow()
        Using answers As New DialogAnswers(DialogAnswers.Fill("txtDataBase", Empty.Database, "txtUser", Empty.Username, "txtPassword", Empty.Password))
            Click(Menu.Datenbank_Wechseln)
        End Using
        Assert.That(_Form.Application.Database.OLEDBConnection.Database, [Is].EqualTo(Empty.Database))
        Assert.That(CountTables(Empty.ConnectionString), [Is].EqualTo(0))

        Using answers As New DialogAnswers(Sub(f) DialogAnswers.AllControls(f).OfType(Of Button)().First(Function(b) b.DialogResult = DialogResult.Yes OrElse b.Text.Replace("&", "") = "Yes").PerformClick(),
                                           DialogAnswers.Click("OK"))
            Click(Menu.Datenbank_Initialisieren)
            Assert.That(answers.Texts, Has.Count.EqualTo(2))
        End Using
        Assert.That(CountTables(Empty.ConnectionString), [Is].GreaterThan(5))
    End Sub

    <Test>
    Public Sub UserAdministration_IsRefusedToAnAnwender()
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test"))
        _Form = OpenMainWindow()
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Click(Menu.Benutzerverwaltung)
            Assert.That(answers.Texts, Has.Count.EqualTo(1))
        End Using
        Assert.That(Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Benutzerverwaltung"), [Is].False)
    End Sub
End Class
