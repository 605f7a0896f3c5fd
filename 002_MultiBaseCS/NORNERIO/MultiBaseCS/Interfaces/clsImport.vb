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

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>A job for the background worker (comes with the export issues).</summary>
    Public Class clsWorkerItem
        Public Property Application As clsApplication
        Public Property ID_WorkerTyp As Integer
        Public Property FileName As String = ""
        Public Sub New(Application As clsApplication)
            Me.Application = Application
        End Sub
    End Class
End Namespace
