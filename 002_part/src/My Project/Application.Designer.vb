Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ReadSettings()
            Me.MainForm = Global.ЕГАИС.Form2
        End Sub
    End Class
End Namespace
