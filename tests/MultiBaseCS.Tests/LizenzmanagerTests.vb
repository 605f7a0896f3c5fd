Imports DevExpress.XtraBars
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.BaseClasses
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class LizenzmanagerTests
    ''' <summary>
    ''' Connection string of the licence database; the INI written in SetUp names it as the licence
    ''' connection.
    ''' </summary>
    Private _Con As String

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.Create("mbcs_lizenz_test")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString_License=" & _Con)
        ' Clears the connection stored in the registry, so each test starts with the INI as the
        ' only source unless it stores a connection itself, as the reconnect test does.
        Call New clsRegistry().SaveSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, "Software\melrevik GmbH\MultiBaseCS\Lizenzdatenbank", "ConnectionString", "")
    End Sub

    ''' <summary>
    ''' Ribbon items are found by their Id, which is compared with the menu constants.
    ''' </summary>
    Private Shared Function Button(frm As MultiBaseCS_Lizenzmanager.frmMain, ID As Integer) As BarItem
        Return frm.RibbonControl.Items.First(Function(i) i.Id = ID)
    End Function

    Private Shared Sub CreateStructure()
        Dim db As New clsDataBaseLicense("MultiBaseCS", 400)
        ' Creates the licence structure on the test's licence database and asserts that the call
        ' reports success.
        db.SetConnectionFromConnectionString(TestDatabase.Create("mbcs_lizenz_test"), False)
        Assert.That(db.CreateDataBaseStructure(), [Is].True)
    End Sub

    <Test>
    Public Sub Start_NothingConfigured_BuildsRibbonAndReport()
        ' Writes an INI without any connection. Together with the registry entry cleared in SetUp,
        ' nothing is configured.
        TestDatabase.WriteINI()
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            ' Two-line captions have their line break replaced by a space so they can be compared
            ' as one line.
            Dim captions = frm.RibbonControl.Items.Select(Function(i) i.Caption.Replace(vbCrLf, " ")).ToList()
            ' Only the Lizenz page is visible. Its groups are read from Pages(1), which the test
            ' takes to be that page.
            Assert.That(frm.RibbonControl.Pages.Where(Function(p) p.Visible).Select(Function(p) p.Text), [Is].EqualTo({"Lizenz"}))
            Assert.That(frm.RibbonControl.Pages(1).Groups.Select(Function(g) g.Text), [Is].EqualTo({"Konfiguration", "Import/ Export", "Hilfe"}))
            Assert.That(captions, Does.Contain("Lizenzdatenbank festlegen (UDL)").And.Contain("Lizenz aktualisieren").And.Contain("Design"))
            Assert.That(frm.txtDataBaseStatus.Text, [Is].EqualTo("Es wurde keine Verbindung zu einer Lizenz-Datenbank konfiguriert."))
            ' Without a connection there is nothing to export, so the export button stays
            ' disabled.
            Assert.That(Button(frm, Menu.ExportDataBase).Enabled, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub Start_FromINI_MasksPasswordAndFindsStructureMissing()
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            ' The status names the INI as the source and shows the connection string with the
            ' password masked. The real password must not appear anywhere in it.
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Quelle der Lizenzverbindung: INI-Datei").And.Contain("Password=****;").And.Not.Contain("Password=postgres"))
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("nicht die erforderliche Datenbankstruktur"))
            ' The database can be reached but lacks the structure, so creating the table and
            ' updating the licence stay enabled.
            Assert.That(Button(frm, Menu.CreateTable).Enabled, [Is].True)
            Assert.That(Button(frm, Menu.UpdateLicense).Enabled, [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub Start_UnreachableServer_ReportsNoConnection()
        ' Nothing is expected to listen on port 1, so the connection attempt fails.
        TestDatabase.WriteINI("Default_ConnectionString_License=Host=localhost;Port=1;Database=x;Username=u;Password=p")
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Verbindung zur Lizenzdatenbank fehlgeschlagen").And.Contain("Es konnte keine Verbindung zu der konfigurierten Lizenz-Datenbank hergestellt werden"))
            ' Importing from the web needs a reachable database, so the button is disabled.
            Assert.That(Button(frm, Menu.ImportDataBase_Web).Enabled, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub CreateTable_Yes_CreatesStructureAndReportsLicenseStatus()
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.Click("Ja"))
            Button(frm, Menu.CreateTable).PerformClick()
            ' Exactly one dialog is expected: the confirmation answered with Ja.
            Assert.That(dlg.Texts.Single(), Does.Contain("Datenbankstruktur erstellen?"))
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("benötigte Datenbank-Struktur vorhanden").And.Contain("keine Lizenz für MultiBaseCS"))
            ' Once the structure exists, creating the table is disabled again.
            Assert.That(Button(frm, Menu.CreateTable).Enabled, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub ReconnectProperties_StoresConnectionForNextStart()
        ' An empty INI, so the only connection afterwards is the one entered in the dialog.
        TestDatabase.WriteINI()
        Dim b As New Npgsql.NpgsqlConnectionStringBuilder(_Con)
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain,
              dlg As New DialogAnswers(DialogAnswers.Fill("txtServer", b.Host, "txtPort", b.Port.ToString(), "txtDataBase", b.Database, "txtUser", b.Username, "txtPassword", b.Password))
            Button(frm, Menu.Reconnect_Properties).PerformClick()
            ' A connection entered by hand is reported as coming from the registry.
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Windows-Registry (manuell konfiguriert)").And.Contain("Database=mbcs_lizenz_test"))
        End Using
        ' A new window stands for the next start, which must read the stored registry connection.
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Quelle der Lizenzverbindung: Windows-Registry").And.Contain("nicht die erforderliche Datenbankstruktur"))
        End Using
    End Sub

    <Test>
    Public Sub ConnectionFiles_UdlNamesDbmsAndConnectionStringFile()
        Dim b As New Npgsql.NpgsqlConnectionStringBuilder(_Con)
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "mbcs_udl")
        IO.Directory.CreateDirectory(dir)
        Dim udl As String = IO.Path.Combine(dir, "lizenz.udl")
        ' UDL files are written as Unicode text. The host and port go together into Data Source,
        ' and the database name goes into Location.
        IO.File.WriteAllText(udl, "[oledb]" & vbCrLf & "; Everything after this line is an OLE DB initstring" & vbCrLf &
                             "Provider=PostgreSQL OLE DB Provider;Data Source=" & b.Host & ":" & b.Port & ";Location=" & b.Database &
                             ";User ID=" & b.Username & ";Password=" & b.Password, Text.Encoding.Unicode)
        Dim db As New clsDataBaseLicense("MultiBaseCS", 400)
        db.SetConnectionFromFile(udl, True)
        Assert.That(db.Connection, [Is].Not.Null)
        ' The database name must be taken from the Location entry of the file.
        Assert.That(db.ConnectionDataBase, [Is].EqualTo("mbcs_lizenz_test"))

        ' A provider other than PostgreSQL must be refused, with its provider name in the
        ' exception message.
        IO.File.WriteAllText(udl, "[oledb]" & vbCrLf & "Provider=SQLOLEDB.1;Data Source=server;Initial Catalog=x", Text.Encoding.Unicode)
        Assert.That(Sub() db.SetConnectionFromFile(udl, True), Throws.TypeOf(Of NotSupportedException).With.Message.Contains("SQLOLEDB.1"))

        Dim pg As String = IO.Path.Combine(dir, "lizenz.postgresql")
        ' A plain connection string file, read with the other flag value.
        IO.File.WriteAllText(pg, _Con)
        db.SetConnectionFromFile(pg, False)
        Assert.That(db.Connection, [Is].Not.Null)
    End Sub

    <Test>
    Public Sub Proxysettings_StoresProxyForLicenseServerCalls()
        Dim setProxy As Action(Of Form) = Sub(f)
                                              ' First dialog: enable the proxy and fill in its
                                              ' address.
                                              DialogAnswers.AllControls(f).OfType(Of CheckBox)().Single().Checked = True
                                              DialogAnswers.Fill("txtAddress", "http://proxy.local:3128/")(f)
                                          End Sub
        Dim cancelOther As Action(Of Form) = Sub(f)
                                                 ' Second dialog: type a different address, then
                                                 ' cancel. The assertion below shows the cancelled
                                                 ' address is not stored.
                                                 DialogAnswers.AllControls(f).First(Function(c) c.Name = "txtAddress").Text = "http://other.local:8080/"
                                                 DialogAnswers.Click("Abbrechen")(f)
                                             End Sub
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(setProxy, cancelOther)
            Button(frm, Menu.Proxysettings).PerformClick()
            Button(frm, Menu.Proxysettings).PerformClick()
        End Using
        ' A new instance reads the proxy from the stored settings, so this checks what was
        ' persisted.
        Assert.That(New clsDataBaseLicense("MultiBaseCS", 400).Proxy.Address.ToString(), [Is].EqualTo("http://proxy.local:3128/"), "Abbrechen keeps the proxy")
        ' Clears the stored proxy so it does not affect later tests.
        Call New clsDataBaseLicense("MultiBaseCS", 400).SetProxyProperties(Nothing)
    End Sub

    <Test>
    Public Sub ExportDataBase_WritesIdentityOfCheckedDatabase()
        CreateStructure()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        ' The file dialog is answered with the temp path, and the success message with OK.
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.SaveAs(file), DialogAnswers.Click("OK"))
            Button(frm, Menu.ExportDataBase).PerformClick()
            Assert.That(dlg.Texts.Last(), Does.Contain("Export erfolgreich"))
        End Using
        Dim xml = XDocument.Load(file)
        Assert.That(xml.Root.Element("LicenseDataBase").Element("DataBase").Value, [Is].EqualTo("mbcs_lizenz_test"))
        ' The checksum is checked only for its fixed length of 64 characters.
        Assert.That(xml.Root.Element("LicenseDataBase").Element("CheckSum").Value, Has.Length.EqualTo(64))
    End Sub


    ''' <summary>Starts the licence-server stand-in and points the INI file at it.</summary>
    Private Function StartLicenseServer() As Process
        ' The executable path is resolved from the test directory, five levels up and then into
        ' the stubs folder.
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "..", "stubs", "LicenseServer", "bin", "Debug", "net48", "LicenseServer.exe"))
        ' Runs the server under mono with its listen address. Standard output is redirected so its
        ' first line can be read.
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ http://localhost:8097/") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the server writes its first line, which serves as the signal that it is
        ' listening before the window starts.
        p.StandardOutput.ReadLine()
        ' Replaces the INI, keeping the licence database connection and adding the licence
        ' server's address.
        TestDatabase.WriteINI("Default_ConnectionString_License=" & _Con, "LicenseServerURL=http://localhost:8097/")
        Return p
    End Function

    <Test>
    Public Sub ImportDataBaseWeb_KeyInWrongFormat_IsRejected()
        ' A key that does not match the expected format must be rejected with a format message. No
        ' server is started in this test.
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.Fill("txtValue", "KEIN-SCHLUESSEL"), DialogAnswers.Click("OK"))
            Button(frm, Menu.ImportDataBase_Web).PerformClick()
            Assert.That(dlg.Texts.Last(), Does.Contain("Falsches Format"))
        End Using
    End Sub

    <Test>
    Public Sub ImportDataBaseWebAndUpdate_LicenseServerRefuses()
        CreateStructure()
        Dim server As Process = StartLicenseServer()
        Try
            ' An upper-case GUID is used as the key. Three answers are given: the key input, then
            ' OK on each of two messages, so Texts(1) and Texts(2) are the two messages.
            Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.Fill("txtValue", Guid.NewGuid().ToString().ToUpper()), DialogAnswers.Click("OK"), DialogAnswers.Click("OK"))
                Button(frm, Menu.ImportDataBase_Web).PerformClick()
                Assert.That(dlg.Texts(1), Does.Contain("Fehler beim Import"))
                Button(frm, Menu.UpdateLicense).PerformClick()
                Assert.That(dlg.Texts(2), Does.Contain("Aktualisierung nicht erfolgreich"))
                Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("keine Lizenz für MultiBaseCS"))
            End Using
        Finally
            ' Kills the server even when an assertion fails, so the next run can use the same
            ' port.
            server.Kill()
        End Try
    End Sub

    <Test>
    Public Sub ImportDataBaseFile_UnverifiedLicenseFileIsRefused()
        CreateStructure()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "Lizenz.melrevikLicense")
        ' A licence file whose signature the import is expected not to accept.
        IO.File.WriteAllText(file, "<License><Product>MultiBaseCS</Product><Key>" & Guid.NewGuid().ToString() & "</Key><Signature>AAAA</Signature></License>")
        ' The file dialog is answered with the licence file's path.
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.SaveAs(file), DialogAnswers.Click("OK"))
            Button(frm, Menu.ImportDataBase_File).PerformClick()
            Assert.That(dlg.Texts.Last(), Does.Contain("Fehler beim Import"))
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("keine Lizenz für MultiBaseCS"))
        End Using
    End Sub

    <Test>
    Public Sub ErrorMessage_ShowsAnErrorWhoseCauseHasNoTrace()
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers(DialogAnswers.Click("OK"))
            Try
                Throw New InvalidOperationException("Lizenz nicht lesbar", New IO.IOException("Datei gesperrt"))
            Catch ex As Exception
                ' ShowErrorMessage is not public, so it is invoked through reflection. The
                ' exception is thrown and caught so that it carries a trace, while its inner
                ' exception never was thrown and has none.
                GetType(MultiBaseCS_Lizenzmanager.frmMain).GetMethod("ShowErrorMessage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {ex})
            End Try
            ' Both the outer and the inner message must reach the single dialog.
            Assert.That(dlg.Texts.Single(), Does.Contain("Lizenz nicht lesbar").And.Contain("Datei gesperrt"))
        End Using
    End Sub

    <Test>
    Public Sub StyleMenu_SwitchesSkinAndKeepsItForNextStart()
        ' The style enum's value doubles as the Id of its ribbon button.
        Dim black As Integer = NORNERIO.Standard.DevEx.clsRibbon.eStyles.Office2019Black
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Button(frm, black).PerformClick()
            Assert.That(DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName, [Is].EqualTo("Office 2019 Black"))
        End Using
        ' Resets the skin in memory, so the second window can only get it back from the stored
        ' setting.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = ""
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Assert.That(DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName, [Is].EqualTo("Office 2019 Black"))
            ' The chosen style's button must also show as pressed.
            Assert.That(DirectCast(Button(frm, black), BarBaseButtonItem).Down, [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub ShowHelp_OpensOnlineHelpInBrowser()
        Dim bin As String = IO.Path.Combine(IO.Path.GetTempPath(), "mbcs_browser")
        Dim log As String = IO.Path.Combine(bin, "url.txt")
        IO.Directory.CreateDirectory(bin)
        IO.File.Delete(log)
        IO.File.WriteAllText(IO.Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & log & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(bin, "xdg-open")).WaitForExit()
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & path)
        Try
            Using frm As New MultiBaseCS_Lizenzmanager.frmMain, dlg As New DialogAnswers()
                Button(frm, Menu.ShowHelp).PerformClick()
                ' Opening the help must not show any dialog.
                Assert.That(dlg.Texts, [Is].Empty)
            End Using
            ' The script runs in a separate process, so the test waits up to 50 × 100 ms = 5 s for
            ' the log file to appear.
            For i As Integer = 1 To 50
                If IO.File.Exists(log) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' The opened address must start with the program's web help path.
            Assert.That(IO.File.ReadAllText(log), Does.StartWith(New clsApplication().System.HelpPathWeb))
        Finally
            ' Restores PATH even when an assertion fails.
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
    End Sub
End Class
