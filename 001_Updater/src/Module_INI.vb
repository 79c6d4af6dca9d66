''' <summary>
''' Wraps the ANSI Windows profile-string API to read and write key/value pairs in INI files, and
''' adds Base64 helpers. Each function logs exceptions through ErrorLog and returns a fallback value
''' instead of throwing.
''' </summary>
Module Module_INI
    ' Читаем параметр из файла ИНИ
    Private Declare Function WritePrivateProfileString% Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName$, ByVal lpKeyName$, ByVal lpString$, ByVal lpFileName$)
    Private Declare Function GetPrivateProfileString% Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName$, ByVal lpKeyName$, ByVal lpDefault$, ByVal lpReturnedString$, ByVal nSize%, ByVal lpFileName$)

    Public Function Base64Decoded(ByVal EncString As String) As String
        Try
            Dim DecBytes As Byte() = Convert.FromBase64String(EncString)
            ' Decoded bytes are read as code page 1251, while Base64Encoded produces UTF-8 bytes.
            ' Only text both encodings spell alike, such as ASCII, round-trips unchanged.
            Return System.Text.Encoding.GetEncoding(1251).GetString(DecBytes)

        Catch ex As Exception
            Call ErrorLog.ErrorLogWrite(ex)
            Return 1
        End Try
    End Function

    Public Function Base64Encoded(ByVal DecString As String) As String
        Try
            Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(DecString))
        Catch ex As Exception
            Call ErrorLog.ErrorLogWrite(ex)
            Return 1
        End Try
    End Function

    Public Function ReadIni(ByVal PathToIni As String, ByVal Section As String, ByVal Param As String) As String

        Try

            ' The API fills this 255-character buffer and returns the number of characters copied,
            ' excluding the terminator. For a value "1" the count is 1 and Left keeps just "1";
            ' longer values are cut to fit.
            Dim Value As String = StrDup(255, Chr(0))
            Dim [Default] As String, ValueLen%
            [Default] = ""
            ValueLen% = GetPrivateProfileString(Section, Param, [Default], Value, 255, PathToIni)
            If ValueLen% Then Value = Left(Value, ValueLen%)
            ReadIni = Value
            ' A missing key copies the empty default and returns 0, so a missing key and an empty
            ' value both give Nothing.
            If ValueLen% = 0 Then ReadIni = Nothing
        Catch ex As Exception
            Call ErrorLog.ErrorLogWrite(ex)
            Return ""
        End Try
    End Function


    ' Записываем параметр в файл ИНИ

    Public Function WriteIni(ByVal PathToIni As String, ByVal Section As String, ByVal Param As String, ByVal Obj As String)
        Try

            Dim success&

            If FileIO.FileSystem.FileExists(PathToIni) = False Then
                FileIO.FileSystem.WriteAllText(PathToIni, "", True, System.Text.Encoding.ASCII)
            End If

            success& = WritePrivateProfileString(Section, Param, Obj, PathToIni)
            ' A zero result from the API means the write failed, and the function then returns an
            ' empty string; otherwise it returns 1.
            If success& = 0 Then Return ""
            Return 1

        Catch ex As Exception
            Call ErrorLog.ErrorLogWrite(ex)
            Return ""
        End Try

    End Function

End Module
