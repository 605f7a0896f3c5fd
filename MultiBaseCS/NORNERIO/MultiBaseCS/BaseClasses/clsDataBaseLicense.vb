Imports System.Data.Common
Imports System.Net
Imports Npgsql
Imports NORNERIO.Standard.BaseClasses

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>
    ''' The licence database of a product: its connection (from a connection string, a connection
    ''' file or the registry), its table structure, the licence status and the import of licences
    ''' from the licence server or from a licence file.
    ''' </summary>
    Public Class clsDataBaseLicense
        Private Const cRegistryKey As String = "Software\melrevik GmbH\MultiBaseCS\Lizenzdatenbank"
        Private Const cTable As String = "tblLizenz"
        ''' <summary>The licence issuer's public key, which verifies the signature of a licence. It is not part of these sources, so no licence verifies here.</summary>
        Private Shared ReadOnly IssuerKey As Global.System.Security.Cryptography.AsymmetricAlgorithm = Nothing

        Private ReadOnly _Product As String
        Private ReadOnly _ProductNumber As Integer
        Private ReadOnly _Registry As New clsRegistry
        Private _ConnectionString As String = ""
        Private _Connection As DbConnection
        Private _ConnectionChecked As Boolean
        Private _Proxy As WebProxy

        Public Event ShowLicenseMessage(Message As String)

        Public Sub New(Product As String, ProductNumber As Integer)
            _Product = Product
            _ProductNumber = ProductNumber
            Dim ProxyAddress As String = _Registry.GetSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, cRegistryKey, "Proxy", "")
            If ProxyAddress <> "" Then _Proxy = New WebProxy(ProxyAddress)
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
        End Property

        ''' <summary>The open connection, or Nothing when none is configured or it could not be opened.</summary>
        Public ReadOnly Property Connection As DbConnection
            Get
                Return _Connection
            End Get
        End Property

        ''' <summary>True once the structure check found the licence tables.</summary>
        Public ReadOnly Property ConnectionChecked As Boolean
            Get
                Return _ConnectionChecked
            End Get
        End Property

        Public ReadOnly Property Proxy As WebProxy
            Get
                Return _Proxy
            End Get
        End Property

        ''' <summary>Uses a connection string; with Store a string that connects is kept in the registry for the next start.</summary>
        Public Sub SetConnectionFromConnectionString(ConnectionString As String, Store As Boolean)
            _Connection?.Dispose()
            _Connection = Nothing
            _ConnectionChecked = False
            _ConnectionString = If(ConnectionString, "").Trim()

            If _ConnectionString = "" Then Exit Sub

            Try
                Dim Con As New NpgsqlConnection(_ConnectionString)
                Con.Open()
                _Connection = Con
                If Store Then _Registry.SaveSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, cRegistryKey, "ConnectionString", _ConnectionString)
            Catch ex As Exception
                RaiseEvent ShowLicenseMessage("Verbindung zur Lizenzdatenbank fehlgeschlagen: " & ex.Message)
            End Try
        End Sub

        Public Sub SetConnectionFromRegistry()
            SetConnectionFromConnectionString(_Registry.GetSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, cRegistryKey, "ConnectionString", ""), False)
        End Sub

        ''' <summary>
        ''' Reads a connection file: a .postgresql or .connectionstring file holds the connection
        ''' string; a .udl file is an OLE DB data link whose Provider names the database system.
        ''' </summary>
        Public Sub SetConnectionFromFile(FileName As String, Store As Boolean)
            Dim Lines As New List(Of String)
            For Each Line As String In IO.File.ReadAllLines(FileName)
                If Line.Trim() <> "" AndAlso Not Line.TrimStart().StartsWith(";") AndAlso Not Line.TrimStart().StartsWith("[") Then Lines.Add(Line.Trim())
            Next
            Dim Text As String = String.Join("", Lines)

            If IO.Path.GetExtension(FileName).ToLower() = ".udl" Then Text = ConvertDataLink(Text)

            SetConnectionFromConnectionString(Text, Store)
        End Sub

        ''' <summary>Turns the init string of an OLE DB data link into a PostgreSQL connection string.</summary>
        Private Function ConvertDataLink(InitString As String) As String
            Dim Link As New DbConnectionStringBuilder With {.ConnectionString = InitString}
            Dim Provider As String = If(Link.ContainsKey("Provider"), CStr(Link("Provider")), "")

            If Not (Provider.ToLower().Contains("postgres") OrElse Provider.ToUpper().StartsWith("PGNP")) Then
                Throw New NotSupportedException("Die Verbindungsdatei verweist auf den Provider '" & Provider & "'. " &
                                                "Dieses Datenbanksystem steht hier nicht zur Verfügung; unterstützt wird PostgreSQL.")
            End If

            Dim Result As New NpgsqlConnectionStringBuilder
            Dim Host As String = If(Link.ContainsKey("Data Source"), CStr(Link("Data Source")), "localhost")
            If Host.Contains(":") Then
                Result.Port = CInt(Host.Substring(Host.IndexOf(":"c) + 1))
                Host = Host.Substring(0, Host.IndexOf(":"c))
            End If
            Result.Host = Host
            For Each Key As String In {"Initial Catalog", "Location"}
                If Link.ContainsKey(Key) Then Result.Database = CStr(Link(Key))
            Next
            If Link.ContainsKey("User ID") Then Result.Username = CStr(Link("User ID"))
            If Link.ContainsKey("Password") Then Result.Password = CStr(Link("Password"))
            Return Result.ConnectionString
        End Function

        Private Function CreateCommand(SQL As String, ParamArray Values() As Object) As DbCommand
            Dim Cmd As DbCommand = _Connection.CreateCommand()
            Cmd.CommandText = SQL
            For i As Integer = 0 To Values.Length - 1
                Dim p As DbParameter = Cmd.CreateParameter()
                p.ParameterName = "p" & i
                p.Value = Values(i)
                Cmd.Parameters.Add(p)
            Next
            Return Cmd
        End Function

        ''' <summary>True when the licence table exists with the column of the signed licence text; the result is kept in ConnectionChecked.</summary>
        Public Function CheckDataBaseStructure(ShowMessage As Boolean) As Boolean
            _ConnectionChecked = False
            If _Connection Is Nothing Then Return False
            Using Cmd As DbCommand = CreateCommand("SELECT COUNT(*) FROM information_schema.columns WHERE lower(table_name) = lower(@p0) AND lower(column_name) = 'lizenztext'", cTable)
                _ConnectionChecked = CInt(Cmd.ExecuteScalar()) > 0
            End Using
            If ShowMessage AndAlso Not _ConnectionChecked Then RaiseEvent ShowLicenseMessage("Die Tabelle " & cTable & " fehlt in der Lizenzdatenbank oder ist unvollständig.")
            Return _ConnectionChecked
        End Function

        Public Function CreateDataBaseStructure() As Boolean
            If _Connection Is Nothing Then Return False
            Try
                Using Cmd As DbCommand = CreateCommand("CREATE TABLE IF NOT EXISTS " & cTable & " (GUID_License VARCHAR(38) PRIMARY KEY, Produkt VARCHAR(100) NOT NULL, " &
                                                       "Lizenznehmer VARCHAR(255), GueltigBis DATE, Arbeitsplaetze INTEGER, DatumImport TIMESTAMP, Lizenztext TEXT)")
                    Cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                RaiseEvent ShowLicenseMessage(ex.Message)
                Return False
            End Try
            Return CheckDataBaseStructure(False)
        End Function

        ''' <summary>
        ''' The licences of the product stored in the licence database, as text. A licence counts only
        ''' when the signed licence text it was stored from verifies and it has not expired.
        ''' </summary>
        Public Function License_Status() As String
            Dim sb As New Text.StringBuilder
            Dim Valid As Integer = 0
            Using Cmd As DbCommand = CreateCommand("SELECT GUID_License, Lizenznehmer, GueltigBis, Arbeitsplaetze, Lizenztext FROM " & cTable & " WHERE Produkt = @p0 ORDER BY GueltigBis", _Product)
                Using r As DbDataReader = Cmd.ExecuteReader()
                    While r.Read()
                        Dim IsValid As Boolean = IsLicenseVerified(If(IsDBNull(r(4)), "", r(4).ToString())) AndAlso (IsDBNull(r(2)) OrElse CDate(r(2)) >= Today)
                        If IsValid Then Valid += 1
                        sb.Append("Lizenzschlüssel: " & r(0).ToString() & vbNewLine & "Lizenznehmer: " & r(1).ToString() & vbNewLine &
                                  "Gültig bis: " & If(IsDBNull(r(2)), "unbegrenzt", CDate(r(2)).ToShortDateString()) & vbNewLine &
                                  "Arbeitsplätze: " & r(3).ToString() & vbNewLine &
                                  If(IsValid, "Die Lizenz ist gültig.", "Die Lizenz ist nicht gültig: ihre Signatur ist nicht verifiziert oder sie ist abgelaufen.") & vbNewLine)
                    End While
                End Using
            End Using
            _ValidLicenses = Valid
            If sb.Length = 0 Then Return "Lizenzstatus: Es ist keine Lizenz für " & _Product & " vorhanden."
            Return "Lizenzstatus:" & vbNewLine & sb.ToString() & If(Valid = 0, "Es ist keine gültige Lizenz für " & _Product & " vorhanden.", "")
        End Function

        ''' <summary>The number of valid licences found by the last License_Status.</summary>
        Public ReadOnly Property ValidLicenses As Integer
            Get
                Return _ValidLicenses
            End Get
        End Property
        Private _ValidLicenses As Integer

        ''' <summary>True where the licence text carries a signature that the issuer's key verifies.</summary>
        Public Shared Function IsLicenseVerified(LicenseText As String) As Boolean
            If IssuerKey Is Nothing OrElse LicenseText = "" Then Return False
            Dim Doc As New Xml.XmlDocument With {.PreserveWhitespace = True}
            Try
                Doc.LoadXml(LicenseText)
            Catch ex As Xml.XmlException
                Return False
            End Try
            Dim Signature As Xml.XmlNodeList = Doc.GetElementsByTagName("Signature")
            If Signature.Count = 0 Then Return False
            Dim Signed As New Global.System.Security.Cryptography.Xml.SignedXml(Doc)
            Signed.LoadXml(CType(Signature(0), Xml.XmlElement))
            Return Signed.CheckSignature(IssuerKey)
        End Function

        Private ReadOnly Property ConnectionBuilder As NpgsqlConnectionStringBuilder
            Get
                Return New NpgsqlConnectionStringBuilder(_ConnectionString)
            End Get
        End Property

        Public ReadOnly Property ConnectionHost As String
            Get
                Return If(ConnectionBuilder.Host, "")
            End Get
        End Property

        ''' <summary>PostgreSQL has no named instances; the port of the server stands for it.</summary>
        Public ReadOnly Property ConnectionInstance As String
            Get
                Return ConnectionBuilder.Port.ToString()
            End Get
        End Property

        Public ReadOnly Property ConnectionDataBase As String
            Get
                Return If(ConnectionBuilder.Database, "")
            End Get
        End Property

        ''' <summary>Identifies the licence database (host, instance, database, product) for the licence server.</summary>
        Public ReadOnly Property CheckSum As String
            Get
                Using sha As Global.System.Security.Cryptography.SHA256 = Global.System.Security.Cryptography.SHA256.Create()
                    Dim Data As Byte() = Text.Encoding.UTF8.GetBytes((ConnectionHost & "|" & ConnectionInstance & "|" & ConnectionDataBase & "|" & _Product).ToUpper())
                    Return BitConverter.ToString(sha.ComputeHash(Data)).Replace("-", "")
                End Using
            End Get
        End Property

        ''' <summary>The licence key stored for the product, or "".</summary>
        Public ReadOnly Property GUID_License As String
            Get
                If _Connection Is Nothing OrElse Not _ConnectionChecked Then Return ""
                Using Cmd As DbCommand = CreateCommand("SELECT GUID_License FROM " & cTable & " WHERE Produkt = @p0 ORDER BY DatumImport DESC LIMIT 1", _Product)
                    Return If(Cmd.ExecuteScalar(), "").ToString()
                End Using
            End Get
        End Property

        Public Sub SetProxyProperties(Proxy As WebProxy)
            _Proxy = Proxy
            _Registry.SaveSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, cRegistryKey, "Proxy", If(Proxy?.Address?.ToString(), ""))
        End Sub

        ''' <summary>Asks the licence server for the licence of a key; its answer is a licence file.</summary>
        Public Function ImportLicenseDataToServer(LicenseKey As String) As Boolean
            Return RequestLicense("import", LicenseKey)
        End Function

        ''' <summary>Asks the licence server again for the stored licence.</summary>
        Public Function UpdateLicenseDataFromServer() As Boolean
            Dim Key As String = GUID_License
            If Key = "" Then
                RaiseEvent ShowLicenseMessage("Es ist kein Lizenzschlüssel gespeichert, der aktualisiert werden könnte.")
                Return False
            End If
            Return RequestLicense("update", Key)
        End Function

        Private Function RequestLicense(Action As String, LicenseKey As String) As Boolean
            Dim Server As String = New clsVersion().INIFileData.LicenseServerURL
            If Server = "" Then
                RaiseEvent ShowLicenseMessage("Es ist kein Lizenzserver konfiguriert (LicenseServerURL in der INI-Datei).")
                Return False
            End If
            Try
                Using Client As New WebClient
                    If _Proxy IsNot Nothing Then Client.Proxy = _Proxy
                    Client.QueryString.Add("action", Action)
                    Client.QueryString.Add("product", _Product)
                    Client.QueryString.Add("version", CStr(_ProductNumber))
                    Client.QueryString.Add("key", LicenseKey)
                    Client.QueryString.Add("checksum", CheckSum)
                    Return StoreLicense(Client.DownloadString(Server))
                End Using
            Catch ex As WebException
                RaiseEvent ShowLicenseMessage("Der Lizenzserver hat die Anfrage abgelehnt: " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Reads a licence file (*.melrevikLicense) into the licence database.</summary>
        Public Function Import_LicenseFile(FileName As String) As Boolean
            Return StoreLicense(IO.File.ReadAllText(FileName))
        End Function

        ''' <summary>
        ''' A licence is stored, with the signed text it came in, only when its signature by the licence
        ''' issuer verifies (IsLicenseVerified); its fields are the elements named as the table's columns.
        ''' </summary>
        Private Function StoreLicense(LicenseText As String) As Boolean
            Dim Doc As New Xml.XmlDocument
            Try
                Doc.LoadXml(LicenseText)
            Catch ex As Xml.XmlException
                RaiseEvent ShowLicenseMessage("Die Lizenzdaten sind keine gültige Lizenzdatei.")
                Return False
            End Try
            If Doc.GetElementsByTagName("Signature").Count = 0 Then
                RaiseEvent ShowLicenseMessage("Die Lizenzdatei ist nicht signiert und wird abgelehnt.")
                Return False
            End If
            If Not IsLicenseVerified(LicenseText) Then
                RaiseEvent ShowLicenseMessage("Die Signatur der Lizenzdatei kann nicht verifiziert werden; die Lizenz wird abgelehnt.")
                Return False
            End If
            Dim Field = Function(Name As String) Doc.GetElementsByTagName(Name).Item(0)?.InnerText
            Using Cmd As DbCommand = CreateCommand("INSERT INTO " & cTable & " (GUID_License, Produkt, Lizenznehmer, GueltigBis, Arbeitsplaetze, DatumImport, Lizenztext) " &
                                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", Field("GUID_License"), _Product, Field("Lizenznehmer"),
                                                   If(Field("GueltigBis") Is Nothing, CObj(DBNull.Value), CDate(Field("GueltigBis"))), CInt(Val(Field("Arbeitsplaetze"))), Now, LicenseText)
                Cmd.ExecuteNonQuery()
            End Using
            Return True
        End Function
    End Class
End Namespace
