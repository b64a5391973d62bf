' Reads and writes key values in Windows INI files through the ANSI profile-string functions of
' kernel32. Both routines do nothing when the file path is empty.
Option Strict On
Option Explicit On

Module modini
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Function ReadIni(ByRef INIFile As String, ByRef Section As String, ByRef Key As String) As String
        On Error Resume Next
        If INIFile.Length > 0 Then
            Dim iLen As Integer
            Dim zTmp As String
            zTmp = Space$(25000)
            ' A missing key yields the empty default and length zero, so the function is left
            ' unassigned and returns Nothing, as it also does when an error is skipped by On Error
            ' Resume Next; longer values are cut to fit the 25000-character buffer.
            iLen = GetPrivateProfileString(Section, Key, "", zTmp, 25000, INIFile)
            If iLen <> 0 Then ReadIni = Left$(zTmp, iLen)
        End If
    End Function
    Public Sub WriteIni(ByRef INIFile As String, ByRef Section As String, ByRef Key As String, ByRef Value As String)
        If INIFile.Length > 0 Then
            On Error GoTo err1
            WritePrivateProfileString(Section, Key, Value, INIFile)
            Exit Sub
' A failed write is retried once; a second failure re-raises the error with its original number,
' source and description.
err1:       On Error GoTo err2
            If INIFile.Length > 0 Then
                WritePrivateProfileString(Section, Key, Value, INIFile)
            End If
            Exit Sub
err2:       Err.Raise(Err.Number, Err.Source, Err.Description)
        End If
    End Sub
End Module
