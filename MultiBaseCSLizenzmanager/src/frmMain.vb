' Main window of the license manager. At start-up it opens the license database connection and
' runs a status check. Every status and error text goes into one text box. Ribbon buttons change
' the connection, create the table structure, set proxy options, export database details, and
' import or refresh license data. The constructor builds the status bar and the ribbon, then
' connects through the INI connection string or, failing that, the registry. Every ribbon click
' passes through Menu_Clicked, which runs one action and then RefreshButtons. Whether a connection
' exists and the _CreateTables flag together decide which buttons are enabled.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.Keywords
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports Microsoft.Samples
#End Region

Public Class frmMain
#Region "Variable() declaration"
    ''' <summary>
    ''' Title shown as the ribbon caption and as the caption of most task dialogs raised by the
    ''' action methods.
    ''' </summary>
    Private Const cAppTitle As String = "MultiBaseCS Lizenzmanager"


    ''' <summary>
    ''' Application object that supplies version data, INI settings, registry access and the error
    ''' text translation used in ShowErrorMessage.
    ''' </summary>
    Private WithEvents _App As New clsApplication
    ''' <summary>
    ''' License database object, declared WithEvents. Once the constructor assigns it, any
    ''' ShowLicenseMessage event reaches the status box through _LizDataBase_ShowMessage. It stays
    ''' Nothing if its constructor throws; the null-conditional checks in RefreshButtons and the
    ''' Nothing guards in the action methods allow for that.
    ''' </summary>
    Private WithEvents _LizDataBase As clsDataBaseLicense = Nothing

    ''' <summary>
    ''' True only after CheckDataBaseStatus or CreateTables found the structure missing.
    ''' RefreshButtons enables the structure button from this flag alone.
    ''' </summary>
    Private _CreateTables As Boolean = False
    Private _HoverMenuItem As clsEnums.eMenuConstants

    ''' <summary>
    ''' Readable origin of the current connection (INI file, registry, manual entry or connection
    ''' file). It heads each status report built by CheckDataBaseStatus.
    ''' </summary>
    Private _LicenseConnectionSource As String = ""

    Private statusVersion As BarStaticItem

    ''' <summary>
    ''' Help topic passed to every ribbon button and to ShowHelp.
    ''' </summary>
    Private _HelpContext As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eHelpContext = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eHelpContext.AllgemeinesBedienFenster_IV
    Private _Res As New clsRessourcen

#Region "DevEx Variable declaration"
    Private _Ribbon As clsRibbon

    ''' <summary>
    ''' Currently applied skin choice. PrepareRibbon loads it from the registry, Menu_Clicked
    ''' replaces and saves it, and RefreshButtons marks its button as checked.
    ''' </summary>
    Private _RibbonStyle As clsRibbon.eStyles = clsRibbon.eStyles.MainStyle

#End Region

    ''' <summary>
    ''' Win32 call used in Menu_Clicked to freeze painting of the form while the skin changes.
    ''' Passing IntPtr.Zero releases the lock again.
    ''' </summary>
    Private Declare Function LockWindowUpdate Lib "user32.dll" (ByVal hWndLock As IntPtr) As Boolean
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Order matters here. CreateStatusBar must run before SetAccessibilityProperties, which sets
    ''' properties on statusVersion. CreateRibbon must run before the Finally block, because
    ''' PrepareRibbon creates the _Ribbon wrapper that RefreshButtons uses.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.KeyPreview = True
        Me.txtDataBaseStatus.TabStop = True

        ' Keeps _HoverMenuItem in step with whichever ribbon link is currently highlighted.
        AddHandler Me.RibbonControl.Manager.HighlightedLinkChanged, AddressOf Ribbon_MouseHover

        ' Version parts copied from the assembly. They must be set before CreateStatusBar reads
        ' _App.Version.Version for the status bar caption.
        Me._App.Version.Version_Major = My.Application.Info.Version.Major
        Me._App.Version.Version_Minor = My.Application.Info.Version.Minor
        Me._App.Version.Version_Build = My.Application.Info.Version.Build

        Me.CreateStatusBar()
        Me.CreateRibbon()
        Me.SetAccessibilityProperties()

        ' The outer Try makes RefreshButtons run on every path, including the Exit Sub in the
        ' Catch. The buttons then reflect whether a connection was obtained.
        Try
            Try
                Me._LizDataBase = New clsDataBaseLicense("MultiBaseCS", 400)


                ' A non-blank license connection string in the INI data takes precedence over the
                ' registry. The chosen source is remembered for the status report.
                If Me._App.Version.INIFileData.Default_ConnectionString_License.Trim() <> "" Then
                    _LizDataBase.SetConnectionFromConnectionString(Me._App.Version.INIFileData.Default_ConnectionString_License, False)

                    Me._LicenseConnectionSource = "INI-Datei: " & Me._App.Version.INIFile
                Else
                    Me._LizDataBase.SetConnectionFromRegistry()

                    Me._LicenseConnectionSource = "Windows-Registry"
                End If
                ' Writes the first status report into the box once a connection source has been
                ' set.
                Me.CheckDataBaseStatus()
            Catch ex As Exception
                ' Exceptions whose message contains any of these four error codes are swallowed
                ' without a status text. Any other message is written to the status box. Either
                ' way, the rest of the inner Try is skipped and RefreshButtons still runs.
                If (ex.Message.Contains("Fehlercode -95") OrElse _
                        ex.Message.Contains("Fehlercode -42") OrElse _
                        ex.Message.Contains("Fehlercode -96")) _
                    OrElse ex.Message.Contains("Fehlercode -98") Then
                Else
                    Me.AddMessage(ex.Message)
                    Exit Sub
                End If

            End Try
        Finally
            Me.RefreshButtons()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the names and roles that screen readers announce for the ribbon, the status box, the
    ''' status bar and the version item. statusVersion must already exist when this runs.
    ''' </summary>
    Private Sub SetAccessibilityProperties()
        Me.RibbonControl.AccessibleRole = Windows.Forms.AccessibleRole.MenuBar
        Me.RibbonControl.AccessibleName = "Menüband"
        Me.RibbonControl.AccessibleDescription = "Enthält Befehlsschaltflächen zur Bedienung des MultiBaseCS Lizenzmanagers"

        Me.txtDataBaseStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.txtDataBaseStatus.AccessibleName = "Lizenzdatenbank-Status"
        Me.txtDataBaseStatus.AccessibleDescription = "Zeigt den Status der konfigurierten Lizenzdatenbank an. Hier werden auch Fehlermeldungen ausgegeben."

        Me.RibbonStatusBar.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        Me.RibbonStatusBar.AccessibleName = "Statusleiste"
        Me.RibbonStatusBar.AccessibleDescription = "Zeigt Statusinformationen der Anwendung an."

        Me.statusVersion.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.statusVersion.AccessibleName = "Versionsnummer"
        Me.statusVersion.AccessibleDescription = "Zeigt die aktuelle Versionsnummer der Anwendung an."
    End Sub


#End Region


#Region "DevEx Menu() functionallity"
    ''' <summary>
    ''' Maps the highlighted ribbon link to its menu constant through the item Id that CreateRibbon
    ''' assigned. Links that are not plain buttons reset the value to 0.
    ''' </summary>
    Private Sub Ribbon_MouseHover(ByVal sender As Object, ByVal e As HighlightedLinkChangedEventArgs)
        If TypeOf e.Link Is BarButtonItemLink Then
            Dim iLink As BarButtonItemLink = DirectCast(e.Link, BarButtonItemLink)
            Me._HoverMenuItem = CType(iLink.Item.Id, clsEnums.eMenuConstants)
        Else
            Me._HoverMenuItem = 0
        End If
    End Sub

    ''' <summary>
    ''' Configures the ribbon's look and hides the designer's RibbonPage, so only the page added in
    ''' CreateRibbon is visible. It creates the clsRibbon wrapper and applies the stored skin before
    ''' any buttons are built.
    ''' </summary>
    Private Sub PrepareRibbon()
        With Me.RibbonControl
            .AccessibleDefaultActionDescription = "Aktionen ausführen"
            .AccessibleDescription = "Stellt Befehle für die Konfiguration der MultiBaseCS Lizenz"
            .AccessibleName = "Menüband"
            .AccessibleRole = Windows.Forms.AccessibleRole.MenuBar
            .ShowApplicationButton = DefaultBoolean.False
            .ApplicationButtonText = "MultiBaseCS"
            .ApplicationCaption = cAppTitle
            .ShowToolbarCustomizeItem = False
            .ToolbarLocation = RibbonQuickAccessToolbarLocation.Hidden
            .AllowCustomization = False
            .ShowDisplayOptionsMenuButton = DefaultBoolean.False
            .AutoSize = True
        End With

        Me.RibbonPage.Visible = False

        ' The guard makes a second call keep the existing wrapper and the buttons already
        ' registered on it.
        If Me._Ribbon Is Nothing Then Me._Ribbon = New clsRibbon(Me.RibbonControl)

        ' Falls back to MainStyle when no value is saved; the stored text is converted directly to
        ' clsRibbon.eStyles.
        Me._RibbonStyle = CType(Me._App.NetObjects.Registry.GetSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, _
                                            "Software\melrevik GmbH\MultiBaseCS Lizenzmanager\Settings", "RibbonStyle", CStr(clsRibbon.eStyles.MainStyle)), clsRibbon.eStyles)
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(Me._Ribbon.GetRibbonStyle(Me._RibbonStyle))
    End Sub

    ''' <summary>
    ''' Builds one tab with three groups. Each button's Id is a clsEnums.eMenuConstants value, and
    ''' every button calls Menu_Clicked, which tells actions apart only by that Id. Changing a
    ''' constant here means changing the matching Case in Menu_Clicked and, for buttons that depend
    ''' on state, the line in RefreshButtons.
    ''' </summary>
    Private Sub CreateRibbon()
        Me.PrepareRibbon()

        Dim iRibbonPage As RibbonPage = Me._Ribbon.AddTab("Lizenz", clsEnums.eMenuConstants.cRibbon_Group_Config, "TabMain", "L", "", "Register Lizenz", System.Windows.Forms.AccessibleRole.PageTab, True)
        Dim iGroup As RibbonPageGroup = Me._Ribbon.AddGroup(iRibbonPage, "Konfiguration", 101, "Enthält Befehle zur Konfiguration der MultiBaseCS Lizenzdatenbank", True)

        'Button 1
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Lizenzdatenbank" & vbNewLine & "festlegen (UDL)", _
            clsEnums.eMenuConstants.Reconnect_UDL, _
            Me._HelpContext, _
            eIcons16.Leeseportal, _
            eIcons32.Plus, _
            "Lizenzdatenbank über eine Datenverknüpfungsdatei festlegen", _
            "Lizenzdatenbank auswählen", Keys.None, "U", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 2
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Lizenzdatenbank" & vbNewLine & "festlegen", _
            clsEnums.eMenuConstants.Reconnect_Properties, _
            Me._HelpContext, _
            eIcons16.Dokumentenbroschüren, _
            eIcons32.Papierstapel, _
            "Lizenzdatenbank über Verbindungsinformationen festlegen", _
            "Lizenzdatenbank festlegen", Keys.None, "F", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 3
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Datenbankstruktur" & vbNewLine & "prüfen/ erstellen", _
            clsEnums.eMenuConstants.CreateTable, _
            Me._HelpContext, _
            eIcons16.Datenbank, _
            eIcons32.crystal_clear_app_database, _
            "Prüft die Struktur der Datenbank und passt diese gegebenenfalls an.", _
            "Datenbankstruktur prüfen/ erstellen", Keys.None, "D", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 4
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Proxy-" & vbNewLine & "Einstellungen", _
            clsEnums.eMenuConstants.Proxysettings, _
            Me._HelpContext, _
            eIcons16.Werkzeug, _
            eIcons32.SortierenNachNummer, _
            "Öffnet den Dialog zur Konfiguration der Proxy-Einstellungen.", _
            "Proxy-Einstellungen", Keys.None, "P", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        ' Group whose buttons, except the refresh button, are enabled by RefreshButtons only while
        ' a connection exists.
        iGroup = Me._Ribbon.AddGroup(iRibbonPage, "Import/ Export", 102, "Enthält Befehle zum Export und Import von MultiBaseCS Lizenzinformationen", True)

        'Button 1
        Me._Ribbon.AddSmallButton( _
            iGroup, _
            "Lizenzinformationen exportieren", _
            clsEnums.eMenuConstants.ExportDataBase, _
            Me._HelpContext, _
            eIcons16.Blatt, _
            eIcons32.GeschuetzteDatenbank, _
            "Exportiert die Informationen der Lizenzdatenbank.", _
            "Lizenzinformationen exportieren", Keys.None, "E", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 2
        Me._Ribbon.AddSmallButton( _
            iGroup, _
            "Lizenzinformationen importieren", _
            clsEnums.eMenuConstants.ImportDataBase_Web, _
            Me._HelpContext, _
            eIcons16.Eingabe, _
            eIcons32.Netzwerk_Datenserver, _
            "Importiert die Lizenzinformationen mit Hilfe eines Lizenzschlüssels.", _
            "Lizenzinformationen importieren", Keys.None, "I", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 3
        Me._Ribbon.AddSmallButton( _
            iGroup, _
            "Lizenzdatei importieren", _
            clsEnums.eMenuConstants.ImportDataBase_File, _
            Me._HelpContext, _
            eIcons16.Schlüssel__2_, _
            eIcons32.Zwei_Files_An_Datenserver_Verbunden, _
            "Importiert die Lizenzinformationen mit Hilfe einer Lizenzdatei.", _
            "Lizenzdatei importieren", Keys.None, "T", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        'Button 4
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Lizenz" & vbNewLine & "aktualisieren", _
            clsEnums.eMenuConstants.UpdateLicense, _
            Me._HelpContext, _
            eIcons16.WWWZugriff, _
            eIcons32.OrdnerBehebung, _
            "Synchronisiert die Lizenzinformationen mit dem Lizenzserver.", _
            "Lizenz aktualisieren", Keys.F5, "A", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        ' F1 is bound to the help button below, just as F5 is bound to the license refresh button
        ' above.
        iGroup = Me._Ribbon.AddGroup(iRibbonPage, "Hilfe", 103, "Enthält Befehle zum Aufruf der MultiBaseCS Online-Hilfe", True)

        'Button 1
        Me._Ribbon.AddBigButton( _
            iGroup, _
            "Hilfe", _
            clsEnums.eMenuConstants.ShowHelp, _
            Me._HelpContext, _
            eIcons16.Hilfe, _
            eIcons32.Bücher, _
            "Öffnet die Online-Hilfe für den MultiBaseCS Lizenzmanager.", _
            "Hilfe öffnen", Keys.F1, "H", BarItemVisibility.Always, True, AddressOf Me.Menu_Clicked)

        ' The style menu goes into the help group and reports clicks through the same Menu_Clicked
        ' handler. Menu_Clicked treats any clicked Id as a possible style by casting it to
        ' clsRibbon.eStyles. Style entries therefore must not share an Id with a menu constant, or
        ' one click would both run an action and change the skin.
        Me._Ribbon.AddStyleMenu(iGroup, AddressOf Me.Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Adds a left-aligned version label to the ribbon status bar. The item is first registered in
    ''' the ribbon's item collection and then linked into the status bar, with the fixed Id 2.
    ''' </summary>
    Private Sub CreateStatusBar()
        Me.statusVersion = New BarStaticItem()
        Me.statusVersion.Caption = "Version: " & Me._App.Version.Version
        Me.statusVersion.Id = 2
        Me.statusVersion.Alignment = BarItemLinkAlignment.Left
        Me.RibbonControl.Items.AddRange(New BarItem() {statusVersion})
        Me.RibbonStatusBar.ItemLinks.Add(statusVersion)
    End Sub

    ''' <summary>
    ''' Recomputes button states from the current state. It is called at the end of the constructor
    ''' and after every menu action.
    ''' </summary>
    Private Sub RefreshButtons()
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.CreateTable) = Me._CreateTables

        ' If _LizDataBase is Nothing, the ?. operator yields Nothing, so "Is Nothing" is True and
        ' Not makes the result False: the button is disabled. Is binds tighter than Not, so the
        ' expression reads as Not (Connection Is Nothing).
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.ExportDataBase) = Not Me._LizDataBase?.Connection Is Nothing
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.ImportDataBase_File) = Not Me._LizDataBase?.Connection Is Nothing
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.ImportDataBase_Web) = Not Me._LizDataBase?.Connection Is Nothing
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.Proxysettings) = Not Me._LizDataBase?.Connection Is Nothing
        Me._Ribbon.ButtonIsEnabled(clsEnums.eMenuConstants.UpdateLicense) = Not Me._LizDataBase?.Connection Is Nothing

        ' Marks the active skin entry. Menu_Clicked releases the old entry before a new style is
        ' stored, so only one entry stays pressed.
        Me._Ribbon.ButtonIsChecked(Me._RibbonStyle) = True
    End Sub

    ''' <summary>
    ''' Resolves the clicked item to its Id and runs the matching action. It then checks whether the
    ''' same Id is a skin choice. Any exception from an action is shown by ShowErrorMessage.
    ''' </summary>
    Private Sub Menu_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' GetMenuConstants turns the click arguments into the item's numeric Id. The cast to
        ' ItemClickEventArgs requires every registered button to raise its click with those
        ' arguments.
        Dim iMenu As Integer = Me._Ribbon.GetMenuConstants(sender, CType(e, DevExpress.XtraBars.ItemClickEventArgs))
        Dim StyleToSet As SkinStyle = Nothing

        Try
            Select Case iMenu
                Case clsEnums.eMenuConstants.Reconnect_UDL : Me.ChangeConnection_UDL()
                Case clsEnums.eMenuConstants.Reconnect_Properties : Me.ChangeConnection_Properties()
                Case clsEnums.eMenuConstants.CreateTable : Me.CreateTables()
                Case clsEnums.eMenuConstants.Proxysettings : Me.ShowProxySettings()
                Case clsEnums.eMenuConstants.ExportDataBase : Me.ExportDataBaseInformation()
                Case clsEnums.eMenuConstants.ImportDataBase_Web : Me.ImportLizenzdatenWeb()
                Case clsEnums.eMenuConstants.ImportDataBase_File : Me.ImportLizenzdatenFile()
                Case clsEnums.eMenuConstants.UpdateLicense : Me.UpdateLizenzData()
                Case clsEnums.eMenuConstants.ShowHelp : Me.ShowHelp()
            End Select

            ' Releases the button of the current style. If the click was not a style choice,
            ' RefreshButtons presses the same button again further down.
            CType(Me._Ribbon.GetButton(Me._RibbonStyle), DevExpress.XtraBars.BarBaseButtonItem).Down = False

            ' Only Ids for which GetRibbonStyle returns a style change the skin. The Id is saved
            ' as its decimal text, which PrepareRibbon converts back with CType on the next start.
            StyleToSet = Me._Ribbon.GetRibbonStyle(CType(iMenu, clsRibbon.eStyles))
            If StyleToSet IsNot Nothing Then
                ' Painting of the form is suspended while the skin is applied and resumed right
                ' after, so the form is not redrawn piece by piece.
                LockWindowUpdate(Me.Handle)
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(StyleToSet)
                LockWindowUpdate(IntPtr.Zero)

                Me._RibbonStyle = CType(iMenu, clsRibbon.eStyles)
                Me._App.NetObjects.Registry.SaveSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, _
                                                    "Software\melrevik GmbH\MultiBaseCS Lizenzmanager\Settings", "RibbonStyle", CStr(iMenu))
            End If

            ' RefreshButtons also runs in Finally, so button states are updated whether the action
            ' succeeded or threw.
            Me.RefreshButtons()
        Catch ex As Exception
            Me.ShowErrorMessage(ex)
        Finally
            Me.RefreshButtons()
        End Try

    End Sub
