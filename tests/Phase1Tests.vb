Imports QuavaTro

Public Class Phase1Tests
    <Fact>
    Public Sub TilesAProjectedImageAndMovesItToCompleted()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            Phase1(form, dialogs)
            Assert.Contains("Ready to process folder", dialogs.Said(0))
            Assert.Equal(2, dialogs.Said.Count)
        End Using
        ' The image meets one cell: 35.4375 to 35.5 N, 97.5625 to 97.5 W. 10 m is 0.0000899823 degrees
        ' a pixel, so a tile is 695 pixels, and 2 more on each side for the overlap.
        Assert.Equal({Path.Combine(output, "35097-D51.tif")}, Directory.GetFiles(output))
        Dim tile As String() = Info(Path.Combine(output, "35097-D51.tif"))
        Assert.Contains("Size is 699, 699", tile)
        Assert.Contains("    ID[""EPSG"",4326]]", tile)
        Assert.Contains("Origin = (-97.562724955773703,35.500224955773696)", tile)
        Assert.Contains("    Computed Min/Max=0.000,200.000", tile)
        Assert.Equal({Path.Combine(input, "Completed", "utm.tif")}, Directory.GetFiles(input, "*", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub AsksForADefaultWhereAnImageHasNoProjection()
        Dim input As String = NewFolder(), output As String = NewFolder()
        Dim image As String = MakeImage(input, "plain.tif", "-bands 3 -burn 200")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            ' Cancel at the pixel size; a code that is not one; SKIP.
            dialogs.Answer("OK", "32614").Answer("Cancel").Answer("OK")
            dialogs.Answer("OK", "abc").Answer("OK").Answer("OK")
            dialogs.Answer("OK", "SKIP").Answer("OK").Answer("OK")
            For run As Integer = 1 To 3
                form.Button3.PerformClick()
            Next
            Assert.Contains(image, dialogs.Said(0))
            Assert.Contains("pixel size", dialogs.Said(1))
            Assert.Contains("Exiting. Nothing done.", dialogs.Said(2))
            Assert.Contains("Invalid EPSG Code", dialogs.Said(4))
            Assert.Contains("Exiting. Nothing done.", dialogs.Said(5))
            Assert.Contains("Tile Conversion Completed", dialogs.Said(8))
            Assert.Empty(Directory.GetFiles(output))
            Assert.True(File.Exists(image))
            ' The code given is the one the image is warped from: its tile lies where UTM 14N puts it,
            ' in pixels of the size given, 20 m.
            dialogs.Answer("OK", "32614").Answer("OK", "20").Answer("OK").Answer("OK")
            form.Button3.PerformClick()
            Assert.Equal(13, dialogs.Said.Count)
            Assert.Equal({Path.Combine(output, "35097-D51.tif")}, Directory.GetFiles(output))
            Assert.Contains("Size is 352, 352", Info(Path.Combine(output, "35097-D51.tif")))
            Assert.False(File.Exists(image))
            ' An image in degrees (EPSG:4326 has no PROJCS code) keeps its own 0.0001 degree pixels.
            Tool("gdal_create", "-of GTiff -outsize 100 100 -a_ullr -97.43 35.48 -97.42 35.47 -a_srs EPSG:4326 -bands 3 -burn 200", Path.Combine(input, "geo.tif"))
            dialogs.Answer("OK", "4326").Answer("OK").Answer("OK").Answer("OK")
            form.Button3.PerformClick()
            Assert.Contains("Tile Conversion Completed", dialogs.Said(16))
        End Using
        Assert.Contains("Size is 630, 630", Info(Path.Combine(output, "35097-D41.tif")))
    End Sub

    <Fact>
    Public Sub CancelAtReadyDoesNothing()
        Dim input As String = NewFolder(), output As String = NewFolder()
        Dim image As String = MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            dialogs.Answer("Cancel").Answer("OK")
            form.Button3.PerformClick()
            Assert.Contains("Exiting. Nothing done.", dialogs.Said(1))
        End Using
        Assert.Empty(Directory.GetFiles(output))
        Assert.True(File.Exists(image))
    End Sub
End Class
