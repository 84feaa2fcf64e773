' An on-screen keyboard form that builds 55 picture-box keys in Load, each image made by
' TextToPicture from a key-face image with a centred label. Pressing a key paints it with
' KeyDownImage and injects keystrokes through keybd_event after bringing the window in
' API.PPC_HWND to the front; releasing it restores KeyUpImage. Key labels come from RusString or
' EngString, and GetThreadKeyboardLayout picks between them by reading the target window thread's
' keyboard layout. Key 53 switches that layout through SetLanguage and then redraws, and key 54
' hides the keyboard. ButtonWidth, ButtonHeight, KeyGap and the three images must be assigned
' before Load runs, because Load sizes and draws every key from them.
Namespace CF_Full_Screen_Programm.FullScreenProgramm
Public Class KeyboardFrm


#Region "API"
    Const KLF_ACTIVATE As Short = 1 'Activate the layout
    ''' <summary>
    ''' Passed as dwFlags to keybd_event, this flag makes the call a key release; with 0 the call is
    ''' a key press.
    ''' </summary>
    Const KEYEVENTF_KEYUP As Integer = &H2
    ''' <summary>
    ''' SetLanguage sends this message to the target window to ask it to switch to the layout handle
    ''' given in lParam.
    ''' </summary>
    Const WM_INPUTLANGCHANGEREQUEST As Integer = &H50

    Private Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Int32

    Private Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As Int32) As Int32

    Private Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Int32, ByVal cCmdShow As Int32) As Int32

    Private Declare Function GetKeyboardLayoutName Lib "user32" Alias "GetKeyboardLayoutNameA" (ByVal pwszKLID As String) As Int32

    Private Declare Function GetKeyboardLayout Lib "user32" Alias "GetKeyboardLayout" (ByVal dwLayout As Int32) As Int32

    Private Declare Function LoadKeyboardLayout Lib "user32" Alias "LoadKeyboardLayoutA" (ByVal pwszKLID As String, ByVal flags As Int32) As Int32

    Private Declare Function ActivateKeyboardLayout Lib "user32" Alias "ActivateKeyboardLayout" (ByVal HKL As Int32, ByVal flags As Int32) As Int32

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32

    ''' <summary>
    ''' Returns the id of the thread that owns the window, which GetThreadKeyboardLayout passes
    ''' straight to GetKeyboardLayout.
    ''' </summary>
    Private Declare Function GetWindowThreadProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hwnd As Int32, ByRef lpdwProcessId As Int32) As Int32

    Private Declare Sub keybd_event Lib "user32" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Int32, ByVal dwExtraInfo As Int32)

