' Stand-in for the Windows API Code Pack (Windows shell and taskbar), which is not to be had here:
' ExplorerBrowser lists the files of the folder it is sent to; TaskbarManager keeps the state it is given.
Namespace Microsoft.WindowsAPICodePack.Shell
    Public Class ShellObject
        Public ReadOnly Property Path As String
        Public Sub New(path As String)
            Me.Path = path
        End Sub
    End Class

    Public Interface IKnownFolder
        ReadOnly Property Path As String
    End Interface

    Public Class FileSystemKnownFolder
        Inherits ShellObject
        Implements IKnownFolder
        Public Sub New(path As String)
            MyBase.New(path)
        End Sub
        Private ReadOnly Property FolderPath As String Implements IKnownFolder.Path
            Get
                Return Path
            End Get
        End Property
    End Class

    Public Class KnownFolders
        ''' <summary>The user's own folder.</summary>
        Public Shared ReadOnly Property UsersFiles As IKnownFolder
            Get
                Return New FileSystemKnownFolder(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))
            End Get
        End Property
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Controls
    Public Enum PaneVisibilityState
        DoNotCare = 0
        Hide = 1
        Show = 2
    End Enum

    Public Class ExplorerBrowserPaneVisibility
        Public Property Navigation As PaneVisibilityState
    End Class

    Public Class ExplorerBrowserNavigationOptions
        Public ReadOnly Property PaneVisibility As New ExplorerBrowserPaneVisibility
    End Class

    Public Class ExplorerBrowserContentOptions
        Public Property NoSubfolders As Boolean
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Controls.WindowsForms
    ''' <summary>The files and folders of the folder it was sent to, as a list.</summary>
    Public Class ExplorerBrowser
        Inherits UserControl
        Private ReadOnly _List As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .Name = "Files"}
        Private _Folder As Shell.ShellObject
        ''' <summary>
        ''' This stub keeps the navigation pane setting but never applies it, whereas the Code
        ''' Pack's browser shows or hides that pane accordingly.
        ''' </summary>
        Public ReadOnly Property NavigationOptions As New ExplorerBrowserNavigationOptions
        Public ReadOnly Property ContentOptions As New ExplorerBrowserContentOptions

        Public Sub New()
            _List.Columns.Add("Name", 300)
            _List.Columns.Add("Geändert am", 150)
            Controls.Add(_List)
        End Sub

        Public Sub Navigate(folder As Shell.ShellObject)
            _Folder = folder
            Refresh()
        End Sub

        Public Overrides Sub Refresh()
            _List.Items.Clear()
            If _Folder IsNot Nothing AndAlso IO.Directory.Exists(_Folder.Path) Then
                Dim entries As IEnumerable(Of IO.FileSystemInfo) = New IO.DirectoryInfo(_Folder.Path).GetFileSystemInfos()
                If ContentOptions.NoSubfolders Then entries = entries.Where(Function(f) TypeOf f Is IO.FileInfo)
                For Each f In entries.OrderBy(Function(x) x.Name)
                    _List.Items.Add(New ListViewItem({f.Name, f.LastWriteTime.ToString("g")}))
                Next
            End If
            MyBase.Refresh()
        End Sub
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Taskbar
    Public Enum TaskbarProgressBarState
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

    Public Class TaskbarManager
        Public Shared ReadOnly Property Instance As New TaskbarManager
        ''' <summary>
        ''' The state and window handle are ignored in this stub and no taskbar button changes,
        ''' whereas the Code Pack sets the progress indicator on that window's taskbar button.
        ''' </summary>
        Public Sub SetProgressState(state As TaskbarProgressBarState, windowHandle As IntPtr)
        End Sub
    End Class
End Namespace
