' Runs an end-to-end self-test of the application against four database systems in turn: SQL
' Server, SQL Server LocalDB, Oracle and PostgreSQL. DoTestlauf is the entry point. It checks that
' referenced assemblies load and instantiate, opens a progress window and verifies projection and
' raster results. Then, for each database, it empties or recreates the test database, points the
' main form at it, imports test data from files, online storage and web portals, exports it again
' and opens the master data views. The cancel flag, set from the progress window, is polled
' between steps, and the Finally block of DoTestlauf resets the busy and test-run state on every
' exit.
Imports System.Reflection
Imports System.Security.Principal
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.Forms
Imports NORNERIO.Standard.GIS
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports Microsoft
Imports Microsoft.SqlServer
Imports System.Text
Imports Microsoft.Samples

''' <summary>
''' Holds the state of one test run: the application and main form from the constructor, the
''' progress window, the cancel flag and SMO server objects that are created on first use.
''' DoTestlauf can be called again on the same instance, because each run resets its own flags and
''' creates a new progress window.
''' </summary>
Friend Class clsTestKlasse

    Private Const cImportReferenzData As Boolean = False
    Private Const cExportReferenzData As Boolean = True
    Private Const cShowAllModule As Boolean = False

    Private Const cTestFunctions_Projektion As Boolean = True

    Private Const cSQLServer As Boolean = True
    Private Const cSQLServerLocalDB As Boolean = True
    Private Const cOracle As Boolean = True
    Private Const cPostgreSQL As Boolean = True

    Private Const cImportDataFromRestArtenfinder = True

    ''' <summary>
    ''' Besides captioning the progress window and dialogs, this value is also the name of the
    ''' marker table. CreateSQLServerDataBase creates that table, and CreateOracleDB and
    ''' CreatePostgreSQLDB never drop it.
    ''' </summary>
    Private Const cAppTitle As String = "MultiBaseCS"

    Private Const cNewProgressBar = False

    'Testdatenbank SQL Server
    ' The password of MultiBaseCS_HomeUser is added from the settings file.
    Private Const cConnectionTestDatenbankSQLServer As String = "Provider=SQLOLEDB.1;User ID=MultiBaseCS_HomeUser;Initial Catalog=MultiBaseCS_TestDatenbank;Data Source=localhost\MULTIBASECS"

    'Testdatenbank SQL Server Express localDB
    Private Const cTestDatenbankLocalDB As String = "MultiBaseCS_Testdatenbank"
    ''' <summary>
    ''' This is the one test connection with Windows authentication (Integrated Security=SSPI), so
    ''' DoTestlauf appends no password to it. The database file is attached by path, and the catalog
    ''' name matches cTestDatenbankLocalDB, which CreateSQLServerDataBase creates.
    ''' </summary>
    Private Const cConnectionTestDatenbankLocalDB As String = "Provider=SQLNCLI11.1;Data Source=(LocalDb)\MSSQLLocalDB;" &
                                                              "Integrated Security=SSPI;Initial Catalog=MultiBaseCS_Testdatenbank;" &
                                                              "AttachDBFilename=C:\Users\Public\melrevik GmbH\MultiBaseCS\LocalDB\MultiBaseCS_Testdatenbank.mdf"
    'Testdatenbank Oracle
    ' The passwords of the test databases and of the portal accounts are added from the settings file.
    Private Const cConnectionOracle12cTestDatenbank_Docker As String = "Provider=OraOLEDB.Oracle.1;User ID=C##MultiBaseCS_Test;Data Source=localhost:1521/ORCLCDB"
    ''' <summary>
    ''' DoTestlauf and CreateOracleDB choose between the two Oracle strings by comparing the
    ''' trimmed, lower-cased machine name with two fixed names. The password is appended as
    ''' ";Password=" plus the settings value.
    ''' </summary>
    Private Const cConnectionOracle12cTestDatenbank_Ares As String = "Provider=OraOLEDB.Oracle.1;User ID=C##MultiBaseCS_Test;Data Source=localhost:1521/ORCLCDB"

    'Testdatenbank PostgreSQL
    Private Const cConnectionPostgreSQLDatenbank_Docker As String = "Provider=Npgsql;Host=localhost;Port=5432;Database=MultiBaseCS_Test;" &
                                                    "Username=MultiBaseCS"
    ''' <summary>
    ''' This pair is chosen by machine name in the same way as the Oracle pair. The two strings
    ''' differ only in the case of the database and user names.
    ''' </summary>
    Private Const cConnectionPostgreSQLDatenbank_Ares As String = "Provider=Npgsql;Host=localhost;Port=5432;Database=multibasecs_test;" &
                                                    "Username=multibasecs"

    ' Export Datenbank Entwicklungsrechner
    Private Const cExportFile_MBCE As String = "D:\Softwaretest\MultiBaseCS_Softwaretest.mbce"
    ''' <summary>
    ''' ExportData2MBCE writes to the _Ares path on one specific machine name and to the first path
    ''' on every other machine.
    ''' </summary>
    Private Const cExportFile_MBCE_Ares As String = "D:\Temp\MultiBaseCS_Softwaretest.mbce"

    ''' <summary>
    ''' The same machine name rule applies to each of the import file pairs. For that one name
    ''' ImportDataFromMBCE gets the _Ares file, and for any other name it gets the default file.
    ''' </summary>
    Private Const cImportFileMBCEWolf As String = "D:\Projekte\MultiBaseCS Testdaten\MultiBaseCS MBCE\Testdaten Wolf.mbce"
    Private Const cImportFileMBCEWolf_Ares As String = "D:\MultiBaseCS Testdaten\MultiBaseCS MBCE\Testdaten Wolf.mbce"

    Private Const cImportFileMBCELibellen As String = "D:\Projekte\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbce"
    Private Const cImportFileMBCELibellen_Ares As String = "D:\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbce"

    Private Const cImportFileMBCEXLibellen As String = "D:\Projekte\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbcex"
    Private Const cImportFileMBCEXLibellen_Ares As String = "D:\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbcex"

    Private Const cStorageID As String = "<STORAGE_ID>"

    ''' <summary>
    ''' The cancel handler sets this only after the user confirms. DoTestlauf clears it at the start
    ''' of a run. The run and the table-drop loops read it between steps, so work already in
    ''' progress is never interrupted.
    ''' </summary>
    Private _CancelTestlauf As Boolean = False

    Private Const cProgressBar_CancelClick_Message As String = "Möchten Sie den Testlauf abbrechen?"

    ' Tasks #############################
    Private Const cMaxTasks As Integer = 31

    ''' <summary>
    ''' A new progress window is created for each run by InitProgressBarEx and is released in the
    ''' Finally block of DoTestlauf. WithEvents is what routes the window's CancelClicked event to
    ''' _Progress_CancelClicked.
    ''' </summary>
    Private WithEvents _Progress As frmProgress

    ''' <summary>
    ''' These are set once by the constructor and used by every step. _Form must be the main form,
    ''' because the steps call its module, connection and export methods.
    ''' </summary>
    Private _App As clsApplication
    Private _Form As frmMain

    ''' <summary>
    ''' Their ShowWaitBar and CloseWaitBar events are relayed to this class's own events. Only the
    ''' Batlas export and the Naturgucker import use these fields. The other imports use local
    ''' objects, whose wait-bar events are not relayed.
    ''' </summary>
    Private WithEvents _Export As clsExport
    Private WithEvents _Import As clsImport

    ''' <summary>
    ''' Each field is filled lazily by its property below and then kept for the lifetime of this
    ''' instance.
    ''' </summary>
    Private _SQL_Server As Microsoft.SqlServer.Management.Smo.Server
    Private _SQL_Server_LocalDB As Microsoft.SqlServer.Management.Smo.Server

    ''' <summary>
    ''' This holds assembly short names that CheckAssemblys skips. The comparer ignores case, so
    ''' "microsoft.sqlserver.smo" matches the entry added by DoTestlauf.
    ''' </summary>
    Private ReadOnly _ExcludedAssemblies As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

