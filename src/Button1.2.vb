' A floating form sits over the full-screen program as one small button and, when clicked, expands
' into a strip of child controls: Keyboard, Update, MinMax, Close, and Home in full-screen or
' keyboard mode. The click handler sizes, lays out and centres the strip from settings read
' through Full_Screen_Programm.GetInstance, and Timer collapses it again after the configured show
' time. A held mouse press is counted by Timer1; a long enough hold enters move mode, passes drag
' offsets to Hook and installs its low-level mouse hook. The public images must be assigned before
' Load, which copies them onto the children.
Imports CF_Full_Screen_Programm

Public Class Button1
    ''' <summary>
    ''' Button1_Load copies these onto the child controls. MinMax_Min or MinMax_Max is put back on
    ''' MinMax at each expansion depending on mode, and MoveImage becomes the form background in
    ''' move mode.
    ''' </summary>
    Public UpdateImage, HomeImage, MinMax_Max, MinMax_Min, CloseImage, MoveImage, KeyboardImage As Image
    ''' <summary>
    ''' Set when a long press enters move mode; the next Click only clears it, so the release that
    ''' ends a drag does not expand the strip.
    ''' </summary>
    Private MoveButton As Boolean
    ''' <summary>
    ''' Number of Timer1 ticks since the last MouseDown; reaching 150 switches to move mode.
    ''' </summary>
    Private TimeUp As Integer



    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If MoveButton Then
            MoveButton = False
            Exit Sub
        End If


        ' i is the running x offset of the next child, starting at 0; after layout it equals the
        ' total strip width.
        Dim i As Integer
        ' White is the form's BackColor (set in Load), so keying it out leaves only the child
        ' controls visible while expanded; Timer_Tick switches the key back to Red.
        Me.TransparencyKey = Color.White

        ' Full-screen and keyboard modes share the FULLSCREEN sizes and also show Home.
        If (FullScreenProgramm.Full_Screen_Programm.GetInstance.isFullscreen Or FullScreenProgramm.Full_Screen_Programm.GetInstance.isKeyboard) Then

            Dim LeftD As Integer
            ' The base covers MinMax, Close and Home, and each optional control whose PRESENT
            ' setting is 0 adds one button width; for example, width 40 with both optional
            ' controls present gives 5 × 40 = 200.
            LeftD = 3 * FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then LeftD = LeftD + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then _
                LeftD = LeftD + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Me.Width = LeftD
            Me.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT


            ' Children are placed left to right as Keyboard, Update, MinMax, Close, Home, each
            ' advancing i by one button width, so an absent optional control leaves no gap.
            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then
                Keyboard.Visible = True
                Keyboard.Left = i
                Keyboard.Top = 0
                Keyboard.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                Keyboard.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
                Keyboard.Parent = Me
                Keyboard.BackColor = Color.Transparent

                i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            End If

            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then
                Update.Visible = True
                Update.Left = i
                Update.Top = 0
                Update.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                Update.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
                Update.Parent = Me
                Update.BackColor = Color.Transparent
                i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            End If

            MinMax.Left = i
            MinMax.Top = 0
            MinMax.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            MinMax.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            ' In this mode MinMax shows the Min image; the normal-mode branch shows Max.
            MinMax.Image = MinMax_Min
            MinMax.Parent = Me
            MinMax.BackColor = Color.Transparent
            i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            Close.Left = i
            Close.Top = 0
            Close.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            Close.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Close.Parent = Me
            Close.BackColor = Color.Transparent
            i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            Home.Visible = True
            Home.Left = i
            Home.Top = 0
            Home.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            Home.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Home.Parent = Me
            Home.BackColor = Color.Transparent
            i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH


            ' Centre the strip on the collapsed button's left setting, then clamp it to the
            ' program window's width. For example, left 1000 and i 200 give 900; with a window
            ' width of 1024, 900 + 200 overflows, so Lf becomes 824. A negative result is pinned
            ' to 0.
            Dim Lf As Integer = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_LEFT
            Lf = Lf - CInt(i / 2)
            If Lf + Me.Width > FullScreenProgramm.Full_Screen_Programm.GetInstance.Width Then
                Lf = FullScreenProgramm.Full_Screen_Programm.GetInstance.Width - i
            ElseIf Lf < 0 Then
                Lf = 0
            End If

            Me.Top = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_TOP
            Me.Left = Lf
            Me.Refresh()

            ' The show time becomes the collapse delay. The opacity setting is a percentage,
            ' divided by 100 to give the 0–1 value that Opacity takes.
            Timer.Interval = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_SHOW_TIME
            Me.Opacity = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_SHOW_OPACITY / 100

        Else

            Dim LeftD As Integer
            ' Normal mode has no Home, so the base is two buttons (MinMax and Close) plus the
            ' optional ones, all using the SCREEN sizes.
            LeftD = 2 * FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then LeftD = LeftD + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then _
                LeftD = LeftD + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            Me.Width = LeftD
            Me.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT


            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then
                Keyboard.Visible = True
                Keyboard.Left = i
                Keyboard.Top = 0
                Keyboard.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
                Keyboard.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
                Keyboard.Parent = Me
                Keyboard.BackColor = Color.Transparent
                i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            End If

            If FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then
                Update.Visible = True
                Update.Left = i
                Update.Top = 0
                Update.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
                Update.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
                Update.Parent = Me
                Update.BackColor = Color.Transparent
                i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            End If

            MinMax.Left = i
            MinMax.Top = 0
            MinMax.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
            MinMax.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            MinMax.Image = MinMax_Max
            MinMax.Parent = Me
            MinMax.BackColor = Color.Transparent
            i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            Close.Left = i
            Close.Top = 0
            Close.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
            Close.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            Close.Parent = Me
            Close.BackColor = Color.Transparent
            i = i + FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            ' Home is hidden in this mode even if an earlier full-screen expansion showed it.
            Home.Visible = False
            Dim Lf As Integer = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_LEFT
            ' Int truncates, while the full-screen branch uses CInt, which rounds halves to even;
            ' for an odd total such as 47, this gives 23 where CInt gives 24.
            Lf = Lf - Int(i / 2)
            If Lf + Me.Width > FullScreenProgramm.Full_Screen_Programm.GetInstance.Width Then
                Lf = FullScreenProgramm.Full_Screen_Programm.GetInstance.Width - i
            ElseIf Lf < 0 Then
                Lf = 0
            End If

            Me.Top = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_TOP
            Me.Left = Lf

            Timer.Interval = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_SHOW_TIME
            Me.Opacity = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_SHOW_OPACITY / 100

        End If


        ' Arming Timer here starts the automatic collapse; MinMax and Close are made visible in
        ' both modes.
        Timer.Enabled = True
        MinMax.Visible = True
        Close.Visible = True

    End Sub

    Private Sub MinMax_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinMax.Click
        ' Stopping Timer before the mode switch means the strip does not collapse on its own until
        ' Button1 is clicked again and re-arms it.
        Timer.Enabled = False
        FullScreenProgramm.Full_Screen_Programm.GetInstance.Screen()


    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' The collapse is one-shot, so the timer stops first. Every child is hidden, and the key
        ' changes to Red so the white background shows again as the single button.
        Timer.Enabled = False
        MinMax.Visible = False
        Close.Visible = False
        Home.Visible = False
        Update.Visible = False
        Keyboard.Visible = False
        Me.TransparencyKey = Color.Red


        ' The collapsed size, position and resting opacity use the same mode test as the
        ' expansion, so a mode change in between selects the other group of settings.
        If (FullScreenProgramm.Full_Screen_Programm.GetInstance.isFullscreen Or FullScreenProgramm.Full_Screen_Programm.GetInstance.isKeyboard) Then

            Me.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Me.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT

            Me.Refresh()

            Me.Top = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_TOP
            Me.Left = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_LEFT
            Me.Opacity = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100

        Else

            Me.Width = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            Me.Height = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT

            Me.Refresh()

            Me.Top = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_TOP
            Me.Left = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_LEFT
            Me.Opacity = FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_OPACITY / 100
        End If

        Me.Refresh()
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Close.Click
        ' Close, Home and Update leave Timer running, so the strip still collapses after its show
        ' time.
        FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_SHUTDOWN()

    End Sub


    Private Sub Home_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Home.Click
        FullScreenProgramm.Full_Screen_Programm.GetInstance.FSP_Hide()




    End Sub

    Private Sub Button1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Every press restarts the hold count. MouseUp stops Timer1, so a release before 150 ticks
        ' is handled as an ordinary click.
        TimeUp = 0
        Timer1.Enabled = True

    End Sub

    Private Sub Button1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Timer1.Enabled = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Hold time is counted in ticks, so the 150 threshold scales with Timer1's interval.
        TimeUp = TimeUp + 1

        Dim CursorPos As System.Drawing.Point = System.Windows.Forms.Cursor.Position
        ' If the cursor leaves the form's screen rectangle during the hold, the long press is
        ' cancelled: an event is sent through Hook.mouse_event at the cursor position and counting
        ' stops.
        If CursorPos.X < Me.Left Or CursorPos.X > (Me.Left + Me.Width) Or CursorPos.Y < Me.Top Or CursorPos.Y > (Me.Top + Me.Height) Then
            Hook.mouse_event(&H8004, CursorPos.X, CursorPos.Y, 0, 0)

            Timer1.Enabled = False
            Exit Sub
        End If

        If TimeUp < 150 Then Exit Sub
        Timer1.Enabled = False

        ' Entering move mode: the beep and the fully opaque MoveImage background signal the
        ' change, and MoveButton makes the following Click do nothing.
        FullScreenProgramm.Full_Screen_Programm.GetInstance.Beep()

        Me.BackgroundImage = MoveImage
        Me.Opacity = 1
        MoveButton = True
        ' Before its mouse hook is installed, Hook receives the grab point relative to the form's
        ' top-left corner and the form's current size.
        Hook.DownMouseX = CursorPos.X - Me.Left
        Hook.DownMouseY = CursorPos.Y - Me.Top
        Hook.ButtonWidth = Me.Width
        Hook.ButtonHeight = Me.Height

        Hook.InstallHookMouse(Hook.HookTypes.MouseLL)

        ' The event is sent only while Hook.MOUSEEVENT_LEFTUP_BOOLEAN is False, and both Hook
        ' flags are set before sending; the cursor position is read again just before the call.
        If Not Hook.MOUSEEVENT_LEFTUP_BOOLEAN Then
            Hook.MOUSEEVENT_LEFTUP_BOOLEAN = True
            Hook.MOUSEEVENT_LEFTUP_IGNORE = True
            CursorPos = System.Windows.Forms.Cursor.Position
            Hook.mouse_event(&H8004, CursorPos.X, CursorPos.Y, 0, 0)
        End If

    End Sub

    Private Sub Update_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Update.Click
        FullScreenProgramm.Full_Screen_Programm.GetInstance.UpdateWindow()

    End Sub

    Private Sub Button1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Start collapsed, with the collapse timer off and every child hidden until the first
        ' click lays them out. Any public image left unset before this runs leaves its child
        ' without an image.
        Me.Timer.Enabled = False
        Me.MinMax.Visible = False
        Me.Close.Visible = False
        Me.Home.Visible = False
        Me.Update.Visible = False
        Me.Keyboard.Visible = False
        Me.BackColor = Color.White
        Me.Update.Image = UpdateImage
        Me.Home.Image = HomeImage
        Me.MinMax.Image = MinMax_Max
        Me.Close.Image = CloseImage
        Me.Keyboard.Image = KeyboardImage


    End Sub

    Private Sub Keyboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Keyboard.Click
        Timer.Enabled = False
        ' Toggles the on-screen keyboard according to the current isKeyboard state; as with
        ' MinMax, the collapse timer is stopped first.
        If Not FullScreenProgramm.Full_Screen_Programm.GetInstance.isKeyboard Then

            FullScreenProgramm.Full_Screen_Programm.GetInstance.ScreenKeyboardShow()
        Else
            FullScreenProgramm.Full_Screen_Programm.GetInstance.ScreenKeyboardHide()
        End If
    End Sub
End Class
