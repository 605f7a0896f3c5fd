' These are the event handlers of the main form for the map, the reference editor, the search box
' and the coordinate system. Each context-menu Opening handler ticks the item that matches the
' current state of _Karte: for most menus that state is the pair of Genauigkeit and MapType, and
' for the colour menu it is the icon colour of the selected layer. The reference handlers pass
' selection values to _Referenzpflege only while it shows the matching DisplayType. The search
' handlers send typed or pasted text to SearchData, but only on one of three shortcut-bar pages.
' Menu items are found by the name of an eMenuConstants member, so each item's Name must equal
' that member's text.
Imports System.ComponentModel
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.RessourcenFiles
Imports ComponentFactory.Krypton.Ribbon
Imports ComponentFactory.Krypton.Toolkit

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "WS: Karteninteraktion"

    ''' <summary>
    ''' Ticks the one colour item that matches the Icon_Farbe of the find-point layer selected in
    ''' the shortcut bar and clears all the others. For example, if the layer's colour is IconBlau,
    ''' only FPM_Farbe_Blau ends up checked. The event is never cancelled, so the menu always opens,
    ''' even when a guard below exits early.
    ''' </summary>
    Private Sub Handler_ContextMenu_Fundpunktfarbe_Opening(sender As System.Object, e As CancelEventArgs)

        ' Handlers of this kind can be attached to other senders, and the late-bound Items lookups
        ' below only make sense on a ContextMenuStrip.
        If Not TypeOf sender Is ContextMenuStrip Then Exit Sub

        If _Karte Is Nothing = False Then

            Dim CurrentMenus As ContextMenuStrip
            CurrentMenus = sender

            Dim strLayerKey As String
            strLayerKey = _ShortcutBar.SelectedLayerKey(ShortcutBar.eModule.Fundpunkte)
            ' If no layer is selected (the key is empty or blank), the checks keep whatever state
            ' they had when the menu last opened.
            If strLayerKey.Trim = "" Then Exit Sub
            ' A layer can be selected in the bar without being loaded in the map, and
            ' LayerProperties is only read for a layer that exists.
            If _Karte.ExistLayer(strLayerKey) = False Then Exit Sub

            Dim LayerPropertie As clsLayerProperties
            LayerPropertie = _Karte.LayerProperties(strLayerKey)
            Dim Icon_Farbe As eFundpunkte = LayerPropertie.Icon_Farbe

            Dim CurrentMenuitem As ToolStripMenuItem

            ' Items(String) looks an item up by its Name, so every FPM_Farbe_* item must be in
            ' this menu and must be a ToolStripMenuItem. The eleven blocks below each compare one
            ' enum member.
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Rot.ToString)
            If Icon_Farbe = eFundpunkte.IconRot Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Schwarz.ToString)
            If Icon_Farbe = eFundpunkte.IconSchwarz Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Gelb.ToString)
            If Icon_Farbe = eFundpunkte.IconGelb Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Grau.ToString)
            If Icon_Farbe = eFundpunkte.IconGrau Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Violett.ToString)
            If Icon_Farbe = eFundpunkte.IconViolett Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Gruen.ToString)
            If Icon_Farbe = eFundpunkte.IconGruen Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Blau.ToString)
            If Icon_Farbe = eFundpunkte.IconBlau Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Gelbgruen.ToString)
            If Icon_Farbe = eFundpunkte.IconGelbgruen Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Natur.ToString)
            If Icon_Farbe = eFundpunkte.IconNatur Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Hellgruen.ToString)
            If Icon_Farbe = eFundpunkte.IconHellgruen Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.FPM_Farbe_Pistazin.ToString)
            If Icon_Farbe = eFundpunkte.IconPistazin Then
                CurrentMenuitem.Checked = True
            Else
                CurrentMenuitem.Checked = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' There are four items: 10 m and 50 m, each for the plain time map and for the user-referenced
    ''' time map. For example, with Grob50m and TimeUserRef only TKM_Rasterfeinheit_50m_UserBased is
    ''' checked. With any other MapType, no item is checked.
    ''' </summary>
    Private Sub Handler_ContextMenu_Zeitraumkarten_Opening(sender As System.Object, e As CancelEventArgs)

        If Not TypeOf sender Is ContextMenuStrip Then Exit Sub

        If _Karte Is Nothing = False Then

            Dim CurrentMenus As ContextMenuStrip
            CurrentMenus = sender

            Dim CurrentMenuitem As ToolStripMenuItem

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.TKM_Rasterfeinheit_10m.ToString)
            ' In VB the first = is the assignment and the later ones are comparisons, so Checked
            ' receives (Genauigkeit = Fein10m) And (MapType = Time).
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Fein10m And _Karte.MapType = eMapType.Time
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.TKM_Rasterfeinheit_10m_UserBased.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Fein10m And _Karte.MapType = eMapType.TimeUserRef

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.TKM_Rasterfeinheit_50m.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Grob50m And _Karte.MapType = eMapType.Time
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.TKM_Rasterfeinheit_50m_UserBased.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Grob50m And _Karte.MapType = eMapType.TimeUserRef

        End If

    End Sub

    ''' <summary>
    ''' This does the same for the quality map, with three items: 10 m, 50 m and NaheFundpunkte. All
    ''' stay unchecked unless MapType is Quality.
    ''' </summary>
    Private Sub Handler_ContextMenu_Nachweissicherheit_Opening(sender As System.Object, e As CancelEventArgs)

        If Not TypeOf sender Is ContextMenuStrip Then Exit Sub

        If _Karte Is Nothing = False Then

            Dim CurrentMenus As ContextMenuStrip
            CurrentMenus = sender

            Dim CurrentMenuitem As ToolStripMenuItem

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.MQM_Rasterfeinheit_10m.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Fein10m And _Karte.MapType = eMapType.Quality
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.MQM_Rasterfeinheit_50m.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Grob50m And _Karte.MapType = eMapType.Quality
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.MQM_Rasterfeinheit_100.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.NaheFundpunkte And _Karte.MapType = eMapType.Quality

        End If

    End Sub

    ''' <summary>
    ''' This does the same for the count map, with a fourth item for ClusterPoints. Nothing is
    ''' checked unless MapType is Count.
    ''' </summary>
    Private Sub Handler_ContextMenu_Anzahlkarten_Opening(sender As System.Object, e As CancelEventArgs)

        If Not TypeOf sender Is ContextMenuStrip Then Exit Sub

        If _Karte Is Nothing = False Then

            Dim CurrentMenus As ContextMenuStrip
            CurrentMenus = sender

            Dim CurrentMenuitem As ToolStripMenuItem

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.ACM_Rasterfeinheit_10m.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Fein10m And _Karte.MapType = eMapType.Count
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.ACM_Rasterfeinheit_50m.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Grob50m And _Karte.MapType = eMapType.Count
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.ACM_Rasterfeinheit_100.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.NaheFundpunkte And _Karte.MapType = eMapType.Count
            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.ACM_Rasterfeinheit_Punktlayer.ToString)
            CurrentMenuitem.Checked = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.ClusterPoints And _Karte.MapType = eMapType.Count

        End If

    End Sub

    ''' <summary>
    ''' There are seven raster widths for the Kartierkarte map type. Unlike the other menus, each
    ''' lookup is checked for Nothing, so this menu may hold only some of the KM_Rasterfeinheit
    ''' items.
    ''' </summary>
    Private Sub Handler_ContextMenu_Rasterweite_Opening(sender As System.Object, e As CancelEventArgs)

        If Not TypeOf sender Is ContextMenuStrip Then Exit Sub

        If _Karte Is Nothing = False Then

            Dim CurrentMenus As ContextMenuStrip
            CurrentMenus = sender
            ' Genauigkeit is read once into a local and reused for all seven comparisons.
            Dim H_Genauigkeit As clsEnums.eToleranz_Fundpunktkarte = _Karte.Genauigkeit

            Dim CurrentMenuitem As ToolStripMenuItem

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_20m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster20m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_40m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster40m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_60m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster60m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_80m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster80m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_100m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster100m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_120m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster120m And _Karte.MapType = eMapType.Kartierkarte

            CurrentMenuitem = CurrentMenus.Items(eMenuConstants.KM_Rasterfeinheit_150m.ToString)
            If Not CurrentMenuitem Is Nothing Then CurrentMenuitem.Checked = H_Genauigkeit = eToleranz_Fundpunktkarte.Raster150m And _Karte.MapType = eMapType.Kartierkarte

        End If

    End Sub

