Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The application menu's database commands.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class ApplicationMenuTests
    ''' <summary>
    ''' Assigned only inside each test, so TearDown uses ?. in case a test fails before the window
    ''' opens.
    ''' </summary>
    Private _Form As MultiBaseCS.frmMain

    <TearDown>
    Public Sub TearDown()
        _Form?.Dispose()
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        ' Lets the command's handlers, including any dialogs they show, run to completion before
        ' the test checks the result.
        Application.DoEvents()
    End Sub

    ''' <summary>Runs one statement on the database of Con and returns its first value.</summary>
    Private Shared Function Sql(Con As String, Statement As String) As Object
        Using c As New Npgsql.NpgsqlConnection(Con)
            c.Open()
            Using cmd As New Npgsql.NpgsqlCommand(Statement, c)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function CountTables(Con As String) As Long
        ' COUNT returns a bigint, hence the CLng. Tables in the public schema tell an empty
        ' database from an initialised one.
        Return CLng(Sql(Con, "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'public'"))
    End Function

    <Test>
    Public Sub SwitchToAnEmptyDatabaseAndInitialiseIt()
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test"))
        ' A second database without any structure, whose name and credentials are read back from
        ' its connection string to fill the switch dialog.
        Dim Empty As New Npgsql.NpgsqlConnectionStringBuilder(TestDatabase.Create("mbcs_appmenu_empty"))
        _Form = OpenMainWindow()
        Using answers As New DialogAnswers(DialogAnswers.Fill("txtDataBase", Empty.Database, "txtUser", Empty.Username, "txtPassword", Empty.Password))
            Click(Menu.Datenbank_Wechseln)
        End Using
        Assert.That(_Form.Application.Database.OLEDBConnection.Database, [Is].EqualTo(Empty.Database))
        ' Switching alone must not create any tables.
        Assert.That(CountTables(Empty.ConnectionString), [Is].EqualTo(0))

        ' The confirmation button is matched by DialogResult.Yes or by its caption with the
        ' accelerator "&" removed. The second answer clicks OK on the message that follows, so two
        ' dialog texts are expected.
        Using answers As New DialogAnswers(Sub(f) DialogAnswers.AllControls(f).OfType(Of Button)().First(Function(b) b.DialogResult = DialogResult.Yes OrElse b.Text.Replace("&", "") = "Yes").PerformClick(),
                                           DialogAnswers.Click("OK"))
            Click(Menu.Datenbank_Initialisieren)
            Assert.That(answers.Texts, Has.Count.EqualTo(2))
        End Using
        ' Initialising must build the schema, checked loosely as more than five tables.
        Assert.That(CountTables(Empty.ConnectionString), [Is].GreaterThan(5))
    End Sub

    <Test>
    Public Sub SwitchToADatabaseWithoutTheUsersRow_CountsAsAnwender_AndAFailedSwitchKeepsTheConnection()
        Dim Admin As String = TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test")
        ' Only the first database makes the current login a member of group 1. The other database
        ' has no row for it, so after the switch the user is expected to fall back to Anwender.
        Sql(Admin, "INSERT INTO tblBenutzer (Login, Benutzergruppe) VALUES (current_user, 1)")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & Admin)
        Dim Other As New Npgsql.NpgsqlConnectionStringBuilder(TestDatabase.CreateMultiBaseCS("mbcs_appmenu_other"))
        _Form = OpenMainWindow()
        Assert.That(_Form.Application.User.UserGroup, [Is].EqualTo(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eUserGroup.Administrator))
        Using New DialogAnswers(DialogAnswers.Fill("txtDataBase", Other.Database, "txtUser", Other.Username, "txtPassword", Other.Password))
            Click(Menu.Datenbank_Wechseln)
        End Using
        Assert.That(_Form.Application.User.UserGroup, [Is].EqualTo(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eUserGroup.Anwender))

        ' The database name does not exist, so the switch fails and its error is acknowledged with
        ' OK. Two texts are expected: the switch dialog and the error message.
        Using answers As New DialogAnswers(DialogAnswers.Fill("txtDataBase", "mbcs_appmenu_missing", "txtUser", Other.Username, "txtPassword", Other.Password), DialogAnswers.Click("OK"))
            Click(Menu.Datenbank_Wechseln)
            Assert.That(answers.Texts, Has.Count.EqualTo(2))
        End Using
        ' The program's own connection is asked, which shows that the failed switch kept the
        ' previous database open.
        Assert.That(_Form.Application.Database.GetDataTable("SELECT current_database()").Rows(0)(0), [Is].EqualTo(Other.Database))
    End Sub

    <Test>
    Public Sub NewDatabase_IsCreatedAndOpened_AndTheListShowsItsObservations()
        Dim Current As String = TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test")
        Sql(Current, "INSERT INTO tblDaten (GUID_Daten) VALUES ('d1')")
        ' Removes the target left by an earlier run so Datenbank_Neu can create it. WITH (FORCE)
        ' also ends any sessions still connected to it.
        Sql(Current, "DROP DATABASE IF EXISTS mbcs_appmenu_neu WITH (FORCE)")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & Current)
        _Form = OpenMainWindow()
        Click(Menu.Menu_Liste)
        ' The same grid object is checked again after the switch, so the list module is expected
        ' to reuse it.
        Dim Liste = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of DataGridView)().First(Function(g) g.Name = "gridBeobachtungen")
        Assert.That(Liste.Rows.Count, [Is].EqualTo(1))
        Using New DialogAnswers(Sub(f)
                                    ' The name goes into the first text box of the prompt, then
                                    ' OK. The second answer confirms the message shown after
                                    ' creation.
                                    DialogAnswers.AllControls(f).OfType(Of TextBox)().First().Text = "mbcs_appmenu_neu"
                                    DialogAnswers.Click("OK")(f)
                                End Sub, DialogAnswers.Click("OK"))
            Click(Menu.Datenbank_Neu)
        End Using
        Assert.That(_Form.Application.Database.OLEDBConnection.Database, [Is].EqualTo("mbcs_appmenu_neu"))
        ' Leaving the list and returning to it makes the list reload from the now-current
        ' database.
        Click(Menu.Menu_Eingabe)
        Click(Menu.Menu_Liste)
        Assert.That(Liste.Rows.Count, [Is].EqualTo(0), "the observations of the new database")
    End Sub

    <Test>
    Public Sub Backup_WritesTheDatabaseToItsFile()
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test"))
        _Form = OpenMainWindow()
        ' A unique name keeps runs from reading each other's backup files.
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".sql")
        Using New DialogAnswers(DialogAnswers.SaveAs(File), DialogAnswers.Click("OK"))
            Click(Menu.Datenbank_Sichern)
        End Using
        ' PostgreSQL folds unquoted names to lower case, so the dump names the table tbldaten.
        Assert.That(IO.File.ReadAllText(File), Does.Contain("CREATE TABLE public.tbldaten"))
    End Sub

    <Test>
    Public Sub UserAdministration_IsRefusedToAnAnwender()
        ' No tblBenutzer row is inserted for the login, so the user counts as Anwender, as the
        ' switch test above shows.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_appmenu_test"))
        _Form = OpenMainWindow()
        Using answers As New DialogAnswers(DialogAnswers.Click("OK"))
            Click(Menu.Benutzerverwaltung)
            Assert.That(answers.Texts, Has.Count.EqualTo(1))
        End Using
        ' Besides the single refusal message, no window with the user administration caption may
        ' have opened.
        Assert.That(Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Benutzerverwaltung"), [Is].False)
    End Sub
End Class
