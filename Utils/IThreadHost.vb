' Contract for an object that has a Run entry point and an associated Thread.
Imports System.Threading

Public Interface IThreadHost
    Sub Run()
    Function GetThread() As Thread
End Interface
