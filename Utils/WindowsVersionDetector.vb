''' <summary>
''' Maps Environment.OSVersion's platform name and version numbers to a Windows release name, and
''' falls back to a localized "Unknown OS" text when nothing matches. Each Is helper compares that
''' name with one exact string, so IsWindows98 is False on build 2222, which is named "Windows 98
''' Second Edition".
''' </summary>
Public Class WindowsVersionDetector
    Public Shared Function IsWindows98() As Boolean
        Return GetWindowsVersionName() = "Windows 98"
    End Function
    Public Shared Function IsWindowsVista() As Boolean
        Return GetWindowsVersionName() = "Windows Vista"
    End Function
    Public Shared Function IsWindowsServer2008() As Boolean
        Return GetWindowsVersionName() = "Windows Server 2008"
    End Function
    Public Shared Function IsWindows95() As Boolean
        Return GetWindowsVersionName() = "Windows 95"
    End Function
    Public Shared Function IsWindows2000() As Boolean
        Return GetWindowsVersionName() = "Windows 2000"
    End Function
    Public Shared Function GetWindowsVersionName() As String
        Dim os As OperatingSystem = Environment.OSVersion
        ' The platform is matched by its enum name, so 9x and NT systems take separate branches
        ' and any other platform goes straight to the fallback.
        Select Case os.Platform.ToString()
            Case "Win32Windows"
                Select Case os.Version.Minor
                    Case 0
                        Return "Windows 95"
                    Case 10
                        If os.Version.Build = 2222 Then
                            Return "Windows 98 Second Edition"
                        Else
                            Return "Windows 98"
                        End If
                    Case 90
                        Return "Windows ME"
                End Select
            Case "Win32NT"
                Select Case os.Version.Major
                    Case 3
                        Return "Windows NT 3.51"
                    Case 4
                        Return "Windows NT 4.0"
                    Case 5
                        Select Case os.Version.Minor
                            Case 0
                                Return "Windows 2000"
                            Case 1
                                Return "Windows XP"
                            Case 2
                                Return "Windows Server 2003"
                        End Select
                    Case 6
                        Select Case os.Version.Minor
                            Case 0
                                ' A missing ProductType value gives the "WinNT" default and so
                                ' Vista, while any other text gives Server 2008; a missing key
                                ' makes Registry.GetValue return Nothing, which does not equal
                                ' "WinNT" and also reads as Server 2008.
                                If CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\ProductOptions", "ProductType", "WinNT")) <> "WinNT" Then Return "Windows Server 2008"
                                Return "Windows Vista"
                            ' Version 6.1 is always "Windows 7" here, since only minor 0 checks
                            ' for a server.
                            Case 1
                                Return "Windows 7"
                            Case 2
                                Return "Windows 8"
                        End Select
                End Select
                ' Unmatched numbers, such as major 10, leave the Select and reach the fallback.
                Exit Select
        End Select

        Return Localizator.SG.Tr("Unknown OS", 2549)
    End Function
End Class
