' Records, per item type, the paths marked as unselected. One shared instance is kept: GetInstance
' first tries to rebuild it from the excls.exc file in the given directory and otherwise creates
' an empty one. Save writes that instance back to the same file as BinarySerializer text.
Imports System.IO

<Serializable()> _
Public Class UnselectedItems
	Private Const FILE_NAME As String = "\excls.exc"

	Private ReadOnly appDataDir As String

	Private Shared instance As UnselectedItems
	Private items As Dictionary(Of Type, Dictionary(Of String, Boolean))

	Private Sub New(ByVal appDataDir As String)
		Me.appDataDir = appDataDir
		Me.items = New Dictionary(Of Type, Dictionary(Of String, Boolean))()
	End Sub

	Public Shared Function GetInstance(ByVal appDataDir As String) As UnselectedItems
		' The directory argument only counts on the first call; later calls return the existing
		' instance whatever directory is passed.
		If instance Is Nothing Then
			If Not TryLoad(appDataDir) Then instance = New UnselectedItems(appDataDir)
		End If

		Return instance
	End Function

	Public Sub SetItem(ByVal itemType As Type, ByVal path As String, ByVal value As Boolean)
		If (Not items.ContainsKey(itemType)) Then
			items(itemType) = New Dictionary(Of String, Boolean)()
		End If

		' Only True is stored, so passing False deletes the entry and IsUnselected then returns
		' False.
		If value Then
			items(itemType)(path) = True
		Else
			items(itemType).Remove(path)
		End If
	End Sub

	Public Function IsUnselected(ByVal itemType As Type, ByVal path As String) As Boolean
		If (Not items.ContainsKey(itemType)) Then Return False
		Dim paths As Dictionary(Of String, Boolean) = items(itemType)
		If (Not paths.ContainsKey(path)) Then Return False
		Return paths(path)
	End Function

	Private Shared Function TryLoad(ByVal appDataDir As String) As Boolean
		Try
			' A missing file or any read or deserialize error returns False, so GetInstance starts
			' empty.
			If Not File.Exists(appDataDir & FILE_NAME) Then Return False
			Using reader As StreamReader = New StreamReader(appDataDir & FILE_NAME)
				Dim content As String = reader.ReadToEnd()
				instance = DirectCast(BinarySerializer.Deserialize(content), UnselectedItems)
				Return True
			End Using
		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
			Return False
		End Try
	End Function

	Public Sub Save()
		Try
			If instance Is Nothing Then Return
			' A missing directory is not created; the save is skipped.
			If Not Directory.Exists(appDataDir) Then Return

			Using writer As StreamWriter = New StreamWriter(appDataDir & FILE_NAME, False)
				writer.Write(BinarySerializer.Serialize(instance))
			End Using
		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
		End Try
	End Sub
End Class
