Imports System.Runtime.InteropServices
Imports Plugin.CF_Full_Screen_Programm.FullScreenProgramm

Namespace CF_Full_Screen_Programm
''' <summary>
''' The low-level keyboard and mouse hooks: global hotkeys, hotkey recording for FrmHotKey, and
''' dragging the button bar after a long press.
''' </summary>
Public Module Hook

    Public Enum HookTypes
        KeyboardLL = 13
        MouseLL = 14
    End Enum

    ''' <summary>
    ''' Key holds the key codes that loadSettings reads, "17+65" giving {17, 65}.
    ''' </summary>
    Public Structure HotKey
        Public Key() As Integer
        Public Enable As Boolean
    End Structure

    Public HotKeyShow As HotKey
    Public HotKeyHide As HotKey
    Public HotKeyFullScreen As HotKey
    Public HotKeyAppClose As HotKey
    Public HotKeyFitWindow As HotKey

    ''' <summary>
    ''' Set while FrmHotKey is open, which stops the hotkeys; with RecHotKey also set, keys are
    ''' recorded into HotKeyCom ("17+65") and their names into FrmHotKey's label. SetHotKey and
    ''' HotKeyComStr, the label's text, are what FrmHotKey's Ok hands to setup.
    ''' </summary>
    Public SetingHotKey As Boolean
    Public RecHotKey As Boolean
    Public SetHotKey As Boolean
    Public HotKeyCom As String
    Public HotKeyComStr As String
    Public OldKeyCode As Integer

    ''' <summary>
    ''' The grab point inside the button bar and the bar's size while it is moved.
    ''' MOUSEEVENT_LEFTUP_IGNORE marks the release that Button1 sends itself when the move starts.
    ''' </summary>
    Public DownMouseX As Integer
    Public DownMouseY As Integer
    Public ButtonWidth As Integer
    Public ButtonHeight As Integer
    Public MOUSEEVENT_LEFTUP_BOOLEAN As Boolean
    Public MOUSEEVENT_LEFTUP_IGNORE As Boolean

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONUP As Integer = &H202

    Private Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As IntPtr) As Boolean
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hHook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Public Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

    ''' <summary>
    ''' The callbacks stay referenced here while Windows calls them.
    ''' </summary>
    Private ReadOnly Procedures As New Dictionary(Of HookTypes, HookProc)
    Private ReadOnly InstalledHooks As New Dictionary(Of HookTypes, IntPtr)
    Private ReadOnly KeysDown As New List(Of Integer)

    Public Sub InstallHookKeyboard(ByVal HookType As HookTypes)
        Procedures(HookType) = AddressOf KeyboardProc
        InstallHook(HookType)
    End Sub

    ''' <summary>
    ''' Readies the mouse hook, which InstallHookMouse installs when a move starts.
    ''' </summary>
    Public Sub InitHookMouse(ByVal HookType As HookTypes)
        Procedures(HookType) = AddressOf MouseProc
    End Sub

    Public Sub InstallHookMouse(ByVal HookType As HookTypes)
        InstallHook(HookType)
    End Sub

    Private Sub InstallHook(ByVal HookType As HookTypes)
        If Not InstalledHooks.ContainsKey(HookType) Then
            InstalledHooks(HookType) = SetWindowsHookEx(HookType, Procedures(HookType), Marshal.GetHINSTANCE(GetType(Hook).Module), 0)
        End If
    End Sub

    Public Sub UninstallHook(ByVal HookType As HookTypes)
        If InstalledHooks.ContainsKey(HookType) Then
            UnhookWindowsHookEx(InstalledHooks(HookType))
            InstalledHooks.Remove(HookType)
        End If
    End Sub

    ''' <summary>
    ''' The hook structure starts with the key code.
    ''' </summary>
    Private Function KeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        If nCode >= 0 Then
            KeyEvent(Marshal.ReadInt32(lParam), wParam.ToInt32 = WM_KEYDOWN Or wParam.ToInt32 = WM_SYSKEYDOWN)
        End If
        Return CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' A key went down or up. While recording, each new key is added to HotKeyCom and to
    ''' FrmHotKey's label. Outside hotkey setup, a key going down runs the job of every enabled
    ''' hotkey whose keys are then all down.
    ''' </summary>
    Public Sub KeyEvent(ByVal KeyCode As Integer, ByVal IsDown As Boolean)
        ' The hook tells the left and right Shift, Ctrl and Alt apart; hotkeys use 16, 17 and 18.
        Select Case KeyCode
            Case 160, 161 : KeyCode = 16
            Case 162, 163 : KeyCode = 17
            Case 164, 165 : KeyCode = 18
        End Select

        If Not IsDown Then
            KeysDown.Remove(KeyCode)
        ElseIf SetingHotKey Then
            If RecHotKey AndAlso KeyCode <> OldKeyCode Then
                OldKeyCode = KeyCode
                HotKeyCom = AddKey(HotKeyCom, CStr(KeyCode))
                FrmHotKey.DefInstance.HotKeyTxt.Text = AddKey(FrmHotKey.DefInstance.HotKeyTxt.Text, CharFromKeyCode(KeyCode))
            End If
        ElseIf Not KeysDown.Contains(KeyCode) Then
            KeysDown.Add(KeyCode)
            Dim Plugin As Full_Screen_Programm = Full_Screen_Programm.GetInstance
            If IsPressed(HotKeyShow) Then Plugin.FSP_Show()
            If IsPressed(HotKeyHide) Then Plugin.FSP_Hide()
            If IsPressed(HotKeyFullScreen) Then Plugin.Screen()
            If IsPressed(HotKeyAppClose) Then Plugin.FSP_SHUTDOWN()
            If IsPressed(HotKeyFitWindow) Then Plugin.FSP_UPDATEWINDOW()
        End If
    End Sub

    Private Function AddKey(ByVal Joined As String, ByVal Part As String) As String
        If Joined = "" Then Return Part
        Return Joined & "+" & Part
    End Function

    Private Function IsPressed(ByVal HotKey As HotKey) As Boolean
        Return HotKey.Enable AndAlso Array.TrueForAll(HotKey.Key, AddressOf KeysDown.Contains)
    End Function

    ''' <summary>
    ''' The key's name, such as A for 65 and ControlKey for 17.
    ''' </summary>
    Public Function CharFromKeyCode(ByVal KeyCode As Integer) As String
        Return CType(KeyCode, Keys).ToString
    End Function

    ''' <summary>
    ''' The hook structure starts with the cursor's screen position.
    ''' </summary>
    Private Function MouseProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        If nCode >= 0 Then
            MouseEvent(wParam.ToInt32, Marshal.ReadInt32(lParam), Marshal.ReadInt32(lParam, 4))
        End If
        Return CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' While the bar is moved it follows the cursor inside the plug-in's form. The first real left
    ''' release ends the move and keeps the bar's place as the button position of the current mode.
    ''' </summary>
    Public Sub MouseEvent(ByVal Message As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim Plugin As Full_Screen_Programm = Full_Screen_Programm.GetInstance
        If Message = WM_MOUSEMOVE Then
            ComButton.Left = Math.Max(Plugin.Left, Math.Min(X - DownMouseX, Plugin.Left + Plugin.Width - ButtonWidth))
            ComButton.Top = Math.Max(Plugin.Top, Math.Min(Y - DownMouseY, Plugin.Top + Plugin.Height - ButtonHeight))
        ElseIf Message = WM_LBUTTONUP And MOUSEEVENT_LEFTUP_IGNORE Then
            MOUSEEVENT_LEFTUP_IGNORE = False
        ElseIf Message = WM_LBUTTONUP Then
            UninstallHook(HookTypes.MouseLL)
            MOUSEEVENT_LEFTUP_BOOLEAN = False
            ComButton.BackgroundImage = Nothing
            If Plugin.isFullscreen Or Plugin.isKeyboard Then
                Plugin.FSP_SET_FULLSCREEN_BUTTON_LEFT = ComButton.Left
                Plugin.FSP_SET_FULLSCREEN_BUTTON_TOP = ComButton.Top
            Else
                Plugin.FSP_SET_SCREEN_BUTTON_LEFT = ComButton.Left
                Plugin.FSP_SET_SCREEN_BUTTON_TOP = ComButton.Top
            End If
        End If
    End Sub

End Module
End Namespace
