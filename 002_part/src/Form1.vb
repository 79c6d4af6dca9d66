''' <summary>
''' The modal editor of one value of FormWriteOffBeer's list: the caller fills Text, Label1 and
''' TextBox1 and reads TextBox1 back.
''' </summary>
Public Class Form1
End Class