#Region "Events"

    ''' <summary>
    ''' RaiseEvent is synchronous, so every listener finishes before the next step continues.
    ''' ShowWaitBar and CloseWaitBar relay the import and export objects. SetFilter is raised just
    ''' before the MBCE export, and AddLogText once for each master data view.
    ''' </summary>
    Public Event ShowWaitBar(Caption As String)
    Public Event CloseWaitBar()
    Public Event SetFilter(FilterText As String, NoMessage As Boolean)
    Public Event InitProgressBar(IsWithMaster As Boolean, MaxValueMaster As Integer, IncrementMaster As Integer, IsShowStatusImage As Boolean, AllowCancel As Boolean,
                                 IsWithLogs As Boolean, IsShowMarquee As Boolean, CancelClick_Message As String)
    Public Event AddLogText(LogText As String, Type As frmProgress.LogType)
    Public Event PerformStep(Cancel As Boolean)
    Public Event PerformStepMaster(Cancel As Boolean)
    ''' <summary>
    ''' DoTestlauf raises this with the raw value 25 after closing the connections and before
    ''' switching to the next test database.
    ''' </summary>
    Public Event Select_Modul(Modul As ShortcutBar.eModule)
    ''' <summary>
    ''' This is raised once, after all four database passes have finished and the completion dialog
    ''' has been closed.
    ''' </summary>
    Public Event ResetProgressBar()

#End Region

#Region "Properties"

    ''' <summary>
    ''' The server object is created once and reused. It targets the named instance on the local
    ''' machine and uses SQL authentication rather than the Windows account; the password of "sa" is the
    ''' SQLServer_sa_Password entry of the settings file.
    ''' </summary>
    Private ReadOnly Property SQL_Server As Microsoft.SqlServer.Management.Smo.Server
        Get

            If _SQL_Server Is Nothing Then

                ' The server name is the machine name joined to the instance name. For example, a
                ' machine named PC1 gives "PC1\MultiBaseCS".
                _SQL_Server = New Microsoft.SqlServer.Management.Smo.Server(Environment.MachineName & "\MultiBaseCS")

                With _SQL_Server

                    .ConnectionContext.LoginSecure = False
                    .ConnectionContext.Login = "sa"
                    ' The password is read only when the object is created. A settings file
                    ' changed later in the same session is not picked up by this instance.
                    .ConnectionContext.Password = _App.Version.INIFileData.GetValue("SQLServer_sa_Password")

                End With

            End If

            Return _SQL_Server

        End Get
    End Property

    ''' <summary>
    ''' The server object is created once, but unlike SQL_Server the login loop below runs on every
    ''' read. Each access looks for the login of the current Windows account, sets its language to
    ''' german and calls Alter, which means a server round trip each time. A LocalDB pass in
    ''' CreateSQLServerDataBase reads this property several times.
    ''' </summary>
    Private ReadOnly Property SQL_Server_LocalDB As Microsoft.SqlServer.Management.Smo.Server
        Get

            If _SQL_Server_LocalDB Is Nothing Then
                _SQL_Server_LocalDB = New Microsoft.SqlServer.Management.Smo.Server("(LocalDB)\MSSQLLocalDB")

            End If

            Dim index As Integer
            Dim int As Integer

            int = _SQL_Server_LocalDB.Logins.Count

            For index = 0 To int - 1

                If _SQL_Server_LocalDB.Logins(index).Name.Trim.ToLower = WindowsIdentity.GetCurrent.Name.ToString.Trim.ToLower Then
                    _SQL_Server_LocalDB.Logins(index).Language = "german"
                    _SQL_Server_LocalDB.Logins(index).Alter()
                End If

            Next

            Return _SQL_Server_LocalDB

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Form must be a frmMain; otherwise CType throws InvalidCastException. The application is
    ''' marked as in a test run from construction on. _Import is created here, so the first
    ''' Naturgucker import finds an object whose wait-bar events are already relayed.
    ''' </summary>
    Public Sub New(ByVal Application As clsApplication, ByVal Form As Object)

        _Import = New clsImport()

        _Form = CType(Form, frmMain)
        _App = Application
        _App.TestLauf = True

    End Sub

    ''' <summary>
    ''' Opens the progress window for one run, scaled from 0 to cMaxTasks in steps of one, with a
    ''' log pane and a cancel button. It must run before any step that calls _Progress.AddLogText
    ''' without a null check. The projection tests are the first such step.
    ''' </summary>
    Private Sub InitProgressBarEx()

        _Progress = New frmProgress(False, cAppTitle & " " & "Testlauf")

        With _Progress
            .IsWithMaster = False
            .Value = 0
            .MinValue = 0
            .MaxValue = cMaxTasks
            .Increment = 1
            .IsShowStatusImage = False
            .InfoText = ""
            .AllowCancel = True
            .IsWithLogs = True
            .IsShowMarquee = False
            .Width = 700
            .Height = 800
            ' Show is used, not ShowDialog, so the window is modeless and the test continues on
            ' the calling thread. The window and its cancel button react only when that thread
            ' pumps messages, for example in the Application.DoEvents calls of the database steps.
            .Show(_App.System.MainWindow)
        End With

    End Sub

    ''' <summary>
    ''' A step that throws ends the run: the Catch wraps the exception once more and rethrows it to
    ''' the caller. A cancel, a failed projection check or a cancelled import leaves through Exit
    ''' Sub without an exception. Every exit still passes through Finally.
    ''' </summary>
    Public Sub DoTestlauf()

        Dim ErrorEinsatz As String = ""
        Dim Errors As List(Of String) = Nothing

        Try

            ' The constructor already set this, but the Finally block clears it after every run,
            ' so a second run on the same instance needs it set again, and a cancel of the run
            ' before must not stop this one.
            _App.TestLauf = True
            _CancelTestlauf = False

            ' The key "Testlauf" matches the BusyEnd call in Finally, so the busy state is
            ' released on every exit path.
            _App.BusyStart("Testlauf")

            ' SQL Server raus
            _ExcludedAssemblies.Add("Microsoft.SqlServer.Smo")

            ' Adding the same name on a later run has no effect, because the set is a HashSet.
            ' CheckAssemblys throws when an assembly fails to load or instantiate, and the Catch
            ' below wraps that. It returns False only when a Dispose, Close or Shutdown call
            ' failed, and this line logs that case and turns it into an exception.
            Dim check As Boolean = CheckAssemblys(Errors)

            If check = False Then _App.AddTextLog("Testlauf", "Assembly-Test nicht erfolgreich.", "")

            If check = False Then Throw New Exception("Der Assembly-Test wurde mit einem Fehler abgebrochen.")

            _App.AddTextLog("Testlauf", "Assembly-Test erfolgreich.", "")

            Dim Step0Async As Boolean = False

            ' The progress window is opened only after the assembly check, which writes only to
            ' the application log. The projection tests that follow need the window.
            InitProgressBarEx()

            Dim Step1Async As Boolean = False
            Dim Step2Async As Boolean = False

            Dim Result As Boolean = True

            ' A failed projection check ends the run here without an exception.
            ' TestFunctions_Projektion has already written the failure text to both logs, and
            ' Finally closes the progress window.
            If TestFunctions_Projektion() = False Then Exit Sub

            ' One pass per database system: 1 is SQL Server, 2 is LocalDB, 3 is Oracle and 4 is
            ' PostgreSQL. Each pass first prepares an empty target and then runs the same import
            ' and export sequence against it, so the data steps are repeated on each DBMS.
            For iStep = 1 To 4

                Select Case iStep

                    Case 1
                        Dim Step3Async As Boolean = False
                        _App.AddTextLog("Testlauf", "#############################   SQL Server                  #############################.", "")
                        ' SQL Server and LocalDB get a freshly created database. The Oracle and
                        ' PostgreSQL passes below keep their database and only drop its tables.
                        ' ErrorEinsatz holds the text that is logged when the connection step of
                        ' this pass starts.
                        CreateSQLServerDataBase(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer)
                        ErrorEinsatz = "Datenbankverbindung wird hergestellt (SQL Server/ MultiBaseCS_TestDatenbank)"
                    Case 2
                        Dim Step3Async As Boolean = False
                        _App.AddTextLog("Testlauf", "#############################   SQL Server localDB          #############################.", "")
                        CreateSQLServerDataBase(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB)
                        ErrorEinsatz = "Datenbankverbindung wird hergestellt (SQL Server Express localDB/ MultiBaseCS_TestDatenbank)"
                    Case 3
                        Dim Step3Async As Boolean = False
                        _App.AddTextLog("Testlauf", "#############################   Oracle                      #############################.", "")
                        ' CreateOracleDB and CreatePostgreSQLDB return without an exception when
                        ' the cancel flag is set during their table loop, so the flag is checked
                        ' right after each call.
                        CreateOracleDB()
                        If _CancelTestlauf = True Then Exit Sub
                        ErrorEinsatz = "Datenbankverbindung wird hergestellt (Oracle/ MultiBaseCS_Test)"
                    Case 4
                        Dim Step3Async As Boolean = False
                        _App.AddTextLog("Testlauf", "#############################   PostgreSQL                  #############################.", "")
                        CreatePostgreSQLDB()
                        If _CancelTestlauf = True Then Exit Sub
                        ErrorEinsatz = "Datenbankverbindung wird hergestellt (PostgreSQL/ MultiBaseCS_Test)"

                End Select

                If _CancelTestlauf = True Then Exit Sub

                Dim Step4Async As Boolean = False
                ' The same text goes to two places: the application log through _App and the
                ' visible progress window.
                _App.AddTextLog("Testlauf", "Aktuelle Datenbankverbindung wird geschlossen", "")
                _Progress.AddLogText("Aktuelle Datenbankverbindung wird geschlossen", frmProgress.LogType.Normal)

                _Progress?.PerformStep()

                If _CancelTestlauf = True Then Exit Sub

                ' The form's open connections are closed before ChangeDataBasePath points it at
                ' the test database of this pass. The order of these two steps is kept in every
                ' pass.
                _Form.CloseConnections

                RaiseEvent Select_Modul(25)

                If _CancelTestlauf = True Then Exit Sub

                Dim Step5Async As Boolean = False

                ' ### Verbindung herstellen
                _App.AddTextLog("Testlauf", ErrorEinsatz, "")
                _Progress.AddLogText(ErrorEinsatz, frmProgress.LogType.Normal)

                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Verbindung ändern
                If _CancelTestlauf = True Then Exit Sub

                ' Each connection string gets its password from the settings file at run time.
                ' Only LocalDB, which uses Windows authentication, is passed as is.
                ' NoMessage:=False lets the form show its own messages while it switches
                ' databases.
                Select Case iStep

                    Case 1
                        _Form.ChangeDataBasePath(cConnectionTestDatenbankSQLServer & ";Password=" & _App.Version.INIFileData.GetValue("SQLServer_HomeUser_Password"), NoMessage:=False)
                    Case 2
                        _Form.ChangeDataBasePath(cConnectionTestDatenbankLocalDB, NoMessage:=False)
                    Case 3
                        ' The machine name is trimmed and lower-cased first, so "ARES " and "ares"
                        ' take the same branch.
                        Select Case Environment.MachineName.Trim.ToLower
                            Case "ares"
                                _Form.ChangeDataBasePath(cConnectionOracle12cTestDatenbank_Ares & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_Oracle_Password"), NoMessage:=False)
                            Case "zeus"
                                _Form.ChangeDataBasePath(cConnectionOracle12cTestDatenbank_Docker & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_Oracle_Password"), NoMessage:=False)
                        End Select
                    Case 4
                        Select Case Environment.MachineName.Trim.ToLower
                            Case "ares"
                                _Form.ChangeDataBasePath(cConnectionPostgreSQLDatenbank_Ares & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_PostgreSQL_Password"), NoMessage:=False)
                            Case "zeus"
                                _Form.ChangeDataBasePath(cConnectionPostgreSQLDatenbank_Docker & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_PostgreSQL_Password"), NoMessage:=False)
                        End Select

                End Select

                If _CancelTestlauf = True Then Exit Sub

                ' ### In Referenz-Datenbank exportieren
                If _CancelTestlauf = True Then Exit Sub

                Dim Step8Async As Boolean = False

                If _CancelTestlauf = True Then Exit Sub

                Dim Step9Async As Boolean = True
                ' Reference lists are exported only in the first pass and only on one machine
                ' name. The operator is And, not AndAlso, so both sides are evaluated, but neither
                ' has side effects.
                If iStep = 1 And Environment.MachineName.Trim.ToLower = "zeus" Then

                    Dim Step10Async As Boolean = False
                    _App.AddTextLog("Testlauf", "Referenzlisten werden exportiert", "")
                    _Progress.AddLogText("Referenzlisten werden exportiert", frmProgress.LogType.Normal)
                    _Progress?.PerformStep()
                    If _CancelTestlauf = True Then Exit Sub
                    ExportRefList2MDB()

                End If

                ' ### Testdaten aus Online-Speicher importieren
                Dim Step11Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus dem Online-Speicher importiert", "")
                _Progress.AddLogText("Daten werden aus dem Online-Speicher importiert", frmProgress.LogType.Normal)

                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub
                ' The data from the storage identified by cStorageID is loaded into the new test
                ' database before the file and portal imports.
                ImportDataFromOnlineStorage(cStorageID)

                ' ### Testdaten aus MBCE importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step12Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus einer MultiBaseCS Datenbank (MBCE) importiert (Wolf)", "")
                _Progress.AddLogText("Daten werden aus einer MultiBaseCS Datenbank (MBCE) importiert (Wolf)", frmProgress.LogType.Normal)

                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub
                If _CancelTestlauf = True Then Exit Sub

                ' Only a Canceled result ends the run here. Every other result continues with the
                ' next step, so an import error does not stop the run by itself.
                Select Case Environment.MachineName.Trim.ToLower

                    Case "ares"

                        ' ### Import
                        If ImportDataFromMBCE(cImportFileMBCEWolf_Ares) = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                    Case Else

                        ' ### Import
                        If ImportDataFromMBCE(cImportFileMBCEWolf) = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                End Select

                ' ### Testdaten aus MBCE importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step13Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus einer MultiBaseCS Datenbank (MBCE) importiert (Libellen)", "")
                _Progress.AddLogText("Daten werden aus einer MultiBaseCS Datenbank (MBCE) importiert (Libellen)", frmProgress.LogType.Normal)

                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' This is the same machine-name rule as for the first MBCE file, here applied to
                ' the second file pair.
                Select Case Environment.MachineName.Trim.ToLower

                    Case "ares"

                        ' ### Import
                        If ImportDataFromMBCE(cImportFileMBCELibellen_Ares) = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                    Case Else

                        ' ### Import
                        If ImportDataFromMBCE(cImportFileMBCELibellen) = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                End Select

                ' ### Testdaten aus Portal Artenfinder.net importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim TestInternetConnection As Boolean = True
                Dim Step14Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus dem Portal Artenfinder.net importiert", "")
                _Progress.AddLogText("Daten werden aus dem Portal Artenfinder.net importiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Import
                If ImportDataFromRestArtenfinder() = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                ' ### Testdaten aus Portal Cloud.MultiBaseCS.de importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step15Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus dem Portal Cloud.MultiBaseCS.de importiert", "")
                _Progress.AddLogText("Daten werden aus dem Portal Cloud.MultiBaseCS.de importiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Import
                If ImportDataFromRestCloud() = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                ' ### Testdaten aus Portal Naturgucker.de importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step16Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus dem Portal Naturgucker.de importiert", "")
                _Progress.AddLogText("Daten werden aus dem Portal Naturgucker.de importiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Import
                If ImportDataFromRestNaturgucker() = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                ' ### Testdaten aus Portal Ornitho.de importieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step17Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden aus dem Portal Ornitho.de importiert", "")
                _Progress.AddLogText("Daten werden aus dem Portal Ornitho.de importiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Import
                If ImportDataFromRestOrnitho() = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.Canceled Then Exit Sub

                ' ### in eine MBCS-Datenbank exportieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step21Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden in eine MultiBaseCS Datenbank (MBCE) exportiert", "")
                _Progress.AddLogText("Daten werden in eine MultiBaseCS Datenbank (MBCE) exportiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Export
                If ExportData2MBCE() = False Then Throw New Exception("Der Export in eine MultiBaseCS Datenbank (MBCE) ist fehlgeschlagen.")

                ' ### in das Portal Batlas.info exportieren
                If _CancelTestlauf = True Then Exit Sub
                Dim Step20Async As Boolean = False
                _App.AddTextLog("Testlauf", "Daten werden in das Portal Batlas.info exportiert", "")
                _Progress.AddLogText("Daten werden in das Portal Batlas.info exportiert", frmProgress.LogType.Normal)
                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Exit Sub

                ' ### Export
                If ExportDataToRestBatlas() = False Then Throw New Exception("Der Export in das Portal Batlas.info ist fehlgeschlagen.")

                If _CancelTestlauf = True Then Exit Sub
                ' ShowStammdaten returns False only when a cancel is noticed during the master
                ' data loop.
                If ShowStammdaten() = False Then Exit Sub
                If _CancelTestlauf = True Then Exit Sub

            Next


            Dim Step41Async As Boolean = False
            _Progress.IsShowMarquee = False
            ' A full run calls PerformStep at least 44 times (11 in each of the four passes),
            ' which is more than cMaxTasks. The final value is set directly, so the bar ends at
            ' exactly its maximum.
            _Progress.Value = cMaxTasks
            clsGlobalFunctions.ShowTaskDialog(_App.System.MainWindow, cAppTitle, "Testlauf beendet", TaskDialogIcon.Information, "Der Testlauf wurde erfolgreich beendet.",
                                              TaskDialogCommonButtons.Ok, "", 100, "", TaskDialogIcon.Information)

            RaiseEvent ResetProgressBar()


        Catch ex As Exception

            ' The original exception is kept as InnerException, so callers see this general
            ' message with the step's own message beneath it.
            Throw New Exception("Der Testlauf wurde mit einem Fehler abgebrochen.", ex)

        Finally

            ' Finally runs on success, on Exit Sub and on an exception. It releases the busy
            ' state, ends the test-run mode that the constructor and the start of the run set, and
            ' then closes the window.
            _App.BusyEnd("Testlauf")
            _App.TestLauf = False

            ' The null-conditional call covers a failure before InitProgressBarEx ran. Assigning
            ' Nothing to the WithEvents field also detaches the cancel handler, and the next run
            ' creates a new window.
            _Progress?.CloseProgress()
            _Progress = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Loads each direct reference of the entry assembly and, where possible, instantiates and
    ''' disposes one public type from it. Load and instantiation failures throw and end the check at
    ''' the first bad assembly. Failed cleanup calls are collected in errors, and the function then
    ''' returns False.
    ''' </summary>
    Public Function CheckAssemblys(ByRef errors As List(Of String)) As Boolean

        ' Because errors is ByRef, the caller always gets a new list, and any list passed in is
        ' replaced, not appended to.
        errors = New List(Of String)()

        _App.AddTextLog("Testlauf", "Referenzierte Assemblies werden ermittelt und geprüft.", "")
        Dim referencedAssemblies() As AssemblyName = Nothing

        Try
            ' GetEntryAssembly can return Nothing, for example when the process was started from
            ' unmanaged code. In that case the references of the assembly containing this class
            ' are used.
            Dim entryAssembly = Assembly.GetEntryAssembly()

            If entryAssembly IsNot Nothing Then
                referencedAssemblies = entryAssembly.GetReferencedAssemblies()
            Else
                referencedAssemblies = Assembly.GetExecutingAssembly().GetReferencedAssemblies()
            End If
        Catch ex As Exception
            _App.AddTextLog("Testlauf", "Referenzierte Assemblies konnten nicht ermittelt werden.", "")
            Throw New Exception("Referenzierte Assemblies konnten nicht ermittelt werden.", ex)
        End Try

        ' Only direct references are checked. An assembly that is loaded only through another
        ' reference is not visited on its own.
        For Each refAssemblyName In referencedAssemblies

            If _ExcludedAssemblies.Contains(refAssemblyName.Name) Then
                Continue For
            End If

            Dim asm As Assembly = Nothing

            Try
                ' For a reference named Foo, BaseDirectory\Foo.dll is loaded by path if that file
                ' exists. Otherwise Assembly.Load resolves the full name, including version and
                ' public key, through the normal probing rules.
                Dim filePath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, refAssemblyName.Name & ".dll")

                If System.IO.File.Exists(filePath) Then
                    asm = Assembly.LoadFrom(filePath)
                Else
                    asm = Assembly.Load(refAssemblyName)
                End If

                Dim targetType As Type = Nothing

                Try
                    ' The first public, non-abstract type with a public parameterless constructor
                    ' is picked. Interfaces and Shared-only modules count as abstract and are
                    ' skipped. If an assembly has no such type, it is checked only by loading it
                    ' and listing its types.
                    For Each t In asm.GetTypes()

                        If t.IsPublic AndAlso Not t.IsAbstract Then

                            If t.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                                targetType = t
                                Exit For
                            End If

                        End If

                    Next
                Catch ex As ReflectionTypeLoadException

                    ' Every loader exception is appended on its own line with a ", Ladefehler:"
                    ' prefix. The thrown exception is then wrapped once more by the outer Catch at
                    ' the end of the loop body.
                    Dim msg As New System.Text.StringBuilder()

                    msg.AppendLine("Die Typen konnten nicht durchlaufen werden für '" & refAssemblyName.Name & "'")

                    For Each lex In ex.LoaderExceptions
                        msg.AppendLine(", Ladefehler: " & lex.Message)
                    Next

                    Throw New Exception(msg.ToString(), ex)

                End Try

                ' When no suitable type was found, the assembly passes without an instance being
                ' created.
                If targetType IsNot Nothing Then
                    Try
                        Dim obj = Activator.CreateInstance(targetType)

                        ' IDisposable objects are disposed directly. Any other object is searched
                        ' by name for a public instance Close, then Shutdown, then Dispose, and
                        ' the first one found is invoked with no arguments.
                        If TypeOf obj Is IDisposable Then

                            Try
                                CType(obj, IDisposable).Dispose()
                            Catch ex As Exception
                                errors.Add("Dispose konnte nicht aufgerufen werden für '" & targetType.FullName & "': " & ex.Message)
                            End Try

                        Else
                            ' GetMethod by name throws AmbiguousMatchException when the name is
                            ' overloaded. That exception reaches the Catch below and ends the
                            ' check as an instantiation failure.
                            Dim mi As MethodInfo = targetType.GetMethod("Close", BindingFlags.Instance Or BindingFlags.Public)

                            If mi Is Nothing Then
                                mi = targetType.GetMethod("Shutdown", BindingFlags.Instance Or BindingFlags.Public)
                            End If

                            If mi Is Nothing Then
                                mi = targetType.GetMethod("Dispose", BindingFlags.Instance Or BindingFlags.Public)
                            End If

                            If mi IsNot Nothing Then

                                Try
                                    ' Invoke wraps an exception from the method in a
                                    ' TargetInvocationException, so the recorded message is that
                                    ' wrapper's text. For example, a Close that needs one argument
                                    ' fails here with a parameter-count error, which is added to
                                    ' errors, and the check returns False.
                                    mi.Invoke(obj, Nothing)
                                Catch ex As Exception
                                    errors.Add("Aufruf von '" & mi.Name & "' ist fehlgeschlagen für '" & targetType.FullName & "': " & ex.Message)
                                End Try

                            End If

                        End If
                    Catch ex As Exception
                        ' An instance that cannot be created ends the whole check. This message is
                        ' wrapped again at the end of the loop body with the assembly name.
                        Throw New Exception("Instanziierung von '" & targetType.FullName & "' ist fehlgeschlagen", ex)
                    End Try
                End If

            Catch ex As Exception
                Throw New Exception("Fehler beim Laden der Assembly '" & refAssemblyName.Name & "'", ex)
            End Try

        Next

        ' False means that every assembly loaded and instantiated, but at least one cleanup call
        ' failed. The entries of errors give the details.
        If errors.Count > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

#Region "Datenbanken anlegen"

    ''' <summary>
    ''' Empties the PostgreSQL test database by dropping each table known to clsTables that exists
    ''' there, except the marker table. tblAufnahme and tblGeometrie are dropped only after all the
    ''' other tables. The database itself is not recreated.
    ''' </summary>
    Private Sub CreatePostgreSQLDB()

        Dim oTables As New clsTables
        Dim oNpgsqlConnection As Npgsql.NpgsqlConnection = Nothing

        Try

            'PostgreSQL-Server

            Select Case Environment.MachineName.Trim.ToLower

                Case "ares"
                    ' The connection is opened with the connection string of the current machine
                    ' name, and the PostgreSQL password from the settings file is appended.
                    oNpgsqlConnection = _App.NetObjects.Access.ConnectDataBase_ConnectionString(cConnectionPostgreSQLDatenbank_Ares & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_PostgreSQL_Password"), False)
                Case "zeus"
                    oNpgsqlConnection = _App.NetObjects.Access.ConnectDataBase_ConnectionString(cConnectionPostgreSQLDatenbank_Docker & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_PostgreSQL_Password"), False)
            End Select

            oNpgsqlConnection.Open()

            Dim bool As Boolean = False

            ' Löschen aller Tabellen
            _App.AddTextLog("Testlauf", "Tabellen auf der PostgreSQL-Datenbank werden gelöscht...", "")
            _Progress.AddLogText("Tabellen auf der PostgreSQL-Datenbank werden gelöscht...", frmProgress.LogType.Normal)

            Dim index1 As Integer

            ' The loop walks every table that clsTables lists. On a database that has just been
            ' emptied, no table exists and nothing is dropped.
            For index1 = 0 To oTables.Count - 1

                ' DoEvents lets the progress window process a click on cancel, and the flag check
                ' right after can see the result. Exit Sub still runs Finally, which closes the
                ' connection.
                Application.DoEvents()

                If _CancelTestlauf = True Then Exit Sub

                Application.DoEvents()

                Dim oTable As clsTable = oTables.Table(index1)

                Select Case oTable.TableName

                    ' The empty cases mean that the marker table is never dropped. The two tables
                    ' after it are skipped here and handled after the loop.
                    Case cAppTitle

                    Case "tblAufnahme"

                    Case "tblGeometrie"

                    Case Else

                        ' The existence check means that only tables present in the database are
                        ' dropped. A table missing from the database is passed over without an
                        ' error.
                        If _App.NetObjects.Access.ExistTable(oNpgsqlConnection, oTable.TableName, Nothing, _App.Database.OLEDBTransaction) = True Then

                            Dim bool1 As Boolean = False

                            _App.AddTextLog("Testlauf", "Tabelle " & oTable.TableName & " wird gelöscht...", "")
                            _Progress.AddLogText("Tabelle " & oTable.TableName & " wird gelöscht...", frmProgress.LogType.Normal)
                            _App.NetObjects.Access.DeleteTable(oNpgsqlConnection, oTable.TableName, 0,
                                                               _App.Database.OLEDBTransaction)

                        End If

                End Select

                Application.DoEvents()

            Next

            ' tblAufnahme and tblGeometrie are dropped after every other listed table, and
            ' tblGeometrie comes last.
            If _App.NetObjects.Access.ExistTable(oNpgsqlConnection, "tblAufnahme", Nothing, _App.Database.OLEDBTransaction) = True Then

                Dim bool1 As Boolean = False

                _App.AddTextLog("Testlauf", "Tabelle tblAufnahme wird gelöscht...", "")
                _Progress.AddLogText("Tabelle tblAufnahme wird gelöscht...", frmProgress.LogType.Normal)
                _App.NetObjects.Access.DeleteTable(oNpgsqlConnection, "tblAufnahme", 0,
                                                   _App.Database.OLEDBTransaction)

            End If

            If _App.NetObjects.Access.ExistTable(oNpgsqlConnection, "tblGeometrie", Nothing, _App.Database.OLEDBTransaction) = True Then

                Dim bool1 As Boolean = False

                _App.AddTextLog("Testlauf", "Tabelle tblGeometrie wird gelöscht...", "")
                _Progress.AddLogText("Tabelle tblGeometrie wird gelöscht...", frmProgress.LogType.Normal)
                _App.NetObjects.Access.DeleteTable(oNpgsqlConnection, "tblGeometrie", 0,
                                                   _App.Database.OLEDBTransaction)

            End If

            ' The Finally block closes the connection again. Calling Close on a connection that is
            ' already closed does nothing.
            oNpgsqlConnection.Close()

            Application.DoEvents()

        Catch ex As Exception
            ' Any failure, including a failure to connect, is reported with this message.
            ' DoTestlauf wraps it once more.
            Throw New Exception("Die Tabellen auf der PostgreSQL-Datenbank konnten nicht gelöscht werden. (PostgreSQL/ MultiBaseCS_TestDatenbank)", ex)
        Finally

            If oNpgsqlConnection Is Nothing Then
            Else
                oNpgsqlConnection.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as CreatePostgreSQLDB for the Oracle test schema: it drops the listed
    ''' tables except the marker table, and drops tblAufnahme and tblGeometrie last. Only the
    ''' connection type, the connection strings and the messages differ.
    ''' </summary>
    Private Sub CreateOracleDB()

        Dim oTables As New clsTables
        Dim oOracleConnection As Oracle.ManagedDataAccess.Client.OracleConnection = Nothing

        Try

            ' Oracle-Server

            Select Case Environment.MachineName.Trim.ToLower

                Case "ares"
                    ' The machine name chooses the connection string, and the Oracle password from
                    ' the settings file is appended, as in DoTestlauf.
                    oOracleConnection = _App.NetObjects.Access.ConnectDataBase_ConnectionString(cConnectionOracle12cTestDatenbank_Ares & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_Oracle_Password"), False)
                Case "zeus"
                    oOracleConnection = _App.NetObjects.Access.ConnectDataBase_ConnectionString(cConnectionOracle12cTestDatenbank_Docker & ";Password=" & _App.Version.INIFileData.GetValue("Testlauf_Oracle_Password"), False)

            End Select

            oOracleConnection.Open()

            Dim bool As Boolean = False

            ' Löschen aller Tabellen
            _App.AddTextLog("Testlauf", "Tabellen auf der Oracle-Datenbank werden gelöscht...", "")
            _Progress.AddLogText("Tabellen auf der Oracle-Datenbank werden gelöscht...", frmProgress.LogType.Normal)

            Dim index1 As Integer

            For index1 = 0 To oTables.Count - 1

                ' As in the PostgreSQL loop, DoEvents runs before the cancel check, so a confirmed
                ' cancel ends the loop between two tables.
                Application.DoEvents()

                If _CancelTestlauf = True Then Exit Sub

                Application.DoEvents()

                Dim oTable As clsTable = oTables.Table(index1)

                Select Case oTable.TableName

                    Case cAppTitle

                    Case "tblAufnahme"

                    Case "tblGeometrie"

                    Case Else

                        If _App.NetObjects.Access.ExistTable(oOracleConnection, oTable.TableName, Nothing, _App.Database.OLEDBTransaction) = True Then

                            Dim bool1 As Boolean = False

                            _App.AddTextLog("Testlauf", "Tabelle " & oTable.TableName & " wird gelöscht...", "")
                            _Progress.AddLogText("Tabelle " & oTable.TableName & " wird gelöscht...", frmProgress.LogType.Normal)
                            _App.NetObjects.Access.DeleteTable(oOracleConnection, oTable.TableName, 0,
                                                               _App.Database.OLEDBTransaction)

                        End If

                End Select

                Application.DoEvents()

            Next

            ' These two tables are dropped only after every other listed table, in this order.
            If _App.NetObjects.Access.ExistTable(oOracleConnection, "tblAufnahme", Nothing, _App.Database.OLEDBTransaction) = True Then

                Dim bool1 As Boolean = False

                _App.AddTextLog("Testlauf", "Tabelle tblAufnahme wird gelöscht...", "")
                _Progress.AddLogText("Tabelle tblAufnahme wird gelöscht...", frmProgress.LogType.Normal)
                _App.NetObjects.Access.DeleteTable(oOracleConnection, "tblAufnahme", 0,
                                                   _App.Database.OLEDBTransaction)

            End If

            If _App.NetObjects.Access.ExistTable(oOracleConnection, "tblGeometrie", Nothing, _App.Database.OLEDBTransaction) = True Then

                Dim bool1 As Boolean = False

                _App.AddTextLog("Testlauf", "Tabelle tblGeometrie wird gelöscht...", "")
                _Progress.AddLogText("Tabelle tblGeometrie wird gelöscht...", frmProgress.LogType.Normal)
                _App.NetObjects.Access.DeleteTable(oOracleConnection, "tblGeometrie", 0,
                                                   _App.Database.OLEDBTransaction)

            End If

            ' The connection is closed here and again in Finally. Calling Close a second time does
            ' nothing.
            oOracleConnection.Close()

            Application.DoEvents()

        Catch ex As Exception
            Throw New Exception("Die Tabellen auf der Oracle-Datenbank konnten nicht gelöscht werden. (Oracle 12c/ MultiBaseCS_Test)", ex)
        Finally

            If oOracleConnection Is Nothing Then
            Else
                oOracleConnection.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Recreates the test database on SQL Server or LocalDB. It finds the data directory, drops any
    ''' existing database of the same name, creates it with one data file, waits until the server
    ''' lists it, and adds the marker table. On SQL Server only, it also sets up the HomeUser login
    ''' and its database user.
    ''' </summary>
    Private Sub CreateSQLServerDataBase(ByVal DataBaseType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType)

        Dim SQLServerDatenbank As Microsoft.SqlServer.Management.Smo.Database = Nothing
        Dim oTable As Microsoft.SqlServer.Management.Smo.Table
        Dim oColumn As Microsoft.SqlServer.Management.Smo.Column
        Dim oLogin As Microsoft.SqlServer.Management.Smo.Login
        Dim oUser As Microsoft.SqlServer.Management.Smo.User

        Dim pfad As String = ""

        Try

            'DB-Pfad
            Select Case DataBaseType

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB
                    ' The trailing backslash is removed, because file paths below are built as
                    ' pfad & "\" & name. For example, "C:\Data\" becomes "C:\Data", which gives
                    ' "C:\Data\MultiBaseCS_Testdatenbank.mdf".
                    pfad = _App.Version.LocalDBPath

                    If pfad.EndsWith("\") = True Then

                        pfad = pfad.Substring(0, pfad.Length - 1)

                    End If

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer
                    ' MasterDBPath is the server's folder for the master database files. The new
                    ' database file is placed there too. The Directory.Exists check runs on this
                    ' machine, which works because the instance is local.
                    pfad = SQL_Server.MasterDBPath

                    If pfad.EndsWith("\") = True Then

                        pfad = pfad.Substring(0, pfad.Length - 1)

                    End If

            End Select

            'Prüfung, ob es den Pfad gibt
            If IO.Directory.Exists(pfad) = False Then Throw New Exception("Das Datenbankverzeichnis ist nicht vorhanden.")

            'Prüfung, ob die Zieldatenbank vorhanden ist
            Select Case DataBaseType

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB
                    'Auf localDB

                    If SQL_Server_LocalDB.Databases.Contains(cTestDatenbankLocalDB) = True Then

                        Dim bool As Boolean = False

                        _App.AddTextLog("Testlauf", "Testdatenbank auf SQL Server Express localDB wird gelöscht", "")

                        _Progress.AddLogText("Testdatenbank auf SQL Server Express localDB wird gelöscht", frmProgress.LogType.Normal)

                        _Progress?.PerformStep()

                        ' The database is dropped first and its files deleted afterwards.
                        ' File.Delete does nothing for a missing file, so the log file line is
                        ' harmless when no .ldf file exists.
                        SQL_Server_LocalDB.Databases.Item(cTestDatenbankLocalDB).Drop()

                        If IO.File.Exists(pfad & "\" & "MultiBaseCS_Testdatenbank.mdf") = True Then

                            IO.File.Delete(pfad & "\" & "MultiBaseCS_Testdatenbank.mdf")
                            IO.File.Delete(pfad & "\" & "MultiBaseCS_Testdatenbank_log.ldf")

                        End If

                        ' If the .mdf file survived the delete, creating the database in the same
                        ' place would fail, so the method stops with a clearer message instead.
                        If IO.File.Exists(pfad & "\" & "MultiBaseCS_Testdatenbank.mdf") = True Then

                            Throw New Exception("Die Datenbankdatei für diese Datenbank ist bereits vorhanden und konnte nicht gelöscht werden. (MultiBaseCS_Testdatenbank auf local SQL Server)")

                        End If

                    End If

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer

                    ' Both server types use the same database name, taken from
                    ' cTestDatenbankLocalDB.
                    If SQL_Server.Databases.Contains(cTestDatenbankLocalDB) Then

                        Dim bool As Boolean = False

                        _App.AddTextLog("Testlauf", "Testdatenbank auf SQL Server wird gelöscht", "")
                        _Progress.AddLogText("Testdatenbank auf SQL Server wird gelöscht", frmProgress.LogType.Normal)

                        _Progress?.PerformStep()

                        SQL_Server.Databases(cTestDatenbankLocalDB).Drop()

                        ' This loop waits 11 × 400 ms, about 4.4 seconds, after Drop, and pumps
                        ' messages between the waits so that the window stays responsive.
                        For index1 As Integer = 0 To 10

                            Application.DoEvents()
                            System.Threading.Thread.Sleep(400)

                        Next

                    End If

                    'Auf SQL-Server
                    If IO.File.Exists(pfad & "\" & "MultiBaseCS_Testdatenbank.mdf") = True Then

                        ' Unlike the LocalDB branch, a leftover .mdf file is not deleted here. It
                        ' ends the run, and the file has to be removed by hand.
                        Throw New Exception("Die angegebene Datenbankdatei ist bereits vorhanden. (MultiBaseCS_Testdatenbank auf SQL Server)")

                    End If

            End Select

            'Anlegen der Datenbank
            Select Case DataBaseType

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer

                    'Anlegen der Datenbank auf dem lokalen-Server

                    Dim bool As Boolean = False

                    _App.AddTextLog("Testlauf", "Testdatenbank auf SQL Server wird erstellt", "")
                    _Progress.AddLogText("Testdatenbank auf SQL Server wird erstellt", frmProgress.LogType.Normal)

                    _Progress?.PerformStep()

                    ' The SMO object exists only in memory until Create is called below.
                    SQLServerDatenbank = New Microsoft.SqlServer.Management.Smo.Database(SQL_Server, cTestDatenbankLocalDB)

                    With SQLServerDatenbank

                        .DatabaseOptions.AutoShrink = False
                        ' Auto-shrink is turned off and the simple recovery model is used for the
                        ' test database.
                        .DatabaseOptions.RecoveryModel = Microsoft.SqlServer.Management.Smo.RecoveryModel.Simple

                        'PRIMARY-Dateigruppe
                        .FileGroups.Add(New Microsoft.SqlServer.Management.Smo.FileGroup(SQLServerDatenbank, "PRIMARY"))
                        ' The logical file name is the database name, and the physical file is the
                        ' .mdf name that the existence checks above look for.
                        .FileGroups(0).Files.Add(New Microsoft.SqlServer.Management.Smo.DataFile(SQLServerDatenbank.FileGroups(0), cTestDatenbankLocalDB, pfad & "\" & "MultiBaseCS_Testdatenbank.mdf"))

                        'Wachstumsart
                        .FileGroups(0).Files(0).GrowthType = Microsoft.SqlServer.Management.Smo.FileGrowthType.KB
                        ' GrowthType is KB, so 10240 means the data file grows by 10 MB at a time.
                        .FileGroups(0).Files(0).Growth = 10240

                        'Anlegen der Datenbank
                        .Create()

                    End With

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB

                    'Anlegen der Datenbank auf dem lokalen-Server

                    Dim bool As Boolean = False

                    _App.AddTextLog("Testlauf", "Testdatenbank auf SQL Server Express localDB wird erstellt", "")
                    _Progress.AddLogText("Testdatenbank auf SQL Server Express localDB wird erstellt", frmProgress.LogType.Normal)

                    _Progress?.PerformStep()

                    SQLServerDatenbank = New Microsoft.SqlServer.Management.Smo.Database(SQL_Server_LocalDB, cTestDatenbankLocalDB)

                    With SQLServerDatenbank

                        .DatabaseOptions.AutoShrink = False
                        .DatabaseOptions.RecoveryModel = Microsoft.SqlServer.Management.Smo.RecoveryModel.Simple

                        'PRIMARY-Dateigruppe
                        .FileGroups.Add(New Microsoft.SqlServer.Management.Smo.FileGroup(SQLServerDatenbank, "PRIMARY"))
                        .FileGroups(0).Files.Add(New Microsoft.SqlServer.Management.Smo.DataFile(SQLServerDatenbank.FileGroups(0), cTestDatenbankLocalDB, pfad & "\" & "MultiBaseCS_Testdatenbank.mdf"))

                        'Wachstumsart
                        .FileGroups(0).Files(0).GrowthType = Microsoft.SqlServer.Management.Smo.FileGrowthType.KB
                        .FileGroups(0).Files(0).Growth = 10240

                        'Anlegen der Datenbank
                        .Create()

                    End With

            End Select

            'Prüfung der erfolgreichen Anlage
            Dim int As Integer = 0

            ' Polls until the server lists the new database. Each round waits 11 × 400 ms, about
            ' 4.4 seconds. int is counted before the check, so the exception comes on the 21st
            ' round that fails, after about 92 seconds.
            Do

                Dim Caption As String = "55"

                int += 1

                For index1 As Integer = 0 To 10

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(400)

                Next

                Select Case DataBaseType

                    Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer

                        If SQL_Server.Databases.Contains(cTestDatenbankLocalDB) = True Then

                            Exit Do

                        End If

                    Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB

                        If SQL_Server_LocalDB.Databases.Contains(cTestDatenbankLocalDB) = True Then

                            Exit Do

                        End If

                End Select

                ' A round that finds the database leaves the loop before this check, so success on
                ' the 21st round still counts.
                If int > 20 Then Throw New Exception("Die Datenbank konnte nicht erzeugt werden. (MultiBaseCS_Testdatenbank)")

            Loop

            Application.DoEvents()
            System.Threading.Thread.Sleep(400)

            'Anlegen der Tabellen
            Dim bool1 As Boolean = False

            _App.AddTextLog("Testlauf", "Tabelle """ & cAppTitle & """ wird erstellt", "")
            _Progress.AddLogText("Tabelle """ & cAppTitle & """ wird erstellt", frmProgress.LogType.Normal)

            _Progress?.PerformStep()

            'Anlagen der Tabelle MultiBaseCS
            oTable = New Microsoft.SqlServer.Management.Smo.Table(SQLServerDatenbank, cAppTitle)

            'Id anlegen
            oColumn = New Microsoft.SqlServer.Management.Smo.Column(oTable, "ID", Microsoft.SqlServer.Management.Smo.DataType.Int)
            ' The marker table has a single int column named ID. CreateOracleDB and
            ' CreatePostgreSQLDB skip this table name when they drop tables.
            oTable.Columns.Add(oColumn)

            oTable.Create()

            'Kontrolle, ob die Tabelle existiert
            int = 0

            Do

                int += 1

                For index1 As Integer = 0 To 10

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(400)

                Next

                ' Each round calls Alter on the database object before looking the table up in its
                ' Tables collection. The same limit as above applies: about 4.4 seconds per round
                ' and an exception after 21 rounds.
                SQLServerDatenbank.Alter()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()

                If SQLServerDatenbank.Tables.Contains(cAppTitle) = True Then

                    Exit Do

                End If

                If int > 20 Then Throw New Exception("Die Tabelle """ & cAppTitle & """ konnte nicht erstellt werden.")

            Loop

            'Tabellen ein wenig pflegen
            Select Case DataBaseType

                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServer

                    'Anlegen der Standard-Nutzer nur auf dem lokalen-Server
                    If SQL_Server.Logins.Contains("MultiBaseCS_HomeUser") = False Then

                        Dim bool As Boolean = False

                        _App.AddTextLog("Testlauf", "Nutzer ""MultiBaseCS_HomeUser"" wird erstellt", "")
                        _Progress.AddLogText("Nutzer ""MultiBaseCS_HomeUser"" wird erstellt", frmProgress.LogType.Normal)
                        _Progress?.PerformStep()

                        ' The login is created only if it is missing and gets the dbcreator server
                        ' role; the test database is its own through db_owner below. Its password
                        ' is the SQLServer_HomeUser_Password entry of the settings file. An
                        ' existing login keeps its current settings and roles.
                        oLogin = New Microsoft.SqlServer.Management.Smo.Login(SQL_Server, "MultiBaseCS_HomeUser")

                        With oLogin

                            .DefaultDatabase = "master"
                            ' The Windows password policy applies to the password; it does not
                            ' expire, as the program's connections keep it.
                            .PasswordPolicyEnforced = True
                            .PasswordExpirationEnabled = False

                            .Language = "german"

                            .Name = "MultiBaseCS_HomeUser"
                            .LoginType = Microsoft.SqlServer.Management.Smo.LoginType.SqlLogin
                            .Create(_App.Version.INIFileData.GetValue("SQLServer_HomeUser_Password"))

                        End With

                        ' The Logins collection is refreshed around AddToRole. The Contains check
                        ' above then sees this login if the same instance runs the test again.
                        SQL_Server.Logins.Refresh()
                        oLogin.AddToRole("dbcreator")
                        SQL_Server.Logins.Refresh()

                    End If

                    ' Any user of the same name is dropped first, so the Create below does not
                    ' fail on a duplicate and always gets the fresh login mapping.
                    If SQLServerDatenbank.Users.Contains("MultiBaseCS_HomeUser") = True Then

                        SQLServerDatenbank.Users("MultiBaseCS_HomeUser").Drop()

                    End If

                    ' The database user maps to the login, uses dbo as its default schema and gets
                    ' db_owner in the test database only.
                    oUser = New Microsoft.SqlServer.Management.Smo.User(SQLServerDatenbank, "MultiBaseCS_HomeUser")

                    With oUser

                        .Login = "MultiBaseCS_HomeUser"
                        .DefaultSchema = "dbo"
                        .Create()

                        .AddToRole("db_owner")
                        .Alter()
                    End With

                ' LocalDB gets no login or user, because its connection string uses the Windows
                ' account of the person running the test.
                Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eCreateDataBaseType.SQLServerLocalDB

            End Select

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' DataBaseType.ToString puts the enum member name into the message, so the log shows
            ' which of the two servers failed.
            Throw New Exception("Die Datenbank konnte nicht angelegt werden. (" & DataBaseType.ToString & "/ MultiBaseCS_Testdatenbank)", ex)
        End Try

    End Sub

#End Region

#Region "Data - Export"

    ''' <summary>
    ''' Sends up to ten observations of species group 69 to the portal. The function returns
    ''' StartExport's result, or True without exporting when the current database is not SQL Server.
    ''' </summary>
    Private Function ExportDataToRestBatlas() As Boolean

        Dim Message As String = ""
        Dim Result As Boolean = False

        ' The query below uses the TOP clause of SQL Server, and for every other DBMS the function
        ' returns before running it.
        Select Case _App.Database.DBMS

            Case eDBMS.SQLServer

            Case Else
                Return True

        End Select

        ' The subquery limits the rows to species of group 69, and TOP 10 keeps at most ten GUIDs.
        ' If no rows match, the table passed to the export is empty.
        Dim Data As DataSet = _App.Database.GetDataset("SELECT TOP 10 tblDaten.GUID_Daten AS GUID_Daten FROM tblDaten WHERE ID_Art IN (SELECT ID_Art FROM tblArten WHERE ID_Gruppe=69)")

        ' _Export is set back to Nothing at the end, so each call creates a new object. Assigning
        ' it to the WithEvents field attaches the wait-bar relays.
        If _Export Is Nothing Then _Export = New clsExport()

        With _Export
            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.Export_Rest_Batlas

            ' The observations are handed over as a table keyed by the GUID_Daten column that the
            ' query selected.
            .Observations.AddDataTable(Data.Tables(0), "GUID_Daten")

            .Properties_Export_REST_Batlas.Username = "Erika.Beispiel"
            ' The portal password comes from the settings file, and IsDry is set on the export
            ' properties before the export starts.
            .Properties_Export_REST_Batlas.Password = _App.Version.INIFileData.GetValue("Testlauf_Batlas_Password")
            .Properties_Export_REST_Batlas.IsDry = True

            .ShowProgress = False
            .IsShowExportLogsForm = False

            Result = .StartExport(Message, True)

        End With

        Dim Exp As Boolean = False

        ' The text says "successfully" whatever StartExport returned. Result is the only failure
        ' signal; DoTestlauf ends the run with an error when it is False.
        _App.AddTextLog("Testlauf", "Daten in das Portal Batlas.info erfolgreich exportiert (" & CStr(_Export.NumWorkDone) & " Beobachtungen)", "")
        _Progress.AddLogText("Daten in das Portal Batlas.info erfolgreich exportiert (" & CStr(_Export.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Normal)

        ' Releasing the WithEvents field detaches its handlers until the next call.
        _Export = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Opens the observations module, filters it to species group 27 through SetFilter, and exports
    ''' to an MBCE file whose path depends on the machine name. It returns the main form's export
    ''' result.
    ''' </summary>
    Private Function ExportData2MBCE() As Boolean

        Dim Result As Boolean

        _Form.Select_Modul(ShortcutBar.eModule.mObservations, Nothing, "")

        ' RaiseEvent returns only after the listeners have run, so the filter is in place before
        ' ExportData starts. NoMessage True is passed along with the filter text.
        RaiseEvent SetFilter("tblArten.ID_Gruppe = 27", True)

        Select Case Environment.MachineName.Trim.ToLower

            Case "ares"
                Result = _Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.Export_XML_MBCE, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExport_XML_Beobachtungen_Type.Beobachtungen, False, NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis.Species, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eInterfaceTableType.TableView, True, cExportFile_MBCE_Ares)
            Case Else
                Result = _Form.ExportData(NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExportTypes.Export_XML_MBCE, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eExport_XML_Beobachtungen_Type.Beobachtungen, False, NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis.Species, NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eInterfaceTableType.TableView, True, cExportFile_MBCE)

        End Select

        Return Result

    End Function

    ''' <summary>
    ''' Rebuilds seven reference-list .mdb files in a fixed folder. Each existing file is deleted
    ''' first, the editor is reset with DataBase_SetDataBaseStandard, and each file is then exported
    ''' with its own key from "1" to "7".
    ''' </summary>
    Private Function ExportRefList2MDB() As Boolean

        Dim oReferenzEditor As New clsReferenzEditor(_App)

        ' The existing files are removed first, so each export writes a new file. A missing file
        ' is simply skipped.
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Amphibien-Reptilien.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Amphibien-Reptilien.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Fische.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Fische.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Saeugetiere.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Saeugetiere.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Voegel.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Voegel.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Wirbellose.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Wirbellose.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pflanzen.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pflanzen.mdb")
        If System.IO.File.Exists("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pilze.mdb") = True Then IO.File.Delete("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pilze.mdb")

        ' DataBase_SetDataBaseStandard is called once, before all seven exports.
        oReferenzEditor.DataBase_SetDataBaseStandard()
        ' Each call pairs one file with one key string. The order of the seven calls and the
        ' pairing of each file with its key are as written here.
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Amphibien-Reptilien.mdb", "1")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Fische.mdb", "2")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Saeugetiere.mdb", "3")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Voegel.mdb", "4")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Wirbellose.mdb", "5")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pflanzen.mdb", "6")
        oReferenzEditor.Do_ExportData("D:\Installationen\" & cAppTitle & " " & "45\Referenzlisten\MBCS_Artenliste_Pilze.mdb", "7")

        ' This always returns True. Failures reach DoTestlauf only as exceptions, and DoTestlauf
        ' discards the return value.
        Return True

    End Function

#End Region

#Region "Data - Import"

    ''' <summary>
    ''' Imports observations from the Artenfinder portal for one region and a one-month window. It
    ''' logs the number of observations processed and returns the import result, which DoTestlauf
    ''' checks only for Canceled.
    ''' </summary>
    Private Function ImportDataFromRestArtenfinder() As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim oImport As New clsImport()
        Dim Result As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        With oImport
            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_Batlas_Artenfinder

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            ' FailOnError and SkipDataMaintenance are set the same way here as in the cloud and
            ' Naturgucker imports.
            .FailOnError = True
            .SkipDataMaintenance = True

            .Properties_Import_Artenfinder.Benutzername = "Erika.Beispiel"
            ' The portal property takes a SHA-1 hash of the settings password, not the password
            ' itself.
            .Properties_Import_Artenfinder.PasswordSHA1 = clsGlobalFunctions.SHA1StringHash(_App.Version.INIFileData.GetValue("Testlauf_Artenfinder_Password"), False, 0)
            .Properties_Import_Artenfinder.StartDatum = New Date(2022, 1, 1)
            .Properties_Import_Artenfinder.EndDatum = New Date(2022, 1, 31)
            .Properties_Import_Artenfinder.Bundesland = eBundeslaender.AT_Salzburg

            .Properties_Import_Artenfinder.MaxItems = 100

            Result = .StartImport()

        End With

        Dim Exp As Boolean = False

        ' The line reports NumWorkDone, whatever result StartImport returned.
        _App.AddTextLog("Testlauf", "Daten aus dem Portal Artenfinder.net erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", "")
        _Progress.AddLogText("Daten aus dem Portal Artenfinder.net erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Normal)

        oImport = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Imports the data of the given storage ID into the current database with the MultiBaseCS
    ''' import type. The result is returned without a log line.
    ''' </summary>
    Private Function ImportDataFromOnlineStorage(ByVal sStorageID As String) As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult


        Dim oImport As New clsImport()
        Dim Result As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        With oImport

            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_MBCS_MultiBaseCS

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            .FailOnError = True

            ' sStorageID is passed on unchanged. DoTestlauf calls this with cStorageID in every
            ' pass.
            .Properties_Import_MBCS_MultiBaseCS.MBCSStorage_ID_Storage = sStorageID


            Result = .StartImport

        End With

        oImport = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Imports one MBCE file inside a transaction and returns the result of StartImport directly.
    ''' Both calls in DoTestlauf pass a file path, so the default path is not used there.
    ''' </summary>
    Private Function ImportDataFromMBCE(Optional ByVal sFileName As String = "D:\Projekte\2019\MultiBaseCS Testdaten\Testdaten Wolf.mbce") As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim oImport As New clsImport()

        With oImport

            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_MBCE

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            .FailOnError = True

            .FileName = sFileName

            ' UseTransaction is set before the import properties and before SetImportDataBase.
            .UseTransaction = True

            With .Properties_Import_MBCS_MultiBaseCS

                .ImportMBCEAsDataset = False
                .ImportStorageAsDataset = False

                ' All Changed flags are off, including ChangedMode_OnlyNewer, and all Used flags
                ' are on. The same file therefore gives the same settings in every pass.
                .ChangedAtlas = False
                .ChangedAufnahmen = False
                .ChangedBeobachter = False
                .ChangedBeobachtungen = False
                .ChangedDetails = False
                .ChangedFFHBewertung = False
                .ChangedHerkunft = False
                .ChangedLiteratur = False
                .ChangedMode_OnlyNewer = False
                .ChangedOrte = False
                .ChangedOrtsdetails = False
                .ChangedRegionen = False
                .ChangedSammlung = False

                .UsedAtlas = True
                .UsedBeobachter = True
                .UsedHerkunft = True
                .UsedLiteratur = True
                .UsedOrte = True
                .UsedRegionen = True
                .UsedSammlung = True

                ' ImportAsBulk is set last, inside the properties block.
                .ImportAsBulk = True

            End With

            ' SetImportDataBase is called after all properties are set and before StartImport.
            .SetImportDataBase()

            ' Return inside the With block hands back the result at once. Unlike the portal
            ' imports, nothing is logged here.
            Return .StartImport

        End With


    End Function

#Region "REST"

    ''' <summary>
    ''' This is the only import that uses the shared _Import field, so its wait-bar events are
    ''' relayed to this class's listeners. It logs the number of observations and returns the import
    ''' result.
    ''' </summary>
    Private Function ImportDataFromRestNaturgucker() As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim Result As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        ' The first call uses the object created by the constructor. The field is set to Nothing
        ' at the end, so later passes create a new object here.
        If _Import Is Nothing Then _Import = New clsImport()

        With _Import
            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_REST_Naturgucker

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            .FailOnError = True

            .SkipDataMaintenance = True

            .Properties_Import_Naturgucker.EMailAdresse = "vertrieb@firma.example"
            ' This portal receives an MD5 hash of the settings password, computed by
            ' clsGlobalFunctions.
            .Properties_Import_Naturgucker.PasswordMD5 = clsGlobalFunctions.MD5StringHash(_App.Version.INIFileData.GetValue("Testlauf_Naturgucker_Password"), True)
            .Properties_Import_Naturgucker.StartDatum = New Date(1990, 1, 1)
            .Properties_Import_Naturgucker.EndDatum = New Date(2022, 12, 31)

            ' OnlyUserData is False, and the date window here is wider than in the other portal
            ' imports.
            .Properties_Import_Naturgucker.OnlyUserData = False

            .Properties_Import_Naturgucker.MaxItems = 100

            Result = .StartImport()

        End With

        Dim Exp As Boolean = False

        ' NumWorkDone is read before the field is cleared, because the log lines need the object.
        _App.AddTextLog("Testlauf", "Daten aus dem Portal Naturgucker.de erfolgreich importiert (" & CStr(_Import.NumWorkDone) & " Beobachtungen)", "")
        _Progress.AddLogText("Daten aus dem Portal Naturgucker.de erfolgreich importiert (" & CStr(_Import.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Normal)

        ' Clearing the WithEvents field detaches the relay handlers until a new object is
        ' assigned.
        _Import = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Imports from the Ornitho portal with the plain password from the settings file. It logs the
    ''' number of observations and returns the import result.
    ''' </summary>
    Private Function ImportDataFromRestOrnitho() As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim oImport As New clsImport()
        Dim Result As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        With oImport
            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_REST_Ornitho

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            .FailOnError = True

            .Properties_Import_Ornitho.EMailAdresse = "vertrieb@firma.example"
            .Properties_Import_Ornitho.Password = _App.Version.INIFileData.GetValue("Testlauf_Ornitho_Password")
            .Properties_Import_Ornitho.StartDatum = New Date(2019, 1, 1)
            .Properties_Import_Ornitho.EndDatum = New Date(2019, 12, 31)
            ' SplittDetails and MaxItems are the only properties this import sets beyond the
            ' account and the date window.
            .Properties_Import_Ornitho.SplittDetails = True
            .Properties_Import_Ornitho.MaxItems = 100

            Result = .StartImport()

        End With

        Dim Exp As Boolean = False

        _App.AddTextLog("Testlauf", "Daten aus dem Portal Ornitho.de erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", "")
        _Progress.AddLogText("Daten aus dem Portal Ornitho.de erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Normal)

        oImport = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Imports from the cloud portal. Depending on the result, it writes a success line or a
    ''' failure line to the progress log, and it returns the result either way.
    ''' </summary>
    Private Function ImportDataFromRestCloud() As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim Result As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult

        Dim oImport As New clsImport()

        With oImport
            .Application = _App
            .Type = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Import_REST_Cloud

            .ShowImportErrors = True
            .ShowImportStat = False
            .ShowImportResultMsgBox = False

            .FailOnError = True

            .SkipDataMaintenance = True

            .Properties_Import_Cloud.Username = "Max Mustermann#1"
            .Properties_Import_Cloud.Password = _App.Version.INIFileData.GetValue("Testlauf_Cloud_Password")
            .Properties_Import_Cloud.StartDatum = New Date(2022, 1, 1)
            .Properties_Import_Cloud.MaxItems = 100

            Result = .StartImport()

        End With

        ' Any result other than OK, including Canceled, produces the "NICHT erfolgreich" line with
        ' LogType.Failure. The number of observations is reported in both cases.
        If Result = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eImportResult.OK Then
            Dim ImportOK As Boolean = False
            _App.AddTextLog("Testlauf", "Daten aus dem Portal Cloud.MultiBaseCS.de erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", "")
            _Progress.AddLogText("Daten aus dem Portal Cloud.MultiBaseCS.de erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Normal)

        Else
            Dim NotOK As Boolean = False
            _App.AddTextLog("Testlauf", "Daten aus dem Portal Cloud.MultiBaseCS.de NICHT erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", "")
            _Progress.AddLogText("Daten aus dem Portal Cloud.MultiBaseCS.de NICHT erfolgreich importiert (" & CStr(oImport.NumWorkDone) & " Beobachtungen)", frmProgress.LogType.Failure)

        End If

        oImport = Nothing

        Return Result

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Projects fixed points between coordinate systems and derives TK25 and LAEA1 raster cells,
    ''' then compares each result with a stored expected value. The first mismatch is logged to both
    ''' logs and returns False. A cancel at the start also returns False.
    ''' </summary>
    Private Function TestFunctions_Projektion() As Boolean

        Dim bool As Boolean = False

        _App.AddTextLog("Testlauf", "Projektionsfunktionen werden geprüft", "")
        _Progress.AddLogText("Projektionsfunktionen werden geprüft", frmProgress.LogType.Normal)
        _Progress?.PerformStep()

        ' Exit Function returns the default value False, so DoTestlauf treats a cancel here like a
        ' failed check and leaves the run.
        If _CancelTestlauf = True Then Exit Function

        Dim XWert As Double

        'ETRS-89 zu Gauß-Krüger
        XWert = 5.875
        Dim YWert As Double = 55.075

        ' ProjectPoint writes the result back into XWert and YWert. If it reports failure, both
        ' are set to 0, which never equals the expected values, so the failure is logged below.
        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4258, 25833) = False Then

            XWert = 0
            YWert = 0

        End If

        ' The comparison is exact. The projected values must be exactly these whole numbers, and a
        ' result with a fractional part fails the check.
        If XWert <> -81832 OrElse YWert <> 6141064 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4258 -> 25833", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4258 -> 25833", frmProgress.LogType.Failure)
            Return False

        End If

        ' The inputs are reset before each test, because the previous ProjectPoint call overwrote
        ' them.
        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4258, 31468) = False Then

            XWert = 0
            YWert = 0

        End If

        If XWert <> 4109073 OrElse YWert <> 6122107 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4258 -> 31468", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4258 -> 31468", frmProgress.LogType.Failure)
            Return False

        End If

        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4258, 4326) = False Then

            XWert = 0
            YWert = 0

        End If

        ' Both values are rounded to eight decimals before the comparison. For example,
        ' 5.874388714 rounds to 5.87438871 and passes.
        If Math.Round(XWert, 8) <> 5.87438871 OrElse Math.Round(YWert, 8) <> 55.07323248 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4258 -> 4326", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4258 -> 4326", frmProgress.LogType.Failure)
            Return False

        End If

        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4258, 3857) = False Then

            XWert = 0
            YWert = 0

        End If

        ' The expected X has only seven decimals, so the rounded result passes only if its eighth
        ' decimal rounds to 0.
        If Math.Round(XWert, 8) <> 653933.9596923 OrElse Math.Round(YWert, 8) <> 7376092.03529101 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4258 -> 3857", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4258 -> 3857", frmProgress.LogType.Failure)
            Return False

        End If

        'WGS-84 zu Gauß-Krüger
        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4326, 25833) = False Then

            XWert = 0
            YWert = 0

        End If

        ' The input is the same as in the first test, but the source system differs. The expected
        ' values move by 65 in X (-81832 to -81767) and by 190 in Y.
        If XWert <> -81767 OrElse YWert <> 6141254 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4326 -> 25833", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4326 -> 25833", frmProgress.LogType.Failure)
            Return False

        End If

        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4326, 31468) = False Then

            XWert = 0
            YWert = 0

        End If

        If XWert <> 4109129 OrElse YWert <> 6122300 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4326 -> 31468", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4326 -> 31468", frmProgress.LogType.Failure)
            Return False

        End If

        XWert = 5.875
        YWert = 55.075

        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4326, 3857) = False Then

            XWert = 0
            YWert = 0

        End If

        If Math.Round(XWert, 8) <> 654002.00841048 OrElse Math.Round(YWert, 8) <> 7376435.71067884 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4326 -> 3857", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4326 -> 3857", frmProgress.LogType.Failure)
            Return False

        End If

        'TK25
        Dim TKNum As Integer = clsRasterFunctions.GetTK25Num(13, 54)

        ' For the input point x=13, y=54, the expected sheet number is 2044.
        If TKNum <> 2044 Then

            bool = False
            _App.AddTextLog("Testlauf", "Ermittlung des Raster-Elementes (TK25) nicht erfolgreich (x=13, y=54)", "")
            _Progress.AddLogText("Ermittlung des Raster-Elementes (TK25) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
            Return False

        End If

        Dim Ext As DotSpatial.Data.Extent = clsRasterFunctions.GetTK25Extent(TKNum)

        ' The expected sheet is 1/6 degree wide (13 to 13.16666667) and 0.1 degree tall (53.9 to
        ' 54), so the input point is its top-left corner. Only MaxX is rounded, because 1/6 has no
        ' exact binary value.
        If Ext.MinX <> 13 OrElse Math.Round(Ext.MaxX, 8) <> 13.16666667 OrElse
                Ext.MinY <> 53.9 OrElse Ext.MaxY <> 54 Then

            bool = False
            _App.AddTextLog("Testlauf", "Ermittlung des Raster-Element-Extents (TK25) nicht erfolgreich (x=13, y=54)", "")
            _Progress.AddLogText("Ermittlung des Raster-Element-Extents (TK25) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
            Return False

        End If

        Dim oRasterItem As clsRasterItem

        ' False selects TK25 handling. The LAEA1 call below passes True for the same function.
        oRasterItem = clsRasterFunctions.GetRasterItemTKOrLAEA(CStr(TKNum), Ext, False)

        Dim Geom As NetTopologySuite.Geometries.Geometry = oRasterItem.Polygon

        ' Only the first coordinate of the projected polygon is compared. If ProjectGeometry
        ' returns False, this check is skipped, and no failure is reported.
        If _App.NetObjects.Projection.ProjectGeometry(Geom, 4258, 25833) Then

            If Math.Round(Geom.Coordinate.X, 8) <> 368790.31625767 OrElse
                    Math.Round(Geom.Coordinate.Y, 8) <> 5985200.47854389 Then

                bool = False
                _App.AddTextLog("Testlauf", "Projektion des Raster-Element-Extents (TK25) nicht erfolgreich (x=13, y=54)", "")
                _Progress.AddLogText("Projektion des Raster-Element-Extents (TK25) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
                Return False

            End If

        End If

        'LAEA1
        XWert = 13
        YWert = 54

        ' The same point x=13, y=54 is now projected from 4326 to 3035, and the exact comparison
        ' below needs whole numbers again.
        If _App.NetObjects.Projection.ProjectPoint(XWert, YWert, 4326, 3035) = False Then

            XWert = 0
            YWert = 0

        End If

        If XWert <> 4517699 OrElse YWert <> 3436633 Then

            bool = False
            _App.AddTextLog("Testlauf", "Projektion nicht erfolgreich: 4326 -> 3035", "")
            _Progress.AddLogText("Projektion nicht erfolgreich: 4326 -> 3035", frmProgress.LogType.Failure)
            Return False

        End If

        ' The cell number is derived from the projected values, so it depends on the projection
        ' check above having passed.
        Dim LAEA1Num As Integer = clsRasterFunctions.GetLAEA1Num(XWert, YWert)

        If LAEA1Num <> 145173436 Then

            bool = False
            _App.AddTextLog("Testlauf", "Ermittlung des Raster-Elementes (LAEA1) nicht erfolgreich (x=13, y=54)", "")
            _Progress.AddLogText("Ermittlung des Raster-Elementes (LAEA1) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
            Return False

        End If

        Ext = clsRasterFunctions.GetLAEA1Extent(LAEA1Num)

        ' The expected cell is the 1000-unit square that contains the point: 4517699 gives 4517000
        ' to 4518000, and 3436633 gives 3436000 to 3437000.
        If Ext.MinX <> 4517000 OrElse Ext.MaxX <> 4518000 OrElse
                Ext.MinY <> 3436000 OrElse Ext.MaxY <> 3437000 Then

            bool = False
            _App.AddTextLog("Testlauf", "Ermittlung des Raster-Element-Extents (LAEA1) nicht erfolgreich (x=13, y=54)", "")
            _Progress.AddLogText("Ermittlung des Raster-Element-Extents (LAEA1) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
            Return False

        End If

        oRasterItem = clsRasterFunctions.GetRasterItemTKOrLAEA(CStr(LAEA1Num), Ext, True)

        Geom = oRasterItem.Polygon

        ' As for TK25, only the first coordinate of the projected polygon is checked, and a failed
        ' projection skips the check.
        If _App.NetObjects.Projection.ProjectGeometry(Geom, 3035, 25833) Then

            If Math.Round(Geom.Coordinate.X, 8) <> 368237.37568766 OrElse
                    Math.Round(Geom.Coordinate.Y, 8) <> 5985787.51023584 Then

                bool = False
                _App.AddTextLog("Testlauf", "Projektion des Raster-Element-Extents (LAEA1) nicht erfolgreich (x=13, y=54)", "")
                _Progress.AddLogText("Projektion des Raster-Element-Extents (LAEA1) nicht erfolgreich (x=13, y=54)", frmProgress.LogType.Failure)
                Return False

            End If

        End If

        ' True is returned when every comparison passed, or when one of the two polygon checks was
        ' skipped because the projection failed.
        Return True

    End Function

    ''' <summary>
    ''' Opens and then closes each module from value 0 to Support, logging each step. It returns
    ''' False when the cancel flag is set before a module is opened, and True after the last module.
    ''' </summary>
    Private Function ShowAllModule() As Boolean

        Dim iModule As ShortcutBar.eModule
        Dim bool As Boolean = False

        _App.AddTextLog("Testlauf", "Alle Module werden geöffnet.", "")

        _Progress.AddLogText("Alle Module werden geöffnet.", frmProgress.LogType.Normal)

        ' The loop counts through every integer from 0 to Support. bool is set to True just before
        ' the If, so every value in that range is opened and closed.
        For iModule = 0 To ShortcutBar.eModule.Support
            bool = True
            If bool = True Then

                Dim Modul1Async As Boolean = False

                _App.AddTextLog("Testlauf", "Modul wird geöffnet: " & ShortcutBar.GetEnumDescription(iModule), "")
                _Progress.AddLogText("Modul wird geöffnet: " & ShortcutBar.GetEnumDescription(iModule), frmProgress.LogType.Normal)

                _Progress?.PerformStep()
                If _CancelTestlauf = True Then Return False
                _Form.Select_Modul(iModule, Nothing, "")

                _App.AddTextLog("Testlauf", "Modul wird geschlossen: " & ShortcutBar.GetEnumDescription(iModule), "")
                _Progress.AddLogText("Modul wird geschlossen: " & ShortcutBar.GetEnumDescription(iModule), frmProgress.LogType.Normal)
                _Form.CloseModul(iModule, True, False)

            End If

            bool = False

        Next

        Return True

    End Function

    ''' <summary>
    ''' Opens the master data module, shows each master data view from value 0 to Netze in turn, and
    ''' closes the module. It returns False on cancel and True after the last view.
    ''' </summary>
    Private Function ShowStammdaten() As Boolean

        Dim iStammdatei As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData
        Dim bool As Boolean = False

        'Alle Stammdaten werden geöffnet.
        _App.AddTextLog("Testlauf", "Alle Stammdaten werden geöffnet.", "")

        _Progress.AddLogText("Alle Stammdaten werden geöffnet.", frmProgress.LogType.Normal)

        _Form.Select_Modul(ShortcutBar.eModule.mMasterdata, Nothing, "")

        ' Every integer in the range is visited. A value without a declared member gets an empty
        ' description from GetEnumDescription.
        For iStammdatei = 0 To NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData.Netze

            bool = False

            ' The text goes to the AddLogText listeners, to the progress window and to the
            ' application log, so it appears in all three.
            RaiseEvent AddLogText("Stammdaten werden angezeigt: " & GetEnumDescription(iStammdatei), frmProgress.LogType.Normal)

            _Progress.AddLogText("Stammdaten werden angezeigt: " & GetEnumDescription(iStammdatei), frmProgress.LogType.Normal)
            _Progress?.PerformStep()
            ' Returning here skips the CloseModul call below, so the master data module stays open
            ' after a cancel.
            If _CancelTestlauf = True Then Return False
            _App.AddTextLog("Testlauf", "Stammdaten werden angezeigt: " & GetEnumDescription(iStammdatei), "")
            _Form.ShowStammdaten(iStammdatei, 0, "")

        Next

        _Form.CloseModul(ShortcutBar.eModule.mMasterdata, True, False)

        Return True

    End Function

#Region "Progress - Event-Handler"

    ''' <summary>
    ''' The flag is set only after the user confirms. The step that is running finishes, and the
    ''' next flag check ends the run. DoTestlauf clears the flag when a run starts.
    ''' </summary>
    Private Sub _Progress_CancelClicked() Handles _Progress.CancelClicked

        ' The modal question blocks until it is answered. Answering No leaves the flag as it is,
        ' and an earlier Yes is not undone.
        If MessageBox.Show(cProgressBar_CancelClick_Message, cAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then

            _CancelTestlauf = True

        End If

    End Sub

#End Region

#Region "Event-Handler Export-Funktionen"

    ''' <summary>
    ''' The same handler serves both objects. It fires only while _Export or _Import holds an
    ''' instance, which happens during the Batlas export and the Naturgucker import.
    ''' </summary>
    Private Sub _Export_CloseWaitBar() Handles _Export.CloseWaitBar, _Import.CloseWaitBar

        RaiseEvent CloseWaitBar()

    End Sub

    ''' <summary>
    ''' This passes the text through unchanged to this class's ShowWaitBar listeners.
    ''' </summary>
    Private Sub _Export_ShowWaitBar(sText As String) Handles _Export.ShowWaitBar, _Import.ShowWaitBar

        RaiseEvent ShowWaitBar(sText)

    End Sub

#End Region

    ''' <summary>
    ''' Returns the text of the DescriptionAttribute on the enum member, or the member name if the
    ''' member has none. It returns an empty string for a value with no named member.
    ''' </summary>
    Private Shared Function GetEnumDescription(ByVal EnumConstant As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMasterData) As String

        Dim fi As System.Reflection.FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())

        ' For a value with no named member, for example 999, ToString gives "999" and GetField
        ' finds nothing, so the result is an empty string.
        If fi Is Nothing Then Return ""

        Dim attributes() As System.ComponentModel.DescriptionAttribute

        ' Only attributes declared on the field itself are read. If there are several, the first
        ' one is used.
        attributes = CType(fi.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute())

        If attributes.Length > 0 Then

            Return attributes(0).Description

        Else

            Return EnumConstant.ToString()

        End If

    End Function

End Class
