Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>Imports data into the MultiBaseCS database (the importers come with the import issues).</summary>
    Public Class clsImport
        Public Event ShowWaitBar(Text As String)
        Public Event CloseWaitBar()
    End Class

    ''' <summary>Exports data from the MultiBaseCS database (the exporters come with the export issues).</summary>
    Public Class clsExport
        Public Event ShowWaitBar(Text As String)
        Public Event CloseWaitBar()
    End Class
End Namespace
