''' <summary>
''' Settings shared by frmMain and MessagePoint for one run of the screensaver.
''' </summary>
Module Variables
    Public _Logging As Logging
    Public _EndOnKeyboard As Boolean
    Public _EndOnMouse As Boolean
End Module