#End Region
    
#Region "WS: Referenzframe"

    ''' <summary>
    ''' A new list choice is passed as the first argument of SetList, with 0 in the second position.
    ''' It only takes effect while the editor shows the Referenz display. sender is late bound and
    ''' must expose a value property.
    ''' </summary>
    Private Sub Handler_Referenz_Listenauswahl_ValueChanged(sender As Object)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Referenz Then Exit Sub
        _Referenzpflege.SetList(sender.value, 0)
    End Sub

    ''' <summary>
    ''' The biotope choice goes in as the third argument, with the first left out and 0 again in the
    ''' second position.
    ''' </summary>
    Private Sub Handler_Referenz_Biotopauswahl_ValueChanged(sender As Object)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Referenz Then Exit Sub
        _Referenzpflege.SetList(, 0, sender.value)
    End Sub

    ''' <summary>
    ''' The user-reference choice fills only the second argument of SetList, so the other parameters
    ''' keep their defaults.
    ''' </summary>
    Private Sub Handler_Referenz_UserRefauswahl_ValueChanged(sender As Object)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Referenz Then Exit Sub
        _Referenzpflege.SetList(, sender.value)
    End Sub

    ''' <summary>
    ''' The mode selector acts only in the Flora display and writes its value straight into
    ''' EditMode.
    ''' </summary>
    Private Sub Handler_Referenz_ArtenModusauswahl_ValueChanged(sender As Object)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Flora Then Exit Sub
        _Referenzpflege.EditMode = sender.value
    End Sub

    Private Sub Handler_Referenz_ArtenDetailAuswahl_ValueChanged(sender As Object)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Flora Then Exit Sub
        ' Non-numeric values are ignored, so ID_ArtenDetailGruppe keeps its previous group.
        If IsNumber(sender.Value) = False Then Exit Sub
        _Referenzpflege.ID_ArtenDetailGruppe = sender.Value
    End Sub

    ''' <summary>
    ''' Whatever enabled state is requested, the detail selector ends up enabled only when EditMode
    ''' is Artenkombis. The handler writes the same property that raised it, but the value it writes
    ''' depends on EditMode alone, so a repeated call writes the same value again.
    ''' </summary>
    Private Sub Handler_Referenz_ArtenDetailAuswahl_EnabledChanged(sender As Object, e As EventArgs)
        If _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Flora Then Exit Sub
        Select Case _Referenzpflege.EditMode
            Case eReferenzArtEditMode.Artenkombis
                CType(sender, Eingabe).Enabled = True
            Case Else
                CType(sender, Eingabe).Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' A left double-click replaces the box's content with the clipboard text and searches at once.
    ''' Other mouse buttons do nothing.
    ''' </summary>
    Private Sub Handler_Suche_DoubleClick(sender As Object, e As MouseEventArgs)

        ' The empty Case lets the three search pages fall through; every other page exits.
        Select Case _ShortcutBar.SelectedPage
            Case ShortcutBar.eModule.Suchfenster, ShortcutBar.eModule.Fundortsuche, ShortcutBar.eModule.Biotopsuche
            Case Else
                Exit Sub
        End Select

        Select Case e.Button
            Case MouseButtons.Left
                Dim H_Value As String = Clipboard.GetText
                ' Text recognised as a GUID is rewritten by FormatGUID_Std before it is put into
                ' the box.
                If IsGUID(H_Value) Then
                    sender.value = FormatGUID_Std(H_Value)
                Else
                    sender.value = H_Value
                End If
                ' DoEvents processes pending window messages, which gives the box a chance to show
                ' the new value before SearchData runs.
                System.Windows.Forms.Application.DoEvents()
                ' The search term is read back from sender.value rather than H_Value, so a GUID is
                ' searched in its formatted form.
                SearchData(sender.value)
        End Select

    End Sub

    ''' <summary>
    ''' Pressing Return searches for the box's current value. Other keys are ignored here.
    ''' </summary>
    Private Sub Handler_Suche_KeyDown(sender As Object, e As KeyEventArgs)

        Select Case _ShortcutBar.SelectedPage
            Case ShortcutBar.eModule.Suchfenster, ShortcutBar.eModule.Fundortsuche, ShortcutBar.eModule.Biotopsuche
            Case Else
                Exit Sub
        End Select

        Select Case e.KeyCode
            Case Keys.Return
                Dim H_SearchValue As String = sender.value
                SearchData(H_SearchValue)
        End Select

    End Sub

#End Region

#Region "WS: Internes"

    ''' <summary>
    ''' The selected list entry carries the EPSG code in its Tag. An empty selection, a missing Tag
    ''' or a non-numeric Tag ends the handler without changes.
    ''' </summary>
    Private Sub Handler_EPSGChanged(sender As System.Object, e As System.EventArgs)

        Dim currListViewItem As ListViewItem = CType(sender, KryptonRibbonGroupComboBox).SelectedItem
        If currListViewItem Is Nothing Then Exit Sub
        If currListViewItem.Tag Is Nothing Then Exit Sub
        If IsNumber(currListViewItem.Tag) = False Then Exit Sub

        ' Reselecting the code that is already active skips storing and reapplying the options.
        If CInt(currListViewItem.Tag) = Optionen.ViewSettings.EPSG Then Exit Sub

        ' SetOptionenToApplication takes no EPSG argument, so the new code is written into
        ' Optionen.ViewSettings and stored first. RefreshButtons runs after that.
        Optionen.ViewSettings.EPSG = CInt(currListViewItem.Tag)
        Optionen.ViewSettings.Store()

        SetOptionenToApplication(True)
        RefreshButtons()

    End Sub

    ''' <summary>
    ''' When a combo box drops down, clsFunctions.AdjustWidthComboBox is called on it.
    ''' </summary>
    Private Sub Handler_ComboDropDown(ByVal sender As Object, e As EventArgs)
        clsFunctions.AdjustWidthComboBox(sender)
    End Sub

#End Region

End Class
