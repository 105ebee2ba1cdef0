' Turns any object graph into a Base64 string with BinaryFormatter and back again; Deserialize
' only accepts text produced that way, because it decodes Base64 before reading the formatter
' stream.
Imports System.IO
Imports System.Runtime.Serialization

Public Module BinarySerializer
    Public Function Serialize(ByVal objectToSerialize As Object) As String
        Using memoryStream As New MemoryStream()
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            formatter.Serialize(memoryStream, objectToSerialize)
            ' ToArray copies the whole buffer whatever the stream position is, so no rewind is
            ' needed before encoding.
            Return Convert.ToBase64String(memoryStream.ToArray())
        End Using
    End Function

    Public Function Deserialize(ByVal serializedObject As String) As Object
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        Using memoryStream As New MemoryStream(Convert.FromBase64String(serializedObject))
            memoryStream.Position = 0
            Return formatter.Deserialize(memoryStream)
        End Using
    End Function
End Module
