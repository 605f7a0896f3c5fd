' Shows observation records as points on one of three map modules (Fundortkarte, WebTileKarte,
' ExportMap), builds the module header text for master data, and relays events from the map, list,
' place and master-data controls to button and status-bar refreshes. Plotting starts in
' ShortcutBar_ShowInMap: it confirms very large filter results, switches to the target module and
' calls ShowFundPunkte. ShowFundPunkte takes records from _Liste, clears the old layer, adds
' points, sets layer properties and refreshes the target map. Each map's MapRefreshed event then
' passes its layer list back to the shortcut bar. The remaining members open query dialogs that
' set filters on _Liste, change the web tile provider or run the Herausgabe export.
Imports ComponentFactory.Krypton.Toolkit
Imports DevExpress.Utils.Animation
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.BaseClasses.My.Resources
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.My.Resources
Imports NORNERIO.Standard.RessourcenFiles

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' Daten anzeigen
#Region "Fundpunkte anzeigen"

    ''' <summary>
    ''' Nothing happens when sLayer is empty or no list exists. Points are rebuilt only while
    ''' _RefreshFundpunkte is set, but the target map is refreshed at the end in either case. Errors
    ''' are reported through ShowErrorMessage together with the last step reached, and the Finally
    ''' block runs on every exit, including the early Exit Sub paths inside the Try.
    ''' </summary>
    Private Sub ShowFundPunkte(ByVal sLayer As String, ByVal ZielModul As ShortcutBar.eModule, Optional ByVal nDataSourceMode As clsEnums.eDataSourceMode = clsEnums.eDataSourceMode.Filter, Optional ByVal Color As eFundpunkte = eFundpunkte.kreisSchwarz, Optional ByVal GisColor As Drawing.Color = Nothing, Optional ByVal nSize As Integer = 10, Optional ByVal IsShowWaitBar As Boolean = True)

        Dim Beobachtungen As List(Of clsBeobachtungData) = Nothing
        Dim Art As clsArt = Nothing
        Dim BeoCount As Integer = 0

        Dim LayerCaption As String = ""
        Dim FileSystem As New clsFileFunctions
        Dim FileName As String = ""
        Dim FileTitle As String = ""
        Dim FileDir As String = ""
        Dim ShowOpenFileDialog As Boolean = False
        Dim LogErrNr As String = ""

        Try

            ' LogErrNr is raised before each stage so the error message names the last stage
            ' reached; for example, an exception while setting the period icons reports "110".
            LogErrNr = "10"

            If sLayer = "" Then Exit Sub
            If _Liste Is Nothing Then Exit Sub
            If GisColor = Nothing Then GisColor = Drawing.Color.Red

            LogErrNr = "20"

            ' When this flag is off, the data rebuild is skipped but the map refresh after the
            ' block still runs for the chosen module.
            If _RefreshFundpunkte Then

                ' Verbreitungskarte
                If ZielModul = ShortcutBar.eModule.Fundortkarte Then If _Karte Is Nothing Then Exit Sub
                ' Each target module needs its map object; if it is missing the method leaves
                ' before clearing, adding or refreshing anything.
                If ZielModul = ShortcutBar.eModule.WebTileKarte Then If _WebTileKarte Is Nothing Then Exit Sub
                If ZielModul = ShortcutBar.eModule.ExportMap Then If _ExportMap Is Nothing Then Exit Sub

                ' Alle Beobachtungen, welche lokalisierbar sind
                LogErrNr = "30"

                ' Filter mode takes every record that matches the current filter, and
                ' AktuelleListe takes only the records selected in the list. Any other mode leaves
                ' Beobachtungen as Nothing, so the old layer is cleared and nothing new is added.
                Select Case nDataSourceMode

                    Case clsEnums.eDataSourceMode.Filter

                        ' The wait bar is shown only in filter mode, where the result can be
                        ' large; the Finally block closes it on every path.
                        If IsShowWaitBar Then ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")
                        Beobachtungen = _Liste.FilterItems

                    Case clsEnums.eDataSourceMode.AktuelleListe

                        Beobachtungen = _Liste.SelectedListItems

                End Select

                LogErrNr = "40"

                ' Bisherigen Layer löschen
                If ZielModul = ShortcutBar.eModule.Fundortkarte Then
                    ' The layer is cleared before points are added, so calling again with the same
                    ' layer name replaces the points instead of adding a second copy. If this
                    ' removes the last layer, an automatic caption is blanked.
                    _Karte.Clear_Layer(sLayer)
                    If _Karte.LayerCount = 0 Then If Optionen.MapViewSettings.IsAutoMapCaption Then _Karte.Caption_Text = ""
                End If

                If ZielModul = ShortcutBar.eModule.WebTileKarte Then
                    _WebTileKarte.ClearOverlay(sLayer)
                End If

                If ZielModul = ShortcutBar.eModule.ExportMap Then
                    ' On the export map all data is cleared, not just sLayer, and sLayer is not
                    ' used again on this path.
                    _ExportMap.ClearData()
                End If

                LogErrNr = "50"

                If Not Beobachtungen Is Nothing Then
                    If Beobachtungen.Count > 0 Then
                        If ZielModul = ShortcutBar.eModule.ExportMap Then

                            ' Beobachtungspunkte einfügen
                            With _ExportMap

                                CloseWaitBar()
                                ' BeoCount is read afterwards as the number of points added. If
                                ' the add fails, the partly filled export map is emptied and the
                                ' method returns without calling CreateMap.
                                If Not .Add_Beobachtungen(Beobachtungen, BeoCount) Then
                                    _ExportMap.ClearData()
                                    Exit Sub
                                End If

                                If BeoCount > 0 Then

                                    ' The species is taken from the records through ID_ArtOf, and
                                    ' the display-mode option picks which of its names becomes the
                                    ' caption. A mode not listed leaves LayerCaption empty here.
                                    Art = New clsArt(_App, ID_ArtOf(Beobachtungen))

                                    Select Case Optionen.Options.ArtDisplayModus

                                        Case clsEnums.eArtDisplayModus.DeutscherName : LayerCaption = Art.Art_Deutsch
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus : LayerCaption = Art.Art_Subgenus
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus_Autor : LayerCaption = Art.Art_Subgenus_Autor
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName : LayerCaption = Art.Art_Wissenschaftlich
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Autor : LayerCaption = Art.Art_Wissenschaftlich_Autor

                                    End Select

                                    LogErrNr = "80"

                                    If Optionen.MapViewSettings.IsAutoMapCaption Then .Caption_Text = LayerCaption

                                End If

                            End With

                        ElseIf ZielModul = ShortcutBar.eModule.Fundortkarte Then

                            ' The layer name is the default caption and is kept when no points
                            ' were added or the map has no layer.
                            LayerCaption = sLayer

                            LogErrNr = "60"


                            ' Beobachtungspunkte einfügen
                            With _Karte

                                CloseWaitBar()
                                ' On failure the half-built layer is removed, and the final
                                ' RefreshMap is skipped because of the Exit Sub.
                                If Not .Add_Beobachtungen(sLayer, Beobachtungen, BeoCount) Then
                                    _Karte.Clear_Layer(sLayer)
                                    Exit Sub
                                End If

                                LogErrNr = "70"

                                ' Beobachtungspunkte vorhanden und Layer in Verbreitungskarte vorhanden?
                                If BeoCount > 0 And .LayerCount >= 1 Then

                                    Art = New clsArt(_App, ID_ArtOf(Beobachtungen))

                                    Select Case Optionen.Options.ArtDisplayModus

                                        Case clsEnums.eArtDisplayModus.DeutscherName : LayerCaption = Art.Art_Deutsch
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus : LayerCaption = Art.Art_Subgenus
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus_Autor : LayerCaption = Art.Art_Subgenus_Autor
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName : LayerCaption = Art.Art_Wissenschaftlich
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Autor : LayerCaption = Art.Art_Wissenschaftlich_Autor

                                    End Select

                                    LogErrNr = "80"

                                    ' The scientific name becomes the map's file name; otherwise
                                    ' the generic name "Verbreitungskarte" is used.
                                    .FileName = Art.Art_Wissenschaftlich
                                    If Optionen.MapViewSettings.IsAutoMapCaption Then .Caption_Text = LayerCaption

                                Else

                                    .FileName = "Verbreitungskarte"

                                End If

                                LogErrNr = "90"

                                ' Layer Beobachtungen
                                If sLayer = "Beobachtungen" And BeoCount > 0 Then
                                    ' Only the default layer gets the species in its label, e.g.
                                    ' "Beobachtungen (<scientific name>)". Other layer names, or
                                    ' an empty result, keep the plain layer name.
                                    .LayerProperties(sLayer).Bezeichnung = sLayer & " (" & Art.Art_Wissenschaftlich & ")"
                                Else
                                    .LayerProperties(sLayer).Bezeichnung = sLayer
                                End If

                                LogErrNr = "100"

                                ' Layer-Eigenschaften
                                .LayerProperties(sLayer).Icon_Farbe = Color
                                .LayerProperties(sLayer).Icon_Verlauf = True

                                ' The period list is rebuilt from the three year boundaries in the
                                ' options. Each year is added as both key and value, so the list
                                ' is cleared first to avoid adding entries twice.
                                .LayerProperties(sLayer).ZeitraumList.Clear()
                                .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_1, Optionen.MapViewSettings.Zeitraum_Jahr_1)
                                .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_2, Optionen.MapViewSettings.Zeitraum_Jahr_2)
                                .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_3, Optionen.MapViewSettings.Zeitraum_Jahr_3)

                                LogErrNr = "110"

                                ' Only the two point styles listed are mapped to a pie-chart
                                ' colour; any other setting leaves Diagramm_Farbe unchanged.
                                Select Case Optionen.MapViewSettings.MapDiagramColor

                                    Case eFundpunkte.kreisSchwarz : .LayerProperties(sLayer).Diagramm_Farbe = eTortendiagrammColor.schwarz
                                    Case eFundpunkte.kreisWeiss : .LayerProperties(sLayer).Diagramm_Farbe = eTortendiagrammColor.multiBase

                                End Select

                                ' Icon colours and sizes for periods 0 to 4 come from the map view
                                ' options, not from the Color or nSize parameters.
                                .LayerProperties(sLayer).Zeitraum_1_Icon = Optionen.MapViewSettings.Zeitraum_Color_1
                                .LayerProperties(sLayer).Zeitraum_2_Icon = Optionen.MapViewSettings.Zeitraum_Color_2
                                .LayerProperties(sLayer).Zeitraum_3_Icon = Optionen.MapViewSettings.Zeitraum_Color_3
                                .LayerProperties(sLayer).Zeitraum_4_Icon = Optionen.MapViewSettings.Zeitraum_Color_4
                                .LayerProperties(sLayer).Zeitraum_0_Icon = Optionen.MapViewSettings.Zeitraum_Color_0

                                LogErrNr = "120"

                                .LayerProperties(sLayer).Zeitraum_1_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_1
                                .LayerProperties(sLayer).Zeitraum_2_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_2
                                .LayerProperties(sLayer).Zeitraum_3_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_3
                                .LayerProperties(sLayer).Zeitraum_4_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_4
                                .LayerProperties(sLayer).Zeitraum_0_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_0

                            End With

                        ElseIf ZielModul = ShortcutBar.eModule.WebTileKarte Then

                            ' Webmap

                            LogErrNr = "150"

                            ' On the web map the caption defaults to the layer name, and the layer
                            ' Caption below is always sLayer.
                            LayerCaption = sLayer

                            ' Beobachtungspunkte einfügen
                            With _WebTileKarte

                                ' If the add fails, the overlay for this layer is removed and the
                                ' method returns before the web map is refreshed.
                                If Not .Add_Beobachtungen(sLayer, Beobachtungen, BeoCount) Then
                                    _WebTileKarte.ClearOverlay(sLayer)
                                    Exit Sub
                                End If

                                LogErrNr = "160"

                                ' Beobachtungspunkte vorhanden und Layer in Verbreitungskarte vorhanden?
                                If BeoCount > 0 And False Then

                                    Art = New clsArt(_App, ID_ArtOf(Beobachtungen))
                                    Select Case Optionen.Options.ArtDisplayModus
                                        Case clsEnums.eArtDisplayModus.DeutscherName : LayerCaption = Art.Art_Deutsch
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus : LayerCaption = Art.Art_Subgenus
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Subgenus_Autor : LayerCaption = Art.Art_Subgenus_Autor
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName : LayerCaption = Art.Art_Wissenschaftlich
                                        Case clsEnums.eArtDisplayModus.wissenschaftlicherName_Autor : LayerCaption = Art.Art_Wissenschaftlich_Autor
                                    End Select

                                End If

                                LogErrNr = "170"

                                ' Layer-Eigenschaften
                                .LayerProperties(sLayer).Caption = sLayer
                                ' Unlike the Fundortkarte path, the web map uses the caller's
                                ' Color and nSize for its points.
                                .LayerProperties(sLayer).IconFundpunkt = Color
                                .LayerProperties(sLayer).IconSize = nSize
                                .LayerProperties(sLayer).IconVerlauf = True

                            End With

                        End If

                    End If

                End If


            End If

            ' This refresh runs even when _RefreshFundpunkte is off or no records were found, so
            ' the target map always redraws its current state.
            LogErrNr = "180"
            If ZielModul = ShortcutBar.eModule.Fundortkarte Then
                _Karte?.RefreshMap(False)
            End If

            If ZielModul = ShortcutBar.eModule.WebTileKarte Then
                ' The web map also zooms to its geometries, so the newly added points come into
                ' view.
                _WebTileKarte?.RefreshMap(True, True, False)
                _WebTileKarte?.ZoomToGeometries()
            End If

            If ZielModul = ShortcutBar.eModule.ExportMap Then
                _ExportMap?.CreateMap(True)
            End If

        Catch ex As Exception

            ShowErrorMessage(ex, LogErrNr)

        Finally

            ' The record list is emptied and the reference dropped. Progress and wait bars are
            ' closed whichever way the method ended.
            Beobachtungen?.Clear()
            Beobachtungen = Nothing

            CloseProgressBar()
            CloseWaitBar()

            If ShowOpenFileDialog Then
                System.Windows.Forms.Application.DoEvents()
                _App.MsgBoxCheckBox(clsApplication.eMsgBoxCheckBox.OverView_ExportNativeFileFormat, "")
            End If

        End Try

    End Sub

