Imports Microsoft.Samples

Namespace NORNERIO.Standard.Components
    ''' <summary>The program's general functions; as a module they are called with or without its name.</summary>
    Public Module clsGlobalFunctions
        Public Const gcStringEmpty As String = ""

        ''' <summary>The button a task dialog was closed with.</summary>
        Public Enum AKTaskDialogCommonButtons
            i_IDOK = 1
            i_IDCANCEL = 2
            i_IDRETRY = 4
            i_IDYES = 6
            i_IDNO = 7
            i_IDCLOSE = 8
        End Enum

        Public Function ShowTaskDialog(Owner As IWin32Window, Title As String, MainInstruction As String, MainIcon As TaskDialogIcon,
                                              Content As String, Buttons As TaskDialogCommonButtons, ExpandedInformation As String,
                                              Width As Integer, Footer As String, FooterIcon As TaskDialogIcon) As AKTaskDialogCommonButtons
            Dim dlg As New TaskDialog With {.WindowTitle = Title, .MainInstruction = MainInstruction, .MainIcon = MainIcon,
                                            .Content = Content, .CommonButtons = Buttons, .ExpandedInformation = ExpandedInformation,
                                            .Width = Width, .Footer = Footer, .FooterIcon = FooterIcon}
            Return CType(dlg.Show(Owner), AKTaskDialogCommonButtons)
        End Function

        ''' <summary>The value, or Replacement where it is Nothing or DBNull.</summary>
        Public Function NZ(Value As Object, Replacement As Object) As Object
            If Value Is Nothing OrElse Value Is DBNull.Value Then Return Replacement
            Return Value
        End Function

        Public Function GetBundeslandName(Bundesland As BaseClasses.Enums.eBundeslaender) As String
            Return NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(Bundesland)
        End Function

        ''' <summary>A whole number with the thousands separator of the current culture.</summary>
        Public Function FormatTausendertrennzeichen(Value As Long) As String
            Return Value.ToString("#,##0")
        End Function

        ''' <summary>The SQL of the command that failed, where the error carries it; else "".</summary>
        Public Function GetExceptionSQL(exc As Exception) As String
            If exc IsNot Nothing AndAlso exc.Data.Contains("SQL") Then Return CStr(exc.Data("SQL"))
            Return ""
        End Function

        ''' <summary>True where the text holds no GUID: empty, blank or all zeros.</summary>
        Public Function GUID_Empty(Value As String) As Boolean
            Dim g As Guid
            Return Not Guid.TryParse(If(Value, "").Trim(), g) OrElse g = Guid.Empty
        End Function

        ''' <summary>A GUID as an SQL literal for the database system, in quotes where WithQuotes is set.</summary>
        <Runtime.CompilerServices.Extension>
        Public Function FormatGUID(Value As String, DBMS As BaseClasses.Enums.eDBMS, Delimiter As String, WithQuotes As Boolean) As String
            Dim g As String = Guid.Parse(Value.Trim()).ToString()
            If DBMS = BaseClasses.Enums.eDBMS.Access Then g = "{" & g & "}"
            Return If(WithQuotes, "'" & g & "'", g)
        End Function

        ''' <summary>The same for the database system of the connection (an OLE DB connection is an Access file).</summary>
        <Runtime.CompilerServices.Extension>
        Public Function FormatGUID(Value As String, Connection As Data.Common.DbConnection, Delimiter As String, WithQuotes As Boolean) As String
            Return FormatGUID(Value, If(TypeOf Connection Is OleDb.OleDbConnection, BaseClasses.Enums.eDBMS.Access, BaseClasses.Enums.eDBMS.PostgreSQL), Delimiter, WithQuotes)
        End Function

        ''' <summary>A GUID in its standard form, lower case without braces; other text as it is.</summary>
        <Runtime.CompilerServices.Extension>
        Public Function FormatGUID_Std(Value As String) As String
            Dim g As Guid
            Return If(Guid.TryParse(If(Value, "").Trim(), g), g.ToString(), Value)
        End Function

        ''' <summary>Writes an element holding the value as text.</summary>
        Public Sub WriteXMLElement(Writer As Xml.XmlWriter, Name As String, Value As Object, Optional NamespaceURI As String = "")
            Writer.WriteElementString(Name, NamespaceURI, If(Value Is Nothing, "", Value.ToString()))
        End Sub

        Public Function IsGUID(Value As String) As Boolean
            Dim g As Guid
            Return Value IsNot Nothing AndAlso Guid.TryParse(Value.Trim(), g)
        End Function

        ''' <summary>True where the value reads as a number.</summary>
        Public Function IsNumber(Value As Object) As Boolean
            Dim d As Double
            Return Value IsNot Nothing AndAlso Double.TryParse(Value.ToString(), d)
        End Function

        ''' <summary>The first Length characters of a text (the text before a position found with IndexOf).</summary>
        Public Function Substring(Value As String, Length As Integer) As String
            Return Value.Substring(0, Length)
        End Function

        ''' <summary>The SHA-1 hash of a text as hex digits; Codepage 0 takes UTF-8.</summary>
        Public Function SHA1StringHash(Value As String, UpperCase As Boolean, Optional Codepage As Integer = 0) As String
            Using sha As New Security.Cryptography.SHA1Managed
                Return HexString(sha.ComputeHash(TextEncoding(Codepage).GetBytes(Value)), UpperCase)
            End Using
        End Function

        ''' <summary>The MD5 hash of a text as hex digits.</summary>
        Public Function MD5StringHash(Value As String, UpperCase As Boolean) As String
            Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                Return HexString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(Value)), UpperCase)
            End Using
        End Function

        Private Function TextEncoding(Codepage As Integer) As Text.Encoding
            Return If(Codepage = 0, Text.Encoding.UTF8, Text.Encoding.GetEncoding(Codepage))
        End Function

        Private Function HexString(Bytes As Byte(), UpperCase As Boolean) As String
            Dim hex As String = String.Concat(Bytes.Select(Function(b) b.ToString("x2")))
            Return If(UpperCase, hex.ToUpperInvariant(), hex)
        End Function
    End Module
End Namespace
