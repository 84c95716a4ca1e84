Imports QuavaTro

''' <summary>
''' The test reaches the instructions only through the link, as a user would.
''' </summary>
Public Class InstructionsTests
    <Fact>
    Public Sub TheLinkOpensTheInstructions()
        Using form As Form1 = Start("", "")
            ' What a click on the link raises.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.LinkLabel1, {New LinkLabelLinkClickedEventArgs(form.LinkLabel1.Links(0))})
            ' Single throws unless exactly one open form has this caption, so a second
            ' instructions window fails the test.
            Dim instructions As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Instructions")
            For Each phase As String In {"PHASE 1", "PHASE 2", "PHASE 3", "PHASE 4"}
                Assert.Contains(phase, instructions.Controls(0).Text)
            Next
            ' Closing the window keeps it out of Application.OpenForms in later tests.
            instructions.Close()
        End Using
    End Sub
End Class
