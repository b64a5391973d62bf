' Stand-in for the Windows Runtime's Windows.System.Launcher, which cannot be had here: it only
' reports the URI that it was asked to launch.
Namespace Global.Windows.System
    Public NotInheritable Class Launcher
        Public Shared Function LaunchUriAsync(ByVal uri As Uri) As Threading.Tasks.Task(Of Boolean)
            Console.Error.WriteLine("Launcher stand-in: launch " & uri.ToString())
            Return Threading.Tasks.Task.FromResult(True)
        End Function
    End Class
End Namespace
