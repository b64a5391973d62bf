''' <summary>
''' Holds the product code, group, program and company names, and event log name as public fields
''' shared across the program.
''' </summary>
Module modVersionSpecific

    'MODIFY THE FOLLOWING DECLARATIONS BEFORE COMPILING
    Public _ProductCode As String = "MP40ENT"
    Public _ProgramGroupName As String = "MessagePoint"
    Public _ProgramName As String = "MessagePoint Enterprise edition"
    Public _ProgramCompany As String = "ValneRio"
    Public _EventLogName As String = "MessagePoint"

End Module
