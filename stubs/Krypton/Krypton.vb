Imports System.ComponentModel
' Stand-in for the Krypton Toolkit (ComponentFactory.Krypton), which is not to be had here: the types the
' main window's Krypton-era declarations name, as their plain WinForms twins.
Namespace ComponentFactory.Krypton.Toolkit
    Public Class KryptonForm
        Inherits Form
    End Class

    Public Class KryptonPanel
        Inherits Panel
    End Class

    ''' <summary>A header line: its heading and description, shown one after the other.</summary>
    Public Enum PaletteModeManager
        ProfessionalSystem = 0
        Office2010Blue = 1
    End Enum

    ''' <summary>Keeps the look chosen for all Krypton windows.</summary>
    Public Class KryptonManager
        Inherits Component
        Public Property GlobalPaletteMode As PaletteModeManager
        Public Property GlobalApplyToolstrips As Boolean
        Public Property GlobalAllowFormChrome As Boolean
    End Class

    Public Class KryptonHeader
        Inherits Label
        Public ReadOnly Property Values As New HeaderValues(Me)
    End Class

    Public Class HeaderValues
        Private ReadOnly _Header As KryptonHeader
        Private _Heading As String = ""
        Private _Description As String = ""
        Friend Sub New(Header As KryptonHeader)
            _Header = Header
        End Sub
        Public Property Heading As String
            Get
                Return _Heading
            End Get
            Set(value As String)
                _Heading = value
                Show()
            End Set
        End Property
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
                Show()
            End Set
        End Property
        Private Sub Show()
            _Header.Text = _Heading & If(_Description = "", "", "   " & _Description)
        End Sub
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
        Inherits ComboBox
    End Class
End Namespace
