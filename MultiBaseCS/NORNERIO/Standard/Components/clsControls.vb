Namespace NORNERIO.Standard.Components
    ''' <summary>Builds the entries of context menus.</summary>
    Public Class clsControls
        ''' <summary>Adds an entry; its Name finds it in the menu's Items, its Tag is the command.</summary>
        Public Function AddToolStripMenuItem(Menu As ContextMenuStrip, Name As String, Text As String, Tag As Object, Optional Image As Image = Nothing,
                                             Optional ToolTipText As String = "", Optional DisplayStyle As ToolStripItemDisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                                             Optional Click As EventHandler = Nothing, Optional ShortcutKeys As Keys = Keys.None) As ToolStripMenuItem
            ' The item is built from its text and image, and Name, Tag, tooltip, display style and
            ' shortcut keys are all set in the one initializer.
            Dim item As New ToolStripMenuItem(Text, Image) With {.Name = Name, .Tag = Tag, .ToolTipText = ToolTipText, .DisplayStyle = DisplayStyle,
                                                                 .ShortcutKeys = ShortcutKeys}
            ' Click is optional; where it is Nothing, no handler is attached here and the item is
            ' only added.
            If Click IsNot Nothing Then AddHandler item.Click, Click
            ' Items are appended, so entries appear in the order of the calls.
            Menu.Items.Add(item)
            Return item
        End Function

        ''' <summary>
        ''' Name defaults to "", so separators added without a name all share that Name and cannot
        ''' be told apart by it.
        ''' </summary>
        Public Function AddToolStripSeparator(Menu As ContextMenuStrip, Optional Name As String = "", Optional Tag As Object = Nothing) As ToolStripSeparator
            Dim item As New ToolStripSeparator With {.Name = Name, .Tag = Tag}
            Menu.Items.Add(item)
            Return item
        End Function
    End Class
End Namespace
