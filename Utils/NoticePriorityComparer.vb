''' <summary>
''' Orders notices by descending Priority, so a sort puts the highest LogLevel first; equal
''' priorities compare as 0.
''' </summary>
Public Class NoticePriorityComparer
    Implements IComparer(Of NoticeItem)

    Public Function Compare(ByVal x As NoticeItem, ByVal y As NoticeItem) As Integer Implements IComparer(Of NoticeItem).Compare
        If x.Priority > y.Priority Then
            Return -1
        ElseIf x.Priority < y.Priority Then
            Return 1
        End If
        Return 0
    End Function
End Class
