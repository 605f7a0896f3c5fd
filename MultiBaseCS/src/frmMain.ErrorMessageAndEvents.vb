' Part of the main ribbon form: it holds the form's error reporting, a guard on module switching,
' test routines, and handlers for events raised by the application object, the shortcut bar, the
' map views, the input and list modules and the embedded WebView2 browser. ShowErrorMessage turns
' an exception and its chain of inner exceptions into a list of messages and a short call list. It
' adds any SQL text, closes busy indicators, shows a task dialog and writes an error log entry.
' Most event handlers hand off to shared form methods such as RefreshButtons and RefreshStatusBar,
' or to the map, list or edit form held in the form's fields. The browser handlers keep a URL
' history combo in step with navigation, and Ext_FFHBW_GetIDKBSLRT fills missing IDs in a KBS
' reference table by matching region names on their prefix.
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses.Enums
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraEditors
Imports GMap.NET
Imports Microsoft.Samples
Imports Microsoft.Web.WebView2.Core
Imports System.ComponentModel
Imports System.Text

Partial Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Properties"

#End Region

#Region "Private Methods"

#Region "AllowSelect- und CanSelect-Methoden"

    ''' <summary>
    ''' Blocks every module switch while the application reports busy or a progress bar exists; the
    ''' target module passed in does not change the result.
    ''' </summary>
    Private Function CanSelectModul(ZielModul As ShortcutBar.eModule) As Boolean

        Dim _Result As Boolean = False

        If _App.IsBusy Then _Result = True
        If _ProgressBar IsNot Nothing Then _Result = True

        If _Result Then Return False

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Builds the report in three parts. The dialog's expanded text holds the distinct
    ''' inner-exception messages and any debug info. The detail text holds a short call list plus
    ''' any SQL text. The log entry gets both lists. If building the report itself fails, the catch
    ''' block falls back to a plain message box with the outer message.
    ''' </summary>
    Private Sub ShowErrorMessage(ByRef exc As Exception, Optional ByVal sDebugInfo As String = "")

        Dim st As StackTrace = New StackTrace()
        Dim sBuilder As StringBuilder = New StringBuilder
        Dim sDebugInhalt As String = ""
        Dim sSQL As String = ""
        Dim _CallStack As StringBuilder = New StringBuilder
        Dim _CallStackTrace As StringBuilder = New StringBuilder
        Dim _Fertig As Boolean = False
        Dim _exc As Exception = exc
        Dim _CallingMethod As String = ""

        Try

            ' Frame 0 is this method, so frame 1 is the method that called ShowErrorMessage; its
            ' name and class go to the error log.
            Dim sMethodName As String = st.GetFrame(1).GetMethod().Name
            Dim sClassName As String = st.GetFrame(1).GetMethod().ReflectedType.FullName

            ' The outer exception's stack trace seeds the list; the trace of each inner exception
            ' is put in front of it below, so the deepest exception's frames end up first.
            _CallStackTrace.Append(exc.StackTrace.ToString)
            sSQL = NORNERIO.Standard.Components.clsGlobalFunctions.GetExceptionSQL(exc)

            ' Walks down the InnerException chain until an exception has no inner one; the loop
            ' ends there, because the _Fertig flag is never set.
            Do Until _Fertig = True
                If _exc Is Nothing Then
                    Exit Do
                Else
                    If _exc.InnerException Is Nothing Then
                        Exit Do
                    Else

                        ' Each inner message is added only once, after it passes through
                        ' TranslateOracleError, so wrappers that repeat a message do not list it
                        ' twice; the outer message is left out here because it is the dialog's
                        ' main text.
                        If Not _CallStack.ToString.Contains(_exc.InnerException.Message) Then
                            If _CallStack.Length > 0 Then _CallStack.Append(vbCrLf)
                            _CallStack.Append(_App.NetObjects.Access.TranslateOracleError(_exc.InnerException.Message))
                        End If

                        If _CallStackTrace.Length > 0 Then _CallStackTrace.Insert(0, vbCrLf)
                        _CallStackTrace.Insert(0, _exc.InnerException.StackTrace)

                        _exc = _exc.InnerException
                        Continue Do

                    End If
                End If
            Loop

            If _CallStack.Length > 0 Then
                sBuilder.Append("CallStack:" & vbCrLf)
                sBuilder.Append(_CallStack.ToString)
            End If

            If sDebugInfo.Trim <> "" Then
                If sBuilder.Length > 0 Then sBuilder.Append(vbCrLf & vbCrLf)
                sBuilder.Append("DebugInfo:" & vbCrLf)
                sBuilder.Append(sDebugInfo.Trim)
            End If

            ' Debug info stored in the exception's Data under "DebugInfo" is added as well as the
            ' parameter, so a report can show two DebugInfo sections.
            If exc.Data.Contains("DebugInfo") Then
                If exc.Data("DebugInfo").ToString.Trim <> "" Then
                    If sBuilder.Length > 0 Then sBuilder.Append(vbCrLf & vbCrLf)
                    sBuilder.Append("DebugInfo:" & vbCrLf)
                    sBuilder.Append(exc.Data("DebugInfo").ToString.Trim)
                End If
            End If

            ' Rebuilds the merged traces into one line per method. Walking the lines from last to
            ' first puts the outermost caller first and the frame that threw last.
            If _CallStackTrace.Length > 0 Then

                Dim _aZeilen As String() = Split(_CallStackTrace.ToString, vbCrLf)

                _CallStackTrace.Clear()

                Dim iUpper As Integer = _aZeilen.GetUpperBound(0)
                Dim iLower As Integer = _aZeilen.GetLowerBound(0)

                For i As Integer = iUpper To iLower Step -1

                    ' Lines without a parenthesis carry no method signature and are skipped.
                    If _aZeilen(i).IndexOf("(") = -1 Then Continue For

                    ' The text before the first parenthesis is the method name; the leading "bei "
                    ' of German-language stack traces is then removed. For example, "bei
                    ' frmMain.DatenSpeichern() in …:Zeile 216." gives "frmMain.DatenSpeichern".
                    Dim _1Methode As String = NORNERIO.Standard.Components.clsGlobalFunctions.Substring(_aZeilen(i).ToString, _aZeilen(i).IndexOf("(")).Trim

                    If _1Methode.StartsWith("bei ") Then _1Methode = _1Methode.Substring(4).Trim

                    Dim _1Zeile As String = ""

                    ' The text after "Zeile " is the source line number, with dots removed, so
                    ' "Zeile 216." becomes "216". Traces without line numbers give an empty value,
                    ' and the entry is written without "(Zeile: …)".
                    If _aZeilen(i).IndexOf("Zeile ") > 0 Then
                        _1Zeile = _aZeilen(i).ToString.Substring(_aZeilen(i).IndexOf("Zeile ") + 6).Trim
                        _1Zeile = _1Zeile.Replace(".", "")
                    End If

                    ' Only changes between neighbouring lines are written, so consecutive frames
                    ' of the same method, for example from the outer and inner trace, show up
                    ' once.
                    If _CallingMethod <> _1Methode Then
                        If _CallStackTrace.Length > 0 Then _CallStackTrace.Append(vbCrLf)
                        If _1Zeile <> "" Then
                            _CallStackTrace.Append(_1Methode & " (Zeile: " & _1Zeile & ")")
                        Else
                            _CallStackTrace.Append(_1Methode)
                        End If
                    End If

                    _CallingMethod = _1Methode

                Next

            End If

            ' The detail text starts with the call list and adds the SQL text after a blank line;
            ' if there is no call list, the detail text holds the SQL alone.
            If _CallStackTrace.Length > 0 Then sDebugInhalt = "Aufrufliste: " & vbCrLf & _CallStackTrace.ToString

            If sSQL.Trim <> "" Then

                If sDebugInhalt.Trim = "" Then
                    sDebugInhalt = "Datenbank-Abfrage: " & vbCrLf & sSQL.Trim
                Else
                    sDebugInhalt &= vbCrLf & vbCrLf & "Datenbank-Abfrage: " & vbCrLf & sSQL.Trim
                End If

                ' The SQL text is also put on the clipboard so it can be pasted into a support
                ' request.
                Clipboard.SetText(sSQL.Trim)

            End If

            ' The cursor is reset and the splash, wait bar and progress bar are closed before the
            ' modal dialog opens; DoEvents lets the cursor change take effect first.
            Me.UseWaitCursor = False
            Cursor = Cursors.Default
            System.Windows.Forms.Application.DoEvents()

            SplashClose()
            CloseWaitBar()
            CloseProgressBar()

            ' Shows the outer exception's message as the main text, the message and debug-info
            ' list as the expanded text and the call list with SQL as the detail section, with a
            ' fixed footer hint for support.
            _App.ShowTaskDialog(Me, _App.Version.AppTypeTextWithVersion, exc.Message, TaskDialogIcon.Warning, sBuilder.ToString, TaskDialogCommonButtons.Ok, sDebugInhalt, 270,
                                "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.",
                                TaskDialogIcon.Information)

            ' The error is logged after the dialog closes. The null-conditional call skips the log
            ' when _App is Nothing, but by then _App has already been used above.
            _App?.AddErrorLog(exc.Message, sClassName, sMethodName, _CallStack.ToString, _CallStackTrace.ToString, sDebugInfo, 0, False)

        Catch exc2 As Exception
            Diagnostics.Debug.Print(exc2.Message)
            ' The error is still shown where its report cannot be built.
            MessageBox.Show(exc.Message, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#End Region

#Region "_Testlauf"

    ''' <summary>
    ''' Runs the test call chain below; nothing in this file catches its exception.
    ''' </summary>
    Private Sub SubTest()

        DatenSammeln()

    End Sub

#Region "Test"

    ''' <summary>
    ''' DatenSammeln, DatenPruefen and DatenSpeichern each wrap what the next one throws in a new
    ''' Exception with their own message. The caller gets a chain three wrappers deep over the
    ''' original error, which is the shape ShowErrorMessage unwinds.
    ''' </summary>
    Private Sub DatenSammeln()

        Try
            DatenPruefen()
        Catch exc As Exception
            Throw New Exception("Die Daten konnten nicht gesammelt werden.", exc)
        End Try

    End Sub

    Private Sub DatenPruefen()

        Try
            DatenSpeichern()
        Catch exc As Exception
            Throw New Exception("Die Daten konnten nicht geprüft werden.", exc)
        End Try

    End Sub

    Private Sub DatenSpeichern()

        Dim zahl As Integer = 5

        Try
            ' With Integer operands, "/" divides as Double, so 5 / 0 gives infinity. Converting
            ' that back into the Integer variable throws an OverflowException, which is the
            ' innermost exception of the chain.
            zahl /= 0
        Catch exc As Exception
            Throw New Exception("Die Daten konnten nicht gespeichert werden.", exc)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Sets the application's test flag for as long as a new test object runs its test pass; the
    ''' flag is cleared once DoTestlauf returns.
    ''' </summary>
    Private Sub Testlauf()

        _App.TestLauf = True

        _Testlauf = New clsTestKlasse(_App, Me)
        _Testlauf?.DoTestlauf()

        _App.TestLauf = False

        ' When the extended progress bar is in use, both of its values are reset to zero after the
        ' run.
        If _NewProgress Then
            With _ProgressBarEx
                .Value = 0
                .ValueMaster = 0
            End With
        End If

    End Sub

    ''' <summary>
    ''' Switches to the correction list module first, so the filter from the test run goes to the
    ''' list created for it; if _Liste is still Nothing, no filter is set.
    ''' </summary>
    Private Sub _Testlauf_SetFilter(FilterText As String, NoMessage As Boolean) Handles _Testlauf.SetFilter

        Select_Modul(ShortcutBar.eModule.Korrekturliste)
        _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.mFilterText, FilterText, NoMessage:=NoMessage)

    End Sub

