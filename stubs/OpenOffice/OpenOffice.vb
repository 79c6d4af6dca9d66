' Stand-in for the OpenOffice/LibreOffice automation object com.sun.star.ServiceManager, which can't
' be had here: only what the program calls on it. A Calc document stored at a URL is written as the
' Excel stand-in writes, a row a line, cells tab-separated; the product under
' /org.openoffice.Setup/Product is LibreOffice.
Imports System.Runtime.InteropServices

<ProgId("com.sun.star.ServiceManager")>
Public Class ServiceManager
    Public Function createInstance(ByVal Name As String) As Object
        If Name = "com.sun.star.frame.Desktop" Then Return New Desktop
        If Name = "com.sun.star.configuration.ConfigurationProvider" Then Return New ConfigurationProvider
        Throw New ArgumentException("No service " & Name)
    End Function

    Public Function Bridge_GetStruct(ByVal Name As String) As Object
        If Name = "com.sun.star.beans.PropertyValue" Then Return New PropertyValue
        Throw New ArgumentException("No struct " & Name)
    End Function
End Class

Public Class PropertyValue
    Public Property Name As String
    Public Property Value As Object
End Class

Public Class ConfigurationProvider
    ''' <summary>
    ''' Name is ignored here and only the nodepath argument is checked.
    ''' </summary>
    Public Function createInstanceWithArguments(ByVal Name As String, ByVal Arguments As Object()) As Object
        Dim NodePath As PropertyValue = Arguments.Cast(Of PropertyValue).FirstOrDefault(Function(p) p.Name = "nodepath")
        If NodePath Is Nothing OrElse CStr(NodePath.Value) <> "/org.openoffice.Setup/Product" Then Throw New ArgumentException("No node")
        Return New ConfigurationAccess
    End Function
End Class

Public Class ConfigurationAccess
    Public Function getByName(ByVal Name As String) As Object
        ' Fixed answers: the product is always LibreOffice 7.4 whatever suite is installed,
        ' whereas the real configuration reports the installed product.
        If Name = "ooName" Then Return "LibreOffice"
        If Name = "ooSetupVersion" Then Return "7.4"
        Throw New ArgumentException("No value " & Name)
    End Function
End Class

Public Class Desktop
    Public Function loadComponentFromURL(ByVal Url As String, ByVal Frame As String, ByVal Flags As Integer, ByVal Arguments As Object()) As SpreadsheetDocument
        If Url <> "private:factory/scalc" Then Throw New ArgumentException("Only a new Calc document")
        Return New SpreadsheetDocument
    End Function
End Class

Public Class SpreadsheetDocument
    Private ReadOnly Sheets As New Sheets

    Public Function getSheets() As Sheets
        Return Sheets
    End Function

    Public Sub storeToURL(ByVal Url As String, ByVal Arguments As Object())
        Sheets.getByIndex(0).Table.Save(New Uri(Url).LocalPath)
    End Sub

    ''' <summary>
    ''' Does nothing here, whereas the real close releases the document.
    ''' </summary>
    Public Sub close(ByVal DeliverOwnership As Boolean)
    End Sub
End Class

Public Class Sheets
    Private ReadOnly Items As New List(Of Sheet) From {New Sheet}

    Public Function getByIndex(ByVal Index As Integer) As Sheet
        Return Items(Index)
    End Function
End Class

Public Class Sheet
    Public ReadOnly Table As New Table

    Public Function getCellByPosition(ByVal Column As Integer, ByVal Row As Integer) As Cell
        Return New Cell(Table, Row + 1, Column + 1)
    End Function
End Class

Public Class Cell
    Private ReadOnly Table As Table
    Private ReadOnly Row, Column As Integer
    Public Property CharWeight As Single

    Public Sub New(ByVal Table As Table, ByVal Row As Integer, ByVal Column As Integer)
        Me.Table = Table
        Me.Row = Row
        Me.Column = Column
    End Sub

    Public Sub setString(ByVal Text As String)
        Table.SetText(Row, Column, Text)
    End Sub
End Class
