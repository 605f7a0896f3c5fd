Namespace NORNERIO.Standard.Components.Forms
    ''' <summary>Asks the user for one text; AllowedChars limits the characters that can be typed.</summary>
    Public Class frmInputExt
        Inherits Form

        Private ReadOnly lblHeader As New Label With {.Dock = DockStyle.Top, .Height = 24, .Name = "lblHeader"}
        Private ReadOnly txtValue As New TextBox With {.Dock = DockStyle.Top, .Name = "txtValue"}

        ''' <summary>
        ''' Empty means any character can be typed; otherwise only the listed characters can.
        ''' </summary>
        Public Property AllowedChars As String = ""
        Public Property IsShowCaption As Boolean = True

        Public Sub New(Caption As String, Prompt As String, DefaultValue As String)
            Text = Caption
            lblHeader.Text = Prompt
            txtValue.Text = DefaultValue
            ' Docking from the back of the z-order puts the header label on top and the text box
            ' below it.
            Controls.AddRange({txtValue, lblHeader})
            AddOKCancel(Me)
            AddHandler txtValue.KeyPress, AddressOf txtValue_KeyPress
        End Sub

        Private Sub txtValue_KeyPress(sender As Object, e As KeyPressEventArgs)
            ' Control characters such as Backspace and Ctrl+V always pass, so pasted text is not
            ' checked.
            If AllowedChars = "" OrElse Char.IsControl(e.KeyChar) Then Exit Sub
            ' The typed character is upper-cased before the look-up, so AllowedChars must hold
            ' letters in upper case; with "ABC", typing b gives B and d is dropped.
            If AllowedChars.IndexOf(Char.ToUpper(e.KeyChar)) < 0 Then
                e.Handled = True
            Else
                e.KeyChar = Char.ToUpper(e.KeyChar)
            End If
        End Sub

        Public Property HeaderText As String
            Get
                Return lblHeader.Text
            End Get
            Set(value As String)
                lblHeader.Text = value
            End Set
        End Property

        Public Property IsShowHeader As Boolean
            Get
                Return lblHeader.Visible
            End Get
            Set(value As Boolean)
                lblHeader.Visible = value
            End Set
        End Property

        Public Property IsMultiLine As Boolean
            Get
                Return txtValue.Multiline
            End Get
            Set(value As Boolean)
                txtValue.Multiline = value
                ' A multi-line box fills the space left below the header instead of keeping one
                ' line's height.
                txtValue.Dock = If(value, DockStyle.Fill, DockStyle.Top)
            End Set
        End Property

        Public Property Value As String
            Get
                Return txtValue.Text
            End Get
            Set(value As String)
                txtValue.Text = value
            End Set
        End Property
    End Class
End Namespace
