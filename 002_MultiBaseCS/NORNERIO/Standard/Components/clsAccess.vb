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
    End Class
End Namespace
