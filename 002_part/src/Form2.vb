''' <summary>
''' The main window: the справки Б archived in db\Archived FormB\&lt;RSA&gt;\, one &lt;id&gt;.xml each. A double
''' click opens the beer write-off of that справка Б; the button opens the waybills.
''' </summary>
Public Class Form2
    Private Sub Form2_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        LV.Clear()
        LV.Columns.Add("Справка Б", 250)
        Dim Folder As String = PathCon("db\Archived FormB\" & RSA)
        If Not FileIO.FileSystem.DirectoryExists(Folder) Then Exit Sub
        For Each File As String In IO.Directory.GetFiles(Folder, "*.xml")
            LV.Items.Add(IO.Path.GetFileNameWithoutExtension(File))
        Next
    End Sub

    Private Sub LV_DoubleClick(sender As Object, e As EventArgs) Handles LV.DoubleClick
        If LV.SelectedItems.Count = 0 Then Exit Sub
        FormBForAdvancedView = LV.SelectedItems(0).Text
        FormWriteOffBeer.Show()
        Me.Hide()
    End Sub

    Private Sub ButtonTTN_Click(sender As Object, e As EventArgs) Handles ButtonTTN.Click
        Form6.Show()
        Me.Hide()
    End Sub
End Class
