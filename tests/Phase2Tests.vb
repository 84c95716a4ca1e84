Imports QuavaTro

Public Class Phase2Tests
    ' The overview sizes of each band, as gdalinfo lists them.
    Private Shared Function Overviews(ByVal tile As String()) As String()
        Return tile.Where(Function(line) line.Trim().StartsWith("Overviews:")).Select(Function(line) line.Trim()).ToArray()
    End Function

    <Fact>
    Public Sub CompressesImageryTilesAndAddsOverviews()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            Phase1(form, dialogs)
            dialogs.Answer("OK")
            form.Button4.PerformClick()
            Assert.Contains("Compression and overviews complete", dialogs.Said.Last())
        End Using
        Dim tile As String() = Info(Path.Combine(output, "35097-D51.tif"))
        Assert.Contains("  COMPRESSION=YCbCr JPEG", tile)
        Assert.Contains(tile, Function(line) line.StartsWith("Band 1 Block=256x256"))
        Assert.Equal(Enumerable.Repeat("Overviews: 350x350, 175x175, 88x88, 44x44, 22x22, 11x11", 3), Overviews(tile))
        Assert.Equal({Path.Combine(output, "35097-D51.tif")}, Directory.GetFiles(output))
    End Sub

    <Fact>
    Public Sub LeavesElevationTilesUncompressedWithOverviews()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "dem.tif", "-a_srs EPSG:32614 -bands 1 -ot Float32 -burn 300")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            form.ElevationData.Checked = True
            Phase1(form, dialogs)
            dialogs.Answer("OK")
            form.Button4.PerformClick()
        End Using
        Dim tile As String() = Info(Path.Combine(output, "35097-D51.tif"))
        Assert.DoesNotContain(tile, Function(line) line.Contains("COMPRESSION="))
        Assert.Equal({"Overviews: 350x350, 175x175, 88x88, 44x44, 22x22, 11x11"}, Overviews(tile))
    End Sub
End Class
