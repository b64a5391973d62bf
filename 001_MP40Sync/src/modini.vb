''' <summary>
''' Wraps the Win32 ANSI profile functions to read and write key values in INI files. ReadIni passes
''' a 25000-character buffer and returns only the characters the API reports copied; WriteIni calls
''' the write function and, if that raises an error, retries once before re-raising.
''' </summary>
Module modini
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Int32, _
       ByVal lpFileName As String) As Int32

    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpString As String, _
       ByVal lpFileName As String) As Int32

    Public Function ReadIni(ByRef INIFile As String, _
       ByRef Section As String, _
       ByRef Key As String) As String

        On Error Resume Next

        Dim result As Int32
        Dim sBuffer As String

        ' An empty path exits with the result still Nothing; a missing key does too, because the
        ' empty default makes result 0.
        If INIFile.Length = 0 Then Exit Function

        sBuffer = Space(25000)
        result = GetPrivateProfileString(Section, _
                                         Key, _
                                         "", _
                                         sBuffer, _
                                         25000, _
                                         INIFile)
        If result <> 0 Then
            ' For example, a stored value "abc" makes result 3 and returns the first three
            ' characters, dropping the padding spaces.
            ReadIni = Left(sBuffer, result)
        End If

    End Function

    Public Sub WriteIni(ByRef INIFile As String, _
                        ByRef Section As String, _
                        ByRef Key As String, _
                        ByRef Value As String)

        If INIFile.Length = 0 Then Exit Sub
        On Error GoTo Err_Handler
        ' The API's return value is ignored; only a raised exception triggers the retry.
        WritePrivateProfileString(Section, Key, Value, INIFile)
        Exit Sub
Err_Handler:
        On Error GoTo Err_ExistHandler
        If INIFile.Length = 0 Then Exit Sub
        WritePrivateProfileString(Section, Key, Value, INIFile)
        Exit Sub
Err_ExistHandler:
        ' Re-raising with the same number, source and description passes the second failure on to
        ' the caller.
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub

End Module
