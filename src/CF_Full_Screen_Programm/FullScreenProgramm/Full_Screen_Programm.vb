' Hosts an external Windows program inside a plugin page by launching it, locating its top-level
' window by caption, and reparenting that window into a panel that the plugin sizes itself.
' Settings from the XML config drive the path, arguments, caption, the windowed and full-screen
' geometry, the hotkeys and the on-screen keyboard. The flow is: FSP_STARTUP clears out stale
' copies and calls FSP_LAUNCH, which asks API to search. API_WindowFound records the handle, and
' the VisibleChanged handler embeds the window and fits it with FSP_UPDATEWINDOW. SetFullScreen,
' ScreenKeyboardShow and FSP_UPDATEWINDOW share the FSP_SET_CURENT_APP_* offsets. The exit handler
' of procDE clears the handle and shuts the page down.
Imports System
Imports Plugin.CF_Full_Screen_Programm.FSP
Imports centrafuse.Plugins
Imports System.Diagnostics
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace CF_Full_Screen_Programm.FullScreenProgramm
Public Class Full_Screen_Programm
    Inherits CFPlugin

#Region "FSP_VAR"
    ''' <summary>
    ''' Raises WindowFound, which API_WindowFound handles; its PPC_HWND holds the embedded window's
    ''' handle, and 0 means none is known.
    ''' </summary>
    Public WithEvents API As API
  Private Shared _instance As Full_Screen_Programm
  ''' <summary>
  ''' Parent for the external window; created in CF_pluginInit before loadSettings, which reads its
  ''' size.
  ''' </summary>
  Public WithEvents mPanel As Panel
    ''' <summary>
    ''' Non-Nothing from the moment FSP_LAUNCH creates it until the exit handler clears it, which is
    ''' all FspIsRunning tests.
    ''' </summary>
    Public WithEvents procDE As Process
    ''' <summary>
    ''' Chosen layout flag, read from FULLSCREENLAUNCH and flipped by Screen; keyboard mode
    ''' overrides it in SetFullScreen without changing it.
    ''' </summary>
    Public isFullscreen As Boolean
    Public isKeyboard As Boolean
    Private isPanelSet As Boolean
    Private isVisible As Boolean
    Private FSP_canExit As Boolean
    Private FSP_doLaunch As Boolean
    ''' <summary>
    ''' Compared with API.PPC_HWND by FSP_SHUTDOWNCHECKTHREAD to tell whether the same window is
    ''' still the one being watched.
    ''' </summary>
    Private FSP_HWND2 As Integer
    Private FSP_isEmbedded As Boolean
    Private FSP_sArguments As String
    Public FSP_SET_DEPATH As String
    ''' <summary>
    ''' Panel size captured by loadSettings and used by API_WindowFound to park the found window
    ''' just beyond the top-left of the screen.
    ''' </summary>
    Private FSP_SET_HEIGHT As Integer
    Private FSP_SET_WIDTH As Integer
    Private FSP_WINDOWNAME As String
    Public FSP_THREAD_SLEEP As Integer
    Private FSP_SET_SCREEN_WIDTH As Integer
    Private FSP_SET_SCREEN_HEIGHT As Integer
    Private FSP_SET_SCREEN_X As Integer
    Private FSP_SET_SCREEN_Y As Integer
    Public FSP_SET_SCREEN_BUTTON_TOP As Integer
    Public FSP_SET_SCREEN_BUTTON_LEFT As Integer
    Public FSP_SET_SCREEN_BUTTON_WIDTH As Integer
    Public FSP_SET_SCREEN_BUTTON_HEIGHT As Integer
    Public FSP_SET_SCREEN_BUTTON_OPACITY As Integer
    Public FSP_SET_SCREEN_BUTTON_SHOW_OPACITY As Integer
    Public FSP_SET_SCREEN_BUTTON_SHOW_TIME As Integer
    Private FSP_SET_SCREEN_APP_TOP As Integer
    Private FSP_SET_SCREEN_APP_BOTTOM As Integer
    Private FSP_SET_SCREEN_APP_LEFT As Integer
    Private FSP_SET_SCREEN_APP_RIGHT As Integer

    ''' <summary>
    ''' The FULLSCREEN set mirrors the SCREEN set above: form position and size, command-button
    ''' geometry, opacity in percent, show time in milliseconds, and APP offsets that widen or trim
    ''' the embedded window.
    ''' </summary>
    Private FSP_SET_FULLSCREEN_WIDTH As Integer
    Private FSP_SET_FULLSCREEN_HEIGHT As Integer
    Private FSP_SET_FULLSCREEN_X As Integer
    Private FSP_SET_FULLSCREEN_Y As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_TOP As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_LEFT As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_WIDTH As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_HEIGHT As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_OPACITY As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_SHOW_OPACITY As Integer
    Public FSP_SET_FULLSCREEN_BUTTON_SHOW_TIME As Integer
    ''' <summary>
    ''' These flag fields hold a StrComp result, so 0 means the config value was "TRUE" and any
    ''' nonzero value means something else; for example "false" upper-cases to "FALSE", which
    ''' compares as -1.
    ''' </summary>
    Public FSP_REFRESHAPP_BUTTON_PRESENT As Integer
    Public FSP_KEYBOARD_BUTTON_PRESENT As Integer

    Private FSP_SEND_APP_ALT_ENTER As Integer
    Private FSP_LAUNCHER As Integer


    Private FSP_SET_FULLSCREEN_APP_TOP As Integer
    Private FSP_SET_FULLSCREEN_APP_BOTTOM As Integer
    Private FSP_SET_FULLSCREEN_APP_LEFT As Integer
    Private FSP_SET_FULLSCREEN_APP_RIGHT As Integer

    ''' <summary>
    ''' Working offsets that FSP_UPDATEWINDOW applies, copied from the SCREEN or FULLSCREEN set by
    ''' SetFullScreen and adjusted for the keyboard by ScreenKeyboardShow.
    ''' </summary>
    Private FSP_SET_CURENT_APP_TOP As Integer
    Private FSP_SET_CURENT_APP_BOTTOM As Integer
    Private FSP_SET_CURENT_APP_LEFT As Integer
    Private FSP_SET_CURENT_APP_RIGHT As Integer

   ''' <summary>
   ''' Raw "+"-separated hotkey strings; loadSettings turns each into an integer array with
   ''' LoadHotKey.
   ''' </summary>
   Private FSP_HOTKEY_SHOW As String
   Private FSP_HOTKEY_HIDE As String
   Private FSP_HOTKEY_FULLSCREEN As String
   Private FSP_HOTKEY_APPCLOSE As String
   Private FSP_HOTKEY_FITWINDOW As String

