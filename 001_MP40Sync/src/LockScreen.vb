' Copies an existing image into the user's Pictures folder under a fixed name, then launches a
' lockcreator: URI naming that file so a registered handler can apply it. Set hands the URI to
' launchUWP; failures are logged through _logging, not thrown.
Imports System.IO
Imports Microsoft.Win32
Imports Windows.System

Public Class LockScreen

    Public Sub [Set](filename As String)
        Try

            If File.Exists(filename) Then
                'copy to local directory
                Dim LockScreenFilename As String = "MessagePointLockScreenImage.jpg"
                ' The name is fixed, so each call overwrites the previous copy.
                Dim TargetPath As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyPictures, LockScreenFilename)
                System.IO.File.Copy(filename, TargetPath, True)

                'lockcreator:?image.jpg
                Dim Url As New Uri("lockcreator:?" & LockScreenFilename)

                ' launchUWP is an Async Sub, so Set returns before the launch finishes and this
                ' Try does not see its errors.
                launchUWP(Url)
            Else
                _logging.LogMessageToFile("LockScreen picture " & filename & " not found! ")
            End If

        Catch ex As Exception
            _logging.LogMessageToFile("LockScreen Set error: " & ex.Message)
        End Try
    End Sub

    Private Async Sub launchUWP(ByVal uri As Uri)
        Try
            If Not Await Launcher.LaunchUriAsync(uri) Then
                _logging.LogMessageToFile("LockScreen LaunchUWP failed: " & uri.ToString)
            End If

        Catch ex As Exception
            _logging.LogMessageToFile("LockScreen LaunchUWP error: " & ex.Message)
        End Try
    End Sub

End Class
