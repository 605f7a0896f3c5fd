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

        ''' <summary>The value, or Replacement where it is Nothing or DBNull.</summary>
        Public Shared Function NZ(Value As Object, Replacement As String) As String
            If Value Is Nothing OrElse Value Is DBNull.Value Then Return Replacement
            Return Value.ToString()
        End Function

        Public Shared Function GetBundeslandName(Bundesland As BaseClasses.Enums.eBundeslaender) As String
            Return NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(Bundesland)
        End Function

        ''' <summary>A whole number with the thousands separator of the current culture.</summary>
        Public Shared Function FormatTausendertrennzeichen(Value As Long) As String
            Return Value.ToString("#,##0")
        End Function

        ''' <summary>The SQL of the command that failed, where the error carries it; else "".</summary>
        Public Shared Function GetExceptionSQL(exc As Exception) As String
            If exc IsNot Nothing AndAlso exc.Data.Contains("SQL") Then Return CStr(exc.Data("SQL"))
            Return ""
        End Function

        Public Shared Function IsGUID(Value As String) As Boolean
            Dim g As Guid
            Return Value IsNot Nothing AndAlso Guid.TryParse(Value.Trim(), g)
        End Function

        ''' <summary>True where the value reads as a number.</summary>
        Public Shared Function IsNumber(Value As Object) As Boolean
            Dim d As Double
            Return Value IsNot Nothing AndAlso Double.TryParse(Value.ToString(), d)
        End Function
    End Class
End Namespace
