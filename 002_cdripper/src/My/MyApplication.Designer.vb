Namespace My

    Partial Friend Class MyApplication
        ' frmMain is the main form; the program ends when it closes.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.cdripper.frmMain
        End Sub
    End Class
End Namespace
