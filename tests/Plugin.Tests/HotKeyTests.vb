Imports System.IO
Imports centrafuse.Plugins
Imports Plugin.CF_Full_Screen_Programm
Imports Plugin.CF_Full_Screen_Programm.FullScreenProgramm

''' <summary>
''' Each test calls the hook module's KeyEvent and MouseEvent directly, so the hotkey and bar-moving
''' logic runs without any Win32 hook installed.
''' </summary>
Public Class HotKeyTests
    Inherits PluginTest

    <Fact>
    Public Sub SetupShowsHotkeysAndSavesARecordedOneOnYesOnly()
        ' Show is 17+65, so page 1 lists it by key name as ControlKey+A on BUTTON1.
        Dim fsp As Full_Screen_Programm = Init("HOTKEY/SHOW", "17+65", "HOTKEY/HIDE", "17+113")
        Dim shown As New List(Of String)
        ' Only key-downs are recorded, so Ctrl and B give HotKeyCom 17+66 and the label
        ' ControlKey+B; the key-ups only leave KeysDown.
        Dim Record As Action = Sub()
                                   FrmHotKey.DefInstance.BtnRec.PerformClick()
                                   KeyEvent(17, True)
                                   KeyEvent(66, True)
                                   KeyEvent(66, False)
                                   KeyEvent(17, False)
                                   FrmHotKey.DefInstance.BtnOk.PerformClick()
                               End Sub
        ' Forward twice stops at 2/2 and back twice stops at 1/2, so the page counter holds at
        ' both ends.
        WhileModal(Sub() shown.Add(SetupControl("PAGE").Text & " " & SetupControl("BUTTON1").Text),
                   Sub() Press("FORWARD"),
                   Sub() Press("FORWARD"),
                   Sub() shown.Add(SetupControl("PAGE").Text & " " & SetupControl("LABEL1").Text),
                   Sub() Press("BACK"),
                   Sub() Press("BACK"),
                   Sub() shown.Add(SetupControl("PAGE").Text),
                   Sub() Press("BUTTON2"),
                   Record,
                   Sub() shown.Add(SetupControl("BUTTON2").Text),
                   Sub() Press("OK"))

        ' With the Save question accepted, the recording on BUTTON2 goes into the Hide slot, both
        ' in the file and in HotKeyHide.
        Assert.Equal(DialogResult.OK, fsp.CF_pluginShowSetup())
        Assert.Equal({"PAGE 1/2 ControlKey+A", "PAGE 2/2 Fit Window", "PAGE 1/2", "ControlKey+B"}, shown)
        Assert.Contains("<HIDE>17+66</HIDE>", File.ReadAllText(SetingPath))
        Assert.Equal({17, 66}, HotKeyHide.Key)
        ' Ok in FrmHotKey clears SetingHotKey, so the global hotkeys work again once setup is
        ' done.
        Assert.False(SetingHotKey)

        Dim saved As String = File.ReadAllText(SetingPath)
        ' Answered No, the recording on BUTTON1 is dropped: the file and Show's 17+65 stay as they
        ' were, and Cancel then closes the setup.
        DialogAnswer = DialogResult.No
        WhileModal(Sub() Press("BUTTON1"),
                   Record,
                   Sub() Press("OK"),
                   Sub() Press("CANCEL"))

        Assert.Equal(DialogResult.Cancel, fsp.CF_pluginShowSetup())
        Assert.Equal({"YESNO Save", "YESNO Save"}, Dialogs)
        Assert.Equal(saved, File.ReadAllText(SetingPath))
        Assert.Equal({17, 65}, HotKeyShow.Key)
    End Sub

    <Fact>
    Public Sub HotKeyFormRecordsBetweenRecAndStopAndHandsTheKeysOn()
        Init()
        Dim form As FrmHotKey = FrmHotKey.DefInstance
        form.Show()
        Assert.True(SetingHotKey)

        form.BtnRec.PerformClick()
        Assert.True(RecHotKey)
        KeyEvent(162, True)
        KeyEvent(162, True)
        KeyEvent(65, True)
        form.BtnRec.PerformClick()
        KeyEvent(66, True)
        Assert.Equal("Rec", form.BtnRec.Text)
        Assert.Equal("17+65", HotKeyCom)

        ' HotKeyComStr gets the label's key names, not the codes, and both flags are cleared.
        form.BtnOk.PerformClick()
        Assert.True(SetHotKey)
        Assert.Equal("ControlKey+A", HotKeyComStr)
        Assert.False(SetingHotKey)
        Assert.False(RecHotKey)
    End Sub

    <Fact>
    Public Sub HotkeysRunTheirJobWhenAllTheirKeysGoDown()
        ' Hide is plain B but disabled, so B pressed with Ctrl down can only run Show.
        Dim fsp As Full_Screen_Programm = Init("HOTKEY/SCREENFULLSCREEN", "17+65", "HOTKEY/SHOW", "17+66", "HOTKEY/HIDE", "66")
        HotKeyHide.Enable = False

        ' Right Ctrl (163) counts as 17, so Ctrl+A matches the full-screen hotkey. The repeated A
        ' is already in KeysDown and does not switch the screen back.
        KeyEvent(163, True)
        KeyEvent(65, True)
        KeyEvent(65, True)
        Assert.True(fsp.isFullscreen)
        KeyEvent(65, False)
        KeyEvent(66, True)
        Assert.Equal({CF_Actions.CF_ACTION_SHOWPLUGIN}, Commands.ToArray())

        ' While FrmHotKey is open the hotkeys rest.
        KeyEvent(66, False)
        ' With SetingHotKey set, B's key-down takes the setup branch and never reaches KeysDown,
        ' so Show does not run.
        SetingHotKey = True
        KeyEvent(66, True)
        SetingHotKey = False
        KeyEvent(66, False)
        KeyEvent(163, False)
        Assert.Equal({CF_Actions.CF_ACTION_SHOWPLUGIN}, Commands.ToArray())
    End Sub

    <Fact>
    Public Sub AFieldThatDoesNotParseStopsTheSettingsThere()
        Dim fsp As Full_Screen_Programm = Init("HOTKEY/SHOW", "17+x")
        ' A part that does not parse reads as 0.
        Assert.Equal({17, 0}, HotKeyShow.Key)

        Dim errors As New StringWriter
        Dim standardError As TextWriter = Console.Error
        ' CFTools.writeError writes to Console.Error, so redirecting it captures the format error;
        ' the old writer is put back before the asserts.
        Console.SetError(errors)
        WriteSeting("TIMEBEFOREWINDOWSEARCH", "7", "SCREEN/BUTTONSLEFT", "left", "SCREEN/BUTTONSWIDTH", "99")
        fsp.loadSettings()
        Console.SetError(standardError)

        ' The field before the bad one keeps its new value 7, while BUTTONSWIDTH after it keeps
        ' its default 50.
        Assert.Equal(7, fsp.FSP_THREAD_SLEEP)
        Assert.Equal(50, fsp.FSP_SET_SCREEN_BUTTON_WIDTH)
        Assert.Contains("format", errors.ToString)
    End Sub

    <Fact>
    Public Sub MovingTheBarKeepsItsPlaceInsideThePlugin()
        ' In a 0,0 by 800x400 window, with a 50x50 bar grabbed at 10,20, the bar can go at most
        ' 750 across and 350 down.
        Dim fsp As Full_Screen_Programm = Init("SCREEN/X", "0", "SCREEN/Y", "0", "SCREEN/WIDTH", "800", "SCREEN/HEIGHT", "400")
        fsp.SetFullScreen(False)
        DownMouseX = 10
        DownMouseY = 20
        ButtonWidth = 50
        ButtonHeight = 50
        ' With this flag set, the first release below only clears it, and the bar keeps following
        ' the cursor.
        MOUSEEVENT_LEFTUP_IGNORE = True

        MouseEvent(&H200, 300, 200)
        MouseEvent(&H202, 300, 200)
        ' 300-10 and 200-20 both lie inside the window, so the bar sits at 290,180.
        Assert.Equal(New Point(290, 180), ComButton.Location)
        MouseEvent(&H200, 900, 100)
        MouseEvent(&H202, 900, 100)

        ' 900-10 is clamped to 800-50 = 750. The real release ends the move and keeps 750,80 as
        ' the windowed button position.
        Assert.Equal(New Point(750, 80), ComButton.Location)
        Assert.Equal(750, fsp.FSP_SET_SCREEN_BUTTON_LEFT)
        Assert.Equal(80, fsp.FSP_SET_SCREEN_BUTTON_TOP)
    End Sub

End Class