#End Region

#Region "_Auswertungen, _FFHMonitoring, ..."

    Private Sub _Auswertungen_RefreshStatusBar(sStatusText As String) Handles _Auswertungen.RefreshStatusBar

        RefreshStatusBar(sStatusText)

    End Sub

    Private Sub _FFHMonitoring_MonitoringTypeChanged() Handles _FFHMonitoring.MonitoringTypeChanged

        RefreshButtons()

    End Sub

    ''' <summary>
    ''' Keeps the web map's identify layer in step with the layer chosen on the shortcut bar's map
    ''' page.
    ''' </summary>
    Private Sub _ShortcutBar_Layer_SelectedLayerChanged() Handles _ShortcutBar.Layer_SelectedLayerChanged

        If _WebTileKarte IsNot Nothing Then _WebTileKarte.IdentifyLayerKey = _ShortcutBar.SelectedLayerKey(ShortcutBar.eModule.Karte)
        RefreshButtons()

    End Sub

    ' The layer list shown is that of the map of the page selected.
    Private Sub _ShortcutBar_Layer_Zoom(LayerKey As String) Handles _ShortcutBar.Layer_Zoom

        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Karte Then _Karte?.ZoomToLayer(LayerKey) Else _WebTileKarte?.ZoomToLayer(LayerKey)

    End Sub

    Private Sub _ShortcutBar_Layer_ShowTable(LayerKey As String) Handles _ShortcutBar.Layer_ShowTable

        ' As with zooming, the Karte page uses _Karte and every other page uses _WebTileKarte.
        If _ShortcutBar.SelectedPage = ShortcutBar.eModule.Karte Then _Karte?.ShowTable(LayerKey) Else _WebTileKarte?.ShowTable(LayerKey)

    End Sub

    Private Sub _Eingabe_ShowDescriptionText() Handles _Eingabe.ShowDescriptionText

        RefreshStatusBar("")

    End Sub

    Private Sub _KorrekturElemente_Grid_Refreshed() Handles _KorrekturElemente.Grid_Refreshed

        RefreshButtons()
        RefreshStatusBar("")

    End Sub

    Private Sub _WebTileKarte_RefreshButtons() Handles _WebTileKarte.RefreshButtons

        RefreshButtons()

    End Sub

    Private Sub _Referenzpflege_RefreshButtonsMinimum() Handles _Referenzpflege.RefreshButtonsMinimum

        RefreshButtonsMinimum()

    End Sub

    Private Sub _Timer_Description_Tick(sender As Object, e As EventArgs) Handles _Timer_Description.Tick

        ' A one-shot timer: it stops itself and clears the module header description, so the text
        ' stays visible for one timer interval.
        With _Timer_Description
            .Stop()
            .Enabled = False
        End With

        Header_Modul.Values.Description = ""
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub _Liste_RunUserCode(Prozedur As String) Handles _Liste.RunUserCode

    End Sub

    Private Sub _FFHMonitoring_BewertungenLoaded() Handles _FFHMonitoring.BewertungenLoaded

        RefreshButtons()

    End Sub

    Private Sub _App_ShowLicenseMessage(Message As String) Handles _App.ShowLicenseMessage

        _App.ShowTaskDialog(Me, _App.Version.AppTypeTextWithVersion, "Meldung aus der Lizenzverwaltung", TaskDialogIcon.Warning, Message, TaskDialogCommonButtons.Ok, "", 250, "", TaskDialogIcon.Information)

    End Sub

    Private Sub _Eingabe_LockStatusChanged() Handles _Eingabe.LockStatusChanged

        _Eingabe.Daten_Details_RefreshButtons()

    End Sub

    Private Sub _WebTileKarte_EditOrt(GUID_Ort As String) Handles _WebTileKarte.EditOrt

        EditOrtIntern(GUID_Ort)

    End Sub

    ''' <summary>
    ''' Reuses one frmEditOrt instance, creating it on the first call and changing its location GUID
    ''' on later calls; a blank GUID does nothing.
    ''' </summary>
    Private Sub EditOrtIntern(ByVal sGUID_Ort As String)

        If sGUID_Ort.Trim = "" Then Exit Sub

        Me.UseWaitCursor = True
        Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' Setting the cursor position to its own value makes the wait cursor repaint at once
        ' rather than on the next mouse move.
        Cursor.Position = Cursor.Position

        If _EditOrt Is Nothing Then
            _EditOrt = New frmEditOrt(_App, sGUID_Ort)
        Else
            _EditOrt.GUID_Ort = sGUID_Ort
        End If

        Me.UseWaitCursor = False
        Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()

        ' Opens modally, owned by the application's main window, so the code below runs only after
        ' the dialog closes and resets the cursor again.
        _EditOrt.ShowDialog(_App.System.MainWindow)

        Me.UseWaitCursor = False
        Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub _FFHMonitoring_SetBundesland(ByVal Bundesland As eBundeslaender) Handles _FFHMonitoring.SetBundesland

        SetBundesland(Bundesland, False)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub _App_DataBaseUpdated() Handles _App.DataBaseUpdated

        ' Reference data is re-imported after a database update unless the database is empty or
        ' runs on PostgreSQL.
        If _App.Database.IsEmptyDataBase Then Exit Sub
        If _App.Database.DBMS = eDBMS.PostgreSQL Then Exit Sub

        ImportReferenzData(True)

    End Sub

    Private Sub _App_DataMaintenanceDone() Handles _App.DataMaintenanceDone

        RefreshLastDataBases()

    End Sub

    Private Sub _App_ImportDone() Handles _App.ImportDone

        If _FFHMonitoring IsNot Nothing Then _FFHMonitoring.RefreshCombos()

    End Sub

