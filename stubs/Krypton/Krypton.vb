Imports System.ComponentModel
' Stand-in for the Krypton Toolkit (ComponentFactory.Krypton), which is not to be had here: the types the
' main window's Krypton-era declarations name, as their plain WinForms twins.
Namespace ComponentFactory.Krypton.Toolkit
    Public Class KryptonPanel
        Inherits Panel
    End Class

    Public Enum PaletteModeManager
        ProfessionalSystem = 0
        Office2010Blue = 1
    End Enum

    ''' <summary>Keeps the look chosen for all Krypton windows.</summary>
    Public Class KryptonManager
        Inherits Component
        ''' <summary>
        ''' The palette mode and the two flags below are only stored in this stub and change no
        ''' control's look, whereas Krypton's manager applies the chosen palette to its Krypton
        ''' controls.
        ''' </summary>
        Public Property GlobalPaletteMode As PaletteModeManager
        Public Property GlobalApplyToolstrips As Boolean
        Public Property GlobalAllowFormChrome As Boolean
    End Class

    ''' <summary>A header line: its heading and description, shown one after the other.</summary>
    Public Class KryptonHeader
        Inherits Label
        Public ReadOnly Property Values As New HeaderValues(Me)
        ''' <summary>
        ''' Specs added to ButtonSpecs are kept in the list but never drawn in this stub, while
        ''' Krypton's header shows them as buttons.
        ''' </summary>
        Public ReadOnly Property ButtonSpecs As New List(Of ButtonSpecAny)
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
            ' Heading and description are joined into the label's single Text, three spaces apart,
            ' and an empty description is left out; Krypton's header draws them as two separate
            ' texts.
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

    Public Class ButtonSpec
        Inherits ComponentModel.Component
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property ToolTipTitle As String = ""
    End Class

    Public Class ButtonSpecAny
        Inherits ButtonSpec
    End Class

    ''' <summary>A combo box with its colours per state.</summary>
    Public Class KryptonComboBox
        Inherits ComboBox
        Public ReadOnly Property StateNormal As New PaletteComboBoxStates
    End Class

    Public Class PaletteComboBoxStates
        Public ReadOnly Property ComboBox As New PaletteComboBoxState
    End Class

    Public Class PaletteComboBoxState
        Public ReadOnly Property Back As New PaletteBack
    End Class

    Public Class PaletteBack
        Public Property Color1 As Color
    End Class
End Namespace

Namespace ComponentFactory.Krypton.Ribbon
    Public Enum GroupItemSize
        Small = 0
        Medium = 1
        Large = 2
    End Enum

    Public Enum GroupButtonType
        Push = 0
        Check = 1
        DropDown = 2
        Split = 3
    End Enum

    ''' <summary>The ribbon: its tabs, each holding groups of items.</summary>
    Public Class KryptonRibbon
        Inherits ComponentModel.Component
        ''' <summary>
        ''' This stub's ribbon is a plain component that draws nothing and only keeps its tabs,
        ''' groups and items in lists, whereas Krypton's ribbon is a control that shows them.
        ''' </summary>
        Public ReadOnly Property RibbonTabs As New List(Of KryptonRibbonTab)
        ''' <summary>The key tips of the keyboard mode have no display here.</summary>
        Public Sub ToggleKeyboardMode()
        End Sub
    End Class

    Public Class KryptonRibbonTab
        Inherits ComponentModel.Component
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
        Public ReadOnly Property Groups As New List(Of KryptonRibbonGroup)
    End Class

    Public Class KryptonRibbonGroup
        Inherits ComponentModel.Component
        Public Property Tag As Object
        Public Property TextLine1 As String = ""
        Public Property Image As Image
        Public Property Visible As Boolean = True
        Public Property AllowCollapsed As Boolean
        Public Property DialogBoxLauncher As Boolean
        Public Property MinimumWidth As Integer
        Public ReadOnly Property Items As New List(Of ComponentModel.Component)
    End Class

    Public Class KryptonRibbonGroupTriple
        Inherits ComponentModel.Component
        Public Property MaximumSize As GroupItemSize = GroupItemSize.Large
        Public Property MinimumSize As GroupItemSize = GroupItemSize.Small
        Public Property Visible As Boolean = True
        Public ReadOnly Property Items As New List(Of Object)
    End Class

    ''' <summary>A ribbon button.</summary>
    Public Class KryptonRibbonGroupButton
        Inherits ComponentModel.Component
        Public Property Tag As Object
        Public Property TextLine1 As String = ""
        Public Property TextLine2 As String = ""
        Public Property ImageLarge As Image
        Public Property ImageSmall As Image
        Public Property ButtonType As GroupButtonType
        Public Property ToolTipTitle As String = ""
        Public Property ToolTipBody As String = ""
        Public Property ShortcutKeys As Keys
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property ContextMenuStrip As ContextMenuStrip
        ''' <summary>
        ''' Nothing in this stub raises Click, so neither a press nor ShortcutKeys reaches the
        ''' handlers; Krypton raises it when the button is pressed.
        ''' </summary>
        Public Event Click As EventHandler
    End Class

    Public Class KryptonRibbonGroupLabel
        Inherits ComponentModel.Component
        Public Property TextLine1 As String = ""
    End Class

    Public Class KryptonRibbonGroupCustomControl
        Inherits ComponentModel.Component
        Public Property Tag As Object
        Public Property CustomControl As Control
    End Class

    ''' <summary>A ribbon combo box; ComboBox is the box itself.</summary>
    Public Class KryptonRibbonGroupComboBox
        Inherits ComboBox
        Public ReadOnly Property ComboBox As New Toolkit.KryptonComboBox
    End Class
End Namespace