#End Region

    ' Stammdaten
#Region "Stammdaten"

    ''' <summary>
    ''' Builds the module header from the module name, the master-data name and
    ''' HeadingTextAdditional. For example, Biotope with a biotope list name set gives
    ''' "&lt;module&gt;: &lt;master data name&gt; (&lt;list name&gt;, Version
    ''' &lt;version&gt;)&lt;extra&gt;". With no master-data control, only the module name and the
    ''' extra text are shown.
    ''' </summary>
    Private Sub ModulBeschriftungStammdaten(Optional ByVal HeadingTextAdditional As String = "")

        If _Stammdaten Is Nothing Then

            Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & HeadingTextAdditional

        Else

            ' The Artenbaum case uses a fixed label. Other kinds show the master-data name only
            ' when it is not empty, so the header never ends in a bare ": ".
            Select Case _Stammdatenauswahl

                Case clsEnums.eMasterData.Biotope

                    If _App.Optionen.Options.Biotopliste_Name <> "" Then

                        Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & " (" & _App.Optionen.Options.Biotopliste_Name & ", Version " & _App.Optionen.Options.Biotopliste_Version & ")" & HeadingTextAdditional

                    Else

                        Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & HeadingTextAdditional

                    End If

                Case clsEnums.eMasterData.Artenbaum

                    Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & ": Artenbaum" & HeadingTextAdditional

                Case Else

                    If _Stammdaten.Data.MasterDataNameEx <> "" Then
                        Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & HeadingTextAdditional
                    Else
                        Header_Modul.Values.Heading = _ShortcutBar.Get_ModulName(ShortcutBar.eModule.Stammdaten) & HeadingTextAdditional
                    End If

            End Select

        End If

    End Sub

#End Region

    ' ProgressBar
#Region "ProgressBar"

    ''' <summary>
    ''' Returns True when a progress bar is already open, after warning the user; callers should
    ''' stop in that case. The taskbar progress is set to paused while the message is shown and set
    ''' back to normal afterwards.
    ''' </summary>
    Private Function CheckProgress() As Boolean

        If Not _ProgressBar Is Nothing Then

            TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.Paused, _App.System.MainWindow.Handle)
            MessageBox.Show(cMsgProgressHinweis, _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.Normal, _App.System.MainWindow.Handle)
            Return True

        End If

        Return False

    End Function