#Region "Browser"

    ''' <summary>
    ''' Records each completed navigation in the URL combo. A new address is added only if it is not
    ''' already listed. Once the list passes 20 entries, the oldest one is dropped: the 21st new
    ''' address removes the entry at index 0, leaving 20.
    ''' </summary>
    Private Sub _Browser_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)

        If _Browser.Source IsNot Nothing Then

            If Not _Combo_Browser_URL.Items.Contains(_Browser.Source.AbsoluteUri) Then
                _Combo_Browser_URL.Items.Add(_Browser.Source.AbsoluteUri)
            End If

            If _Combo_Browser_URL.Items.Count > 20 Then
                _Combo_Browser_URL.Items.RemoveAt(0)
            End If

            _Combo_Browser_URL.Text = _Browser.Source.AbsoluteUri

        End If

        RefreshStatusBar("")
        RefreshButtons()

    End Sub

    Private Sub _Browser_StatusBarTextChanged(sender As Object, e As Object)

        RefreshStatusBar("")

    End Sub

    Private Sub _Browser_WebMessageReceived(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs) Handles _Browser.WebMessageReceived

        RefreshStatusBar("")

    End Sub

    Private Sub _Browser_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs) Handles _Browser.NavigationStarting

        RefreshStatusBar("")

    End Sub

    ''' <summary>
    ''' CoreWebView2 exists only after initialization, so the status-text handler is attached here
    ''' rather than when the form is built. The built-in status bar and developer tools are turned
    ''' off.
    ''' </summary>
    Private Sub _Browser_CoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs) Handles _Browser.CoreWebView2InitializationCompleted

        AddHandler _Browser.CoreWebView2.StatusBarTextChanged, AddressOf _Browser_StatusBarTextChanged
        _Browser.CoreWebView2.Settings.IsStatusBarEnabled = False
        _Browser.CoreWebView2.Settings.AreDevToolsEnabled = False

    End Sub

    Private Sub _Combo_Browser_URL_SelectedValueChanged(sender As Object, e As EventArgs)

        If _Combo_Browser_URL.SelectedItem Is Nothing Then Exit Sub
        If _Combo_Browser_URL.SelectedItem.ToString.Trim = "" Then Exit Sub
        ' Skips navigation when the chosen entry is already the page shown, so choosing the
        ' current address does not reload it.
        If _Browser.Source.AbsoluteUri = _Combo_Browser_URL.SelectedItem.ToString Then Exit Sub

        Browser_Navigate(_Combo_Browser_URL.SelectedItem.ToString)

    End Sub

