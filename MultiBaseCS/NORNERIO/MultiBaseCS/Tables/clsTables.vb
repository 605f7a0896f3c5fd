Imports System.ComponentModel
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Tables
    ''' <summary>The tables of the MultiBaseCS database (Database/*.sql).</summary>
    Public Class clsTables
        ''' <summary>
        ''' The member names are used verbatim as the table names and each Description as the
        ''' caption shown for it; the numbers run from 1 in declaration order.
        ''' </summary>
        Public Enum eTables
            <Description("Benutzer")> tblBenutzer = 1
            <Description("Fehlerprotokoll")> tblFehlerprotokoll = 2
            <Description("Benutzerdefinierte Referenzlisten")> tblUserRefList = 3
            <Description("Beobachtungen")> BBeobachtungen = 4
            <Description("Artenreferenzliste")> tblArten = 5
        End Enum

        ''' <summary>
        ''' Holds one clsTable per enum member, built once with the collection and in the order of
        ''' the enum values, so Count is 5 and Table(0) is tblBenutzer.
        ''' </summary>
        Private ReadOnly _Tables As List(Of clsTable) = [Enum].GetValues(GetType(eTables)).Cast(Of eTables)().Select(Function(t) New clsTable(t)).ToList()

        Public ReadOnly Property Count As Integer
            Get
                Return _Tables.Count
            End Get
        End Property

        Public Function Table(Index As Integer) As clsTable
            ' Index is zero-based into that list and is not the enum value; an index of 5 or more
            ' throws.
            Return _Tables(Index)
        End Function

        Public Function Table(Table_ As eTables) As clsTable
            ' First throws where no entry matches, which only a number cast outside the enum's
            ' members can cause.
            Return _Tables.First(Function(t) t.Table = Table_)
        End Function
    End Class

    Public Class clsTable
        Public ReadOnly Property Table As clsTables.eTables
        Public ReadOnly Property TableName As String
        Public ReadOnly Property Caption As String

        Public Sub New(Table As clsTables.eTables)
            Me.Table = Table
            ' TableName is the bare member name, e.g. "tblArten", while Caption comes from the
            ' Description, e.g. "Artenreferenzliste".
            TableName = Table.ToString()
            Caption = clsEnums.GetEnumDescription(Table)
        End Sub
    End Class
End Namespace
