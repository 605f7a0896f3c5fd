' Builds one ribbon group for the screen named by the menu constant in Tag, captions it, picks its
' icon and adds it to the matching ribbon tab. The group holds two medium-size triples: grpLine1
' takes caption labels and grpLine4 takes the working controls. Depending on Tag, those controls
' are a map-type drop-down button with its context menu, a coordinate-system combo, a search box,
' a row-limit combo or filter combos. Combos kept in form fields or in _EPSGCombos are created
' only while absent, so a repeat call for the same Tag builds a new group without those combos.
' Every control sends its events to handlers on frmMain.
Imports ComponentFactory.Krypton.Ribbon
Imports NORNERIO.Standard
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.KryptonEx
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.GIS
Imports NORNERIO.MultiBaseCS.BaseClasses


Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Fügt eine Ribbon Group den Elementen hinzu
    ''' </summary>
    Private Sub Ribbon_AddGroupSearchTools(Tag As Object, bAllowCollapsed As Boolean)

        'RibbonGroup anlegen
        Dim grpNew As KryptonRibbonGroup = Nothing
        ' grpLine1 holds only labels and is filled only for the two filter tags; grpLine4 holds
        ' the button, combos and search box that the labels describe.
        Dim grpLine1 As KryptonRibbonGroupTriple = Nothing
        ' One variable serves every label; each New replaces the reference only after the previous
        ' label has been added to grpLine1, so no label is lost.
        Dim grpLine3 As KryptonRibbonGroupLabel
        Dim grpLine4 As KryptonRibbonGroupTriple = Nothing
        Dim grpBtn As KryptonRibbonGroupButton = Nothing
        Dim mnu As ContextMenuStrip = Nothing

        'Hilfsklassen
        Dim clsControls As New clsControls
        ' The helper creates ribbon buttons and custom controls; each call receives the triple to
        ' use as the new item's container.
        Dim clsKrypton As New clsRibbon

        'Inhalte....
        Dim grpSearchBox As KryptonRibbonGroupCustomControl = Nothing
        Dim cIDSuche As Eingabe = Nothing
        Dim combo As ComponentFactory.Krypton.Ribbon.KryptonRibbonGroupComboBox = Nothing
        ' Filled from the values of eKnownEPSGSystems; each value is tried as an EPSG code when
        ' the coordinate-system combo is built.
        Dim lstEPSG() As Integer
        Dim crs As clsCoordinateSystem = Nothing
        Dim lvi As ListViewItem = Nothing
        Dim lviDefault As ListViewItem = Nothing

        'Gruppe erstellen
        grpNew = New KryptonRibbonGroup

        ' Tag both picks the caption, icon and tab below and stays on the group, so code handling
        ' the group later can tell which screen it belongs to.
        With grpNew
            .Tag = Tag
            .AllowCollapsed = bAllowCollapsed

            ' A Tag outside these eight cases leaves TextLine1 unchanged, so the group shows no
            ' caption.
            Select Case Tag
                Case clsEnums.eMenuConstants.Tool_IdSuche : .TextLine1 = "Einstellungen & ID-Suche"
                Case clsEnums.eMenuConstants.Tool_GUID_Suche : .TextLine1 = "Einstellungen & GUID-Suche"
                Case clsEnums.eMenuConstants.Tool_Ringnummern_Suche : .TextLine1 = "Einstellungen & Ringnummern-Suche"
                Case clsEnums.eMenuConstants.frmKarte : .TextLine1 = "Einstellungen"
                Case clsEnums.eMenuConstants.frmOrteUndGebiete_Filter : .TextLine1 = "Filter"
                Case clsEnums.eMenuConstants.LISTE_FILTER : .TextLine1 = "Einstellungen"
                Case clsEnums.eMenuConstants.Importe_Gemischt : .TextLine1 = "Filter"
                Case clsEnums.eMenuConstants.Stammdaten_Tiere : .TextLine1 = "Einstellungen"
            End Select


            ' Only the two filter screens, frmOrteUndGebiete_Filter and Importe_Gemischt, get the
            ' Filter2 icon; the other six listed tags get the settings icon.
            Select Case Tag
                Case clsEnums.eMenuConstants.Tool_IdSuche : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
                Case clsEnums.eMenuConstants.Tool_GUID_Suche : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
                Case clsEnums.eMenuConstants.Tool_Ringnummern_Suche : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
                Case clsEnums.eMenuConstants.frmKarte : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
                Case clsEnums.eMenuConstants.frmOrteUndGebiete_Filter : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Filter2)
                Case clsEnums.eMenuConstants.LISTE_FILTER : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
                Case clsEnums.eMenuConstants.Importe_Gemischt : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Filter2)
                Case clsEnums.eMenuConstants.Stammdaten_Tiere : .Image = _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Einstellungen)
            End Select

            .Visible = True
            .DialogBoxLauncher = False
            ' The width of 172 matches the 172-pixel MinimumSize given to every combo and to the
            ' search box below, so the group is never narrower than its controls.
            .MinimumWidth = 172
        End With

        'Gruppe einfügen...
        Select Case Tag
            ' frmKarte and frmOrteUndGebiete_Filter both land on Tab_OrteUndGebiete, so that tab
            ' can carry two of these groups. A Tag outside these cases leaves the group on no tab,
            ' yet the rest of the method still fills it.
            Case clsEnums.eMenuConstants.Tool_IdSuche : Tab_Eingabe.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.Tool_GUID_Suche : Tab_BatBase.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.Tool_Ringnummern_Suche : Tab_BirdBase.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.frmKarte : Tab_OrteUndGebiete.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.frmOrteUndGebiete_Filter : Tab_OrteUndGebiete.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.LISTE_FILTER : Tab_Liste.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.Importe_Gemischt : Tab_Importe.Groups.Add(grpNew)
            Case clsEnums.eMenuConstants.Stammdaten_Tiere : Tab_Stammdaten.Groups.Add(grpNew)
        End Select

        'Drei-Zeilen Objekte...
        grpLine1 = New KryptonRibbonGroupTriple

        With grpLine1
            ' Setting both the maximum and the minimum to Medium pins the triple to one layout
            ' whatever width the ribbon has.
            .MaximumSize = ComponentFactory.Krypton.Ribbon.GroupItemSize.Medium
            .MinimumSize = ComponentFactory.Krypton.Ribbon.GroupItemSize.Medium
            .Visible = True
        End With

        ' grpLine1 is added before grpLine4, so the label column comes first; labels and controls
        ' are added to their triples in matching order so each caption sits beside its control.
        grpNew.Items.Add(grpLine1)
        grpLine4 = New KryptonRibbonGroupTriple

        With grpLine4
            .MaximumSize = ComponentFactory.Krypton.Ribbon.GroupItemSize.Medium
            .MinimumSize = ComponentFactory.Krypton.Ribbon.GroupItemSize.Medium
            .Visible = True
        End With

        grpNew.Items.Add(grpLine4)

        ' Five tags get the map-type button and the coordinate-system combo;
        ' frmOrteUndGebiete_Filter, Importe_Gemischt and Stammdaten_Tiere get neither.
        Select Case Tag
            Case clsEnums.eMenuConstants.Tool_IdSuche,
                 clsEnums.eMenuConstants.Tool_Ringnummern_Suche,
                 clsEnums.eMenuConstants.Tool_GUID_Suche,
                 clsEnums.eMenuConstants.frmKarte,
                 clsEnums.eMenuConstants.LISTE_FILTER

                ' The button is of type DropDown and gets its drop-down content from the
                ' ContextMenuStrip assigned below; its own clicks are routed to Menu_Clicked under
                ' frmTools_BeringungsObs_Karten_Auswahl.
                grpBtn = clsKrypton.Control_Create_KryptonRibbonGroupButton(
                    grpLine4,
                    "Kartenanzeige einstellen",
                    "",
                    _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons32.weltweit),
                    _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.weltweit),
                    clsEnums.eMenuConstants.frmTools_BeringungsObs_Karten_Auswahl,
                    ComponentFactory.Krypton.Ribbon.GroupButtonType.DropDown,
                    "Kartenanzeige einstellen",
                    "Stellen Sie hier den Kartentyp " & vbNewLine &
                  "für die Fundpunktverortung um.",
                    Keys.None, True, True, AddressOf Menu_Clicked)

                ' A new menu is built on every call for these tags, even when the
                ' coordinate-system combo for the same Tag already exists and is skipped.
                mnu = New ContextMenuStrip()
                mnu.Name = "mnu_Kartenanzeige"

                'Menüpunkte hinzufügen
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_ShowOccurrencePoint.ToString, "Fundort anzeigen", clsEnums.eMenuConstants.Map_ShowOccurrencePoint, _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.en_Geo), "Zeigt den Fundort der aktuellen " & vbNewLine & "Beobachtung in der Karte an.", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
                ' Separators split the menu into blocks: the occurrence point, the three map
                ' sources, the reset entry and the projection entry.
                clsControls.AddToolStripSeparator(mnu, "", Nothing)

                'File-Based maps
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_FileBased.ToString, "Dateibasierte Karten", clsEnums.eMenuConstants.Map_FileBased, Nothing, "", ToolStripItemDisplayStyle.Text, AddressOf Menu_Clicked, Keys.None)

                'WebTileServer maps (EPSG3857)
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_WebTileServer_EPSG3857.ToString, "WebTileServer-Kartenanzeige", clsEnums.eMenuConstants.Map_WebTileServer_EPSG3857, Nothing, "", ToolStripItemDisplayStyle.Text, AddressOf Menu_Clicked, Keys.None)

                'WMS Clients (EPSG4326 and so on)
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_WMS_MapServer.ToString, "WMS-Kartenanzeige", clsEnums.eMenuConstants.Map_WMS_MapServer, Nothing, "", ToolStripItemDisplayStyle.Text, AddressOf Menu_Clicked, Keys.None)

                clsControls.AddToolStripSeparator(mnu, "", Nothing)
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_FactoryReset.ToString, "Kartenanzeige zurücksetzen", clsEnums.eMenuConstants.Map_FactoryReset, Nothing, "", ToolStripItemDisplayStyle.Text, AddressOf Menu_Clicked, Keys.None)
                clsControls.AddToolStripSeparator(mnu, "", Nothing)
                clsControls.AddToolStripMenuItem(mnu, clsEnums.eMenuConstants.Map_ReferenceSystem.ToString, "Projektionssystem ändern", clsEnums.eMenuConstants.Map_ReferenceSystem, _App.NetObjects.RessourcenFiles.GetImage(RessourcenFiles.eIcons16.Globus), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)

                ' Handler_ContextMenu_MapType_Opening runs each time before the menu is shown, so
                ' the items can be updated at that point rather than here.
                AddHandler mnu.Opening, AddressOf Handler_ContextMenu_MapType_Opening

                grpBtn.ContextMenuStrip = mnu

                'EPSG-ComboBox darstellen, sofern nicht bereits vorhanden
                If _EPSGCombos.ContainsKey(Tag) = False Then

                    ' _EPSGCombos is keyed by Tag, so there is at most one combo per tag; on a
                    ' repeat call the new group's grpLine4 ends up without a coordinate-system
                    ' combo.
                    combo = New KryptonRibbonGroupComboBox
                    With combo
                        ' The combo was just created, so this Clear has nothing to remove.
                        .Items.Clear()

                        'Alle Systeme auffüllen
                        lstEPSG = System.Enum.GetValues(GetType(clsCoordinateSystems.eKnownEPSGSystems))
                        ' One crs object is reloaded by FromEPSG for every code; each list item
                        ' takes crs.Name and crs.EPSG as they are just after that call.
                        crs = New NORNERIO.Standard.GIS.clsCoordinateSystem

                        For Each uEPSG As Integer In lstEPSG
                            crs.FromEPSG(uEPSG)
                            ' Codes whose name comes back blank after FromEPSG are skipped. For
                            ' example, five enum values of which one yields a blank name give four
                            ' entries.
                            If crs.Name.Trim = "" Then
                                'nix
                            Else
                                ' A ListViewItem serves as the combo entry: its Text is the shown
                                ' name and its Tag holds the EPSG code, which the DisplayMember
                                ' and ValueMember settings below point to.
                                lvi = New ListViewItem(crs.Name)
                                lvi.Tag = crs.EPSG

                                .Items.Add(lvi)
                            End If

                        Next

                        ' DropDownList rules out free text, so only listed systems can be chosen;
                        ' auto-complete draws its suggestions from those same items.
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend

                        'DisplayMember + ValueMember
                        .ValueMember = "Tag"
                        ' With ValueMember set to "Tag", the combo's SelectedValue is the chosen
                        ' item's EPSG code rather than its name.
                        .DisplayMember = "Text"

                        ' The white background is set on the control and on the Krypton
                        ' normal-state palette, since the palette colour governs how the Krypton
                        ' combo is painted.
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White

                        .ComboBox.AccessibleDefaultActionDescription = "Referenzsystem festlegen"
                        .ComboBox.AccessibleDescription = "Legt das Referenzsystem für die Anzeige von Koordinaten fest"
                        .ComboBox.AccessibleName = "Auswahl Referenzsystem"
                        .ComboBox.AccessibleRole = AccessibleRole.DropList

                        ' Sorting orders the entries by their text, so the list no longer follows
                        ' the enum order; each entry keeps its code through its Tag.
                        .Sorted = True

                        ' The combo carries the screen's Tag so Handler_EPSGChanged and
                        ' Handler_ComboDropDown can tell which group raised the event.
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)

                    End With

                    ' The handlers are attached only after the list is filled and configured, so
                    ' none of the setup above reaches Handler_EPSGChanged.
                    AddHandler combo.SelectedValueChanged, AddressOf Handler_EPSGChanged
                    AddHandler combo.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(combo)
                    ' Registering the combo under Tag is what makes later calls for the same Tag
                    ' skip this block.
                    _EPSGCombos.Add(Tag, combo)
                End If
        End Select

        Select Case Tag
            ' Only the three search tags get the search box, which joins the map button and the
            ' coordinate-system combo in grpLine4.
            Case clsEnums.eMenuConstants.Tool_IdSuche,
                 clsEnums.eMenuConstants.Tool_GUID_Suche,
                 clsEnums.eMenuConstants.Tool_Ringnummern_Suche

                '...............Objekt hinzufügen .....
                cIDSuche = New Eingabe

                With cIDSuche
                    .MinimumSize = New System.Drawing.Size(172, 20)
                    .IsLabelVisible = False
                    .IsButtonVisible = False
                    .BackColor = Color.White
                    .TextBackColor = Color.White
                    .Enabled = True
                    ' Upper casing is requested, so typed search text is turned into capitals; for
                    ' example, "ab12" becomes "AB12".
                    .CharacterCasing = CharacterCasing.Upper
                    .AccessibleDefaultActionDescription = "Suchtext eingeben"
                    .AccessibleDescription = "Suchtext für die Suche nach GUIDs, IDs, Ringnummern, Aktenzeichen festlegen"
                    .AccessibleName = "ID-Suche"
                    .AccessibleRole = AccessibleRole.Text
                End With

                ' The search itself runs in these handlers on key-down and double-click; this
                ' method only wires them up.
                AddHandler cIDSuche.ControlKeyDown, AddressOf Handler_Suche_KeyDown
                AddHandler cIDSuche.ControlMouseDoubleClick, AddressOf Handler_Suche_DoubleClick

                ' The Eingabe control is wrapped as a ribbon custom control with grpLine4 as its
                ' container and CONTROL_SEARCHBOX as its id; the returned item is not used again
                ' in this method.
                grpSearchBox = clsKrypton.Control_Create_KryptonRibbonGroupCustomControl(
                    grpLine4,
                    clsEnums.eMenuConstants.CONTROL_SEARCHBOX,
                    cIDSuche)
        End Select

        'Buttonfenster
        Select Case Tag
            ' Each screen's row-limit combo lives in its own form field and is created only while
            ' that field is Nothing; this method adds no entries to it.
            Case clsEnums.eMenuConstants.LISTE_FILTER

                'Nur einmal anlegen
                If _Combo_Liste_MaxList Is Nothing Then
                    ' Because the field is tested for Nothing, only the first group built for
                    ' LISTE_FILTER receives this combo; later groups for the same tag get none.
                    _Combo_Liste_MaxList = New KryptonRibbonGroupComboBox()

                    With _Combo_Liste_MaxList
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White
                        .ComboBox.AccessibleDefaultActionDescription = "Zeilenbegrenzung festlegen"
                        .ComboBox.AccessibleDescription = "Legt die Zeilenbegrenzung für das Modul Liste fest"
                        .ComboBox.AccessibleName = "Zeilenbegrenzung"
                        .ComboBox.AccessibleRole = AccessibleRole.DropList

                    End With

                    ' Changes to the selection go to Handler_MaxRecordsChanged_Liste; opening the
                    ' list goes to the shared Handler_ComboDropDown.
                    AddHandler _Combo_Liste_MaxList.SelectedValueChanged, AddressOf Handler_MaxRecordsChanged_Liste
                    AddHandler _Combo_Liste_MaxList.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Liste_MaxList)
                End If

            ' Stammdaten_Tiere gets no map button and no coordinate-system combo, so in its
            ' grpLine4 this row-limit combo stands by itself.
            Case clsEnums.eMenuConstants.Stammdaten_Tiere

                'Nur einmal anlegen
                If _Combo_Stammdaten_MaxList Is Nothing Then
                    _Combo_Stammdaten_MaxList = New KryptonRibbonGroupComboBox()

                    With _Combo_Stammdaten_MaxList
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White
                        .ComboBox.AccessibleDefaultActionDescription = "Zeilenbegrenzung festlegen"
                        .ComboBox.AccessibleDescription = "Legt die Zeilenbegrenzung für das Modul Stammdaten fest"
                        .ComboBox.AccessibleName = "Zeilenbegrenzung"
                        .ComboBox.AccessibleRole = AccessibleRole.DropList

                    End With
                    AddHandler _Combo_Stammdaten_MaxList.SelectedValueChanged, AddressOf Handler_MaxRecordsChanged_Stammdaten
                    AddHandler _Combo_Stammdaten_MaxList.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Stammdaten_MaxList)
                End If

            Case clsEnums.eMenuConstants.frmKarte

                'Nur einmal anlegen
                If _Combo_Orte_MaxOrte Is Nothing Then
                    ' For frmKarte the row-limit combo is added after the map button and the
                    ' coordinate-system combo and reports to Handler_MaxRecordsChanged_Orte.
                    _Combo_Orte_MaxOrte = New KryptonRibbonGroupComboBox()

                    With _Combo_Orte_MaxOrte
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White
                        .ComboBox.AccessibleDefaultActionDescription = "Zeilenbegrenzung festlegen"
                        .ComboBox.AccessibleDescription = "Legt die Zeilenbegrenzung für die Liste im Modul Orte und Gebiete fest"
                        .ComboBox.AccessibleName = "Zeilenbegrenzung"
                        .ComboBox.AccessibleRole = AccessibleRole.DropList

                    End With
                    AddHandler _Combo_Orte_MaxOrte.SelectedValueChanged, AddressOf Handler_MaxRecordsChanged_Orte
                    AddHandler _Combo_Orte_MaxOrte.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Orte_MaxOrte)
                End If
        End Select


        Select Case Tag
            ' The two labels go into grpLine1 in the same order as their combos go into grpLine4:
            ' place type first, geometry type second.
            Case clsEnums.eMenuConstants.frmOrteUndGebiete_Filter 'OrteUndGebiete
                'Labels hinzufügen

                'Ortstyp
                grpLine3 = New KryptonRibbonGroupLabel
                grpLine3.TextLine1 = "Ortstyp"
                grpLine1.Items.Add(grpLine3)

                'Geometrietyp
                grpLine3 = New KryptonRibbonGroupLabel
                grpLine3.TextLine1 = "Geometrietyp"
                grpLine1.Items.Add(grpLine3)

                'Ortstyp
                If _Combo_Orte_Ortstypen Is Nothing Then
                    ' No entries, DisplayMember or ValueMember are set here, so this combo stays
                    ' empty after this method.
                    _Combo_Orte_Ortstypen = New KryptonRibbonGroupComboBox()

                    With _Combo_Orte_Ortstypen
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White

                    End With

                    AddHandler _Combo_Orte_Ortstypen.SelectedValueChanged, AddressOf Handler_OrtstypChanged
                    AddHandler _Combo_Orte_Ortstypen.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Orte_Ortstypen)
                End If

                'Geometrietyp-Filter (Punkt, Linie, Fläche)
                If _Combo_Orte_Geometrietypen Is Nothing Then
                    ' Unlike the place-type combo, this one gets a fixed list of four entries
                    ' together with its display and value members.
                    _Combo_Orte_Geometrietypen = New KryptonRibbonGroupComboBox()

                    With _Combo_Orte_Geometrietypen
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White
                        .Items.Clear()

                        'Initialisieren
                        lvi = New ListViewItem("- keine Auswahl -")
                        lvi.Tag = 0
                        .Items.Add(lvi)

                        ' The first entry is kept so that it can be made the starting selection
                        ' once the list is complete.
                        lviDefault = lvi
                        lvi = New ListViewItem("Punkt")
                        lvi.Tag = 1
                        .Items.Add(lvi)

                        lvi = New ListViewItem("Linie")
                        lvi.Tag = 3
                        .Items.Add(lvi)

                        lvi = New ListViewItem("Fläche")
                        lvi.Tag = 5
                        .Items.Add(lvi)

                        .DisplayMember = "Text"
                        .ValueMember = "Tag"
                        ' The starting selection is set before Handler_GeometrietypChanged is
                        ' attached, so it does not raise that handler.
                        .SelectedItem = lviDefault

                    End With

                    AddHandler _Combo_Orte_Geometrietypen.SelectedValueChanged, AddressOf Handler_GeometrietypChanged
                    AddHandler _Combo_Orte_Geometrietypen.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Orte_Geometrietypen)

                End If

            ' Importe_Gemischt works like the place filter: two labels in grpLine1 line up with
            ' two combos in grpLine4, in the same order.
            Case clsEnums.eMenuConstants.Importe_Gemischt

                'Labels im Fenster
                grpLine3 = New KryptonRibbonGroupLabel
                grpLine3.TextLine1 = "Importtyp"
                grpLine1.Items.Add(grpLine3)

                grpLine3 = New KryptonRibbonGroupLabel
                grpLine3.TextLine1 = "Jahr"
                grpLine1.Items.Add(grpLine3)

                If _Combo_Importe_Importtypen Is Nothing Then
                    ' As with the place-type combo, no entries or members are set here, so it
                    ' starts empty.
                    _Combo_Importe_Importtypen = New KryptonRibbonGroupComboBox()

                    With _Combo_Importe_Importtypen
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White

                    End With

                    AddHandler _Combo_Importe_Importtypen.SelectedValueChanged, AddressOf Handler_ImporttypChanged
                    AddHandler _Combo_Importe_Importtypen.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Importe_Importtypen)
                End If

                If _Combo_Importe_Jahre Is Nothing Then
                    ' The year combo is likewise created only once and starts empty; its changes
                    ' go to Handler_ImportJahrChanged.
                    _Combo_Importe_Jahre = New KryptonRibbonGroupComboBox()

                    With _Combo_Importe_Jahre
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .AutoCompleteSource = AutoCompleteSource.ListItems
                        .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        .Tag = Tag
                        .Visible = True
                        .MinimumSize = New System.Drawing.Size(172, 15)
                        .ComboBox.BackColor = Color.White
                        .ComboBox.StateNormal.ComboBox.Back.Color1 = Color.White

                    End With
                    AddHandler _Combo_Importe_Jahre.SelectedValueChanged, AddressOf Handler_ImportJahrChanged
                    AddHandler _Combo_Importe_Jahre.DropDown, AddressOf Handler_ComboDropDown
                    grpLine4.Items.Add(_Combo_Importe_Jahre)
                End If
        End Select

    End Sub

End Class
