Imports QuavaTro

''' <summary>
''' Each test runs Phase 1 first, so Phase 2 has tiles in the output folder to work on.
''' </summary>
Public Class Phase2Tests
    ' The overview sizes of each band, as gdalinfo lists them.
    Private Shared Function Overviews(ByVal tile As String()) As String()
        ' Each band has its own "Overviews:" line, so a three-band tile gives three entries.
        Return tile.Where(Function(line) line.Trim().StartsWith("Overviews:")).Select(Function(line) line.Trim()).ToArray()
    End Function

    <Fact>
    Public Sub CompressesImageryTilesAndAddsOverviews()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "utm.tif")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            Phase1(form, dialogs)
            ' A file that can't be compressed stays as it was.
            File.WriteAllText(Path.Combine(output, "bad.tif"), "not an image")
            dialogs.Answer("OK")
            form.Button4.PerformClick()
            Assert.Contains("Compression and overviews complete", dialogs.Said.Last())
        End Using
        ' The failed file is left byte for byte as it was, not emptied or replaced.
        Assert.Equal("not an image", File.ReadAllText(Path.Combine(output, "bad.tif")))
        Dim tile As String() = Info(Path.Combine(output, "35097-D51.tif"))
        ' GDAL lists the compression in the tile's image structure metadata, indented two spaces.
        Assert.Contains("  COMPRESSION=YCbCr JPEG", tile)
        ' A block of 256x256 shows the tile is stored in tiles rather than strips.
        Assert.Contains(tile, Function(line) line.StartsWith("Band 1 Block=256x256"))
        ' The Phase 1 tile is 699 pixels square. Each overview halves it and rounds up: 699/2 =
        ' 349.5 gives 350, then 175, 87.5 gives 88, then 44, 22 and 11, once for each of the three
        ' bands.
        Assert.Equal(Enumerable.Repeat("Overviews: 350x350, 175x175, 88x88, 44x44, 22x22, 11x11", 3), Overviews(tile))
        ' Ordering by name makes the comparison independent of the order GetFiles returns. Only
        ' the tile and the bad file are left, so no extra files stay in the output folder.
        Assert.Equal({Path.Combine(output, "35097-D51.tif"), Path.Combine(output, "bad.tif")}, Directory.GetFiles(output).OrderBy(Function(f) f))
    End Sub

    ' Phase 1 makes elevation tiles of one Float32 band filled with -32767 where the image is not;
    ' Phase 2 leaves them uncompressed, with overviews.
    <Fact>
    Public Sub ElevationTilesHaveOneFloatBandAndStayUncompressed()
        Dim input As String = NewFolder(), output As String = NewFolder()
        MakeImage(input, "dem.tif", "-a_srs EPSG:32614 -bands 1 -ot Float32 -burn 300")
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            ' These check boxes are set before Phase 1, because they change how Phase 1 makes the
            ' tiles.
            form.ElevationData.Checked = True
            form.NearBlack.Checked = False
            Phase1(form, dialogs)
            dialogs.Answer("OK")
            form.Button4.PerformClick()
        End Using
        Dim tile As String() = Info(Path.Combine(output, "35097-D51.tif"))
        Assert.Contains(tile, Function(line) line.StartsWith("Band 1 ") AndAlso line.Contains("Type=Float32"))
        Assert.DoesNotContain(tile, Function(line) line.StartsWith("Band 2"))
        ' The 1 km image covers only part of the tile. The rest keeps the fill value -32767, and
        ' the burned 300 is the maximum.
        Assert.Contains("    Computed Min/Max=-32767.000,300.000", tile)
        Assert.DoesNotContain(tile, Function(line) line.Contains("COMPRESSION="))
        ' The list has a single entry because the elevation tile has one band, with the same six
        ' halvings as imagery.
        Assert.Equal({"Overviews: 350x350, 175x175, 88x88, 44x44, 22x22, 11x11"}, Overviews(tile))
    End Sub
End Class
