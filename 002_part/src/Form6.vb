''' <summary>
''' The waybills archived in db\Archived TTN\&lt;RSA&gt;\. A double click opens one in Form9.
''' </summary>
Public Class Form6
    ''' <summary>
    ''' Runs both when the form becomes visible and on Refresh, so each reshow rebuilds the list.
    ''' LV.Clear drops the columns as well, which is why they are added again.
    ''' </summary>
    Private Sub Form6_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged, ButtonRefresh.Click
        If Not Me.Visible Then Exit Sub
        LV.Clear()
        LV.Columns.Add("Накладная", 120)
        LV.Columns.Add("Дата", 100)
        LV.Columns.Add("Поставщик", 300)
        LV.Columns.Add("Файл", 250)
        Dim Folder As String = PathCon("db\Archived TTN\" & RSA)
        If Not FileIO.FileSystem.DirectoryExists(Folder) Then Exit Sub
        For Each File As String In IO.Directory.GetFiles(Folder, "*.xml")
            Dim Name As String = IO.Path.GetFileName(File)
            ' WaitAnswer_ files and the -FormBRegInfo and -TransitInfo companions share this
            ' folder but are not listed.
            If Name.StartsWith("WaitAnswer_") Or Name.EndsWith("-FormBRegInfo.xml") Or Name.EndsWith("-TransitInfo.xml") Then Continue For
            ' A file that fails to parse, or lacks one of the elements, is logged and skipped, and
            ' the other files are still listed.
            Try
                Dim Item As New ListViewItem({GetWayBill_Name(File), GetWayBill_Date(File), GetWayBill_Provider(File), Name})
                Item.Tag = File
                LV.Items.Add(Item)
            Catch ex As Exception
                ErrorLogWrite(ex)
            End Try
        Next
    End Sub

    Private Sub LV_DoubleClick(sender As Object, e As EventArgs) Handles LV.DoubleClick
        If LV.SelectedItems.Count = 0 Then Exit Sub
        ' Passes the full path from Tag, not the displayed name, to Form9 through the shared
        ' global.
        LoadedTTNForAdvancedView = LV.SelectedItems(0).Tag
        Form9.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Form2 hid itself when it opened this form, so closing this form brings Form2 back.
    ''' </summary>
    Private Sub Form6_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Form2.Show()
    End Sub
End Class
