Imports QuavaTro

''' <summary>
''' Phase 3 reads the tiles that Phase 1 wrote; Phase 2 is not needed first.
''' </summary>
Public Class Phase3Tests
    <Fact>
    Public Sub WritesTheMosaicFilesOfTheTiles()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            Phase1(form, dialogs)
            Phase3(form, dialogs, "Oklahoma")
        End Using
        Dim tile As String = Path.Combine(output, "35097-D51.tif")
        ' With -al, ogrinfo prints every feature of every layer, so the tile's location field
        ' appears in the output.
        Dim index As String = Tool("ogrinfo", "-al", Path.Combine(output, "mosaic.shp"))
        Assert.Contains("Feature Count: 1" & vbLf, index)
        ' The location is the answered UNC path "/" put in front of the tile's full path.
        Assert.Contains("location (String) = /" & tile & vbLf, index)
        Assert.Equal("EPSG:4326", Tool("gdalsrsinfo", "-o epsg", Path.Combine(output, "mosaic.prj")).Trim())
        Dim properties As String() = File.ReadAllLines(Path.Combine(output, "mosaic.properties"))
        ' This is the tile's pixel size in degrees, the 10 m of the source image.
        Dim pixel As Double = 0.000089982309480
        ' Substring(7) drops "Levels=". Each space-separated pair is an x,y resolution.
        Dim levels As Double()() = properties(1).Substring(7).Trim().Split(" "c).Select(Function(pair) pair.Split(","c).Select(Function(size) CDbl(size)).ToArray()).ToArray()
        Assert.Equal(7, levels.Length)
        For level As Integer = 0 To 6
            ' Each level doubles the pixel size. Level 6 is 64 times 0.00008998 degrees, about
            ' 0.00576.
            Assert.Equal(pixel * 2 ^ level, levels(level)(0), 12)
            Assert.Equal(pixel * 2 ^ level, levels(level)(1), 12)
        Next
        ' The tile's corners: Envelope2D=west,south east,north.
        Dim bounds As Double() = properties(3).Substring(11).Split(","c, " "c).Select(Function(value) CDbl(value)).ToArray()
        ' West and north are the tile's origin from Phase 1. The other two lie 699 pixels away:
        ' 699 × 0.0000899823 = 0.0628976 degrees, so east is -97.562725 + 0.0628976 = -97.4998274
        ' and south is 35.500225 − 0.0628976 = 35.4373274.
        Dim corners As Double() = {-97.562725, 35.4373273, -97.4998273, 35.500225}
        For corner As Integer = 0 To 3
            Assert.Equal(corners(corner), bounds(corner), 6)
        Next
        ' These fixed lines come between the Levels and Envelope2D lines checked above.
        Assert.Equal({"Name=Oklahoma", "LevelsNum=7", "NumFiles=1", "AbsolutePath=true"}, {properties(0), properties(2), properties(4), properties(5)})
    End Sub

    <Fact>
    Public Sub AnEmptyCoverageNameDoesNothing()
        Dim output As String = NewFolder()
        Using dialogs As New Dialogs, form As Form1 = Start(NewFolder(), output)
            ' The empty name is typed and OK is clicked, so Said(0) is the name prompt and Said(1)
            ' the message that follows.
            dialogs.Answer("OK", "").Answer("OK")
            form.Button6.PerformClick()
            Assert.Contains("Exiting. Nothing done.", dialogs.Said(1))
        End Using
        ' Nothing was written, not even the mosaic files.
        Assert.Empty(Directory.GetFiles(output))
    End Sub
End Class
