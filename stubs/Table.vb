' Part of the stand-ins for Excel and OpenOffice/LibreOffice Calc: the cells a program gives a sheet,
' written to a file a row a line, cells tab-separated.
Public Class Table
    Private ReadOnly Cells As New Dictionary(Of Tuple(Of Integer, Integer), String)

    Public Sub SetText(ByVal Row As Integer, ByVal Column As Integer, ByVal Text As String)
        Cells(Tuple.Create(Row, Column)) = Text
    End Sub

    Public Sub Save(ByVal FileName As String)
        Dim Rows As Integer = If(Cells.Count = 0, 0, Cells.Keys.Max(Function(k) k.Item1))
        Dim Columns As Integer = If(Cells.Count = 0, 0, Cells.Keys.Max(Function(k) k.Item2))
        Dim Lines As New List(Of String)
        For Row As Integer = 1 To Rows
            Dim Line As New List(Of String)
            For Column As Integer = 1 To Columns
                Dim Text As String = Nothing
                Cells.TryGetValue(Tuple.Create(Row, Column), Text)
                Line.Add(Text)
            Next
            Lines.Add(String.Join(vbTab, Line))
        Next
        IO.File.WriteAllLines(FileName, Lines)
    End Sub
End Class
