Imports System.Environment
Imports System.IO
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports OSGeo.OSR

Public Class Form1
    Dim FWTools_Dir_32Bit As String
    Dim FWTools_Dir_64Bit As String
    Dim OriginalPath As String  'We switch from 32 bit to 64 bit FW tools environment variables, so we need to keep the PATH around

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        SaveSetting("QuavaTro", "ProgramSettings", "NearBlack", NearBlack.Checked.ToString)
        SaveSetting("QuavaTro", "ProgramSettings", "Recurse", Recurse.Checked.ToString)
        SaveSetting("QuavaTro", "ProgramSettings", "ElevationData", ElevationData.Checked.ToString)
        SaveSetting("QuavaTro", "ProgramSettings", "TileOverlap", TileOverlap.Text)

        Dim EPSGCode As String
        Dim Desired4326PixelSize As Double


        Dim FileName As String
        Dim NoEPSGFound, FoundEPSG, UseSkip As Boolean
        Dim SkipNoEPSG, ImagesFound As Boolean
        Dim LastEPSGCode As String
        Dim DefaultPixelSize As Double
        Dim oDS As OSGeo.OGR.DataSource
        Dim poLayer As OSGeo.OGR.Layer
        Dim poFeature As OSGeo.OGR.Feature
        Dim poGeometry As OSGeo.OGR.Geometry
        Dim FID As Integer
        Dim thisdataset As OSGeo.GDAL.Dataset
        Dim WKTProjection As String
        Dim dfExtentULX As Double
        Dim dfExtentULY As Double
        Dim dfExtentLRX As Double
        Dim dfExtentLRY As Double
        Dim szExecutablePath As String
        Dim MinXFile As Double
        Dim MaxYFile As Double
        Dim SkipList As String
        Dim ShapeFile As String
        Dim thisQQTileName As String
        Dim OverlapPixels As Integer

        Dim astrExts(2) As String
        astrExts(0) = "*.tif"
        astrExts(1) = "*.sid"
        astrExts(2) = "*.dem"


        'Make sure we can load files 
        Gdal.AllRegister()

        NoEPSGFound = False
        FoundEPSG = False
        UseSkip = False
        LastEPSGCode = ""
        DefaultPixelSize = 0.0
        SkipNoEPSG = False
        ImagesFound = False
        Desired4326PixelSize = 0.000008998230948  'We round here, because a number of outputs are slightly off unless you round. We want an exact pixel size for all our files so we don't have weird pixel size errors during mosaicing.

        'This is the affine translation to go from image coordinates (pixel locations) to lat lon.
        MinXFile = 0
        MaxYFile = 0

        Dim Opt As FileIO.SearchOption
        Dim FakeImageCount As Integer
        If Recurse.Checked = True Then
            Opt = FileIO.SearchOption.SearchAllSubDirectories
        Else
            Opt = FileIO.SearchOption.SearchTopLevelOnly
        End If
        FakeImageCount = 0
        ' Each file without a code is added as "; path" after a line feed, for the prompt below.
        SkipList = vbLf
        ' The first pass only counts the files and checks their EPSG codes, so the user is asked
        ' for a default once, before any processing.
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(ImageFolder.Text, Opt, astrExts)
            'Skip any files that are already processed
            If foundFile.Contains(Path.DirectorySeparatorChar & "Completed" & Path.DirectorySeparatorChar) Then GoTo SkipFile
            FakeImageCount = FakeImageCount + 1
            ImagesFound = True
            EPSGCode = GetEPSGCode(foundFile)
            If EPSGCode <> "-1" Then
                FoundEPSG = True
            Else
                SkipList = SkipList + "; " + foundFile
                NoEPSGFound = True
            End If
