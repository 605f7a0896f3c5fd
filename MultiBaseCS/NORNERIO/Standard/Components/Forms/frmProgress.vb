Namespace NORNERIO.Standard.Components.Forms
    ''' <summary>A progress window: the progress control (info text and bars), an optional log list and a cancel button.</summary>
    Public Class frmProgress
        Inherits Form

        Public Enum LogType
            Normal = 0
            Failure = 1
        End Enum

        ''' <summary>
        ''' Shows the info text and bars; Value, MinValue, MaxValue, Increment, IsShowMarquee,
        ''' InfoText and IsWithMaster pass straight through to it.
        ''' </summary>
        Private ReadOnly _Progress As New MultiBaseCS.UserControls.ctlProgress With {.Dock = DockStyle.Top, .Height = 90, .Name = "Progress"}
        ''' <summary>
        ''' Hidden until IsWithLogs turns it on.
        ''' </summary>
        Private ReadOnly _Log As New ListBox With {.Dock = DockStyle.Fill, .Name = "Log", .Visible = False}
        ''' <summary>
        ''' Hidden until AllowCancel turns it on.
        ''' </summary>
        Private ReadOnly _Cancel As New Button With {.Dock = DockStyle.Bottom, .Text = "Abbrechen", .Name = "Cancel", .Visible = False}

        ''' <summary>
        ''' Raised only by the cancel button; the window does not close itself, so the handler
        ''' decides whether to stop the work and call CloseProgress.
        ''' </summary>
        Public Event CancelClicked()

        Public Property IsShowStatusImage As Boolean

        Public Property Title As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Sub New(IsWithMaster As Boolean, Optional Title As String = "")
            _Progress.IsWithMaster = IsWithMaster
            Text = Title
            StartPosition = FormStartPosition.CenterParent
            ' Docking starts from the back of the z-order, so the cancel button docks at the
            ' bottom and the progress control at the top before the Fill-docked log takes the
            ' rest.
            Controls.AddRange({_Log, _Progress, _Cancel})
            AddHandler _Cancel.Click, Sub() RaiseEvent CancelClicked()
        End Sub

        ' The info text and the bars are those of the progress control.
        Public Property Value As Integer
            Get
                Return _Progress.Value
            End Get
            Set(value As Integer)
                _Progress.Value = value
            End Set
        End Property

        Public Property MinValue As Integer
            Get
                Return _Progress.MinValue
            End Get
            Set(value As Integer)
                _Progress.MinValue = value
            End Set
        End Property

        Public Property MaxValue As Integer
            Get
                Return _Progress.MaxValue
            End Get
            Set(value As Integer)
                _Progress.MaxValue = value
            End Set
        End Property

        Public Property Increment As Integer
            Get
                Return _Progress.Increment
            End Get
            Set(value As Integer)
                _Progress.Increment = value
            End Set
        End Property

        Public Property IsShowMarquee As Boolean
            Get
                Return _Progress.IsShowMarquee
            End Get
            Set(value As Boolean)
                _Progress.IsShowMarquee = value
            End Set
        End Property

        Public Property InfoText As String
            Get
                Return _Progress.InfoText
            End Get
            Set(value As String)
                _Progress.InfoText = value
            End Set
        End Property

        Public Property IsWithMaster As Boolean
            Get
                Return _Progress.IsWithMaster
            End Get
            Set(value As Boolean)
                _Progress.IsWithMaster = value
            End Set
        End Property

        ''' <summary>
        ''' Hiding the button also removes the only way CancelClicked is raised.
        ''' </summary>
        Public Property AllowCancel As Boolean
            Get
                Return _Cancel.Visible
            End Get
            Set(value As Boolean)
                _Cancel.Visible = value
            End Set
        End Property

        Public Property IsWithLogs As Boolean
            Get
                Return _Log.Visible
            End Get
            Set(value As Boolean)
                _Log.Visible = value
            End Set
        End Property

        Public Sub AddLogText(Text As String, Type As LogType)
            ' A Failure entry gets the "Fehler: " prefix, so "Datei fehlt" is shown as "Fehler:
            ' Datei fehlt".
            _Log.Items.Add(If(Type = LogType.Failure, "Fehler: ", "") & Text)
            ' Scrolls to the end so the newest entry is in view.
            _Log.TopIndex = _Log.Items.Count - 1
        End Sub

        Public Sub PerformStep()
            ' Adds Increment to Value; for example, Value 10 and Increment 5 give 15.
            _Progress.Value += _Progress.Increment
            ' DoEvents lets the window repaint and handle a click on the cancel button while the
            ' work runs on the UI thread, so a CancelClicked handler can run inside this call.
            Application.DoEvents()
        End Sub

        Public Sub CloseProgress()
            Close()
        End Sub
    End Class
End Namespace