#End Region

    ' ShortcutBar
#Region "ShortcutBar"

    ''' <summary>
    ''' Handles the shortcut bar's request to plot records. In filter mode it counts all matching
    ''' records first; above 50000 (e.g. 60000) the user must confirm, and No is the default button.
    ''' Other modes go straight on.
    ''' </summary>
    Private Sub ShortcutBar_ShowInMap(ByVal ExportModus As clsEnums.eDataSourceMode, ByVal ZielModul As ShortcutBar.eModule, ByVal LayerName As String, ByVal Color As eFundpunkte, ByVal GisColor As Drawing.Color, ByVal nSize As Integer) Handles _ShortcutBar.ShowInMap

        Dim BeoCount As Integer

        Select Case ExportModus

            Case clsEnums.eDataSourceMode.Filter

                If Not _Liste Is Nothing Then

                    BeoCount = _Liste.NumRecordsAll
                    If BeoCount > 50000 Then
                        If Not MessageBox.Show("Sie beabsichtigen " & clsGlobalFunctions.FormatTausendertrennzeichen(BeoCount) & " Beobachtungen zu visualisieren." & vbNewLine & "Dies kann eine gewisse Zeit in Anspruch nehmen." & vbNewLine & vbNewLine & "Möchten Sie die Bearbeitung wirklich fortsetzen?" _
                            , _App.Version.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then Exit Sub
                    End If

                End If

            Case Else

        End Select

        ' The target module is selected before plotting, so its map object exists and the page
        ' check below can succeed.
        Select_Modul(ZielModul, "ShortcutBar_ShowInMap", "")

        ' An empty layer name falls back to "Beobachtungen", the name ShowFundPunkte gives the
        ' species label.
        If LayerName = "" Then LayerName = "Beobachtungen"
        ' Points are plotted only if the selection actually switched the shortcut bar to the
        ' target module; the wait bar is always shown here.
        If _ShortcutBar.SelectedPage = ZielModul Then
            ' ShortcutBar_SelectedPageChanged erzwingen, da mehrere Layer eingefügt werden müßten.
            ShowFundPunkte(LayerName, ZielModul, ExportModus, Color, GisColor, nSize, True)
        End If

    End Sub

#End Region

#Region "WebTileKarte"

    ''' <summary>
    ''' After each web map refresh, its current layers are passed to the shortcut bar and the ribbon
    ''' buttons are updated.
    ''' </summary>
    Private Sub _WebTileKarte_MapRefreshed() Handles _WebTileKarte.MapRefreshed
        _ShortcutBar.SetMapLayers(ShortcutBar.eModule.WebTileKarte, _WebTileKarte.MapLayers)
        RefreshButtons()
    End Sub


#End Region

#Region "Overview Karte"

    ''' <summary>
    ''' Keeps the shortcut bar's layer list for the Fundortkarte in step with the map after every
    ''' refresh.
    ''' </summary>
    Private Sub _Karte_MapRefreshed() Handles _Karte.MapRefreshed
        _ShortcutBar.SetMapLayers(ShortcutBar.eModule.Fundortkarte, _Karte.MapLayers)
        RefreshButtons()
    End Sub

#End Region

#Region "Liste"

    ''' <summary>
    ''' Opens the master data on the SQL functions page when the list asks for it.
    ''' </summary>
    Private Sub _Liste_ShowMasterDataSQL() Handles _Liste.ShowMasterDataSQL
        ShowStammdaten(clsEnums.eMasterData.SQLFunctions, 0, "")
    End Sub

