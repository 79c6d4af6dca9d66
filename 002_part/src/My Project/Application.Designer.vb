Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            Me.EnableVisualStyles = True
        End Sub
        Protected Overrides Sub OnCreateMainForm()
            ReadSettings()
            Me.MainForm = Global.ЕГАИС.Form2
        End Sub
    End Class
End Namespace
