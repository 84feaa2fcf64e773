Namespace CF_Full_Screen_Programm
''' <summary>
''' The plug-in's floating button bar, and its on-screen keyboard, which loadSettings creates.
''' </summary>
Public Module SharedForms
    Public ComButton As New Button1
    Public KeyBoardForm As FullScreenProgramm.KeyboardFrm
End Module
End Namespace
