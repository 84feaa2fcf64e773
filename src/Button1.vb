' Implements a small floating form that acts as a collapsible control button for the host returned
' by Full_Screen_Programm.GetInstance. A click expands it into a row of child buttons (keyboard,
' refresh, min/max, close and, in full-screen or keyboard mode, home), sized and placed from the
' host's FSP_ settings; Timer later collapses it back to one button. Holding the mouse down is
' polled by Timer1, and after enough ticks inside the form it switches to a move mode handled
' through Hook. The child buttons pass their clicks on to methods of the host instance.
Imports Plugin.CF_Full_Screen_Programm
Imports Plugin.CF_Full_Screen_Programm.FullScreenProgramm

Public Class Button1
    ''' <summary>
    ''' Images for the child buttons and the move state, set by the owner; Load copies them onto the
    ''' buttons, so they must be assigned before the form loads.
    ''' </summary>
    Public UpdateImage, HomeImage, MinMax_Max, MinMax_Min, CloseImage, MoveImage, KeyboardImage As Image
    ''' <summary>
    ''' Set when a long press enters move mode, so the Click that ends that press is swallowed
    ''' instead of expanding the bar.
    ''' </summary>
    Dim MoveButton As Boolean
    ''' <summary>
    ''' Counts Timer1 ticks since the last MouseDown.
    ''' </summary>
    Dim TimeUp As Integer
    ''' <summary>
    ''' Expands the collapsed button into the full toolbar, then starts Timer so it collapses again
    ''' after the configured show time.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' The click ending a move is consumed here, and the flag is reset so the next click
        ' expands normally.
        If MoveButton Then
            MoveButton = False
            Exit Sub
        End If

        ' Load sets BackColor to white, so with white as the transparency key the form background
        ' disappears while expanded and only the child buttons show.
        Me.TransparencyKey = Color.White
        ' Full-screen or keyboard mode uses the FULLSCREEN settings and includes Home; otherwise
        ' the SCREEN settings are used and Home is hidden.
        If Full_Screen_Programm.GetInstance.isFullscreen Or Full_Screen_Programm.GetInstance.isKeyboard Then
            Dim btnwidth As Integer
            ' Base of three buttons (MinMax, Close, Home); a PRESENT flag equal to 0 means that
            ' optional button is shown and adds one width, e.g. width 50 with both present gives
            ' 250.
            btnwidth = 3 * Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            If Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then btnwidth += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            If Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then btnwidth += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Me.Width = btnwidth
            Me.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT

            ' btnleft starts at 0 and advances one button width per placed button, in the order
            ' Keyboard, Update, MinMax, Close, Home, so it ends equal to Me.Width.
            Dim btnleft As Integer
            If Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then
                Keyboard.Visible = True
                Keyboard.Left = btnleft
                Keyboard.Top = 0
                Keyboard.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                Keyboard.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
                Keyboard.Parent = Me
                Keyboard.BackColor = Color.Transparent
                btnleft += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            End If

            If Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then
                Update.Visible = True
                Update.Left = btnleft
                Update.Top = 0
                Update.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
                Update.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
                Update.Parent = Me
                Update.BackColor = Color.Transparent
                btnleft += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            End If

            MinMax.Left = btnleft

            MinMax.Top = 0
            MinMax.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            MinMax.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            ' Full-screen mode shows the Min image on MinMax; the other branch shows Max.
            MinMax.Image = MinMax_Min
            MinMax.Parent = Me
            MinMax.BackColor = Color.Transparent
            btnleft += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            Close.Left = btnleft
            Close.Top = 0
            Close.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            Close.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Close.Parent = Me
            Close.BackColor = Color.Transparent
            btnleft += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            Home.Visible = True
            Home.Left = btnleft
            Home.Top = 0
            Home.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            Home.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Home.Parent = Me
            Home.BackColor = Color.Transparent
            btnleft += Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH

            ' Centres the bar on the configured left position: left 400 with btnleft 250 gives
            ' 275; if the host is 500 wide, 275 + 250 > 500, so the bar is right-aligned at 250; a
            ' negative result is clamped to 0.
            Dim down As Integer = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_LEFT
            down -= CInt(btnleft / 2)
            If down + Me.Width > Full_Screen_Programm.GetInstance.Width Then
                down = Full_Screen_Programm.GetInstance.Width - btnleft
            ElseIf down < 0 Then
                down = 0
            End If

            Me.Top = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_TOP
            Me.Left = down
            Me.Refresh()
            ' When Timer fires, Timer_Tick collapses the bar again.
            Timer.Interval = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_SHOW_TIME
            ' The setting is a percentage; VB's / is floating-point division, so 80 becomes 0.8
            ' rather than 0.
            Me.Opacity = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_SHOW_OPACITY / 100
        Else

            Dim btnwidth As Integer
            ' Base of two buttons here because Home is not shown in this mode.
            btnwidth = 2 * Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            If Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then btnwidth += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            If Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then btnwidth += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            Me.Width = btnwidth
            Me.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT

            Dim btnleft As Integer
            If Full_Screen_Programm.GetInstance.FSP_KEYBOARD_BUTTON_PRESENT = 0 Then
                Keyboard.Visible = True
                Keyboard.Left = btnleft
                Keyboard.Top = 0
                Keyboard.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
                Keyboard.Width = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
                Keyboard.Parent = Me
                Keyboard.BackColor = Color.Transparent
                btnleft += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            End If

            If Full_Screen_Programm.GetInstance.FSP_REFRESHAPP_BUTTON_PRESENT = 0 Then
                Update.Visible = True
                Update.Left = btnleft
                Update.Top = 0
                Update.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
                Update.Width = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
                Update.Parent = Me
                Update.BackColor = Color.Transparent
                btnleft += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            End If

            MinMax.Left = btnleft

            MinMax.Top = 0
            MinMax.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
            MinMax.Width = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            MinMax.Image = MinMax_Max
            MinMax.Parent = Me
            MinMax.BackColor = Color.Transparent
            btnleft += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            Close.Left = btnleft
            Close.Top = 0
            Close.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
            Close.Width = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            Close.Parent = Me
            Close.BackColor = Color.Transparent
            btnleft += Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH

            Home.Visible = False

            Dim down As Integer = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_LEFT
            ' Int rounds down while the full-screen branch uses CInt, which rounds halves to even,
            ' so an odd btnleft can place the two modes one pixel apart.
            down -= Int(btnleft / 2)
            If down + Me.Width > Full_Screen_Programm.GetInstance.Width Then
                down = Full_Screen_Programm.GetInstance.Width - btnleft
            ElseIf down < 0 Then
                down = 0
            End If

            Me.Top = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_TOP
            Me.Left = down
            Timer.Interval = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_SHOW_TIME
            Me.Opacity = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_SHOW_OPACITY / 100
        End If
        ' MinMax and Close are shown in both modes, unlike the optional buttons.
        Timer.Enabled = True
        MinMax.Visible = True
        Close.Visible = True
    End Sub

    ''' <summary>
    ''' Stops the pending collapse before asking the host to switch modes through Screen.
    ''' </summary>
    Private Sub MinMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinMax.Click
        Timer.Enabled = False
        Full_Screen_Programm.GetInstance.Screen()
    End Sub

    ''' <summary>
    ''' Collapses back to a single button: hides every child, switches the key to red so the white
    ''' background is drawn again, and restores the resting size, position and opacity for the
    ''' current mode.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Timer.Enabled = False
        MinMax.Visible = False
        Close.Visible = False
        Home.Visible = False
        Update.Visible = False
        Keyboard.Visible = False
        Me.TransparencyKey = Color.Red
        If Full_Screen_Programm.GetInstance.isFullscreen Or Full_Screen_Programm.GetInstance.isKeyboard Then
            Me.Width = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_WIDTH
            Me.Height = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_HEIGHT
            Me.Refresh()
            Me.Top = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_TOP
            Me.Left = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_LEFT
            Me.Opacity = Full_Screen_Programm.GetInstance.FSP_SET_FULLSCREEN_BUTTON_OPACITY / 100
        Else
            Me.Width = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_WIDTH
            Me.Height = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_HEIGHT
            Me.Refresh()
            Me.Top = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_TOP
            Me.Left = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_LEFT
            Me.Opacity = Full_Screen_Programm.GetInstance.FSP_SET_SCREEN_BUTTON_OPACITY / 100
        End If
        Me.Refresh()
    End Sub

    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Close.Click
        Full_Screen_Programm.GetInstance.FSP_SHUTDOWN()
    End Sub

    Private Sub Home_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Home.Click
        Full_Screen_Programm.GetInstance.FSP_Hide()
    End Sub

    ''' <summary>
    ''' Starts long-press polling; TimeUp is reset so each press counts from zero.
    ''' </summary>
    Private Sub Button1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        TimeUp = 0
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Releasing before the threshold stops polling, so the following Click expands the bar as
    ''' usual.
    ''' </summary>
    Private Sub Button1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Timer1.Enabled = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        TimeUp += 1
        Dim MouseLoc As Point
        MouseLoc = Cursor.Position
        ' If the cursor leaves the form's bounds the press ends: the cursor position goes to
        ' Hook.mouse_event and polling stops without entering move mode.
        If MouseLoc.X < Me.Left Or MouseLoc.X > Me.Left + Me.Width Or MouseLoc.Y < Me.Top Or MouseLoc.Y > Me.Top + Me.Height Then
            Hook.mouse_event(&H8004, MouseLoc.X, MouseLoc.Y, 0, 0)
            Timer1.Enabled = False
            Exit Sub
        End If

        ' Fewer than 150 ticks keeps waiting for the long press.
        If TimeUp < 150 Then
            Exit Sub
        End If

        ' Threshold reached: signals with a beep, shows the move image at full opacity and marks
        ' move mode.
        Timer1.Enabled = False
        Full_Screen_Programm.GetInstance.Beep()
        Me.BackgroundImage = MoveImage
        Me.Opacity = 1
        MoveButton = True
        ' The grab offset inside the form and the form's size are stored on Hook before the
        ' low-level mouse hook is installed.
        Hook.DownMouseX = MouseLoc.X - Me.Left
        Hook.DownMouseY = MouseLoc.Y - Me.Top
        Hook.ButtonWidth = Me.Width
        Hook.ButtonHeight = Me.Height
        Hook.InstallHookMouse(Hook.HookTypes.MouseLL)

        ' Only when Hook.MOUSEEVENT_LEFTUP_BOOLEAN is not already set are both Hook flags raised
        ' and a mouse event sent at the current cursor position.
        If Not Hook.MOUSEEVENT_LEFTUP_BOOLEAN Then
            Hook.MOUSEEVENT_LEFTUP_BOOLEAN = True
            Hook.MOUSEEVENT_LEFTUP_IGNORE = True
            MouseLoc = Cursor.Position
            Hook.mouse_event(&H8004, MouseLoc.X, MouseLoc.Y, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Asks the host to refresh its window.
    ''' </summary>
    Private Sub Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Update.Click
        Full_Screen_Programm.GetInstance.UpdateWindow()
    End Sub

    ''' <summary>
    ''' Starts collapsed with every child hidden; MinMax gets the Max image, and Click later swaps
    ''' it per mode.
    ''' </summary>
    Private Sub Button1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer.Enabled = False
        MinMax.Visible = False
        Close.Visible = False
        Home.Visible = False
        Update.Visible = False
        Keyboard.Visible = False
        Me.BackColor = Color.White

        Update.Image = UpdateImage
        Home.Image = HomeImage
        MinMax.Image = MinMax_Max
        Close.Image = CloseImage
        Keyboard.Image = KeyboardImage
    End Sub

    ''' <summary>
    ''' Stops the pending collapse, then toggles the host's on-screen keyboard according to
    ''' isKeyboard.
    ''' </summary>
    Private Sub Keyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Keyboard.Click
        Timer.Enabled = False
        If Full_Screen_Programm.GetInstance.isKeyboard Then
            Full_Screen_Programm.GetInstance.ScreenKeyboardHide()
        Else
            Full_Screen_Programm.GetInstance.ScreenKeyboardShow()
        End If
    End Sub
End Class
