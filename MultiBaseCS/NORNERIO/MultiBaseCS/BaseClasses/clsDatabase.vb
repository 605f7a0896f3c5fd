Imports System.Data
Imports System.Data.Common
Imports Npgsql
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>The connection to the MultiBaseCS database (PostgreSQL) and what is known about it.</summary>
    Public Class clsDatabase
        Public Property DBMS As eDBMS = eDBMS.PostgreSQL
        ''' <summary>The open connection, or Nothing while none is made.</summary>
        Public Property OLEDBConnection As DbConnection
        Public Property OLEDBTransaction As DbTransaction
        ''' <summary>Where the database is: host, port and name; a module compares it to know whether the database changed.</summary>
        Public Property DataBasePath As String = ""
        Public Property DataBaseName As String = ""
        Public Property DataBaseMachineName As String = ""
        Public Property Schema As String = ""
        Public Property CommandTimeOut As Integer = 30

        Public ReadOnly Property DataBaseNameWithInstance As String
            Get
                Return DataBaseMachineName & "/" & DataBaseName
            End Get
        End Property

        Public Sub Connect(ConnectionString As String)
            ' The connection keeps its password, which a backup, a new database and a failed switch use.
            Dim builder As New NpgsqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
            Dim conn As New NpgsqlConnection(builder.ConnectionString)
            conn.Open()
            OLEDBConnection = conn
            DBMS = eDBMS.PostgreSQL
            DataBaseMachineName = builder.Host
            DataBaseName = conn.Database
            DataBasePath = builder.Host & ":" & builder.Port & "/" & conn.Database
            CommandTimeOut = builder.CommandTimeout
        End Sub

        ''' <summary>Adds the tables of the program's schema (the files of the Database folder beside the program) that the database lacks.</summary>
        Public Sub CreateSchema()
            For Each File As String In IO.Directory.GetFiles(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(clsDatabase).Assembly.Location), "Database"), "*.sql").OrderBy(Function(f) f)
                Execute(IO.File.ReadAllText(File))
            Next
        End Sub

        ''' <summary>True when the database holds no table of its own.</summary>
        Public ReadOnly Property IsEmptyDataBase As Boolean
            Get
                If OLEDBConnection Is Nothing Then Return True
                Using cmd As DbCommand = OLEDBConnection.CreateCommand()
                    cmd.CommandText = "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = current_schema()"
                    Return CLng(cmd.ExecuteScalar()) = 0
                End Using
            End Get
        End Property

        ''' <summary>The longest condition text a query may carry here.</summary>
        Public ReadOnly Property MaxQueryLength As Integer = 1000000

        Public Function DLookup(Field As String, Table As String, Where As String) As Object
            Return New NORNERIO.Standard.Components.clsAccess().DLookup(OLEDBConnection, Field, Table, Where, Nothing, OLEDBTransaction, True)
        End Function

        ''' <summary>A command on the program's connection whose values @p0, @p1, ... are passed as parameters.</summary>
        Public Function CreateCommand(SQL As String, ParamArray Values() As Object) As DbCommand
            Dim cmd As DbCommand = OLEDBConnection.CreateCommand()
            cmd.CommandText = SQL
            cmd.Transaction = OLEDBTransaction
            For i As Integer = 0 To Values.Length - 1
                Dim param As DbParameter = cmd.CreateParameter()
                param.ParameterName = "@p" & i
                param.Value = If(Values(i), DBNull.Value)
                cmd.Parameters.Add(param)
            Next
            Return cmd
        End Function

        ''' <summary>The rows of a query with parameter values (see CreateCommand).</summary>
        Public Function GetDataTable(SQL As String, ParamArray Values() As Object) As DataTable
            Dim table As New DataTable
            Using cmd As DbCommand = CreateCommand(SQL, Values), reader As DbDataReader = cmd.ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' A condition for the lists' text filters: the database fills Format (PostgreSQL's format: %L a quoted value,
        ''' %s a number) with the values, which it takes as parameters.
        ''' </summary>
        Public Function FormatCondition(Format As String, ParamArray Values() As Object) As String
            Return CStr(GetDataTable("SELECT format(@p0" & String.Concat(Values.Select(Function(v, i) ", @p" & (i + 1))) & ")", {CObj(Format)}.Concat(Values).ToArray()).Rows(0)(0))
        End Function

        ''' <summary>Runs a statement with parameter values (see CreateCommand); returns the number of rows changed.</summary>
        Public Function Execute(SQL As String, ParamArray Values() As Object) As Integer
            Using cmd As DbCommand = CreateCommand(SQL, Values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function GetDataset(SQL As String) As DataSet
            Return New NORNERIO.Standard.Components.clsAccess With {.Connection = OLEDBConnection}.gDS(SQL)
        End Function
    End Class

    ''' <summary>The user logged in: the database login and its row in tblBenutzer.</summary>
    Public Class clsUser
        Public Property Login As String = ""
        Public Property UserName As String = ""
        Public Property UserGroup As clsEnums.eUserGroup = clsEnums.eUserGroup.Anwender
        ''' <summary>The most rows a list shows this user; 0 sets no limit.</summary>
        Public Property MaxListe As Integer

        ''' <summary>Exports and backups are for group leaders and administrators; ErrorMessage says why a user may not.</summary>
        Public Function HasRights(Right As clsEnums.eUserRights, Item As String, ByRef ErrorMessage As String, Info As String) As Boolean
            If UserGroup <> clsEnums.eUserGroup.Anwender Then Return True
            ErrorMessage = "Sie besitzen keine Berechtigung für diese Funktion (" & Right.ToString() & ")."
            Return False
        End Function

        Public ReadOnly Property CurrentUserName As String
            Get
                Return Login
            End Get
        End Property

        Friend Sub Load(Database As clsDatabase)
            Using cmd As DbCommand = Database.OLEDBConnection.CreateCommand()
                ' A database without the schema (before "Datenbank initialisieren") has no tblBenutzer: the login counts as Anwender.
                cmd.CommandText = If(Database.GetDataTable("SELECT to_regclass('tblbenutzer') IS NULL").Rows(0)(0), "SELECT current_user, NULL, NULL::integer, NULL",
                                  "SELECT current_user, b.Benutzername, b.Benutzergruppe, b.UserSQL FROM (SELECT 1) AS x " &
                                  "LEFT JOIN tblBenutzer AS b ON lower(b.Login) = lower(current_user)")
                Using r As DbDataReader = cmd.ExecuteReader()
                    r.Read()
                    Login = r.GetString(0)
                    UserName = If(r.IsDBNull(1), Login, r.GetString(1))
                    UserGroup = If(r.IsDBNull(2), clsEnums.eUserGroup.Anwender, CType(r.GetInt32(2), clsEnums.eUserGroup))
                    UserSQL = If(r.IsDBNull(3), "", r.GetString(3))
                End Using
            End Using
        End Sub

        ''' <summary>The condition on the observations the administrator set for this user (tblBenutzer.UserSQL).</summary>
        Public Property UserSQL As String = ""

        ''' <summary>
        ''' The user's restrictions of the observation list, as an SQL condition ("" for none): the user's own
        ''' condition unless DisableUserSQL, only protected observations, no internal ones, no false ones.
        ''' </summary>
        Public Function UserWhereClause(DisableUserSQL As Boolean, OnlyProtected As Boolean, NoIntern As Boolean, NoFalse As Boolean,
                                        Bundesland As eBundeslaender) As String
            Dim Conditions As New List(Of String)
            If Not DisableUserSQL AndAlso UserSQL.Trim() <> "" Then Conditions.Add("(" & UserSQL & ")")
            If OnlyProtected Then Conditions.Add("tblDaten.Flag_Geschuetzt = true")
            If NoIntern Then Conditions.Add("tblDaten.Flag_Intern = false")
            If NoFalse Then Conditions.Add("tblDaten.Flag_Falsch = false")
            Return String.Join(" AND ", Conditions)
        End Function
    End Class

    Public Class clsUserRights
        Public Property AllowEditBirdBaseOrte As Boolean
    End Class
End Namespace
