Imports NORNERIO.MultiBaseCS.Tables

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>The reference lists the user may edit: the user's reference values and the species reference list.</summary>
    Public Class clsReferenzEditor
        Public Property Application As clsApplication
        Public ReadOnly Property DataBase_Tables As New clsTables
        Public ReadOnly Property User_EditReferenceTables As New List(Of clsTables.eTables) From {clsTables.eTables.tblUserRefList, clsTables.eTables.tblArten}
        Public ReadOnly Property User_EditBiotopLists As New List(Of Integer)
        Public ReadOnly Property User_EditUserRefLists As New List(Of Integer)

        Public Sub New(Application As clsApplication)
            Me.Application = Application
        End Sub

        Public Function Get_BiotopName(ID_Biotop As Integer) As String
            Return ""
        End Function

        Public Function Get_UserFieldName(ID_UF As Integer) As String
            Return ""
        End Function

        ''' <summary>The reference lists are read from the program's own database.</summary>
        Public Sub DataBase_SetDataBaseStandard()
        End Sub

        ''' <summary>Reference lists go out as Access files, which cannot be written here.</summary>
        Public Sub Do_ExportData(FileName As String, ID_Kategorie As String)
            Throw New NotSupportedException("Access-Dateien (" & FileName & ") können hier nicht geschrieben werden.")
        End Sub
    End Class

    ''' <summary>Names of tables and columns that the program's SQL is built from.</summary>
    Public Class clsStaticDeclarations
        Public Const gcREFKBS As String = "tblRef_KBS"
        Public Const gcREFLRT As String = "tblRef_LRT"
        Public Const gcBundesland As String = "Bundesland"
        Public Const gcID_KBS As String = "ID_KBS"
        Public Const gcRegion As String = "Region"
        Public Const gcID_LRT As String = "ID_LRT"
        Public Const gcID_REFLRT As String = "ID_REFLRT"
    End Class
End Namespace
