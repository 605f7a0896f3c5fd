' Provides the main form's handlers for events raised by the list and map views, plus helpers that
' switch the workspace to the module matching a record and that save import templates to disk.
' List events refresh the header, buttons and status bar, while record requests go through
' ShowAddIn, ShowGroup, ShowEingabe or ShowOrt, each of which first calls Select_Modul and then
' hands the record key to the module object it produced. Add-in records are first checked against
' the administrator's module exclusions and fall back to the Eingabe view when excluded.
' InitProgress configures either the embedded progress module or a separate frmProgress window,
' and _Liste_ShowInOverViewMap refuses to switch while that window exists.
Imports System.IO
Imports System.Linq
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports Microsoft
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.ToolStripButton
Imports ComponentFactory.Krypton.Toolkit
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports DevExpress
Imports DevExpress.Utils.Menu
Imports NetTopologySuite
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO
Imports DevExpress.XtraBars
Imports DevExpress.Skins
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports NORNERIO.MultiBaseCS.Forms.BirdBase
Imports NORNERIO.MultiBaseCS.Forms.BatBase
Imports NORNERIO.MultiBaseCS.Forms.Fischkataster
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Forms

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Dim"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Writes one of the embedded import templates to a user-chosen file and remembers the chosen
    ''' path in the registry under a key built from the numeric value of Resource.
    ''' </summary>
    Private Sub SaveResource(Resource As clsEnums.eMenuConstants)
        Dim SaveFileDialog = New SaveFileDialog
        ' Path and FileName read the same key, which holds the full path last saved for this
        ' template; Path is split into directory and file name below.
        Dim Path As String = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogSaveRestore_" & CInt(Resource), "")
        Dim FileName = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogSaveRestore_" & CInt(Resource), "")
        Dim DType As String = ""
        Dim DDef As String = "xlsx"
        Dim DFile As String = ""

        ' Default template bytes; for a Resource value not matched in the Select Case these bytes
        ' are written with an empty filter and "xlsx" as the default extension.
        Dim abyResource As Byte() = My.Resources.MultiBaseCS_Importvorlage_Beobachtungen_mdb

        ' If the stored value cannot be parsed as a path, the exception is swallowed, Path keeps
        ' the raw stored text and DFile stays empty, so the template's own file name is used.
        Try
            If Path <> "" Then
                Dim f As New FileInfo(Path)
                Path = f.DirectoryName
                DFile = f.Name
            End If
        Catch ex As Exception

        End Try

        ' Each case sets filter, extension and resource; a file name remembered from the last save
        ' takes precedence over the template's default name.
        Select Case Resource
            Case clsEnums.eMenuConstants.BB9510
                DDef = "xlsx"
                DType = "Microsoft Excel-Dateien|*.xlsx"
                If DFile = "" Then
                    DFile = "MultiBaseCS_Importvorlage_BatBase.xlsx"
                End If
                abyResource = My.Resources.MultiBaseCS_Importvorlage_BatBase_xlsx

            Case clsEnums.eMenuConstants.MB_BIEValidator
                DDef = "mdb"
                DType = "Microsoft Access-Datenbanken|*.mdb"
                If DFile = "" Then
                    DFile = "MultiBaseCS_Importvorlage_Beobachtungen.mdb"
                End If
                abyResource = My.Resources.MultiBaseCS_Importvorlage_Beobachtungen_mdb

            Case clsEnums.eMenuConstants.MB_Localizer
                DDef = "xlsx"
                DType = "Microsoft Excel-Dateien|*.xlsx"
                If DFile = "" Then
                    DFile = "MultiBaseCS_Importvorlage_Beobachtungen.xlsx"
                End If
                abyResource = My.Resources.MultiBaseCS_Importvorlage_Beobachtungen_xlsx

            Case clsEnums.eMenuConstants.MB_LocImpOrt
                DDef = "xlsx"
                DType = "Microsoft Excel-Dateien|*.xlsx"
                If DFile = "" Then
                    DFile = "MultiBaseCS_Importvorlage_Orte.xlsx"
                End If
                abyResource = My.Resources.MultiBaseCS_Importvorlage_Orte_xlsx

        End Select

        With SaveFileDialog
            .Filter = DType
            .FilterIndex = 1
            .InitialDirectory = Path
            .DefaultExt = DDef
            .FileName = DFile
            .Title = "Dateiname festlegen"
            .CheckPathExists = True
        End With

        ' Passing Me makes the dialog modal to the main form; on Cancel nothing is written and the
        ' registry is not touched.
        If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then

            FileName = SaveFileDialog.FileName

            If FileName = "" Then Exit Sub

            ' Both the form-wide wait cursor and the form's own cursor are set, so every exit path
            ' below has to reset both.
            UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor

            ' The dialog's default OverwritePrompt has already asked before an existing file is
            ' deleted. A file that cannot be replaced, such as one open in another program, is
            ' reported and its name is not stored.
            Try
                If File.Exists(FileName) = True Then
                    File.Delete(FileName)
                End If

                File.WriteAllBytes(FileName, abyResource)
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                UseWaitCursor = False
                MessageBox.Show("Die Importvorlage konnte nicht erstellt werden." & vbNewLine & vbNewLine & ex.Message, _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try

            ' The chosen name is stored once the file is written. Each template has its own key,
            ' for example "FileDialogSaveRestore_" followed by the number of BB9510.
            _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogSaveRestore_" & CInt(Resource), FileName.ToString())

            ' Confirms the write actually produced a file; the registry entry has already been
            ' saved at this point either way.
            If File.Exists(FileName) = False Then
                Me.Cursor = Cursors.Default
                UseWaitCursor = False
                MessageBox.Show("Die Importvorlage konnte nicht erstellt werden.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                UseWaitCursor = False
                Me.Cursor = Cursors.Default
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs after the list has loaded: puts the list title into the module header, shows the back
    ''' button only when a back command exists and refreshes the buttons and status bar.
    ''' </summary>
    Private Sub _Liste_ListLoaded(Title As String, BackCommand As String) Handles _Liste.ListLoaded
        Dim btnBack As ButtonSpecAny = Nothing
        Header_Modul.Values.Heading = Title

        ' Searches the header's button specs by Tag; if several carry BU_Zurueck, the last one
        ' found is used.
        For i As Integer = 0 To Header_Modul.ButtonSpecs.Count - 1
            If CType(Header_Modul.ButtonSpecs(i), ButtonSpec).Tag = clsEnums.eMenuConstants.BU_Zurueck Then
                btnBack = Header_Modul.ButtonSpecs(i)
            End If
        Next

        If Not btnBack Is Nothing Then
            ' The back command is kept in _BackCommand for later use; a blank or whitespace-only
            ' command hides the button.
            _BackCommand = BackCommand
            btnBack.Visible = _BackCommand.Trim <> ""
            CType(btnBack, ButtonSpec).ToolTipTitle = "Zurück"
        End If

        _App?.AddApplicationLog(cRegistryName, "_Liste.ListLoaded", "Do: RefreshButtons")
        Call RefreshButtons()

        RefreshStatusBar()

        ' Sets the same flag that _Liste_ShowInOverViewMap sets before switching to the overview
        ' map.
        _RefreshFundpunkte = True
    End Sub

    ''' <summary>
    ''' A selection change can alter counts shown in the status bar and which buttons apply, so both
    ''' are refreshed.
    ''' </summary>
    Private Sub _Liste_SelectionChanged() Handles _Liste.SelectionChanged
        Me.RefreshStatusBar()

        _App?.AddApplicationLog(cRegistryName, "_Liste.SelectionChanged", "Do: RefreshButtons")
        Call RefreshButtons()
    End Sub

    ''' <summary>
    ''' The add-in id arrives as an Integer and is converted implicitly to eAddInType by ShowAddIn's
    ''' parameter.
    ''' </summary>
    Private Sub _Liste_ShowAddIn(GUID_Daten As String, ID_AddIn As Integer) Handles _Liste.ShowAddIn
        Me.ShowAddIn(GUID_Daten, ID_AddIn)
    End Sub


    ''' <summary>
    ''' Switches to the places module, then shows the places list with the given place selected;
    ''' DisplayType is set before the selection.
    ''' </summary>
    Private Sub ShowOrt(GUID_Ort As String)
        Select_Modul(eModule.OrteUndGebiete, Nothing, "")

        ' Select_Modul may leave the module object unset, so it is checked before use.
        If Not _OrteUndGebiete Is Nothing Then
            _OrteUndGebiete.DisplayType = clsEnums.eOrteDisplayType.Orte_Liste
            _OrteUndGebiete.GUID_SelectedOrt = GUID_Ort
        End If
    End Sub

    ''' <summary>
    ''' In the Viewer edition this returns without switching modules, so callers that rely on it for
    ''' a fallback open nothing there.
    ''' </summary>
    Private Sub ShowEingabe(GUID_Daten As String)
        'Eingabe
        If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
        Select_Modul(eModule.Eingabe, Nothing, "")

        If Not _Eingabe Is Nothing Then
            _Eingabe.GUID_Daten = GUID_Daten
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ShowEingabe: blocked in the Viewer edition, otherwise the group module is
    ''' selected and given the group key.
    ''' </summary>
    Private Sub ShowGroup(GUID_Group As String)
        'Gruppe
        If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
        Select_Modul(eModule.Gruppe, Nothing, "")

        If Not _Gruppe Is Nothing Then
            _Gruppe.GUID_Group = GUID_Group
        End If
    End Sub

    ''' <summary>
    ''' Zeigt eine Kinderbeobachtung im Addin-Modul an.
    ''' </summary>
    ''' <param name="GUID_Daten"></param>
    ''' <param name="ID_AddIn"></param>
    ''' <remarks></remarks>
    Private Sub ShowAddIn(GUID_Daten As String, ID_AddIn As clsEnums.eAddInType)
        ' Ringnummer, GUID_Group and GUID_Ort are each filled by a lookup in tblDaten in only one
        ' branch of the second Select Case.
        Dim Ringnummer As String
        Dim GUID_Group As String
        Dim GUID_Ort As String
        Dim strInfoText = ""

        ' First pass only checks whether the administrator has disabled the module family of this
        ' add-in; BirdBase is never checked and always passes.
        Select Case ID_AddIn
            Case clsEnums.eAddInType.BirdBase
                strInfoText = ""
            Case clsEnums.eAddInType.MonitoringDetails,
                 clsEnums.eAddInType.MonitoringNestdaten,
                 clsEnums.eAddInType.MonitoringRevierInfo,
                 clsEnums.eAddInType.MonitoringSonderarten,
                 clsEnums.eAddInType.MonitoringTerminauswertung,
                 clsEnums.eAddInType.MonitoringDatenpool,
                 clsEnums.eAddInType.MonitoringRudel,
                 clsEnums.eAddInType.MonitoringMeldeportal,
                 clsEnums.eAddInType.MonitoringAbschuss,
                 clsEnums.eAddInType.MonitoringRissinformationen,
                 clsEnums.eAddInType.MonitoringAlleArtnachweise,
                 clsEnums.eAddInType.MonitoringKindofOther,
                 clsEnums.eAddInType.MonitoringTotfund
                If Application.Optionen.AdminSettings.ExcludeModul_MonitoringWolf = True Then
                    strInfoText = "Das Modul [Monitoring: Wolf] wurde vom Administrator deaktiviert." & vbCrLf &
                    "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
                End If
            Case clsEnums.eAddInType.FischkatasterBeobachtung,
                 clsEnums.eAddInType.FischkatasterAufnahme
                If Application.Optionen.AdminSettings.ExcludeModul_Fischkataster = True Then
                    strInfoText = "Das Modul [Fischkataster] wurde vom Administrator deaktiviert." & vbCrLf &
                    "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
                End If
            Case clsEnums.eAddInType.BatBase
                If Application.Optionen.AdminSettings.ExcludeModul_BatBase = True Then
                    strInfoText = "Das Modul [BatBase] wurde vom Administrator deaktiviert." & vbCrLf &
                    "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
                End If
            Case Else
                If Application.Optionen.AdminSettings.ExcludeModul_Erweiterungen = True Then
                    strInfoText = "Das Modul [Erweiterungen] wurde vom Administrator deaktiviert." & vbCrLf &
                    "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
                End If
        End Select


        ' A non-empty message means the module is excluded: the record opens in the Eingabe view
        ' before the notice is shown and the dispatch below is skipped.
        If strInfoText.Trim <> "" Then
            Me.ShowEingabe(GUID_Daten)
            Application.ShowMsgBox_Info(strInfoText)
            Exit Sub
        End If

        ' Second pass dispatches to the module; every branch except BirdBase exits early in the
        ' Viewer edition.
        Select Case ID_AddIn
            Case clsEnums.eAddInType.MonitoringDetails,
                 clsEnums.eAddInType.MonitoringNestdaten,
                 clsEnums.eAddInType.MonitoringRevierInfo,
                 clsEnums.eAddInType.MonitoringSonderarten,
                 clsEnums.eAddInType.MonitoringTerminauswertung,
                 clsEnums.eAddInType.MonitoringDatenpool,
                 clsEnums.eAddInType.MonitoringRudel,
                 clsEnums.eAddInType.MonitoringMeldeportal,
                 clsEnums.eAddInType.MonitoringAbschuss,
                 clsEnums.eAddInType.MonitoringRissinformationen,
                 clsEnums.eAddInType.MonitoringAlleArtnachweise,
                 clsEnums.eAddInType.MonitoringKindofOther,
                 clsEnums.eAddInType.MonitoringTotfund
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                ' An empty record key stops here, before the module switch, so the current module
                ' stays visible.
                If NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(GUID_Daten) Then Exit Sub
                Select_Modul(eModule.MonitoringWolf, Nothing, "")
                _MonitoringWolf.LoadData(GUID_Daten)
            Case clsEnums.eAddInType.FischkatasterBeobachtung,
                 clsEnums.eAddInType.FischkatasterAufnahme
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                If NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(GUID_Daten) Then Exit Sub
                Select_Modul(eModule.Fischkataster, Nothing, "")
                _Fischkataster.LoadBeobachtung(GUID_Daten)
            Case clsEnums.eAddInType.BatBase
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                ' Reads the record's ring number from tblDaten; NZ turns a missing value into an
                ' empty string.
                Ringnummer = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Ringnummer", "tblDaten", "GUID_Daten = " & NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True), "", Nothing, True), "").ToString
                Select_Modul(eModule.BatBase, Nothing, "")
                ' An empty ring number still switches to the BatBase module but leaves its
                ' Ringnummer unchanged.
                If Not _BatBase Is Nothing AndAlso Ringnummer <> "" Then
                    _BatBase.Ringnummer = Ringnummer
                End If
            Case clsEnums.eAddInType.BirdBase
                Select_Modul(eModule.BirdBase, Nothing, "")
                If Not _BirdBase Is Nothing Then
                    _BirdBase.LoadBeobachtung(GUID_Daten, 0)
                End If
            Case clsEnums.eAddInType.Knallfroschlaichzeitenkarte
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                ' These add-ins are opened by the record's group key, which the add-in module
                ' receives as GUID_Aufnahme; a record without a group does not switch modules.
                GUID_Group = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Group", "tblDaten", "GUID_Daten = " & NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True), 0, Nothing, True), "").ToString
                If GUID_Group.Trim = "" Then Exit Sub

                Select_Modul(eModule.Zusatzmodule, Nothing, "")
                If Not _Zusatzmodule Is Nothing Then
                    _Zusatzmodule.AddInType = clsEnums.eAddInType.Knallfroschlaichzeitenkarte
                    _Zusatzmodule.GUID_Aufnahme = GUID_Group
                End If
            Case clsEnums.eAddInType.Knalfroschtierbeobachtung
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                GUID_Group = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Group", "tblDaten", "GUID_Daten = " & NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True), 0, Nothing, True), "").ToString
                If GUID_Group.Trim = "" Then Exit Sub

                Select_Modul(eModule.Zusatzmodule, Nothing, "")
                If Not _Zusatzmodule Is Nothing Then
                    _Zusatzmodule.AddInType = clsEnums.eAddInType.Knalfroschtierbeobachtung
                    _Zusatzmodule.GUID_Aufnahme = GUID_Group
                End If
            Case Else
                If _App.Version.AppEdition = clsEnums.eAppEdition.Viewer Then Exit Sub
                ' Any other add-in type is opened by the record's place; the add-in type is passed
                ' through unchanged, and a record without a place does not switch modules.
                GUID_Ort = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Ort", "tblDaten", "GUID_Daten = " & NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True), 0, Nothing, True), "").ToString
                If GUID_Ort.Trim = "" Then Exit Sub

                Select_Modul(eModule.Zusatzmodule, Nothing, "")
                If Not _Zusatzmodule Is Nothing Then
                    _Zusatzmodule.AddInType = ID_AddIn
                    _Zusatzmodule.GUID_Ort = GUID_Ort
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Opens the view that owns a record clicked on the map; blank keys are ignored.
    ''' </summary>
    Private Sub _Karte_ShowBeobachtung(GUID_Daten As String) Handles _Karte.ShowBeobachtung
        If GUID_Daten.Trim = "" Then Exit Sub

        Dim Data As clsFunctions.udtModulData
        'Eingabe
        'Addobjects
        'Gruppe: Aufnahmeliste

        Data = _App.NetObjects.Functions.GetModulData(_App, GUID_Daten)

        ' Priority order: an add-in id wins over a group, and a record with neither opens in
        ' Eingabe. For example, ID_AddIn 0 with a blank GUID_Group goes to ShowEingabe.
        If Data.ID_AddIn > 0 Then
            ' The add-in path uses the key returned by GetModulData, while the Eingabe path below
            ' uses the key received from the map.
            ShowAddIn(Data.GUID_Daten, Data.ID_AddIn)

        ElseIf Data.GUID_Group.Trim <> "" Then
            ShowGroup(Data.GUID_Group)

        Else
            'Eingabe
            ShowEingabe(GUID_Daten)

        End If

    End Sub

    Private Sub _Liste_ShowEingabe(GUID_Daten As String) Handles _Liste.ShowEingabe
        ShowEingabe(GUID_Daten)
    End Sub

    Private Sub _Liste_ShowOrt(GUID_Ort As String) Handles _Liste.ShowOrt
        ShowOrt(GUID_Ort)
    End Sub

    ''' <summary>
    ''' Switches to the overview map so that it draws only the marked observations; refused with a
    ''' notice while a separate progress window exists.
    ''' </summary>
    Private Sub _Liste_ShowInOverViewMap(Beobachtungen As List(Of clsBeobachtungData)) Handles _Liste.ShowInOverViewMap
        If Not _ProgressBar Is Nothing Then
            MessageBox.Show(cMsgProgressHinweis, _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' Both flags are set before the module switch so they are already in place when the
            ' overview map is selected.
            _DrawOnlyMarkierte = True
            _RefreshFundpunkte = True
            Select_Modul(eModule.OverviewMap, Nothing, "")
            ' Any progress display opened during the switch is closed once the map module is
            ' active.
            CloseProgressBar()
        End If
    End Sub

    ''' <summary>
    ''' Configures a progress display: with NewProgress True the embedded progress module is
    ''' selected, otherwise a frmProgress window is created or reused.
    ''' </summary>
    Private Sub InitProgress(Optional IsWithLogs As Boolean = False,
                         Optional Title As String = "Aktion wird durchgeführt... Bitte warten...", Optional MinValue As Integer = 0, Optional MaxValue As Integer = 100, Optional Value As Integer = 0, Optional Increment As Integer = 1, Optional IsShowMarquee As Boolean = False, Optional InfoText As String = "",
                         Optional IsWithMaster As Boolean = False, Optional MinValueMaster As Integer = 0, Optional MaxValueMaster As Integer = 100, Optional IncrementMaster As Integer = 1,
                         Optional IsShowStatusImage As Boolean = False, Optional AllowCancel As Boolean = True, Optional CancelClick_Message As String = "Möchten Sie den aktuellen Vorgang abbrechen?", Optional NewProgress As Boolean = True)


        If NewProgress = True Then
            ' Title and CancelClick_Message are not applied on this path; only the embedded module
            ' gets master bar, status image and cancel settings.
            Select_Modul(eModule.ProgressBar, Nothing, "")

            With _ProgressBarEx
                .IsWithLogs = IsWithLogs

                .IsWithMaster = IsWithMaster

                .MinValue = MinValue
                .MaxValue = MaxValue
                .Value = Value

                .MinValueMaster = MinValueMaster
                .MaxValueMaster = MaxValueMaster
                ' The master bar always starts at 0, whatever MinValueMaster is.
                .ValueMaster = 0

                .Increment = Increment
                .IncrementMaster = IncrementMaster

                .IsShowStatusImage = IsShowStatusImage

                .AllowCancel = AllowCancel

                .IsShowMarquee = IsShowMarquee
                .InfoText = InfoText
            End With
        Else
            ' The window is created only once and kept in _ProgressBar; while it exists,
            ' _Liste_ShowInOverViewMap refuses to switch modules.
            If _ProgressBar Is Nothing Then _ProgressBar = New NORNERIO.Standard.Components.Forms.frmProgress(IsWithLogs)

            With _ProgressBar

                ' IsWithLogs is passed to the constructor and assigned again here, so a reused
                ' window picks up the current call's value.
                .IsWithLogs = IsWithLogs

                .Title = Title
                .MinValue = MinValue
                .MaxValue = MaxValue
                .Value = Value
                .Increment = Increment
                .IsShowMarquee = IsShowMarquee
                .InfoText = InfoText
            End With
        End If

    End Sub

#End Region

End Class
