' Declares a class with no members or behavior.
Imports Windows.System

Public Class clsLocalMachine

End Class
