<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.ImageFolder = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.OutputFolder = New System.Windows.Forms.TextBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.TempFolder = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.InterpolationMethod = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.NearBlack = New System.Windows.Forms.CheckBox
        Me.Recurse = New System.Windows.Forms.CheckBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.ElevationData = New System.Windows.Forms.CheckBox
        Me.TileOverlap = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(7, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(569, 35)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "This program takes any number of raster images in a directory and converts them to" & _
            " 3.25 minute squares, GeoTiff, in WGS84 (EPSG:4326) with overviews." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'ImageFolder
        '
        Me.ImageFolder.Location = New System.Drawing.Point(89, 130)
        Me.ImageFolder.Name = "ImageFolder"
        Me.ImageFolder.Size = New System.Drawing.Size(379, 20)
        Me.ImageFolder.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 133)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Input Folder"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(483, 130)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(89, 19)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Select"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(483, 165)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(89, 19)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Select"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 168)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Output Folder"
        '
        'OutputFolder
        '
        Me.OutputFolder.Location = New System.Drawing.Point(89, 165)
        Me.OutputFolder.Name = "OutputFolder"
        Me.OutputFolder.Size = New System.Drawing.Size(379, 20)
        Me.OutputFolder.TabIndex = 4
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(163, 265)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(236, 23)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "Phase 1: Split images into tiles and merge"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(12, 393)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(566, 20)
        Me.TextBox2.TabIndex = 8
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(483, 205)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(89, 19)
        Me.Button5.TabIndex = 12
        Me.Button5.Text = "Select"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 208)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Temp Folder"
        '
        'TempFolder
        '
        Me.TempFolder.Location = New System.Drawing.Point(89, 205)
        Me.TempFolder.Name = "TempFolder"
        Me.TempFolder.Size = New System.Drawing.Size(379, 20)
        Me.TempFolder.TabIndex = 10
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(163, 294)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(236, 22)
        Me.Button4.TabIndex = 15
        Me.Button4.Text = "Phase 2: Compress and create overviews"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'InterpolationMethod
        '
        Me.InterpolationMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InterpolationMethod.FormattingEnabled = True
        Me.InterpolationMethod.Items.AddRange(New Object() {"near", "bilinear", "cubic", "cubicspline", "lanczos"})
        Me.InterpolationMethod.Location = New System.Drawing.Point(421, 266)
        Me.InterpolationMethod.Name = "InterpolationMethod"
        Me.InterpolationMethod.Size = New System.Drawing.Size(140, 21)
        Me.InterpolationMethod.TabIndex = 16
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(418, 250)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Interpolation Method"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(163, 322)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(236, 22)
        Me.Button6.TabIndex = 18
        Me.Button6.Text = "Phase 3: Create Mosaic Files"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'NearBlack
        '
        Me.NearBlack.AutoSize = True
        Me.NearBlack.Checked = True
        Me.NearBlack.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NearBlack.Location = New System.Drawing.Point(405, 298)
        Me.NearBlack.Name = "NearBlack"
        Me.NearBlack.Size = New System.Drawing.Size(189, 17)
        Me.NearBlack.TabIndex = 19
        Me.NearBlack.Text = "Remove black borders (nearblack)"
        Me.NearBlack.UseVisualStyleBackColor = True
        '
        'Recurse
        '
        Me.Recurse.AutoSize = True
        Me.Recurse.Location = New System.Drawing.Point(451, 108)
        Me.Recurse.Name = "Recurse"
        Me.Recurse.Size = New System.Drawing.Size(117, 17)
        Me.Recurse.TabIndex = 20
        Me.Recurse.Text = "Process Subfolders"
        Me.Recurse.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 429)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(565, 16)
        Me.ProgressBar1.TabIndex = 21
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(341, 451)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(236, 22)
        Me.Button7.TabIndex = 22
        Me.Button7.Text = "Restore ""Completed"" to original file locations"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(163, 350)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(236, 22)
        Me.Button8.TabIndex = 23
        Me.Button8.Text = "Phase 4: Create 1 Degree Overviews"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(4, 50)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(61, 13)
        Me.LinkLabel1.TabIndex = 24
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Instructions"
        '
        'ElevationData
        '
        Me.ElevationData.AutoSize = True
        Me.ElevationData.Location = New System.Drawing.Point(405, 321)
        Me.ElevationData.Name = "ElevationData"
        Me.ElevationData.Size = New System.Drawing.Size(138, 17)
        Me.ElevationData.TabIndex = 25
        Me.ElevationData.Text = "Treat as Elevation Data"
        Me.ElevationData.UseVisualStyleBackColor = True
        '
        'TileOverlap
        '
        Me.TileOverlap.Location = New System.Drawing.Point(407, 352)
        Me.TileOverlap.Name = "TileOverlap"
        Me.TileOverlap.Size = New System.Drawing.Size(38, 20)
        Me.TileOverlap.TabIndex = 26
        Me.TileOverlap.Text = "0"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(459, 355)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 13)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = "Tile Overlap in Pixels"
        '
        'Form1
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 481)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TileOverlap)
        Me.Controls.Add(Me.ElevationData)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Recurse)
        Me.Controls.Add(Me.NearBlack)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.InterpolationMethod)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TempFolder)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OutputFolder)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ImageFolder)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "Form1"
        Me.Text = "JALVOTIX Raster Normalizer 32 Bit V 1.0.2"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ImageFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TempFolder As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents InterpolationMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents NearBlack As System.Windows.Forms.CheckBox
    Friend WithEvents Recurse As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents ElevationData As System.Windows.Forms.CheckBox
    Friend WithEvents TileOverlap As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
