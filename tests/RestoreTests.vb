Imports QuavaTro

Public Class RestoreTests
    <Fact>
    Public Sub RestorePutsCompletedImagesBackWhereTheyWere()
        Dim input As String = NewFolder(), output As String = NewFolder()
        ' The two images sit at different depths, so Recurse must reach the sub folder. Sorted,
        ' a.tif comes before sub's b.tif, which matches the order of the images array.
        Dim images As String() = {MakeImage(input, "a.tif"), MakeImage(Directory.CreateDirectory(Path.Combine(input, "sub")).FullName, "b.tif")}
        Using dialogs As New Dialogs, form As Form1 = Start(input, output)
            form.Recurse.Checked = True
            Phase1(form, dialogs)
            ' Phase 1 moved each image into a Completed folder inside its own directory, not into
            ' one shared Completed folder.
            Assert.Equal({Path.Combine(input, "Completed", "a.tif"), Path.Combine(input, "sub", "Completed", "b.tif")}, Directory.GetFiles(input, "*.tif", SearchOption.AllDirectories).OrderBy(Function(f) f))
            ' A second Phase 1 finds that both are done.
            dialogs.Answer("OK").Answer("OK")
            form.Button3.PerformClick()
            ' Phase1 accounts for the first two dialogs, so this click's message is the third and
            ' Restore's is the fourth.
            Assert.Contains("No images found", dialogs.Said(2))
            form.Button7.PerformClick()
            Assert.Contains("Restore complete", dialogs.Said(3))
        End Using
        ' This is checked after the form is disposed: each restored path must equal its original
        ' exactly.
        Assert.Equal(images, Directory.GetFiles(input, "*.tif", SearchOption.AllDirectories).OrderBy(Function(f) f))
    End Sub
End Class
