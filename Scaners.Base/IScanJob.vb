Imports System.Threading

''' <summary>
''' A running scan as the registry of running scans sees it.
''' </summary>
Public Interface IScanJob
    Sub [Stop]()
    Function GetThread() As Thread
End Interface
