Namespace NORNERIO.Standard.Components.Forms
    ''' <summary>A progress window: info text, progress bar, optional log list and a cancel button.</summary>
    Public Class frmProgress
        Inherits Form

        Public Enum LogType
            Normal = 0
            Failure = 1
        End Enum

        Private ReadOnly _Info As New Label With {.Dock = DockStyle.Top, .Height = 40, .Name = "InfoText"}
        Private ReadOnly _Bar As New ProgressBar With {.Dock = DockStyle.Top, .Name = "Progress"}
        Private ReadOnly _Log As New ListBox With {.Dock = DockStyle.Fill, .Name = "Log", .Visible = False}
        Private ReadOnly _Cancel As New Button With {.Dock = DockStyle.Bottom, .Text = "Abbrechen", .Name = "Cancel", .Visible = False}

        Public Event CancelClicked()

        Public Property IsWithMaster As Boolean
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
            Me.IsWithMaster = IsWithMaster
            Text = Title
            StartPosition = FormStartPosition.CenterParent
            Controls.AddRange({_Log, _Bar, _Info, _Cancel})
            AddHandler _Cancel.Click, Sub() RaiseEvent CancelClicked()
        End Sub

        Public Property Value As Integer
            Get
                Return _Bar.Value
            End Get
            Set(value As Integer)
                _Bar.Value = Math.Max(_Bar.Minimum, Math.Min(_Bar.Maximum, value))
            End Set
        End Property

        Public Property MinValue As Integer
            Get
                Return _Bar.Minimum
            End Get
            Set(value As Integer)
                _Bar.Minimum = value
            End Set
        End Property

        Public Property MaxValue As Integer
            Get
                Return _Bar.Maximum
            End Get
            Set(value As Integer)
                _Bar.Maximum = value
            End Set
        End Property

        Public Property Increment As Integer
            Get
                Return _Bar.Step
            End Get
            Set(value As Integer)
                _Bar.Step = value
            End Set
        End Property

        Public Property InfoText As String
            Get
                Return _Info.Text
            End Get
            Set(value As String)
                _Info.Text = value
            End Set
        End Property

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

        Public Property IsShowMarquee As Boolean
            Get
                Return _Bar.Style = ProgressBarStyle.Marquee
            End Get
            Set(value As Boolean)
                _Bar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            End Set
        End Property

        Public Sub AddLogText(Text As String, Type As LogType)
            _Log.Items.Add(If(Type = LogType.Failure, "Fehler: ", "") & Text)
            _Log.TopIndex = _Log.Items.Count - 1
        End Sub

        Public Sub PerformStep()
            _Bar.PerformStep()
            Application.DoEvents()
        End Sub

        Public Sub CloseProgress()
            Close()
        End Sub
    End Class
End Namespace