#End Region

#Region "Form Method() declaration"
    ''' <summary>
    ''' Builds a task dialog from an exception. The outer message becomes the main text, and the
    ''' distinct inner messages form the "Ursache" section. The combined stack traces are reduced to
    ''' a list of method names. Any failure while doing this is swallowed by the empty Catch, so
    ''' reporting an error cannot raise a second one.
    ''' </summary>
    Private Sub ShowErrorMessage(ByRef exc As Exception)
        Dim Message As String = ""
        Dim StackFrame As String = ""
        Dim sMessage As New System.Text.StringBuilder
        Dim sStackFrame As New System.Text.StringBuilder
        Dim DoExit As Boolean = False
        Dim oExc As Exception = exc

        Try
            ' The outer trace goes in first, and each inner trace is inserted in front of it. The
            ' buffer therefore ends up with the innermost trace first and the outer trace last.
            sStackFrame.Append(exc.StackTrace)

            ' Walks the InnerException chain until an exception has no inner one. A message whose
            ' text is already contained in the collected text is not added again, but its trace
            ' still is. Each new message is passed through TranslateOracleError before it is
            ' stored.
            Do While Not DoExit
                If Not oExc Is Nothing Then
                    If Not oExc.InnerException Is Nothing Then
                        If Not sMessage.ToString.Contains(oExc.InnerException.Message) Then
                            If sMessage.Length > 0 Then sMessage.Append(vbNewLine)
                            sMessage.Append(Me._App.NetObjects.Access.TranslateOracleError(oExc.InnerException.Message))
                        End If

                        If sStackFrame.Length > 0 Then sStackFrame.Insert(0, vbNewLine)
                        sStackFrame.Insert(0, oExc.InnerException.StackTrace)
                        oExc = oExc.InnerException
                        Continue Do
                    End If
                End If

                Exit Do
            Loop

            ' Without any inner exception, Message stays empty and the dialog shows only the outer
            ' message.
            If sMessage.Length > 0 Then Message = "Ursache:" & vbNewLine & sMessage.ToString()

            If sStackFrame.Length > 0 Then
                Dim aStackFrame() As String = Split(sStackFrame.ToString(), vbNewLine)
                Dim LastFrame As String = ""

                sStackFrame.Clear()
                ' Runs from the last line to the first, so the names go from the outermost caller
                ' of the outer exception down to the frame where the innermost exception was
                ' thrown. LastFrame collapses consecutive identical names into one entry. This
                ' covers recursion, and the method that appears at the end of an inner trace and
                ' again at the start of the outer one.
                For i As Integer = aStackFrame.GetUpperBound(0) To aStackFrame.GetLowerBound(0) Step -1
                    ' Drops the first character and everything from "(" on, leaving only the
                    ' method name. A line without "(" (an empty inner trace, a separator line)
                    ' names no method and is skipped.
                    If aStackFrame(i).IndexOf("(") < 1 Then Continue For
                    Dim cFrame As String = aStackFrame(i).Substring(1, aStackFrame(i).IndexOf("(") - 1).Trim()

                    ' Example: "   bei Foo.Bar(String x)" becomes "  bei Foo.Bar" after the
                    ' substring, "bei Foo.Bar" after Trim, and "Foo.Bar" here. Only this German
                    ' prefix is removed; lines with another prefix keep it.
                    If cFrame.StartsWith("bei ") Then cFrame = cFrame.Substring(4).Trim()

                    If LastFrame <> cFrame Then
                        If sStackFrame.Length > 0 Then sStackFrame.Append(vbNewLine)
                        sStackFrame.Append(cFrame)
                    End If

                    LastFrame = cFrame
                Next
            End If

            ' Without any usable frame, StackFrame stays empty and the dialog gets no call list.
            If sStackFrame.Length > 0 Then StackFrame = "Aufrufliste: " & vbNewLine & sStackFrame.ToString()

            Call clsGlobalFunctions.ShowTaskDialog(Me, "MultiBaseCS", exc.Message, TaskDialogIcon.Warning, Message, _
                                              TaskDialogCommonButtons.Ok, StackFrame, _
                                              270, _
                                              "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.", _
                                              TaskDialogIcon.Information)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Lets the user enter connection data in a dialog. Cancelling, or an empty string, leaves the
    ''' current connection unchanged. Failures are written to the status box rather than shown by
    ''' ShowErrorMessage.
    ''' </summary>
    Private Sub ChangeConnection_Properties()
        Dim sCon As String = ""

        Try
            Dim iForm As New NORNERIO.Standard.Components.Forms.DevEx.frmConnectionString()

            If iForm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

            sCon = iForm.ConnectionString()
            If sCon.Trim() = "" Then Exit Sub

            Me._LizDataBase.SetConnectionFromConnectionString(sCon, True)

            ' The source label changes only after SetConnectionFromConnectionString has returned,
            ' so a failed attempt keeps the previous label.
            Me._LicenseConnectionSource = "Windows-Registry (manuell konfiguriert)"
            Me.CheckDataBaseStatus()
        Catch ex As Exception
            Me.AddMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a connection file of one of three types, starting in the program folder.
    ''' The chosen path goes to SetConnectionFromFile and is recorded as the connection source.
    ''' Errors are written to the status box, and the previous label stays if setting the connection
    ''' throws.
    ''' </summary>
    Private Sub ChangeConnection_UDL()
        Dim oSFD As New System.Windows.Forms.OpenFileDialog
        Dim sUDL As String = ""

        Try
            With oSFD
                .Filter = "Datenbank-Verbindungsdateien (*.UDL, *.PostgreSQL, *.ConnectionString)|*.udl;*.postgresql;*.connectionstring"
                .FilterIndex = 1
                .InitialDirectory = System.Windows.Forms.Application.StartupPath
                .Title = "Verbindungsdatei zur Lizenzdatenbank auswählen"
                .CheckPathExists = True
                .RestoreDirectory = False

                If .ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

                sUDL = .FileName

                If sUDL = "" Then Exit Sub
            End With

            Me._LizDataBase.SetConnectionFromFile(sUDL, True)

            Me._LicenseConnectionSource = "Verbindungsdatei: " & sUDL
            Me.CheckDataBaseStatus()
        Catch ex As Exception
            Me.AddMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens help for _HelpContext through a newly created clsApplication instance rather than
    ''' through _App.
    ''' </summary>
    Private Sub ShowHelp()
        Dim iT As New clsApplication

        iT.System.ShowHelp(Me._HelpContext, "")
    End Sub

    ''' <summary>
    ''' Rebuilds the status report in this order: connection source, connection string with the
    ''' password masked, whether a connection exists, whether the table structure is present, and
    ''' License_Status. _CreateTables is reset first and set True only when the structure check
    ''' fails, so each call recomputes it. The Finally restores the cursor on the early Exit Sub
    ''' paths too.
    ''' </summary>
    Private Sub CheckDataBaseStatus()
        Dim sbSqlV As New System.Text.StringBuilder
        Dim ConString As String = ""

        ' With no license object there is nothing to report, and _CreateTables keeps its previous
        ' value.
        If Me._LizDataBase Is Nothing Then Exit Sub

        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Me._CreateTables = False

            ' A blank connection string stops here with a hint before any connection details are
            ' shown. _CreateTables has already been reset at this point.
            If Me._LizDataBase.ConnectionString.Trim() = "" Then
                Me.AddMessage("Es wurde keine Verbindung zu einer Lizenz-Datenbank konfiguriert.")

                Exit Sub
            End If

            ConString = Me._LizDataBase.ConnectionString.Trim()

            ' The trailing ";" guarantees that the IndexOf below finds an end even when the
            ' password is the last entry.
            If Not ConString.EndsWith(";") Then _
                ConString &= ";"

            ' Example: "Server=db;Password=abc" becomes "Server=db;Password=abc;". iPos points at
            ' "Password=", the first iPos+9 characters keep "Server=db;Password=", and the text
            ' from the next ";" is appended. The result is "Server=db;Password=****;". The search
            ' ignores case, and only the first password entry is masked.
            If ConString.ToLower.Contains("password=") Then
                Dim iPos As Integer = ConString.ToLower.IndexOf("password=")
                Dim iEndPos As Integer = ConString.ToLower.IndexOf(";", iPos)

                ConString = ConString.Substring(0, iPos + 9) & "****" & ConString.Substring(iEndPos)
            End If

            sbSqlV.Append("Quelle der Lizenzverbindung: " & Me._LicenseConnectionSource & vbNewLine)
            sbSqlV.Append("-------------------------------------" & vbNewLine)
            sbSqlV.Append("Datenbank-Verbindungsinformationen: " & vbNewLine & ConString & vbNewLine)
            sbSqlV.Append("-------------------------------------" & vbNewLine)

            ' With no connection object, the report ends with a hint to check the connection. The
            ' box is not cleared on this path, so earlier messages stay above the report.
            If Me._LizDataBase.Connection Is Nothing Then
                sbSqlV.Append("Es konnte keine Verbindung zu der konfigurierten Lizenz-Datenbank hergestellt werden.")
                sbSqlV.Append(vbNewLine & vbNewLine & "Bitte prüfen Sie die angegebene Datenbankverbindung!")

                Me.AddMessage(sbSqlV.ToString())

                Exit Sub
            End If

            ' The structure is checked only while ConnectionChecked is False. A failed check
            ' clears the box, shows the report and sets _CreateTables, so RefreshButtons enables
            ' the structure button.
            If Not Me._LizDataBase.ConnectionChecked Then
                If Not Me._LizDataBase.CheckDataBaseStructure(False) Then
                    sbSqlV.Append("Die konfigurierte Lizenz-Datenbank weist nicht die erforderliche Datenbankstruktur auf.")
                    sbSqlV.Append(vbNewLine & vbNewLine & "Bitte prüfen und erstellen Sie die benötigte Datenbankstruktur!")

                    Me.txtDataBaseStatus.Text = ""
                    Me.AddMessage(sbSqlV.ToString())
                    Me._CreateTables = True

                    Exit Sub
                End If
            End If

            ' Reached when the structure is present or was already checked. The box is cleared
            ' below, so the full report replaces older messages.
            sbSqlV.Append("Datenbank-Struktur: geprüft, benötigte Datenbank-Struktur vorhanden" & vbNewLine)

            ' ConString is reused to hold License_Status, because the masked connection string has
            ' already been appended.
            ConString = Me._LizDataBase.License_Status().Trim()

            sbSqlV.Append(ConString)

            Me.txtDataBaseStatus.Text = ""
            Me.AddMessage(sbSqlV.ToString())
        Catch Exp As Exception
            ' Any exception adds only its message to the box, below whatever text is already
            ' there.
            Me.AddMessage(Exp.Message)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            Me.txtDataBaseStatus.TabStop = False
        End Try
    End Sub

    ''' <summary>
    ''' Checks the structure again and returns with the flag cleared if it exists. Otherwise the
    ''' user must confirm. CheckDataBaseStatus then refreshes the box, CreateDataBaseStructure
    ''' builds the tables, and a warning appears if it returns False. A final CheckDataBaseStatus
    ''' recomputes _CreateTables for RefreshButtons.
    ''' </summary>
    Private Sub CreateTables()
        Dim erg As NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons
        Dim er_MSG As String = "Die Datenbankstruktur konnte nicht erstellt werden."

        If Not Me._LizDataBase.CheckDataBaseStructure(False) Then
            Me._CreateTables = True
        Else
            Me._CreateTables = False

            Exit Sub
        End If

        erg = clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Datenbankstruktur erstellen?", _
                                               TaskDialogIcon.Information, _
                                               "Möchten Sie die benötigten Tabellen für die Lizenz-Datenbank in der angegebenen Datenbank erstellen?", TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No, _
                                               "", 200, "", TaskDialogIcon.Information)
        ' Answering No leaves _CreateTables True, so the structure button stays enabled.
        If erg = clsGlobalFunctions.AKTaskDialogCommonButtons.i_IDYES Then
            Me.CheckDataBaseStatus()
        Else
            Exit Sub
        End If

        If Not Me._LizDataBase.CreateDataBaseStructure() Then
            clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Fehler beim Erstellen der Datenbankstruktur.", TaskDialogIcon.Warning, er_MSG, TaskDialogCommonButtons.Ok, "", 200, "", TaskDialogIcon.Information)
        End If

        Me.CheckDataBaseStatus()
    End Sub

    ''' <summary>
    ''' Writes the license database's host, instance, database name and checksum to an XML file
    ''' chosen by the user. The export needs both a connection and ConnectionChecked; without them
    ''' the method returns without a message. Writer errors are not caught here and reach
    ''' ShowErrorMessage through Menu_Clicked.
    ''' </summary>
    Private Sub ExportDataBaseInformation()
        Dim oSFD As New SaveFileDialog()
        Dim XMLFileName As String = ""
        Dim Writer As Xml.XmlTextWriter = Nothing

        ' prüfen, ob eine Verbindung zu einer Datenbank besteht.
        If Me._LizDataBase?.Connection Is Nothing Then Exit Sub

        ' prüfen, ob die Verbindungsparameter zur Datenbank geprüft wurden.
        If Me._LizDataBase?.ConnectionChecked = False Then Exit Sub

        With oSFD
            .Filter = "Extensible Markup Language-Datei (*.xml)|*.xml"
            .FilterIndex = 1
            .Title = "Lizenz-Datenbank-Informationen exportieren"
            .CheckPathExists = True
            .RestoreDirectory = True
            .DefaultExt = "*.xml"
            .FileName = "Lizenzinformationen"

            If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            XMLFileName = .FileName

            If XMLFileName = "" Then Exit Sub
        End With

        ' An existing file is deleted first. If it still exists afterwards, the export stops with
        ' a warning instead of writing.
        If IO.File.Exists(XMLFileName) Then IO.File.Delete(XMLFileName)
        If IO.File.Exists(XMLFileName) Then
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Fehler beim Ersetzen", TaskDialogIcon.Warning, "Die vorhandenen Lizenz-Datenbank-Informationen konnten nicht ersetzt werden.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)

            Exit Sub
        End If

        ' The encoding given to the writer also appears in the XML declaration that
        ' WriteStartDocument writes.
        Writer = New Xml.XmlTextWriter(XMLFileName, System.Text.Encoding.GetEncoding("ISO-8859-1"))

        With Writer
            .Formatting = Xml.Formatting.Indented
            .Indentation = 4

            .WriteStartDocument()
            ' Resulting layout: DOCTYPE "data", root element data, and one LicenseDataBase child
            ' holding Host, Instance, DataBase and CheckSum, indented by four spaces.
            .WriteDocType("data", Nothing, Nothing, Nothing)
            .WriteStartElement("data")
            .WriteStartElement("LicenseDataBase")

            Me.WriteElement(Writer, "Host", Me._LizDataBase.ConnectionHost)
            Me.WriteElement(Writer, "Instance", Me._LizDataBase.ConnectionInstance)
            Me.WriteElement(Writer, "DataBase", Me._LizDataBase.ConnectionDataBase)

            Me.WriteElement(Writer, "CheckSum", Me._LizDataBase.CheckSum)
            ' The empty value makes WriteElement skip this tag, so CheckSumCluster never appears
            ' in the file.
            Me.WriteElement(Writer, "CheckSumCluster", "")

            ' The two end calls close LicenseDataBase and then data. Close flushes the writer and
            ' releases the file.
            .WriteEndElement()
            .WriteEndElement()

            .Close()
        End With

        ' Success is judged only by whether the file exists after Close.
        If IO.File.Exists(XMLFileName) Then
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Export erfolgreich", TaskDialogIcon.Information, "Die Lizenz-Datenbank-Informationen wurden erfolgreich exportiert.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 150, "", TaskDialogIcon.Information)
        Else
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Fehler beim Export", TaskDialogIcon.Warning, "Die Lizenz-Datenbank-Informationen konnten nicht exportiert werden.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)
        End If

        Me.txtDataBaseStatus.TabStop = True
    End Sub

    ''' <summary>
    ''' Writes one element with the value as text, which the writer escapes. A blank tag name, or a
    ''' value that is empty or whitespace only, writes nothing.
    ''' </summary>
    Private Sub WriteElement(ByRef oXMLobj As System.Xml.XmlTextWriter, ByVal TagName As String, ByVal Value As String)
        If TagName.Trim() = "" Then Exit Sub
        If Value.Trim() = "" Then Exit Sub

        With oXMLobj
            .WriteStartElement(TagName)
            .WriteString(Value)
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Asks for a license key, checks its format with IsGUID and passes it to
    ''' ImportLicenseDataToServer, then rebuilds the status report. Cancelling leaves the text
    ''' empty, which ends the method without a message. There is no connection check here;
    ''' RefreshButtons enables this button only while a connection exists.
    ''' </summary>
    Private Sub ImportLizenzdatenWeb()
        Dim iFrm As NORNERIO.Standard.Components.Forms.frmInputExt
        Dim txt As String = ""

        iFrm = New NORNERIO.Standard.Components.Forms.frmInputExt(cAppTitle, "Bitte geben Sie den Lizenzschlüssel an.", "")
        With iFrm
            .Height = 150
            .Width = 400
            .HeaderText = "Bitte geben Sie den Lizenzschlüssel an."
            .IsMultiLine = False
            .IsShowCaption = False
            .IsShowHeader = True
            ' The input box accepts only these characters; IsGUID enforces the exact format
            ' afterwards.
            .AllowedChars = "{-ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789}"

            If .ShowDialog() = DialogResult.OK Then txt = .Value
        End With

        txt = txt.Trim()
        If txt = "" Then Exit Sub
        If Not clsGlobalFunctions.IsGUID(txt) Then
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Falsches Format", TaskDialogIcon.Warning, "Der angegebene Lizenzschlüssel besitzt kein gültiges Format.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)

            Exit Sub
        End If

        If Me._LizDataBase.ImportLicenseDataToServer(txt) Then
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Import erfolgreich", TaskDialogIcon.Information, "Die Lizenz wurde erfolgreich importiert.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 150, "", TaskDialogIcon.Information)
        Else
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Fehler beim Import", TaskDialogIcon.Warning, "Die Lizenz konnte nicht importiert werden.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 150, "", TaskDialogIcon.Information)
        End If

        Me.CheckDataBaseStatus()
    End Sub

    ''' <summary>
    ''' Same guards as the export. The chosen file goes to Import_LicenseFile, whose result picks
    ''' the dialog, and the status report is rebuilt afterwards.
    ''' </summary>
    Private Sub ImportLizenzdatenFile()
        Dim oSFD As New OpenFileDialog()
        Dim XMLFileName As String = ""
        Dim InfoText_Err As String = "Die Lizenzinformationen konnten nicht importiert werden."

        ' prüfen, ob eine Verbindung zu einer Datenbank besteht.
        If Me._LizDataBase?.Connection Is Nothing Then Exit Sub

        ' prüfen, ob die Verbindungsparameter zur Datenbank geprüft wurden.
        If Me._LizDataBase?.ConnectionChecked = False Then Exit Sub

        With oSFD
            .Filter = "melrevik-Lizenz Datei (*.melrevikLicense)|*.melrevikLicense"
            .FilterIndex = 1
            .Title = "Lizenzdatei importieren"
            .CheckPathExists = True
            .RestoreDirectory = True
            .DefaultExt = "*.melrevikLicense"

            If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            XMLFileName = .FileName

            If XMLFileName = "" Then Exit Sub
        End With

        If Me._LizDataBase.Import_LicenseFile(XMLFileName) Then
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Import erfolgreich", TaskDialogIcon.Information, "Die Lizenz wurde erfolgreich importiert.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)
        Else
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Fehler beim Import", TaskDialogIcon.Warning, InfoText_Err, _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)
        End If

        Me.CheckDataBaseStatus()
    End Sub

    ''' <summary>
    ''' Passes the stored license key to ImportLicenseDataToServer when it has a valid format,
    ''' ignoring the result. Only the result of UpdateLicenseDataFromServer decides which dialog
    ''' appears. CheckDataBaseStatus runs before the dialog in both branches, so the box already
    ''' shows the new state.
    ''' </summary>
    Private Sub UpdateLizenzData()
        If Me._LizDataBase Is Nothing Then Exit Sub

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        If clsGlobalFunctions.IsGUID(Me._LizDataBase.GUID_License) Then
            Me._LizDataBase.ImportLicenseDataToServer(Me._LizDataBase.GUID_License)
        End If

        If Me._LizDataBase.UpdateLicenseDataFromServer() Then
            Me.CheckDataBaseStatus()

            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Aktualisierung erfolgreich", TaskDialogIcon.Information, "Die Lizenzinformationen wurden erfolgreich aktualisiert.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 180, "", TaskDialogIcon.Information)
        Else
            Me.CheckDataBaseStatus()
            Call clsGlobalFunctions.ShowTaskDialog(Me, cAppTitle, "Aktualisierung nicht erfolgreich", TaskDialogIcon.Warning, "Die Lizenzinformationen konnten nicht aktualisiert werden.", _
                                               TaskDialogCommonButtons.Ok, _
                                   "", 200, "", TaskDialogIcon.Information)
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        ' Restores the default cursor and keeps the status box out of the tab order, as
        ' CheckDataBaseStatus also does.
        Me.txtDataBaseStatus.TabStop = False
    End Sub

    ''' <summary>
    ''' Opens the proxy dialog preset with the license object's current proxy settings. Without a
    ''' license object, nothing happens.
    ''' </summary>
    Private Sub ShowProxySettings()
        Dim iFRM As NORNERIO.Standard.Components.Forms.DevEx.frmProxy

        If Me._LizDataBase Is Nothing Then Exit Sub

        iFRM = New NORNERIO.Standard.Components.Forms.DevEx.frmProxy
        iFRM.Proxy = Me._LizDataBase.Proxy

        ' Applied only when the dialog is ended with OK.
        If iFRM.ShowDialog() = DialogResult.OK Then Me._LizDataBase.SetProxyProperties(iFRM.Proxy())

        iFRM.Dispose()

        Me.txtDataBaseStatus.TabStop = False
    End Sub
