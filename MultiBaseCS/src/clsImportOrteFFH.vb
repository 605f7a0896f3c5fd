' Imports monitoring sites for species and habitat types from two Access databases into the
' application's place (clsOrt) records. Each public DoImportFFH_* method shows a progress form,
' calls its private Import*FromMDB worker with a fixed source file, and in its Finally block ends
' the busy state, closes the progress form and closes the shared OLE connection. A worker first
' stores a clsImport record so that every place it writes can carry its GUID_Import. It then reads
' one reference table and creates or updates one place per row, with its parent chosen by the
' row's state code. Finally it sets Flag_Commit on the import record. A cancel click on the
' progress form sets _CancelTestlauf, and every loop step checks that flag after
' Application.DoEvents.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.Forms
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.Components.clsGlobalFunctions
Imports NORNERIO.MultiBaseCS.BaseClasses.clsImportBase
Imports Microsoft.SqlServer.Management.Common
Imports System.ComponentModel
Imports Microsoft.SqlServer.Management.Smo
Imports System.Runtime.CompilerServices
Imports Microsoft.Samples

''' <summary>
''' Import Dateien der FFH-Gebiete von BfN
''' </summary>
''' <remarks></remarks>
Public Class clsImportOrteFFH

    Delegate Sub ShowWaitBarEventHandler(ByVal Caption As String)
    Delegate Sub CloseWaitBarEventHandler()
    Delegate Sub SetFilterEventHandler(ByVal FilterText As String, ByVal NoMessage As Boolean)

    Public Event ShowWaitBar As ShowWaitBarEventHandler
    Public Event CloseWaitBar As CloseWaitBarEventHandler
    Public Event SetFilter As SetFilterEventHandler

    Private Const cAppTitle As String = "MultiBaseCS"
    Private Const cConnectionTestDatenbankSQLServer As String = "Provider=SQLOLEDB.1;User ID=MultiBaseCS_HomeUser;Initial Catalog=MultiBaseCS_FFH_BfN;Data Source=localhost\MULTIBASECS"

    ''' <summary>
    ''' Source database for the species import, opened by DoImportFFH_Arten.
    ''' </summary>
    Private Const cImportFileMDB1 As String = "D:\Projekte\2022\BfN - FFH-Monitoring\Projektdaten\Monitoring_DB_Datenstand_2019\Daten_Arten_V404_alleBL.mdb"
    ''' <summary>
    ''' Source database for the habitat-type (LRT) import, opened by DoImportFFH_LRTs.
    ''' </summary>
    Private Const cImportFileMDB2 As String = "D:\Projekte\2022\BfN - FFH-Monitoring\Projektdaten\Monitoring_DB_Datenstand_2019\Daten_LRT_V405_alleBL.mdb"
    Private Const cStorageID As String = "XGNUDT"

    Private Const cProgressBar_CancelClick_Message As String = "Möchten Sie den Import abbrechen?"

    Private Const cMaxTasks As Integer = 1

    ''' <summary>
    ''' Opened by the worker methods and closed again in the Finally of the calling Do* method, so a
    ''' connection left open by an early Exit Sub or an exception is still closed.
    ''' </summary>
    Private _qOLECnn As OleDbConnection = Nothing
    ''' <summary>
    ''' Set only by the cancel handler. Nothing in the class resets it, so once it is True every
    ''' later check exits right away.
    ''' </summary>
    Private _CancelTestlauf As Boolean = False
    Private _App As clsApplication
    Private WithEvents _Progress As frmProgress

    ''' <summary>
    ''' Server
    ''' </summary>
    Private _SQL_Server As Server
    ''' <summary>
    ''' Created lazily on first access for the local named instance, using SQL authentication as
    ''' "sa" with the password read from the application's INI data.
    ''' </summary>
    Private ReadOnly Property SQL_Server As Server
        Get
            If _SQL_Server Is Nothing Then
                _SQL_Server = New Server(Environment.MachineName & "\MultiBaseCS")
                With _SQL_Server
                    .ConnectionContext.LoginSecure = False
                    .ConnectionContext.Login = "sa"
                    .ConnectionContext.Password = _App.Version.INIFileData.GetValue("SQLServer_sa_Password")
                End With
            End If
            Return _SQL_Server
        End Get
    End Property
    Private _SQL_Server_LocalDB As Server
    ''' <summary>
    ''' The Server object is cached, but every Get walks the logins again. For the login whose name
    ''' matches the current Windows identity (case- and whitespace-insensitive), it sets the
    ''' language to "german" and calls Alter to save that change on the server.
    ''' </summary>
    Private ReadOnly Property SQL_Server_LocalDB As Server
        Get
            If _SQL_Server_LocalDB Is Nothing Then
                _SQL_Server_LocalDB = New Server("(LocalDB)\MSSQLLocalDB")
            End If
            For CountUsers As Integer = 0 To _SQL_Server_LocalDB.Logins.Count - 1
                If _SQL_Server_LocalDB.Logins(CountUsers).Name.Trim.ToLower = System.Security.Principal.WindowsIdentity.GetCurrent.Name.ToString.Trim.ToLower Then
                    _SQL_Server_LocalDB.Logins(CountUsers).Language = "german"
                    _SQL_Server_LocalDB.Logins(CountUsers).Alter()
                End If
            Next
            Return _SQL_Server_LocalDB
        End Get
    End Property


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Application"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Application As clsApplication)

        _App = Application

    End Sub

    ''' <summary>
    ''' Initialisieren der ProgressBar mit Defaultparametern
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitProgressBar()
        ' MaxValue 10000 is only a starting value; each worker replaces it with its row count once
        ' the source table is loaded.
        _Progress = New frmProgress(False, "Import FFH-Gebietskulisse")

        With _Progress
            .IsWithMaster = False
            .Value = 0
            .MinValue = 0
            .MaxValue = 10000
            .Increment = 1
            .IsShowStatusImage = False
            .InfoText = ""
            .AllowCancel = True
            .IsWithLogs = True
            .IsShowMarquee = False
            .Width = 700
            .Height = 800
            ' The form is shown with the main window as its owner. Its CancelClicked event reaches
            ' _Progress_CancelClicked through the WithEvents field.
            .Show(_App.System.MainWindow)
        End With

    End Sub

    ''' <summary>
    ''' Returns the connection only if clsAccess hands back an OleDbConnection; any other result, or
    ''' none, gives Nothing.
    ''' </summary>
    Private Function ConnectDatabase(ByVal FileName As String) As OleDbConnection

        Dim qAccess As New clsAccess

        Dim OLECnn = qAccess.ConnectDataBase_File(FileName, "", False, True)

        If OLECnn Is Nothing Then Return Nothing

        If TypeOf OLECnn Is OleDbConnection Then Return OLECnn

        Return Nothing

    End Function

    ''' <summary>
    ''' Import der FFH-Gebiete von BfN
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoImportFFH_Arten()
        ' Any exception is wrapped in a general error message and rethrown to the caller, after
        ' Finally has cleaned up.
        Try
            _App.BusyStart("Import Orte")

            InitProgressBar()

            ' An Exit Sub inside the Try still runs the Finally block, so the busy state, the
            ' progress form and the connection are cleaned up on cancel too.
            If _CancelTestlauf Then Exit Sub

            _Progress.AddLogText("FFH-Gebiete werden importiert", frmProgress.LogType.Normal)
            _Progress?.PerformStep()

            If _CancelTestlauf Then Exit Sub
            ImportOrteFromMDB(cImportFileMDB1)
            If _CancelTestlauf Then Exit Sub

            _Progress.IsShowMarquee = False
            ' Fills the bar completely, whatever the step count reached, before the success dialog
            ' is shown.
            _Progress.Value = _Progress.MaxValue

            'Erfolgsmeldung
            ShowTaskDialog(_App.System.MainWindow, cAppTitle, "Import beendet", TaskDialogIcon.Information, "Der Import wurde erfolgreich beendet.", TaskDialogCommonButtons.Ok, "", 100UI, "", TaskDialogIcon.Information)

        Catch ex As Exception

            Throw New Exception("Der Import wurde mit einem Fehler abgebrochen.", ex)

        Finally
            _App.BusyEnd("Import Orte")

            _Progress?.CloseProgress()
            ' Closes the connection the worker opened, even if the worker left early.
            _qOLECnn?.Close()
            ' Clears the field so the next import builds a new progress form through
            ' InitProgressBar.
            _Progress = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Counterpart of DoImportFFH_Arten for the habitat-type database, with the same progress,
    ''' cancel and cleanup handling.
    ''' </summary>
    Public Sub DoImportFFH_LRTs()
        Try
            _App.BusyStart("Import LRT's")

            InitProgressBar()

            If _CancelTestlauf Then Exit Sub

            _Progress.AddLogText("FFH-Gebiete werden importiert", frmProgress.LogType.Normal)
            _Progress?.PerformStep()

            If _CancelTestlauf Then Exit Sub
            ImportLRTFromMDB(cImportFileMDB2)
            If _CancelTestlauf Then Exit Sub

            _Progress.IsShowMarquee = False
            _Progress.Value = _Progress.MaxValue

            'Erfolgsmeldung
            ShowTaskDialog(_App.System.MainWindow, cAppTitle, "Import beendet", TaskDialogIcon.Information, "Der Import wurde erfolgreich beendet.", TaskDialogCommonButtons.Ok, "", 100UI, "", TaskDialogIcon.Information)

        Catch ex As Exception

            Throw New Exception("Der Import wurde mit einem Fehler abgebrochen.", ex)

        Finally
            _App.BusyEnd("Import LRT's")

            _Progress?.CloseProgress()
            _qOLECnn?.Close()
            _Progress = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Builds the group places for each state and then imports one species site per row of the
    ''' reference table.
    ''' </summary>
    Private Sub ImportOrteFromMDB(ByVal sFileName As String)

        Dim qCmd = "SELECT * FROM Referenz_Untersuchungsflaechen_Arten"
        Dim sGUID_Bundesland As String
        Dim sKuerzel_Bundesland As String

        Dim qImport = New clsImport(_App)

        With qImport
            .FileName = sFileName
            .ID_Importtyp = clsEnums.eImportTypes.FFH_BfN_Arten
            .DateImport = Now
            ' Stored first so that GUID_Import exists for every place written below. Flag_Commit
            ' is set only at the very end, so an import left by cancel or error stays uncommitted.
            .Store()
        End With

        _qOLECnn = ConnectDatabase(sFileName)

        Dim qDS = _App.NetObjects.Access.GetDataSet(_qOLECnn, qCmd, 0, False, Nothing, True, 0)

        'suchen der Bundesländer
        Dim qOrt As clsOrt
        Dim qBundesland As clsBundesland
        Dim Bundeslaender As New List(Of clsOrt)

        ' Overrides the default maximum with the row count plus 17 extra steps for the state loop
        ' that follows.
        _Progress.MaxValue = qDS.Tables(0).Rows.Count + 17
        ' State numbers 20001 to 20018 give 18 passes. Each pass makes sure the state group place
        ' and its two monitoring subgroups exist.
        For Loop_Bundesland As Integer = 20001 To 20018

            _Progress?.PerformStep()
            Application.DoEvents()
            If _CancelTestlauf Then Exit Sub

            qBundesland = New clsBundesland(Loop_Bundesland)

            If Not qBundesland Is Nothing Then
                qOrt = New clsOrt(_App, qBundesland.GUID_Bundesland, False)
                ' ID_Ort = 0 means no place with that GUID exists yet, so it is created. An
                ' existing place is left unchanged.
                If qOrt.ID_Ort = 0 Then
                    ' The state outline is fetched and stored in spatial reference 31467.
                    qOrt.SetNewGeometry(qBundesland.GetGeometry(31467), 31467, True)
                    qOrt.Ortsbezeichnung = qBundesland.Name
                    qOrt.Nummer = Loop_Bundesland.ToString
                    qOrt.GUID_Parent = "{0D2CA10C-6EA3-4AE6-8206-83D153A03D1C}"
                    qOrt.Flag_Group = True
                    qOrt.ID_Verwendung = -1
                    qOrt.GUID_Import = qImport.GUID_Import
                    qOrt.Store()
                End If
                ' The state place's GUID becomes the parent of both monitoring subgroups created
                ' below.
                sGUID_Bundesland = qOrt.GUID_Ort
                Bundeslaender.Add(qOrt)

                sKuerzel_Bundesland = GetBundeslandKuerzel(Loop_Bundesland)
                ' The subgroup uses a fixed GUID per state code, and the row loop looks up the
                ' same GUID again as the parent of each species site.
                qOrt = New clsOrt(_App, GetGUID_Arten_FromBundesland(sKuerzel_Bundesland), False)
                If qOrt.ID_Ort = 0 Then
                    qOrt.Ortsbezeichnung = "Arten-Monitoring"
                    qOrt.GUID_Parent = sGUID_Bundesland
                    qOrt.Flag_Group = True
                    qOrt.ID_Verwendung = -1
                    qOrt.GUID_Import = qImport.GUID_Import
                    qOrt.Store()
                End If

                qOrt = New clsOrt(_App, GetGUID_LRT_FromBundesland(sKuerzel_Bundesland), False)
                If qOrt.ID_Ort = 0 Then
                    qOrt.Ortsbezeichnung = "LRT-Monitoring"
                    qOrt.GUID_Parent = sGUID_Bundesland
                    qOrt.Flag_Group = True
                    qOrt.ID_Verwendung = -1
                    qOrt.GUID_Import = qImport.GUID_Import
                    qOrt.Store()
                End If

            End If

        Next

        For Each qRow As DataRow In qDS.Tables(0).Rows
            With qRow

                _Progress?.PerformStep()
                Application.DoEvents()
                If _CancelTestlauf Then Exit Sub

                ' Loads the place with the row's GUID_Ort if it exists, otherwise starts a new one
                ' with that GUID. This lets a repeated import update places instead of duplicating
                ' them.
                qOrt = New clsOrt(_App, .Item("GUID_Ort").ToString, False)

                ' The parent is the "Arten-Monitoring" group of the row's state. An unknown state
                ' code gives "" as the parent.
                qOrt.GUID_Parent = GetGUID_Arten_FromBundesland(.Item("Bundesland").ToString)
                qOrt.Ortsbezeichnung = .Item("ID")
                qOrt.Nummer = .Item("ID")
                qOrt.ID_Ort_FFH_BfN = .Item("ID")
                ' The first 13 characters of the site ID are looked up as BfN_Code in tblArten,
                ' with single quotes doubled. No match gives 0. The ID must have at least 13
                ' characters, or Substring throws and the whole import is aborted through the
                ' Catch.
                qOrt.ID_Art_FFH_BfN = CInt(clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "ID_Art", "tblArten", "BfN_Code = '" & qOrt.Ortsbezeichnung.Substring(0, 13).Replace("'", "''") & "'", 0, Nothing, True), 0))

                qOrt.Flag_FFHZeitraum_3 = True
                qOrt.Flag_FFHZeitraum_4 = True
                qOrt.Flag_FFHZeitraum_5 = True
                qOrt.Flag_FFHZeitraum_6 = True
                qOrt.Flag_FFHZeitraum_7 = True
                qOrt.GUID_Import = qImport.GUID_Import
                ' An unresolved species only triggers a message box. The row is still imported
                ' with ID_Art_FFH_BfN = 0.
                If qOrt.ID_Art_FFH_BfN = 0 Then
                    MessageBox.Show("Problem... " & qOrt.Ortsbezeichnung)
                End If
                If NZ(.Item("TK-25-Blattnummer"), "") <> "" Then
                    qOrt.SetNewOrtTK25(.Item("TK-25-Blattnummer"), "")
                End If

                ' Either coordinate being non-zero is enough. The first digit of the Rechtswert
                ' picks the spatial reference: for example, 3512345 starts with "3" and gives
                ' 31467. Digits other than 2, 3 or 4 match no case and set no point.
                If NZ(.Item("GK-Rechtswert"), 0) <> 0 Or NZ(.Item("GK-Hochwert"), 0) <> 0 Then

                    Select Case NZ(.Item("GK-Rechtswert"), 0).ToString.Substring(0, 1)
                        Case "2"
                            qOrt.SetNewOrt(CDbl(NZ(.Item("GK-Rechtswert"), 0)), CDbl(NZ(.Item("GK-Hochwert"), 0)), 31466, Nothing)
                        Case "3"
                            qOrt.SetNewOrt(CDbl(NZ(.Item("GK-Rechtswert"), 0)), CDbl(NZ(.Item("GK-Hochwert"), 0)), 31467, Nothing)
                        Case "4"
                            qOrt.SetNewOrt(CDbl(NZ(.Item("GK-Rechtswert"), 0)), CDbl(NZ(.Item("GK-Hochwert"), 0)), 31468, Nothing)
                    End Select
                End If

                qOrt.Mapping_ID_Ortstyp_Add(CInt(clsOrt.eOrtstyp.FFH_BfN_Art))

                ' This Store saves the place before its detail entries are added. The second Store
                ' below saves ID_LageFFHGebiet, which is set afterwards.
                qOrt.Store()

                qOrt.Details.Add(42, 1, 0)

                If NZ(.Item("Lagebeschreibung"), "") <> "" Then
                    qOrt.Details.Add(128, .Item("Lagebeschreibung"), 0)
                End If
                ' Math.Abs accepts both 1 and -1, so an Access Yes/No value, which is -1 for True,
                ' is counted as extinct as well.
                If Math.Abs(CInt(NZ(.Item("Erloschen"), 0))) = 1 Then
                    qOrt.Details.Add(87, "1", 0)
                End If
                If NZ(.Item("ErloschenGrund"), "") <> "" Then
                    qOrt.Details.Add(84, NZ(.Item("ErloschenGrund"), "").ToString, 0)
                End If

                ' Only Lage values 0 to 3 are copied. Any other value leaves ID_LageFFHGebiet as
                ' it was on the loaded place.
                Select Case CInt(NZ(.Item("Lage"), 0))
                    Case 0 'innerhalb FFH-Gebiet
                        qOrt.ID_LageFFHGebiet = 0
                    Case 1 'am Rand
                        qOrt.ID_LageFFHGebiet = 1
                    Case 2 'außerhalb der Gebietsgrenze
                        qOrt.ID_LageFFHGebiet = 2
                    Case 3 'keine Angabe / Information unklar
                        qOrt.ID_LageFFHGebiet = 3
                End Select

                qOrt.Store()

            End With

        Next

        ' Reached only when no cancel happened. Marks the import record as complete.
        qImport.Flag_Commit = True
        qImport.Store()

        _qOLECnn.Close()

    End Sub

    ''' <summary>
    ''' Maps a two-letter state code (case-insensitive) to its state number and returns the GUID of
    ''' the place in the list whose Nummer equals that number. For example, "he" becomes "HE", then
    ''' 20006, and matches a place with Nummer "20006". "AW" returns a fixed GUID without searching.
    ''' An unknown code leaves the number at 0.
    ''' </summary>
    Private Function GetGUIDFromBundesland(ByVal sBundesland As String, ByRef oBundeslaender As List(Of clsOrt)) As String

        Dim eBundesland As eBundeslaender

        Select Case sBundesland.ToUpper
            Case "AW"
                Return "{599FD5E4-F320-4320-BB18-B98B34D81E16}"
            Case "BB"
                eBundesland = 20003
            Case "BE"
                eBundesland = 20017
            Case "BW"
                eBundesland = 20001
            Case "BY"
                eBundesland = 20002
            Case "HB"
                eBundesland = 20004
            Case "HE"
                eBundesland = 20006
            Case "HH"
                eBundesland = 20005
            Case "MV"
                eBundesland = 20007
            Case "NI"
                eBundesland = 20008
            Case "NW"
                eBundesland = 20009
            Case "RP"
                eBundesland = 20010
            Case "SH"
                eBundesland = 20014
            Case "SL"
                eBundesland = 20011
            Case "SN"
                eBundesland = 20012
            Case "ST"
                eBundesland = 20013
            Case "TH"
                eBundesland = 20015
            Case Else

        End Select


        For Each qOrt As clsOrt In oBundeslaender
            If CInt(eBundesland).ToString = qOrt.Nummer Then Return qOrt.GUID_Ort
        Next

        ' No place with a matching Nummer gives an empty string.
        Return ""

    End Function

    ''' <summary>
    ''' Returns the fixed GUID of the state's "LRT-Monitoring" group, the same one ImportOrteFromMDB
    ''' creates. Unknown codes give "".
    ''' </summary>
    Private Function GetGUID_LRT_FromBundesland(ByVal sBundesland As String) As String

        Select Case sBundesland.ToUpper
            Case "AW"
                Return "{D7DCF28C-A505-4537-BDE6-F2A43C09D7B2}"
            Case "BB"
                Return "{26E0B284-B79C-473F-BBB8-5926577B3F77}"
            Case "BE"
                Return "{FD2ED110-AF3F-4A07-8CB6-443F8853D71A}"
            Case "BW"
                Return "{38065D0E-249A-4B99-A067-E5035BC4A852}"
            Case "BY"
                Return "{733C911D-8AC9-4A77-A478-BA69C2D761FD}"
            Case "HB"
                Return "{9523A5CB-48E9-4908-9BA7-154E5E832353}"
            Case "HE"
                Return "{4BA7D7F7-1EB5-4554-ADE5-E1B5DD8A5A65}"
            Case "HH"
                Return "{C3A2813D-E68F-404E-96C8-F5064545DC73}"
            Case "MV"
                Return "{00686EE9-2698-4329-9F4F-C8FB4F23D4D3}"
            Case "NI"
                Return "{3387D356-BCEF-4B0B-B123-954F0278E5A7}"
            Case "NW"
                Return "{A044B254-A67C-4D03-BF2B-28E39D76E138}"
            Case "RP"
                Return "{349962D2-AF9A-468C-9A94-344C51BF1470}"
            Case "SH"
                Return "{A587975E-E5AA-4D76-B4DE-DC64CC020454}"
            Case "SL"
                Return "{2EBBB345-B1D8-43F2-BAF4-1203502D86EF}"
            Case "SN"
                Return "{78188227-6E09-4256-9E82-2889F4FE7D59}"
            Case "ST"
                Return "{E29B4151-95ED-435E-A07D-3DC62A5F654A}"
            Case "TH"
                Return "{A5E7B3B0-8A6E-450A-A602-76D5FB6E09E1}"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns the fixed GUID of the state's "Arten-Monitoring" group, used both when the group is
    ''' created and as the parent of each species site. Unknown codes give "".
    ''' </summary>
    Private Function GetGUID_Arten_FromBundesland(ByVal sBundesland As String) As String

        Select Case sBundesland.ToUpper
            Case "AW"
                Return "{31F19218-4C6A-4924-9CA9-6753539E0BA3}"
            Case "BB"
                Return "{07C81B04-EDC0-48AC-9B0E-D46286EB15D5}"
            Case "BE"
                Return "{10899017-3F52-4C49-8CC9-36631E3A81E8}"
            Case "BW"
                Return "{E7354ACA-12E0-45B5-8E71-CDF797C3A9FA}"
            Case "BY"
                Return "{304D2357-8046-4B48-977A-62B5C1160705}"
            Case "HB"
                Return "{842FB5F6-A0F5-4E5F-AC55-376E3F0372B3}"
            Case "HE"
                Return "{BFED0373-01C0-4929-8EA5-D6B26B33094D}"
            Case "HH"
                Return "{2F8A1E4F-D107-4E92-B106-55E160946A3D}"
            Case "MV"
                Return "{817C382A-5D96-4098-8AF4-62BF02D6108D}"
            Case "NI"
                Return "{45D53789-AB1E-4309-8CD5-F4531A196BA4}"
            Case "NW"
                Return "{BFE275DB-3CCD-485A-9A18-BAC0413BDA4A}"
            Case "RP"
                Return "{8594B80B-7820-4A6A-83C1-FFDC140245AB}"
            Case "SH"
                Return "{1648B7D0-9FEA-495E-B33A-0AE035BA87A1}"
            Case "SL"
                Return "{3B737B11-C834-4A61-808A-B97E6ED0CC04}"
            Case "SN"
                Return "{B34CFBDB-3285-4DB5-8B4C-D018C757DABB}"
            Case "ST"
                Return "{F6E5A2B7-5195-4D42-B9DA-3A6679D5E5CF}"
            Case "TH"
                Return "{8DF7BA21-A62F-4918-906E-B2C445B5DBD7}"
            Case Else
                Return ""
        End Select

    End Function


    ''' <summary>
    ''' Only a Yes answer sets the cancel flag. The running loop sees it at its next step, after
    ''' Application.DoEvents has let this click be handled.
    ''' </summary>
    Private Sub _Progress_CancelClicked() Handles _Progress.CancelClicked

        If MessageBox.Show(cProgressBar_CancelClick_Message, cAppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            _CancelTestlauf = True
        Else
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Imports one habitat-type site per row. It builds no state groups itself and depends on the
    ''' LRT group GUIDs created by ImportOrteFromMDB.
    ''' </summary>
    Private Sub ImportLRTFromMDB(ByVal sFileName As String)

        Dim qCmd = "SELECT * FROM Referenz_Untersuchungsflaechen_LRT"

        Dim qImport = New clsImport(_App)

        With qImport
            .FileName = sFileName
            .ID_Importtyp = clsEnums.eImportTypes.FFH_BfN_LRT
            .DateImport = Now
            .Store()
        End With

        _qOLECnn = ConnectDatabase(sFileName)

        Dim qDS = _App.NetObjects.Access.GetDataSet(_qOLECnn, qCmd, 0, False, Nothing, True, 0)

        Dim qOrt As clsOrt
        Dim Bundeslaender As New List(Of clsOrt)

        ' Here the bar has exactly one step per row, because there is no state loop.
        _Progress.MaxValue = qDS.Tables(0).Rows.Count

        For Each qRow As DataRow In qDS.Tables(0).Rows
            With qRow

                _Progress?.PerformStep()
                Application.DoEvents()
                If _CancelTestlauf Then Exit Sub

                qOrt = New clsOrt(_App, .Item("GUID_Ort").ToString, False)

                ' The parent is the "LRT-Monitoring" group of the row's state. An unknown code
                ' gives "".
                qOrt.GUID_Parent = GetGUID_LRT_FromBundesland(.Item("Bundesland").ToString)
                qOrt.Ortsbezeichnung = .Item("ID")
                qOrt.Nummer = .Item("ID")
                qOrt.ID_Ort_FFH_BfN = .Item("ID")
                ' The first 4 characters of the site ID are looked up as CodeFFH in tblFFHLRT. No
                ' match gives 0, and an ID shorter than 4 characters makes Substring throw.
                qOrt.ID_LRT_FFH_BfN = CInt(clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "ID_Lrt", "tblFFHLRT", "CodeFFH = '" & qOrt.Ortsbezeichnung.Substring(0, 4).Replace("'", "''") & "'", 0, Nothing, True), 0))


                qOrt.Flag_FFHZeitraum_3 = True
                qOrt.Flag_FFHZeitraum_4 = True
                qOrt.Flag_FFHZeitraum_5 = True
                qOrt.Flag_FFHZeitraum_6 = True
                qOrt.Flag_FFHZeitraum_7 = True
                qOrt.GUID_Import = qImport.GUID_Import
                If qOrt.ID_LRT_FFH_BfN = 0 Then
                    MessageBox.Show("Problem... " & qOrt.Ortsbezeichnung)
                End If
                If NZ(.Item("TK-25-Blattnummer"), "") <> "" Then
                    qOrt.SetNewOrtTK25(.Item("TK-25-Blattnummer"), "")
                End If

                ' Both UTM values must be non-zero. The point is then stored in spatial reference
                ' 25832.
                If NZ(.Item("UTMRechtswert"), 0) <> 0 And NZ(.Item("UTMHochwert"), 0) <> 0 Then
                    qOrt.SetNewOrt(CDbl(NZ(.Item("UTMRechtswert"), 0)), CDbl(NZ(.Item("UTMHochwert"), 0)), 25832, Nothing)
                End If

                qOrt.Mapping_ID_Ortstyp_Add(CInt(clsOrt.eOrtstyp.FFH_BfN_LRT))

                qOrt.Store()

                qOrt.Details.Add(42, 1, 0)

                If NZ(.Item("Lagebeschreibung"), "") <> "" Then
                    qOrt.Details.Add(128, .Item("Lagebeschreibung"), 0)
                End If
                If Math.Abs(CInt(NZ(.Item("Erloschen"), 0))) = 1 Then
                    qOrt.Details.Add(87, "1", 0)
                End If
                If NZ(.Item("ErloschenGrund"), "") <> "" Then
                    qOrt.Details.Add(84, NZ(.Item("ErloschenGrund"), "").ToString, 0)
                End If

                ' Kept only if the value is non-empty, is not "keine" in any letter case and
                ' contains a hyphen. It is stored trimmed and in upper case: " ab-12 " becomes
                ' "AB-12".
                If NZ(.Item("Ersatzfläche"), "").ToString.Trim <> "" Then
                    If NZ(.Item("Ersatzfläche"), "").ToString.ToLower.Trim <> "keine" And
                        NZ(.Item("Ersatzfläche"), "").ToString.ToLower.Trim.Contains("-") Then
                        qOrt.Details.Add(85, NZ(.Item("Ersatzfläche"), "").ToString.Trim.ToUpper, 0)
                    End If
                End If

                Select Case CInt(NZ(.Item("Lage"), 0))
                    Case 0 'innerhalb FFH-Gebiet
                        qOrt.ID_LageFFHGebiet = 0
                    Case 1 'am Rand
                        qOrt.ID_LageFFHGebiet = 1
                    Case 2 'außerhalb der Gebietsgrenze
                        qOrt.ID_LageFFHGebiet = 2
                    Case 3 'keine Angabe / Information unklar
                        qOrt.ID_LageFFHGebiet = 3
                End Select

                ' Second save, so the ID_LageFFHGebiet set after the detail entries is stored as
                ' well.
                qOrt.Store()

            End With

        Next

        ' Reached only when every row was processed without cancel. Marks the LRT import record as
        ' complete.
        qImport.Flag_Commit = True
        qImport.Store()

        _qOLECnn.Close()

    End Sub


End Class
