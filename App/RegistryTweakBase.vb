#Region "Usings"
Imports Microsoft.Win32
#End Region

''' <summary>
''' Holds shared registry state and nested helpers that read and write values under _baseKey. Every
''' helper reaches the registry through these Shared fields, so _baseKey must be assigned before any
''' call.
''' </summary>
Public Class RegistryTweakBase
	''' <summary>
	''' Set by IsZeroValueMatch to each value name as it scans a key. Nothing else in this file
	''' reads it.
	''' </summary>
	Public Shared _lastValueName As String
	''' <summary>
	''' Handle opened by the most recent helper call. The readers close it in Finally. Because it is
	''' Shared, each call replaces whatever an earlier call left here.
	''' </summary>
	Public Shared _currentSubKey As RegistryKey
	''' <summary>
	''' Starts as Nothing. Until it is assigned a root key, each helper's first registry call throws
	''' NullReferenceException, which its Catch absorbs. Reads then return False, 0 or the text
	''' fallback, and writes do nothing.
	''' </summary>
	Public Shared _baseKey As RegistryKey = Nothing

#Region "Для bool значений"
	Public Class RegistryFlagHelper
		Public Shared Function IsFlagSet(ByVal subkey As String, ByVal name As String) As Boolean

			Try
				_currentSubKey = _baseKey.OpenSubKey(subkey)
				If _currentSubKey Is Nothing Then Return False

				Dim value = _currentSubKey.GetValue(name)

				If value Is Nothing Then Return False
				' True only for a stored 1. A missing key or value, any other number and any
				' exception all give False.
				If value = 1 Then
					Return True
				Else
					Return False
				End If
			Catch
				Return False
			Finally
				If _currentSubKey IsNot Nothing Then _currentSubKey.Close()
			End Try
		End Function

		''' <summary>
		''' When isFolderExist is False the registry is not touched and the result is False.
		''' </summary>
		Public Shared Function IsZeroValueMatch(ByVal isFolderExist As Boolean, ByVal subkey As String, ByVal name As String) As Boolean
			Dim isDisable As Boolean = False
			If isFolderExist Then
				Try
					_currentSubKey = _baseKey.OpenSubKey(subkey)
					If _currentSubKey Is Nothing Then Return False
					For Each n As String In _currentSubKey.GetValueNames()
						_lastValueName = n
						' Names are compared case-insensitively. A matching name that holds
						' something other than 0 does not stop the scan, and the loop then ends
						' with False.
						If _lastValueName.ToLower = name.ToLower Then If _currentSubKey.GetValue(name) = 0 Then Return True
					Next
					Return False
				Catch
					Return False
				Finally
					If _currentSubKey IsNot Nothing Then _currentSubKey.Close()
				End Try
			Else
				Return isDisable
			End If
		End Function

		Public Shared Sub SetFlag(ByVal subkey As String, ByVal name As String, ByVal isEnable As Boolean)
			Try
				' CreateSubKey opens the key or creates it, so enabling works on a fresh path.
				' Disabling deletes the value, and the False argument keeps DeleteValue from
				' throwing when the value is already absent.
				_currentSubKey = _baseKey.CreateSubKey(subkey)
				If isEnable Then
					_currentSubKey.SetValue(name, 1, RegistryValueKind.DWord)
				Else
					_currentSubKey.DeleteValue(name, False)
				End If
			Catch
			End Try
		End Sub

		Public Shared Sub SetZeroFlag(ByVal isFolderExist As Boolean, ByVal subkey As String, ByVal name As String, ByVal Disable As Boolean)
			Try
				If isFolderExist Then
					_currentSubKey = _baseKey.CreateSubKey(subkey)
					' Disable True writes 0 and False deletes the value, making this the
					' zero-valued counterpart of SetFlag. When isFolderExist is False nothing is
					' written.
					If Disable Then
						_currentSubKey.SetValue(name, 0, RegistryValueKind.DWord)
					Else
						_currentSubKey.DeleteValue(name, False)
					End If
				End If
			Catch
			End Try
		End Sub
	End Class
#End Region

#Region "Для string значений"
	Public Class RegistryStringHelper
		Public Shared Function IsStringValueEqual(ByVal subkey As String, ByVal name As String, ByVal value As String) As Boolean
			Try
				_currentSubKey = _baseKey.OpenSubKey(subkey)
				' When OpenSubKey cannot find the key, _currentSubKey stays Nothing and GetValue
				' throws into the Catch, giving False.
				Dim gKey = _currentSubKey.GetValue(name)
				If gKey Is Nothing Then Return False
				' Both sides are lowered, so "ABC" and "abc" count as equal. A Nothing comparison
				' value throws on ToLower and also ends in False.
				If CStr(gKey).ToLower = value.ToLower Then
					Return True
				Else
					Return False
				End If
			Catch
				Return False
			Finally
				If _currentSubKey IsNot Nothing Then _currentSubKey.Close()
			End Try
		End Function

		Public Shared Sub SetStringValue(ByVal subkey As String, ByVal name As String, ByVal value As String, ByVal Disable As Boolean)
			Try
				_currentSubKey = _baseKey.CreateSubKey(subkey)
				If Disable Then
					_currentSubKey.SetValue(name, value, RegistryValueKind.String)
				Else
					_currentSubKey.DeleteValue(name, False)
				End If
			Catch
			End Try
		End Sub
	End Class
#End Region

#Region "Для d-word значений"
	Public Class RegistryIntHelper
		Public Shared Function GetIntValue(ByVal subkey As String, ByVal name As String) As Integer
			Dim ret As Integer = 0
			Try
				_currentSubKey = _baseKey.OpenSubKey(subkey)
				' The two fallbacks differ. A missing value gives -1 from GetValue's default,
				' while a missing key throws and leaves ret at 0.
				ret = CInt(_currentSubKey.GetValue(name, -1))
			Catch
			Finally
				If _currentSubKey IsNot Nothing Then _currentSubKey.Close()
			End Try
			Return ret
		End Function

		Public Shared Sub SetIntValue(ByVal subkey As String, ByVal name As String, ByVal value As Integer)
			Try
				_currentSubKey = _baseKey.CreateSubKey(subkey)
				_currentSubKey.SetValue(name, value, RegistryValueKind.DWord)
			Catch
			End Try
		End Sub
	End Class
#End Region

#Region "Для string var"
	Public Class RegistryTextHelper
		Public Shared Function GetTextValue(ByVal subkey As String, ByVal name As String) As String
			Try
				_currentSubKey = _baseKey.OpenSubKey(subkey)
				' Return inside Try still runs Finally, so the key is closed before the text
				' reaches the caller.
				Return CStr(_currentSubKey.GetValue(name, ""))
			Catch
			Finally
				If _currentSubKey IsNot Nothing Then _currentSubKey.Close()
			End Try
			Return ""
		End Function

		Public Shared Sub SetTextValue(ByVal subkey As String, ByVal name As String, ByVal value As String)
			Try
				' Using disposes the key when the write ends, unlike the other setters, which
				' leave it in _currentSubKey.
				Using key As RegistryKey = _baseKey.CreateSubKey(subkey)
					key.SetValue(name, value, RegistryValueKind.String)
				End Using
			Catch
			End Try
		End Sub
	End Class
#End Region
End Class
