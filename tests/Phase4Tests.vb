Imports QuavaTro

''' <summary>
''' The degree overview step runs after Phases 1 and 3, on their tiles and mosaic files.
''' </summary>
Public Class Phase4Tests
    <Fact>
    Public Sub MakesOneOverviewAWholeDegreeWithItsMosaicFiles()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            Phase1(form, dialogs)
            Phase3(form, dialogs, "Oklahoma")
            dialogs.Answer("OK")
            form.Button8.PerformClick()
            Assert.Contains("Degree Overview Mosaicing complete", dialogs.Said.Last())
        End Using
        Dim tile As String = Path.Combine(output, "35097-D51.tif")
        ' The tile lies between 35 and 36 N and between 98 and 97 W, so it is the only line in
        ' that degree's list.
        Assert.Equal({tile}, File.ReadAllLines(Path.Combine(output, "Lon98_Lat35.txt")))
        Dim folder As String = Path.Combine(output, "DegreeOverviews")
        Dim overview As String() = Info(Path.Combine(folder, "Lon98_Lat35.tif"))
        Assert.Contains("    ID[""EPSG"",4326]]", overview)
        ' The overview's pixel is 16 tile pixels: 16 × 0.00008998230948 = 0.00143971695168
        ' degrees.
        Assert.Contains("Pixel Size = (0.001439716951680,-0.001439716951680)", overview)
        Assert.Contains(overview, Function(line) line.Trim().StartsWith("Overviews:"))
        Assert.Equal("EPSG:4326", Tool("gdalsrsinfo", "-o epsg", Path.Combine(folder, "mosaic.prj")).Trim())
        Assert.Contains("Feature Count: 1" & vbLf, Tool("ogrinfo", "-al -so", Path.Combine(folder, "mosaic.shp")))
        Dim properties As String() = File.ReadAllLines(Path.Combine(folder, "mosaic.properties"))
        ' The coverage name gets "_DegreeOverviews" added, and the count covers the single degree
        ' file.
        Assert.Equal({"Name=Oklahoma_DegreeOverviews", "NumFiles=1"}, {properties(0), properties(4)})
    End Sub
End Class
