' Keeps registries of saveable and restorable objects and runs them in bulk: SaveAll saves each
' one, RestoreAll reverts only the modified ones, and HasUnsavedChanges reports whether any is
' modified. A failing object never stops the loop.
Imports Interfaces

Public Module SettingsPersistence
    Public Sub RegisterRestorable(ByVal restorable As IRestorable)
        m_restorables.Add(restorable)
    End Sub
    Public Sub RegisterSaveable(ByVal saveable As ISaveable)
        m_saveables.Add(saveable)
    End Sub
    Public Sub SaveAll()
        For Each saveable As ISaveable In m_saveables
            Try
                saveable.Save()
            Catch exc As Exception
                ' Save errors go to Suppress instead of the event log.
                Suppress(exc)
            End Try
        Next
    End Sub
    Public Sub RestoreAll()
        For Each restorable As IRestorable In m_restorables
            Try
                If restorable.IsModified() Then
                    restorable.Restore()
                    ' Each restorable must also implement IRefreshable; otherwise this cast throws
                    ' after Restore has already run, and the error is only logged.
                    DirectCast(restorable, IRefreshable).RefreshValue()
                End If
            Catch exc As Exception
                LogToEventLog(exc)
            End Try
        Next
    End Sub
    Public Function HasUnsavedChanges() As Boolean
        For Each restorable As IRestorable In m_restorables
            Try
                If restorable.IsModified() Then
                    Return True
                End If
            Catch exc As Exception
                ' An object whose IsModified throws is counted as unmodified.
                LogToEventLog(exc)
            End Try
        Next
        Return False
    End Function
    Private ReadOnly m_restorables As New List(Of IRestorable)()
    Private ReadOnly m_saveables As New List(Of ISaveable)()
End Module
