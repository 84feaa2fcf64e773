Imports System.Threading

Namespace CF_Full_Screen_Programm.FSP
''' <summary>
''' The Win32 window calls made on the embedded program's window, and the caption search that
''' reports that window through WindowFound.
''' </summary>
Public Class API

    ''' <summary>
    ''' The embedded program's window, 0 while none is known.
    ''' </summary>
    Public Shared PPC_HWND As Integer

    Public Event WindowFound(ByVal hwnd As Integer)

    Public Enum _HWND
        HWND_NOTOPMOST = -2
    End Enum

    Public Enum _SWP
        SWP_NOSIZE = &H1
    End Enum

    Public Enum _WM
        WM_COMMAND = &H111
    End Enum

    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Public Declare Function MoveWindow Lib "user32" (ByVal hwnd As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private SearchInBackground As Boolean

    ''' <summary>
    ''' Background searches end with the plug-in's process.
    ''' </summary>
    Public Sub New(ByVal Background As Boolean)
        SearchInBackground = Background
    End Sub

    ''' <summary>
    ''' Looks for a window with the caption every half second on a thread of the given priority and
    ''' raises WindowFound on that thread when one has it. A given process that exits ends the
    ''' search.
    ''' </summary>
    Public Sub SearchWindow(ByVal Program As Process, ByVal Caption As String, ByVal Priority As ThreadPriority)
        Dim Search As New Thread(Sub()
                                     Dim hwnd As Integer = FindWindow(Nothing, Caption)
                                     Do While hwnd = 0 AndAlso (Program Is Nothing OrElse Not Program.HasExited)
                                         Thread.Sleep(500)
                                         hwnd = FindWindow(Nothing, Caption)
                                     Loop
                                     If hwnd <> 0 Then RaiseEvent WindowFound(hwnd)
                                 End Sub)
        Search.Priority = Priority
        Search.IsBackground = SearchInBackground
        Search.Start()
    End Sub

End Class
End Namespace