#End Region

    ''' <summary>
    ''' When an import starts while the input, list, extensions or FFH monitoring module is open,
    ''' the current module is stored and the selection cleared; on other pages nothing changes.
    ''' </summary>
    Private Sub _App_ImportStarted() Handles _App.ImportStarted

        Select Case _ShortcutBar.SelectedPage
            Case ShortcutBar.eModule.Eingabe
                StoreAndSelect_Modul(ShortcutBar.eModule.none)
            Case ShortcutBar.eModule.Liste
                StoreAndSelect_Modul(ShortcutBar.eModule.none)
            Case ShortcutBar.eModule.Erweiterungen
                StoreAndSelect_Modul(ShortcutBar.eModule.none)
            Case ShortcutBar.eModule.FFHMonitoring
                StoreAndSelect_Modul(ShortcutBar.eModule.none)
        End Select

    End Sub

#Region "GetID_KBS_LRT"

    ''' <summary>
    ''' For each KBS row, finds its matching LRT rows for the state filter and tries to find exactly
    ''' one LRT reference row by region-name prefix. It then writes that row's LRT and region IDs
    ''' into the KBS table. Both updates only fill columns that are still NULL, so existing values
    ''' are kept and later matches cannot overwrite them.
    ''' </summary>
    Private Sub Ext_FFHBW_GetIDKBSLRT()

        Dim sSuch As String = ""
        Dim sSql As String = ""

        For Each _RowKBS As DataRow In _App.NetObjects.Access.gDS("SELECT * FROM " & clsStaticDeclarations.gcREFKBS).Tables(0).Rows

            For Each _RowRegion As DataRow In _App.NetObjects.Access.gDS("SELECT * FROM " & clsStaticDeclarations.gcREFLRT & " WHERE " & clsStaticDeclarations.gcBundesland & "='Baden-Württemberg' AND LITNeueKBS=" & _RowKBS(clsStaticDeclarations.gcID_KBS)).Tables(0).Rows

                Dim arrsTeil As New ArrayList

                ' The region name has the four listed fragments removed. For example,
                ' "Heidelberg-West" becomes "Heidelberg", which gives the search prefixes
                ' "Heidelberg" and "HD-H-West".
                sSuch = _RowRegion(clsStaticDeclarations.gcRegion)

                sSuch = sSuch.Replace("Stu-", "")
                sSuch = sSuch.Replace("-Ost", "")
                sSuch = sSuch.Replace("-West", "")
                sSuch = sSuch.Replace("(Stadt)", "")

                sSql = "SELECT * FROM " & clsStaticDeclarations.gcREFLRT & " WHERE " & clsStaticDeclarations.gcBundesland & "='Baden-Württemberg'"

                ' Up to two prefixes are tried: the reduced region name, if it is not empty, and
                ' then either a fixed prefix for the names listed below or the row's Landesteil
                ' value.
                If sSuch.Length > 0 Then arrsTeil.Add(sSuch)

                Select Case sSuch
                    Case "Konstanz"
                        arrsTeil.Add("Co-Kons")
                    Case "Isny im Allgäu"
                        arrsTeil.Add("RV-Isny")
                    Case "Mietersheim"
                        arrsTeil.Add("KA-Mieters")
                    Case "Neckarzimmern"
                        arrsTeil.Add("HN-Neckarzi")
                    Case "Darmsbach"
                        arrsTeil.Add("HN-Darmsbach")
                    Case "Gemmingen"
                        arrsTeil.Add("HN-Gemmingen")
                    Case "Höpfingen"
                        arrsTeil.Add("HN-Hüngheim")
                    Case "Rappenau"
                        arrsTeil.Add("HN-Rappena")
                    Case "Dettenheim"
                        arrsTeil.Add("KA-Dettenhei")
                    Case "Bad Bellingen"
                        arrsTeil.Add("Lö-Inz BaB")
                    Case "Heidelberg"
                        arrsTeil.Add("HD-H-West")
                    Case "Malsch"
                        arrsTeil.Add("Malsch Ra")
                    Case "Rheinau"
                        arrsTeil.Add("Rh-Mitte")
                    Case "Barßel"
                        arrsTeil.Add("BAR-Barßel")
                    Case "Neuenburg"
                        arrsTeil.Add("FR-Neuenbur")
                    Case Else
                        arrsTeil.Add(_RowRegion("Landesteil"))
                End Select

                For Each _row As String In arrsTeil

                    ' Region LIKE 'prefix%' matches on the start of the name; single quotes in the
                    ' prefix are doubled so they stay inside the SQL string.
                    Dim _RowsLRT As DataRowCollection = _App.NetObjects.Access.gDS(sSql & " AND Region LIKE '" & _row.Replace("'", "''") & "%'" & " AND LITNeueKBS=" & _RowKBS(clsStaticDeclarations.gcID_KBS)).Tables(0).Rows

                    ' Only a unique match is used; zero or several matches write the prefix and
                    ' Landesteil to the debug output and leave the KBS row unchanged.
                    Select Case _RowsLRT.Count
                        Case 1

                            Dim sID_KBS As String = _RowsLRT(0).Item(clsStaticDeclarations.gcID_KBS).ToString
                            Dim sLRT As String = _RowsLRT(0).Item(clsStaticDeclarations.gcID_LRT).ToString
                            Dim sID_Region As String = _RowsLRT(0).Item(clsStaticDeclarations.gcID_REFLRT).ToString

                            ' The two UPDATE statements run through gRunDelete.
                            _App.NetObjects.Access.gRunDelete("UPDATE " & clsStaticDeclarations.gcREFKBS & " SET " & clsStaticDeclarations.gcID_LRT & "='" & sLRT.Replace("'", "''") & "' WHERE " & clsStaticDeclarations.gcID_KBS & "='" & sID_KBS.Replace("'", "''") & "' AND " & clsStaticDeclarations.gcID_LRT & " IS NULL")
                            _App.NetObjects.Access.gRunDelete("UPDATE " & clsStaticDeclarations.gcREFKBS & " SET " & clsStaticDeclarations.gcID_REFLRT & "='" & sID_Region.Replace("'", "''") & "' WHERE " & clsStaticDeclarations.gcID_KBS & "='" & sID_KBS.Replace("'", "''") & "' AND " & clsStaticDeclarations.gcID_REFLRT & " IS NULL")

                        Case Else
                            Diagnostics.Debug.Print(_row & "  " & _RowRegion("Landesteil"))
                    End Select

                Next
            Next
        Next

    End Sub

#End Region

#End Region

End Class
