Imports System.Drawing
Imports System.Windows.Forms
Imports Localizator

Partial Public Class ResultsPanel(Of TResult As {EventArgs, IFileItem})
	Private ReadOnly _hostControl As Control
	Public _actionButton As Control
	Public _countLabel As Label
	Public _toggleButton As Control
	''' <summary>
	''' Shared between the scanner's event thread and the UI. Count, HandleActionClick and
	''' Scanner_ItemFound lock on the list itself.
	''' </summary>
	Public _items As List(Of TResult)

	Private isAdded As Boolean
	Private _scanner As IEventNotifier(Of TResult)
	''' <summary>
	''' Records whether BeginScan disabled the host, so EndScan re-enables it only in that case.
	''' </summary>
	Private _lockHost As Boolean
	Public Tag As Object
	Public DisplayLabel As Label

	Private _statusText As String
	Private _appDataDir As String
	''' <summary>
	''' Time of the last status-label refresh, used to throttle refreshes to one per 50 ms.
	''' </summary>
	Private lastUpdateTime As Date = Date.Now
	Private ReadOnly _scanStartedText As String
	Private ReadOnly _scanStoppedText As String

	Public Event Clicked As EventHandler
	Public Event ScanCompleted As EventHandler
	Public Event ItemChanged As EventHandler(Of TResult)
	Public Event ItemsChanged As EventHandler(Of ItemListEventArgs(Of TResult))

	''' <summary>
	''' Builds on the shorter constructor, then wires the toggle button. The toggle follows the
	''' action button's Enabled state, and a click raises ItemsChanged with the current list.
	''' </summary>
	Public Sub New(ByVal host As Control, ByVal actionButton As Control, ByVal statusLabel As Label,
                   ByVal scanner As IEventNotifier(Of TResult), ByVal toggleButton As Control,
                   ByVal appDataDir As String)
		Me.New(host, actionButton, statusLabel, scanner, appDataDir)
		_toggleButton = toggleButton
		_appDataDir = appDataDir
		AddHandler _toggleButton.Click, AddressOf ToggleButton_Click
		AddHandler _actionButton.EnabledChanged, AddressOf ActionButton_EnabledChanged
		toggleButton.Text = SG.Tr("Delete", 1308)
	End Sub

	''' <summary>
	''' Subscribes to the scanner's progress, finish and status events. Those handlers may run off
	''' the UI thread, which is why the item and label handlers marshal with Invoke.
	''' </summary>
	Public Sub New(ByVal host As Control, ByVal actionButton As Control, ByVal statusLabel As Label,
                   ByVal scanner As IEventNotifier(Of TResult), ByVal appDataDir As String)
		_scanStartedText = SG.Tr("Scanning ...", 2181)
		_scanStoppedText = SG.Tr("Scanning stopped by user ...", 2182)
		_hostControl = host
		_appDataDir = appDataDir
		_actionButton = actionButton
		DisplayLabel = statusLabel
		_scanner = scanner
		_items = New List(Of TResult)()
		AddHandler scanner.ProgressChanged, AddressOf Scanner_ItemFound
		AddHandler scanner.Finished, AddressOf Scanner_Finished
		AddHandler scanner.StatusChanged, AddressOf Scanner_StatusChanged
		Dim label As Label = New Label()
		label.TextAlign = ContentAlignment.MiddleCenter
		_countLabel = label

		AddHandler actionButton.Click, AddressOf ActionButton_Click
	End Sub

	Public ReadOnly Property HostControl As Control
		Get
			Return _hostControl
		End Get
	End Property

	Public Property IsScanActive As Boolean
		Get
			Return _scanner.IsRunning
		End Get
		Set(ByVal value As Boolean)
			_scanner.IsRunning = value
		End Set
	End Property

	Public ReadOnly Property Count As Integer
		Get
			SyncLock _items
				Return _items.Count
			End SyncLock
		End Get
	End Property

	Private Sub ActionButton_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
		_toggleButton.Enabled = _actionButton.Enabled
	End Sub

	Private Sub Scanner_StatusChanged(ByVal sender As Object, ByVal e As EventArgs)
		_statusText = _scanner.Status

		Try
			' Start and stop messages always show. Other statuses refresh the label only when more
			' than 50 ms have passed since the last refresh. For example, statuses at 0, 20 and 60
			' ms give refreshes at 0 and 60 ms.
			If _statusText = _scanStartedText OrElse _statusText = _scanStoppedText OrElse lastUpdateTime < Date.Now.AddMilliseconds(-50) Then
				lastUpdateTime = Date.Now
				UpdateStatusLabel()
			End If
		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
		End Try
	End Sub

	Private Sub UpdateStatusLabel()
		' Re-invokes itself on the label's thread. _statusText is read only then, so a later
		' status may be shown instead of the one that triggered the call.
		If DisplayLabel.InvokeRequired Then
			DisplayLabel.Invoke(New MethodInvoker(AddressOf UpdateStatusLabel))
			Return
		End If
		If DisplayLabel.IsDisposed Then Return
		DisplayLabel.Text = _statusText
	End Sub

	Private Sub RaiseClicked()
		RaiseEvent Clicked(Me, EventArgs.Empty)
	End Sub

	Private Sub Scanner_Stopped(ByVal sender As Object, ByVal e As EventArgs)
		isAdded = False
		RaiseEvent ScanCompleted(Me, Nothing)
	End Sub

	''' <summary>
	''' Runs on the action button's thread. It removes the item, disables the action button once the
	''' list is empty, and reports the item as deselected.
	''' </summary>
	Private Sub RemoveItem(ByVal sender As Object, ByVal item As TResult)
		If _actionButton.InvokeRequired Then
			_actionButton.Invoke(New MethodInvoker(Sub() RemoveItem(sender, item)))
			Return
		End If
		_items.Remove(item)

		_actionButton.Enabled = _items.Count > 0
		SetItemState(item, False)
	End Sub

	Private Sub ActionButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		HandleActionClick()
	End Sub

	''' <summary>
	''' Sets the count label, which is blank at zero. Only when ItemChanged has subscribers does it
	''' set item.Selected and raise the event; with none, Selected keeps its old value.
	''' </summary>
	Private Sub SetItemState(ByVal item As TResult, ByVal selected As Boolean)
		If _countLabel.InvokeRequired Then
			_countLabel.Invoke(New MethodInvoker(Sub() SetItemState(item, selected)))
			Return
		End If

		Dim itemCount As Integer = _items.Count
		_countLabel.Text = If(itemCount = 0, String.Empty, itemCount.ToString())

		If ItemChangedEvent IsNot Nothing Then
			item.Selected = selected
			RaiseEvent ItemChanged(Me, item)
		End If
	End Sub

	Private Sub Scanner_Finished(ByVal sender As Object, ByVal e As EventArgs)
		RaiseEvent ScanCompleted(Me, e)
	End Sub

	''' <summary>
	''' On the UI thread, adds the item under the lock, then checks it unless UnselectedItems
	''' remembers its file as unselected for this result type. It then enables the action button and
	''' reports the item as selected.
	''' </summary>
	Private Sub Scanner_ItemFound(ByVal sender As Object, ByVal item As TResult)
		If _actionButton.InvokeRequired Then
			_actionButton.Invoke(New MethodInvoker(Sub() Scanner_ItemFound(sender, item)))
			Return
		End If
		SyncLock _items
			_items.Add(item)
		End SyncLock
		item.Checked = Not UnselectedItems.GetInstance(_appDataDir).IsUnselected(GetType(TResult), item.FileName)

		_actionButton.Enabled = True
		SetItemState(item, True)
	End Sub

	''' <summary>
	''' Clears the previous results before starting the scanner. A foreground run disables the host
	''' control until EndScan.
	''' </summary>
	Public Sub BeginScan(ByVal foreground As Boolean)
		RaiseClicked()
		_lockHost = foreground

		If foreground Then HostControl.Enabled = False

		_items.Clear()
		_actionButton.Enabled = False
		_scanner.Run(foreground)
		_countLabel.Text = String.Empty
	End Sub

	''' <summary>
	''' Calls Notify on the scanner before re-enabling the host. An exception from either is logged
	''' to the event log and not rethrown.
	''' </summary>
	Public Sub EndScan()
		Try
			_scanner.Notify()
			If _lockHost Then HostControl.Enabled = True

		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
		End Try
	End Sub

	Private Sub ToggleButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		RaiseEvent ItemsChanged(Me, New ItemListEventArgs(Of TResult)(_items))
	End Sub
End Class
