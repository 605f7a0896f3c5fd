' Gathers several main-form helpers that share the form's module controls (_Eingabe, _Gruppe,
' _BatBase, _BirdBase, _Karte, _Liste, _Zusatzmodule), the lazily built _MapGlobal map dialog and
' _ShortcutBar.SelectedPage, which picks the branch taken in both search and map display. Export
' options are copied into a worker item as string properties: "1"/"0" flags, plain values, or
' indented JSON for non-empty ID lists. A search text is first checked for deleted, recycled or
' missing records, then handed to the module on the selected page. The map helper fills _MapGlobal
' with a find point and place geometries before showing it modally. Applying settings updates both
' UI toolkits, refreshes each open module, and disposes _MapGlobal so the next map call builds a
' new one.
Imports System.Windows.Forms.Cursors
Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Krypton theme manager; SetOptionenToApplication writes its global palette mode and chrome
    ''' and toolstrip switches from the view settings.
    ''' </summary>
    Public WithEvents KryptonManager As ComponentFactory.Krypton.Toolkit.KryptonManager

    ''' <summary>
    ''' Adds to the worker item the properties its ID_WorkerTyp needs, read from the shared _Export
    ''' and _App objects. FileNumber only affects the MultiBaseCS export: file 1 carries the user's
    ''' choices, and every other file gets fixed values.
    ''' </summary>
    Private Sub SetWorkerItemProperties(ByRef oWorkerItem As clsWorkerItem, ByVal FileNumber As Integer)

        ' Shared scratch buffer; each branch overwrites it right before the AddPropertyItem call
        ' that stores it.
        Dim strJSON As String = ""
        ' Only three worker types are handled; any other type returns without adding a property.
        Select Case oWorkerItem.ID_WorkerTyp


            Case eWorkerItemType.Export_MBCS_MultiBaseCS

                With oWorkerItem
                    ' Booleans travel as strings through IIf, e.g. CreateIndexes True gives "1"
                    ' and False gives "0"; the same encoding is used for every flag below.
                    .AddPropertyItem("CreateIndexes", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.CreateIndexes, "1", "0"))
                    .AddPropertyItem("ExportReferences", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportReferences, "1", "0"))
                    .AddPropertyItem("Remove_Bemerkung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Bemerkung, "1", "0"))
                    .AddPropertyItem("Remove_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Beobachter, "1", "0"))
                    .AddPropertyItem("Remove_Bestimmer", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Bestimmer, "1", "0"))
                    .AddPropertyItem("Remove_Ortsbezeichnung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Ortsbezeichnung, "1", "0"))
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("ExportDocuments_ToFile", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDocuments_ToFile, "1", "0"))
                    ' The file name is passed unchanged, not encoded as a flag.
                    .AddPropertyItem("ExportDocuments_FileName", _Export.Properties_Export_MBCS_MultiBaseCS.ExportDocuments_FileName)

                    ' When the list is empty no key is written at all, so the item holds no
                    ' "Remove_Zusatzfelder_IDUF" property rather than an empty JSON array; the
                    ' same pattern applies to every list below.
                    If _Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_IDUF.Count > 0 Then
                        'IDs
                        strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_IDUF, Newtonsoft.Json.Formatting.Indented)

                        .AddPropertyItem("Remove_Zusatzfelder_IDUF", strJSON)
                    End If

                    ' User-defined extra fields to drop, serialized the same way as the ID list
                    ' above.
                    If _Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_UserItems.Count > 0 Then
                        strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_UserItems, Newtonsoft.Json.Formatting.Indented)

                        .AddPropertyItem("Remove_Zusatzfelder_UserItems", strJSON)
                    End If

                End With

                ' Example: FileNumber 1 copies ExportDeleted_Beobachtungen from the settings,
                ' while FileNumber 2 always gets "0" for it and "1" for every
                ' MasterData_OnlyUsed_* key.
                If FileNumber = 1 Then
                    With oWorkerItem
                        .AddPropertyItem("ExportDeleted_Beobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDeleted_Beobachtungen, "1", "0"))
                        .AddPropertyItem("ExportDeleted_Masterdata", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDeleted_Masterdata, "1", "0"))
                        .AddPropertyItem("ExportKorrekturElemente", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportKorrekturElemente, "1", "0"))
                        .AddPropertyItem("FFH_ExportData", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportData, "1", "0"))
                        .AddPropertyItem("FFH_ExportBeobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportBeobachtungen, "1", "0"))
                        .AddPropertyItem("FFH_ExportSelectedOrte", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportSelectedOrte, "1", "0"))
                        ' FFH period and state values are stored as given, without the "1"/"0"
                        ' conversion.
                        .AddPropertyItem("FFH_Zeitraum_Ende", _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Zeitraum_Ende)
                        .AddPropertyItem("FFH_Zeitraum_Start", _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Zeitraum_Start)
                        .AddPropertyItem("FFH_Bundesland", _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Bundesland)

                        ' Lock status flags per data area, encoded like the other booleans.
                        .AddPropertyItem("LockStatus_Beobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Beobachtungen, "1", "0"))
                        .AddPropertyItem("LockStatus_OrteUndGebiete", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_OrteUndGebiete, "1", "0"))
                        .AddPropertyItem("LockStatus_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Beobachter, "1", "0"))
                        .AddPropertyItem("LockStatus_Herkunft", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Herkunft, "1", "0"))

                        ' One flag per master-data table.
                        .AddPropertyItem("MasterData_OnlyUsed_Atlas", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Atlas, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Beobachter, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Herkunft", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Herkunft, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_OrteUndGebiete", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_OrteUndGebiete, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Sammlung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Sammlung, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Regionen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Regionen, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Literatur", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Literatur, "1", "0"))
                        'FFH_Arten

                        If _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Arten.Count > 0 Then
                            'IDs
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_Arten, Newtonsoft.Json.Formatting.Indented)

                            ' Stored only when the FFH species list has entries.
                            .AddPropertyItem("FFH_Arten", strJSON)
                        End If

                        If _Export.Properties_Export_MBCS_MultiBaseCS.FFH_LRT.Count > 0 Then
                            'IDs
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_LRT, Newtonsoft.Json.Formatting.Indented)

                            ' Habitat type IDs, written only when present, like FFH_Arten.
                            .AddPropertyItem("FFH_LRT", strJSON)
                        End If

                        ' These GUID lists come from the application object, not from the export
                        ' properties. Each one is serialized only when it holds at least one
                        ' entry.
                        If _App.GUID_Beobachter_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Beobachter_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Beobachter_Export", strJSON)
                        End If

                        If _App.GUID_Atlas_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Atlas_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Atlas_Export", strJSON)
                        End If

                        If _App.GUID_Orte_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Orte_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Orte_Export", strJSON)
                        End If

                        If _App.GUID_Herkunft_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Herkunft_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Herkunft_Export", strJSON)
                        End If

                        If _App.GUID_Sammlung_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Sammlung_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Sammlung_Export", strJSON)
                        End If

                        If _App.GUID_Regionen_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Regionen_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Regionen_Export", strJSON)
                        End If

                        If _App.GUID_Literatur_Export.Count > 0 Then
                            strJSON = Newtonsoft.Json.JsonConvert.SerializeObject(_App.GUID_Literatur_Export, Newtonsoft.Json.Formatting.Indented)
                            .AddPropertyItem("GUID_Literatur_Export", strJSON)
                        End If

                    End With
                Else

                    ' For files after the first, deleted data, correction elements, FFH data and
                    ' lock status are forced off and all master data is limited to used entries.
                    ' FFH_ExportBeobachtungen, FFH_ExportSelectedOrte, the FFH period, state,
                    ' species and habitat keys and all GUID lists are not written here at all.
                    With oWorkerItem
                        .AddPropertyItem("ExportDeleted_Beobachtungen", "0")
                        .AddPropertyItem("ExportDeleted_Masterdata", "0")
                        .AddPropertyItem("ExportKorrekturElemente", "0")
                        .AddPropertyItem("FFH_ExportData", "0")
                        .AddPropertyItem("LockStatus_Beobachtungen", "0")
                        .AddPropertyItem("LockStatus_OrteUndGebiete", "0")
                        .AddPropertyItem("LockStatus_Beobachter", "0")
                        .AddPropertyItem("LockStatus_Herkunft", "0")

                        .AddPropertyItem("MasterData_OnlyUsed_Atlas", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Beobachter", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Herkunft", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_OrteUndGebiete", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Sammlung", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Regionen", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Literatur", "1")

                    End With

                End If

            ' Excel export writes three flags, the shared EPSG code and its field list.
            Case eWorkerItemType.Export_Excel_Beobachtungen

                With oWorkerItem
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("IsUseHerausgabe", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsUseHerausgabe, "1", "0"))
                    .AddPropertyItem("EPSG", _Export.EPSG)
                End With

                ' The Excel branch reads the ShapeFieldList property but stores the text under the
                ' key "ExcelFieldList", whereas the Shape branch stores it under "ShapeFieldList".
                strJSON = _Export.Properties_Export_Excel_Beobachtungen.ShapeFieldList.ToText(True)
                oWorkerItem.AddPropertyItem("ExcelFieldList", strJSON)

            ' Shape/GeoPackage export adds the accuracy values and the layer name besides the
            ' flags and the shared EPSG code.
            Case eWorkerItemType.Export_Shape_Beobachtungen

                With oWorkerItem
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("IsUseHerausgabe", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsUseHerausgabe, "1", "0"))
                    .AddPropertyItem("FehlendeGenauigkeit", _Export.Properties_Export_Shape_Beobachtungen.FehlendeGenauigkeit)

                    .AddPropertyItem("Genauigkeit", _Export.Properties_Export_Shape_Beobachtungen.Genauigkeit)
                    .AddPropertyItem("Geopackage_LayerName", _Export.Properties_Export_Shape_Beobachtungen.Geopackage_LayerName)
                    .AddPropertyItem("EPSG", _Export.EPSG)
                End With

                strJSON = _Export.Properties_Export_Shape_Beobachtungen.ShapeFieldList.ToText(True)
                oWorkerItem.AddPropertyItem("ShapeFieldList", strJSON)

        End Select

    End Sub


    ''' <summary>
    ''' Looks up a record from a GUID, an integer ID or free text. It first rejects deleted,
    ''' recycled or unknown records with a warning, then dispatches on the selected shortcut page.
    ''' Each rejection ends the method before any module is touched.
    ''' </summary>
    Private Sub SearchData(ByVal SearchText As String)

        ' The GUID status check runs whatever page is selected. An empty GUID skips the check but
        ' still reaches the dispatch below.
        If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(SearchText) Then
            If Not NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(SearchText) Then
                Dim eState As eDataStatus
                eState = _App.NetObjects.Functions.GetStatus_Daten(SearchText, _App)
                ' Any status other than these three lets the search continue.
                Select Case eState
                    Case eDataStatus.Deleted
                        MessageBox.Show("Die gesuchte Beobachtung wurde bereits gelöscht.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Case eDataStatus.Recyclebin
                        MessageBox.Show("Die gesuchte Beobachtung befindet sich im Papierkorb.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Case eDataStatus.NotFound
                        MessageBox.Show("Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                End Select

            End If

        End If

        ' Numeric IDs are status-checked only on the Fledermaus page; on the Batbase page a number
        ' goes straight to the ring-number lookup.
        If NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(SearchText) Then
            Select Case _ShortcutBar.SelectedPage
                Case UserControls.ShortcutBar.eModule.Fledermaus
                    Dim eState As eDataStatus
                    ' CInt raises OverflowException if the text is numeric but outside Integer
                    ' range.
                    eState = _App.NetObjects.Functions.GetStatus_Daten(CInt(SearchText), _App)
                    Select Case eState
                        Case eDataStatus.Deleted
                            MessageBox.Show("Die gesuchte Beobachtung wurde bereits gelöscht.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        Case eDataStatus.Recyclebin
                            MessageBox.Show("Die gesuchte Beobachtung befindet sich im Papierkorb.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        Case eDataStatus.NotFound
                            MessageBox.Show("Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                    End Select

            End Select

        End If

        ' Text that is neither a GUID nor a number leaves the Fledermaus page unchanged with no
        ' message. On Batbase it is used as a ring number as typed, and on BiologischeDatenbank it
        ' is passed to SearchItem.
        Select Case _ShortcutBar.SelectedPage
            Case UserControls.ShortcutBar.eModule.Fledermaus
                If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(SearchText) Then
                    ' A GUID is tested first, so it wins over the numeric branch.
                    _Eingabe.GUID_Daten = SearchText
                ElseIf NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(SearchText) Then
                    _Eingabe.ID_Daten = CInt(SearchText)
                End If
            ' Batbase searches by ring number, so a GUID or ID is first translated into the
            ' Ringnummer of the matching tblDaten row.
            Case UserControls.ShortcutBar.eModule.Batbase
                Dim strSearch As String = SearchText
                If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(SearchText) Then
                    ' The GUID is formatted for the current DBMS before it goes into the DLookup
                    ' criteria. NZ turns a missing value into "".
                    strSearch = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Ringnummer", "tblDaten", "GUID_Daten = " & NORNERIO.Standard.Components.clsGlobalFunctions.FormatGUID(SearchText, _App.Database.DBMS, ",", True), 0, Nothing, True), "")
                ElseIf NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(SearchText) Then
                    ' The numeric text is appended as is, e.g. "42" yields the criteria "ID_Daten
                    ' = 42".
                    strSearch = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Ringnummer", "tblDaten", "ID_Daten = " & SearchText, 0, Nothing, True), "")
                End If

                ' A non-empty ring number is handed to the Batbase control; the check below covers
                ' the empty case.
                If strSearch <> "" Then
                    _BatBase.Ringnummer = strSearch
                End If

                ' Reached with "" when the lookup found no row, or when the search text itself was
                ' empty.
                If strSearch = "" Then
                    MessageBox.Show("Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

            Case UserControls.ShortcutBar.eModule.BiologischeDatenbank
                ' The BirdBase control runs its own search. A False result shows an Information
                ' box, while the other not-found messages use a Warning icon.
                If _BirdBase.SearchItem(SearchText) = False Then
                    MessageBox.Show("Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


        End Select

    End Sub


    ''' <summary>
    ''' Shows a point and/or place geometries in the shared map dialog. Explicit coordinates take
    ''' precedence over the find point looked up from sGUID_Daten. sGUIDOrt and sGUID_TG add
    ''' outlines independently. On the entry and group pages, a confirmed edit writes the moved
    ''' point back. X, Y and nEPSG are ByRef but are not assigned here.
    ''' </summary>
    Private Sub ShowPointInMap(Optional ByVal sGUIDOrt As String = "",
                               Optional ByVal sGUID_TG As String = "",
                               Optional ByVal sGUID_Daten As String = "",
                               Optional ByRef X As Double = 0,
                               Optional ByRef Y As Double = 0,
                               Optional ByRef nEPSG As Long = 4326,
                               Optional ByVal bCanEdit As Boolean = False)

        Dim oGeometry As NetTopologySuite.Geometries.Geometry = Nothing
        Dim oPoint As NetTopologySuite.Geometries.Coordinate = Nothing
        ' Records whether anything was placed on the map. The list, BioDat and map pages skip the
        ' dialog when it stays False, but the entry and group pages open the dialog regardless.
        Dim bMapDataExists As Boolean = False

        CheckMapTypes(True)

        Cursor.Current = WaitCursor

        ' Built once and reused across calls until SetOptionenToApplication disposes it and sets
        ' it to Nothing.
        If _MapGlobal Is Nothing Then
            _MapGlobal = New UserControls.clsMap
            _MapGlobal.Application = _App
        End If

        With _MapGlobal
            ' All four layers are emptied first so markers from an earlier call do not remain.
            .ClearGeometries(UserControls.clsMap.eGeometrieTypes.Fundpunkte)
            .ClearGeometries(UserControls.clsMap.eGeometrieTypes.Orte)
            .ClearGeometries(UserControls.clsMap.eGeometrieTypes.Gruppenfunde)
            .ClearGeometries(UserControls.clsMap.eGeometrieTypes.Flächen)

            ' Example: X=0, Y=0 is treated as "no coordinate" and falls back to the GUID lookup,
            ' as does any point when nEPSG is 0 or negative. A point at X=7.1, Y=50.7 with nEPSG
            ' 4326 is used directly.
            If (X <> 0 Or Y <> 0) And nEPSG > 0 Then
                .SetFundpunkt(X, Y, nEPSG)
                bMapDataExists = True
            Else

                If Not NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(sGUID_Daten) Then
                    oPoint = _App.NetObjects.Functions.GetFundpunktFromGUID_Daten(_App, sGUID_Daten)
                    If Not oPoint Is Nothing Then

                        ' Looked-up find points are always set in EPSG 4326, independent of the
                        ' nEPSG argument.
                        .SetFundpunkt(oPoint.X, oPoint.Y, 4326)
                        bMapDataExists = True
                    End If
                End If

            End If


            If Not NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(sGUIDOrt) Then
                ' The place geometry is added with the same arguments as the area geometry below.
                oGeometry = _App.NetObjects.Functions.GetGeometryFromGUID_Ort(_App.Database, sGUIDOrt)

                .AddGeometrie(oGeometry, 30, True, False)
                bMapDataExists = True
            End If

            If Not NORNERIO.Standard.Components.clsGlobalFunctions.GUID_Empty(sGUID_TG) Then
                ' The sGUID_TG geometry is fetched with the same place lookup function.
                oGeometry = _App.NetObjects.Functions.GetGeometryFromGUID_Ort(_App.Database, sGUID_TG)

                .AddGeometrie(oGeometry, 30, True, False)
                bMapDataExists = True
            End If

        End With

        ' Restores the normal cursor before any modal dialog opens. The Exit Sub paths below rely
        ' on this, because they skip the final reset.
        Cursor.Current = [Default]

        Select Case _ShortcutBar.SelectedPage
            Case UserControls.ShortcutBar.eModule.Fledermaus
                If Not _Eingabe Is Nothing Then
                    With _MapGlobal
                        .AllowEdit = bCanEdit
                        ' The entry page shows the dialog without an owner, while the group page
                        ' passes Me. The point is copied back only when the dialog returns True
                        ' and editing was allowed.
                        If .ShowDialog(Nothing) Then
                            If bCanEdit Then
                                ' The edited coordinates go to the entry control with NoTolerance.
                                _Eingabe.Set_Fundpunkt(.Fundpunkt_X, .Fundpunkt_Y, eToleranz.NoTolerance, 5)
                            End If
                        End If
                    End With
                End If

            Case UserControls.ShortcutBar.eModule.Gruppenfunde
                If Not _Gruppe Is Nothing Then
                    With _MapGlobal
                        .AllowEdit = bCanEdit
                        If .ShowDialog(Me) Then
                            If bCanEdit Then
                                ' Same write-back as on the entry page, applied to the group
                                ' control.
                                _Gruppe.Set_Fundpunkt(.Fundpunkt_X, .Fundpunkt_Y, eToleranz.NoTolerance, 5)
                            End If
                        End If
                    End With
                End If

            ' The list, BioDat and map pages open the map read-only, and only when something was
            ' drawn.
            Case UserControls.ShortcutBar.eModule.Liste
                If bMapDataExists = False Then Exit Sub

                With _MapGlobal
                    .AllowEdit = False
                    .ShowDialog(Me)
                End With

            Case UserControls.ShortcutBar.eModule.BioDat
                If bMapDataExists = False Then Exit Sub

                With _MapGlobal
                    .AllowEdit = False
                    .ShowDialog(Me)
                End With

            ' Both map pages share the same read-only display.
            Case UserControls.ShortcutBar.eModule.Karte, UserControls.ShortcutBar.eModule.WebTileKarte
                If bMapDataExists = False Then Exit Sub

                With _MapGlobal
                    .AllowEdit = False
                    .ShowDialog(Me)
                End With

        End Select

        Cursor.Current = [Default]

    End Sub

    Private Sub CheckMapTypes(ShowMessage As Boolean)

        If Optionen.LocalizationSettings.MapType = eMapTypes.DeLorme And False Then
            Optionen.LocalizationSettings.MapType = eMapTypes.Google
            Optionen.LocalizationSettings.Store()
        End If

        If Optionen.LocalizationSettings.MapType = eMapTypes.OStreetMap And False Then
            Optionen.LocalizationSettings.MapType = eMapTypes.Google
            Optionen.LocalizationSettings.Store()
        End If
    End Sub

    ''' <summary>
    ''' Pushes the stored options to the running UI. It sets the Krypton palette and DevExpress
    ''' skin, then refreshes each module control that has been created. The null-conditional calls
    ''' skip modules not yet loaded. The optional wait bar is opened at the start and closed at the
    ''' end.
    ''' </summary>
    Private Sub SetOptionenToApplication(bShowWaitBar As Boolean)

        If bShowWaitBar Then ShowWaitBar("Einstellungen werden übernommen. Bitte warten...")

        'Krypton-Theme definitiv updaten
        Try
            ' An exception while setting the Krypton palette is swallowed, so the DevExpress skin
            ' and the module refreshes still run.
            With KryptonManager
                .GlobalPaletteMode = Optionen.ViewSettings.VisualTheme

                .GlobalAllowFormChrome = True
                .GlobalApplyToolstrips = True
            End With
        Catch ex As Exception

        End Try

        ' Sets the DevExpress default look-and-feel for the whole application to the chosen skin.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(Optionen.ViewSettings.DevExSkinStyle)

        'ctlEingabe
        If Not _Eingabe Is Nothing Then
            ' Combos, species list, map and design are reloaded before the data refresh, so the
            ' data is shown with the new settings.
            With _Eingabe
                .ReLoadCombos()
                .RefreshCombo_Arten()
                .RefreshMap()
                .RefreshDesign()

                ' A new observation only has its find point refreshed with zero coordinates; an
                ' existing one reloads its data.
                If .Beobachtung_IsNew Then
                    .RefreshDataFundpunkt(0, 0)
                Else
                    .RefreshData(False)
                End If
            End With
        End If

        'ctlGruppen
        _Gruppe?.RefreshDesign()
        ' Design is refreshed before data, matching the order used for the entry control.
        _Gruppe?.RefreshData(False)

        'ctlBatbase
        _BatBase?.RefreshForm(False)

        'ctlKarte
        If Not _Karte Is Nothing Then
            ' The map control's layer limit is reset to 20 whenever settings are applied.
            _Karte.MaxLayers = 20

            Dim bIsDirty As Boolean = False

        End If

        'ctlListe
        _Liste?.RefreshList(False, 5, False)

        ' The map dialog is disposed and set to Nothing so the next ShowPointInMap builds a fresh
        ' one with the new settings.
        _MapGlobal?.Dispose()
        _MapGlobal = Nothing

        'ctlZusatzmodule
        _Zusatzmodule?.RefreshEnabled()

        ' Closes the wait bar only when this call opened it.
        If bShowWaitBar Then CloseWaitBar()


    End Sub

End Class
