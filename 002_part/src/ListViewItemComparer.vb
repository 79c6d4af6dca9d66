''' <summary>
''' Compares two ListView rows by one column, in the given order: as numbers when both cells read as
''' numbers (currency symbol and spaces aside, comma or dot as the decimal mark), else by their text.
''' </summary>
Public Class ListViewItemComparer
    Implements System.Collections.IComparer

    Private ReadOnly col As Integer
    Private ReadOnly order As SortOrder

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        col = column
        Me.order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim TextX As String = CType(x, ListViewItem).SubItems(col).Text
        Dim TextY As String = CType(y, ListViewItem).SubItems(col).Text
        Dim NumberX, NumberY As Double
        Dim result As Integer
        If ReadNumber(TextX, NumberX) AndAlso ReadNumber(TextY, NumberY) Then
            result = NumberX.CompareTo(NumberY)
        Else
            result = String.Compare(TextX, TextY)
        End If
        If order = SortOrder.Descending Then result = -result
        Return result
    End Function

    Private Shared Function ReadNumber(ByVal Text As String, ByRef Number As Double) As Boolean
        Dim Plain As String = Text.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol, "").Replace(",", ".")
        Return Double.TryParse(Plain, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number)
    End Function
End Class
