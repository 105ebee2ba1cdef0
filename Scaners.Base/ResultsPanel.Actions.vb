Partial Public Class ResultsPanel(Of TResult As {EventArgs, IFileItem})
	''' <summary>
	''' Acts on the found items: the unchecked ones are remembered as unselected for the next scan,
	''' the checked ones leave the list, each raising ItemChanged for the host.
	''' </summary>
	Private Sub HandleActionClick()
		Dim unselected As UnselectedItems = UnselectedItems.GetInstance(_appDataDir)
		Dim found As TResult()
		SyncLock _items
			found = _items.ToArray()
		End SyncLock
		For Each item As TResult In found
			unselected.SetItem(GetType(TResult), item.FileName, Not item.Checked)
			If item.Checked Then RemoveItem(Me, item)
		Next
		unselected.Save()
	End Sub
End Class
