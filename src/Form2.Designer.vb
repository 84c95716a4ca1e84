<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(564, 457)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Lines = New String() { _
            "This program reprojects the raster images (.tif, .sid, .dem) of a folder to WGS84 (EPSG:4326) and cuts them into quarter-quad tiles of 1/16 degree (3.75 minutes), GeoTiff, with overviews. Run the phases in order.", _
            "", _
            "FOLDERS", _
            "Input Folder: the folder that holds the images. Check Process Subfolders to read the folders below it too.", _
            "Output Folder: where the tiles and the mosaic files are written. It is created if it is missing.", _
            "Temp Folder: where each image is warped before it is tiled.", _
            "Type a folder, or click Select to browse for one. The folders and options are kept as defaults for the next start.", _
            "", _
            "PHASE 1: SPLIT IMAGES INTO TILES AND MERGE", _
            "Each image's EPSG code is read first. If some images have none, they are listed, and you are asked for an EPSG code to use for them, or SKIP to leave them where they are. With a code, you are then asked for the pixel size of those images in meters. Cancel at either question ends without doing anything.", _
            "Next, ""Ready to process folder"": OK starts, Cancel stops.", _
            "Each image is warped to EPSG:4326 at its own pixel size with the Interpolation Method chosen (near, bilinear, cubic, cubicspline or lanczos). ""Remove black borders (nearblack)"" then clears the near-black edges of the warped image.", _
            "One tile is made for each quarter-quad cell that the image meets, named after its cell: latitude degree, longitude degree, ""-"", row letter, column number and quadrant (for example 35097-C53.tif). A tile covers 1/16 degree plus ""Tile Overlap in Pixels"" on each side. A tile that already exists is merged into, so images that meet one cell build one tile.", _
            "Tiles have three byte bands, with 0 where there is no image. ""Treat as Elevation Data"" makes one Float32 band filled with -32767 instead.", _
            "Each image that is done is moved into a Completed folder beside it, so that it is not processed again.", _
            "", _
            "PHASE 2: COMPRESS AND CREATE OVERVIEWS", _
            "Each tile in the Output Folder is JPEG compressed (YCbCr, tiled) and given overviews at 2, 4, 8, 16, 32 and 64. Elevation tiles stay uncompressed and get the overviews.", _
            "", _
            "PHASE 3: CREATE MOSAIC FILES", _
            "You are asked for the coverage name (its name in GeoServer), then for the UNC path from the GeoServer machine to the data (a drive letter where GeoServer runs on the same machine; not a mapped drive). mosaic.shp, .shx, .dbf, .prj and .properties are written to the Output Folder. Copy just the mosaic.* files to the GeoServer machine and set up the Mosaic CoverageStore; the tiles stay where they are.", _
            "", _
            "PHASE 4: CREATE 1 DEGREE OVERVIEWS", _
            "The tiles are listed by whole degree (Lon98_Lat35.txt and so on). Each list becomes one image in the DegreeOverviews folder of the Output Folder, at 16 times the tile pixel size, compressed and with overviews, and its mosaic files are written there with the coverage name and UNC path of Phase 3 (the name ends in _DegreeOverviews).", _
            "", _
            "RESTORE ""COMPLETED"" TO ORIGINAL FILE LOCATIONS", _
            "Moves every image in a Completed folder under the Input Folder back where it was, so that it can be processed again."}
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 481)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "Form2"
        Me.Text = "Instructions"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
