' Turns key presses and events raised by the child modules (_Liste, _Importe, _Stammdaten,
' _Auswertungen and the map views) into module switches, menu commands and list or file filters on
' the main form. KeyDownExt checks the module-specific shortcuts for the current shortcut-bar page
' first, then the form-wide Ctrl/Alt combinations. Most event handlers follow one pattern: show a
' wait cursor, call Select_Modul for the target module, join the received GUIDs into a
' comma-separated list formatted for the open OLE DB connection, and pass it to SetFilter. The
' target field (_Liste, _FileManager, _Etiketten) is checked for Nothing only after the switch.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Text
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.Standard.KryptonEx

Imports ComponentFactory.Krypton.Navigator
Imports ComponentFactory.Krypton.Toolkit
Imports ComponentFactory.Krypton.Workspace
Imports ComponentFactory.Krypton.Ribbon
Imports ComponentFactory.Krypton.Docking
Imports ComponentFactory.Krypton.Navigator.ButtonSpecNavigatorImages
Imports ComponentFactory.Krypton.Navigator.ButtonSpecHeaderGroupImages
Imports DevExpress.Utils
Imports System.ServiceProcess

Imports TaskDialogInterop
#End Region

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' Konstanten

    Private WithEvents KryptonRibbon As ComponentFactory.Krypton.Ribbon.KryptonRibbon

