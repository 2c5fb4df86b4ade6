Namespace My
    ' Makes MainForm the window that the application framework opens at start.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SceneReblocker.MainForm
        End Sub
    End Class
End Namespace