SkipFile:
        Next
        If ImagesFound = False Then MsgBox("No images found. Exiting. Nothing done.") : Exit Sub

        If NoEPSGFound = True Then
            If NoEPSGFound = True Then
                LastEPSGCode = GetSetting("QuavaTro", "ProgramSettings", "LastEPSGCode", "")
                LastEPSGCode = InputBox("At least one empty EPSG Projection Code found in the input images: " + SkipList + vbLf + " Type one in now to use as default, or enter SKIP to skip images with no projection info:", "No EPSG Found", LastEPSGCode)
                ' Cancel in the InputBox returns an empty string and ends the run.
                If String.IsNullOrEmpty(LastEPSGCode) Then MsgBox("Exiting. Nothing done.") : Exit Sub
                If LastEPSGCode.ToUpper = "SKIP" Then
                    SkipNoEPSG = True
                Else
                    'Check to make sure its an ok EPSG code
                    If CheckEPSGValidity(LastEPSGCode) = False Then MsgBox("Invalid EPSG Code for default") : MsgBox("Exiting. Nothing done.") : Exit Sub
                    'Ask for pixel size to use in reprojecting missing EPSG images
                    DefaultPixelSize = Convert.ToDouble(GetSetting("QuavaTro", "ProgramSettings", "DefaultPixelSize", "1.0"))
                    Dim DefaultPixelSizeText As String = InputBox("We also need to know the pixel size for the images without projection info. Type one in now to use as default(in meters):", "DefaultPixelSize", DefaultPixelSize)
                    If String.IsNullOrEmpty(DefaultPixelSizeText) Then MsgBox("Exiting. Nothing done.") : Exit Sub
                    DefaultPixelSize = DefaultPixelSizeText

                End If
            End If
        End If

        SaveSetting("QuavaTro", "ProgramSettings", "LastEPSGCode", LastEPSGCode)
        SaveSetting("QuavaTro", "ProgramSettings", "DefaultPixelSize", DefaultPixelSize)

        'Make sure output dir is there
        WKTProjection = ""
        Try
            System.IO.Directory.CreateDirectory(OutputFolder.Text)
        Catch ex As Exception

        End Try

        SaveSetting("QuavaTro", "ProgramSettings", "InterpolationMethod", InterpolationMethod.Text)


        'Do the processing

        ProgressBar1.Maximum = FakeImageCount
        ProgressBar1.Value = 0
        Dim DResult As MsgBoxResult
        DResult = MsgBox("Ready to process folder: " + ImageFolder.Text + ". Click cancel to stop, Ok to proceed", MsgBoxStyle.OkCancel)

        If DResult = MsgBoxResult.Cancel Then MsgBox("Exiting. Nothing done.") : Exit Sub

        Dim PixWidth As Integer
        Dim PixHeight As Integer
        Dim ThisEnvelope As OSGeo.OGR.Envelope

        'For each tile, change projection
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(ImageFolder.Text, Opt, astrExts)
            'Skip any files that are already processed
            If foundFile.Contains(Path.DirectorySeparatorChar & "Completed" & Path.DirectorySeparatorChar) Then GoTo SkipThisFile
            EPSGCode = Nothing
            EPSGCode = GetEPSGCode(foundFile)
            If EPSGCode = "-1" Then
                If SkipNoEPSG = True Then GoTo SkipThisFile
                EPSGCode = LastEPSGCode
            End If

            Desired4326PixelSize = GetDesired4326PixelSize(foundFile)
            ' GetDesired4326PixelSize returns 0 when it can't read the file or the file has no
            ' projection info. The constant then turns the default size in meters into degrees:
            ' 1.0 m gives 0.000008998230948, 0.5 m gives 0.000004499115474.
            If Desired4326PixelSize = 0 Then Desired4326PixelSize = 0.000008998230948 * DefaultPixelSize

            ' Files skipped for having no EPSG code don't advance the bar, so it can stop short of
            ' the maximum.
            ProgressBar1.Increment(1)
            TextBox2.Text = "Processing File " & ProgressBar1.Value & " out of " & FakeImageCount
            System.Windows.Forms.Application.DoEvents()
            FileName = Path.GetFileName(foundFile)

            'First pass through, we just switch to right EPSG (4326)
            If WarpToGTiff4326(foundFile, TempFolder.Text + "\JALVOTIXRasterTemp.tif", EPSGCode, Desired4326PixelSize, InterpolationMethod.SelectedItem) = False Then MsgBox("Warp of " + foundFile + " failed. Exiting.") : Exit Sub

            'Then we do nearblack if asked
            If NearBlack.Checked = True Then
                ' nearblack without -o rewrites its input in place, so the temp file is edited
                ' before it is tiled.
                If DoNearBlack(TempFolder.Text + "\JALVOTIXRasterTemp.tif") = False Then MsgBox("Nearblack of " + FileName + " failed. Exiting.") : Exit Sub
            End If

            'Then we create QQ tiles that overlap the original file
            szExecutablePath = Application.ExecutablePath

            ' Reopens the warped temp file to read its 4326 extents and projection.
            thisdataset = Gdal.Open(TempFolder.Text + "\JALVOTIXRasterTemp.tif", Access.GA_ReadOnly)

            WKTProjection = thisdataset.GetProjection()

            ' Holds seven elements; GDAL fills only the first six.
            Dim adfGeoTransform(6) As Double
            thisdataset.GetGeoTransform(adfGeoTransform)

            'How big is the new file
            PixWidth = thisdataset.RasterXSize
            PixHeight = thisdataset.RasterYSize

            'Now we can find out the Lat/Lon extents

            dfExtentULX = adfGeoTransform(0)
            ' Assumes a north-up raster. The rotation terms are ignored, and adfGeoTransform(5) is
            ' negative, so LRY lies below ULY.
            dfExtentLRX = adfGeoTransform(0) + PixWidth * adfGeoTransform(1)
            dfExtentULY = adfGeoTransform(3)
            dfExtentLRY = adfGeoTransform(3) + PixHeight * adfGeoTransform(5)

            thisdataset.Dispose()

            ' ok so we have a Lat/Lon Extent of the File.
            'Here we create a list of QQTiles which cover the file extents. These correspond to the naming, projection and size of the ToDos.
            Ogr.RegisterAll()

            'Make sure input shapefile is there, and then open, create layer and get feature count
            ShapeFile = Application.StartupPath + "\okqq.shp"
            oDS = Nothing
            ' okqq.shp must sit next to the executable. The SQL below names its layer okqq.
            oDS = Ogr.Open(ShapeFile, 1)

            Dim layercount As Integer
            Dim strSQL As String
            Dim tmpcount As Integer

            layercount = oDS.GetLayerCount()

            'Even though we set the extent of the screen, the GetFeatureCount will still return incorrect results unless we execute an extra SQL to turn off attribute filtering. Just dumb.
            strSQL = "select * from okqq"
            poLayer = Nothing
            poLayer = oDS.ExecuteSQL(strSQL, Nothing, Nothing)
            tmpcount = poLayer.GetFeatureCount(1)

            ' Argument order is minX, minY, maxX, maxY, which is ULX, LRY, LRX, ULY here.
            poLayer.SetSpatialFilterRect(dfExtentULX, dfExtentLRY, dfExtentLRX, dfExtentULY)

            tmpcount = poLayer.GetFeatureCount(1)
            Dim CurX As Integer

            poFeature = poLayer.GetNextFeature()

            CurX = 1

            ThisEnvelope = New OSGeo.OGR.Envelope

            'See how many lined up tiles we need to make what we want
            Do While (Not IsNothing(poFeature))

                FID = poFeature.GetFID()
                System.Windows.Forms.Application.DoEvents()
                CurX = CurX + 1
                poGeometry = poFeature.GetGeometryRef()
                poGeometry.GetEnvelope(ThisEnvelope)
                'If we have less area covered by the raster set the extents the same. Otherwise if the raster goes off the screen in Lat/Lon, the raster won't centre in the clipped raster.
                If ThisEnvelope.MinX < dfExtentULX Then ThisEnvelope.MinX = dfExtentULX
                If ThisEnvelope.MaxX > dfExtentLRX Then ThisEnvelope.MaxX = dfExtentLRX
                If ThisEnvelope.MinY < dfExtentLRY Then ThisEnvelope.MinY = dfExtentLRY
                If ThisEnvelope.MaxY > dfExtentULY Then ThisEnvelope.MaxY = dfExtentULY
                thisQQTileName = EnvelopeToQQName(ThisEnvelope)

                'If the QQTile doesn't already exist, we create one filled with transparent
                If IO.File.Exists(OutputFolder.Text + "\" + thisQQTileName + ".tif") = True Then

                Else

                    'Find the actual area covered by the raster in question
                    Dim ThisEnvelope2 As New OSGeo.OGR.Envelope
                    ' Takes the unclipped envelope of the QQ cell. The new tile is georeferenced
                    ' to the whole cell, while ThisEnvelope was clipped only to get a centre for
                    ' the name.
                    poGeometry.GetEnvelope(ThisEnvelope2)

                    'Create tif
                    Dim maxdrv As OSGeo.GDAL.Driver
                    maxdrv = Gdal.GetDriverByName("GTIFF")
                    Dim tilesize As Integer

                    OverlapPixels = Convert.ToInt32(TileOverlap.Text)
                    ' One sixteenth of a degree plus the overlap on both sides. With
                    ' 0.000008998230948 per pixel: 0.0625 / 0.000008998230948 ≈ 6945.8, ceiling
                    ' 6946, plus 2 * 2 overlap = 6950 pixels square.
                    tilesize = CInt(Math.Ceiling(1.0 / 16.0 / Desired4326PixelSize) + OverlapPixels * 2)

                    Dim newds As OSGeo.GDAL.Dataset
                    'Create a new image
                    If ElevationData.Checked = True Then
                        ' Elevation tiles have one Float32 band filled with -32767. Imagery tiles
                        ' have three byte bands filled with 0, the value the merge treats as
                        ' nodata.
                        newds = maxdrv.Create(OutputFolder.Text + "\" + thisQQTileName + ".tif", tilesize, tilesize, 1, OSGeo.GDAL.DataType.GDT_Float32, Nothing)
                        newds.GetRasterBand(1).Fill(-32767.0, -32767.0)
                    Else
                        newds = maxdrv.Create(OutputFolder.Text + "\" + thisQQTileName + ".tif", tilesize, tilesize, 3, OSGeo.GDAL.DataType.GDT_Byte, Nothing)
                        newds.GetRasterBand(1).Fill(0.0, 0.0)
                        newds.GetRasterBand(2).Fill(0.0, 0.0)
                        newds.GetRasterBand(3).Fill(0.0, 0.0)
                    End If
                    Dim adfOutGeoTransform(6) As Double

                    ' Moves the origin out by half a pixel plus OverlapPixels, which matches the 2
                    ' * OverlapPixels added to tilesize. Example with cell MinX -97.625, pixel
                    ' 0.000008998230948 and overlap 2: -97.625 - 0.0000044991 - 0.0000179965 ≈
                    ' -97.6250225.
                    adfOutGeoTransform(0) = ThisEnvelope2.MinX - Desired4326PixelSize / 2 - Desired4326PixelSize * OverlapPixels
                    adfOutGeoTransform(1) = Desired4326PixelSize
                    adfOutGeoTransform(2) = 0
                    adfOutGeoTransform(3) = ThisEnvelope2.MaxY + Desired4326PixelSize / 2 + Desired4326PixelSize * OverlapPixels
                    adfOutGeoTransform(4) = 0
                    adfOutGeoTransform(5) = -Desired4326PixelSize
                    adfOutGeoTransform(6) = 0
                    newds.SetGeoTransform(adfOutGeoTransform)
                    newds.SetProjection(WKTProjection)
                    newds.Dispose()
                End If
                'Now we're either here with a transparent filled file, or a file filled with satelltite imagery. Merge our current JALVOTIXRasterTemp.tif into the current file. My intuition is to use overview/pyrmaid data to speed this up. But just merging is easier.

                If MergeTwoGTiffsUseWarp(TempFolder.Text + "\JALVOTIXRasterTemp.tif", OutputFolder.Text + "\" + thisQQTileName + ".tif") = False Then
                    ' A failed merge is only reported. The loop goes on to the next cell, and the
                    ' input file is still moved to Completed afterwards.
                    MsgBox("Merge of " + OutputFolder.Text + "\QQTile" + FID.ToString + ".tif failed. Ok to continue.")
                End If

                'Here we use the gc.collect command to work around some FWTools C# bugs. Probably not necessary anymore as FWTools improves it's Managed code .
                System.GC.Collect()
                poFeature = poLayer.GetNextFeature()
            Loop

            thisdataset.Dispose()

            'Kill the temp mosaiced file
            Kill(TempFolder.Text + "\JALVOTIXRasterTemp.tif")

            'Finshed with all QQTiles 
            oDS.ReleaseResultSet(poLayer)
            poLayer.Dispose()
            oDS.Dispose()

            'We need to move the original file to the "Completed" directory to avoid processing it again
            Dim OPath As String = System.IO.Path.GetDirectoryName(foundFile)

            Try
                System.IO.Directory.CreateDirectory(OPath + "\Completed")
            Catch ex As Exception

            End Try
            ' Moving the input to Completed keeps later runs from processing it again. File.Move
            ' throws if Completed already holds a file of that name.
            IO.File.Move(foundFile, System.IO.Path.GetDirectoryName(foundFile) + "\Completed\" + System.IO.Path.GetFileName(foundFile))
SkipThisFile:

        Next

        MsgBox("Tile Conversion Completed for " + ImageFolder.Text)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim AstrExts(0) As String
        Dim ThisCount As Integer
        Dim OldPixSize As Double
        AstrExts(0) = "*.tif"

        Gdal.AllRegister()

        ThisCount = My.Computer.FileSystem.GetFiles(OutputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, AstrExts).Count

        ProgressBar1.Maximum = ThisCount
        ProgressBar1.Value = 0
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(OutputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, AstrExts)
            Dim thisdataset As OSGeo.GDAL.Dataset
            Dim adfGeoTransform(6) As Double
            'Open dataset (raster file).
            Try
                thisdataset = Gdal.Open(foundFile, Access.GA_ReadOnly)

                thisdataset.GetGeoTransform(adfGeoTransform)
                'We need the PixelSize though to find if we need to generate overviews
                OldPixSize = -adfGeoTransform(5)

                thisdataset.Dispose()

            Catch ex As Exception

            End Try

            ProgressBar1.Increment(1)
            TextBox2.Text = "Processing File " & ProgressBar1.Value & " out of " & ThisCount
            System.Windows.Forms.Application.DoEvents()
            ' CompressTile rebuilds the file through gdal_translate, which writes only the base
            ' raster here, so overviews are added after it.
            CompressTile(foundFile)
            GenerateOverviews(foundFile)
        Next

        MsgBox("Compression and overviews complete. ")

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FWTools_Dir_32Bit = GetSetting("QuavaTro", "ProgramSettings", "FWTools_DIR_32Bit", "")
        If String.IsNullOrEmpty(FWTools_Dir_32Bit) Then
            FWTools_Dir_32Bit = "C:\Program Files (x86)\FWTools2.4.7"
ReEval:
            FWTools_Dir_32Bit = InputBox("Enter the location of the 32 bit FWTools directory. If you haven't installed FWTOOLS, do so now, download from: http://fwtools.maptools.org/ ", "FWTools Home Directory", FWTools_Dir_32Bit)
            If String.IsNullOrEmpty(FWTools_Dir_32Bit) Then MsgBox("Exiting program, no FWTools Home directory.") : End
        End If
        ' Asks again until gdalwarp.exe is found. An empty answer ends the program.
        If IO.File.Exists(FWTools_Dir_32Bit + "\bin\gdalwarp.exe") = False Then MsgBox("Couldn't find gdalwarp.exe in the FWTools 32 bit Home directory") : GoTo ReEval

        FWTools_Dir_64Bit = FWTools_Dir_32Bit
        If String.IsNullOrEmpty(FWTools_Dir_64Bit) Then
            FWTools_Dir_64Bit = "D:\JALVOTIX\Programs\FWTools_64Bit_RDB"
ReEval64:
            FWTools_Dir_64Bit = InputBox("Enter the location of the 64Bit FWTools directory. If you haven't installed FWTOOLS, do so now. ", "FWTools Home Directory", FWTools_Dir_64Bit)
            If String.IsNullOrEmpty(FWTools_Dir_64Bit) Then MsgBox("Exiting program, no FWTools Home directory.") : End
        End If
        If IO.File.Exists(FWTools_Dir_64Bit + "\bin\gdalwarp.exe") = False Then MsgBox("Couldn't find gdalwarp.exe in the FWTools 32 bit Home directory") : GoTo ReEval64

        'Save the locations of the FWTOOLS home directories in the registry
        SaveSetting("QuavaTro", "ProgramSettings", "FWTools_DIR_32Bit", FWTools_Dir_32Bit)
        SaveSetting("QuavaTro", "ProgramSettings", "FWTools_DIR_64Bit", FWTools_Dir_64Bit)

        'Save this as we switch between 32 and 64 bit versions of FWTools but we want to keep the same PATH information.
        OriginalPath = Environment.GetEnvironmentVariable("PATH")

        'Set the environment variables for the next runs
        Set64BitEnv()

        ImageFolder.Text = GetSetting("QuavaTro", "ProgramSettings", "ImageFolder", "")
        OutputFolder.Text = GetSetting("QuavaTro", "ProgramSettings", "OutputFolder", "")
        TempFolder.Text = GetSetting("QuavaTro", "ProgramSettings", "TempFolder", "")
        InterpolationMethod.Text = GetSetting("QuavaTro", "ProgramSettings", "InterpolationMethod", "near")
        NearBlack.Checked = Convert.ToBoolean(GetSetting("QuavaTro", "ProgramSettings", "NearBlack", "True"))
        Recurse.Checked = Convert.ToBoolean(GetSetting("QuavaTro", "ProgramSettings", "Recurse", "False"))
        ElevationData.Checked = Convert.ToBoolean(GetSetting("QuavaTro", "ProgramSettings", "ElevationData", "False"))
        TileOverlap.Text = GetSetting("QuavaTro", "ProgramSettings", "TileOverlap", "2")

    End Sub

    ''' <summary>
    ''' Names a cell from the centre of the envelope. The caller clips the cell envelope to the
    ''' raster first. That intersection lies inside the cell, so its centre still names the same
    ''' cell.
    ''' </summary>
    Private Function EnvelopeToQQName(ByVal en As OSGeo.OGR.Envelope) As String
        Dim ptx, pty As Double
        ptx = (en.MinX + (en.MaxX - en.MinX) / 2)
        pty = (en.MinY + (en.MaxY - en.MinY) / 2)
        Return LatLonToQQName(pty, ptx)
    End Function

    ''' <summary>
    ''' Builds a quarter-quad name from a point. The parts are the whole latitude degree, the
    ''' ceiling of the longitude as three digits without its sign, "-", a row letter, a column
    ''' number and a quadrant digit. Rows and columns are 0.125 degree, and the quadrant halves each
    ''' of them. Example: lat 35.3, lon -97.6 gives "35097-C53".
    ''' </summary>
    Private Function LatLonToQQName(ByVal Latitude As Double, ByVal Longitude As Double) As String

        'Figure out how much we need to adjust the latitude value
        Dim LongitudeDeg As Integer = CInt(Math.Ceiling(Longitude))
        ' Distance west of the next whole degree to the east, so larger values lie further west.
        ' The column is ceil(value / 0.125): -97 - (-97.6) = 0.6, and 0.6 / 0.125 = 4.8 gives
        ' column 5. A longitude exactly on a whole degree gives 0 and column 0.
        Dim LongitudeFromEdge As Double = LongitudeDeg - Longitude 'Giving a value from 0 to 1
        Dim QuadNumDeg As String = Math.Ceiling(LongitudeFromEdge / 0.125).ToString

        'For the letters, 
        Dim LatitudeDeg As Integer = CInt(Math.Floor(Latitude))
        Dim LatitudeFraction As Double = Latitude - LatitudeDeg
        ' Rows count north from the whole degree. 0.3 / 0.125 = 2.4, floor 2, so the letter is
        ' Chr(65 + 2) = "C".
        Dim QuadLetterDegLatitude As String = Chr(CInt(65 + Math.Floor(LatitudeFraction / 0.125)))

        'figure out the Quadrant bit next

        'Normalize the longitude and latitude to 15 second increments over range 0.000 to 0.125.
        Dim Longitude15 As Integer = CInt(Math.Floor(((LongitudeFromEdge / 0.125) - Math.Floor(LongitudeFromEdge / 0.125)) * 2))
        ' Takes the fractional part of the 0.125-degree step, doubles it and floors it, giving 0
        ' or 1. In the example, longitude 4.8 gives 1 (the western half) and latitude 2.4 gives 0
        ' (the southern half).
        Dim Latitude15 As Integer = CInt(Math.Floor(((LatitudeFraction / 0.125) - Math.Floor(LatitudeFraction / 0.125)) * 2))

        Dim QuantNumQuad As String = ""
        ' Quadrants are 1 north-east, 2 north-west, 3 south-west and 4 south-east, because
        ' Longitude15 = 1 is the western half.
        If Latitude15 = 0 And Longitude15 = 0 Then
            QuantNumQuad = "4"
        ElseIf Latitude15 = 0 And Longitude15 = 1 Then
            QuantNumQuad = "3"
        ElseIf Latitude15 = 1 And Longitude15 = 1 Then
            QuantNumQuad = "2"
        ElseIf Latitude15 = 1 And Longitude15 = 0 Then
            QuantNumQuad = "1"
        End If

        Return LatitudeDeg.ToString + Math.Abs(LongitudeDeg).ToString("D3") + "-" + QuadLetterDegLatitude + QuadNumDeg + QuantNumQuad
    End Function

    'This routine gets a values from a filename, upgrades the filename if necessary (Geotiff) and gets the EPSG code.
    Private Function GetEPSGCode(ByVal FName As String) As String
        ' Returns the PROJCS authority code, or "-1" when the file can't be opened or the code
        ' fails CheckEPSGValidity. Callers test for "-1", not for an empty string.
        Dim DS As OSGeo.GDAL.Dataset
        Dim proj As Object
        Dim projRef As Object
        Dim spatialref As OSGeo.OSR.SpatialReference

        Dim Retval As String
        Retval = ""
        Try
            DS = Gdal.Open(FName, OSGeo.GDAL.Access.GA_ReadOnly)
            proj = DS.GetProjection()
            projRef = DS.GetProjectionRef()
            spatialref = New OSGeo.OSR.SpatialReference(proj)
            Retval = spatialref.GetAuthorityCode("PROJCS")
        Catch ex As Exception
            GetEPSGCode = "-1"
            Exit Function
        End Try

        Try
            DS.Dispose()
        Catch ex As Exception

        End Try

        If CheckEPSGValidity(Retval) Then
            GetEPSGCode = Retval
        Else
            GetEPSGCode = "-1"
        End If

    End Function

    ''' <summary>
    ''' A code counts as valid when SetFromUserInput and ExportToWkt complete without an
    ''' exception. SetFromUserInput takes projected codes as well as geographic ones.
    ''' </summary>
    Private Function CheckEPSGValidity(ByVal EPSGCode) As Boolean
        Dim WKTBuffer As String
        Dim spatialref As OSGeo.OSR.SpatialReference
        spatialref = New OSGeo.OSR.SpatialReference("")
        WKTBuffer = ""
        Try
            spatialref.SetFromUserInput("EPSG:" & EPSGCode)
            Dim Retval As String = spatialref.GetAuthorityCode("PROJCS")
            WKTBuffer = spatialref.ExportToWkt(WKTBuffer)
            CheckEPSGValidity = True
        Catch
            CheckEPSGValidity = False
        End Try


    End Function

    'If the input file is 4326, we want to keep it's original resolution. This function returns the original resolution
    Private Function GetDesired4326PixelSize(ByVal Fname As String) As Double
        Dim proj As Object
        Dim projRef As Object
        Dim spatialref As OSGeo.OSR.SpatialReference
        Dim DS As OSGeo.GDAL.Dataset
        Dim Retval As String
        Retval = ""
        GetDesired4326PixelSize = 0
        DS = Nothing

        Try
            DS = Gdal.Open(Fname, OSGeo.GDAL.Access.GA_ReadOnly)
            proj = DS.GetProjection()
            projRef = DS.GetProjectionRef()
            spatialref = New OSGeo.OSR.SpatialReference(proj)

            Dim ThisPixelSizeDeg As Double
            Dim adfGeoTransform(6) As Double

            DS.GetGeoTransform(adfGeoTransform)
            ThisPixelSizeDeg = -adfGeoTransform(5)

            Dim z As Double
            z = spatialref.GetLinearUnits()

            ' Pixel height in source units, times meters per unit, times the degrees-per-meter
            ' constant. Example: 1 m UTM pixels with linear units 1.0 give 0.000008998230948.
            ' Degree pixels are kept as they are. Without projection info it stays 0.
            If spatialref.IsGeographic() = 1 Then
                GetDesired4326PixelSize = ThisPixelSizeDeg
            ElseIf spatialref.IsProjected() = 1 Then
                GetDesired4326PixelSize = 0.000008998230948 * ThisPixelSizeDeg * z
            End If

        Catch ex As Exception

        End Try

        Try
            DS.Dispose()
        Catch ex As Exception

        End Try
    End Function

    Private Sub Set64BitEnv()
        SetEnvironmentVariable("GDAL_DRIVER_PATH", Path.Combine(FWTools_Dir_64Bit, "bin", "plugins"))
        SetEnvironmentVariable("PROJ_LIB", Path.Combine(FWTools_Dir_64Bit, "proj_lib"))
        SetEnvironmentVariable("PROJSO", Path.Combine(FWTools_Dir_64Bit, "bin", "proj.dll"))
        SetEnvironmentVariable("GEOTIFF_CSV", Path.Combine(FWTools_Dir_64Bit, "data"))
        SetEnvironmentVariable("GDAL_DATA", Path.Combine(FWTools_Dir_64Bit, "data"))
        SetEnvironmentVariable("FWTOOLS_DIR", FWTools_Dir_64Bit)
        ' PATH is rebuilt from OriginalPath on every switch, so repeated switches never stack
        ' FWTools directories. OriginalPath must be read in Form1_Load before the first
        ' Set64BitEnv.
        SetEnvironmentVariable("PATH", Path.Combine(FWTools_Dir_64Bit, "bin") + Path.PathSeparator + Path.Combine(FWTools_Dir_64Bit, "python") + Path.PathSeparator + OriginalPath)
        SetEnvironmentVariable("PYTHONPATH", Path.Combine(FWTools_Dir_64Bit, "pymod"))

    End Sub
    ''' <summary>
    ''' Same variables as Set64BitEnv, except the driver plugins live in gdal_plugins instead of
    ''' bin\plugins.
    ''' </summary>
    Private Sub Set32BitEnv()
        SetEnvironmentVariable("GDAL_DRIVER_PATH", Path.Combine(FWTools_Dir_32Bit, "gdal_plugins"))
        SetEnvironmentVariable("PROJ_LIB", Path.Combine(FWTools_Dir_32Bit, "proj_lib"))
        SetEnvironmentVariable("GEOTIFF_CSV", Path.Combine(FWTools_Dir_32Bit, "data"))
        SetEnvironmentVariable("GDAL_DATA", Path.Combine(FWTools_Dir_32Bit, "data"))
        SetEnvironmentVariable("FWTOOLS_DIR", FWTools_Dir_32Bit)
        SetEnvironmentVariable("PATH", Path.Combine(FWTools_Dir_32Bit, "bin") + Path.PathSeparator + Path.Combine(FWTools_Dir_32Bit, "python") + Path.PathSeparator + OriginalPath)
        SetEnvironmentVariable("PYTHONPATH", Path.Combine(FWTools_Dir_32Bit, "pymod"))
        SetEnvironmentVariable("PROJSO", Path.Combine(FWTools_Dir_32Bit, "bin", "proj.dll"))

    End Sub
    'Functions to simulate GDAL_UTIL (should be native C#)
    Private Function BuildVRTFile(ByVal listfile As String, ByVal VRTFileName As String) As Boolean
        Try
            ' Removes any earlier output first. A missing file raises an exception, which is
            ' ignored.
            Kill(VRTFileName)
        Catch ex As Exception

        End Try
        Return RunExe("gdalbuildvrt", " -input_file_list " & listfile & " " & VRTFileName, False)
    End Function

    Private Function ConvertToUncompressedGTiff(ByVal FromFile As String, ByVal ToFile As String, ByVal EPSG As String) As Boolean
        Try
            Kill(ToFile)
        Catch ex As Exception

        End Try
        Return RunExe("gdal_translate", " -a_srs epsg:" & EPSG & " --config GDAL_CACHEMAX 400 -co bigtiff=yes -of gtiff " & FromFile & " " & ToFile)
    End Function

    Private Function WarpToGTiff4326(ByVal FromFile As String, ByVal ToFile As String, ByVal FromEPSG As String, ByVal Desired4326PixelSize As Double, ByVal InterpolationMethod As String) As Boolean

        Try
            Kill(ToFile)
        Catch ex As Exception

        End Try
        ' Reprojects to EPSG:4326 with square pixels of Desired4326PixelSize. SOURCE_EXTRA=2 reads
        ' extra source pixels at chunk edges.
        Return RunExe("gdalwarp", " -s_srs epsg:" & FromEPSG & " -r " & InterpolationMethod & " -t_srs epsg:4326 -wo SOURCE_EXTRA=2 --config GDAL_CACHEMAX 400 -wm 400 -tr " & Desired4326PixelSize & " " & Desired4326PixelSize & " -co bigtiff=yes -of gtiff " & Chr(34) & FromFile & Chr(34) & " " & Chr(34) & ToFile & Chr(34))
    End Function

    Private Function DoNearBlack(ByVal fname As String) As Object
        Return RunExe("nearblack", Chr(34) & fname & Chr(34))
    End Function

    Private Function MergeTwoGTiffs(ByVal Source As String, ByVal Destination As String)
        Dim result As Boolean
        Dim MergeFileName As String
        Dim i As Integer


        MergeFileName = TempFolder.Text + "\MergeTemp.tif"
        Try
            Kill(MergeFileName)
        Catch ex As Exception

        End Try

        ' gdal_merge writes a new file in which later inputs overwrite earlier ones, so Source
        ' wins over Destination. The result then replaces Destination.
        result = RunExe("gdal_merge", " -v -o " & MergeFileName & " " & Destination & " " & Source, True)
        If result Then
            IO.File.Delete(Destination)
            IO.File.Move(MergeFileName, Destination)
        Else
            i = 9
        End If

        Return (result)
    End Function

    ''' <summary>
    ''' Warps Source into the existing Destination, which keeps Destination's grid and size. Source
    ''' pixels equal to 0 count as nodata and don't overwrite what earlier inputs wrote, so several
    ''' inputs covering one cell build up a single tile.
    ''' </summary>
    Private Function MergeTwoGTiffsUseWarp(ByVal Source As String, ByVal Destination As String)
        Dim result As Boolean
        Dim MergeFileName, DestinationNoData As String
        Dim SourceNoData As String
        Dim i As Integer


        MergeFileName = TempFolder.Text + "\MergeTemp.tif"
        Try
            Kill(MergeFileName)
        Catch ex As Exception

        End Try
        result = False

        SourceNoData = "0"
        DestinationNoData = "0"
        If ElevationData.Checked = True Then
            SourceNoData = "0"
            DestinationNoData = "0"
        End If

        If result = False Then result = RunExe("gdalwarp", " -s_srs epsg:4326 -t_srs epsg:4326 -srcnodata " & SourceNoData & " -dstnodata " & DestinationNoData & " --config GDAL_CACHEMAX 400 -wm 400 " & Chr(34) & Source & Chr(34) & " " & Chr(34) & Destination & Chr(34), False)

        If result = True Then

        Else
            i = 9
        End If

        Return result
    End Function

    Private Function ClipOutTile(ByVal EN As OSGeo.OGR.Envelope, ByVal Source As String, ByVal Destination As String)
        Return RunExe("gdal_translate", "-projwin " & EN.MinX & " " & EN.MaxY & " " & EN.MaxX & " " & EN.MinY & " " & Source & " " & Destination)
    End Function

    Private Function CreateMosaicIndex(ByVal OutputPath As String, ByVal UNCPath As String)
        Dim LocalPath As String
        Dim UNCPath2 As String
        ' One Try covers all three deletes, so a missing mosaic.shp also stops the .shx and .dbf
        ' deletes.
        Try
            Kill(OutputPath + "\mosaic.shp")
            Kill(OutputPath + "\mosaic.shx")
            Kill(OutputPath + "\mosaic.dbf")
        Catch

        End Try

        UNCPath2 = ""
        ' Swaps the drive root for the UNC share so the index holds paths GeoServer can reach.
        ' Example: "D:\Tiles\Out" with "\\server\share" gives "\\server\share\Tiles\Out". A
        ' relative OutputPath leaves UNCPath2 empty, and the pattern becomes "\*.tif".
        If Path.IsPathRooted(OutputPath) Then
            LocalPath = IO.Path.GetPathRoot(OutputPath)
            UNCPath2 = UNCPath & "\" & OutputPath.Substring(LocalPath.Length)
        End If


        ' Runs gdaltindex under the 32-bit environment.
        Return RunExe("gdaltindex", Chr(34) & OutputPath & "\mosaic.shp" & Chr(34) & " " & Chr(34) & UNCPath2 + "\*.tif" & Chr(34), True)
    End Function

    ''' <summary>
    ''' gdal_translate can't read and write the same file, so the tile is renamed to TName + ".tif"
    ''' first, translated back to TName and the copy deleted, or renamed back if that fails. JPEG
    ''' with YCbCr applies only to the 3-band byte imagery tiles. Elevation tiles are left
    ''' untouched and the result stays False.
    ''' </summary>
    Private Function CompressTile(ByVal TName As String)
        Dim FromFName As String
        Dim thisresult As Boolean

        FromFName = TName + ".tif"
        If ElevationData.Checked = True Then

        Else
            System.IO.File.Move(TName, FromFName)
            thisresult = RunExe("gdal_translate", "-co compress=jpeg -co photometric=YCBCR -co tiled=yes " + Chr(34) + FromFName + Chr(34) + " " + Chr(34) + TName + Chr(34))
            ' The copy is deleted only when the compressed tile was written; otherwise it gets
            ' its name back, so a failed tile stays as it was.
            If thisresult = True Then
                System.IO.File.Delete(FromFName)
            Else
                System.IO.File.Delete(TName)
                System.IO.File.Move(FromFName, TName)
            End If
        End If

        Return (thisresult)
    End Function

    ''' <summary>
    ''' Factors 2 to 64 are six overviews. Together with full resolution they make the seven Levels
    ''' and LevelsNum=7 written to mosaic.properties.
    ''' </summary>
    Private Function GenerateOverviews(ByVal TName As String)
        If ElevationData.Checked = True Then
            Return RunExe("gdaladdo", "-r gauss --config INTERLEAVE_OVERVIEW PIXEL " + Chr(34) + TName + Chr(34) + " 2 4 8 16 32 64")
        Else
            Return RunExe("gdaladdo", "-r gauss --config INTERLEAVE_OVERVIEW PIXEL --config COMPRESS_OVERVIEW JPEG " + Chr(34) + TName + Chr(34) + " 2 4 8 16 32 64")
        End If
    End Function

    ''' <summary>
    ''' ExeName has no directory, so it resolves through the PATH set by Set64BitEnv or Set32BitEnv.
    ''' Those variables are set on this process, and the child inherits them. Returns True only on
    ''' exit code 0.
    ''' </summary>
    Private Function RunExe(ByVal ExeName As String, ByRef ExeArgs As String, Optional ByVal Do32Bit As Boolean = False) As Object

        Dim NewApp As System.Diagnostics.Process
        Dim AppStartInfo As ProcessStartInfo

        If Do32Bit = True Then
            Set32BitEnv()
        End If

        NewApp = New System.Diagnostics.Process
        AppStartInfo = New System.Diagnostics.ProcessStartInfo(ExeName)
        AppStartInfo.Arguments = ExeArgs.Replace("\", Path.DirectorySeparatorChar)
        NewApp.StartInfo = AppStartInfo
        NewApp.Start()

        ' Polls every 500 ms and pumps messages so the form stays responsive while the tool runs.
        Do While NewApp.HasExited = False
            Threading.Thread.Sleep(500)
            System.Windows.Forms.Application.DoEvents()
        Loop

        ' Switches back to the 64-bit environment, which every later call expects unless it asks
        ' for 32-bit.
        If Do32Bit = True Then
            Set64BitEnv()
        End If

        If NewApp.ExitCode = 0 Then
            RunExe = True
        Else
            RunExe = False
        End If
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            ImageFolder.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            OutputFolder.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            TempFolder.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub ImageFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImageFolder.TextChanged
        'Save as default
        SaveSetting("QuavaTro", "ProgramSettings", "ImageFolder", ImageFolder.Text)
    End Sub

    Private Sub OutputFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputFolder.TextChanged
        'Save as default
        SaveSetting("QuavaTro", "ProgramSettings", "OutputFolder", OutputFolder.Text)
    End Sub


    Private Sub TempFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TempFolder.TextChanged
        'Save as default
        SaveSetting("QuavaTro", "ProgramSettings", "TempFolder", TempFolder.Text)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim CoverageName As String
        Dim UNCPath As String

        'Ask for the name of the coverage under GeoServer
        CoverageName = InputBox("What do you want to call the coverage? This will be the name in GeoServer.", "Enter Coverage Name", GetSetting("QuavaTro", "ProgramSettings", "CoverageName", ""))
        If String.IsNullOrEmpty(CoverageName) Then MsgBox("Exiting. Nothing done.") : Exit Sub

        SaveSetting("QuavaTro", "ProgramSettings", "CoverageName", CoverageName)
        'Ask for the UNC Path from GeoServer server to the files
        UNCPath = InputBox("What will be the network UNC path from GeoServer to the raster data? " + vbCrLf + vbCrLf + "for example: \\mapserver.example\data_F" + vbCrLf + vbCrLf + "Note: If GeoServer is running on the same machine as the data, this can simply be a drive letter. (eg. C:)" + vbCrLf + vbCrLf + "However, if the data is on a different networked machine, this has to be a UNC path, mapping a network drive to a drive letter will NOT work because GeoServer is running as a service, and services cannot use mapped drives.", "Enter GeoServer UNC Path", GetSetting("QuavaTro", "ProgramSettings", "UNCPath", ""))
        If String.IsNullOrEmpty(UNCPath) Then MsgBox("Exiting. Nothing done.") : Exit Sub

        SaveSetting("QuavaTro", "ProgramSettings", "UNCPath", UNCPath)

        CreateMosaicFiles(CoverageName, UNCPath, OutputFolder.Text)

        MsgBox("Mosaicing complete. Ready for GeoServer mosaic driver. Copy just the mosaic.* files to the Geoserver machine and setup the Mosaic CoverageStore normally. The actual image files should stay where they are.")
    End Sub

    Private Sub CreateMosaicFiles(ByVal CoverageName As String, ByVal UNCPath As String, ByVal TheFolder As String)
        Dim DirectoryResolutionDeg As Double
        Dim astrExts(0) As String
        astrExts(0) = "*.tif"
        Dim oDS As OSGeo.OGR.DataSource
        Dim poLayer As OSGeo.OGR.Layer

        'Make sure we can load files 
        Gdal.AllRegister()

        'Loop through every TIFF in the location
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(TheFolder, FileIO.SearchOption.SearchTopLevelOnly, astrExts)

            Dim thisdataset As OSGeo.GDAL.Dataset
            Dim adfGeoTransform(6) As Double


            'What is the resolution of the  file (1,2,4,8,16,32,64)
            Try
                thisdataset = Gdal.Open(foundFile, Access.GA_ReadOnly)

                thisdataset.GetGeoTransform(adfGeoTransform)
                'We need the PixelSize though to find if we need to generate overviews
                DirectoryResolutionDeg = -adfGeoTransform(5)
                thisdataset.Dispose()

            Catch ex As Exception

            End Try


        Next
        ' DirectoryResolutionDeg holds the pixel height of the last tile that opened. The Levels
        ' below assume every tile shares it, and it stays 0 if none opened.
        CreateMosaicIndex(TheFolder, UNCPath)

        'Create the mosaic properties file needed for Geoserver
        Ogr.RegisterAll()

        oDS = Ogr.Open(TheFolder + "\mosaic.shp", 0)

        If IsNothing(oDS) Then MsgBox("Couldn't open " + TheFolder + "\mosaic.shp for reading") : Exit Sub

        poLayer = oDS.GetLayerByIndex(0)

        Dim sEnv As New OSGeo.OGR.Envelope()
        Dim FeatureCount As Integer

        poLayer.GetExtent(sEnv, 0)
        FeatureCount = poLayer.GetFeatureCount(0)
        Dim Coords As String
        Coords = "GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.2572235630016,AUTHORITY[""EPSG"",""7030""]],AUTHORITY[""EPSG"",""6326""]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433],AUTHORITY[""EPSG"",""4326""]]"
        IO.File.WriteAllText(TheFolder + "\mosaic.prj", Coords)

        Dim properties As String
        If ElevationData.Checked = True Then

            ' Each level pair doubles the pixel size, seven pairs in all. With 0.000008998230948
            ' the list starts "0.000008998230948,0.000008998230948
            ' 0.000017996461896,0.000017996461896 ..." and ends at 64 times that value.
            properties = "Name=" & CoverageName & vbCrLf & "Levels=" & DirectoryResolutionDeg & "," & DirectoryResolutionDeg & " " & DirectoryResolutionDeg * 2 & "," & DirectoryResolutionDeg * 2 & " " & DirectoryResolutionDeg * 4 & "," & DirectoryResolutionDeg * 4 & " " & DirectoryResolutionDeg * 8 & "," & DirectoryResolutionDeg * 8 & " " & DirectoryResolutionDeg * 16 & "," & DirectoryResolutionDeg * 16 & " " & DirectoryResolutionDeg * 32 & "," & DirectoryResolutionDeg * 32 & " " & DirectoryResolutionDeg * 64 & "," & DirectoryResolutionDeg * 64 & " " & vbCrLf & "LevelsNum=7" & vbCrLf & "Envelope2D=" & sEnv.MinX & "," & sEnv.MinY & " " & sEnv.MaxX & "," & sEnv.MaxY & vbCrLf & "NumFiles=" & FeatureCount & vbCrLf & "AbsolutePath=true"
        Else
            properties = "Name=" & CoverageName & vbCrLf & "Levels=" & DirectoryResolutionDeg & "," & DirectoryResolutionDeg & " " & DirectoryResolutionDeg * 2 & "," & DirectoryResolutionDeg * 2 & " " & DirectoryResolutionDeg * 4 & "," & DirectoryResolutionDeg * 4 & " " & DirectoryResolutionDeg * 8 & "," & DirectoryResolutionDeg * 8 & " " & DirectoryResolutionDeg * 16 & "," & DirectoryResolutionDeg * 16 & " " & DirectoryResolutionDeg * 32 & "," & DirectoryResolutionDeg * 32 & " " & DirectoryResolutionDeg * 64 & "," & DirectoryResolutionDeg * 64 & " " & vbCrLf & "LevelsNum=7" & vbCrLf & "Envelope2D=" & sEnv.MinX & "," & sEnv.MinY & " " & sEnv.MaxX & "," & sEnv.MaxY & vbCrLf & "NumFiles=" & FeatureCount & vbCrLf & "AbsolutePath=true"
        End If

        IO.File.WriteAllText(TheFolder + "\mosaic.properties", properties)

        oDS.Dispose()

    End Sub


    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim astrExts(2) As String
        astrExts(0) = "*.tif"
        astrExts(1) = "*.sid"
        astrExts(2) = "*.dem"

        Dim Opt As FileIO.SearchOption
        Dim TheCount As Integer

        Opt = FileIO.SearchOption.SearchAllSubDirectories
        TheCount = 0
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(ImageFolder.Text, Opt, astrExts)
            'Only move files that are already processed
            If foundFile.Contains(Path.DirectorySeparatorChar & "Completed" & Path.DirectorySeparatorChar) Then
                Dim NewLocation As String
                ' Keeps everything before "Completed", including the trailing backslash.
                ' "C:\In\Completed\a.tif" goes back to "C:\In\a.tif".
                NewLocation = foundFile.Substring(0, foundFile.IndexOf("Completed"))
                IO.File.Move(foundFile, NewLocation + Path.GetFileName(foundFile))

            End If
        Next

        MsgBox("Restore complete")

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim DirectoryResolutionDeg As Double
        Dim VRTFile As String
        Dim TIFFFile As String
        Dim GeoServerUNCPath As String
        Dim CoverageName As String


        Try
            MkDir(OutputFolder.Text + "\DegreeOverviews")
        Catch ex As Exception

        End Try

        Dim AstrExts(0) As String
        AstrExts(0) = "*.txt"

        ' Lon*.txt lists are appended to below, so lists left from an earlier run are deleted
        ' first.
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(OutputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, AstrExts)
            If IO.Path.GetFileName(foundFile).StartsWith("Lon") Then
                Kill(foundFile)
            End If
        Next

        Dim ThisDataSet As OSGeo.GDAL.Dataset

        Dim LonTmp As Double
        Dim LatTmp As Double

        AstrExts(0) = "*.tif"

        Gdal.AllRegister()

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(OutputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, AstrExts)
            Try
                'Open dataset (raster file).
                ThisDataSet = Gdal.Open(foundFile, Access.GA_ReadOnly)
                Dim GeoTransform(6) As Double 'Must be double! Not an integer, not a single. Just sayin'

                ThisDataSet.GetGeoTransform(GeoTransform)
                Dim Lat, Lon As Integer
                Dim TWid As Integer, THt As Integer
                TWid = ThisDataSet.RasterXSize
                THt = ThisDataSet.RasterYSize

                DirectoryResolutionDeg = GeoTransform(1)
                LonTmp = GeoTransform(0) + TWid / 2 * GeoTransform(1)
                LatTmp = GeoTransform(3) + THt / 2 * GeoTransform(5)

                ' Convert.ToInt32 rounds to the nearest integer, so each list gathers tiles whose
                ' centres lie within half a degree of a whole degree. Example: centre -97.53,
                ' 35.47 goes to Lon98_Lat35.
                Lon = Math.Abs(Convert.ToInt32(LonTmp))
                Lat = Convert.ToInt32(LatTmp)

                Dim OUTTextFileName As String

                OUTTextFileName = OutputFolder.Text + "\Lon" & Lon.ToString & "_Lat" & Lat.ToString & ".txt"
                Dim logFile As System.IO.StreamWriter

                ' AppendText creates the list on first use and then adds one tile path per line.
                logFile = IO.File.AppendText(OUTTextFileName)
                logFile.WriteLine(foundFile)


                logFile.Close()


                ThisDataSet.Dispose()
            Catch ex As Exception

            End Try

        Next

        'Calculate the size we need the degree overview to be
        DirectoryResolutionDeg *= 16

        AstrExts(0) = "*.txt"

        For Each fl As String In My.Computer.FileSystem.GetFiles(OutputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, AstrExts)
            VRTFile = OutputFolder.Text + "\" + Path.GetFileNameWithoutExtension(fl) + ".VRT"
            RunExe("gdalbuildvrt", "-input_file_list " + Chr(34) + fl + Chr(34) + " " + Chr(34) + VRTFile + Chr(34), True)
            ' Output goes to the DegreeOverviews subfolder. Top-level searches of OutputFolder
            ' therefore never pick these files up as tiles.
            TIFFFile = OutputFolder.Text + "\DegreeOverviews" + "\" + Path.GetFileNameWithoutExtension(fl) + ".tif"
            ' Warps at 16 times the last tile's pixel width. 0.000008998230948 * 16 =
            ' 0.000143971695168.
            WarpToGTiff4326(VRTFile, TIFFFile, "4326", DirectoryResolutionDeg, InterpolationMethod.SelectedItem)
            'Compress single tiles
            'Generate overviews for single tiles
            CompressTile(TIFFFile)
            GenerateOverviews(TIFFFile)

        Next

        'Do the mosaic index as a separate coverage
        GeoServerUNCPath = GetSetting("QuavaTro", "ProgramSettings", "UNCPath", "")
        CoverageName = GetSetting("QuavaTro", "ProgramSettings", "CoverageName", "")
        ' Uses the coverage name and UNC path saved by Phase 3, with "_DegreeOverviews" added to
        ' the name.
        CreateMosaicFiles(CoverageName & "_" & "DegreeOverviews", GeoServerUNCPath, OutputFolder.Text + "\DegreeOverviews")
        MsgBox("Degree Overview Mosaicing complete. Ready for GeoServer mosaic driver. Copy just the mosaic.* files to the Geoserver machine and setup the Mosaic CoverageStore normally. The actual image files should stay where they are.")


    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Form2.Show()
    End Sub
End Class
