' Stand-in for the managed Oracle client (Oracle.ManagedDataAccess), which is not to be had here: a
' connection that cannot reach a server and says so when it is opened.
Imports System.Data
Imports System.Data.Common

Namespace Oracle.ManagedDataAccess.Client
    Public Class OracleConnection
        Inherits DbConnection
        Public Overrides Property ConnectionString As String = ""
        Public Overrides ReadOnly Property Database As String = ""
        Public Overrides ReadOnly Property DataSource As String = ""
        Public Overrides ReadOnly Property ServerVersion As String = ""
        Public Overrides ReadOnly Property State As ConnectionState = ConnectionState.Closed
        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
        ''' <summary>
        ''' Open always throws here, whatever the connection string, so State stays Closed; the real
        ''' client connects to the server the string names.
        ''' </summary>
        Public Overrides Sub Open()
            Throw New InvalidOperationException("Es kann keine Verbindung zu einem Oracle-Server hergestellt werden: kein Oracle-Client vorhanden.")
        End Sub
        Public Overrides Sub Close()
        End Sub
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
        End Sub
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Throw New InvalidOperationException("Die Verbindung ist nicht geöffnet.")
        End Function
    End Class
End Namespace
