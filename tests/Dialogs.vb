Imports System.Reflection

' Answers the dialogs that the program opens (MsgBox, InputBox, FolderBrowserDialog) as a person
' would, each with the next answer given, and keeps what each one said.
Public Class Dialogs
    Implements IDisposable
    Private ReadOnly Answers As New Queue(Of String())
    Public ReadOnly Said As New List(Of String)
    Private WithEvents Ticker As New Timer With {.Interval = 50, .Enabled = True}
    Private Answered As Form

    ' The program's End (at the FWTools prompt) would close the test run as if it had passed.
    Public Sub New()
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Ended
    End Sub

    Private Sub Ended(ByVal sender As Object, ByVal e As EventArgs)
        Console.Error.WriteLine("The program ended during a test. Its dialogs said: " & String.Join(" | ", Said))
        Process.GetCurrentProcess().Kill()
    End Sub

    ' Clicks the button so named, after typing the text (into a text box, or a folder chosen in a tree).
    Public Function Answer(ByVal button As String, Optional ByVal typed As String = Nothing) As Dialogs
        Answers.Enqueue({button, typed})
        Return Me
    End Function

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        Dim dialog As Form = Nothing
        For Each open As Form In Application.OpenForms
            If open.Modal AndAlso open.Visible AndAlso open IsNot Answered Then dialog = open
        Next
        If dialog Is Nothing Then Return
        Answered = dialog
        Said.Add(TextOf(dialog))
        If Answers.Count = 0 Then Said.Add("(no answer)") : dialog.Close() : Return
        Dim reply As String() = Answers.Dequeue()
        If reply(1) IsNot Nothing Then
            Dim tree As TreeView = Controls(dialog).OfType(Of TreeView).FirstOrDefault()
            If tree Is Nothing Then Controls(dialog).OfType(Of TextBox).First().Text = reply(1) Else Browse(tree, reply(1))
        End If
        Controls(dialog).OfType(Of Button).First(Function(b) b.Text = reply(0)).PerformClick()
    End Sub

    ' Opens the browser's tree as a person would, down through My Computer and the disk to the
    ' folder's first part, then part by part, and selects the folder.
    Private Shared Sub Browse(ByVal tree As TreeView, ByVal folder As String)
        tree.SelectedNode = Find(tree.Nodes, folder.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries), 0)
    End Sub

    Private Shared Function Find(ByVal nodes As TreeNodeCollection, ByVal parts As String(), ByVal depth As Integer) As TreeNode
        For Each node As TreeNode In nodes
            If node.Text <> parts(0) Then Continue For
            If parts.Length = 1 Then Return node
            node.Expand()
            Return Find(node.Nodes, parts.Skip(1).ToArray(), 2)
        Next
        If depth = 2 Then Return Nothing
        For Each node As TreeNode In nodes
            node.Expand()
            Dim found As TreeNode = Find(node.Nodes, parts, depth + 1)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    ' The caption, the controls' text, and a message box's message, which it draws itself.
    Private Shared Function TextOf(ByVal dialog As Form) As String
        Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim parts As IEnumerable(Of String) = {dialog.Text}.Concat(Controls(dialog).Select(Function(c) c.Text))
        If message IsNot Nothing Then parts = parts.Concat({CStr(message.GetValue(dialog))})
        Return String.Join(vbLf, parts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
        RemoveHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Ended
    End Sub
End Class
