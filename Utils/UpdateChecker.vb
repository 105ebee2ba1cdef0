Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

''' <summary>
''' Reads an XML feed, filters its entries against this build's version, platform and beta flag, and
''' publishes each remaining entry as a LinkNotice.
''' </summary>
Public Class UpdateChecker
    Private ReadOnly _product As String
    Private ReadOnly _beta As Boolean
    Private ReadOnly _channel As String
    Private ReadOnly _url As String
    Private ReadOnly _currentVersion As Integer
    Private ReadOnly _platform As String

    Public Sub New(ByVal sProduct As String, ByVal bBeta As Boolean, ByVal sChannel As String, ByVal sUrl As String, ByVal iCurrentVersion As Integer, ByVal sPlatform As String)
        Me._product = sProduct
        Me._beta = bBeta
        Me._channel = sChannel
        Me._url = sUrl
        Me._currentVersion = iCurrentVersion
        Me._platform = sPlatform
    End Sub

    Public Sub CheckForUpdates()
        Try
            ' Any failure in the download or in the entry loop is written to the log file and ends
            ' the check; notices published before it stay published.
            DownloadUpdateLatestVersion()
        Catch exc As Exception
            LogMessage(String.Concat("Error:", exc))
        End Try
    End Sub

    Private Sub DownloadUpdateLatestVersion()
        Dim culture As System.IFormatProvider = _
                New CultureInfo("en-US", True)

        Dim sRequest As String = String.Format(_url)
        Dim request As WebRequest = WebRequest.Create(sRequest)
        Dim response As WebResponse = request.GetResponse()
        Using respStream As Stream = response.GetResponseStream()
            ' The body is decoded as ASCII, so any byte above 127 becomes a question mark.
            Using reader As StreamReader = New StreamReader(respStream, Encoding.ASCII)

                Dim sXmlStream As String = reader.ReadToEnd()
                If Not String.IsNullOrEmpty(sXmlStream) Then
                    Dim xmlDoc As New XmlDocument()
                    ' With no resolver, the document loads without fetching any external resource
                    ' it refers to.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.LoadXml(sXmlStream)


                    ' ChildNodes(0) is the document's first node, so the feed's root element must
                    ' come first; an XML declaration ahead of it has no children and yields no
                    ' entries.
                    For Each curNode As XmlNode In xmlDoc.ChildNodes(0)
                        If curNode.NodeType <> XmlNodeType.Comment Then
                            ' A missing child element makes the indexer return Nothing and
                            ' InnerText throw, which ends the whole check instead of skipping the
                            ' entry.
                            Dim sTitle As String = curNode(StringTable.Get("", 5)).InnerText
                            Dim sDate As String = curNode(StringTable.Get("", 0)).InnerText
                            Dim sLink As String = curNode(StringTable.Get("", 7)).InnerText
                            Dim sFooter As String = curNode(StringTable.Get("", 7)).InnerText
                            Dim sUrl As String = curNode(StringTable.Get("", 4)).InnerText
                            Dim sDetail As String = curNode(StringTable.Get("", 8)).InnerText
                            Dim sPriority As String = curNode(StringTable.Get("", 1)).InnerText
                            Dim sDismissible As String = curNode(StringTable.Get("", 5)).InnerText

                            'version
                            If curNode("version") IsNot Nothing Then
                                Dim iVersion As Integer = Integer.Parse(curNode("version").InnerText, culture)
                                Dim sVersionType As String = If(curNode("versionvs") Is Nothing, "single", curNode("versionvs").InnerText)
                                ' AndAlso binds tighter than OrElse, so with current version 5,
                                ' "single" 5 passes, "<" 6 passes but "<" 5 is skipped, and ">" 4
                                ' passes; any other versionvs text never skips an entry.
                                If (sVersionType = "single") AndAlso (iVersion <> _currentVersion) OrElse _
                                    ((sVersionType = "<") AndAlso (_currentVersion >= iVersion)) OrElse _
                                    ((sVersionType = ">") AndAlso (_currentVersion <= iVersion)) Then
                                    Continue For
                                End If
                            End If

                            'platform
                            If curNode("platform") IsNot Nothing Then
                                Dim sUpdatePlatform As String = curNode("platform").InnerText
                                ' Platforms are compared without regard to case.
                                If sUpdatePlatform.ToLower() <> _platform.ToLower() Then
                                    Continue For
                                End If
                            End If

                            'Beta
                            If curNode("beta") IsNot Nothing Then
                                ' Boolean.Parse takes "true" or "false" in any case and throws on
                                ' other text such as "1".
                                Dim bIsBeta As Boolean = Boolean.Parse(curNode("beta").InnerText)
                                ' A beta build skips entries marked beta, and a non-beta build
                                ' skips entries marked stable.
                                If bIsBeta AndAlso _beta Then
                                    Continue For
                                End If
                            End If

                            'Stable
                            If curNode("stable") IsNot Nothing Then
                                Dim bIsStable As Boolean = Boolean.Parse(curNode("stable").InnerText)
                                If (bIsStable) AndAlso Not _beta Then
                                    Continue For
                                End If
                            End If
                            CreateUpdate(sTitle, sDate, sLink, sFooter, sUrl, sDetail, sPriority, sDismissible)
                        End If
                    Next
                End If
            End Using
        End Using
    End Sub

    Private Sub CreateUpdate(ByVal sTitle As String, ByVal sDate As String, ByVal sLink As String, ByVal sFooter As String, ByVal sUrl As String, ByVal sDetail As String, ByVal sPriority As String, ByVal sDismissible As String)
        Try
            ' The link texts "beta" and "useless" only write a class value named from the current
            ' version, and publish nothing.
            If sLink.ToLower() = "beta" Then
                RegistrySettings.SetClassValue(Of String)(String.Concat(StringTable.Get("", 0), _currentVersion), StringTable.Get("", 3))
                Return
            ElseIf sLink.ToLower() = "useless" Then
                RegistrySettings.SetClassValue(Of String)(String.Concat(StringTable.Get("", 7), _currentVersion), "")
                Return
            End If
            Dim oFormat As System.IFormatProvider = _
                New CultureInfo("en-US", True)

            ' Parsing with en-US reads numeric dates month first.
            Dim datAdded As DateTime = DateTime.Parse(sDate, oFormat)

            ' Any integer becomes a LogLevel; no range check is made.
            Dim iPriority As Integer = Integer.Parse(sPriority, oFormat)
            Dim bDismissible As Boolean = Boolean.Parse(sDismissible)
            ' The entry's link becomes the notice's update-site address, and its url becomes the
            ' notice's Url.
            NoticeDispatcher.Publish( _
                New LinkNotice(sTitle, CType(iPriority, LogLevel), sUrl, sDetail, _
                               sLink, sFooter, bDismissible, datAdded))
        Catch exc As Exception
            ' This catch is local to one entry, so a bad date, priority or flag drops only that
            ' entry and the loop goes on.
            LogMessage(String.Concat("Error: ", exc))
        End Try
    End Sub

End Class