#End Region
    ''' <summary>
    ''' Key faces for the pressed and released states, and the form background; TextToPicture draws
    ''' each label over one of these.
    ''' </summary>
    Public KeyDownImage As Image
    Public KeyUpImage As Image
    Public KeyFonImage As Image
    Private RusString As String
    Private EngString As String
    ''' <summary>
    ''' Points at RusString or EngString and is set inside GetThreadKeyboardLayout; every letter and
    ''' digit label is read from it.
    ''' </summary>
    Private CurentString As String
    ''' <summary>
    ''' Holds 1 for the Russian layout, 2 for US, or 0 when GetThreadKeyboardLayout recognises
    ''' neither; MouseDown uses it to choose the key codes for punctuation.
    ''' </summary>
    Private CurentKeyboardLayout As Integer
    ''' <summary>
    ''' Holds 55 keys, indexes 0 to 54, and each key's index is also stored in its Name.
    ''' </summary>
    Private VKey(54) As PictureBox
    Public ButtonWidth As Integer
    Public ButtonHeight As Integer
    Public KeyGap As Integer
    ''' <summary>
    ''' Label for key 53: it names the language the key switches to, not the current one.
    ''' </summary>
    Private KeyLayoutName As String
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Key codes above 255 make CByte throw OverflowException; callers here pass at most 222.
    ''' </summary>
    Public Sub clk(ByRef KeyCode As Integer)
        showW(API.PPC_HWND)
        ' The short pause gives the window raised by showW time to take focus before the keystroke
        ' arrives.
        Threading.Thread.Sleep(100)
        keybd_event(CByte(KeyCode), 0, 0, 0)
        keybd_event(CByte(KeyCode), 0, KEYEVENTF_KEYUP, 0)
    End Sub

    ''' <summary>
    ''' Sends the same key press as clk with Shift (&amp;H10) held down, and releases the keys in
    ''' reverse order so that Shift covers the whole key stroke.
    ''' </summary>
    Public Sub clkShift(ByRef KeyCode As Integer)
        showW(API.PPC_HWND)
        Threading.Thread.Sleep(100)
        keybd_event(&H10, 0, 0, 0)
        keybd_event(CByte(KeyCode), 0, 0, 0)
        keybd_event(CByte(KeyCode), 0, KEYEVENTF_KEYUP, 0)
        keybd_event(&H10, 0, KEYEVENTF_KEYUP, 0)

    End Sub
    ''' <summary>
    ''' Detaches the handlers added in KeyboardFrm_Load. This assumes Load has filled all 55 slots.
    ''' </summary>
    Private Sub KeyboardFrm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Dim I As Integer
        For I = 0 To 54
            RemoveHandler VKey(I).MouseDown, AddressOf MyKeyMouseDown
            RemoveHandler VKey(I).MouseUp, AddressOf MyKeyMouseup

        Next

    End Sub

    Private Sub KeyboardFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These must be assigned before the call below, because GetThreadKeyboardLayout copies one
        ' of them into CurentString.
        RusString = "ЙЦУКЕНГШЩЗХЪФЫВАПРОЛДЖЭ=-+/ЯЧСМИТЬБЮ,.?7894561230"
        EngString = "QWERTYUIOP[]ASDFGHJKL;'=_+/ZXCVBNM<>,.?7894561230"
        Dim I As Integer

        ' Also sets CurentString and KeyLayoutName. The layout is read from the thread of
        ' API.PPC_HWND; the handle passed here is not read.
        CurentKeyboardLayout = Me.GetThreadKeyboardLayout(Me.Handle.ToInt32)

        If CurentKeyboardLayout = 1 Then CurentString = RusString Else If CurentKeyboardLayout = 2 Then CurentString = EngString

        ' TextToPicture centres labels by measuring Txt, so Txt must use the same font that the
        ' labels are drawn in.
        Txt.Font = Me.Font
        ' Three rows with four gaps. Example: ButtonHeight 60, KeyGap 5 gives 5 + 180 + 15 = 200.
        Me.Height = KeyGap + (3 * ButtonHeight) + (3 * KeyGap)
        Me.BackgroundImage = KeyFonImage
        'Алфавитная клавиатура + цыфры
        For I = 0 To 54
            VKey(I) = New PictureBox
            Me.Controls.Add(VKey(I))
            ' The handlers convert Name back to an integer to find the key's index, so Name must
            ' stay equal to the index.
            VKey(I).Name = CStr(I)

            ' Клавиши с индификаторами от 0 до 11
            If I >= 0 And I <= 11 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap
                ' Rows 0 and 2 are offset by half a key. Example: ButtonWidth 40, KeyGap 4, I = 3
                ' gives 20 + 120 + 4 + 12 = 156.
                VKey(I).Left = (CInt(ButtonWidth / 2) + (I * ButtonWidth) + KeyGap + (KeyGap * I))

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

                'Клавиши с индификаторами от 12 до 26
            ElseIf I >= 12 And I <= 26 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + ButtonHeight + KeyGap
                ' Row 1 has no half-key offset: with ButtonWidth 40 and KeyGap 4, key 14 gives 80
                ' + 8 + 4 = 92.
                VKey(I).Left = (((I - 12) * ButtonWidth) + (KeyGap * (I - 12))) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I >= 27 And I <= 38 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                VKey(I).Left = CInt(ButtonWidth / 2) + (((I - 27) * ButtonWidth) + (KeyGap * (I - 27))) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)
                'Цыфровая клавиатура

            ElseIf I >= 39 And I <= 41 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap
                ' The digit block starts at column 15 and adds three extra gaps: with ButtonWidth
                ' 40 and KeyGap 4, key 40 gives 600 + 60 + 40 + 8 + 4 + 4 = 716.
                VKey(I).Left = (15 * ButtonWidth) + (KeyGap * 15) + ((I - 39) * ButtonWidth) + (2 * KeyGap) + ((I - 39) * KeyGap) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I >= 42 And I <= 44 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + ButtonHeight + KeyGap
                VKey(I).Left = (15 * ButtonWidth) + (KeyGap * 15) + ((I - 42) * ButtonWidth) + (2 * KeyGap) + ((I - 42) * KeyGap) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I >= 45 And I <= 47 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                VKey(I).Left = (15 * ButtonWidth) + (KeyGap * 15) + ((I - 45) * ButtonWidth) + (2 * KeyGap) + ((I - 45) * KeyGap) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I = 48 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                ' With ButtonWidth 40 and KeyGap 4, key 48 gives 760 + 96 = 856, which is one key
                ' plus one gap to the right of key 51 at 812.
                VKey(I).Left = (19 * ButtonWidth) + (KeyGap * 19) + ((I - 48) * ButtonWidth) + (4 * KeyGap) + ((I - 48) * KeyGap) + KeyGap

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)
            ElseIf I = 49 Then
                ' With ButtonWidth 40 and KeyGap 4 the width is 100 + 4 = 104, which is two and a
                ' half keys plus the gap they bridge.
                VKey(I).Width = CInt(ButtonWidth * 2.5) + KeyGap
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap
                ' 13 gaps: before and between 12 keys. The key spans 2.5 columns and ends at
                ' 15*ButtonWidth + 14*KeyGap, just before the digit block.
                VKey(I).Left = ((ButtonWidth / 2) + ((12 * ButtonWidth) + (KeyGap * 13)))

                VKey(I).Image = TextToPicture("<<", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)
            ElseIf I = 50 Then
                VKey(I).Width = CInt(ButtonWidth * 2.5) + KeyGap
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                VKey(I).Left = ((ButtonWidth / 2) + ((12 * ButtonWidth) + (KeyGap * 13)))

                VKey(I).Image = TextToPicture("", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)

            ElseIf I = 51 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                ' Keys 51, 48 and 52 fill the three columns from column 18, under keys 53 and 54.
                VKey(I).Left = (18 * ButtonWidth) + (KeyGap * 18) + 4 * KeyGap + KeyGap

                VKey(I).Image = TextToPicture("<", KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I = 52 Then
                VKey(I).Width = ButtonWidth
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + (2 * ButtonHeight) + (2 * KeyGap)
                VKey(I).Left = (20 * ButtonWidth) + (KeyGap * 20) + 4 * KeyGap + KeyGap

                VKey(I).Image = TextToPicture(">", KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I = 53 Then
                VKey(I).Width = (ButtonWidth * 3) + (KeyGap * 2)
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap + ButtonHeight + KeyGap
                VKey(I).Left = (18 * ButtonWidth) + (KeyGap * 18) + 4 * KeyGap + KeyGap
                ' KeyLayoutName was set by the GetThreadKeyboardLayout call earlier in Load; if
                ' the layout was not recognised it is still empty.
                VKey(I).Image = TextToPicture(KeyLayoutName, KeyUpImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)

            ElseIf I = 54 Then
                VKey(I).Width = (ButtonWidth * 3) + (KeyGap * 2)
                VKey(I).Height = ButtonHeight
                VKey(I).Top = KeyGap
                VKey(I).Left = (18 * ButtonWidth) + (KeyGap * 18) + 4 * KeyGap + KeyGap
                VKey(I).Image = TextToPicture("Hide", KeyUpImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)
            End If
            VKey(I).SizeMode = PictureBoxSizeMode.StretchImage

            ' Both handlers are removed again in KeyboardFrm_Disposed.
            AddHandler VKey(I).MouseDown, AddressOf MyKeyMouseDown
            AddHandler VKey(I).MouseUp, AddressOf MyKeyMouseup


        Next

    End Sub
    ''' <summary>
    ''' Repaints every key label from CurentString after a layout change or when the form is shown.
    ''' Key 53 is not repainted here; its new label appears on MouseUp, which reads KeyLayoutName.
    ''' </summary>
    Public Sub RedrawKey()

        Dim I As Integer
        For I = 0 To 54
            If I >= 0 And I <= 11 Then
                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I >= 12 And I <= 48 Then

                VKey(I).Image = TextToPicture(Strings.Mid(CurentString, (I + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)
            ElseIf I = 49 Then
                VKey(I).Image = TextToPicture("<<", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)
            ElseIf I = 50 Then
                VKey(I).Image = TextToPicture("", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)

            ElseIf I = 51 Then

                VKey(I).Image = TextToPicture("<", KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I = 52 Then

                VKey(I).Image = TextToPicture(">", KeyUpImage, ButtonWidth, ButtonHeight)

            ElseIf I = 53 Then

            ElseIf I = 54 Then
                VKey(I).Image = TextToPicture("Hide", KeyUpImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)
            End If


        Next
    End Sub

    ''' <summary>
    ''' N = 1 loads layout id "00000419" and N = 2 loads "00000409"; any other value does nothing.
    ''' These are the same ids whose handles GetThreadKeyboardLayout compares against.
    ''' </summary>
    Public Sub SetLanguage(ByVal N As Integer)
        Dim LangId As Integer

        Select Case N
            Case 1 'Russian Russia
                ' Flags 0 only loads the layout and returns its handle; the message sent to the
                ' target window is what asks that window to use it.
                LangId = LoadKeyboardLayout("00000419", 0)
                SendMessage(API.PPC_HWND, WM_INPUTLANGCHANGEREQUEST, 1, LangId)
            Case 2 'US
                LangId = LoadKeyboardLayout("00000409", 0)
                SendMessage(API.PPC_HWND, WM_INPUTLANGCHANGEREQUEST, 1, LangId)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Brings the target window to the front so that the keystrokes sent by clk and clkShift reach
    ''' it.
    ''' </summary>
    Public Sub showW(ByRef lFoundWindow As Integer)
        SetForegroundWindow(lFoundWindow)
        ShowWindow(lFoundWindow, 9)
        ShowWindow(lFoundWindow, 10)
    End Sub
    ''' <summary>
    ''' Draws Image_ stretched to ImageWidth by ImageHeight and writes ButtonText near its centre in
    ''' the form's font and ForeColor. The bitmap is returned to the caller, and this function
    ''' disposes only the Graphics and the brush.
    ''' </summary>
    Private Function TextToPicture(ByVal ButtonText As String, ByVal Image_ As Image, ByVal ImageWidth As Integer, ByVal ImageHeight As Integer) As Image

        Dim X, Y As Integer
        Dim Picture As Bitmap
        Dim Draw As Graphics
        Dim TextBrush As SolidBrush

        Txt.Text = ButtonText

        ' Horizontal centring uses the width of Txt after its text is set. With ImageWidth 40 and
        ' Txt.Width 11, the result is 20 - 5.5 = 14.5, which rounds to even and gives 14.
        X = (ImageWidth / 2) - (Txt.Width / 2)
        Y = (ImageHeight / 2) - (Font.Height / 2)

        TextBrush = New SolidBrush(ForeColor)

        Picture = New Bitmap(ImageWidth, ImageHeight)

        Draw = Graphics.FromImage(Picture)

        Draw.DrawImage(Image_, 0, 0, ImageWidth, ImageHeight)
        Draw.DrawString(ButtonText, Font, TextBrush, X, Y)

        TextToPicture = Picture

        Draw.Dispose()
        TextBrush.Dispose()

    End Function
    ''' <summary>
    ''' Restores the released face for the key that was pressed, picking the same label and size
    ''' that MouseDown used.
    ''' </summary>
    Private Sub MyKeyMouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Idx As Integer
        ' Name holds the index as text, for example "12", and the late-bound assignment converts
        ' it to 12.
        Idx = sender.name

        If Idx >= 0 And Idx <= 11 Then
            sender.Image = TextToPicture(Strings.Mid(CurentString, (Idx + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

        ElseIf Idx >= 12 And Idx <= 48 Then
            sender.Image = TextToPicture(Strings.Mid(CurentString, (Idx + 1), 1), KeyUpImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 49 Then
            sender.Image = TextToPicture("<<", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)
        ElseIf Idx = 50 Then
            sender.Image = TextToPicture("", KeyUpImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)

        ElseIf Idx = 51 Then

            sender.Image = TextToPicture("<", KeyUpImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 52 Then

            sender.Image = TextToPicture(">", KeyUpImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 53 Then
            sender.Image = TextToPicture(KeyLayoutName, KeyUpImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)

        ElseIf Idx = 54 Then
            sender.Image = TextToPicture("Hide", KeyUpImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)
        End If


    End Sub


    ''' <summary>
    ''' Paints the pressed face first, then maps the key index to keystrokes, to a layout switch or
    ''' to hiding the keyboard.
    ''' </summary>
    Private Sub MyKeyMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Idx As Integer
        Idx = sender.name


        If Idx >= 0 And Idx <= 11 Then

            sender.Image = TextToPicture(Strings.Mid(CurentString, (Idx + 1), 1), KeyDownImage, ButtonWidth, ButtonHeight)


        ElseIf Idx >= 12 And Idx <= 48 Then

            sender.Image = TextToPicture(Strings.Mid(CurentString, (Idx + 1), 1), KeyDownImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 49 Then

            sender.Image = TextToPicture("<<", KeyDownImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)
        ElseIf Idx = 50 Then
            sender.Image = TextToPicture("", KeyDownImage, CInt(ButtonWidth * 2.5) + KeyGap, ButtonHeight)
        ElseIf Idx = 51 Then

            sender.Image = TextToPicture("<", KeyDownImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 52 Then

            sender.Image = TextToPicture(">", KeyDownImage, ButtonWidth, ButtonHeight)

        ElseIf Idx = 53 Then
            sender.Image = TextToPicture(KeyLayoutName, KeyDownImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)

        ElseIf Idx = 54 Then

            sender.Image = TextToPicture("Hide", KeyDownImage, (ButtonWidth * 3) + (KeyGap * 2), ButtonHeight)
        End If


        ' Indexes outside 0 to 54 fall through to Case Else and send nothing.
        Select Case Idx
            Case 0 To 9
                ' Letters and digits send the ASCII code of the English character: key 0 shows "Q"
                ' or "Й", and Asc("Q") = 81 is sent, the same key in both layouts.
                clk(Asc(Mid(EngString, Idx + 1, 1)))
            Case 10
                ' For the punctuation positions a fixed key code is sent instead of the
                ' character's ASCII code.
                clk(219)
            Case 11
                clk(221)
            Case 12 To 20
                clk(Asc(Mid(EngString, Idx + 1, 1)))
            Case 21
                clk(186)
            Case 22
                clk(222)
            Case 23
                clk(187)
            Case 24
                ' The code depends on the layout because the label does: here Russian shows "-"
                ' and sends 189 alone, while English shows "_" and sends Shift with 189. If the
                ' layout is 0, neither branch runs and nothing is sent.
                If CurentKeyboardLayout = 1 Then 'Russian
                    clk(189)
                ElseIf CurentKeyboardLayout = 2 Then
                    clkShift(189)
                End If

            Case 25
                clkShift(187)
            Case 26
                clk(111)
            Case 27 To 33
                clk(Asc(Mid(EngString, Idx + 1, 1)))
            Case 34
                If CurentKeyboardLayout = 1 Then 'Russian
                    clk(188)
                ElseIf CurentKeyboardLayout = 2 Then
                    clkShift(188)
                End If

            Case 35
                If CurentKeyboardLayout = 1 Then 'Russian
                    clk(190)
                ElseIf CurentKeyboardLayout = 2 Then
                    clkShift(190)
                End If

            Case 36
                If CurentKeyboardLayout = 1 Then 'Russian
                    clkShift(191)
                ElseIf CurentKeyboardLayout = 2 Then
                    clk(188)
                End If

            Case 37
                If CurentKeyboardLayout = 1 Then 'Russian
                    clk(191)
                ElseIf CurentKeyboardLayout = 2 Then
                    clk(190)
                End If
            Case 38
                If CurentKeyboardLayout = 1 Then 'Russian
                    clkShift(55)
                ElseIf CurentKeyboardLayout = 2 Then
                    clkShift(191)
                End If
            Case 39 To 48
                clk(Asc(Mid(EngString, Idx + 1, 1)))
            Case 49
                ' Keys 49 to 52 send the Windows virtual-key codes for Backspace, Space, Left and
                ' Right, which match the labels "<<", blank, "<" and ">".
                clk(&H8)
            Case 50
                clk(&H20)
            Case 51
                clk(&H25)
            Case 52
                clk(&H27)
            Case 53
                If CurentKeyboardLayout = 1 Then 'Russian
                    SetLanguage(2) 'US
                ElseIf CurentKeyboardLayout = 2 Then
                    SetLanguage(1) 'Russian
                End If
                ' The layout is read back from the target window rather than assumed, so
                ' CurentString and KeyLayoutName follow whatever layout the window actually
                ' reports.
                CurentKeyboardLayout = GetThreadKeyboardLayout(API.PPC_HWND)
                ' Refreshes every label except key 53; that key gets its new name when MouseUp
                ' fires for this same press.
                RedrawKey()
            Case 54
                ' Hides the keyboard through the Full_Screen_Programm instance.
                Full_Screen_Programm.GetInstance.ScreenKeyboardHide()
            Case Else
        End Select


    End Sub


    ''' <summary>
    ''' Returns 1 or 2 and updates CurentString and KeyLayoutName to match. When the layout handle
    ''' matches neither case it returns 0 and leaves both fields unchanged.
    ''' </summary>
    Public Function GetThreadKeyboardLayout(ByVal hwnd As Int32) As Int32
        Dim lActiveKeyboard, lActiveWinProcessId As Int32
        GetThreadKeyboardLayout = 0
        ' The thread id of the window in API.PPC_HWND goes to GetKeyboardLayout, which returns
        ' that thread's layout handle.
        lActiveKeyboard = GetKeyboardLayout(GetWindowThreadProcessId(API.PPC_HWND, lActiveWinProcessId))
        Select Case lActiveKeyboard
            ' Each layout handle repeats its language id in both halves, the same ids SetLanguage
            ' loads: &H4190419 for "00000419" and &H4090409 for "00000409".
            Case &H4190419
                GetThreadKeyboardLayout = 1
                CurentString = RusString
                KeyLayoutName = "Eng"
            Case &H4090409
                GetThreadKeyboardLayout = 2
                CurentString = EngString
                KeyLayoutName = "Rus"
        End Select
    End Function


    Private Sub KeyboardFrm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Repaints only when the form becomes visible, so labels follow a layout change made while
        ' it was hidden.
        If Me.Visible = True Then
            RedrawKey()
        End If
    End Sub
End Class
End Namespace
