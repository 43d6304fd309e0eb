Namespace My
    Partial Friend Class MyApplication
        ' The form that My.Application opens at start.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SaMoSa.Form1
        End Sub
    End Class
End Namespace
