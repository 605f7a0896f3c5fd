' Stand-in for the Krypton Toolkit (ComponentFactory.Krypton), which is not to be had here: the types the
' main window's Krypton-era declarations name, as their plain WinForms twins.
Namespace ComponentFactory.Krypton.Toolkit
    Public Class KryptonForm
        Inherits Form
    End Class

    Public Class KryptonPanel
        Inherits Panel
    End Class

    Public Class KryptonHeader
        Inherits Label
    End Class

    Public Class KryptonSplitContainer
        Inherits SplitContainer
    End Class

    Public Class KryptonButton
        Inherits Button
    End Class

    Public Class KryptonDropButton
        Inherits Button
    End Class

    Public Class ButtonSpecAny
        Inherits ComponentModel.Component
    End Class
End Namespace

Namespace ComponentFactory.Krypton.Ribbon
    Public Class KryptonRibbonTab
        Inherits ComponentModel.Component
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
    End Class

    Public Class KryptonRibbonGroupComboBox
        Inherits ComponentModel.Component
        Public ReadOnly Property Items As New List(Of Object)
        Public Property Text As String = ""
        Public Property SelectedItem As Object
    End Class
End Namespace
