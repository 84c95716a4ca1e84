Namespace My

    Partial Friend Class MyApplication

        'Form1 is the main form; the program ends when it closes.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.QuavaTro.Form1
        End Sub
    End Class

End Namespace
