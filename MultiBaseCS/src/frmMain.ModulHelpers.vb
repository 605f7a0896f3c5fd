Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub SplashClose()

        If _Splash IsNot Nothing Then
            _Splash.Close()
            _Splash = Nothing
        End If

    End Sub

    Private Sub RefreshButtonsMinimum()

        RefreshButtons()

    End Sub

    ''' <summary>
    ''' Reference lists for the other database systems come as Access files, which cannot be read here;
    ''' a PostgreSQL database holds its own (_App_DataBaseUpdated does not call this for one).
    ''' </summary>
    Private Sub ImportReferenzData(NoMessage As Boolean)

        If Not NoMessage Then _App.ShowMsgBox_Error("Die Referenzlisten können nur in eine PostgreSQL-Datenbank übernommen werden.")

    End Sub

    ''' <summary>The species of the observations drawn on a map (its caption); 0 where they are of several species.</summary>
    Private Function ID_ArtOf(Beobachtungen As List(Of clsBeobachtungData)) As Integer

        Dim Arten As DataTable = _App.Database.GetDataTable("SELECT DISTINCT ID_Art FROM tblDaten WHERE GUID_Daten = ANY(@p0)", New Object() {Beobachtungen.Select(Function(b) b.GUID_Daten).ToArray()})
        Return If(Arten.Rows.Count = 1, CInt(NORNERIO.Standard.Components.NZ(Arten.Rows(0)(0), 0)), 0)

    End Function

    ''' <summary>The status bar follows the count of a module's list when the list is loaded anew.</summary>
    Private Sub Modul_ListRefreshed() Handles _Regionen.ListRefreshed, _Importe.ListRefreshed, _BirdBase.ListRefreshed, _Stammdaten.ListRefreshed, _FileManager.ListRefreshed

        RefreshStatusBar("")

    End Sub

    ''' <summary>This window shows no list of recently used databases.</summary>
    Private Sub RefreshLastDataBases()

    End Sub

    Friend Sub CloseConnections()

        _App.Database.OLEDBConnection?.Close()

    End Sub

    ''' <summary>
    ''' Switches the program to another database. The connection string may name its provider the OLE DB
    ''' way (Provider=Npgsql); only PostgreSQL databases can be used here.
    ''' </summary>
    Friend Function ChangeDataBasePath(ConnectionString As String, Optional NoMessage As Boolean = False) As Boolean

        Dim Previous As Common.DbConnection = _App.Database.OLEDBConnection
        Try
            Dim Connection As Common.DbConnection = _App.NetObjects.Access.ConnectDataBase_ConnectionString(ConnectionString, False)
            If Not TypeOf Connection Is Npgsql.NpgsqlConnection Then Throw New NotSupportedException("Es können nur PostgreSQL-Datenbanken verwendet werden.")
            _App.Connect(Connection.ConnectionString)
            Previous?.Close()
            RefreshStatusBar("")
            Return True
        Catch ex As Exception
            ' A switch that fails leaves the previous database connected.
            If Previous IsNot Nothing AndAlso _App.Database.OLEDBConnection IsNot Previous Then
                CloseConnections()
                _App.Connect(Previous.ConnectionString)
                Previous.Close()
            End If
            If Not NoMessage Then _App.ShowMsgBox_Error("Die Datenbank konnte nicht gewechselt werden." & vbNewLine & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>The modules keep no unsaved state that would stop them closing.</summary>
    Private Function Get_ModulCanClose(Modul As ShortcutBar.eModule) As Boolean

        Return True

    End Function

    ''' <summary>The modules save their data as it is entered, so nothing is left to store on closing.</summary>
    Private Function StoreModulData(Modul As ShortcutBar.eModule) As Boolean

        Return True

    End Function

    ''' <summary>Takes a module's control out of its panel.</summary>
    Private Sub Remove_Modul(Modul As ShortcutBar.eModule, ModulControl As Control)

        For Each Panel As Control In PanelControlModule.Controls.Find("Panel_Modul_" & CInt(Modul).ToString, True)
            Panel.Controls.Remove(ModulControl)
        Next

    End Sub

    ''' <summary>Opens the master data module with the list Stammdatei.</summary>
    Friend Sub ShowStammdaten(Stammdatei As clsEnums.eMasterData, ID As Integer, Filter As String)

        _Stammdatenauswahl = Stammdatei
        If Select_Modul(ShortcutBar.eModule.Stammdaten) Then _Stammdaten?.ShowMasterData(Stammdatei)
        ModulBeschriftungStammdaten()

    End Sub

    ''' <summary>Finds the buttons of the Krypton ribbon by their command (KeyDownExt).</summary>
    Private ReadOnly _KryptonRibbonTools As New NORNERIO.Standard.KryptonEx.clsRibbon

    ''' <summary>Ticks the entry of the map type in use (0 = file based maps) when the map menu opens.</summary>
    Private Sub Handler_ContextMenu_MapType_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs)

        Dim MapType As Integer = Optionen.MapViewSettings.MapType
        If MapType = 0 Then MapType = clsEnums.eMenuConstants.Map_FileBased

        For Each Item As ToolStripMenuItem In DirectCast(sender, ContextMenuStrip).Items.OfType(Of ToolStripMenuItem)()
            Select Case CInt(Item.Tag)
                Case clsEnums.eMenuConstants.Map_FileBased, clsEnums.eMenuConstants.Map_WebTileServer_EPSG3857, clsEnums.eMenuConstants.Map_WMS_MapServer
                    Item.Checked = CInt(Item.Tag) = MapType
            End Select
        Next

    End Sub

    ''' <summary>The module title of the add-ins: the module, the add-in type shown and Zusatz.</summary>
    Private Sub ModulBeschriftungZusatzmodule(Zusatz As String)

        If _Zusatzmodule Is Nothing Then Exit Sub
        HeaderText = NavBarControlEx.Get_ModulName(ShortcutBar.eModule.Erweiterungen) & ": " & clsEnums.GetEnumDescription(_Zusatzmodule.AddInType) & Zusatz

    End Sub

    ''' <summary>A new observation of the category (1 to 7, or 0) in the input module; with ID_Gruppe in the group the group view shows.</summary>
    Private Sub Eingabe_New(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer) Handles NavBarControlEx.EingabeAddNew

        Dim GUID_Group As String = If(ID_Gruppe <> 0 AndAlso _Gruppe IsNot Nothing, _Gruppe.GUID_Group, "")
        If Not Select_Modul(ShortcutBar.eModule.Eingabe) OrElse _Eingabe Is Nothing Then Exit Sub
        _Eingabe.GUID_Group = GUID_Group
        _Eingabe.AddNew(ID_Kategorie, If(GUID_Group = "", 0, ID_Gruppe), ID_SpezielleGruppe)

    End Sub

    ''' <summary>The module header of the pieces (Header_Modul) is the window's module caption: a heading replaces its title, the description its line below.</summary>
    Private Sub Header_Modul_TextChanged(sender As Object, e As EventArgs) Handles Header_Modul.TextChanged

        If Header_Modul.Values.Heading <> "" Then HeaderText = Header_Modul.Values.Heading
        HeaderDescription = Header_Modul.Values.Description

    End Sub

    ''' <summary>An address chosen or confirmed in the ribbon's address box opens in the start page's browser.</summary>
    Private Sub BrowserComboBox_EditValueChanged(sender As Object, e As EventArgs)

        Dim URL As String = If(DirectCast(sender, DevExpress.XtraBars.BarEditItem).EditValue, "").ToString.Trim
        If URL <> "" Then Browser_Navigate(URL)

    End Sub

    ''' <summary>The nav bar's "Beobachtungen filtern" opens the query of the observations.</summary>
    Private Sub NavBarControlEx_MenuClickedEx(sender As Object, e As EventArgs) Handles NavBarControlEx.MenuClickedEx

        If Not TypeOf sender Is DevExpress.XtraNavBar.NavBarItem Then Exit Sub
        Dim Name As String = DirectCast(sender, DevExpress.XtraNavBar.NavBarItem).Name
        If Name = "BeobachtungenFiltern" Then DoQueryDetails()
        ' The master data lists of the Stammdaten group.
        If Name.StartsWith("Stammdaten_") Then ShowStammdaten(CType(CInt(Name.Substring(11)), clsEnums.eMasterData), 0, "")

    End Sub

    ''' <summary>
    ''' The window's keys go to KeyDownExt, which dispatches them by module. A key that KeyDownExt acts on in the module shown
    ''' (Ctrl+M, Ctrl+G, Alt+S; Ctrl+B and Ctrl+W in BatBase and BirdBase) is handled; the others reach the ribbon's shortcuts.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Dim Ringing As Boolean = _ShortcutBar.SelectedPage = ShortcutBar.eModule.BatBase OrElse _ShortcutBar.SelectedPage = ShortcutBar.eModule.VoeBa
        KeyDownExt(e.KeyCode, e.Control, e.KeyData)
        e.Handled = {Keys.M Or Keys.Control, Keys.G Or Keys.Control, Keys.S Or Keys.Alt}.Contains(e.KeyData) OrElse
            (Ringing AndAlso {Keys.B Or Keys.Control, Keys.W Or Keys.Control}.Contains(e.KeyData))

    End Sub

    ''' <summary>The commands of the application menu.</summary>
    Private Sub ApplicationMenu_Clicked(Command As clsEnums.eMenuConstants)

        Try
            Select Case Command
                Case clsEnums.eMenuConstants.Datenbank_Wechseln, clsEnums.eMenuConstants.Benutzer_Wechseln
                    ' A switch of the user is a new connection to the same database with other credentials.
                    Using frm As New NORNERIO.Standard.Components.Forms.DevEx.frmConnectionString
                        Dim Current As New Npgsql.NpgsqlConnectionStringBuilder(_App.Database.OLEDBConnection.ConnectionString)
                        frm.Controls.Find("txtServer", True)(0).Text = Current.Host
                        frm.Controls.Find("txtPort", True)(0).Text = Current.Port.ToString()
                        frm.Controls.Find("txtDataBase", True)(0).Text = Current.Database
                        If Command = clsEnums.eMenuConstants.Datenbank_Wechseln Then frm.Controls.Find("txtUser", True)(0).Text = Current.Username
                        If frm.ShowDialog(Me) <> DialogResult.OK OrElse frm.ConnectionString = "" Then Exit Sub
                        If ChangeDataBasePath("Provider=Npgsql;" & frm.ConnectionString) AndAlso _Liste IsNot Nothing Then _Liste.MustReload = True
                    End Using

                Case clsEnums.eMenuConstants.Kennwort_Aendern
                    Dim Password As String = InputBox("Neues Kennwort für " & _App.User.Login & ":", "Kennwort ändern")
                    If Password = "" Then Exit Sub
                    If InputBox("Neues Kennwort wiederholen:", "Kennwort ändern") <> Password Then
                        _App.ShowMsgBox_Error("Die beiden Kennwörter stimmen nicht überein; das Kennwort wurde nicht geändert.")
                        Exit Sub
                    End If
                    _App.Database.Execute(CStr(_App.Database.GetDataTable("SELECT format('ALTER ROLE %I PASSWORD %L', current_user, @p0)", Password).Rows(0)(0)))
                    _App.ShowMsgBox_Info("Das Kennwort wurde geändert.")

                Case clsEnums.eMenuConstants.Benutzerverwaltung
                    If _App.User.UserGroup <> clsEnums.eUserGroup.Administrator Then
                        _App.ShowMsgBox_Error("Die Benutzerverwaltung steht nur Administratoren offen.")
                        Exit Sub
                    End If
                    Using frm As New Form With {.Text = "Benutzerverwaltung", .Width = 640, .Height = 420, .StartPosition = FormStartPosition.CenterParent}
                        Dim Users As New ctlMasterData With {.Application = _App, .Dock = DockStyle.Fill}
                        frm.Controls.Add(Users)
                        Users.ShowMasterData(clsEnums.eMasterData.Benutzer)
                        frm.ShowDialog(Me)
                    End Using

                Case clsEnums.eMenuConstants.Optionen
                    Using frm As New Form With {.Text = "Optionen", .Width = 520, .Height = 480, .StartPosition = FormStartPosition.CenterParent}
                        frm.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = _App.Optionen.Options, .Name = "gridOptionen"})
                        frm.ShowDialog(Me)
                    End Using
                    SetOptionenToApplication(True)

                Case clsEnums.eMenuConstants.Datenbank_Sichern
                    Dim Current As New Npgsql.NpgsqlConnectionStringBuilder(_App.Database.OLEDBConnection.ConnectionString)
                    Dim FileName As String = _App.ShowSaveFileDialog("Datenbank sichern", cRegistryName, "LastBackup", "Sicherungen (*.sql)|*.sql", 1, ".sql", Current.Database & ".sql")
                    If FileName = "" Then Exit Sub
                    Dim Info As New ProcessStartInfo("pg_dump", "--host=" & Current.Host & " --port=" & Current.Port & " --username=" & Current.Username & " --file=""" & FileName & """ " & Current.Database) With {.UseShellExecute = False}
                    Info.EnvironmentVariables("PGPASSWORD") = Current.Password
                    Using Dump As Process = Process.Start(Info)
                        Dump.WaitForExit()
                        If Dump.ExitCode <> 0 Then Throw New ApplicationException("Die Sicherung ist fehlgeschlagen (pg_dump: " & Dump.ExitCode & ").")
                    End Using
                    _App.ShowMsgBox_Info("Die Datenbank wurde gesichert: " & FileName)

                Case clsEnums.eMenuConstants.Datenbank_Verkleinern
                    _App.Database.Execute("VACUUM FULL")
                    _App.OnDataMaintenanceDone()
                    _App.ShowMsgBox_Info("Die Datenbank wurde verkleinert.")

                Case clsEnums.eMenuConstants.Datenbank_Neu
                    Dim Name As String = InputBox("Name der neuen Datenbank:", "Neue Datenbank anlegen").Trim()
                    If Name = "" Then Exit Sub
                    _App.Database.Execute(CStr(_App.Database.GetDataTable("SELECT format('CREATE DATABASE %I', @p0)", Name).Rows(0)(0)))
                    Dim Target As New Npgsql.NpgsqlConnectionStringBuilder(_App.Database.OLEDBConnection.ConnectionString) With {.Database = Name}
                    If ChangeDataBasePath("Provider=Npgsql;" & Target.ConnectionString) Then
                        _App.Database.CreateSchema()
                        If _Liste IsNot Nothing Then _Liste.MustReload = True
                        _App.ShowMsgBox_Info("Die Datenbank " & Name & " wurde angelegt und ist geöffnet.")
                    End If

                Case clsEnums.eMenuConstants.Datenbank_Neu_LocalDB
                    CheckAndCreateStandardDataBase()

                Case clsEnums.eMenuConstants.Datenbank_Initialisieren
                    If MessageBox.Show(Me, "Sollen der Datenbank " & _App.Database.DataBaseName & " die fehlenden Tabellen hinzugefügt werden?", _App.Version.AppTitle,
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                    _App.Database.CreateSchema()
                    _App.ShowMsgBox_Info("Die Datenbank wurde initialisiert.")

                Case clsEnums.eMenuConstants.Hilfe
                    _App.System.ShowHelp(_HelpContext, "")

                Case clsEnums.eMenuConstants.Support_TeamViewer
                    Process.Start(IO.Path.Combine(_App.Version.AppPath, cTeamViewer))

                Case clsEnums.eMenuConstants.Support_RustDesk
                    Process.Start("rustdesk")
            End Select
        Catch ex As Exception
            ShowErrorMessage(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' The point colour menu of the Karte's layer list: Handler_ContextMenu_Fundpunktfarbe_Opening ticks the colour of the
    ''' selected layer, a click gives the layer that colour.
    ''' </summary>
    Private Sub AddMenuFundpunktfarbe()
        Dim Farben As New ContextMenuStrip
        For Each Constant As clsEnums.eMenuConstants In [Enum].GetValues(GetType(clsEnums.eMenuConstants)).Cast(Of clsEnums.eMenuConstants)().Distinct().
            Where(Function(c) c >= clsEnums.eMenuConstants.FPM_Farbe_Rot AndAlso c <= clsEnums.eMenuConstants.FPM_Farbe_Pistazin)
            Dim Farbe As NORNERIO.Standard.RessourcenFiles.eFundpunkte = Constant - clsEnums.eMenuConstants.FPM_Farbe_Rot
            Call New NORNERIO.Standard.Components.clsControls().AddToolStripMenuItem(Farben, Constant.ToString, Farbe.ToString.Replace("Icon", ""), Constant, Nothing, "", ToolStripItemDisplayStyle.Text,
                Sub()
                    _Karte.LayerProperties(_ShortcutBar.SelectedLayerKey(ShortcutBar.eModule.Fundpunkte)).Icon_Farbe = Farbe
                    _Karte.RefreshMap(False)
                End Sub)
        Next
        AddHandler Farben.Opening, AddressOf Handler_ContextMenu_Fundpunktfarbe_Opening
        _Karte.MapLayers.Controls("lstLayer").ContextMenuStrip.Items.Add(New ToolStripMenuItem("Fundpunktfarbe") With {.DropDown = Farben})
    End Sub

    ''' <summary>The list of the module shown (its grid on screen), for the list commands of the ribbon pages.</summary>
    Private Function ModulGrid() As DataGridView
        Dim Controls As New Stack(Of Control)({PanelControlModule})
        While Controls.Count > 0
            Dim Current As Control = Controls.Pop()
            If TypeOf Current Is DataGridView AndAlso Current.Visible Then Return DirectCast(Current, DataGridView)
            For Each Child As Control In Current.Controls
                Controls.Push(Child)
            Next
        End While
        Return Nothing
    End Function

    ''' <summary>"Filter entfernen" and "Filterzeile löschen" can be clicked while the list shown is filtered.</summary>
    Private Sub RefreshFilterButtons()
        Dim Filtered As Boolean = ModulGrid() IsNot Nothing AndAlso clsGridTools.IsFiltered(ModulGrid())
        For Each Item As DevExpress.XtraBars.BarItem In RibbonControl.Items.Where(Function(i) {clsEnums.eMenuConstants.cmdVVK_ResetReportFliterData, clsEnums.eMenuConstants.cmdVVK_ResetFilter,
                                                                                                clsEnums.eMenuConstants.cmdResetReportFliterData, clsEnums.eMenuConstants.cmdResetFilter}.Contains(CType(i.Id, clsEnums.eMenuConstants)))
            Item.Enabled = Filtered
        Next
    End Sub

    ''' <summary>
    ''' Biberrevierkarte: the territory (the place and the places within it) with the observations made there, on the
    ''' export map, which writes it to an image file.
    ''' </summary>
    Private Sub ShowBiberrevierkarte(GUID_Ort As String)
        Dim Beobachtungen As List(Of clsBeobachtungData) = _App.Database.GetDataTable("SELECT GUID_Daten, ID_Daten FROM tblDaten WHERE Flag_Deleted = false AND GUID_Ort IN " &
            "(SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Ort = @p0 OR GUID_Parent = @p0)", GUID_Ort).Rows.Cast(Of DataRow)().
            Select(Function(r) New clsBeobachtungData With {.GUID_Daten = r(0).ToString(), .ID_Daten = CInt(r(1))}).ToList()
        If Not Select_Modul(ShortcutBar.eModule.Kartenexport) OrElse _ExportMap Is Nothing Then Exit Sub
        _ExportMap.ClearData()
        _ExportMap.Caption_Text = "Biberrevierkarte: " & _App.Database.GetDataTable("SELECT Ortsbezeichnung FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_Ort).Rows(0)(0).ToString()
        _ExportMap.Add_Orte(GUID_Ort, "Biberrevier")
        _ExportMap.Add_Beobachtungen(Beobachtungen, 0)
        _ExportMap.CreateMap(True)
    End Sub

    ''' <summary>The import templates of the Importe module go to a file the user chooses.</summary>
    Private Sub _Importe_SaveTemplate(Resource As clsEnums.eMenuConstants) Handles _Importe.SaveTemplate

        SaveResource(Resource)

    End Sub

End Class
