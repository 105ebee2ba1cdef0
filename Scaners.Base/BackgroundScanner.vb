Imports System.Threading
Imports Localizator

''' <summary>
''' Runs a subclass's Execute on the caller's thread, on a new background thread or on a pool
''' thread, and reports through the StatusChanged, ProgressChanged and Finished events. One running
''' flag is set by Run and cleared by Stop or Notify. The scan ends early only when CheckCancelled
''' sees that flag clear and throws AbortException. Each run is listed in ScanRegistry while it
''' lasts.
''' </summary>
Public MustInherit Class BackgroundScanner(Of TResult As EventArgs)
	Implements IEventNotifier(Of TResult), IScanJob

	Private running As Boolean

	Private task As Thread

	Private useThreadPoolValue As Boolean

	Private statusValue As String

	Public Event Finished As EventHandler Implements IEventNotifier(Of TResult).Finished

	Public Event ProgressChanged As EventHandler(Of TResult) Implements IEventNotifier(Of TResult).ProgressChanged

	Public Event StatusChanged As EventHandler Implements IEventNotifier(Of TResult).StatusChanged

	Protected MustOverride Sub Execute()

	Protected Property UseThreadPool As Boolean
		Private Get
			Return useThreadPoolValue
		End Get
		Set(ByVal value As Boolean)
			useThreadPoolValue = value
		End Set
	End Property

	Protected Sub SetStatus(ByVal message As String)
		Try
			' The lock covers only the write; the event is raised outside it, and handler
			' exceptions are logged, not rethrown.
			SyncLock Me
				Status = message
			End SyncLock
			RaiseEvent StatusChanged(Me, EventArgs.Empty)
		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
		End Try
	End Sub

	Public Property Status As String Implements IEventNotifier(Of TResult).Status
		Get
			Return statusValue
		End Get
		Private Set(ByVal value As String)
			statusValue = value
		End Set
	End Property

	Public Sub Run(ByVal runInThread As Boolean) Implements IEventNotifier(Of TResult).Run
		running = True
		If runInThread Then
			' Subclasses set this before calling Run; its getter is private to this class.
			If UseThreadPool Then
				ThreadPool.QueueUserWorkItem(AddressOf StartInThread)
			Else
				Dim t As Thread = New Thread(AddressOf StartInThread)
				t.IsBackground = True
				t.Priority = ThreadPriority.Normal
				t.Start()
			End If
		Else
			' Here Run returns only after Execute has ended and Finished has been raised.
			StartInThread(Nothing)
		End If
	End Sub

	Public Sub Notify() Implements IEventNotifier(Of TResult).Notify
		running = False
	End Sub

	Public Property IsRunning As Boolean Implements IEventNotifier(Of TResult).IsRunning
		Get
			Return running
		End Get
		Set(ByVal value As Boolean)
			running = value
		End Set
	End Property

	Public Sub [Stop]() Implements IScanJob.Stop
		Notify()
	End Sub

	Public Function GetThread() As Thread Implements IScanJob.GetThread
		Return task
	End Function

	Private Sub StartInThread(ByVal state As Object)
		Try
			task = Thread.CurrentThread
			ScanRegistry.Add(Me)
			Execute()
			SetStatus(SG.Tr("Scan stopping by user", 2181))
		Catch ex As AbortException
			Call SetStatus(If(ex.StoppedByUser, SG.Tr("Scan stopping by user", 2181), SG.Tr("Scan aborting by application shutdown", 2182)))
		Finally
			' This cleanup runs on every exit, including other exceptions, which propagate
			' afterwards. IsRunning already reads False when Finished handlers run.
			ScanRegistry.Remove(Me)
			task = Nothing
			running = False
			RaiseEvent Finished(Me, EventArgs.Empty)
		End Try
	End Sub

	Protected Sub CheckCancelled()
		If Not running Then Throw New AbortException()
		' Sleep(0) gives up the rest of the time slice, so a tight scan loop lets other threads
		' run.
		Thread.Sleep(0)
	End Sub

	Protected Sub ReportProgress(ByVal result As TResult)
		RaiseEvent ProgressChanged(Me, result)
	End Sub
End Class
