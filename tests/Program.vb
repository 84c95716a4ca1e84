Imports QuavaTro

<Assembly: Xunit.v3.Parallelization(Mode:=Xunit.Sdk.ParallelMode.None)>

' Starts the program as its user does, and makes and reads the files around it.
Public Module Program
    Public ReadOnly FWTools As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "FWTools"))

    ' The PATH the tests started with; each start of the program adds FWTools to it.
    Private ReadOnly StartPath As String = Environment.GetEnvironmentVariable("PATH")

    ' Forgets every saved setting and what an earlier start set in PATH; with a folder, keeps it as
    ' the FWTools folder an earlier start saved.
    Public Sub NewSettings(Optional ByVal fwtoolsFolder As String = Nothing)
        Environment.SetEnvironmentVariable("PATH", StartPath)
        Try
            DeleteSetting("QuavaTro")
        Catch ex As ArgumentException
        End Try
        If fwtoolsFolder IsNot Nothing Then SaveSetting("QuavaTro", "ProgramSettings", "FWTools_DIR_32Bit", fwtoolsFolder)
    End Sub

    ' Starts the program after an earlier start, and types the input and output folders and a new temp folder.
    Public Function Start(ByVal input As String, ByVal output As String) As Form1
        NewSettings(FWTools)
        Dim form As New Form1
        form.Show()
        form.ImageFolder.Text = input
        form.OutputFolder.Text = output
        form.TempFolder.Text = NewFolder()
        Return form
    End Function

    Public Function NewFolder() As String
        ' With a space in its name, as a user's folders may have.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName().Replace(".", " "))).FullName
    End Function

    ' Runs one of GDAL's tools on a file and gives back what it printed.
    Public Function Tool(ByVal name As String, ByVal arguments As String, ByVal file As String) As String
        Dim info As New ProcessStartInfo(name, arguments & " """ & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using run As Process = Process.Start(info)
            Dim printed As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Return printed
        End Using
    End Function

    ' Clicks Phase 1, answers OK at "Ready to process folder", and sees it end.
    Public Sub Phase1(ByVal form As Form1, ByVal dialogs As Dialogs)
        dialogs.Answer("OK").Answer("OK")
        form.Button3.PerformClick()
        Assert.Contains("Tile Conversion Completed", dialogs.Said.Last())
    End Sub

    ' Clicks Phase 3, answers its coverage name and its UNC path ("/" where GeoServer sees the same
    ' paths), and sees it end.
    Public Sub Phase3(ByVal form As Form1, ByVal dialogs As Dialogs, ByVal coverage As String)
        dialogs.Answer("OK", coverage).Answer("OK", "/").Answer("OK")
        form.Button6.PerformClick()
        Assert.Contains("Mosaicing complete", dialogs.Said.Last())
    End Sub

    ' The lines of what gdalinfo says of a file, with each band's computed minimum and maximum.
    Public Function Info(ByVal file As String) As String()
        Return Tool("gdalinfo", "-mm", file).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' A 1 km square image of 10 m pixels near 35.47 N, 97.52 W, given in UTM 14N coordinates; its
    ' projection and bands are in the options.
    Public Function MakeImage(ByVal folder As String, ByVal name As String, Optional ByVal options As String = "-a_srs EPSG:32614 -bands 3 -burn 200") As String
        Dim file As String = Path.Combine(folder, name)
        Tool("gdal_create", "-of GTiff -outsize 100 100 -a_ullr 634000 3926500 635000 3925500 " & options, file)
        Return file
    End Function
End Module