#Region "Beobachtungsliste"

    ''' <summary>
    ''' Dispatches one key event. Many branches end with Exit Sub, so the first branch that handles
    ''' a key wins. A branch whose target is not found, or which has no Exit Sub, lets the key fall
    ''' through to the form-wide checks at the end. KeyCode carries the key without modifiers, and
    ''' Control says whether Ctrl is held. KeyData carries key plus modifiers, so the form-wide
    ''' checks match exact combinations only (Ctrl+Shift+E does not match Ctrl+E).
    ''' </summary>
    Private Sub KeyDownExt(ByVal KeyCode As Keys, ByVal Control As Boolean, ByVal KeyData As Keys)

        ' Reused by every branch that looks up a ribbon button by its menu-constant tag.
        Dim objButton As KryptonRibbonGroupButton
        ' Stays empty unless Ctrl+G is pressed on the list page with a list present.
        Dim GUID_Gruppe As String = ""

        ' Alt
        If KeyCode = Keys.Alt Then KryptonRibbon.ToggleKeyboardMode()

        ' F1
        If KeyCode = Keys.F1 Then
            ' F1 always ends processing here, whether or not help is shown.
            _App.System.ShowHelp(_HelpContext, "")
            Exit Sub
        End If

        ' F2
        If KeyCode = Keys.F2 Then
            If _ContextMenuModulauswahl IsNot Nothing Then
                ' Items are looked up by key: the integer value of the enum constant turned into a
                ' string. An enum value of N is found under the key "N".
                Dim objItem As ToolStripItem = _ContextMenuModulauswahl.Items(CType(clsEnums.eMenuConstants.Einstellungen, Integer).ToString)
                If objItem IsNot Nothing Then
                    ' Passes the item as sender with no event args, the same entry point a menu
                    ' click uses. If the item is missing, F2 falls through to the later checks.
                    Menu_Clicked(objItem, Nothing)
                    Exit Sub
                End If
            End If
        End If


        'Eingabeliste
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Eingabe Then
            ' Ctrl+1 to Ctrl+7 pass the digit through unchanged, so Ctrl+3 calls
            ' DoEingabeAddNew(3, Eingabe).
            If Control Then
                Select Case KeyCode
                    Case Keys.D1
                        _ShortcutBar?.DoEingabeAddNew(1, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D2
                        _ShortcutBar?.DoEingabeAddNew(2, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D3
                        _ShortcutBar?.DoEingabeAddNew(3, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D4
                        _ShortcutBar?.DoEingabeAddNew(4, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D5
                        _ShortcutBar?.DoEingabeAddNew(5, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D6
                        _ShortcutBar?.DoEingabeAddNew(6, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    Case Keys.D7
                        _ShortcutBar?.DoEingabeAddNew(7, ShortcutBar.eModule.Eingabe)
                        Exit Sub
                    ' Ctrl+F has an empty case. It ends no processing and continues into the
                    ' paging and form-wide checks.
                    Case Keys.F
                        'Suche
                    Case Keys.D
                        'Dublette hinzufügen
                        objButton = _KryptonRibbonTools.GetRibbonGroupButtonFromTag(KryptonRibbon, clsEnums.eMenuConstants.DublettenHinzufügen)
                        ' If no ribbon button carries the tag, Ctrl+D is not consumed and goes on
                        ' to the form-wide checks.
                        If objButton IsNot Nothing Then
                            Menu_Clicked(objButton, Nothing)
                            Exit Sub
                        End If
                End Select
            End If

            ' Paging is checked with or without Ctrl. PageDown passes eNavigation.Up and PageUp
            ' passes eNavigation.Down. The second argument comes from the current view options.
            Select Case KeyCode
                Case Keys.PageDown
                    _Eingabe.Navigate(clsEnums.eNavigation.Up, Optionen.ViewSettings.IsExcludeAddInData)
                    Exit Sub
                Case Keys.PageUp
                    _Eingabe.Navigate(clsEnums.eNavigation.Down, Optionen.ViewSettings.IsExcludeAddInData)
                    Exit Sub
            End Select
        End If

        'Gruppe
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Gruppen Then
            ' Uses the same digit mapping as the Eingabe page but passes the Gruppen module.
            ' Ctrl+8 instead calls Eingabe_New with three zeros.
            If Control Then
                Select Case KeyCode
                    Case Keys.D1
                        _ShortcutBar?.DoEingabeAddNew(1, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D2
                        _ShortcutBar?.DoEingabeAddNew(2, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D3
                        _ShortcutBar?.DoEingabeAddNew(3, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D4
                        _ShortcutBar?.DoEingabeAddNew(4, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D5
                        _ShortcutBar?.DoEingabeAddNew(5, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D6
                        _ShortcutBar?.DoEingabeAddNew(6, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D7
                        _ShortcutBar?.DoEingabeAddNew(7, ShortcutBar.eModule.Gruppen)
                        Exit Sub
                    Case Keys.D8
                        Eingabe_New(0, 0, 0)
                        Exit Sub
                    Case Keys.D
                        ' On this page Ctrl+D looks up the Etikett_Hinzufügen button, not the
                        ' duplicate button used on the Eingabe page.
                        objButton = _KryptonRibbonTools.GetRibbonGroupButtonFromTag(KryptonRibbon, clsEnums.eMenuConstants.Etikett_Hinzufügen)
                        If objButton IsNot Nothing Then
                            Menu_Clicked(objButton, Nothing)
                            Exit Sub
                        End If
                End Select
            End If
        End If

        'Fledermausdatenbank
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.BatBase Then
            If Control Then
                Select Case KeyCode
                    Case Keys.B
                        ' _BatBase.Beringung_Add() is called with no arguments.
                        _BatBase.Beringung_Add()
                        Exit Sub
                    Case Keys.W
                        ' Passes the module's current Ringnummer, so the Wiederfund entry is
                        ' created for whatever ring number is active there.
                        _BatBase.Wiederfund_Add(_BatBase.Ringnummer, 0, 0)
                        Exit Sub
                End Select
            End If

            ' Same PageDown→Up and PageUp→Down mapping as the Eingabe page, without the options
            ' argument.
            Select Case KeyCode
                Case Keys.PageDown
                    _BatBase.Navigate(clsEnums.eNavigation.Up)
                    Exit Sub
                Case Keys.PageUp
                    _BatBase.Navigate(clsEnums.eNavigation.Down)
                    Exit Sub
            End Select
        End If

        'Vogelberingungsdatenbank
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.VoeBa Then
            If Control Then
                ' Ctrl+B and Ctrl+W make the same calls, with True, as F3 and F4 below.
                Select Case KeyCode
                    Case Keys.B
                        _BirdBase.Beringung_Create(True)
                        Exit Sub
                    Case Keys.W
                        _BirdBase.Wiederfund_Create(True, 0, 0)
                        Exit Sub
                End Select
            End If
            Select Case KeyCode
                Case Keys.F3
                    _BirdBase.Beringung_Create(True)
                    Exit Sub
                Case Keys.F4
                    _BirdBase.Wiederfund_Create(True, 0, 0)
                    Exit Sub
                ' F7 and F8 call the same two methods as F3 and F4 but pass False.
                Case Keys.F7
                    _BirdBase.Beringung_Create(False)
                    Exit Sub
                Case Keys.F8
                    _BirdBase.Wiederfund_Create(False, 0, 0)
                    Exit Sub
            End Select
        End If

        'Artenschlüssel
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Artenschlüssel Then
            If Control Then
                Select Case KeyCode
                    Case Keys.F
                        ' There is no Exit Sub after the species search, so Ctrl+F continues
                        ' through the form-wide checks. None of those match Ctrl+F.
                        ArtensucheReferenz(clsEnums.eKategorie.Alle)
                End Select
            End If
        End If

        'Allgemeiner Menüstart
        If KeyData = (Keys.E Or Keys.Control) Then 'E
            ' Each form-wide shortcut is a separate If with no Exit Sub. Because each one compares
            ' against one exact KeyData value, at most one of them can match a given key event.
            objButton = _KryptonRibbonTools.GetRibbonGroupButtonFromTag(KryptonRibbon, clsEnums.eMenuConstants.ExportAssistent)
            If objButton IsNot Nothing Then
                Menu_Clicked(objButton, Nothing)
            End If
        End If

        If KeyData = (Keys.M Or Keys.Control) Then 'M
            ShowStammdaten(clsEnums.eMasterData.Artnamen, 0, "")
        End If

        If KeyData = (Keys.H Or Keys.Control) Then 'H
            ShowStammdaten(clsEnums.eMasterData.Biotope, 0, "")
        End If

        If KeyData = (Keys.S Or Keys.Alt) Then 'Alt + S
            Select_Modul(ShortcutBar.eModule.Suche, Nothing, "")
        End If

        If KeyData = (Keys.O Or Keys.Control) Then 'O
            objButton = _KryptonRibbonTools.GetRibbonGroupButtonFromTag(KryptonRibbon, clsEnums.eMenuConstants.ImportAssistent)
            If objButton IsNot Nothing Then
                Menu_Clicked(objButton, Nothing)
            End If
        End If

        If KeyData = (Keys.R Or Keys.Control) Then 'R
            objButton = _KryptonRibbonTools.GetRibbonGroupButtonFromTag(KryptonRibbon, clsEnums.eMenuConstants.ReportAssist)
            If objButton IsNot Nothing Then
                Menu_Clicked(objButton, Nothing)
            End If
        End If

        If KeyData = (Keys.L Or Keys.Control) Then 'L
            ' The null-conditional yields Nothing when the context menu is absent, and the next
            ' check then skips the call.
            Dim objItem As ToolStripItem = _ContextMenuModulauswahl?.Items(CType(clsEnums.eMenuConstants.Log, Integer).ToString)
            If objItem IsNot Nothing Then
                Menu_Clicked(objItem, Nothing)
            End If
        End If

        If KeyData = (Keys.K Or Keys.Control) Then 'K
            ShowPointInMap(gcStringEmpty, gcStringEmpty, gcStringEmpty, 0, 0, 4326, False)
        End If

        If KeyData = (Keys.G Or Keys.Control) Then 'G

            ' The selected group GUID must be read before Select_Modul below. After the switch,
            ' the selected page is no longer the list.
            If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Liste Then
                If _Liste IsNot Nothing Then
                    GUID_Gruppe = _Liste.SelectedValues("GUID_Group").ToString
                End If
            End If

            Select_Modul(ShortcutBar.eModule.Gruppen, Nothing, "")

            ' The group is set only when a GUID was captured and the groups module exists after
            ' the switch. Otherwise the module just opens.
            If Not GUID_Gruppe = "" And _Gruppe IsNot Nothing Then
                _Gruppe.GUID_Group = GUID_Gruppe
            End If

        End If

        If KeyData = (Keys.A Or Keys.Alt) Then
            ' Alt+A and Alt+L run the same export call and differ only in the export type
            ' (ohneVorgabe versus LinearProj_Oekokartierung).
            ExportData(clsEnums.eExportTypes.ohneVorgabe, clsEnums.eExport_XML_Beobachtungen_Type.Komplett, False, Nothing, clsEnums.eInterfaceTableType.Daten, False, "")
        End If

        If KeyData = (Keys.L Or Keys.Alt) Then
            ExportData(clsEnums.eExportTypes.LinearProj_Oekokartierung, clsEnums.eExport_XML_Beobachtungen_Type.Komplett, False, Nothing, clsEnums.eInterfaceTableType.Daten, False, "")
        End If

    End Sub

#End Region

#Region "KryptonRibbon"
    ''' <summary>
    ''' Any ribbon tab change triggers a log entry and then RefreshButtons.
    ''' </summary>
    Private Sub KryptonRibbon_SelectedTabChanged(sender As Object, e As EventArgs)
        _App?.AddApplicationLog(cRegistryName, "KryptonRibbon.SelectedTabChanged", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub
#End Region


#Region "Eventbehandlungen"

    ''' <summary>
    ''' Switches to the label module and adds each received data GUID one at a time. Select_Modul is
    ''' called a second time after all additions. With an empty list only the two module switches
    ''' happen.
    ''' </summary>
    Private Sub _Liste_AddToEtikettendruck(ByVal GUIDs_Daten As System.Collections.Generic.List(Of String)) Handles _Liste.AddToEtikettendruck
        ' Zu Etikettendruck hinzufügen
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True

        Select_Modul(ShortcutBar.eModule.Etiketten, Nothing, "")

        If _Etiketten IsNot Nothing Then
            For Each strGUID As String In GUIDs_Daten
                _Etiketten.Add_GUID_Daten(strGUID)
            Next
            Select_Modul(ShortcutBar.eModule.Etiketten, Nothing, "")
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
    End Sub

    ''' <summary>
    ''' The list event supplies both the place GUID and the data GUID. The two map events below
    ''' supply only the data GUID and pass empty strings for the others.
    ''' </summary>
    Private Sub _Liste_ShowInMap(GUID_Daten As String, GUID_Ort As String) Handles _Liste.ShowInMap
        ShowPointInMap(GUID_Ort, gcStringEmpty, GUID_Daten, 0, 0, 4326, False)
    End Sub

    Private Sub _Karte_ShowInMap(ByVal GUID_Daten As String) Handles _Karte.ShowInMap
        ShowPointInMap(gcStringEmpty, gcStringEmpty, GUID_Daten, 0, 0, 4326, False)
    End Sub

    Private Sub _WebTileKarte_ShowInMap(ByVal GUID_Daten As String) Handles _WebTileKarte.ShowInMap
        ShowPointInMap(gcStringEmpty, gcStringEmpty, GUID_Daten, 0, 0, 4326, False)
    End Sub


#End Region

#Region "Stammdaten"

    ''' <summary>
    ''' After a master-data item is deleted, the ribbon buttons are re-evaluated.
    ''' </summary>
    Private Sub _Stammdaten_ItemDeleted(ByVal GUIDItem As String, ByVal IDItem As Integer) Handles _Stammdaten.ItemDeleted
        _App?.AddApplicationLog(cRegistryName, "_Stammdaten.ItemDeleted", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

#End Region

#Region "Korrekturelemente"


    ''' <summary>
    ''' Builds a comma-separated list of the formatted import GUIDs and filters the observation list
    ''' by correction elements for those imports. Two GUIDs g1 and g2 give "g1',g2'", where each
    ''' part is whatever FormatGUID returns for the current connection. An empty list is not caught
    ''' here, so SetFilter receives an empty string.
    ''' </summary>
    Private Sub _Importe_SearchBeobachtungenWithKorrekturElemente(GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchBeobachtungenWithKorrekturElemente
        Dim strFilter As New StringBuilder
        Dim strImpGUID As String = ""

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        ' DoEvents lets the wait cursor repaint before the module switch and filter work start.
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")
        For Each strImpGUID In GUIDs_Import
            ' A separator is added only when something has already been appended. This gives n−1
            ' commas for n GUIDs and no trailing comma.
            If strFilter.Length > 0 Then strFilter.Append(",")
            strFilter.Append(strImpGUID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        If _Liste IsNot Nothing Then
            ' IsShowSQLFilter is set before SetFilter on the list.
            _Liste.IsShowSQLFilter = True
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.KorrekturElementeNachImport, strFilter.ToString, "", "", False)
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Identical to the correction-elements handler except for the filter mode,
    ''' KorrekturInformationenNachImport.
    ''' </summary>
    Private Sub _Importe_SearchBeobachtungenWithKorrekturInformationen(GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchBeobachtungenWithKorrekturInformationen
        Dim strFilter As New StringBuilder
        Dim strImpGUID As String = ""

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")
        For Each strImpGUID In GUIDs_Import
            If strFilter.Length > 0 Then strFilter.Append(",")
            strFilter.Append(strImpGUID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        If _Liste IsNot Nothing Then
            _Liste.IsShowSQLFilter = True
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.KorrekturInformationenNachImport, strFilter.ToString, "", "", False)
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


#End Region

#Region "Ringnummernliste"

    ''' <summary>
    ''' Same join-and-filter pattern, using the BeobachtungenRingnummern filter mode on the
    ''' observation list.
    ''' </summary>
    Private Sub _Importe_SearchBeobachtungenRingnummern(ByVal GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchBeobachtungenRingnummern

        Dim strFilter As New StringBuilder

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")

        For Each strID As String In GUIDs_Import
            If strFilter.Length > 0 Then strFilter.Append(",")
            strFilter.Append(strID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        If _Liste IsNot Nothing Then
            _Liste.IsShowSQLFilter = True
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.BeobachtungenRingnummern, strFilter.ToString, "", "", False)
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


#End Region

#Region "Dateimanager"

    Private Sub _Importe_SearchFiles(ByVal GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchFiles

        Dim strfilter As New StringBuilder

        ' An empty list returns before the cursor or module changes, because "GUID_Import IN ()"
        ' would not be a usable condition.
        If GUIDs_Import.Count = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Dateiverwaltung, Nothing, "")

        For Each strID As String In GUIDs_Import
            If strfilter.Length > 0 Then strfilter.Append(",")
            strfilter.Append(strID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        If _FileManager IsNot Nothing Then
            ' The first argument is the SQL condition on the file table. The second is the caption
            ' shown for the active filter.
            _FileManager.SetFilter("GUID_Import IN (" & strfilter.ToString & ")", "Filter nach Import")
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Widens the import file search. It collects files mapped to any record linked to the given
    ''' imports: the imported observations and their places, places from imported geometries, and
    ''' the geometry journal and timeline entries of either set of places.
    ''' </summary>
    Private Sub _Importe_SearchFilesExtended(ByVal GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchFilesExtended
        Dim strfilterImport As String = ""
        Dim strfilter As New StringBuilder

        If GUIDs_Import.Count = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Dateiverwaltung, Nothing, "")

        For Each strID As String In GUIDs_Import
            If strfilter.Length > 0 Then strfilter.Append(",")
            strfilter.Append(strID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        ' The joined list is saved before Clear because the same builder is reused to assemble the
        ' subquery.
        strfilterImport = strfilter.ToString

        strfilter.Clear()
        strfilter.Append("GUID_File IN (")
        ' The saved list is inserted into every UNION branch. With imports a and b, each of the
        ' seven branches ends in "GUID_Import IN (a',b')". UNION also merges files reached through
        ' several paths.
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Daten FROM tblDaten WHERE GUID_Import IN (" & strfilterImport & ")) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & strfilterImport & ")) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & strfilterImport & ")) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieJournal FROM tblGeometrieJournal WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & strfilterImport & "))) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieJournal FROM tblGeometrieJournal WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & strfilterImport & "))) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieTimeLine FROM tblGeometrieTimeLine WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE GUID_Import IN (" & strfilterImport & "))) ")
        strfilter.Append("UNION ")
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_GeometrieTimeLine FROM tblGeometrieTimeLine WHERE GUID_Ort IN (SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Import IN (" & strfilterImport & "))) ")
        ' Closes the outer "GUID_File IN (" opened above, so the whole union acts as one condition
        ' for SetFilter.
        strfilter.Append(")")

        If _FileManager IsNot Nothing Then
            _FileManager.SetFilter(strfilter.ToString, "Filter nach Import (erweitert)")
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The received GUIDs are matched against tblDaten.GUID_Herkunft, not against an import column.
    ''' The result is files mapped to observations of those origins.
    ''' </summary>
    Private Sub _Stammdaten_SearchFiles(ByVal GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Stammdaten.SearchFiles
        Dim strfilter As New StringBuilder
        Dim strfilterHerkunft As String = ""

        ' An empty list would make the IN list invalid SQL.
        If GUIDs_Import.Count = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Dateiverwaltung, Nothing, "")

        For Each strID As String In GUIDs_Import
            If strfilter.Length > 0 Then strfilter.Append(",")
            strfilter.Append(strID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        strfilterHerkunft = strfilter.ToString

        strfilter.Clear()
        strfilter.Append("GUID_File IN (")
        ' Only observations are searched here. Places, geometries and journals are not included as
        ' they are in the extended import search.
        strfilter.Append("SELECT GUID_File FROM tblFilesMapping WHERE GUID_Parent IN (SELECT GUID_Daten FROM tblDaten WHERE GUID_Herkunft IN (" & strfilterHerkunft & ")) ")
        strfilter.Append(")")

        If _FileManager IsNot Nothing Then
            _FileManager.SetFilter(strfilter.ToString, "Filter nach Herkunft")
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

#Region "Beobachtungen"

    Private Sub _Importe_SearchBeobachtungen(ByVal GUIDs_Import As System.Collections.Generic.List(Of String)) Handles _Importe.SearchBeobachtungen

        Dim strFilter As New StringBuilder

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        System.Windows.Forms.Application.DoEvents()

        Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")

        For Each strImpGUID As String In GUIDs_Import
            If strFilter.Length > 0 Then strFilter.Append(",")
            strFilter.Append(strImpGUID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        If _Liste IsNot Nothing Then
            _Liste.IsShowSQLFilter = True
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.BeobachtungenImport, strFilter.ToString, "", "", False)
        End If

        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The clause arrives without the WHERE keyword. FilterText gets it prefixed with "WHERE ",
    ''' while SetFilter receives it bare in ADOFilter mode.
    ''' </summary>
    Private Sub _Stammdaten_SearchBeobachtungen(ByVal WhereClause As String) Handles _Stammdaten.SearchBeobachtungen

        Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")

        If _Liste IsNot Nothing Then
            _Liste.IsShowSQLFilter = True
            _Liste.FilterText = "WHERE " & WhereClause
            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ADOFilter, WhereClause, "", "", False)
        End If

        ' The handler sets no wait cursor at the start but ends by restoring the default cursor,
        ' as the other handlers do.
        Me.Cursor = Cursors.Default
        Me.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

#Region "Menüereignismethoden"

    ''' <summary>
    ''' Opens the observations behind an evaluation result. The target depends on how many rows the
    ''' GUIDs match in tblDaten. A null or empty list returns silently.
    ''' </summary>
    Private Sub _Auswertungen_SearchBeobachtungen(ByVal GUIDs_Daten As System.Collections.Generic.List(Of String)) Handles _Auswertungen.SearchBeobachtungen

        Dim dstDaten As DataSet
        Dim strfilterGUID As New StringBuilder

        If GUIDs_Daten Is Nothing Then Exit Sub
        If GUIDs_Daten.Count = 0 Then Exit Sub

        For Each strID As String In GUIDs_Daten
            If strfilterGUID.Length > 0 Then strfilterGUID.Append(",")
            strfilterGUID.Append(strID.FormatGUID(_App.Database.OLEDBConnection, ",", True))
        Next

        ' Two forms of the same condition: with WHERE for the direct query and the list's display
        ' text, and without it for SetFilter in ADOFilter mode.
        Dim strWhere_DB As String = "WHERE tblDaten.GUID_Daten IN (" & strfilterGUID.ToString & ")"
        Dim strWhere_List As String = "tblDaten.GUID_Daten IN (" & strfilterGUID.ToString & ")"

        ' Only the list form is measured against the database's MaxQueryLength. If it is too long,
        ' an error is shown and no query runs.
        If strWhere_List.Length > _App.Database.MaxQueryLength Then
            _App.ShowMsgBox_Error("Die Beobachtungen können nicht gefiltert werden, da die Abfrage zu lang für das Datenbanksystem ist." & vbNewLine & "Bitte reduzieren Sie die Anzahl der ausgewählten Beobachtungen.")
            Exit Sub
        End If

        ' Reads only the three columns needed to choose the target view.
        dstDaten = _App.Database.GetDataset("SELECT tblDaten.GUID_Daten AS GUID_Daten, tblDaten.ID_AddIn AS ID_AddIn, tblDaten.GUID_Group AS GUID_Group FROM tblDaten " & strWhere_DB)

        ' A Nothing result from GetDataset ends the handler without any message.
        If dstDaten Is Nothing Then Exit Sub

        ' Zero rows show an error, and more than one row opens the filtered list. Exactly one row
        ' opens that record directly.
        Select Case dstDaten.Tables(0).Rows.Count
            Case 0
                _App.ShowMsgBox_Error("Es sind keine Beobachtungen vorhanden, die die angegebenen Fehler aufweisen.")
            Case 1
                ' NZ turns a NULL ID_AddIn into 0. Only a positive value routes to ShowAddIn, with
                ' the number cast to eAddInType.
                If CInt(NZ(dstDaten.Tables(0).Rows(0)("ID_AddIn"), 0)) > 0 Then
                    Call ShowAddIn(NZ(dstDaten.Tables(0).Rows(0)("GUID_Daten"), gcStringEmpty).ToString.FormatGUID_Std(), CType(NZ(dstDaten.Tables(0).Rows(0)("ID_AddIn"), 0), clsEnums.eAddInType))
                Else
                    ' Without an add-in, a non-empty group GUID opens the group. Otherwise the
                    ' single observation opens in ShowEingabe. A row with ID_AddIn NULL and
                    ' GUID_Group set therefore goes to ShowGroup.
                    If Not GUID_Empty(NZ(dstDaten.Tables(0).Rows(0)("GUID_Group"), gcStringEmpty).ToString) Then
                        Call ShowGroup(NZ(dstDaten.Tables(0).Rows(0)("GUID_Group"), gcStringEmpty).ToString.FormatGUID_Std())
                    Else
                        Call ShowEingabe(NZ(dstDaten.Tables(0).Rows(0)("GUID_Daten"), gcStringEmpty).ToString.FormatGUID_Std())
                    End If
                End If
            Case Else
                ' With two or more rows, the list module is selected and filtered with the same
                ' GUID condition.
                Select_Modul(ShortcutBar.eModule.Liste, Nothing, "")

                If _Liste IsNot Nothing Then
                    _Liste.IsShowSQLFilter = True
                    _Liste.FilterText = strWhere_DB
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ADOFilter, strWhere_List, "", "", False)
                End If
        End Select

    End Sub

#End Region

End Class
