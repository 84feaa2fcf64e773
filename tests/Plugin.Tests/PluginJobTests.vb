Imports System.Diagnostics
Imports System.IO
Imports centrafuse.Plugins
Imports Plugin.CF_Full_Screen_Programm
Imports Plugin.CF_Full_Screen_Programm.FullScreenProgramm

''' <summary>
''' Each test runs one plug-in job and checks what it does to the form, the button bar and the
''' host's commands and dialogs.
''' </summary>
Public Class PluginJobTests
    Inherits PluginTest

    <Fact>
    Public Sub InitReadsSetingFromThePluginsFolder()
        ' Values come as text: a show time of 3 seconds is kept as 3000 ms, an empty hotkey is
        ' disabled, and the keyboard button width reaches the KeyBoardForm that loadSettings
        ' creates.
        Dim fsp As Full_Screen_Programm = Init("SCREEN/BUTTONSSHOWTIME", "3", "BUTTON/KEYBOARD", "true", "BUTTON/REFRESHAPPWINDOW", "no",
                                               "HOTKEY/SHOW", "17+65", "HOTKEY/HIDE", "", "KEYBOARD/BUTTONSWIDTH", "40")

        Assert.Equal("FSProgramm2", fsp.CF_pluginName)
        Assert.Equal("Navigator", fsp.CF_pluginDisplayName)
        Assert.Equal(3000, fsp.FSP_SET_SCREEN_BUTTON_SHOW_TIME)
        Assert.Equal(0, fsp.FSP_KEYBOARD_BUTTON_PRESENT)
        Assert.NotEqual(0, fsp.FSP_REFRESHAPP_BUTTON_PRESENT)
        Assert.True(HotKeyShow.Enable)
        Assert.Equal({17, 65}, HotKeyShow.Key)
        Assert.False(HotKeyHide.Enable)
        Assert.NotNull(ComButton.CloseImage)
        Assert.Equal(40, KeyBoardForm.ButtonWidth)
    End Sub

    <Fact>
    Public Sub ShowWithAMissingProgramSaysPathNotFoundAndHides()
        ' The missing program is reported in an OK-only dialog and the plug-in hides, though it
        ' has already taken the windowed size of 600 by 400.
        Dim fsp As Full_Screen_Programm = Init("DEPATH", "C:\Apps\missing.exe", "SCREEN/WIDTH", "600", "SCREEN/HEIGHT", "400")

        fsp.CF_pluginShow()

        Assert.Equal({"CF_DIALOG_OKONLY Path not found"}, Dialogs)
        Assert.False(fsp.Visible)
        Assert.Equal(New Size(600, 400), fsp.Size)
    End Sub

    <Fact>
    Public Sub ScreenSwitchesBetweenWindowedAndFullScreen()
        Dim fsp As Full_Screen_Programm = Init("SCREEN/X", "10", "SCREEN/Y", "20", "SCREEN/WIDTH", "600", "SCREEN/HEIGHT", "400", "SCREEN/BUTTONSTOP", "900",
                                               "FULLSCREEN/X", "0", "FULLSCREEN/Y", "0", "FULLSCREEN/WIDTH", "800", "FULLSCREEN/HEIGHT", "480", "FULLSCREEN/BUTTONSWIDTH", "60")

        ' Full screen takes the FULLSCREEN bounds, and the collapsed bar takes that mode's button
        ' width, 60.
        fsp.Screen()
        Assert.True(fsp.isFullscreen)
        Assert.Equal(New Rectangle(0, 0, 800, 480), fsp.Bounds)
        Assert.Equal(60, ComButton.Width)

        fsp.Screen()
        Assert.False(fsp.isFullscreen)
        Assert.Equal(New Rectangle(10, 20, 600, 400), fsp.Bounds)
        ' Back in windowed mode, the stored top of 900 lies below the window. It is pulled in to
        ' the height less the bar's 50, which is 350, and the bar moves there.
        Assert.Equal(400 - 50, fsp.FSP_SET_SCREEN_BUTTON_TOP)
        Assert.Equal(400 - 50, ComButton.Top)
    End Sub

    <Fact>
    Public Sub ButtonBarExpandsByModeAndCollapsesOnTheTimer()
        Dim fsp As Full_Screen_Programm = Init("SCREEN/WIDTH", "800", "SCREEN/BUTTONSLEFT", "760", "SCREEN/BUTTONSTOP", "70", "SCREEN/BUTTONSSHOWTIME", "4",
                                               "SCREEN/BUTTONSWIDTH", "40", "SCREEN/BUTTONSHEIGHT", "40", "BUTTON/REFRESHAPPWINDOW", "FALSE",
                                               "FULLSCREEN/WIDTH", "800", "FULLSCREEN/BUTTONSLEFT", "200", "FULLSCREEN/BUTTONSWIDTH", "60")
        fsp.SetFullScreen(False)

        ' Windowed: Keyboard, MinMax and Close at the windowed size, centred on 760 and kept
        ' inside 800.
        Raise(ComButton, "OnClick")
        ' The expanded bar is centred on its stored left: 760-120/2 = 700 would end at 820, past
        ' 800, so it moves to 680. Close is the third 40-wide button, at 80.
        Assert.Equal(3 * 40, ComButton.Width)
        Assert.Equal(800 - 120, ComButton.Left)
        Assert.Equal(New Rectangle(80, 0, 40, 40), ComButton.Close.Bounds)
        Assert.True(ComButton.Keyboard.Visible)
        Assert.False(ComButton.Update.Visible)
        Assert.False(ComButton.Home.Visible)
        ' The show time of 4 seconds becomes 4000 ms, and the timer's tick collapses the bar back
        ' to its stored place.
        Assert.Equal(4000, ComButton.Timer.Interval)

        Raise(ComButton.Timer, "OnTick")
        Assert.Equal(New Rectangle(760, 70, 40, 40), ComButton.Bounds)
        Assert.False(ComButton.Close.Visible)

        ' Full screen: Keyboard, MinMax, Close and Home, centred on 200.
        fsp.Screen()
        Raise(ComButton, "OnClick")
        ' Full screen adds Home: four 60-wide buttons make 240, and centring them on 200 gives 80,
        ' which fits.
        Assert.Equal(4 * 60, ComButton.Width)
        Assert.Equal(200 - 120, ComButton.Left)
        Assert.True(ComButton.Home.Visible)
    End Sub

    ''' <summary>
    ''' A copy of sleep, named as DEPATH's program, stands for the running program. A missing
    ''' DEPATH shows the dialog; answered other than OK, the plug-in stays shown.
    ''' </summary>
    Private Function ShowWithProgram() As Process
        ' fspnav is what GetFilenameNoExt makes of the DEPATH below, C:\Apps\fspnav.exe.
        Dim program As String = Path.Combine(Path.GetTempPath(), "fspnav")
        ' The copy is made once and reused by later tests.
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        ' Sleeping 60 seconds keeps the process running through the test.
        Dim running As Process = Process.Start(program, "60")
        DialogAnswer = DialogResult.Cancel
        Init("DEPATH", "C:\Apps\fspnav.exe").CF_pluginShow()
        Assert.True(Plugin.Visible)
        ' Clearing the list leaves only the commands that the tested action sends.
        Commands.Clear()
        Return running
    End Function

    <Fact>
    Public Sub CloseEndsTheProgramAndGoesHome()
        Dim running As Process = ShowWithProgram()

        ' Close ends the program within 5 seconds, hides the plug-in and the bar, and sends the
        ' host home.
        Raise(ComButton.Close, "OnClick")

        Assert.True(running.WaitForExit(5000))
        Assert.False(Plugin.Visible)
        Assert.False(ComButton.Visible)
        Assert.Equal({CF_Actions.CF_ACTION_GOHOME}, Commands.ToArray())
    End Sub

    <Fact>
    Public Sub HomeKeepsTheProgramRunningUntilThePluginCloses()
        Dim running As Process = ShowWithProgram()

        ' Home hides the plug-in and goes home but leaves the program running; CF_pluginClose then
        ' ends it.
        Raise(ComButton.Home, "OnClick")
        Assert.False(Plugin.Visible)
        Assert.Equal({CF_Actions.CF_ACTION_GOHOME}, Commands.ToArray())
        Assert.False(running.HasExited)

        Plugin.CF_pluginClose()
        Assert.True(running.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub LongPressBeepsAndHandsTheGrabPointToTheMouseHook()
        Dim fsp As Full_Screen_Programm = Init("SCREEN/X", "0", "SCREEN/Y", "0", "SCREEN/BUTTONSLEFT", "100", "SCREEN/BUTTONSTOP", "100")
        fsp.SetFullScreen(False)
        ' The cursor is 10 across and 20 down inside the bar at 100,100, and that offset becomes
        ' the grab point once the press is long enough.
        Cursor.Position = New Point(110, 120)

        ' 149 ticks are not yet a long press, so no beep is sent.
        For tick As Integer = 1 To 149
            Raise(ComButton.Timer1, "OnTick")
        Next
        Assert.Empty(Commands)
        ' The 150th tick ends in installing the mouse hook, which is Win32.
        Assert.ThrowsAny(Of Exception)(Sub() Raise(ComButton.Timer1, "OnTick"))

        ' Before the hook install fails, the 150th tick has beeped, shown the move image and
        ' stored the grab point.
        Assert.Equal({CF_Actions.CF_ACTION_BEEP}, Commands.ToArray())
        Assert.Same(ComButton.MoveImage, ComButton.BackgroundImage)
        Assert.Equal(New Point(10, 20), New Point(DownMouseX, DownMouseY))

        ' The click that ends the press leaves the bar collapsed.
        Raise(ComButton, "OnClick")
        ' With no SCREEN/BUTTONSWIDTH set, the collapsed bar has the default width of 50.
        Assert.Equal(50, ComButton.Width)
    End Sub

    <Fact>
    Public Sub KeyboardButtonSwitchesToTheFullScreenLayoutAndBack()
        Dim fsp As Full_Screen_Programm = Init("SCREEN/WIDTH", "600", "FULLSCREEN/WIDTH", "800")
        fsp.SetFullScreen(False)

        ' The keyboard button switches to the full-screen width of 800, and a second press returns
        ' to the windowed 600.
        Raise(ComButton.Keyboard, "OnClick")
        Assert.True(fsp.isKeyboard)
        Assert.Equal(800, fsp.Width)

        Raise(ComButton.Keyboard, "OnClick")
        Assert.False(fsp.isKeyboard)
        Assert.Equal(600, fsp.Width)
    End Sub

End Class