#End Region


#Region "PluginTemplate Code"

    ''' <summary>
    ''' Placeholder only; the constructor replaces both values using the assembly's folder.
    ''' </summary>
    Public ConfigPath As String = "plugins/FSProgramm2/config.xml"
    Public PluginName As String = "FSProgramm2"
    Dim SkinPath As String
    Dim i As Integer

    ''' <summary>
    ''' Index of the window style value for GetWindowLong.
    ''' </summary>
    Private Const GWL_STYLE As Short = -16
    Private Declare Function MapVirtualKey Lib "user32" Alias "MapVirtualKeyA" (ByVal wCode As Integer, ByVal wMapType As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' A dwFlags of 0 presses a key and 2 (KEYEVENTF_KEYUP) releases it, as the calls in
    ''' API_WindowFound use them.
    ''' </summary>
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    Sub Beep()
        CF_systemCommand(CF_Actions.CF_ACTION_BEEP)
    End Sub

    ''' <summary>
    ''' Opens the setup dialog modally and reloads settings only when it closes with OK; any error
    ''' is logged and the result stays Cancel.
    ''' </summary>
    Public Overrides Function CF_pluginShowSetup() As System.Windows.Forms.DialogResult

        Dim ret As DialogResult = DialogResult.Cancel

        Try

            Dim setup As New setup

            setup.MainForm = MainForm
            setup.setupSection()
            ret = setup.ShowDialog
            If ret = DialogResult.OK Then
                loadSettings()
            End If

            setup.Dispose()
            setup = Nothing

        Catch ex As Exception
            CFTools.writeError(ex.ToString)
        End Try

        Return ret

    End Function


    ''' <summary>
    ''' Derives every path from the folder that holds the plugin assembly. For example,
    ''' "C:\App\Plugins\Demo\Demo.dll" splits into five parts, UBound is 4, so PluginName is part 3,
    ''' "Demo"; ModuleName becomes "C:\App\Plugins\Demo\", which gives ConfigPath
    ''' "...\Demo\Seting.xml" and SkinPath "...\Demo\Skins\Clean\".
    ''' </summary>
    Public Sub New()

        ' Put some stuff here that needs to run when the plugin is loaded and before it is initialized
        Dim modules() As System.Reflection.Module = System.Reflection.Assembly.GetExecutingAssembly().GetModules
        Dim ModuleName As String = modules(0).FullyQualifiedName
        Dim sName() As String = Split(ModuleName, "\")
        ModuleName = ModuleName.Substring(0, ModuleName.LastIndexOf("\")) & "\"
        ConfigPath = ModuleName & "Seting.xml"
        SkinPath = ModuleName & "Skins\Clean\"

        ' Taking the second-to-last path part assumes the assembly sits inside a named folder; a
        ' file at a drive root would give the drive itself.
        PluginName = sName(UBound(sName) - 1)

        CF_pluginHasSettings = True
        CF_pluginHasBasicSettings = True
        CF_pluginPauseAudioFlag = False
        CF_pluginName = PluginName
        CF_pluginIsGUI = True

    End Sub

#End Region
#Region "FullScreenProgramm Code"

    ''' <summary>
    ''' Runs when API reports the searched window. When ALTENTER is "TRUE" (0) and the window's
    ''' style differs from the fixed value checked here, the window is brought to the front and sent
    ''' a synthesized Alt+Enter. The window is then moved off-screen and its handle recorded, and
    ''' the VisibleChanged handler is run directly so it can embed the window.
    ''' </summary>
    Private Sub API_WindowFound(ByVal hwnd As Integer) Handles API.WindowFound

        If FSP_SEND_APP_ALT_ENTER = 0 Then
            Dim WindowStyle As Integer = GetWindowLong(hwnd, GWL_STYLE)
            If Not WindowStyle = 349159424 Then

                Dim VKA As Integer

                SetForegroundWindow(hwnd)

                VKA = MapVirtualKey(18, 0) 'Convert  Alt to a virtual key code.
                keybd_event(18, VKA, 0, 0) 'Press the Alt key  down.
                ' Letting pending messages run between the key events keeps the Alt press
                ' registered before Enter arrives.
                Application.DoEvents()
                keybd_event(13, 0, 0, 0) 'Press the Enter key down.
                keybd_event(13, 0, 2, 0) 'Release the Enter key.
                Application.DoEvents()
                keybd_event(18, VKA, 2, 0) 'Release the Alt key.

            End If
        End If

        ' Blocks the calling thread for one second before the move, giving the program time to
        ' react to the key combination.
        Thread.Sleep(1000)

        ' Negative coordinates of panel size plus a margin put the window beyond the top-left of
        ' the screen; SWP_NOSIZE ignores the 0,0 size.
        API.SetWindowPos(hwnd, API._HWND.HWND_NOTOPMOST, 0 - (FSP_SET_WIDTH + 6), 0 - (FSP_SET_HEIGHT + 55), 0, 0, API._SWP.SWP_NOSIZE)


        API.PPC_HWND = hwnd

        ' Forces the VisibleChanged handler to call SetParent again, even if an earlier window had
        ' been embedded.
        FSP_isEmbedded = False

        Full_Screen_Programm_VisibleChanged(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Restores the layout chosen before the keyboard appeared; isKeyboard must be cleared first or
    ''' SetFullScreen would keep the full-screen layout.
    ''' </summary>
    Public Sub ScreenKeyboardHide()
        isKeyboard = False
        KeyBoardForm.Hide()
        SetFullScreen(isFullscreen)
        FSP_UPDATEWINDOW()
    End Sub

    ''' <summary>
    ''' Always switches to the full-screen geometry, because the keyboard strip needs the full
    ''' width. It docks the keyboard form at the bottom of the form and shortens the embedded window
    ''' by the keyboard's height. Any exception is swallowed, leaving the layout partly applied.
    ''' </summary>
    Public Sub ScreenKeyboardShow()

        isKeyboard = True

        Try

            ' Stopping the command button's timer and hiding its sub-buttons leaves only its base
            ' control on screen; Red is made the transparent colour.
            ComButton.Timer.Enabled = False
            ComButton.MinMax.Visible = False
            ComButton.Close.Visible = False
            ComButton.Home.Visible = False
            ComButton.Update.Visible = False
            ComButton.Keyboard.Visible = False
            ComButton.TransparencyKey = Color.Red


            Me.Left = FSP_SET_FULLSCREEN_X
            Me.Top = FSP_SET_FULLSCREEN_Y
            Me.Height = FSP_SET_FULLSCREEN_HEIGHT
            Me.Width = FSP_SET_FULLSCREEN_WIDTH

            mPanel.Top = 0
            mPanel.Left = 0
            mPanel.Height = FSP_SET_FULLSCREEN_HEIGHT
            mPanel.Width = FSP_SET_FULLSCREEN_WIDTH

            ComButton.Show()
            ComButton.Width = FSP_SET_FULLSCREEN_BUTTON_WIDTH
            ComButton.Height = FSP_SET_FULLSCREEN_BUTTON_HEIGHT

            ' Clamps the button inside the form: above the top it snaps to Me.Top, and past the
            ' bottom it moves up. For example, with Top 0, Height 480, button top 450 and height
            ' 60, the bottom edge would be 510, so the top becomes 420. The stored setting is
            ' overwritten, so the clamp persists.
            If FSP_SET_FULLSCREEN_BUTTON_TOP < Me.Top Then
                FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Top
            Else
                If FSP_SET_FULLSCREEN_BUTTON_TOP + FSP_SET_FULLSCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                    FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Height - FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                End If
            End If
            If FSP_SET_FULLSCREEN_BUTTON_LEFT < Me.Left Then
                FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Left
            Else
                If FSP_SET_FULLSCREEN_BUTTON_LEFT + FSP_SET_FULLSCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                    FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Width - FSP_SET_FULLSCREEN_BUTTON_WIDTH
                End If
            End If


            ComButton.Top = FSP_SET_FULLSCREEN_BUTTON_TOP
            ComButton.Left = FSP_SET_FULLSCREEN_BUTTON_LEFT
            ' Opacity is stored as a percentage, so 80 becomes 0.8.
            ComButton.Opacity = FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100

            ComButton.MinMax.Visible = False
            ComButton.Close.Visible = False
            ComButton.Home.Visible = False
            ComButton.Update.Visible = False
            ComButton.Keyboard.Visible = False
            ComButton.TransparencyKey = Color.Red

            ComButton.Owner = Me

            KeyBoardForm.Width = FSP_SET_FULLSCREEN_WIDTH

            KeyBoardForm.Show()
            KeyBoardForm.Owner = Me
            ' Placing the keyboard's top at form height minus its own height puts it at the form's
            ' bottom edge.
            KeyBoardForm.Top = Me.Height - KeyBoardForm.Height

            FSP_SET_CURENT_APP_TOP = FSP_SET_FULLSCREEN_APP_TOP
            ' With an APPBOTTOM of 0 and a 200-pixel keyboard, the offset becomes -200, and
            ' FSP_UPDATEWINDOW makes the window 200 pixels shorter than the form so it ends above
            ' the keyboard.
            FSP_SET_CURENT_APP_BOTTOM = FSP_SET_FULLSCREEN_APP_BOTTOM - KeyBoardForm.Height
            FSP_SET_CURENT_APP_LEFT = FSP_SET_FULLSCREEN_APP_LEFT
            FSP_SET_CURENT_APP_RIGHT = FSP_SET_FULLSCREEN_APP_RIGHT

            FSP_UPDATEWINDOW()

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Toggles between windowed and full-screen layouts. An open keyboard is closed first, so the
    ''' toggle acts on the saved mode rather than the keyboard's forced full-screen layout.
    ''' </summary>
    Public Sub Screen()
        Try

            If isKeyboard Then
                KeyBoardForm.Hide()
                isKeyboard = False
            End If

            isFullscreen = Not isFullscreen
            SetFullScreen(isFullscreen)

            ComButton.Timer.Enabled = False
            ComButton.MinMax.Visible = False
            ComButton.Close.Visible = False
            ComButton.Home.Visible = False
            ComButton.Update.Visible = False
            ComButton.Keyboard.Visible = False
            ComButton.TransparencyKey = Color.Red

        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnScreen_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Screen()
    End Sub

#End Region

#Region "PluginTemplate Code"

    ''' <summary>
    ''' Removes the keyboard hook and then ends the hosted program; FSP_SHUTDOWN also hides the
    ''' forms and returns the host to its home screen.
    ''' </summary>
    Public Overrides Sub CF_pluginClose()
        ' put code to exit the plugin here, ie release resources etc
        UninstallHook(HookTypes.KeyboardLL)
        FSP_SHUTDOWN()
    End Sub

    ''' <summary>
    ''' Initialisation order matters: the hooks come first and any failure there is ignored. API and
    ''' mPanel must exist before loadSettings reads mPanel's size and before FSP_STARTUP uses API.
    ''' Startup launch happens only when RUNONSTARTUP is "TRUE" in any letter case.
    ''' </summary>
    Public Overrides Sub CF_pluginInit()
        ' put code to initialize the plugin here

        AddHandler Me.VisibleChanged, AddressOf Full_Screen_Programm_VisibleChanged

        isFullscreen = False
     isVisible = False
        isPanelSet = False

     ' Must be set before anything calls GetInstance, which returns Nothing until this runs.
     _instance = Me

        Try
            InstallHookKeyboard(HookTypes.KeyboardLL)
            InitHookMouse(HookTypes.MouseLL)
        Catch ex As Exception
        End Try
        Try

            ' The WithEvents assignment connects API_WindowFound to this new API object.
            Me.API = New API(True)
            mPanel = New System.Windows.Forms.Panel
            Me.Controls.Add(mPanel)

            loadSettings()

            Me.ResumeLayout(False)

            If pluginConfig.readPluginField("/APPCONFIG/RUNONSTARTUP").ToUpper = "TRUE" Then
                FSP_STARTUP()
                Refresh()
            End If

        Catch ex As Exception
            CFTools.writeError(ex.ToString)
        End Try


    End Sub

    Public Overrides Sub CF_pluginPause()
        ' put code here to pause the plugin, this is not normally used, but here for completeness
    End Sub

    Public Overrides Sub CF_pluginResetVis()
        ' Called Only when Centrafuse requests that a plugin returns to the first screen of the Plugin
    End Sub

    ''' <summary>
    ''' Asks the host to switch to this plugin's page, which in turn sets Visible and triggers the
    ''' embed or launch logic.
    ''' </summary>
    Public Sub FSP_Show()
        CF_systemCommand(CF_Actions.CF_ACTION_SHOWPLUGIN, PluginName)
    End Sub

    Public Overrides Sub CF_pluginShow()
        ' put code to show the plugin here, this is called when the plugin is switched TO, so you may want to start a thread or call other functions in here
        Visible = True
    End Sub

    ''' <summary>
    ''' Reads every setting in a fixed order inside one Try block. The first parse failure, such as
    ''' an empty numeric field, skips all later steps, so later fields, hotkeys, skin images and the
    ''' new keyboard form keep their previous state. A bad FULLSCREENLAUNCH value is ignored on its
    ''' own and leaves isFullscreen unchanged.
    ''' </summary>
    Public Sub loadSettings()
        CF_loadConfig(ConfigPath)
        CF_pluginDisplayName = pluginConfig.readPluginField("/APPCONFIG/DISPLAYNAME")

        Try
            isFullscreen = Boolean.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREENLAUNCH"))
        Catch ex As Exception

        End Try

        ' Clearing this flag makes the check further down always re-capture the panel size.
        isPanelSet = False

        Dim buttonHeight As Integer
        Dim buttonWidth As Integer
        Dim buttonFont As String
        Dim buttonFontSize As Single
        Dim buttonFontStyle As Integer
        Dim HotkeyString() As String
        Dim GapKeys As Integer

        Try

            FSP_SET_DEPATH = pluginConfig.readPluginField("/APPCONFIG/DEPATH").Trim
            FSP_WINDOWNAME = pluginConfig.readPluginField("/APPCONFIG/SEARCHCAPTION").Trim
            FSP_sArguments = pluginConfig.readPluginField("/APPCONFIG/ARGUMENTS").Trim
            FSP_THREAD_SLEEP = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/TIMEBEFOREWINDOWSEARCH"))

            FSP_SET_SCREEN_WIDTH = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/WIDTH"))
            FSP_SET_SCREEN_HEIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/HEIGHT"))
            FSP_SET_SCREEN_X = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/X"))
            FSP_SET_SCREEN_Y = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/Y"))
            FSP_SET_SCREEN_BUTTON_TOP = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSTOP"))
            FSP_SET_SCREEN_BUTTON_LEFT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSLEFT"))
            FSP_SET_SCREEN_BUTTON_WIDTH = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSWIDTH"))
            FSP_SET_SCREEN_BUTTON_HEIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSHEIGHT"))
            FSP_SET_SCREEN_BUTTON_OPACITY = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSOPACITY"))
            FSP_SET_SCREEN_BUTTON_SHOW_OPACITY = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSSHOWOPACITY"))
            ' Show times are stored in seconds and kept in milliseconds, so 3 becomes 3000.
            FSP_SET_SCREEN_BUTTON_SHOW_TIME = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/BUTTONSSHOWTIME")) * 1000

            FSP_SET_SCREEN_APP_TOP = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/APPTOP"))
            FSP_SET_SCREEN_APP_BOTTOM = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/APPBOTTOM"))
            FSP_SET_SCREEN_APP_LEFT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/APPLEFT"))
            FSP_SET_SCREEN_APP_RIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/SCREEN/APPRIGHT"))

            FSP_SET_FULLSCREEN_WIDTH = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/WIDTH"))
            FSP_SET_FULLSCREEN_HEIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/HEIGHT"))
            FSP_SET_FULLSCREEN_X = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/X"))
            FSP_SET_FULLSCREEN_Y = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/Y"))
            FSP_SET_FULLSCREEN_BUTTON_TOP = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSTOP"))
            FSP_SET_FULLSCREEN_BUTTON_LEFT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSLEFT"))
            FSP_SET_FULLSCREEN_BUTTON_WIDTH = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSWIDTH"))
            FSP_SET_FULLSCREEN_BUTTON_HEIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSHEIGHT"))
            FSP_SET_FULLSCREEN_BUTTON_OPACITY = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSOPACITY"))
            FSP_SET_FULLSCREEN_BUTTON_SHOW_OPACITY = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSSHOWOPACITY"))
            FSP_SET_FULLSCREEN_BUTTON_SHOW_TIME = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/BUTTONSSHOWTIME")) * 1000

            FSP_SET_FULLSCREEN_APP_TOP = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/APPTOP"))
            FSP_SET_FULLSCREEN_APP_BOTTOM = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/APPBOTTOM"))
            FSP_SET_FULLSCREEN_APP_LEFT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/APPLEFT"))
            FSP_SET_FULLSCREEN_APP_RIGHT = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN/APPRIGHT"))

            FSP_HOTKEY_SHOW = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/SHOW").Trim
            FSP_HOTKEY_HIDE = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/HIDE").Trim
            FSP_HOTKEY_FULLSCREEN = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/SCREENFULLSCREEN").Trim
            FSP_HOTKEY_APPCLOSE = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/APPCLOSE").Trim
            FSP_HOTKEY_FITWINDOW = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/FITWINDOW").Trim

            FSP_REFRESHAPP_BUTTON_PRESENT = StrComp(pluginConfig.readPluginField("/APPCONFIG/BUTTON/REFRESHAPPWINDOW").ToUpper, "TRUE", CompareMethod.Text)
            FSP_KEYBOARD_BUTTON_PRESENT = StrComp(pluginConfig.readPluginField("/APPCONFIG/BUTTON/KEYBOARD").ToUpper, "TRUE", CompareMethod.Text)


            FSP_SEND_APP_ALT_ENTER = StrComp(pluginConfig.readPluginField("/APPCONFIG/ALTENTER").ToUpper, "TRUE", CompareMethod.Text)
            FSP_LAUNCHER = StrComp(pluginConfig.readPluginField("/APPCONFIG/LAUNCHER").ToUpper, "TRUE", CompareMethod.Text)

            buttonWidth = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/BUTTONSWIDTH"))
            buttonHeight = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/BUTTONSHEIGHT"))
            GapKeys = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/GAPKEYS"))
            buttonFont = pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTNAME").Trim
            buttonFontSize = Single.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTSIZE"))
            buttonFontStyle = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTSTYLE"))


            If Not isPanelSet Then
                FSP_SET_WIDTH = FSP.Functions.MakeEvenNumber(mPanel.Width)
                FSP_SET_HEIGHT = FSP.Functions.MakeEvenNumber(mPanel.Height)
            End If

            ' Split on an empty string returns one empty element, which is what disables a hotkey.
            ' "16+65" instead gives {"16","65"}, which LoadHotKey turns into {16, 65}.
            HotkeyString = Split(FSP_HOTKEY_SHOW, "+")
            If Not HotkeyString(0) = "" Then
                HotKeyShow.Key = LoadHotKey(HotkeyString)
                HotKeyShow.Enable = True
            Else
                HotKeyShow.Enable = False
            End If


            HotkeyString = Split(FSP_HOTKEY_HIDE, "+")
            If Not HotkeyString(0) = "" Then
                HotKeyHide.Key = LoadHotKey(HotkeyString)
                HotKeyHide.Enable = True
            Else
                HotKeyHide.Enable = False
            End If

            HotkeyString = Split(FSP_HOTKEY_FULLSCREEN, "+")
            If Not HotkeyString(0) = "" Then
                HotKeyFullScreen.Key = LoadHotKey(HotkeyString)
                HotKeyFullScreen.Enable = True
            Else
                HotKeyFullScreen.Enable = False
            End If

            HotkeyString = Split(FSP_HOTKEY_APPCLOSE, "+")
            If Not HotkeyString(0) = "" Then
                HotKeyAppClose.Key = LoadHotKey(HotkeyString)
                HotKeyAppClose.Enable = True
            Else
                HotKeyAppClose.Enable = False
            End If

            HotkeyString = Split(FSP_HOTKEY_FITWINDOW, "+")
            If Not HotkeyString(0) = "" Then
                HotKeyFitWindow.Key = LoadHotKey(HotkeyString)
                HotKeyFitWindow.Enable = True
            Else
                HotKeyFitWindow.Enable = False
            End If


            ComButton.CloseImage = image.FromFile(SkinPath & "BtnClose_off.png")
            ComButton.UpdateImage = image.FromFile(SkinPath & "BtnUpdate_off.png")
            ComButton.HomeImage = image.FromFile(SkinPath & "BtnHome_off.png")
            ComButton.MinMax_Max = image.FromFile(SkinPath & "BtnMax_off.png")
            ComButton.MinMax_Min = image.FromFile(SkinPath & "BtnMin_off.png")
            ComButton.MoveImage = image.FromFile(SkinPath & "BtnMove_down.png")
            ComButton.KeyboardImage = image.FromFile(SkinPath & "BtnKey_off.png")


            ' A fresh keyboard form is built on every load, so its size, gap, images and font
            ' follow the current settings.
            KeyBoardForm = New KeyboardFrm
            KeyBoardForm.KeyUpImage = image.FromFile(SkinPath & "ButtonKey_Up.png")
            KeyBoardForm.KeyDownImage = image.FromFile(SkinPath & "ButtonKey_Down.png")
            KeyBoardForm.KeyFonImage = image.FromFile(SkinPath & "Key_Fon.png")
            KeyBoardForm.ButtonWidth = buttonWidth
            KeyBoardForm.ButtonHeight = buttonHeight
            KeyBoardForm.KeyGap = GapKeys
            ' The integer style is converted to a FontStyle, so its bits combine the usual flags.
            KeyBoardForm.Font = New Font(buttonFont, buttonFontSize, buttonFontStyle, GraphicsUnit.Point, 204)

        Catch ex As Exception
            CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Any change in panel size, including those made by SetFullScreen, refits the embedded window.
    ''' </summary>
    Private Sub mPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPanel.SizeChanged
        FSP_UPDATEWINDOW()
    End Sub

    ''' <summary>
    ''' Starts the configured program and begins the caption search. The fixed sleep happens only in
    ''' the tracked, non-launcher path, so in launcher mode the search starts right away.
    ''' </summary>
    Private Sub FSP_LAUNCH()

        procDE = New Process
        procDE.StartInfo.FileName = FSP_SET_DEPATH
        ' The working directory is DEPATH's folder, "\" or "/" alike; a bare file name gives "", the
        ' current folder.
        procDE.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(FSP_SET_DEPATH)
        procDE.StartInfo.Arguments = FSP_sArguments

        ' LAUNCHER TRUE (0 by the StrComp rule): DEPATH only starts the program that shows the
        ' window, so it runs apart from procDE, whose exit would shut the plugin down, and procDE
        ' stays unstarted.
        If FSP_LAUNCHER = 0 Then
            Process.Start(procDE.StartInfo)
            API.SearchWindow(Nothing, FSP_WINDOWNAME, ThreadPriority.BelowNormal)
            Return
        End If

        ' Needed for Exited to be raised, which procDE_Disposed handles on the form's own thread.
        procDE.SynchronizingObject = Me
        procDE.EnableRaisingEvents = True
        procDE.Start()

        ' Gives the program TIMEBEFOREWINDOWSEARCH milliseconds to create its window before the
        ' search begins.
        Thread.Sleep(FSP_THREAD_SLEEP)

        API.SearchWindow(Nothing, FSP_WINDOWNAME, ThreadPriority.BelowNormal)


    End Sub

    ''' <summary>
    ''' Sets FSP_canExit, then kills every running process whose name matches the one derived from
    ''' DEPATH, whether or not this plugin started it. A failure to kill one process is ignored and
    ''' the loop moves on to the next. The plugin is then hidden and the host goes home.
    ''' </summary>
    Public Sub FSP_SHUTDOWN()
        Dim p As Process

        FSP_canExit = True

        For Each p In Process.GetProcessesByName(FSP.Functions.GetFilenameNoExt(FSP_SET_DEPATH))
            Try
                p.Kill()
            Catch ex As Exception

            End Try
        Next

        Me.Visible = False
        ComButton.Hide()
        KeyBoardForm.Hide()
        isKeyboard = False
        CF_systemCommand(CF_Actions.CF_ACTION_GOHOME)


    End Sub

    ''' <summary>
    ''' Hides the page and keyboard but leaves the program running and embedded, so the next show
    ''' reuses it.
    ''' </summary>
    Public Sub FSP_Hide()
        Me.Visible = False
        KeyBoardForm.Hide()
        isKeyboard = False
        CF_systemCommand(CF_Actions.CF_ACTION_GOHOME)
    End Sub


    ''' <summary>
    ''' Polls every five seconds while the watched handle is unchanged and procDE exists, posting a
    ''' WM_COMMAND to the window each time. An unresponsive process sets cnt to 6, and the increment
    ''' ends the loop at 7. Six normal passes, about 30 seconds, also reach 6. In both cases
    ''' matching processes are killed; the loop ending early through a handle change or procDE being
    ''' cleared leaves cnt below 6 and kills nothing.
    ''' </summary>
    Private Sub FSP_SHUTDOWNCHECKTHREAD()
        Dim p As Process
        Dim cnt As Integer = 0

        While FSP_HWND2 = API.PPC_HWND And cnt < 6 And Not procDE Is Nothing

            Thread.Sleep(5000)
            API.PostMessage(API.PPC_HWND, API._WM.WM_COMMAND, 40001, 0)
            If (Not procDE Is Nothing) AndAlso (Not procDE.Responding) Then
                cnt = 6
            End If
            cnt += 1

        End While
        If cnt >= 6 Then
            For Each p In Process.GetProcessesByName(FSP.Functions.GetFilenameNoExt(FSP_SET_DEPATH))
                Try
                    p.Kill()
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets the embed and exit flags and checks that DEPATH exists; a missing file ends the call.
    ''' When a window with the configured caption already exists, running copies are left alone.
    ''' Otherwise any copies are killed and one second passes before the new launch.
    ''' </summary>
    Private Sub FSP_STARTUP()
        Dim p As Process

        FSP_isEmbedded = False
        FSP_canExit = False

        Dim ClosePop As Boolean = False

        If Not IO.File.Exists(FSP_SET_DEPATH) Then
            ' The "Path not found" dialog appears only when the page is visible, so a startup
            ' launch with a bad path fails silently.
            If isVisible AndAlso _
            CF_systemDisplayDialog(CF_Dialogs.CF_DIALOG_OKONLY, "Path not found") = _
            System.Windows.Forms.DialogResult.OK Then
                Me.Visible = False
            End If
            Return
        End If

        If API.FindWindow(Nothing, FSP_WINDOWNAME) > 0 Then
            ClosePop = True
        End If

        Dim Programs() As Process = Process.GetProcessesByName(FSP.Functions.GetFilenameNoExt(FSP_SET_DEPATH))
        ' And evaluates both sides, which costs nothing here because both are already computed
        ' values.
        If Programs.Length > 0 And Not ClosePop Then
            'KillThem and Restart
            For Each p In Programs
                Try
                    p.Kill()
                Catch ex As Exception

                End Try
            Next
            Thread.Sleep(1000)
        End If

        FSP_doLaunch = True

        FSP_LAUNCH()


    End Sub

    ''' <summary>
    ''' Fits the embedded window to the form using the current offsets: position is (LEFT, TOP) and
    ''' size is the form's size plus RIGHT and BOTTOM. For example, an 800x480 form with RIGHT -10
    ''' and BOTTOM -200 gives 790x280. It does nothing until a window handle is known.
    ''' </summary>
    Public Sub FSP_UPDATEWINDOW()


        If API.PPC_HWND > 0 Then
            API.MoveWindow(API.PPC_HWND, FSP_SET_CURENT_APP_LEFT, FSP_SET_CURENT_APP_TOP, Me.Width + FSP_SET_CURENT_APP_RIGHT, Me.Height + FSP_SET_CURENT_APP_BOTTOM, True)
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Registered both by the Handles clause and by AddHandler in CF_pluginInit, and also called
    ''' directly from API_WindowFound. When the page becomes visible it applies the layout and then
    ''' either starts the program or, if one is tracked but not yet embedded, reparents its window
    ''' into mPanel. Hiding only hides the command button.
    ''' </summary>
    Private Sub Full_Screen_Programm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        isVisible = Me.Visible

        If isVisible Then
            ComButton.Show()
            SetFullScreen(isFullscreen)
            FSP_UPDATEWINDOW()
            Me.Refresh()
            ' FspIsRunning is already true in launcher mode, where procDE is created but never
            ' started, so that path goes straight to embedding.
            If Not FspIsRunning Then
                FSP_STARTUP()
            Else
                If Not FSP_isEmbedded Then
                    ' SetParent runs again after any new WindowFound, because that handler clears
                    ' FSP_isEmbedded.
                    API.SetParent(API.PPC_HWND, mPanel.Handle.ToInt32)
                    FSP_UPDATEWINDOW()
                    FSP_isEmbedded = True
                End If
            End If

        Else
            ComButton.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Handles both Exited and Disposed, so it can run more than once for one process. Clearing the
    ''' handle and procDE makes FspIsRunning false, so the next show launches again. Each call ends
    ''' in FSP_SHUTDOWN.
    ''' </summary>
    Private Sub procDE_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles procDE.Exited, procDE.Disposed
        API.PPC_HWND = 0
        procDE = Nothing
        FSP_isEmbedded = False
        FSP_SHUTDOWN()
    End Sub


    ''' <summary>
    ''' Starts a new caption search; when it raises WindowFound, the handler moves the window again
    ''' and re-embeds it.
    ''' </summary>
    Public Sub UpdateWindow()
        API.SearchWindow(Nothing, FSP_WINDOWNAME, ThreadPriority.BelowNormal)
    End Sub


    ''' <summary>
    ''' Keyboard mode always uses the full-screen set. Each branch copies its APP offsets into the
    ''' current ones, sizes the form and panel, clamps and places the command button in the same way
    ''' as ScreenKeyboardShow, and hides its sub-buttons. Because the panel resize raises
    ''' SizeChanged, the embedded window is refitted as part of the same change. Exceptions are
    ''' swallowed.
    ''' </summary>
    Public Sub SetFullScreen(ByVal Fullscreen As Boolean)

        Try

            CF_clearControls()

            'добавляем проверку на клавиатуру
            If Fullscreen Or isKeyboard Then

                FSP_SET_CURENT_APP_TOP = FSP_SET_FULLSCREEN_APP_TOP
                FSP_SET_CURENT_APP_BOTTOM = FSP_SET_FULLSCREEN_APP_BOTTOM
                FSP_SET_CURENT_APP_LEFT = FSP_SET_FULLSCREEN_APP_LEFT
                FSP_SET_CURENT_APP_RIGHT = FSP_SET_FULLSCREEN_APP_RIGHT

                Me.Left = FSP_SET_FULLSCREEN_X
                Me.Top = FSP_SET_FULLSCREEN_Y
                Me.Height = FSP_SET_FULLSCREEN_HEIGHT
                Me.Width = FSP_SET_FULLSCREEN_WIDTH

                mPanel.Top = 0
                mPanel.Left = 0
                mPanel.Height = FSP_SET_FULLSCREEN_HEIGHT
                mPanel.Width = FSP_SET_FULLSCREEN_WIDTH

                ComButton.Show()
                ComButton.Width = FSP_SET_FULLSCREEN_BUTTON_WIDTH
                ComButton.Height = FSP_SET_FULLSCREEN_BUTTON_HEIGHT

                If FSP_SET_FULLSCREEN_BUTTON_TOP < Me.Top Then
                    FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Top
                Else
                    If FSP_SET_FULLSCREEN_BUTTON_TOP + FSP_SET_FULLSCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                        FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Height - FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                    End If
                End If
                If FSP_SET_FULLSCREEN_BUTTON_LEFT < Me.Left Then
                    FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Left
                Else
                    If FSP_SET_FULLSCREEN_BUTTON_LEFT + FSP_SET_FULLSCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                        FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Width - FSP_SET_FULLSCREEN_BUTTON_WIDTH
                    End If
                End If
               
                ComButton.Top = FSP_SET_FULLSCREEN_BUTTON_TOP
                ComButton.Left = FSP_SET_FULLSCREEN_BUTTON_LEFT
                ComButton.Opacity = FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100

                ComButton.MinMax.Visible = False
                ComButton.Close.Visible = False
                ComButton.Home.Visible = False
                ComButton.Update.Visible = False
                ComButton.Keyboard.Visible = False
                ComButton.TransparencyKey = Color.Red

                ComButton.Owner = Me
            Else

                FSP_SET_CURENT_APP_TOP = FSP_SET_SCREEN_APP_TOP
                FSP_SET_CURENT_APP_BOTTOM = FSP_SET_SCREEN_APP_BOTTOM
                FSP_SET_CURENT_APP_LEFT = FSP_SET_SCREEN_APP_LEFT
                FSP_SET_CURENT_APP_RIGHT = FSP_SET_SCREEN_APP_RIGHT

                Me.Left = FSP_SET_SCREEN_X
                Me.Top = FSP_SET_SCREEN_Y
                Me.Height = FSP_SET_SCREEN_HEIGHT
                Me.Width = FSP_SET_SCREEN_WIDTH

                mPanel.Top = 0
                mPanel.Left = 0
                mPanel.Height = FSP_SET_SCREEN_HEIGHT
                mPanel.Width = FSP_SET_SCREEN_WIDTH

                If FSP_SET_SCREEN_BUTTON_TOP < Me.Top Then
                    FSP_SET_SCREEN_BUTTON_TOP = Me.Top
                Else
                    If FSP_SET_SCREEN_BUTTON_TOP + FSP_SET_SCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                        FSP_SET_SCREEN_BUTTON_TOP = Me.Height - FSP_SET_SCREEN_BUTTON_HEIGHT
                    End If
                End If
                If FSP_SET_SCREEN_BUTTON_LEFT < Me.Left Then
                    FSP_SET_SCREEN_BUTTON_LEFT = Me.Left
                Else
                    If FSP_SET_SCREEN_BUTTON_LEFT + FSP_SET_SCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                        FSP_SET_SCREEN_BUTTON_LEFT = Me.Width - FSP_SET_SCREEN_BUTTON_WIDTH
                    End If
                End If

                ComButton.Show()
                ComButton.Width = FSP_SET_SCREEN_BUTTON_WIDTH
                ComButton.Height = FSP_SET_SCREEN_BUTTON_HEIGHT
                ComButton.Top = FSP_SET_SCREEN_BUTTON_TOP
                ComButton.Left = FSP_SET_SCREEN_BUTTON_LEFT
                ComButton.Opacity = FSP_SET_SCREEN_BUTTON_OPACITY / 100

                ComButton.MinMax.Visible = False
                ComButton.Close.Visible = False
                ComButton.Home.Visible = False
                ComButton.Update.Visible = False
                ComButton.Keyboard.Visible = False
                ComButton.TransparencyKey = Color.Red

                ComButton.Owner = Me
            End If

            Me.Invalidate()
        Catch ex As Exception

        End Try


    End Sub

#End Region

   ''' <summary>
   ''' Shared so code without a reference to the plugin can reach the one instance that
   ''' CF_pluginInit records; a later init would replace it.
   ''' </summary>
   Public Shared ReadOnly Property GetInstance() As Full_Screen_Programm
      Get
         Return _instance
      End Get
   End Property

   Public ReadOnly Property FspIsRunning As Boolean
      Get
         Return Not procDE Is Nothing
      End Get
   End Property

    ''' <summary>
    ''' Converts each element of a string array to an integer, late-bound because the parameter is
    ''' Object. The result has the same length as the input, and an element that fails to convert
    ''' stays 0, so {"16","x"} gives {16, 0}.
    ''' </summary>
    Private Function LoadHotKey(ByVal KeyScanStr As Object) As Object
        Dim KeyIndex As Short
        Dim KeyScan(UBound(KeyScanStr)) As Integer

        For KeyIndex = 0 To UBound(KeyScanStr)
            Try
                KeyScan(KeyIndex) = CInt(KeyScanStr(KeyIndex))
            Catch ex As Exception

            End Try
        Next

        Return KeyScan
    End Function

End Class
End Namespace
