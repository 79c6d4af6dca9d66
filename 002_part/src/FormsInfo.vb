''' <summary>
''' The forms Form9 opens: what they hold is not part of this program yet.
''' </summary>
Public Class Form11
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Информация"
    End Sub
End Class

''' <summary>A form Form9 hides itself for: the waybill comes back when it closes.</summary>
Public Class FormFromWaybill
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Form9.Show()
    End Sub
End Class

Public Class FormDivisive
    Inherits FormFromWaybill

    Public Sub New()
        Me.Text = "Акт расхождений"
    End Sub
End Class

Public Class FormVozvrat
    Inherits FormFromWaybill

    Public Sub New()
        Me.Text = "Возврат поставщику"
    End Sub
End Class
