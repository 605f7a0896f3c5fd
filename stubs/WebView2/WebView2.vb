' Stand-in for Microsoft WebView2 (the Edge browser control), whose package needs the Edge runtime and does
' not paint under Mono: it keeps Source, raises the navigation events, shows the address and, for a
' local file, its text.
Namespace Microsoft.Web.WebView2.Core
    Public Class CoreWebView2Settings
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property AreDevToolsEnabled As Boolean = True
    End Class

    Public Class CoreWebView2
        Public Property StatusBarText As String = ""
        Public ReadOnly Property Settings As New CoreWebView2Settings
        Public Event StatusBarTextChanged As EventHandler(Of Object)
        Friend Sub SetStatusBarText(text As String)
            StatusBarText = text
            RaiseEvent StatusBarTextChanged(Me, Nothing)
        End Sub
    End Class

    Public Class CoreWebView2InitializationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean = True
    End Class

    Public Class CoreWebView2NavigationStartingEventArgs
        Inherits EventArgs
        Public ReadOnly Property Uri As String
        Public Property Cancel As Boolean
        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean
        Friend Sub New(isSuccess As Boolean)
            Me.IsSuccess = isSuccess
        End Sub
    End Class

    Public Class CoreWebView2WebMessageReceivedEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace Microsoft.Web.WebView2.WinForms
    Public Class CoreWebView2CreationProperties
        Public Property UserDataFolder As String
    End Class

    Public Class WebView2
        Inherits Control
        Private ReadOnly _Address As New Label With {.Dock = DockStyle.Top, .Height = 22, .Name = "Address"}
        Private ReadOnly _Page As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Name = "Page"}
        Private _Source As Uri
        Private ReadOnly _Back As New Stack(Of Uri)
        Private ReadOnly _Forward As New Stack(Of Uri)

        Public Property CreationProperties As CoreWebView2CreationProperties
        Public ReadOnly Property CoreWebView2 As Core.CoreWebView2
        Public Event CoreWebView2InitializationCompleted As EventHandler(Of Core.CoreWebView2InitializationCompletedEventArgs)
        Public Event NavigationStarting As EventHandler(Of Core.CoreWebView2NavigationStartingEventArgs)
        Public Event NavigationCompleted As EventHandler(Of Core.CoreWebView2NavigationCompletedEventArgs)
        ''' <summary>
        ''' Nothing in this stub raises WebMessageReceived, so no page message ever reaches its
        ''' handlers.
        ''' </summary>
        Public Event WebMessageReceived As EventHandler(Of Core.CoreWebView2WebMessageReceivedEventArgs)

        Public Sub New()
            Controls.Add(_Page)
            Controls.Add(_Address)
        End Sub

        ''' <summary>Setting it navigates: the first time it also creates CoreWebView2; the page left goes to the back history.</summary>
        Public Property Source As Uri
            Get
                Return _Source
            End Get
            Set(value As Uri)
                Dim previous As Uri = _Source
                If Navigate(value) AndAlso previous IsNot Nothing Then
                    _Back.Push(previous)
                    _Forward.Clear()
                End If
            End Set
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return _Back.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanGoForward As Boolean
            Get
                Return _Forward.Count > 0
            End Get
        End Property

        Public Sub GoBack()
            If Not CanGoBack Then Exit Sub
            Dim current As Uri = _Source
            If Navigate(_Back.Peek()) Then
                _Back.Pop()
                _Forward.Push(current)
            End If
        End Sub

        Public Sub GoForward()
            If Not CanGoForward Then Exit Sub
            Dim current As Uri = _Source
            If Navigate(_Forward.Peek()) Then
                _Forward.Pop()
                _Back.Push(current)
            End If
        End Sub

        Public Sub Reload()
            If _Source IsNot Nothing Then Navigate(_Source)
        End Sub

        ''' <summary>Shows the address; False where the navigation was cancelled.</summary>
        Private Function Navigate(value As Uri) As Boolean
            ' This stub makes CoreWebView2 and raises the initialization event synchronously,
            ' inside the first navigation, whereas WebView2 initializes asynchronously.
            If _CoreWebView2 Is Nothing Then
                _CoreWebView2 = New Core.CoreWebView2
                RaiseEvent CoreWebView2InitializationCompleted(Me, New Core.CoreWebView2InitializationCompletedEventArgs)
            End If
            Dim starting As New Core.CoreWebView2NavigationStartingEventArgs(value.AbsoluteUri)
            RaiseEvent NavigationStarting(Me, starting)
            If starting.Cancel Then Return False
            _Source = value
            _Address.Text = value.AbsoluteUri
            Dim ok As Boolean = True
            ' Only a local file yields content, shown as its raw text. Any other address leaves
            ' the page empty yet still completes with success, unlike WebView2, which loads and
            ' renders the page.
            If value.IsFile Then
                ok = IO.File.Exists(value.LocalPath)
                _Page.Text = If(ok, IO.File.ReadAllText(value.LocalPath), "Datei nicht gefunden: " & value.LocalPath)
            Else
                _Page.Text = ""
            End If
            _CoreWebView2.SetStatusBarText("")
            RaiseEvent NavigationCompleted(Me, New Core.CoreWebView2NavigationCompletedEventArgs(ok))
            Return True
        End Function
    End Class
End Namespace
