Imports System.Text.RegularExpressions
Imports Utils

Public Class ResourceTests
    <Test>
    Public Sub IconsImagesAndStreamsComeFromTheAssembly()
        Dim asm As Reflection.Assembly = GetType(ResourceTests).Assembly
        ' Resources are looked up under the "TestRes" prefix, as the stream names below show.
        ResourceImages.Initialize(asm, "TestRes", "TestRes")
        Assert.AreEqual(16, ResourceImages.GetIcon("app.ico").Width)
        Assert.AreEqual(New Size(40, 20), ResourceImages.GetImage("wide.png").Size)
        ' A missing icon or image throws, whereas a missing stream returns Nothing.
        Assert.Throws(Of Exception)(Sub() ResourceImages.GetIcon("missing.ico"))
        Assert.Throws(Of Exception)(Sub() ResourceImages.GetImage("missing.png"))
        Assert.IsNotNull(ResourceStreams.OpenResourceStream(asm, "TestRes.wide.png"))
        Assert.IsNull(ResourceStreams.OpenResourceStream(asm, "TestRes.missing.png"))
    End Sub

    <Test>
    Public Sub ResizeFitsThePictureIntoTheSquareKeepingItsShape()
        ResourceImages.Initialize(GetType(ResourceTests).Assembly, "TestRes", "TestRes")
        ' The 40x20 image is scaled by 10/40 to 10x5 and centred in a 10x10 square, leaving about
        ' 2.5 empty rows above and below, so row 4 lands in the picture.
        Dim square As Bitmap = DirectCast(ResourceImages.ResizeImage(ResourceImages.GetImage("wide.png"), 10), Bitmap)
        Assert.AreEqual(New Size(10, 10), square.Size)
        Assert.AreEqual(0, square.GetPixel(5, 0).A) ' the 2:1 picture leaves the top and bottom empty
        Assert.AreEqual(Color.Red.ToArgb(), square.GetPixel(5, 4).ToArgb())
    End Sub

    <Test>
    Public Sub HsvToColorCoversGreyAndTheHues()
        ' Zero saturation gives grey at the given value, whatever the hue.
        Assert.AreEqual(Color.FromArgb(128, 128, 128), ResourceImages.HsvToColor(200, 0, 128))
        ' Hue 360 wraps round to pure red.
        Assert.AreEqual(Color.FromArgb(255, 0, 0), ResourceImages.HsvToColor(360, 1, 255))
        Assert.AreEqual(Color.FromArgb(0, 255, 0), ResourceImages.HsvToColor(120, 1, 255))
        Assert.AreEqual(Color.FromArgb(0, 0, 255), ResourceImages.HsvToColor(240, 1, 255))
        ' Between 300 and 360 red stays 255 while blue falls from 255 to 0; at 330 that is 127.5,
        ' kept as 127.
        Assert.AreEqual(Color.FromArgb(255, 0, 127), ResourceImages.HsvToColor(330, 1, 255))
    End Sub
End Class

Public Class SystemHelperTests
    <Test>
    Public Sub VersionDetectorNamesAnUnknownSystem()
        ' Off Windows the detector finds no known version and is not Vista.
        Assert.AreEqual("Unknown OS", WindowsVersionDetector.GetWindowsVersionName())
        Assert.IsFalse(WindowsVersionDetector.IsWindowsVista())
    End Sub

    <Test>
    Public Sub DirectoryCleanerDeletesFilesAndKeepsFolders()
        Dim root As String = Path.GetFullPath("cleaned")
        Directory.CreateDirectory(Path.Combine(root, "a", "b"))
        File.WriteAllText(Path.Combine(root, "top.txt"), "x")
        File.WriteAllText(Path.Combine(root, "a", "b", "deep.txt"), "x")
        ' Files are removed at every depth while the folders, including the nested a\b, remain.
        DirectoryCleaner.DeleteFilesRecursively(root)
        Assert.IsEmpty(Directory.GetFiles(root, "*", SearchOption.AllDirectories))
        Assert.IsTrue(Directory.Exists(Path.Combine(root, "a", "b")))
    End Sub

    <Test>
    Public Sub BinarySerializerRoundTrips()
        Dim items As New List(Of String) From {"HKCU\Run\one", "two"}
        Assert.AreEqual(items, BinarySerializer.Deserialize(BinarySerializer.Serialize(items)))
    End Sub

    <Test>
    Public Sub MachineIdIsTheProcessorIdOfThisMachine()
        Assert.AreNotEqual("wjknkf4ttlf7436d", MachineIdReader.MachineId)
        ' The id must be exactly sixteen upper-case hexadecimal digits.
        StringAssert.IsMatch("^[0-9A-F]{16}$", MachineIdReader.MachineId)
    End Sub
End Class
