Namespace NORNERIO.Standard.Components
    ''' <summary>File helper functions.</summary>
    Public Class clsFileFunctions
    End Class
End Namespace
