Imports QuavaTro

Public Class StartTests
    <Fact>
    Public Sub FirstStartAsksForFWToolsAndLaterStartsRestoreTheSettings()
        NewSettings()
        Dim input As String = NewFolder()
        Using dialogs As New Dialogs, form As New Form1
            ' Answers are used in order. The first folder lacks gdalwarp.exe, which brings an
            ' error and then a second prompt, and that prompt is answered with FWTools.
            dialogs.Answer("OK", NewFolder()).Answer("OK").Answer("OK", FWTools)
            form.Show()
            Assert.Contains("FWTools", dialogs.Said(0))
            Assert.Contains("Couldn't find gdalwarp.exe", dialogs.Said(1))
            ' Exactly three dialogs means the FWTools folder was accepted without a further
            ' prompt.
            Assert.Equal(3, dialogs.Said.Count)
            ' VB's GetSetting reads the value stored under QuavaTro and ProgramSettings, and this
            ' key holds the second, accepted folder.
            Assert.Equal(FWTools, GetSetting("QuavaTro", "ProgramSettings", "FWTools_DIR_32Bit"))
            form.ImageFolder.Text = input
            form.OutputFolder.Text = "/tmp/out"
            form.TempFolder.Text = "/tmp/temp"
            form.NearBlack.Checked = False
            form.Recurse.Checked = True
            form.ElevationData.Checked = True
            form.TileOverlap.Text = "5"
            ' Phase 1 saves the options, and finds nothing to do in an empty folder.
            dialogs.Answer("OK")
            form.Button3.PerformClick()
            ' Index 3 follows the three startup dialogs.
            Assert.Contains("No images found", dialogs.Said(3))
        End Using
        Using dialogs As New Dialogs, form As New Form1
            form.Show()
            ' No dialog on this start shows that the saved FWTools folder is reused.
            Assert.Empty(dialogs.Said)
            Assert.Equal({input, "/tmp/out", "/tmp/temp", "5"}, {form.ImageFolder.Text, form.OutputFolder.Text, form.TempFolder.Text, form.TileOverlap.Text})
            ' The checkbox states come back as the first form left them, including the one that
            ' was unchecked.
            Assert.Equal({False, True, True}, {form.NearBlack.Checked, form.Recurse.Checked, form.ElevationData.Checked})
        End Using
    End Sub

    <Fact>
    Public Sub SelectChoosesTheInputFolderAndTheNextStartShowsIt()
        Dim input As String = NewFolder()
        Using dialogs As New Dialogs, form As Form1 = Start("", "")
            dialogs.Answer("OK", input)
            ' Button1 takes its folder from the queued OK answer and puts it in ImageFolder.
            form.Button1.PerformClick()
            Assert.Equal(input, form.ImageFolder.Text)
        End Using
        Using form As New Form1
            form.Show()
            ' The chosen folder reaches a new form even though Phase 1 never ran in this test.
            Assert.Equal(input, form.ImageFolder.Text)
        End Using
    End Sub
End Class
