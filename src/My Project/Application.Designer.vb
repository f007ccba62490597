Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SolveRia.SolveRia
        End Sub
    End Class
End Namespace
