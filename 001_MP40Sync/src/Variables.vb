''' <summary>
''' The Sync program's log, and the INI file that it shares with the two players.
''' </summary>
Module Variables
    Public _logging As New Logging(_ProgramCompany, My.Application.Info.ProductName, "Sync", My.Application.Info.Version.ToString)
    Public ccINIFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneRio\" & _ProductCode & ".INI")
End Module
