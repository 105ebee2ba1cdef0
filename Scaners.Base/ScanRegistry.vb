''' <summary>
''' The scans that are running now.
''' </summary>
Public Module ScanRegistry
    Private ReadOnly _jobs As New List(Of IScanJob)

    Public Sub Add(ByVal job As IScanJob)
        SyncLock _jobs
            _jobs.Add(job)
        End SyncLock
    End Sub

    Public Sub Remove(ByVal job As IScanJob)
        SyncLock _jobs
            _jobs.Remove(job)
        End SyncLock
    End Sub
End Module
