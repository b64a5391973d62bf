''' <summary>
''' Reads and writes the current user's screen saver settings as values under the Control
''' Panel\Desktop registry key; each property access goes straight to the registry and nothing is
''' cached.
''' </summary>
Public Class clsCurrentUser

    Private ccRegistryKey As String = "HKEY_CURRENT_USER\Control Panel\Desktop"
    Private ccRegistryScreenSaverActive As String = "ScreenSaveActive"
    Private ccRegistryScreenSaverName As String = "SCRNSAVE.EXE"
    Private ccRegistryScreenSaverTimeOut As String = "ScreenSaveTimeOut"



    Public Property ScreenSaveActive() As Boolean
        Get

            ' A missing value yields the default empty string, so the getter returns False.
            If CType(My.Computer.Registry.GetValue(ccRegistryKey, ccRegistryScreenSaverActive, ""), String) = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Convert.ToInt64 turns True into 1 and False into 0, stored as "1" or "0", which
            ' matches what the getter checks.
            My.Computer.Registry.SetValue(ccRegistryKey, ccRegistryScreenSaverActive, Convert.ToInt64(value).ToString())
        End Set
    End Property

    Public Property ScreenSaverEXE() As String
        Get
            Return CType(My.Computer.Registry.GetValue(ccRegistryKey, ccRegistryScreenSaverName, ""), String)
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue(ccRegistryKey, ccRegistryScreenSaverName, value)
        End Set
    End Property


    Public Property ScreenSaverTimeOut() As Integer
        Get
            ' A missing value gives 0; a non-numeric stored string makes the conversion throw
            ' InvalidCastException.
            Return CType(My.Computer.Registry.GetValue(ccRegistryKey, ccRegistryScreenSaverTimeOut, "0"), Integer)
        End Get
        Set(ByVal value As Integer)
            ' Stored as a string value, as Windows keeps it.
            My.Computer.Registry.SetValue(ccRegistryKey, ccRegistryScreenSaverTimeOut, value.ToString())
        End Set
    End Property

End Class
