Imports System.Data
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace NORNERIO.Standard.Components
    ''' <summary>Database helper functions.</summary>
    Public Class clsAccess
        ''' <summary>The program's open database connection, which gDS and gRunDelete use.</summary>
        Public Property Connection As DbConnection

        ''' <summary>The rows a query returns, on the program's connection.</summary>
        Public Function gDS(SQL As String) As DataSet
            Dim ds As New DataSet
            Using cmd As DbCommand = Connection.CreateCommand(), adapter As DbDataAdapter = DbProviderFactories.GetFactory(Connection).CreateDataAdapter()
                cmd.CommandText = SQL
                adapter.SelectCommand = cmd
                adapter.Fill(ds)
            End Using
            Return ds
        End Function

        ''' <summary>The rows a query returns, on the given connection.</summary>
        Public Function GetDataSet(Connection As DbConnection, SQL As String, CommandTimeout As Integer, WithSchema As Boolean,
                                   Transaction As DbTransaction, IsShowError As Boolean, MaxRecords As Integer) As DataSet
            Dim ds As New DataSet
            Using cmd As DbCommand = Connection.CreateCommand(), adapter As DbDataAdapter = DbProviderFactories.GetFactory(Connection).CreateDataAdapter()
                cmd.CommandText = SQL
                cmd.Transaction = Transaction
                If CommandTimeout > 0 Then cmd.CommandTimeout = CommandTimeout
                adapter.SelectCommand = cmd
                If WithSchema Then adapter.FillSchema(ds, SchemaType.Source)
                If MaxRecords > 0 Then adapter.Fill(ds, 0, MaxRecords, "Table") Else adapter.Fill(ds)
            End Using
            Return ds
        End Function

        ''' <summary>Runs a statement on the given connection; returns the number of rows changed.</summary>
        Public Function Execute(Connection As DbConnection, SQL As String, CommandTimeout As Integer, Transaction As DbTransaction, IsShowError As Boolean) As Integer
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.CommandText = SQL
                cmd.Transaction = Transaction
                If CommandTimeout > 0 Then cmd.CommandTimeout = CommandTimeout
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>True where the table has the column.</summary>
        Public Function ExistField(Connection As DbConnection, TableName As String, FieldName As String, Transaction As DbTransaction) As Boolean
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.CommandText = "SELECT " & FieldName & " FROM " & TableName & " WHERE 1=0"
                cmd.Transaction = Transaction
                Try
                    cmd.ExecuteReader().Close()
                    Return True
                Catch ex As DbException
                    Return False
                End Try
            End Using
        End Function

        ''' <summary>An open connection to an Access database file (through the OLE DB provider for Access).</summary>
        Public Function ConnectDataBase_File(FileName As String, Password As String, IsReadOnly As Boolean, IsExclusive As Boolean) As DbConnection
            Dim conn As New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FileName &
                                                  If(Password <> "", ";Jet OLEDB:Database Password=" & Password, "") &
                                                  ";Mode=" & If(IsReadOnly, "Read", "ReadWrite") & If(IsExclusive, "|Share Exclusive", ""))
            conn.Open()
            Return conn
        End Function

        ''' <summary>Runs a statement that changes data on the program's connection; returns the number of rows changed.</summary>
        Public Function gRunDelete(SQL As String) As Integer
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.CommandText = SQL
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' A new, closed connection for a connection string that names its provider the OLE DB way: Npgsql
        ''' (PostgreSQL), OraOLEDB (Oracle) or else SQL Server; the Provider part itself is left out.
        ''' </summary>
        Public Function ConnectDataBase_ConnectionString(ConnectionString As String, Open As Boolean) As DbConnection
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim provider As String = If(builder.ContainsKey("Provider"), CStr(builder("Provider")), "")
            builder.Remove("Provider")
            Dim conn As DbConnection
            If provider.StartsWith("Npgsql", StringComparison.OrdinalIgnoreCase) Then
                conn = New Npgsql.NpgsqlConnection(builder.ConnectionString)
            ElseIf provider.StartsWith("OraOLEDB", StringComparison.OrdinalIgnoreCase) Then
                conn = New Oracle.ManagedDataAccess.Client.OracleConnection(builder.ConnectionString)
            Else
                conn = New System.Data.SqlClient.SqlConnection(builder.ConnectionString)
            End If
            If Open Then conn.Open()
            Return conn
        End Function

        ''' <summary>True where the table can be read on the connection.</summary>
        Public Function ExistTable(Connection As DbConnection, TableName As String, Schema As String, Transaction As DbTransaction) As Boolean
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.Transaction = Transaction
                cmd.CommandText = "SELECT * FROM " & If(String.IsNullOrEmpty(Schema), "", Schema & ".") & TableName & " WHERE 1=0"
                Try
                    cmd.ExecuteReader().Close()
                    Return True
                Catch ex As DbException
                    Return False
                End Try
            End Using
        End Function

        Public Sub DeleteTable(Connection As DbConnection, TableName As String, CommandTimeout As Integer, Transaction As DbTransaction)
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.Transaction = Transaction
                cmd.CommandTimeout = CommandTimeout
                cmd.CommandText = "DROP TABLE " & TableName
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Gives the text of a database error for the user. Oracle errors are not to be had with the
        ''' PostgreSQL database used here, so every message is returned as it is.
        ''' </summary>
        Public Function TranslateOracleError(Message As String) As String
            Return If(Message, "")
        End Function

        ''' <summary>The short name of a database system, as the status bar shows it.</summary>
        Public Function DBMSShortText(DBMS As eDBMS) As String
            Select Case DBMS
                Case eDBMS.Access : Return "Access"
                Case eDBMS.SqlServerCompact : Return "SQL CE"
                Case eDBMS.SQLServer : Return "SQL Server"
                Case eDBMS.Oracle : Return "Oracle"
                Case eDBMS.PostgreSQL : Return "PostgreSQL"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' The value of a field in the first row of a table that matches a condition, or DefaultValue where
        ''' no row matches. Field, table and condition are SQL written by the program.
        ''' </summary>
        Public Function DLookup(Connection As DbConnection, Field As String, Table As String, Where As String, DefaultValue As Object,
                                Transaction As DbTransaction, IsNullToDefault As Boolean) As Object
            Using cmd As DbCommand = Connection.CreateCommand()
                cmd.Transaction = Transaction
                cmd.CommandText = "SELECT " & Field & " FROM " & Table & If(Where <> "", " WHERE " & Where, "") & " LIMIT 1"
                Dim value As Object = cmd.ExecuteScalar()
                If value Is Nothing OrElse (IsNullToDefault AndAlso value Is DBNull.Value) Then Return DefaultValue
                Return value
            End Using
        End Function
    End Class
End Namespace
