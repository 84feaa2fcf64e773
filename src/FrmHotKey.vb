''' <summary>
''' A dialog for recording a hotkey through shared flags on Hook. Loading it turns setup mode on and
''' clears SetHotKey. Rec toggles recording, and OK stops recording, sets SetHotKey and passes the
''' textbox text to HotKeyComStr. Closing or disposing always turns the setup and recording flags
''' off. A shared default instance is created lazily and again after disposal.
''' </summary>
Public Class FrmHotKey

    Private Shared m_vbFormDefInstance As FrmHotKey
    Private Shared m_InitializingDefInstance As Boolean

    Public Sub New()
        MyBase.New()
        If m_vbFormDefInstance Is Nothing Then
            ' While DefInstance is building the form, it registers itself here even if it is not
            ' the start-up form.
            If m_InitializingDefInstance Then
                m_vbFormDefInstance = Me
            Else
                ' If the entry point cannot be read, the exception is swallowed and the form is
                ' just not registered.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType Is Me.GetType() Then
                        m_vbFormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        InitializeComponent()
    End Sub

    Public Shared Property DefInstance() As FrmHotKey
        Get
            ' A disposed form is replaced, so DefInstance never returns a closed dialog.
            If m_vbFormDefInstance Is Nothing OrElse m_vbFormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vbFormDefInstance = New FrmHotKey()
                m_InitializingDefInstance = False
            End If
            Return m_vbFormDefInstance
        End Get
        Set(ByVal value As FrmHotKey)
            m_vbFormDefInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Flags are cleared on FormClosed and Disposed so every way of closing ends hotkey setup; a
    ''' dialog that closes is only hidden.
    ''' </summary>
    Private Sub HotKey_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed, Me.FormClosed
        CF_Full_Screen_Programm.Hook.SetingHotKey = False
        CF_Full_Screen_Programm.Hook.RecHotKey = False
    End Sub

    Private Sub HotKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BtnRec.Text = "Rec"
        HotKeyTxt.Text = ""
        CF_Full_Screen_Programm.Hook.SetingHotKey = True
        ' Cleared so a hotkey counts as set only after OK is pressed in this session.
        CF_Full_Screen_Programm.Hook.SetHotKey = False
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Close()
    End Sub

    Private Sub BtnRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRec.Click
        ' The button caption is the only record of whether recording is on.
        If BtnRec.Text = "Rec" Then
            HotKeyTxt.Text = ""
            ' Starting a recording discards the earlier combination and last key code.
            CF_Full_Screen_Programm.Hook.HotKeyCom = ""
            CF_Full_Screen_Programm.Hook.OldKeyCode = Nothing
            CF_Full_Screen_Programm.Hook.RecHotKey = True
            BtnRec.Text = "Stop"
        Else
            BtnRec.Text = "Rec"
            CF_Full_Screen_Programm.Hook.RecHotKey = False
        End If
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        CF_Full_Screen_Programm.Hook.RecHotKey = False
        CF_Full_Screen_Programm.Hook.SetHotKey = True
        ' Takes whatever the textbox shows, which is empty if nothing was recorded.
        CF_Full_Screen_Programm.Hook.HotKeyComStr = HotKeyTxt.Text
        Close()
    End Sub


End Class
