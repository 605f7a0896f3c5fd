Namespace NORNERIO.Standard.Controls.DevEx
    ''' <summary>An entry of a combo box: the text shown and the value it stands for.</summary>
    Public Class ComboBoxItem
        Public ReadOnly Property Text As String
        Public ReadOnly Property Value As String
        Public Sub New(Text As String, Value As String)
            Me.Text = Text
            Me.Value = Value
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
End Namespace
