Imports System.IO

Friend NotInheritable Class NativeMethods
    ''' <summary>
    ''' kernel32's GetDiskFreeSpaceEx, answered from System.IO.DriveInfo: False when the drive cannot be read.
    ''' </summary>
    Friend Shared Function GetDiskFreeSpaceEx(ByVal directoryName As String, ByRef freeBytesAvailable As Long, ByRef totalNumberOfBytes As Long, ByRef totalNumberOfFreeBytes As Long) As Boolean
        Try
            Dim drive As New DriveInfo(directoryName)
            freeBytesAvailable = drive.AvailableFreeSpace
            totalNumberOfBytes = drive.TotalSize
            totalNumberOfFreeBytes = drive.TotalFreeSpace
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