#End Region

#Region "Message() handling routines"
    ''' <summary>
    ''' Forwards each ShowLicenseMessage event of the license object into the status box.
    ''' </summary>
    Private Sub _LizDataBase_ShowMessage(ByVal Message As String) Handles _LizDataBase.ShowLicenseMessage
        Me.AddMessage(Message)
    End Sub

    ''' <summary>
    ''' Appends a message to the status box. When the box already holds text, a newline, a line of
    ''' underscores and a blank line separate the entries. Example: an empty box plus "A" gives "A";
    ''' adding "B" then gives "A", the separator, an empty line and "B". The text keeps growing
    ''' until CheckDataBaseStatus clears it.
    ''' </summary>
    Private Sub AddMessage(ByVal sMessage As String)
        Dim sbSql As New System.Text.StringBuilder

        sbSql.Append(Me.txtDataBaseStatus.Text)

        If sbSql.ToString() <> "" Then
            sbSql.Append(vbNewLine)
            sbSql.Append("_______________________________________________________________________________________________________________________________________________________")
            sbSql.Append(vbNewLine)
            sbSql.Append(vbNewLine)
        End If

        sbSql.Append(sMessage)

        Me.txtDataBaseStatus.Text = sbSql.ToString()
        ' Each new message also takes the box out of the tab order.
        Me.txtDataBaseStatus.TabStop = False
    End Sub
#End Region

End Class