#End Region

#Region "Tile-Server"

    ''' <summary>
    ''' Handles tool strip items whose Tag holds a GMap.NET map provider and switches the web map to
    ''' that provider. Clicks from other senders, or items with any other Tag, are ignored.
    ''' </summary>
    Private Sub AddWebTileServer(ByVal sender As Object, ByVal e As EventArgs)

        If _WebTileKarte Is Nothing Then Exit Sub

        Dim c As ToolStripItem = TryCast(sender, ToolStripItem)
        If c Is Nothing Then Exit Sub

        If Not TypeOf c.Tag Is GMap.NET.MapProviders.GMapProvider Then Exit Sub

        _WebTileKarte.SetMapProvider(DirectCast(c.Tag, GMap.NET.MapProviders.GMapProvider))

    End Sub

#End Region

#Region "Herausgabeassistent"

    ''' <summary>
    ''' Refuses to start while a progress bar is open or when the user lacks the export right, and
    ''' shows the right-check text as the warning. Otherwise it opens a cancellable progress bar and
    ''' runs the Herausgabe. A completion message appears only when Start returns True, and the
    ''' progress bar is closed in both cases.
    ''' </summary>
    Private Sub ExportHerausgabeassistent()

        Dim Text As String = ""

        If Not _ProgressBar Is Nothing Then
            MessageBox.Show(cMsgProgressHinweis, _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Not _App.User.HasRights(clsEnums.eUserRights.ArtListen_ExportHerausgabeassistent, "", Text, "") Then
            MessageBox.Show(Text, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        InitProgress(False, "Aktion wird durchgeführt... Bitte warten...", 0, 100, 0, 1, False, "", False, 0, 100, 1, False, True, "Möchten Sie den aktuellen Vorgang abbrechen?", _NewProgress)

        If _Herausgabe Is Nothing Then
            ' The Herausgabe object is created once and kept in the field for later calls; only
            ' its Application is set again on each run.
            _Herausgabe = New NORNERIO.MultiBaseCS.Interfaces.clsHerausgabe(_App)
        End If

        Dim IsStarted As Boolean

        With _Herausgabe
            .Application = _App
            IsStarted = .Start()
            If IsStarted = False Then
                CloseProgressBar()
            Else
                If IsStarted Then MessageBox.Show("Die Herausgabe wurde abgeschlossen.", _App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                CloseProgressBar()
            End If
        End With

    End Sub

#End Region

#Region "Zusatzmodule"

    ''' <summary>
    ''' When the add-in type changes, the module header is rebuilt, the action is logged and the
    ''' ribbon buttons are refreshed.
    ''' </summary>
    Private Sub _Zusatzmodule_AddInTypeChanged() Handles _Zusatzmodule.AddInTypeChanged
        ModulBeschriftungZusatzmodule("")
        _App?.AddApplicationLog(cRegistryName, "_Zusatzmodule.AddInTypeChanged", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

#End Region

#Region "_OrteUndGebiete"

    ''' <summary>
    ''' Each of the four place-and-area events writes a log entry, then refreshes the ribbon buttons
    ''' and the status bar.
    ''' </summary>
    Private Sub _OrteUndGebiete_DatasetChanged() Handles _OrteUndGebiete.DatasetChanged
        _App?.AddApplicationLog(cRegistryName, "_OrteUndGebiete.DatasetChanged", "Do: RefreshButtons", "")
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_DisplayTypeChanged() Handles _OrteUndGebiete.DisplayTypeChanged
        _App?.AddApplicationLog(cRegistryName, "_OrteUndGebiete.DisplayTypeChanged", "Do: RefreshButtons", "")
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_OrtSelected(GUID_Ort As String) Handles _OrteUndGebiete.OrtSelected
        _App?.AddApplicationLog(cRegistryName, "_OrteUndGebiete.OrtSelected", "Do: RefreshButtons", "")
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    Private Sub _OrteUndGebiete_RefreshButtons() Handles _OrteUndGebiete.RefreshButtons
        _App?.AddApplicationLog(cRegistryName, "_OrteUndGebiete.RefreshButtons", "Do: RefreshButtons", "")
        RefreshButtons()
        RefreshStatusBar("")
    End Sub

    ''' <summary>
    ''' Switches to the web map and adds the places for ItemsKey under the fixed caption "Orte und
    ''' Gebiete", then redraws the map.
    ''' </summary>
    Private Sub _OrteUndGebiete_ShowInGMapMap(ItemsKey As String)

        Select_Modul(ShortcutBar.eModule.WebTileKarte, Nothing, "")
        _WebTileKarte?.Add_Orte(ItemsKey, "Orte und Gebiete")
        _WebTileKarte?.RefreshMap(True, True, False)

    End Sub

    ''' <summary>
    ''' Same as the single-argument version, but the overlay caption comes from the event.
    ''' </summary>
    Private Sub _OrteUndGebiete_ShowInGMapMap(ItemsKey As String, LayerCaption As String) Handles _OrteUndGebiete.ShowInGMapMap

        Select_Modul(ShortcutBar.eModule.WebTileKarte, Nothing, "")
        _WebTileKarte?.Add_Orte(ItemsKey, LayerCaption)
        _WebTileKarte?.RefreshMap(True, True, False)

    End Sub

#End Region

#Region "_Stammdaten"

    ''' <summary>
    ''' Switches to the web map, adds the master-data geographic items by their IDs and redraws the
    ''' map.
    ''' </summary>
    Private Sub _Stammdaten_ShowInGMapMap(IDs_GeographicItems As List(Of String)) Handles _Stammdaten.ShowInGMapMap

        Select_Modul(ShortcutBar.eModule.WebTileKarte, Nothing, "")
        _WebTileKarte?.Add_GeographicItems(IDs_GeographicItems)

        _WebTileKarte?.RefreshMap(True, True, False)

    End Sub

#End Region

    ''' <summary>
    ''' Asks for a date range and applies it as a list filter only when the dialog returns OK; Using
    ''' disposes the dialog afterwards.
    ''' </summary>
    Private Sub DoQueryDatumsbereich()

        Using frm As New frmAssiQueryDatumsbereich(Application)

            If frm.ShowDialog(Me) = DialogResult.OK Then
                _Liste.SetFilter(frm.FilterModus, frm.FilterText, "", "", False)
            End If

        End Using

    End Sub

    ''' <summary>
    ''' The species search form is created once and kept in the application object store, so its
    ''' settings are reset on every call before RefreshForm. When the user chooses to include child
    ''' taxa, the ArtSQLChilds filter is used; otherwise the ArtenSQL filter is used.
    ''' </summary>
    Private Sub DoQueryArt()

        If Not _App.Objects.Exists(clsApplication_Objects.eObjects.frmSearchArt) Then
            _App.Objects.AddObject(clsApplication_Objects.eObjects.frmSearchArt, New frmSearchArt(_App))
        End If

        With DirectCast(_App.Objects.GetObject(clsApplication_Objects.eObjects.frmSearchArt), frmSearchArt)

            .CanSearchChilds = True
            .MultiSelect = False
            .Root_SystemCode = ""
            .Root_Gruppe = 0
            .Kategorie_Locked = False
            .RefreshForm()

            If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            If .SearchChilds Then
                _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ArtSQLChilds, .Selected_SystemCode, "", "", False)
            Else
                _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ArtenSQL, .Selected_SystemCode, "", "", False)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Opens the query editor for observations and applies the built query as a list filter on OK.
    ''' The form is disposed whatever the dialog result.
    ''' </summary>
    Private Sub DoQueryDetails()

        Dim frm As New frmEditQuery(_App, clsEnums.eFilterEntity.Beobachter)

        With frm

            .InitForm(clsFilterFields.eFilterType.Beobachtungen, Nothing, "")

            If .ShowDialog(Me) = DialogResult.OK Then
                Dim QueryBuilderItem As clsQueryBuilderItem = .QueryBuilderItem
                _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Query, QueryBuilderItem.Query, "", "", False)
            End If

            .Dispose()

        End With

    End Sub

End Class
