Imports System.Data.Common
Imports Microsoft.Samples
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.RessourcenFiles

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>
    ''' The running program: its version, settings file, database, user, options, system helpers and shared
    ''' objects, its busy state and its logs. The MultiBaseCS database is the one the INI file names under
    ''' Default_ConnectionString.
    ''' </summary>
    Public Class clsApplication
        ''' <summary>Work that other parts of the program still have to do when they are shown next.</summary>
        Public Enum eRefreshItems
            LoadBundeslandObjects = 1
            Import_Refresh = 2
        End Enum

        Private ReadOnly _BusyItems As New List(Of String)
        Private ReadOnly _RefreshItems As New List(Of eRefreshItems)

        Public Event DataBaseUpdated()
        Public Event DataMaintenanceDone()
        Public Event ImportStarted()
        Public Event ImportDone()
        Public Event ShowLicenseMessage(Message As String)
        Public ReadOnly Property Version As New clsVersion
        Public ReadOnly Property System As New clsSystem
        Public ReadOnly Property NetObjects As New clsNetObjects
        Public ReadOnly Property Database As New clsDatabase
        Public ReadOnly Property User As New clsUser
        Public ReadOnly Property UserRights As New clsUserRights
        Public ReadOnly Property Optionen As New clsOptionen
        ''' <summary>Forms that are made once and used again.</summary>
        Public ReadOnly Property Objects As New clsApplication_Objects
        ''' <summary>Application and text logs of this run, newest last.</summary>
        Public Property AppWindowExtraText As String = "MultiBaseCS"
        Public Property SumIDVersion As Integer
        Public Property Session_ExclusiveUserName As String = ""
        Public Property TestLauf As Boolean
        ''' <summary>Master data picked for the next export, by kind.</summary>
        Public Property GUID_Beobachter_Export As New List(Of String)
        Public Property GUID_Atlas_Export As New List(Of String)
        Public Property GUID_Orte_Export As New List(Of String)
        Public Property GUID_Herkunft_Export As New List(Of String)
        Public Property GUID_Sammlung_Export As New List(Of String)
        Public Property GUID_Regionen_Export As New List(Of String)
        Public Property GUID_Literatur_Export As New List(Of String)

        ''' <summary>Connects to the MultiBaseCS database of the INI file, where it names one.</summary>
        Public Sub New()
            Dim ConnectionString As String = Version.INIFileData.Default_ConnectionString
            If ConnectionString = "" Then Exit Sub
            Try
                Connect(ConnectionString)
            Catch ex As Exception
                AddErrorLog(ex.Message, "NORNERIO.MultiBaseCS.BaseClasses.clsApplication", "New", "", "", "", 0, False)
            End Try
        End Sub

        ''' <summary>Connects the program to a MultiBaseCS database: the database helpers work on it and the user is read from it.</summary>
        Public Sub Connect(ConnectionString As String)
            Database.Connect(ConnectionString)
            NetObjects.Access.Connection = Database.OLEDBConnection
            User.Load(Database)
            RaiseEvent DataBaseUpdated()
        End Sub

        ''' <summary>
        ''' Reads the licence of the program from the licence database the settings file names: the
        ''' licence status becomes Version.LicenseInfo; without a valid licence, or where the licence
        ''' database cannot be read, ShowLicenseMessage gives the reason.
        ''' </summary>
        Public Sub ReadLicense()
            Dim ConnectionString As String = Version.INIFileData.Default_ConnectionString_License
            Dim Message As String
            If ConnectionString = "" Then
                Message = "Es ist keine Lizenzdatenbank eingerichtet (Default_ConnectionString_License in der INI-Datei)."
            Else
                Dim License As New clsDataBaseLicense(Version.AppTitle, 400)
                AddHandler License.ShowLicenseMessage, Sub(Text) Message = Text
                Message = ""
                License.SetConnectionFromConnectionString(ConnectionString, False)
                If License.Connection Is Nothing Then
                    Message = "Die Lizenzdatenbank ist nicht erreichbar. " & Message
                ElseIf Not License.CheckDataBaseStructure(False) Then
                    Message = "Die Lizenzdatenbank enthält keine Lizenztabelle."
                Else
                    Try
                        Version.LicenseInfo = License.License_Status()
                        Message = If(License.ValidLicenses > 0, "", Version.LicenseInfo)
                    Catch ex As DbException
                        Message = "Die Lizenzen können nicht gelesen werden: " & ex.Message
                    End Try
                End If
                License.Connection?.Dispose()
            End If
            If Message = "" Then Exit Sub
            If Not Message.StartsWith("Lizenzstatus") Then Version.LicenseInfo = "Lizenzstatus: keine gültige Lizenz. " & Message
            RaiseEvent ShowLicenseMessage(Message)
        End Sub

        ''' <summary>Tells the windows that an import starts (they leave the input modules), that it is done, and that the data maintenance is done.</summary>
        Public Sub OnImportStarted()
            RaiseEvent ImportStarted()
        End Sub

        Public Sub OnImportDone()
            RaiseEvent ImportDone()
        End Sub

        Public Sub OnDataMaintenanceDone()
            RaiseEvent DataMaintenanceDone()
        End Sub

        ''' <summary>The background timer: it runs the open jobs of the worker queue while the main window is open.</summary>
        Private WithEvents _Timer_Background As Timer

        ''' <summary>Starts the background timer, which looks for open jobs every 10 seconds.</summary>
        Public Sub InitTimers()
            If _Timer_Background Is Nothing Then _Timer_Background = New Timer With {.Interval = 10000}
            _Timer_Background.Start()
        End Sub

        Private Sub _Timer_Background_Tick(sender As Object, e As EventArgs) Handles _Timer_Background.Tick
            If System.MainWindow Is Nothing OrElse System.MainWindow.IsDisposed Then
                _Timer_Background.Stop()
                Exit Sub
            End If
            If Database.OLEDBConnection Is Nothing OrElse Database.OLEDBConnection.State <> ConnectionState.Open OrElse IsBusy Then Exit Sub
            _Timer_Background.Stop()
            Try
                clsWorkerItem.RunPending(Me)
                If Not System.MainWindow.IsDisposed Then _Timer_Background.Start()
            Catch ex As Exception
                ' The queue is not run again until the next start (e.g. a database of an earlier build without tblWorkerItems).
                AddErrorLog(ex.Message, "clsApplication", "RunPending", "", "", "", 0, True)
            End Try
        End Sub

        Public ReadOnly Property IsBusy As Boolean
            Get
                Return _BusyItems.Count > 0
            End Get
        End Property

        ''' <summary>What the program is busy with, one item per line.</summary>
        Public ReadOnly Property BusyItems As String
            Get
                Return String.Join(vbNewLine, _BusyItems)
            End Get
        End Property

        Public Sub BusyStart(Item As String)
            _BusyItems.Add(Item)
        End Sub

        Public Sub BusyEnd(Item As String)
            _BusyItems.Remove(Item)
        End Sub

        Public Function ContainsRefreshItem(Item As eRefreshItems) As Boolean
            Return _RefreshItems.Contains(Item)
        End Function

        Public Sub RemoveRefreshItem(Item As eRefreshItems)
            _RefreshItems.Remove(Item)
        End Sub

        ''' <summary>Trace and text notes of the program; nothing in this program reads them, so they are not kept.</summary>
        Public Sub AddApplicationLog(Source As String, Method As String, Message As String, Optional Position As String = "")
        End Sub

        Public Sub AddTextLog(Source As String, Message As String, Details As String)
        End Sub

        ''' <summary>
        ''' Records an error: in the system errors of this run (status bar) and, while the database is
        ''' connected, in its table tblFehlerprotokoll.
        ''' </summary>
        Public Sub AddErrorLog(Message As String, ClassName As String, MethodName As String, Cause As String, CallStack As String,
                               DebugInfo As String, ErrorNumber As Integer, IsSilent As Boolean)
            System.AddSystemError(Message & If(Cause <> "", " (" & Cause.Replace(vbNewLine, "; ") & ")", ""))
            If Database.OLEDBConnection Is Nothing Then Exit Sub
            Try
                Database.Execute("INSERT INTO tblFehlerprotokoll (Meldung, Klasse, Methode, Ursache, Aufrufliste, Info, Benutzer) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                 {Message, ClassName, MethodName, Cause, CallStack, DebugInfo, User.Login}.Select(Function(v) CObj(If(v, ""))).ToArray())
            Catch ex As DbException
                System.AddSystemError(ex.Message)
            End Try
        End Sub

        ''' <summary>Notes that can be switched off with "Diese Meldung nicht mehr anzeigen".</summary>
        Public Enum eMsgBoxCheckBox
            <ComponentModel.Description("Das Bundesland wurde geändert. Es steht in der Statusleiste und gilt für das FFH-Monitoring.")> Info = 1
            <ComponentModel.Description("Die Übersichtskarte wird im eigenen Dateiformat exportiert.")> OverView_ExportNativeFileFormat = 2
        End Enum

        ''' <summary>Shows the note (with Message after it) unless the user switched it off; the choice is kept in the registry.</summary>
        Public Sub MsgBoxCheckBox(Note As eMsgBoxCheckBox, Message As String)
            If NetObjects.Registry.Get34uFormSetting(Version.AppTitle, "MsgBoxCheckBox", Note.ToString(), "") = "1" Then Exit Sub
            Using frm As New Form With {.Text = Version.AppTitle, .Width = 420, .Height = 180, .StartPosition = FormStartPosition.CenterParent}
                Dim chk As New CheckBox With {.Text = "Diese Meldung nicht mehr anzeigen", .Dock = DockStyle.Top, .Name = "chkNichtMehrAnzeigen"}
                frm.Controls.AddRange({chk, New Label With {.Text = (clsEnums.GetEnumDescription(Note) & " " & Message).Trim(), .Dock = DockStyle.Top, .Height = 60}})
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.Add(ok)
                frm.AcceptButton = ok
                frm.ShowDialog(System.MainWindow)
                If chk.Checked Then NetObjects.Registry.Save34uAppSetting(Version.AppTitle, "Forms\MsgBoxCheckBox", Note.ToString(), "1")
            End Using
        End Sub

        Public Sub ShowMsgBox_Info(Message As String)
            MessageBox.Show(System.MainWindow, Message, Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Asks for a file to write; the folder of the last choice is kept under the form's name and Key.
        ''' Returns the file, or "" where the user cancels.
        ''' </summary>
        Public Function ShowSaveFileDialog(Title As String, FormName As String, Key As String, Filter As String, FilterIndex As Integer,
                                           DefaultExt As String, FileName As String) As String
            Using dlg As New SaveFileDialog With {.Title = Title, .Filter = Filter, .FilterIndex = FilterIndex, .DefaultExt = DefaultExt, .FileName = FileName,
                                                  .InitialDirectory = NetObjects.Registry.Get34uFormSetting(Version.AppTitle, FormName, Key, "")}
                If dlg.ShowDialog(System.MainWindow) <> DialogResult.OK Then Return ""
                NetObjects.Registry.Save34uFormSetting(Version.AppTitle, FormName, Key, IO.Path.GetDirectoryName(dlg.FileName))
                Return dlg.FileName
            End Using
        End Function

        Public Sub ShowMsgBox_Error(Message As String)
            MessageBox.Show(System.MainWindow, Message, Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        Public Function ShowTaskDialog(Owner As IWin32Window, Title As String, MainInstruction As String, MainIcon As TaskDialogIcon,
                                       Content As String, Buttons As TaskDialogCommonButtons, ExpandedInformation As String,
                                       Width As Integer, Footer As String, FooterIcon As TaskDialogIcon) As Integer
            Return Standard.Components.clsGlobalFunctions.ShowTaskDialog(Owner, Title, MainInstruction, MainIcon, Content, Buttons, ExpandedInformation, Width, Footer, FooterIcon)
        End Function

        ''' <summary>The WebTile maps keep no context menus in this program.</summary>
        Public Sub UpdateWebTileMapsContextMenus()
        End Sub
    End Class

    Public Class clsApplication_Objects
        Public Enum eObjects
            frmSearchArt = 1
        End Enum
        Private ReadOnly _Objects As New Dictionary(Of eObjects, Object)
        Public Function Exists(Item As eObjects) As Boolean
            Return _Objects.ContainsKey(Item)
        End Function
        Public Sub AddObject(Item As eObjects, Value As Object)
            _Objects(Item) = Value
        End Sub
        Public Function GetObject(Item As eObjects) As Object
            Return _Objects(Item)
        End Function
    End Class

    Public Class clsNetObjects
        Public ReadOnly Property Registry As New clsRegistry
        Public ReadOnly Property Access As New clsAccess
        Public ReadOnly Property RessourcenFiles As New clsRessourcen
        Public ReadOnly Property Functions As New clsFunctions
        Public ReadOnly Property Projection As New NORNERIO.Standard.GIS.clsProjection
        Public ReadOnly Property ComboBoxDatasets As New clsComboBoxDatasets
    End Class

    Public Class clsVersion
        Public Property Version_Major As Integer
        Public Property Version_Minor As Integer
        Public Property Version_Build As Integer
        Public Property AppTitle As String = "MultiBaseCS"
        Public Property AppType As clsEnums.eAppType = clsEnums.eAppType.Multi_Base_CS
        Public Property AppEdition As clsEnums.eAppEdition = clsEnums.eAppEdition.Multi_Base_CS
        Public Property AppPath As String = ""
        ''' <summary>True in a build for the developers (a Debug build).</summary>
        Public Property Entwicklung As Boolean
        Public Property LicenseInfo As String = ""

        Public ReadOnly Property Version As String
            Get
                Return Version_Major & "." & Version_Minor & "." & Version_Build
            End Get
        End Property

        Public ReadOnly Property AppTypeTextWithVersion As String
            Get
                Return AppTitle & " " & Version
            End Get
        End Property

        ''' <summary>The folder of the local database files.</summary>
        Public ReadOnly Property LocalDBPath As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "LocalDB")
            End Get
        End Property

        ''' <summary>The settings file of the user: MultiBaseCS.ini in the ApplicationData folder.</summary>
        Public ReadOnly Property INIFile As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "MultiBaseCS.ini")
            End Get
        End Property

        ''' <summary>The BirdBase letter settings, beside the settings file.</summary>
        Public ReadOnly Property INIFile_BirdBase_Brief_Filename As String
            Get
                Return IO.Path.Combine(IO.Path.GetDirectoryName(INIFile), "BirdBase_Brief.ini")
            End Get
        End Property

        Public ReadOnly Property INIFileData As clsINIFileData
            Get
                Return New clsINIFileData(INIFile)
            End Get
        End Property
    End Class

    ''' <summary>The entries of the settings file, read as key=value lines; sections and ';' comments are skipped.</summary>
    Public Class clsINIFileData
        Private ReadOnly _Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(FileName As String)
            If Not IO.File.Exists(FileName) Then Exit Sub
            For Each line As String In IO.File.ReadAllLines(FileName)
                Dim iPos As Integer = line.IndexOf("="c)
                If line.TrimStart().StartsWith(";") OrElse iPos < 1 Then Continue For
                _Values(line.Substring(0, iPos).Trim()) = line.Substring(iPos + 1).Trim()
            Next
        End Sub

        Public Function GetValue(Key As String) As String
            Dim Value As String = ""
            _Values.TryGetValue(Key, Value)
            Return If(Value, "")
        End Function

        ''' <summary>Connection string of the MultiBaseCS database.</summary>
        Public ReadOnly Property Default_ConnectionString As String
            Get
                Return GetValue("Default_ConnectionString")
            End Get
        End Property

        Public ReadOnly Property Default_ConnectionString_License As String
            Get
                Return GetValue("Default_ConnectionString_License")
            End Get
        End Property

        ''' <summary>Address of the licence server.</summary>
        Public ReadOnly Property LicenseServerURL As String
            Get
                Return GetValue("LicenseServerURL")
            End Get
        End Property
    End Class

    Public Class clsSystem
        Private ReadOnly _SystemErrors As New List(Of String)

        Public Property HelpPathWeb As String = "https://hilfe.example/server/"
        Public Property MainWindow As Form
        Public Property Bundesland As eBundeslaender = eBundeslaender.Deutschland
        ''' <summary>The start page of the browser.</summary>
        Public Property URLBrowserPage As String = "https://blog.naturdaten.example/"

        ''' <summary>The errors of this run, one per line.</summary>
        Public ReadOnly Property SystemErrors As String
            Get
                Return String.Join(vbNewLine, _SystemErrors)
            End Get
        End Property

        Friend Sub AddSystemError(Message As String)
            _SystemErrors.Add(Now.ToString("G") & ": " & Message)
        End Sub

        ''' <summary>The data folder of the browser.</summary>
        Public ReadOnly Property WebView2Folder As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "WebView2")
            End Get
        End Property

        ''' <summary>The address of the online help page of a topic.</summary>
        Public Function GetHelpURL(HelpContext As clsEnums.eHelpContext, Topic As String) As String
            Return HelpPathWeb & "?context=" & CInt(HelpContext) & If(Topic <> "", "&topic=" & Uri.EscapeDataString(Topic), "")
        End Function

        ''' <summary>Opens the online help of a topic in the system's browser.</summary>
        Public Sub ShowHelp(HelpContext As clsEnums.eHelpContext, Topic As String)
            OpenWithSystem(GetHelpURL(HelpContext, Topic))
        End Sub

        ''' <summary>Opens an address or a file with the program the system gives it (xdg-open under Linux).</summary>
        Public Sub OpenWithSystem(Target As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & Target & """")
            Else
                Process.Start(Target)
            End If
        End Sub
    End Class
End Namespace
