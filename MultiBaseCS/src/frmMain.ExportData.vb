' ExportData runs one export from the main form: it checks the user's rights for the export type,
' may switch the shortcut bar to the Movebank module, and prepares the shared _Export object. It
' then lets the user fill in the export assistant and gathers the observations to hand on, either
' as list entries, all IDs or all GUIDs. Finally it either stores the work as worker items or
' starts the export directly. AddWorkerItems reads the collections ExportData left in _Export and
' splits them into numbered worker items. The assistant runs before the record source is read,
' because the source is chosen from _Export.DataSourceMode; PGS_Ornith_SN is the one type whose
' assistant runs after that step. Whatever the outcome, the Finally block resets the wait bar,
' taskbar progress and _ProgressBar.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.Components.Forms
Imports ComponentFactory.Krypton.Toolkit
Imports Microsoft.WindowsAPICodePack.Taskbar

Partial Public Class frmMain
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

  ''' <summary>
  ''' Returns True only when StartExport reports success. Every early exit returns False: missing
  ''' rights, a cancelled assistant, an empty source, or a failed whole-table load. Queuing the
  ''' export as worker items also returns False, even when it succeeds. InsectisExportType and
  ''' TableExportType are used only for their own export types. With bSoftwareTest, sTestFileName
  ''' becomes the target file and the assistant is skipped.
  ''' </summary>
  Public Function ExportData(ExportType As clsEnums.eExportTypes, Optional XMLExportType As clsEnums.eExport_XML_Beobachtungen_Type = 0, Optional ExportBirdBaseStammdaten As Boolean = False, Optional InsectisExportType As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis = 0, Optional TableExportType As clsEnums.eInterfaceTableType = clsEnums.eInterfaceTableType.Beobachtungen, Optional bSoftwareTest As Boolean = False, Optional sTestFileName As String = "") As Boolean

    ' Wird über das Context-Menu der Liste oder über das Daten-Menu aufgerufen.
    ' Für den Export müssen entsprechende Rechte vorliegen.

    '***************************************************************************************************
    ' Parameter:
    '   ExportType: Export-Typ, siehe Member von clsEnums.eExportTypes
    '   XMLExportType:    nur von Bedeutung, wenn ExportType = eExportTypes.XML
    '   ExportBirdBaseStammdaten: nur von Bedeutung, wenn ExportType = eExportTypes.BirdBase
    '
    ' Rückgabe:
    '   Erfolg des Exportes
    '***************************************************************************************************

    Dim ObservationItems As List(Of clsBeobachtungData) = Nothing
    Dim ObservationsGUIDs As clsGUIDCollection = Nothing
    Dim ObservationIDs As List(Of Integer) = Nothing
    Dim bRights As Boolean = False
    Dim sErrorMsg As String = ""
    Dim bExportOK As Boolean = False
    Dim sErrMessage As String = ""
    Dim bExcelTypeXLS As Boolean = False
    ' This is fixed to True, so MBCS exports always hand on integer IDs; the GUID branches for
    ' MBCS below are only reached if this value changes.
    Dim bUseObservationIDs As Boolean = True

    Try

      ' Rechteprüfung

      Select Case ExportType

        ' Observation exports need the ExportObs right, the two Ibis types need no right, and
        ' every other type needs the Backup right. The warning shows whatever text HasRights
        ' leaves in sErrorMsg.
        Case clsEnums.eExportTypes.MBCS, clsEnums.eExportTypes.CSV_OBS, clsEnums.eExportTypes.PosEx5, clsEnums.eExportTypes.OBST_MDB, clsEnums.eExportTypes.SAC_MDB

          ' Export, bitte...

          bRights = _App.User.HasRights(clsEnums.eUserRights.ExportObs, "", sErrorMsg, "")

          If Not bRights Then

            MessageBox.Show(sErrorMsg, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

          End If

        Case clsEnums.eExportTypes.IbisMonitoring_Patch, clsEnums.eExportTypes.IbisMonitoring

          ' Keine Rechteprüfung

        Case Else

          ' Backup, Modulexporte

          bRights = _App.User.HasRights(clsEnums.eUserRights.Backup, "", sErrorMsg, "")

          If Not bRights Then

            MessageBox.Show(sErrorMsg, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

          End If

      End Select

      ' Modul anzeigen

      Select Case ExportType

          ' Keine Module

        Case clsEnums.eExportTypes.Excel_Anhaenge, clsEnums.eExportTypes.Excel_Tabelle, clsEnums.eExportTypes.GeoDBTable,
           clsEnums.eExportTypes.OBST_MDB, clsEnums.eExportTypes.SAC_MDB, clsEnums.eExportTypes.IbisMonitoring_Patch, clsEnums.eExportTypes.IbisMonitoring,
           clsEnums.eExportTypes.Shape_Covenio_Anhaenge, clsEnums.eExportTypes.Alb, clsEnums.eExportTypes.SQLSkript,
           clsEnums.eExportTypes.CSV_ORNITH_BW, clsEnums.eExportTypes.CSV_ORNITH_RP, clsEnums.eExportTypes.Kartenausschnitt,
           clsEnums.eExportTypes.Excel_Projekte, clsEnums.eExportTypes.Shape_Projekte


        ' BirdBase exists for observations and projects, so the module only switches when master
        ' data is not being exported.
        Case clsEnums.eExportTypes.BirdBase

          If Not ExportBirdBaseStammdaten Then

            ' BirdBase-Export gibt es für Beob und Projekt; daher nur, wenn ExportBirdBaseStammdaten = False

            If Not _ShortcutBar.SelectedPage = ShortcutBar.eModule.Movebank Then

              Select_Modul(ShortcutBar.eModule.Movebank, Nothing, "")

            End If

          End If

        Case clsEnums.eExportTypes.TableData

          Select Case TableExportType

            Case clsEnums.eInterfaceTableType.Beobachtungen

              ' Keine Module

            Case Else

              If Not _ShortcutBar.SelectedPage = ShortcutBar.eModule.Movebank Then

                Select_Modul(ShortcutBar.eModule.Movebank, Nothing, "")

              End If

          End Select

        ' Select_Modul is only called when another page is active, so an already shown Movebank
        ' module is not selected again.
        Case Else

          If Not _ShortcutBar.SelectedPage = ShortcutBar.eModule.Movebank Then

            Select_Modul(ShortcutBar.eModule.Movebank, Nothing, "")

          End If

      End Select

      ' Softwaretest, dann Import-Log sichtbar...

      If bSoftwareTest Then Select_Modul(ShortcutBar.eModule.ExportLogUserControl, Nothing, "")

      ' Export-Objekt erzeugen

      If _Export Is Nothing Then

        ' The export object is created once and then reused by later calls; each call sets its
        ' application and type again.
        _Export = New NORNERIO.MultiBaseCS.Interfaces.clsExport

      End If

      With _Export

        .Application = _App
        .Type = ExportType

        .ShowProgress = True

        ' Each export hands on its own observations; none are left from the export before.
        .Observations = New clsGUIDCollection
        .Observations_IDs = New List(Of Integer)
        .GUID_Parents = New clsGUIDCollection

        ' A software test fixes the source to the filtered list and hides the log form; together
        ' with the check further down, it also runs without the assistant.
        If bSoftwareTest Then

          .FileName = sTestFileName
          .DataSourceMode = clsEnums.eDataSourceMode.FilterItems
          .IsShowExportLogsForm = False

        End If

      End With

      ' Für den Export der XML-Beobachtungsdaten ist gesondert der "Type" einzustellen
      ' Hinweis: Auch für den Shape-Export gilt aufgrund der exportierten Attribute-Werte nahezu dasselbe

      Select Case ExportType

        Case clsEnums.eExportTypes.XML

          _Export.Properties_Export_XML_Beobachtungen.Export_Type = XMLExportType

        Case clsEnums.eExportTypes.DirAls

          _Export.Properties_Export_MBFiles.ExportType = NORNERIO.MultiBaseCS.Interfaces.clsExport_MBFiles_Properties.eExportType.ExportAsItsDirectory

        Case clsEnums.eExportTypes.BirdBase

          _Export.Properties_Export_BirdBase.Export_Stammdaten = ExportBirdBaseStammdaten
          ' When bExcelTypeXLS is True, the whole record-source block below is skipped and no
          ' observation collections are filled. For example, BirdBase with master data or
          ' Excel_Tabelle skip it, while XML with its default flag goes through it.
          bExcelTypeXLS = ExportBirdBaseStammdaten

        Case clsEnums.eExportTypes.Insectis

          _Export.Properties_Export_Insectis.ExportType = InsectisExportType

        Case clsEnums.eExportTypes.Excel_Anhaenge, clsEnums.eExportTypes.GeoDBTable, clsEnums.eExportTypes.Shape_Covenio_Anhaenge,
          clsEnums.eExportTypes.Alb, clsEnums.eExportTypes.SQLSkript, clsEnums.eExportTypes.CSV_ORNITH_BW, clsEnums.eExportTypes.CSV_ORNITH_RP, clsEnums.eExportTypes.Kartenausschnitt,
          clsEnums.eExportTypes.Excel_Projekte, clsEnums.eExportTypes.Shape_Projekte

          bExcelTypeXLS = True

        Case clsEnums.eExportTypes.PGS_Ornith_SN

          bExcelTypeXLS = True

        Case clsEnums.eExportTypes.Excel_Tabelle

          bExcelTypeXLS = True

        Case clsEnums.eExportTypes.TableData

          _Export.Properties_Export_Table.Table_Type = TableExportType
          bExcelTypeXLS = True

        Case clsEnums.eExportTypes.REST_Werbeo

          ' These two types take their selection straight from the list's filter items or WHERE
          ' clause instead of from the observation collections.
          _Export.Properties_Export_REST_Werbeo.GUID_Daten_Filter = _Liste.FilterItems_List

        Case clsEnums.eExportTypes.CSV_BatBase

          _Export.Properties_Export_CSV_BatBase.MetaSQLSyntax = _Liste.WhereClause

        Case clsEnums.eExportTypes.OBST_MDB, clsEnums.eExportTypes.SAC_MDB, clsEnums.eExportTypes.IbisMonitoring_Patch, clsEnums.eExportTypes.IbisMonitoring

          bExcelTypeXLS = True

      End Select

      ' PGS_Ornith_SN defers its assistant until after the record-source step, and in that
      ' position it runs even in a software test.
      If Not ExportType = clsEnums.eExportTypes.PGS_Ornith_SN Then


        If Not bSoftwareTest Then

          ' Eingaben abfragen

          If Not _Export.ShowAssistent() Then Return False

        End If

      End If

      ' Datensatzquelle bestimmen

      If Not bExcelTypeXLS Then

        ' The early returns below leave the wait bar open; the Finally block closes it.
        ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")

        Select Case _Export.DataSourceMode

          Case clsEnums.eDataSourceMode.FilterItems

            ObservationItems = _Liste.FilterItems

            ' An empty source ends the export with a note; the Finally block closes the wait bar.
            If ObservationItems Is Nothing OrElse ObservationItems.Count = 0 Then

              MessageBox.Show(cMsgNoDataForExport, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Information)
              Return False

            End If

          Case clsEnums.eDataSourceMode.ListeAusgewaehlteEintraege

            ObservationItems = _Liste.SelectedListItems

            If ObservationItems Is Nothing OrElse ObservationItems.Count = 0 Then

              MessageBox.Show(cMsgNoDataForExport, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Information)
              Return False

            End If

          ' The whole table is loaded through the shared _ProgressBar. A Nothing result ends the
          ' export without a message, unlike the empty-list cases above.
          Case clsEnums.eDataSourceMode.KompletteTabelle

            Select Case ExportType

              Case clsEnums.eExportTypes.MBCS

                If bUseObservationIDs Then

                  ObservationIDs = _App.NetObjects.Functions.AllIDsToListOfInteger(_App, _ProgressBar)

                  If ObservationIDs Is Nothing Then

                    Return False

                  End If

                Else

                  ObservationsGUIDs = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, _ProgressBar)

                  If ObservationsGUIDs Is Nothing Then

                    Return False

                  End If

                End If

              Case Else

                ObservationsGUIDs = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, _ProgressBar)

                If ObservationsGUIDs Is Nothing Then

                  Return False

                End If

            End Select


        End Select

        ' Only one of the three sources is filled in a given call, and each is converted to fit
        ' its type: DirAls puts GUID strings into GUID_Parents, MBCS puts integers into
        ' Observations_IDs, and all other types put GUID strings into Observations.
        If ObservationItems IsNot Nothing Then

          Select Case ExportType

            Case clsEnums.eExportTypes.DirAls

              _Export.GUID_Parents.GUIDs = ObservationItems.Select(Function(e) e.ToString()).ToList()

            Case clsEnums.eExportTypes.MBCS

              If bUseObservationIDs Then

                _Export.Observations_IDs = ObservationItems.Select(Function(e) e.ToInteger()).ToList()

              Else

                _Export.Observations.GUIDs = ObservationItems.Select(Function(e) e.ToString()).ToList()

              End If

            Case Else

              _Export.Observations.GUIDs = ObservationItems.Select(Function(e) e.ToString()).ToList()

          End Select

        End If

        If ObservationsGUIDs IsNot Nothing Then

          Select Case ExportType

            Case clsEnums.eExportTypes.DirAls

              ' This replaces the whole parent collection object, not only its GUID list.
              _Export.GUID_Parents = ObservationsGUIDs

            Case Else

              _Export.Observations = ObservationsGUIDs

          End Select


        End If

        If ObservationIDs IsNot Nothing Then

          _Export.Observations_IDs = ObservationIDs

        End If

        ' The wait bar is closed before the deferred assistant or the export shows its own UI.
        CloseWaitBar()

      End If

      ' PGS ProjektGebietStratum

      Select Case ExportType

        Case clsEnums.eExportTypes.PGS_Ornith_SN

          If Not _Export.ShowAssistent() Then Return False

      End Select

      ' Sollte der Export als Worker Item in der Datenbank registriert werden?

      Select Case ExportType


        ' When the assistant asked for worker items, nothing is exported here: the data is split
        ' into stored jobs, a result message is shown, and False is returned whether or not
        ' storing worked.
        Case clsEnums.eExportTypes.MBCS

          If _Export.Properties_Export_MBCS_MultiBaseCS.AddWorkerItems Then

            If Not AddWorkerItems(ExportType) Then

              MessageBox.Show("Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else

              MessageBox.Show("Der Export wurde für den MultiBaseCS Service konfiguriert.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            Return False

          End If

        Case clsEnums.eExportTypes.Excel

          If _Export.Properties_Export_Excel_Beobachtungen.AddWorkerItems Then

            If Not AddWorkerItems(ExportType) Then

              MessageBox.Show("Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else

              MessageBox.Show("Der Export wurde für den MultiBaseCS Service konfiguriert.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            Return False

          End If

        Case clsEnums.eExportTypes.Shape_Covenio

          If _Export.Properties_Export_Shape_Beobachtungen.AddWorkerItems Then

            If Not AddWorkerItems(ExportType) Then

              MessageBox.Show("Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else

              MessageBox.Show("Der Export wurde für den MultiBaseCS Service konfiguriert.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            Return False

          End If

        Case Else

          ' Der Export kann erfolgen


      End Select

      ' An error text is shown whenever StartExport fills one, even if it also reported success;
      ' the return value still comes only from bExportOK.
      bExportOK = _Export.StartExport(sErrMessage, bSoftwareTest)

      ' Eventuell Fehlermeldung zeigen

      If sErrMessage <> "" Then

        MessageBox.Show("Beim Export der Daten ist ein Fehler aufgetreten." & vbNewLine & vbNewLine & sErrMessage, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)

      End If

      Return bExportOK

    Catch ex As Exception

      ' Any exception is logged with this method's name, shown to the user and turned into a False
      ' result, so callers never see it.
      _App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "ExportData", "", "", 0, False)

      ShowErrorMessage(ex, "")

      Return False

    Finally

      ' Rücksetzen, dynmisches Objekt, CLR entscheidet, wann das Objekt gelölscht wird

      If ObservationItems IsNot Nothing Then ObservationItems = Nothing

      ' Evtl. Progressbar zurückdrehen

      TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress, _App.System.MainWindow.Handle)

      ' _ProgressBar is closed and cleared on every exit, so the next export starts without a
      ' leftover bar from a whole-table load.
      CloseWaitBar()

      If _ProgressBar IsNot Nothing Then

        _ProgressBar.CloseProgress()

      End If

      _ProgressBar = Nothing

    End Try

  End Function

  ''' <summary>
  ''' Stores one worker item per chunk, first for the GUIDs and then for the IDs in _Export. The
  ''' shared counter keeps file numbers running across both loops. Each job file sits in the
  ''' directory of _Export.FileName with its extension and a two-digit suffix. Returns False if any
  ''' Store call fails.
  ''' </summary>
  Private Function AddWorkerItems(ExportType As clsEnums.eExportTypes) As Boolean

    Dim lCount As Integer = 50000

    Dim iCounter As Integer = 0
    Dim sNewFileName As String = ""
    Dim bRet As Boolean = True

    ' The 50000 start value is always overwritten by the WorkerItem_SplitterRows option before it
    ' is used.
    lCount = Application.Optionen.Options.WorkerItem_SplitterRows

    ' Example: with 120000 GUIDs and 50000 rows per item, x takes the values 0, 50000 and 100000,
    ' and the chunk sizes are 50000, 50000 and 20000.
    For x As Integer = 0 To (_Export.Observations.GUIDs.Count - 1) Step lCount

      Dim ObservationList_GUIDs As List(Of String)

      ' Math.Min trims the last chunk to the remaining rows, so GetRange never reads past the end
      ' of the list.
      Dim iLPCount As Integer = Math.Min(System.Convert.ToInt32(lCount), System.Convert.ToInt32(_Export.Observations.GUIDs.Count - x))
      ObservationList_GUIDs = _Export.Observations.GUIDs.GetRange(x, iLPCount)

      iCounter += 1

      ' Counters up to 9 are zero-padded and later ones are not: export_01 through export_09, then
      ' export_10.
      If iCounter > 9 Then

        sNewFileName = System.IO.Path.GetDirectoryName(_Export.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(_Export.FileName) & "_" & iCounter & System.IO.Path.GetExtension(_Export.FileName)

      Else

        sNewFileName = System.IO.Path.GetDirectoryName(_Export.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(_Export.FileName) & "_0" & iCounter & System.IO.Path.GetExtension(_Export.FileName)

      End If

      ' Einen Worker Job erzeugen

      Dim WorkerItem As New clsWorkerItem(Application)

      WorkerItem.FileName = sNewFileName

      ' Any other export type leaves ID_WorkerTyp at whatever value clsWorkerItem gives it by
      ' default.
      Select Case ExportType

        Case clsEnums.eExportTypes.MBCS
          WorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Universal_XML
        Case clsEnums.eExportTypes.Excel
          WorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Export_Excel
        Case clsEnums.eExportTypes.Shape_Covenio
          WorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Export_shape

      End Select

      WorkerItem.AddGUIDs(clsTables.eTables.BBeobachtungen, ObservationList_GUIDs)
      SetWorkerItemProperties(WorkerItem, iCounter)

      ' And, rather than AndAlso, still calls Store for every later chunk after one fails, while
      ' bRet stays False.
      bRet = bRet And WorkerItem.Store()

    Next

    ' In ExportData, only MBCS paths fill Observations_IDs; for other types it is the empty list
    ' created at the start, so this loop does not run.
    For x As Integer = 0 To _Export.Observations_IDs.Count - 1 Step lCount

      Dim ObservationList_IDs As List(Of Integer)

      Dim iLPCount As Integer = Math.Min(System.Convert.ToInt32(lCount), System.Convert.ToInt32(_Export.Observations_IDs.Count - x))
      ObservationList_IDs = _Export.Observations_IDs.GetRange(x, iLPCount)

      iCounter += 1

      If iCounter > 9 Then

        sNewFileName = System.IO.Path.GetDirectoryName(_Export.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(_Export.FileName) & "_" & iCounter & System.IO.Path.GetExtension(_Export.FileName)

      Else

        sNewFileName = System.IO.Path.GetDirectoryName(_Export.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(_Export.FileName) & "_0" & iCounter & System.IO.Path.GetExtension(_Export.FileName)

      End If

      ' Einen Worker Job erzeugen

      Dim WorkerItem As New clsWorkerItem(Application)

      WorkerItem.FileName = sNewFileName

      Select Case ExportType

        Case clsEnums.eExportTypes.MBCS

          ' Only MBCS is mapped here, matching the one export type that hands on IDs.
          WorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Universal_XML

      End Select

      WorkerItem.AddIDs(clsTables.eTables.BBeobachtungen, ObservationList_IDs)
      SetWorkerItemProperties(WorkerItem, iCounter)

      bRet = bRet And WorkerItem.Store()

    Next

    Return bRet

  End Function

End Class
