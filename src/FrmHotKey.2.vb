Imports CF_Full_Screen_Programm

Public Class FrmHotKey

#Region "窗体变量"

    Private Shared m_vbFormDefInstance As FrmHotKey
    Private Shared m_InitializingDefInstance As Boolean

#End Region

#Region "窗体方法"

    Public Sub New()
        MyBase.New()
        If m_vbFormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vbFormDefInstance = Me
            Else
                Try
                    ' Only the entry-point form registers itself; the Catch covers a library,
                    ' where EntryPoint is Nothing.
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
            If m_vbFormDefInstance Is Nothing OrElse m_vbFormDefInstance.IsDisposed Then
                ' The flag makes the constructor store the new form as the default instance, so it
                ' must be set before New and cleared after.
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

#End Region

#Region "窗体事件"

    ''' <summary>
    ''' Clears both hook flags however the form closes, so recording never outlives the dialog.
    ''' </summary>
    Private Sub HotKey_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Hook.SetingHotKey = False
        Hook.RecHotKey = False
    End Sub

    Private Sub HotKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BtnRec.Text = "Rec"
        HotKeyTxt.Text = ""
        Hook.SetingHotKey = True
        Hook.SetHotKey = False
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRec.Click
        ' The button caption doubles as the recording state.
        If BtnRec.Text = "Rec" Then
            HotKeyTxt.Text = ""
            Hook.HotKeyCom = ""
            Hook.OldKeyCode = 0
            Hook.RecHotKey = True
            BtnRec.Text = "Stop"
        Else
            BtnRec.Text = "Rec"
            Hook.RecHotKey = False
        End If
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Recording is stopped before the shown text is taken as the shortcut.
        Hook.RecHotKey = False
        Hook.SetHotKey = True
        Hook.HotKeyComStr = HotKeyTxt.Text
        Me.Close()
    End Sub


#End Region

End Class
