Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace NORNERIO.Standard.Components
    ''' <summary>Database helper functions.</summary>
    Public Class clsAccess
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
