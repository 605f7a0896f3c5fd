Imports Microsoft.Samples

Namespace NORNERIO.Standard.Components
    Public Class clsGlobalFunctions
        ''' <summary>The button a task dialog was closed with.</summary>
        Public Enum AKTaskDialogCommonButtons
            i_IDOK = 1
            i_IDCANCEL = 2
            i_IDRETRY = 4
            i_IDYES = 6
            i_IDNO = 7
            i_IDCLOSE = 8
        End Enum

        Public Shared Function ShowTaskDialog(Owner As IWin32Window, Title As String, MainInstruction As String, MainIcon As TaskDialogIcon,
                                              Content As String, Buttons As TaskDialogCommonButtons, ExpandedInformation As String,
                                              Width As Integer, Footer As String, FooterIcon As TaskDialogIcon) As AKTaskDialogCommonButtons
            Dim dlg As New TaskDialog With {.WindowTitle = Title, .MainInstruction = MainInstruction, .MainIcon = MainIcon,
                                            .Content = Content, .CommonButtons = Buttons, .ExpandedInformation = ExpandedInformation,
                                            .Width = Width, .Footer = Footer, .FooterIcon = FooterIcon}
            Return CType(dlg.Show(Owner), AKTaskDialogCommonButtons)
        End Function

        Public Shared Function IsGUID(Value As String) As Boolean
            Dim g As Guid
            Return Value IsNot Nothing AndAlso Guid.TryParse(Value.Trim(), g)
        End Function
    End Class
End Namespace
