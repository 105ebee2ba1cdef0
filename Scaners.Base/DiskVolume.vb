Imports Localizator
Imports System.Management

''' <summary>
''' Describes one logical disk by label, size and root path, with a shared cache of the disks found
''' through WMI.
''' </summary>
Public Class DiskVolume

	Private Shared _volumes As List(Of DiskVolume)

	Private ReadOnly _rootPath As String
	Private ReadOnly _totalBytes As Long
	Private _label As String
	Private _details As String

	Public Sub New(ByVal label As String, ByVal details As String, ByVal totalBytes As Long, ByVal rootPath As String)
		_label = label
		_details = details
		_totalBytes = totalBytes
		_rootPath = rootPath
	End Sub

	Public Property Label() As String
		Get
			' Falls back to a translated text when no volume name was supplied.
			If _label Is Nothing Then Return SG.Tr("Drive network", 2183)
			Return _label
		End Get
		Set(ByVal value As String)
			_label = value
		End Set
	End Property

	Public ReadOnly Property SizeText() As String
		Get
			' Gives the total size in gigabytes with two decimals, through
			' CleanerConfig.FormatGigabytes.
			Return CleanerConfig.FormatGigabytes(_totalBytes)
		End Get
	End Property

	Public ReadOnly Property TotalBytes() As Long
		Get
			Return _totalBytes
		End Get
	End Property

	Public ReadOnly Property RootPath() As String
		Get
			Return _rootPath
		End Get
	End Property

	Public ReadOnly Property FreeSpace() As Double
		Get
			Dim totalFreeBytes As Int64
			Dim freeBytesAvailable As Int64
			Dim totalNumberOfBytes As Int64
			' Asks the OS each time the property is read. It returns the fourth out value, the
			' total free bytes on the disk, or 0 when the call fails.
			If Not NativeMethods.GetDiskFreeSpaceEx(RootPath, freeBytesAvailable, totalNumberOfBytes, totalFreeBytes) Then
				Return 0
			End If
			Return totalFreeBytes
		End Get
	End Property

	Public Shared Function GetVolumes() As DiskVolume()
		Try
			' Locking on the type makes the first caller build the list while other callers wait.
			' Later calls return a new array copied from the cache without querying WMI again.
			SyncLock GetType(DiskVolume)
				If _volumes Is Nothing Then
					_volumes = New List(Of DiskVolume)()

					Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_LogicalDisk")
					For Each obj As ManagementBaseObject In searcher.Get()
						' An error on one disk skips just that disk; the loop goes on.
						Try
							Dim deviceId As String = ValueConverter.Cast(obj("DeviceID"))
							If deviceId Is Nothing Then
								Continue For
							End If
							' Keeps a disk only when its upper-cased DeviceID equals "A" or
							' contains "D"; for example, "D:" is kept and "C:" is skipped.
							If deviceId.ToUpper() = "A" OrElse deviceId.ToUpper().Contains("D") Then
								Dim name As String = ValueConverter.Cast(obj("VolumeName"))
								' A missing Size value is parsed as "0".
								Dim size As Long = Long.Parse(If(ValueConverter.Cast(obj("Size")), "0"))
								_volumes.Add(New DiskVolume(name, "", size, deviceId))
							End If
						Catch
						End Try
					Next
				End If
				Return _volumes.ToArray()
			End SyncLock
		Catch ex As Exception
			ErrorLogger.LogToEventLog(ex)
			' Logs the error and returns an empty array (upper bound -1).
			Return New DiskVolume(-1) {}
		End Try
	End Function

	Public Overrides Function ToString() As String
		Return String.Format(SG.Tr("{0} size:{1}", 2184), Label, SizeText)
	End Function
End Class
