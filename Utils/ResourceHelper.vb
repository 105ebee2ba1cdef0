' Loads icons and bitmaps from embedded manifest resources and caches each one by its resource
' name, fits images onto a square canvas and converts HSV values to Color. Initialize must run
' before GetIcon or GetImage, because both read from the stored assembly and build names from the
' stored prefixes. GetImageFromAssembly shares the picture cache but keys it by the caller's full
' name. Cached objects go to every caller as the same instance, so callers must not dispose them.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.IO
Imports Localizator

Public Module ResourceImages
    Private oAssembly As Assembly
    Private sAssemblyName As String
    ''' <summary>
    ''' GetImage uses this as its name prefix instead of sAssemblyName; when it is Nothing, GetImage
    ''' returns Nothing.
    ''' </summary>
    Private m_sSpecialResourceExtension As String
    Public Sub Initialize(ByVal asm As Assembly, ByVal sAssemblyName As String, ByVal sSpecialResourceExtension As String)
        oAssembly = asm
        asm.GetManifestResourceNames()
        ' Qualified with the module name because the parameter shadows the field of the same name.
        ResourceImages.sAssemblyName = sAssemblyName
        m_sSpecialResourceExtension = sSpecialResourceExtension
    End Sub
    'lazy loading, because loading an icon for a button otherwise leaks memory
    Public Function GetIcon(ByVal name As String) As Icon
        Try
            ' For example, assembly name App and name save.ico give App.save.ico, which serves as
            ' both the cache key and the manifest resource name.
            Dim sFullName As String = String.Format("{0}.{1}", sAssemblyName, name)
            Dim resIcon As Icon
            If m_DictIcons.TryGetValue(sFullName, resIcon) Then
                Return resIcon
            End If
            Dim resStream As Stream = oAssembly.GetManifestResourceStream(sFullName)
            If resStream IsNot Nothing Then
                resIcon = New Icon(resStream)
                resStream.Close()
                m_DictIcons(sFullName) = resIcon
                Return resIcon
            Else
                ' This exception is caught just below and wrapped again, so callers get an outer
                ' exception whose InnerException holds this message.
                Throw New Exception(SG.Tr(SG.Tr("Resource: ", 2545), 2545) & name & SG.Tr("não encontrado ", 2546))
            End If
        Catch exc As Exception
            Throw New Exception(SG.Tr(SG.Tr("Resource: ", 2545), 2545) & name & SG.Tr(" não encontrado ", 2546), exc)
        End Try
    End Function
    Public Function GetImage(ByVal name As String) As Image
        Try
            If m_sSpecialResourceExtension Is Nothing Then
                Return Nothing
            End If
            Dim sFullName As String = String.Format("{0}.{1}", m_sSpecialResourceExtension, name)
            Dim picture As Image
            If m_DictPics IsNot Nothing AndAlso m_DictPics.TryGetValue(sFullName, picture) Then
                Return picture
            End If
            Dim resStream As Stream = oAssembly.GetManifestResourceStream(sFullName)
            If resStream IsNot Nothing Then
                ' A Bitmap needs its source stream open for as long as it lives, so this copy
                ' frees the cached picture from the stream closed below.
                Using original As New Bitmap(resStream)
                    picture = New Bitmap(original)
                End Using
                resStream.Close()
                m_DictPics(sFullName) = picture
                Return picture
            Else
                Throw New Exception(String.Format(StringTable.Get("", 1), SG.Tr(StringTable.Get("", 4), 2547), name, SG.Tr(StringTable.Get("", 0), 2546)))
            End If
        Catch exc As Exception
            Throw New Exception(SG.Tr(SG.Tr("Resource: ", 2547), 2547) & name & SG.Tr(" not found in ", 2546), exc)
        End Try
    End Function
    ''' <summary>
    ''' Takes a full manifest name with no prefix added, and stores the result in the same cache as
    ''' GetImage, so a name that matches an existing key returns that picture even when it came from
    ''' another assembly.
    ''' </summary>
    Public Function GetImageFromAssembly(ByVal oAssembly As Assembly, ByVal name As String) As Image
        Try
            Dim picture As Image
            If m_DictPics.TryGetValue(name, picture) Then
                Return picture
            End If

            Dim resStream As Stream = oAssembly.GetManifestResourceStream(name)
            If resStream IsNot Nothing Then
                Using original As New Bitmap(resStream)
                    picture = New Bitmap(original)
                End Using
                resStream.Close()
                m_DictPics(name) = picture
                Return picture
            Else
                Throw New Exception(String.Format("Resource: {0} not found in {1}", name, ResourceImages.oAssembly))
            End If

        Catch exc As Exception
            Throw New Exception(String.Format("Resource: {0} not found in {1}", name, ResourceImages.oAssembly), exc)
        End Try
    End Function
    ''' <summary>
    ''' Fits the image inside an iSize square, keeps its aspect ratio and centres it; for example,
    ''' 200x100 at iSize 64 gives 64x32 drawn at (0,16), with transparent bands above and below, and
    ''' the caller owns the new bitmap.
    ''' </summary>
    Public Function ResizeImage(ByVal imgToResize As Image, ByVal iSize As Integer) As Image
        'Get the image current width
        Dim sourceWidth As Integer = imgToResize.Width
        'Get the image current height
        Dim sourceHeight As Integer = imgToResize.Height

        Dim destWidth, destHeight As Integer
        If sourceWidth > sourceHeight Then
            destWidth = iSize
            destHeight = CInt(Math.Truncate(CSng(sourceHeight) / CSng(sourceWidth) * iSize))
        Else
            destHeight = iSize
            destWidth = CInt(Math.Truncate(CSng(sourceWidth) / CSng(sourceHeight) * iSize))
        End If
        'Create the new image in memory
        Dim bmPhoto As Bitmap = New Bitmap(iSize, iSize)
        Using grPhoto As Graphics = Graphics.FromImage(bmPhoto)
            'Set the resolution of the new image
            grPhoto.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High
            'Copy the image from the file and save it into the new memory image
            grPhoto.DrawImage(imgToResize, (iSize - destWidth) \ 2, (iSize - destHeight) \ 2, destWidth, destHeight)
        End Using
        Return bmPhoto
    End Function

    Private ReadOnly m_DictPics As New Dictionary(Of String, Image)
    Private ReadOnly m_DictIcons As New Dictionary(Of String, Icon)
    ''' <summary>
    ''' Expects h in degrees, s from 0 to 1 and v already on the 0 to 255 scale, since v goes
    ''' straight into Color.FromArgb; a hue below 0 or above 360 matches no sector and gives black.
    ''' </summary>
    Public Function HsvToColor(ByVal h As Double, ByVal s As Double, ByVal v As Double) As Color
        Dim r As Double = 0
        Dim g As Double = 0
        Dim b As Double = 0

        If s = 0 Then
            ' If s is 0, all colors are the same.
            ' This is some flavor of gray.
            r = v
            g = v
            b = v
        Else
            Dim p As Double
            Dim q As Double
            Dim t As Double

            Dim sectorNumber As Integer
            Dim sectorPos As Double

            ' The color is between in a sector of the color circle between
            ' two primary colors, and the sectorPos tells us where.
            ' the sectorNumber will tell us which.
            If h = 360 Then
                ' 360 is the same hue as 0; without this step h/60 would be 6, which matches no
                ' sector.
                h = 0
            End If

            h /= 60
            ' For example, h=90, s=1, v=255 gives h=1.5, sector 1, sectorPos 0.5, p=0 and q=127.5,
            ' so the result is r=127, g=255, b=0.
            sectorNumber = CInt(Math.Truncate(h))
            sectorPos = h - sectorNumber

            p = v * (1 - s)
            q = v * (1 - (s * sectorPos))
            t = v * (1 - (s * (1 - sectorPos)))

            ' The color is between in a sector of the color circle between
            ' two primary colors, and the sectorPos tells us where.
            ' The sectorType will tell us which.
            Select Case sectorNumber
                Case 0
                    r = v
                    g = t
                    b = p
                    Exit Select
                Case 1
                    r = q
                    g = v
                    b = p
                    Exit Select
                Case 2
                    r = p
                    g = v
                    b = t
                    Exit Select
                Case 3
                    r = p
                    g = q
                    b = v
                    Exit Select
                Case 4
                    r = t
                    g = p
                    b = v
                    Exit Select
                Case 5
                    r = v
                    g = p
                    b = q
                    Exit Select
            End Select
        End If
        ' Components are truncated, not rounded.
        Return Color.FromArgb(CInt(Math.Truncate(r)), CInt(Math.Truncate(g)), CInt(Math.Truncate(b)))
    End Function
End Module

Public Class ResourceStreams
    ''' <summary>
    ''' When the name is not found, GetManifestResourceStream returns Nothing, which is passed back
    ''' as it is; only thrown errors are wrapped, and the caller must dispose any stream it gets.
    ''' </summary>
    Public Shared Function OpenResourceStream(ByVal oAssembly As Assembly, ByVal name As String) As Stream
        Try
            Return oAssembly.GetManifestResourceStream(name)
        Catch exc As Exception
            Throw New Exception(String.Format(StringTable.Get("", 3), name), exc)
        End Try
    End Function
End Class
