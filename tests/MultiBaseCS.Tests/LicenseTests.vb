Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NUnit.Framework

''' <summary>The licence state of the main program, read at start from the licence database.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class LicenseTests
    ''' <summary>
    ''' The main program's database and a separate licence database, both created fresh for each
    ''' test.
    ''' </summary>
    Private _Con As String
    Private _LicenseCon As String

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_license_main_test")
        _LicenseCon = TestDatabase.Create("mbcs_license_test")
    End Sub

    ''' <summary>A licence database with the licence table, as the licence manager makes it.</summary>
    Private Function LicenseDataBase() As clsDataBaseLicense
        ' Uses the same constructor arguments as the licence manager tests, then builds the
        ' licence table on the test's licence database.
        Dim db As New clsDataBaseLicense("MultiBaseCS", 400)
        db.SetConnectionFromConnectionString(_LicenseCon, False)
        db.CreateDataBaseStructure()
        Return db
    End Function

    ''' <summary>A licence row written by hand, with no signed licence text behind it.</summary>
    Private Sub InsertLicenseByHand()
        Using con As New Npgsql.NpgsqlConnection(_LicenseCon)
            con.Open()
            ' Writes a licence row directly, without the signed licence text that an import would
            ' store, so the row is expected to be rejected as not valid.
            Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO tblLizenz (GUID_License, Produkt, Lizenznehmer, GueltigBis, Arbeitsplaetze) VALUES ('{1}', 'MultiBaseCS', 'Hand', '2099-12-31', 5)", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function StartWithLicenseDataBase() As String
        ' Names both the main connection and the licence connection, so the program reads its
        ' licence state at start.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con, "Default_ConnectionString_License=" & _LicenseCon)
        Using form = OpenMainWindow()
            ' Each start with a licence database is expected to show a message from the licence
            ' management.
            Assert.That(StartMessages, Has.Some.Contains("Meldung aus der Lizenzverwaltung"))
            ' Read inside the Using block, because the form is disposed once the block ends.
            Return form.Application.Version.LicenseInfo
        End Using
    End Function

    <Test>
    Public Sub Start_WithoutLicenseDataBase_ShowsTheReason()
        ' Only the main connection is configured, so the start must report that no licence
        ' database is set up.
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        Using form = OpenMainWindow()
            Assert.That(StartMessages, Has.Some.Contains("keine Lizenzdatenbank eingerichtet"))
            Assert.That(form.Application.Version.LicenseInfo, Does.Contain("keine gültige Lizenz"))
        End Using
    End Sub

    <Test>
    Public Sub Start_EmptyLicenseTable_NamesNoLicense()
        ' The table exists but holds no row, which must be reported as no licence for the product.
        LicenseDataBase()
        Assert.That(StartWithLicenseDataBase(), Does.Contain("keine Lizenz für MultiBaseCS"))
    End Sub

    <Test>
    Public Sub HandWrittenLicenseRow_IsNotValidAtStartNorInTheReport()
        LicenseDataBase()
        InsertLicenseByHand()
        Assert.That(StartWithLicenseDataBase(), Does.Contain("Die Lizenz ist nicht gültig").And.Contain("keine gültige Lizenz für MultiBaseCS"))
        ' The licence manager window reads the same licence database through the INI. It must show
        ' the row's licensee and still call the licence invalid.
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Lizenznehmer: Hand").And.Contain("Die Lizenz ist nicht gültig"))
        End Using
    End Sub
End Class
