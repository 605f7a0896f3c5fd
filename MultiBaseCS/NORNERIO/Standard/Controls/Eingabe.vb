Namespace NORNERIO.Standard.Controls
    ''' <summary>A choice list whose entries stand for numbers; Value is the number of the chosen entry as text.</summary>
    Public Class Eingabe
        Inherits UserControl

        Private ReadOnly _Combo As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly _IDs As New List(Of Integer)

        ''' <summary>Set by the program while it fills the box.</summary>
        Public Property IsDisableEvents As Boolean
        Public Event ControlKeyDown(sender As Object, e As KeyEventArgs)
        Public Event ControlMouseDoubleClick(sender As Object, e As MouseEventArgs)
        ''' <summary>Whether the caption and the button beside the box are shown (this box has neither).</summary>
        Public Property IsLabelVisible As Boolean
        Public Property IsButtonVisible As Boolean
        Public Property CharacterCasing As CharacterCasing

        Public Property TextBackColor As Color
            Get
                Return _Combo.BackColor
            End Get
            Set(value As Color)
                _Combo.BackColor = value
            End Set
        End Property

        Public Sub New()
            Controls.Add(_Combo)
            Height = _Combo.Height
            AddHandler _Combo.KeyDown, Sub(sender, e) RaiseEvent ControlKeyDown(Me, e)
            AddHandler _Combo.MouseDoubleClick, Sub(sender, e) RaiseEvent ControlMouseDoubleClick(Me, e)
        End Sub

        Public Sub Clear()
            _Combo.Items.Clear()
            _IDs.Clear()
        End Sub

        Public Sub AddItem(ID As Integer, Text As String, ToolTip As String, Image As Image)
            _IDs.Add(ID)
            _Combo.Items.Add(Text)
        End Sub

        Public Property Value As String
            Get
                Return If(_Combo.SelectedIndex < 0, "", CStr(_IDs(_Combo.SelectedIndex)))
            End Get
            Set(value As String)
                _Combo.SelectedIndex = _IDs.IndexOf(CInt(Val(value)))
            End Set
        End Property
    End Class
End Namespace
