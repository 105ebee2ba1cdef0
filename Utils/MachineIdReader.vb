' Reads a machine identifier once and caches it: the first MachineId access asks WMI for the
' processorID of the first win32_processor instance, and later accesses reuse that string.
Imports System.Management

Public Module MachineIdReader
    Private m_UniqueDeviceId As String
    Public ReadOnly Property MachineId() As String
        Get
            If m_UniqueDeviceId Is Nothing Then
                m_UniqueDeviceId = ReadMotherBoardID()
            End If
            Return m_UniqueDeviceId
        End Get
    End Property
    Private Function ReadMotherBoardID() As String
        ' The literal fallback is returned when WMI fails, finds no instance or yields a Nothing
        ' value; the error is logged, not thrown.
        Dim sReturnValue As String = "wjknkf4ttlf7436d"

        Try
            Dim mc As New ManagementClass("win32_processor")
            Dim moc As ManagementObjectCollection = mc.GetInstances()

            For Each mo As ManagementBaseObject In moc
                sReturnValue = mo.Properties("processorID").Value.ToString()
                Exit For
            Next
        Catch ex As Exception
            LogToEventLog(ex)
        End Try
        Return sReturnValue
    End Function
End Module
