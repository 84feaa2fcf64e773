' Embeds an external program's window inside this plugin form and lets it switch between a
' windowed layout and a full-screen layout, with an on-screen keyboard and a floating button form.
' loadSettings reads the XML config into a SCREEN set and a FULLSCREEN set of sizes and offsets.
' SetFullScreen and ScreenKeyboardShow copy one set into the CURENT offsets, which
' FSP_UPDATEWINDOW and API_WindowFound use to place the child window. Showing the form starts the
' program through FSP_STARTUP and FSP_LAUNCH, which pass the process or window caption to
' API.SearchWindow. Its WindowFound event stores the handle in API.PPC_HWND and re-enters the
' visibility handler, which reparents the window into mPanel. CF_pluginInit must create API and
' mPanel before loadSettings or any show, and a process exit clears that state and shuts the
' plugin down.
Imports Plugin
Imports System.IO
Imports System.IO.Path
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports CF_Full_Screen_Programm.FullScreenProgramm
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings
Imports centrafuse.Plugins
Imports System.Runtime.CompilerServices

Namespace Global.CF_Full_Screen_Programm.FullScreenProgramm

    Public Class Full_Screen_Programm
        Inherits CFPlugin
        Public isFullscreen As Boolean
        ''' <summary>
        ''' True while the on-screen keyboard is shown; SetFullScreen treats it like full-screen
        ''' mode, so it must be cleared before restoring the windowed layout.
        ''' </summary>
        Public isKeyboard As Boolean
        Private isPanelSet As Boolean
        Private isVisible As Boolean

        Private Declare Function MapVirtualKey Lib "user32" Alias "MapVirtualKeyA" _
        (ByVal wCode As Integer, ByVal wMapType As Integer) As Integer

        Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" _
        (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
        ''' <summary>
        ''' Index that makes GetWindowLong return the window's style bits, which API_WindowFound
        ''' compares against a fixed value.
        ''' </summary>
        Private Const GWL_STYLE As Short = -16

        Private Declare Sub keybd_event Lib "user32" _
        (ByVal bVk As Byte, ByVal bScan As Byte, _
        ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)



        'Set Public variables
        'Function CFPlugin
        Dim FSP_canExit As Boolean
        Dim FSP_HWND2 As Integer
        Dim FSP_isEmbedded As Boolean
        Dim FSP_sArguments As String
        Public FSP_SET_DEPATH As String
        Dim FSP_SET_HEIGHT As Integer
        Dim FSP_SET_WIDTH As Integer
        Dim FSP_WINDOWNAME As String
        Public FSP_THREAD_SLEEP As Integer
        Dim FSP_LAUNCHER As Integer
        'Parametr Screen
        Dim FSP_SET_SCREEN_WIDTH As Integer
        Dim FSP_SET_SCREEN_HEIGHT As Integer
        Dim FSP_SET_SCREEN_X As Integer
        Dim FSP_SET_SCREEN_Y As Integer
        Public FSP_SET_SCREEN_BUTTON_TOP As Integer
        Public FSP_SET_SCREEN_BUTTON_LEFT As Integer
        Public FSP_SET_SCREEN_BUTTON_WIDTH As Integer
        Public FSP_SET_SCREEN_BUTTON_HEIGHT As Integer
        Public FSP_SET_SCREEN_BUTTON_OPACITY As Integer
        Public FSP_SET_SCREEN_BUTTON_SHOW_OPACITY As Integer
        Public FSP_SET_SCREEN_BUTTON_SHOW_TIME As Integer
        Dim FSP_SET_SCREEN_APP_TOP As Integer
        Dim FSP_SET_SCREEN_APP_BOTTOM As Integer
        Dim FSP_SET_SCREEN_APP_LEFT As Integer
        Dim FSP_SET_SCREEN_APP_RIGHT As Integer

        'Parametr FullScreen
        Dim FSP_SET_FULLSCREEN_WIDTH As Integer
        Dim FSP_SET_FULLSCREEN_HEIGHT As Integer
        Dim FSP_SET_FULLSCREEN_X As Integer
        Dim FSP_SET_FULLSCREEN_Y As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_TOP As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_LEFT As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_WIDTH As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_HEIGHT As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_OPACITY As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_SHOW_OPACITY As Integer
        Public FSP_SET_FULLSCREEN_BUTTON_SHOW_TIME As Integer
        ''' <summary>
        ''' Holds a StrComp result rather than a Boolean: 0 when the config text is "TRUE", nonzero
        ''' otherwise.
        ''' </summary>
        Public FSP_REFRESHAPP_BUTTON_PRESENT As Integer
        Public FSP_KEYBOARD_BUTTON_PRESENT As Integer
        ''' <summary>
        ''' StrComp result like the fields above; 0 (equal to CInt(False)) means the ALTENTER option
        ''' is on and Alt+Enter is sent to the found window.
        ''' </summary>
        Dim FSP_SEND_APP_ALT_ENTER As Integer
        Dim FSP_SET_FULLSCREEN_APP_TOP As Integer
        Dim FSP_SET_FULLSCREEN_APP_BOTTOM As Integer
        Dim FSP_SET_FULLSCREEN_APP_LEFT As Integer
        Dim FSP_SET_FULLSCREEN_APP_RIGHT As Integer

        ''' <summary>
        ''' Active offsets for the embedded window, copied from either the SCREEN or the FULLSCREEN
        ''' set. Left and top are absolute, while right and bottom are added to the form's width and
        ''' height to size the child window.
        ''' </summary>
        Dim FSP_SET_CURENT_APP_TOP As Integer
        Dim FSP_SET_CURENT_APP_BOTTOM As Integer
        Dim FSP_SET_CURENT_APP_LEFT As Integer
        Dim FSP_SET_CURENT_APP_RIGHT As Integer

        Dim FSP_HOTKEY_SHOW As String
        Dim FSP_HOTKEY_HIDE As String
        Dim FSP_HOTKEY_FULLSCREEN As String
        Dim FSP_HOTKEY_APPCLOSE As String
        Dim FSP_HOTKEY_FITWINDOW As String
        'Another Variables
        Public ConfigPath As String = "plugins/FSProgramm2/config.xml"
        Public PluginName As String = "FSProgramm2"
        Private SkinPath As String

        'WinApi variables
        Private i As Integer

        ''' <summary>
        ''' Derives the config path, skin folder and plugin name from the folder that holds this
        ''' assembly's first module. For "C:\CF\plugins\FSProgramm2\FSP.dll", mppath becomes
        ''' "C:\CF\plugins\FSProgramm2\", so ConfigPath is "...\Seting.xml". PluginName is the
        ''' second-to-last path segment, "FSProgramm2". This replaces the field initializers above.
        ''' </summary>
        Public Sub New()

            Dim mp As System.Reflection.Module = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0)
            Dim mppath = mp.FullyQualifiedName
            Dim slist() As String = Split(mppath, "\")

            mppath = mppath.Substring(0, mppath.LastIndexOf("\")) & "\"
            ConfigPath = mppath & "Seting.xml"
            SkinPath = mppath & "Skins\Clean\"
            PluginName = slist(UBound(slist) - 1)
            CF_params.hasSettings = True
            CF_params.hasBasicSettings = True
        End Sub


        Public Sub Beep()
            CF_systemCommand(CType(140, CF_Actions))
        End Sub

        ''' <summary>
        ''' Runs the Setup dialog against the host's main form and reloads settings only when it
        ''' closes with OK. Any exception is logged and the result stays Cancel.
        ''' </summary>
        Public Overrides Function CF_pluginShowSetup() As System.Windows.Forms.DialogResult
            Dim dr As DialogResult = DialogResult.Cancel

            Try
                Dim FSPSetup As New Setup
                FSPSetup.MainForm = Me.MainForm
                FSPSetup.setupSection()
                dr = FSPSetup.ShowDialog()

                If dr = DialogResult.OK Then
                    loadSettings()
                End If

                FSPSetup.Dispose()
                FSPSetup = Nothing
            Catch excpt As Exception
                CFTools.writeError(excpt.ToString())
            End Try

            Return dr
        End Function

        ''' <summary>
        ''' Raised by API once SearchWindow finds the target window. The handler optionally sends
        ''' Alt+Enter, then places the window using the CURENT offsets and stores the handle. It
        ''' then forces a re-embed by clearing FSP_isEmbedded and calling the visibility handler
        ''' directly.
        ''' </summary>
        Private Sub API_WindowFound(ByVal HWND As Integer) Handles API.WindowFound

            ' StrComp gives 0 on a match, so this branch runs when ALTENTER is "TRUE".
            If FSP_SEND_APP_ALT_ENTER = CInt(False) Then
                Dim lngRes As Integer
                Dim iConst As Integer


                lngRes = GetWindowLong(HWND, GWL_STYLE)
                ' The Alt+Enter keystroke is skipped when the window's style equals this fixed
                ' value. Otherwise the window is shown first, so it can receive the synthesized
                ' keys.
                If lngRes <> 349159424 Then
                    API.showW(HWND)

                    ' MapVirtualKey with map type 0 gives the scan code for Alt. Alt is pressed,
                    ' Enter is pressed and released, then Alt is released with flag &H2 (key up).
                    iConst = MapVirtualKey(&H12, 0)
                    keybd_event(&H12, iConst, 0, 0)
                    Application.DoEvents()
                    keybd_event(&HD, 0, 0, 0)
                    keybd_event(&HD, 0, &H2, 0)
                    Application.DoEvents()
                    keybd_event(&H12, iConst, &H2, 0)

                End If
            End If
            ' Waits a second so the window can finish reacting to the keystrokes before it is
            ' moved.
            System.Threading.Thread.Sleep(1000)

            ' Width and height are the form size plus the right and bottom offsets. With Me.Width
            ' 800 and RIGHT 10, the window is 810 wide at x = LEFT.
            API.SetWindowPos(HWND, API._HWND.HWND_NOTOPMOST, FSP_SET_CURENT_APP_LEFT, FSP_SET_CURENT_APP_TOP, Me.Width + FSP_SET_CURENT_APP_RIGHT, Me.Height + FSP_SET_CURENT_APP_BOTTOM, API._SWP.SWP_NOREDRAW)
            ' The handle must be stored before the visibility handler runs, because SetParent and
            ' FSP_UPDATEWINDOW read API.PPC_HWND.
            API.PPC_HWND = HWND

            FSP_isEmbedded = False
            Full_Screen_Programm_VisibleChanged(Me, New System.EventArgs)

            Me.Refresh()
        End Sub

        ''' <summary>
        ''' isKeyboard is cleared before SetFullScreen, so the layout falls back to whatever
        ''' isFullscreen says, and the app area regains the keyboard's height.
        ''' </summary>
        Public Sub ScreenKeyboardHide()
            isKeyboard = False
            KeyBoardForm.Hide()
            SetFullScreen(isFullscreen)
            FSP_UPDATEWINDOW()
        End Sub

        ''' <summary>
        ''' Switches to the full-screen layout with the keyboard form docked at the bottom and the
        ''' app area shrunk by the keyboard's height. Any exception is swallowed, leaving a partial
        ''' layout.
        ''' </summary>
        Public Sub ScreenKeyboardShow()
            isKeyboard = True
            Try
                ComButton.Timer.Enabled = False
                ComButton.MinMax.Visible = False
                ComButton.Close.Visible = False
                ComButton.Home.Visible = False
                ComButton.Update.Visible = False
                ComButton.Keyboard.Visible = False
                ComButton.TransparencyKey = System.Drawing.Color.Red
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
                ' Clamps the saved button position inside the form and writes it back to the
                ' field, so the clamped value persists. With Me.Top 0, Height 600, button height
                ' 60 and top 570, the sum 630 exceeds 600, so top becomes 600 - 60 = 540.
                If FSP_SET_FULLSCREEN_BUTTON_TOP < Me.Top Then
                    FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Top
                ElseIf FSP_SET_FULLSCREEN_BUTTON_TOP + FSP_SET_FULLSCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                    FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Height - FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                End If
                If FSP_SET_FULLSCREEN_BUTTON_LEFT < Me.Left Then
                    FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Left
                ElseIf FSP_SET_FULLSCREEN_BUTTON_LEFT + FSP_SET_FULLSCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                    FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Width - FSP_SET_FULLSCREEN_BUTTON_WIDTH
                End If
                ComButton.Top = FSP_SET_FULLSCREEN_BUTTON_TOP
                ComButton.Left = FSP_SET_FULLSCREEN_BUTTON_LEFT
                ComButton.Opacity = FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100
                ComButton.MinMax.Visible = False
                ComButton.Close.Visible = False
                ComButton.Home.Visible = False
                ComButton.Update.Visible = False
                ComButton.Keyboard.Visible = False
                ComButton.TransparencyKey = System.Drawing.Color.Red
                ComButton.Owner = Me

                KeyBoardForm.Width = FSP_SET_FULLSCREEN_WIDTH
                KeyBoardForm.Show()
                KeyBoardForm.Owner = Me
                ' Places the keyboard at the form height minus its own height. For a 600 high form
                ' and a 200 high keyboard, Top is 400.
                KeyBoardForm.Top = Me.Height - KeyBoardForm.Height

                FSP_SET_CURENT_APP_TOP = FSP_SET_FULLSCREEN_APP_TOP
                ' Reduces the bottom offset by the keyboard height, so the embedded window ends
                ' above the keyboard. With FULLSCREEN_APP_BOTTOM 0 and keyboard height 200, a 600
                ' high form gives an app height of 400.
                FSP_SET_CURENT_APP_BOTTOM = FSP_SET_FULLSCREEN_APP_BOTTOM - KeyBoardForm.Height
                FSP_SET_CURENT_APP_LEFT = FSP_SET_FULLSCREEN_APP_LEFT
                FSP_SET_CURENT_APP_RIGHT = FSP_SET_FULLSCREEN_APP_RIGHT
                FSP_UPDATEWINDOW()
            Catch EX As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Toggles between windowed and full-screen. The keyboard is hidden first so that
        ''' SetFullScreen's "Fullscreen Or isKeyboard" test depends only on the new toggle value.
        ''' </summary>
        Public Sub Screen()
            Try

                If isKeyboard = True Then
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
                ComButton.TransparencyKey = System.Drawing.Color.Red
            Catch exp As Exception

            End Try
        End Sub

        Private Sub btnScreen_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Screen()
        End Sub

        ''' <summary>
        ''' Removes the keyboard hook before shutting down, so hotkeys no longer reach this instance
        ''' once the program is killed.
        ''' </summary>
        Public Overrides Sub CF_pluginClose()
            Hook.UninstallHook(Hook.HookTypes.KeyboardLL)
            FSP_SHUTDOWN()
        End Sub

        ''' <summary>
        ''' Host entry point. It wires visibility, installs the input hooks, creates API and mPanel,
        ''' and then loads settings. mPanel must exist first because loadSettings reads its size. If
        ''' RUNONSTARTUP is "TRUE", the program is launched immediately.
        ''' </summary>
        Public Overrides Sub CF_pluginInit()
            AddHandler Me.VisibleChanged, AddressOf Full_Screen_Programm_VisibleChanged
            isFullscreen = False

            isVisible = False
            isPanelSet = False
            CF_params.pauseAudio = False
            Me.CF_setPlayPauseButton(True, False)
            ' Published for GetInstance, which FSP_LAUNCH reads for the wait time.
            _instance = Me
            Try
                ' Hook installation failures are ignored, so the plugin still runs without
                ' hotkeys.
                Hook.InstallHookKeyboard(Hook.HookTypes.KeyboardLL)
                Hook.InitHookMouse(Hook.HookTypes.MouseLL)

            Catch ex As Exception

            End Try
            Try
                API = New API(True)
                mPanel = New Panel
                Me.Controls.Add(mPanel)

                loadSettings()
                Me.ResumeLayout(False)
                ' CF3_initPlugin runs after loadSettings, so the display name and settings are
                ' already in place.
                CF3_initPlugin(PluginName, True)

                If pluginConfig.readPluginField("/APPCONFIG/RUNONSTARTUP").ToUpper = "TRUE" Then
                    FSP_STARTUP()
                    Me.Refresh()

                End If
            Catch ex As Exception
                CFTools.writeError(ex.ToString())
            End Try
        End Sub

        Public Overrides Sub CF_pluginPause()

        End Sub
        Public Overrides Sub CF_pluginResetVis()

        End Sub

        ''' <summary>
        ''' Asks the host to show this plugin by name, using a numeric action code.
        ''' </summary>
        Public Sub FSP_Show()
            CF_systemCommand(CType(998, CF_Actions), PluginName)
        End Sub
        Public Overrides Sub CF_pluginShow()

            Me.Visible = True
        End Sub


        ''' <summary>
        ''' Reads every setting from the plugin config. All numeric fields share one Try, so the
        ''' first value that fails to parse stops the rest. Later fields, hotkeys, button images and
        ''' a new keyboard form then keep their previous values, and on the first call KeyBoardForm
        ''' is never created.
        ''' </summary>
        Public Sub loadSettings()


            CF_loadConfig(ConfigPath)
            CF_pluginDisplayName = pluginConfig.readPluginField("/APPCONFIG/DISPLAYNAME")
            Try
                ' FULLSCREENLAUNCH is parsed separately, so a missing or bad value leaves
                ' isFullscreen unchanged without aborting the other settings.
                isFullscreen = Boolean.Parse(pluginConfig.readPluginField("/APPCONFIG/FULLSCREENLAUNCH"))

            Catch ex As Exception
            End Try
            isPanelSet = False


            Try
                Dim buttonwidth, buttonheight, gapkeys, fontstyle As Integer
                Dim fontsize As Single
                Dim fontname As String

                'App and Window sizing properties
                FSP_SET_DEPATH = pluginConfig.readPluginField("/APPCONFIG/DEPATH").Trim()
                FSP_WINDOWNAME = pluginConfig.readPluginField("/APPCONFIG/SEARCHCAPTION").Trim()
                FSP_sArguments = pluginConfig.readPluginField("/APPCONFIG/ARGUMENTS").Trim()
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
                ' Config holds seconds, stored here as milliseconds: 3 becomes 3000.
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

                'hotkeys
                FSP_HOTKEY_SHOW = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/SHOW").Trim
                FSP_HOTKEY_HIDE = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/HIDE").Trim
                FSP_HOTKEY_FULLSCREEN = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/SCREENFULLSCREEN").Trim
                FSP_HOTKEY_APPCLOSE = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/APPCLOSE").Trim
                FSP_HOTKEY_FITWINDOW = pluginConfig.readPluginField("/APPCONFIG/HOTKEY/FITWINDOW").Trim

                'Misc functions
                FSP_REFRESHAPP_BUTTON_PRESENT = StrComp(pluginConfig.readPluginField("/APPCONFIG/BUTTON/REFRESHAPPWINDOW").ToUpper, "TRUE", CompareMethod.Text)
                FSP_KEYBOARD_BUTTON_PRESENT = StrComp(pluginConfig.readPluginField("/APPCONFIG/BUTTON/KEYBOARD").ToUpper, "TRUE", CompareMethod.Text)
                FSP_SEND_APP_ALT_ENTER = StrComp(pluginConfig.readPluginField("/APPCONFIG/ALTENTER").ToUpper, "TRUE", CompareMethod.Text)
                FSP_LAUNCHER = StrComp(pluginConfig.readPluginField("/APPCONFIG/LAUNCHER").ToUpper, "TRUE", CompareMethod.Text)
                'Keyboard
                buttonwidth = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/BUTTONSWIDTH"))
                buttonheight = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/BUTTONSHEIGHT"))
                gapkeys = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/GAPKEYS"))
                fontname = pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTNAME").Trim
                fontsize = Single.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTSIZE"))
                fontstyle = Integer.Parse(pluginConfig.readPluginField("/APPCONFIG/KEYBOARD/FONTSTYLE"))

                ' Width and height are taken from the current panel size and rounded by
                ' FSP.Functions.MakeEvenNumber, only while isPanelSet is False. This method resets
                ' that flag above, so it runs on every load.
                If isPanelSet = False Then
                    FSP_SET_WIDTH = FSP.Functions.MakeEvenNumber(mPanel.Width)
                    FSP_SET_HEIGHT = FSP.Functions.MakeEvenNumber(mPanel.Height)
                End If
                'если клавиши определены
                Dim KeyScanStr() As String
                ' A hotkey is a "+"-separated list of integer key codes, for example "17+65"
                ' becomes {17, 65}. An empty setting splits into a single empty element, which
                ' disables that hotkey.
                KeyScanStr = Split(FSP_HOTKEY_SHOW, "+")
                If KeyScanStr(0) <> "" Then
                    Hook.HotKeyShow.Key = LoadHotKey(KeyScanStr)
                    Hook.HotKeyShow.Enable = True
                Else
                    Hook.HotKeyShow.Enable = False
                End If
                KeyScanStr = Split(FSP_HOTKEY_HIDE, "+")
                If KeyScanStr(0) <> "" Then
                    Hook.HotKeyHide.Key = LoadHotKey(KeyScanStr)
                    Hook.HotKeyHide.Enable = True
                Else
                    Hook.HotKeyHide.Enable = False
                End If
                KeyScanStr = Split(FSP_HOTKEY_FULLSCREEN, "+")
                If KeyScanStr(0) <> "" Then
                    Hook.HotKeyFullScreen.Key = LoadHotKey(KeyScanStr)
                    Hook.HotKeyFullScreen.Enable = True
                Else
                    Hook.HotKeyFullScreen.Enable = False
                End If
                KeyScanStr = Split(FSP_HOTKEY_APPCLOSE, "+")
                If KeyScanStr(0) <> "" Then
                    Hook.HotKeyAppClose.Key = LoadHotKey(KeyScanStr)
                    Hook.HotKeyAppClose.Enable = True
                Else
                    Hook.HotKeyAppClose.Enable = False
                End If
                KeyScanStr = Split(FSP_HOTKEY_FITWINDOW, "+")
                If KeyScanStr(0) <> "" Then
                    Hook.HotKeyFitWindow.Key = LoadHotKey(KeyScanStr)
                    Hook.HotKeyFitWindow.Enable = True
                Else
                    Hook.HotKeyFitWindow.Enable = False
                End If

                ' Button and keyboard images load from the skin folder derived in the constructor.
                ' A missing file throws, and the shared Catch logs it and skips the remaining
                ' steps.
                ComButton.CloseImage = System.Drawing.Image.FromFile(SkinPath & "BtnClose_off.png")
                ComButton.UpdateImage = System.Drawing.Image.FromFile(SkinPath & "BtnUpdate_off.png")
                ComButton.HomeImage = System.Drawing.Image.FromFile(SkinPath & "BtnHome_off.png")
                ComButton.MinMax_Max = System.Drawing.Image.FromFile(SkinPath & "BtnMax_off.png")
                ComButton.MinMax_Min = System.Drawing.Image.FromFile(SkinPath & "BtnMin_off.png")
                ComButton.MoveImage = System.Drawing.Image.FromFile(SkinPath & "BtnMove_down.png")
                ComButton.KeyboardImage = System.Drawing.Image.FromFile(SkinPath & "BtnKey_off.png")

                ' A new keyboard form is created on each load, so reloading after Setup replaces
                ' the one that ScreenKeyboardShow and the hide methods use.
                KeyBoardForm = New KeyboardFrm
                KeyBoardForm.KeyUpImage = System.Drawing.Image.FromFile(SkinPath & "ButtonKey_Up.png")
                KeyBoardForm.KeyDownImage = System.Drawing.Image.FromFile(SkinPath & "ButtonKey_Down.png")
                KeyBoardForm.KeyFonImage = System.Drawing.Image.FromFile(SkinPath & "Key_Fon.png")


                KeyBoardForm.ButtonWidth = buttonwidth
                KeyBoardForm.ButtonHeight = buttonheight
                KeyBoardForm.KeyGap = gapkeys
                ' The integer fontstyle is converted to FontStyle, so the config value is a
                ' FontStyle bit combination.
                KeyBoardForm.Font = New System.Drawing.Font(fontname, fontsize, fontstyle,
                System.Drawing.GraphicsUnit.Point, CType(204, Byte))


            Catch exep As Exception
                CFTools.writeError(exep.Message, exep.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Any panel resize re-fits the embedded window to the current offsets.
        ''' </summary>
        Private Sub mPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPanel.SizeChanged
            FSP_UPDATEWINDOW()
        End Sub
        ''' <summary>
        ''' Starts the configured program and starts the search for its window. A fresh procDE is
        ''' always assigned, which makes FspIsRunning true even in the first branch, where procDE
        ''' itself is never started.
        ''' </summary>
        Private Sub FSP_LAUNCH()

            procDE = New Process

            ' LAUNCHER "TRUE" (StrComp 0) starts a separate Process and searches only by caption,
            ' with no wait. Otherwise procDE is started and tracked, so its Exited event fires.
            If FSP_LAUNCHER = CInt(False) Then
                Dim proc As New Process()

                proc.StartInfo.FileName = FSP_SET_DEPATH
                ' The working directory is FSP_SET_DEPATH's folder, "\" or "/" alike.
                ' "C:\Apps\nav.exe" gives "C:\Apps", and a bare file name "", the current folder.
                proc.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(FSP_SET_DEPATH)
                proc.StartInfo.Arguments = FSP_sArguments
                proc.EnableRaisingEvents = True
                proc.Start()
                Try
                    API.SearchWindow(Nothing, FSP_WINDOWNAME)

                Catch ex As Exception

                End Try
            Else
                procDE.StartInfo.FileName = FSP_SET_DEPATH
                procDE.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(FSP_SET_DEPATH)
                procDE.StartInfo.Arguments = FSP_sArguments
                ' SynchronizingObject = Me makes Process raise Exited on the form's UI thread, so
                ' procDE_Disposed can touch controls.
                procDE.SynchronizingObject = Me
                procDE.EnableRaisingEvents = True

                procDE.Start()
                ' Gives the program TIMEBEFOREWINDOWSEARCH milliseconds to create its main window
                ' before searching.
                Thread.Sleep(GetInstance.FSP_THREAD_SLEEP)

                Try
                    ' Process caches MainWindowHandle, and Refresh discards the cache so the next
                    ' read looks again. If procDE has exited or has no window yet, the catch falls
                    ' back to a caption-only search.
                    If procDE.MainWindowHandle = Nothing Then
                        procDE.Refresh()

                    End If

                    API.SearchWindow(procDE, FSP_WINDOWNAME)
                Catch exp As Exception
                    API.SearchWindow(Nothing, FSP_WINDOWNAME)

                End Try
            End If
        End Sub


        ''' <summary>
        ''' Sets FSP_canExit, kills the tracked process if any, hides the form, button and keyboard,
        ''' and sends the host a numeric command. Kill errors are ignored, including when procDE is
        ''' Nothing.
        ''' </summary>
        Public Sub FSP_SHUTDOWN()
            FSP_canExit = True
            Try
                procDE.Kill()

            Catch exp As Exception


            End Try
            Me.Visible = False
            ComButton.Hide()
            KeyBoardForm.Hide()
            isKeyboard = False
            CF_systemCommand(CType(1, CF_Actions))
        End Sub
        ''' <summary>
        ''' Hides the plugin but leaves the program running. The visibility handler hides ComButton,
        ''' and a later show re-embeds the existing window instead of relaunching.
        ''' </summary>
        Public Sub FSP_Hide()
            Me.Visible = False

            KeyBoardForm.Hide()
            isKeyboard = False
            CF_systemCommand(CType(1, CF_Actions))
        End Sub

        ''' <summary>
        ''' Polls every 5 seconds while FSP_HWND2 still matches the embedded handle and procDE
        ''' exists, posting a WM_COMMAND to the window each time. A non-responding process jumps the
        ''' counter to 7. After six responsive rounds the counter reaches 6, so in both cases the
        ''' loop ends and the process is killed.
        ''' </summary>
        Private Sub FSP_SHUTDOWNCHECKTHREAD()
            Dim ResestNumber As Integer = 0
            While FSP_HWND2 = API.PPC_HWND And ResestNumber < 6 And Not IsNothing(procDE)
                Thread.Sleep(5000)
                API.PostMessage(API.PPC_HWND, API._WM.WM_COMMAND, 40001, 0)
                If Not (IsNothing(procDE) = True OrElse procDE.Responding = True) Then
                    ResestNumber = 6
                End If
                ResestNumber = ResestNumber + 1
            End While
            If ResestNumber >= 6 Then
                Try
                    procDE.Kill()
                Catch exp As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Launches the program if its path exists. Otherwise the not-found dialog appears only
        ''' while the form is visible, and the form is hidden after OK. Any previous procDE is
        ''' killed first, and the one-second pause lets it exit before the new launch.
        ''' </summary>
        Private Sub FSP_STARTUP()


            FSP_isEmbedded = False
            FSP_canExit = False
            Dim pState As Boolean = False
            If Not File.Exists(FSP_SET_DEPATH) Then
                If isVisible AndAlso CF_systemDisplayDialog(CType(5, CF_Dialogs), "Path not found") = DialogResult.OK Then
                    Me.Visible = False

                End If
            Else
                If API.FindWindow(Nothing, FSP_WINDOWNAME) > 0 Then
                    pState = True
                End If

                Try
                    procDE.Kill()

                Catch exp As Exception

                End Try

                System.Threading.Thread.Sleep(1000)
                FSP_LAUNCH()
            End If
        End Sub

        ''' <summary>
        ''' Moves the child window with the same geometry rule as API_WindowFound. It does nothing
        ''' until a handle has been found.
        ''' </summary>
        Public Sub FSP_UPDATEWINDOW()
            If API.PPC_HWND > 0 Then
                API.MoveWindow(API.PPC_HWND, FSP_SET_CURENT_APP_LEFT, FSP_SET_CURENT_APP_TOP, Me.Width + FSP_SET_CURENT_APP_RIGHT, Me.Height + FSP_SET_CURENT_APP_BOTTOM, True)
                Me.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' On show, this applies the layout and starts the program if none is tracked. Otherwise it
        ''' reparents the found window into mPanel once, guarded by FSP_isEmbedded. API_WindowFound
        ''' clears that flag and calls this handler, so a newly found window gets embedded.
        ''' </summary>
        Private Sub Full_Screen_Programm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
            isVisible = Me.Visible
            If isVisible Then
                ComButton.Show()
                SetFullScreen(isFullscreen)
                FSP_UPDATEWINDOW()
                Me.Refresh()
                If Not FspIsRunning Then
                    FSP_STARTUP()
                Else
                    If Not FSP_isEmbedded Then
                        ' SetParent makes the external window a child of mPanel, after which its
                        ' position is relative to the panel.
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
        ''' Handles both Exited and Disposed. Handle and process are cleared before FSP_SHUTDOWN, so
        ''' FspIsRunning turns false and the next show relaunches the program. The Kill inside
        ''' FSP_SHUTDOWN then throws on Nothing and is caught.
        ''' </summary>
        Private Sub procDE_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles procDE.Exited, procDE.Disposed
            API.PPC_HWND = Nothing
            procDE = Nothing
            FSP_isEmbedded = False
            FSP_SHUTDOWN()
        End Sub

        ''' <summary>
        ''' Re-runs the window search, by process when possible and by caption otherwise. After 300
        ''' ms it shows and re-fits whatever handle API.PPC_HWND then holds.
        ''' </summary>
        Public Sub UpdateWindow()
            Try
                If procDE.MainWindowHandle = Nothing Then
                    procDE.Refresh()

                End If

                API.SearchWindow(procDE, FSP_WINDOWNAME)
            Catch ex As Exception
                API.SearchWindow(Nothing, FSP_WINDOWNAME)

            End Try
            System.Threading.Thread.Sleep(300)
            API.showW(API.PPC_HWND)
            FSP_UPDATEWINDOW()
        End Sub

        ''' <summary>
        ''' Applies one of the two layouts to the form, panel and button form. It also copies that
        ''' layout's app offsets into the CURENT fields read by FSP_UPDATEWINDOW. The keyboard flag
        ''' forces the full-screen branch. Exceptions are swallowed, leaving whatever was set before
        ''' the failure.
        ''' </summary>
        Public Sub SetFullScreen(ByVal Fullscreen As Boolean)

            Try
                CF_clearControls()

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
                    ' The same clamp as in ScreenKeyboardShow, written back to the field. A top
                    ' below Me.Top is raised to Me.Top, and one overflowing the bottom becomes
                    ' Me.Height minus the button height.
                    If FSP_SET_FULLSCREEN_BUTTON_TOP < Me.Top Then
                        FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Top
                    ElseIf FSP_SET_FULLSCREEN_BUTTON_TOP + FSP_SET_FULLSCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                        FSP_SET_FULLSCREEN_BUTTON_TOP = Me.Height - FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                    End If
                    If FSP_SET_FULLSCREEN_BUTTON_LEFT < Me.Left Then
                        FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Left
                    ElseIf FSP_SET_FULLSCREEN_BUTTON_LEFT + FSP_SET_FULLSCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                        FSP_SET_FULLSCREEN_BUTTON_LEFT = Me.Width - FSP_SET_FULLSCREEN_BUTTON_WIDTH
                    End If
                    ComButton.Top = FSP_SET_FULLSCREEN_BUTTON_TOP
                    ComButton.Left = FSP_SET_FULLSCREEN_BUTTON_LEFT
                    ComButton.Opacity = FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100
                    ComButton.MinMax.Visible = False
                    ComButton.Close.Visible = False
                    ComButton.Home.Visible = False
                    ComButton.Update.Visible = False
                    ComButton.Keyboard.Visible = False
                    ComButton.TransparencyKey = System.Drawing.Color.Red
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
                    ' Clamps the windowed button position the same way, before ComButton is sized
                    ' and positioned from it.
                    If FSP_SET_SCREEN_BUTTON_TOP < Me.Top Then
                        FSP_SET_SCREEN_BUTTON_TOP = Me.Top
                    ElseIf FSP_SET_SCREEN_BUTTON_TOP + FSP_SET_SCREEN_BUTTON_HEIGHT > Me.Top + Me.Height Then
                        FSP_SET_SCREEN_BUTTON_TOP = Me.Height - FSP_SET_SCREEN_BUTTON_HEIGHT
                    End If
                    If FSP_SET_SCREEN_BUTTON_LEFT < Me.Left Then
                        FSP_SET_SCREEN_BUTTON_LEFT = Me.Left
                    ElseIf FSP_SET_SCREEN_BUTTON_LEFT + FSP_SET_SCREEN_BUTTON_WIDTH > Me.Left + Me.Width Then
                        FSP_SET_SCREEN_BUTTON_LEFT = Me.Width - FSP_SET_SCREEN_BUTTON_WIDTH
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
                    ComButton.TransparencyKey = System.Drawing.Color.Red
                    ComButton.Owner = Me

                End If
                Me.Invalidate()
            Catch exp As Exception
            End Try


        End Sub


        Public WithEvents API As API

        Private Shared _instance As Full_Screen_Programm
        Public Shared ReadOnly Property GetInstance() As Full_Screen_Programm
            Get
                Return _instance
            End Get
        End Property


        Public WithEvents mPanel As Panel

        ''' <summary>
        ''' True whenever a Process object is assigned, whether or not it was started or is still
        ''' responding. procDE_Disposed is what resets it.
        ''' </summary>
        Public ReadOnly Property FspIsRunning() As Boolean
            Get
                Return (Not procDE Is Nothing)
            End Get
        End Property

        Public WithEvents procDE As Process


        ''' <summary>
        ''' Turns split hotkey parts into an integer array of the same length. A part that fails
        ''' CInt stays 0 rather than raising, for example {"17", "x"} gives {17, 0}. The untyped
        ''' parameter makes UBound and indexing late-bound.
        ''' </summary>
        Private Function LoadHotKey(ByVal KeyScanStr) As Object
            Dim Hotkey(UBound(KeyScanStr)) As Integer
            Dim i As Short
            For i = 0 To UBound(KeyScanStr)
                Try
                    Hotkey(i) = CInt(KeyScanStr(i))
                Catch ex As Exception
                End Try
            Next i
            Return Hotkey
        End Function


    End Class
End Namespace
