' Stand-in for Microsoft Excel's automation object Excel.Application, which can't be had here: only
' the members the program calls on it, late bound. A workbook's SaveAs writes the cells it was given
' to the file, a row a line, cells tab-separated.
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")>
Public Class Application
    Private ReadOnly Books As New Workbooks
    Public Property ScreenUpdating As Boolean = True
    Public Property Visible As Boolean = True
    Public Property DisplayAlerts As Boolean = True

    Public ReadOnly Property Version As String
        Get
            ' Always "16.0" whatever is installed, whereas the real Version reports the version of
            ' the running Excel.
            Return "16.0"
        End Get
    End Property

    Public ReadOnly Property Workbooks(Optional ByVal Index As Object = Nothing) As Object
        Get
            If Index Is Nothing Then Return Books
            Return Books.Items(CInt(Index) - 1)
        End Get
    End Property

    Public Sub Quit()
        Books.Close()
    End Sub
End Class

Public Class Workbooks
    Public ReadOnly Items As New List(Of Workbook)

    Public Function Add() As Workbook
        Items.Add(New Workbook)
        Return Items.Last()
    End Function

    Public Sub Close()
        Items.Clear()
    End Sub
End Class

Public Class Workbook
    Private ReadOnly Sheets As New List(Of Worksheet) From {New Worksheet}

    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Return Sheets(CInt(Index) - 1)
        End Get
    End Property

    Public Sub SaveAs(ByVal FileName As String)
        Sheets(0).Table.Save(FileName)
    End Sub
End Class

Public Class Worksheet
    Public ReadOnly Table As New Table

    ''' <summary>
    ''' Each call makes a new Cell, so Cells(r, c).Value reads Nothing unless it was set through
    ''' that same object, whereas real Excel returns the cell's stored value.
    ''' </summary>
    Public ReadOnly Property Cells(ByVal Row As Integer, ByVal Column As Integer) As Cell
        Get
            Return New Cell(Table, Row, Column)
        End Get
    End Property

    Public ReadOnly Property Columns(Optional ByVal Address As Object = Nothing) As Range
        Get
            Return New Range
        End Get
    End Property

    Public ReadOnly Property Rows(Optional ByVal Address As Object = Nothing) As Range
        Get
            Return New Range
        End Get
    End Property
End Class

Public Class Cell
    Private ReadOnly Table As Table
    Private ReadOnly Row, Column As Integer
    Private Text As Object
    Public ReadOnly Font As New Font

    Public Sub New(ByVal Table As Table, ByVal Row As Integer, ByVal Column As Integer)
        Me.Table = Table
        Me.Row = Row
        Me.Column = Column
    End Sub

    Public Property Value As Object
        Get
            Return Text
        End Get
        Set(ByVal Value As Object)
            Text = Value
            Table.SetText(Row, Column, CStr(Value))
        End Set
    End Property
End Class

Public Class Font
    Public Property Bold As Boolean
End Class

''' <summary>Columns and rows: the program only formats them, which a file of text does not keep.</summary>
Public Class Range
    Public Property NumberFormatLocal As String

    Public ReadOnly Property EntireColumn As Range
        Get
            Return Me
        End Get
    End Property

    Public Function Range(ByVal Address As Object) As Range
        Return Me
    End Function

    ''' <summary>
    ''' Does nothing, unlike Excel, which resizes the columns to fit their contents.
    ''' </summary>
    Public Sub AutoFit()
    End Sub
End Class
