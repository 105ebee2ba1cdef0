' Walks a directory tree depth-first and deletes its files but keeps every folder; a file or
' subtree that fails is skipped silently, so only the top-level call can throw, for example on a
' missing start directory.
Imports System.IO

Public Module DirectoryCleaner
    Public Sub DeleteFilesRecursively(ByVal sDirectoryPath As String)
        Dim dirInfo As New DirectoryInfo(sDirectoryPath)
        For Each oFile As FileInfo In dirInfo.GetFiles()
            Try
                oFile.Delete()
                Threading.Thread.Sleep(0)
            Catch
            End Try
        Next oFile
        For Each subdirectory As DirectoryInfo In dirInfo.GetDirectories()
            Try
                DeleteFilesRecursively(subdirectory.FullName)
            Catch
            End Try
        Next subdirectory
    End Sub
End Module
