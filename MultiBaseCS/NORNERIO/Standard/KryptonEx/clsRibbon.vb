Imports ComponentFactory.Krypton.Ribbon

Namespace NORNERIO.Standard.KryptonEx
    ''' <summary>Builds groups, buttons and custom controls of a Krypton ribbon.</summary>
    Public Class clsRibbon
        Public Function Control_Create_KryptonRibbonGroup(Tag As Object, TextLine1 As String, TextLine2 As String, AllowCollapsed As Boolean,
                                                          Image As Image, Visible As Boolean, DialogBoxLauncher As Boolean) As KryptonRibbonGroup
            ' Both text parts are joined into TextLine1 with a space and then trimmed. An empty
            ' second part therefore leaves no trailing space: "Daten" and "" give "Daten".
            Return New KryptonRibbonGroup With {.Tag = Tag, .TextLine1 = (TextLine1 & " " & TextLine2).Trim, .AllowCollapsed = AllowCollapsed,
                                                .Image = Image, .Visible = Visible, .DialogBoxLauncher = DialogBoxLauncher}
        End Function

        Public Function Control_Create_KryptonRibbonGroupButton(Triple As KryptonRibbonGroupTriple, TextLine1 As String, TextLine2 As String,
                                                                ImageLarge As Image, ImageSmall As Image, Tag As Object, ButtonType As GroupButtonType,
                                                                ToolTipTitle As String, ToolTipBody As String, ShortcutKeys As Keys,
                                                                Visible As Boolean, Enabled As Boolean, Click As EventHandler) As KryptonRibbonGroupButton
            ' Buttons keep the two text lines separate, unlike groups, whose text is merged into
            ' one line.
            Dim button As New KryptonRibbonGroupButton With {.TextLine1 = TextLine1, .TextLine2 = TextLine2, .ImageLarge = ImageLarge,
                .ImageSmall = ImageSmall, .Tag = Tag, .ButtonType = ButtonType, .ToolTipTitle = ToolTipTitle, .ToolTipBody = ToolTipBody,
                .ShortcutKeys = ShortcutKeys, .Visible = Visible, .Enabled = Enabled}
            ' Passing Nothing as the handler creates the button with no click subscription.
            If Click IsNot Nothing Then AddHandler button.Click, Click
            ' With a Nothing triple, the button is created but not placed anywhere, and the caller
            ' must add it itself.
            Triple?.Items.Add(button)
            Return button
        End Function

        Public Function Control_Create_KryptonRibbonGroupCustomControl(Triple As KryptonRibbonGroupTriple, Tag As Object, Control As Control) As KryptonRibbonGroupCustomControl
            Dim item As New KryptonRibbonGroupCustomControl With {.Tag = Tag, .CustomControl = Control}
            ' As with buttons, a Nothing triple leaves the item unplaced.
            Triple?.Items.Add(item)
            Return item
        End Function

        ''' <summary>The first button of the ribbon's tabs whose Tag is the command, else Nothing.</summary>
        Public Function GetRibbonGroupButtonFromTag(Ribbon As KryptonRibbon, Tag As Object) As KryptonRibbonGroupButton
            If Ribbon Is Nothing Then Return Nothing
            For Each ribbonTab In Ribbon.RibbonTabs
                For Each group In ribbonTab.Groups
                    For Each triple In group.Items.OfType(Of KryptonRibbonGroupTriple)()
                        For Each button In triple.Items.OfType(Of KryptonRibbonGroupButton)()
                            ' Both tags go through CInt, so they must be convertible to Integer,
                            ' and a Tag argument of Nothing becomes 0. Buttons without a Tag are
                            ' skipped. The search covers only buttons directly inside triples, and
                            ' the first match in tab, group and triple order is returned.
                            If button.Tag IsNot Nothing AndAlso CInt(button.Tag) = CInt(Tag) Then Return button
                        Next
                    Next
                Next
            Next
            Return Nothing
        End Function
    End Class
End Namespace
