''' <summary>
''' The forms Form9 opens: what they hold is not part of this program yet.
''' </summary>
Public Class Form11
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Информация"
    End Sub
End Class

Public Class FormDivisive
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Акт расхождений"
    End Sub

    Private Sub FormDivisive_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Form9.Show()
    End Sub
End Class

Public Class FormVozvrat
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Возврат поставщику"
    End Sub

    Private Sub FormVozvrat_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Form9.Show()
    End Sub
End Class
