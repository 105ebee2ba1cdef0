' Stand-in for VB's GetObject, which Mono cannot serve ("Cannot create ActiveX component"), and for
' the one COM object the parts ask it for: the System Restore service. A module in the global
' namespace takes the call as written and creates the class whose ProgId is the moniker, as
' CreateObject does.
Imports System.IO
Imports System.Runtime.InteropServices

Public Module ComMonikers
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Return CreateObject(PathName)
    End Function
End Module

''' <summary>
''' The System Restore service: each point asked for is recorded (time, type, event, description)
''' in restore-points.txt under the user's home, and the call answers 0, the service's success code.
''' </summary>
<ComVisible(True), ProgId("winmgmts:\\.\root\default:SystemRestore")>
Public Class SystemRestore
    Public Function CreateRestorePoint(ByVal description As String, ByVal restorePointType As Integer, ByVal eventType As Integer) As UInteger
        Dim record As String = String.Join(vbTab, Date.Now.ToString("u"), restorePointType, eventType, description)
        File.AppendAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "restore-points.txt"), record & Environment.NewLine)
        Return 0
    End Function
End Class
