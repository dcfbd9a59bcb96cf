Namespace My

    'The application framework's Main runs MyApplication, whose main form is frmMain.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FileUndelete.frmMain
        End Sub
    End Class
End Namespace
