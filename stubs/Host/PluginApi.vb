' Stand-in for the plug-in API of the host program (namespace centrafuse.Plugins). The real host
' is not to be had; this plain stand-in holds only the members that the plug-in calls and hands
' the plug-in's commands and dialogs to the start (Start.vb).
Imports System.Xml

Namespace centrafuse.Plugins

    Public Enum CF_Actions
        CF_ACTION_GOHOME = 1
        CF_ACTION_BEEP = 140
        CF_ACTION_SHOWPLUGIN = 998
    End Enum

    Public Enum CF_Dialogs
        CF_DIALOG_OKONLY = 5
        YESNO
    End Enum

    Public Enum SetupButtons
        BUTTON1 = 1
        BUTTON2
        BUTTON3
        BUTTON4
        BUTTON5
        BUTTON6
        BUTTON7
        BUTTON8
    End Enum

    ''' <summary>
    ''' A configuration file loaded by CF_loadConfig. A field that is not there reads as "".
    ''' </summary>
    Public Class CFConfig
        Private ReadOnly document As New XmlDocument

        Public Sub New(ByVal path As String)
            document.Load(path)
        End Sub

        Public Function readPluginField(ByVal xpath As String) As String
            Dim node As XmlNode = document.SelectSingleNode(xpath)
            If node Is Nothing Then Return ""
            Return node.InnerText
        End Function
    End Class

    Public Class CFTools
        Public Shared Sub writeError(ByVal message As String, Optional ByVal stackTrace As String = "")
            Console.Error.WriteLine(message & " " & stackTrace)
        End Sub
    End Class

    ''' <summary>
    ''' What the plug-in's form and its setup form share: the host's main form, the loaded
    ''' configuration and the host's dialogs.
    ''' </summary>
    Public Class CFForm
        Inherits Form

        Public MainForm As Form
        Public pluginConfig As CFConfig

        Public Sub CF_loadConfig(ByVal path As String)
            pluginConfig = New CFConfig(path)
        End Sub

        Public Function CF_systemDisplayDialog(ByVal dialog As CF_Dialogs, ByVal text As String) As DialogResult
            Return Host.Start.DisplayDialog(dialog, text)
        End Function
    End Class

    Public Class CFPlugin
        Inherits CFForm

        Public CF_pluginName As String
        Public CF_pluginDisplayName As String
        Public CF_pluginIsGUI As Boolean
        Public CF_pluginHasSettings As Boolean
        Public CF_pluginHasBasicSettings As Boolean
        Public CF_pluginPauseAudioFlag As Boolean

        Public Overridable Sub CF_pluginInit()
        End Sub

        Public Overridable Sub CF_pluginShow()
        End Sub

        Public Overridable Sub CF_pluginClose()
        End Sub

        Public Overridable Sub CF_pluginPause()
        End Sub

        Public Overridable Sub CF_pluginResetVis()
        End Sub

        Public Overridable Function CF_pluginShowSetup() As DialogResult
            Return DialogResult.Cancel
        End Function

        Public Sub CF_systemCommand(ByVal action As CF_Actions, Optional ByVal param As String = "")
            Host.Start.SystemCommand(action, param)
        End Sub

        ''' <summary>
        ''' The host clears its own skin controls from the plug-in's form here; the stand-in puts
        ''' none there.
        ''' </summary>
        Public Sub CF_clearControls()
        End Sub
    End Class

    ''' <summary>
    ''' A settings page: a title, a page counter, LABEL1-8 beside BUTTON1-8, back, forward, OK and
    ''' Cancel. BUTTON1-4 are press buttons and BUTTON5-8 on/off buttons.
    ''' </summary>
    Public Class CFSetup
        Inherits CFForm

        Public Event CFSetup_back As EventHandler
        Public Event CFSetup_forward As EventHandler
        Public Event CFSetup_ok As EventHandler
        Public Event CFSetup_cancel As EventHandler
        Public Event CFSetup_button1 As EventHandler
        Public Event CFSetup_button2 As EventHandler
        Public Event CFSetup_button3 As EventHandler
        Public Event CFSetup_button4 As EventHandler
        Public Event CFSetup_button5on As EventHandler
        Public Event CFSetup_button5off As EventHandler
        Public Event CFSetup_button6on As EventHandler
        Public Event CFSetup_button6off As EventHandler
        Public Event CFSetup_button7on As EventHandler
        Public Event CFSetup_button7off As EventHandler
        Public Event CFSetup_button8on As EventHandler
        Public Event CFSetup_button8off As EventHandler

        Public Sub buildSetup()
            ClientSize = New Size(640, 460)
            Text = "Setup"
            AddControl(New Label, "TITLE", 10, 10)
            AddControl(New Label, "PAGE", 480, 10)
            For row As Integer = 1 To 8
                AddControl(New Label, "LABEL" & row, 10, 5 + row * 45).Width = 180
                AddHandler AddControl(New Button, "BUTTON" & row, 200, row * 45).Click, AddressOf Press
            Next
            Dim names() As String = {"BACK", "FORWARD", "OK", "CANCEL"}
            For i As Integer = 0 To 3
                AddHandler AddControl(New Button, names(i), 10 + i * 155, 410).Click, AddressOf Press
            Next
            CF_updateButtonText("BACK", "<")
            CF_updateButtonText("FORWARD", ">")
        End Sub

        Private Function AddControl(ByVal control As Control, ByVal name As String, ByVal left As Integer, ByVal top As Integer) As Control
            control.Name = name
            control.Left = left
            control.Top = top
            control.Width = 140
            control.Height = 40
            Controls.Add(control)
            Return control
        End Function

        ''' <summary>
        ''' True makes a press button, False an on/off button that starts off.
        ''' </summary>
        Public Sub CF_setupButtons(ByVal button As SetupButtons, ByVal pressButton As Boolean)
            Dim control As Control = Controls("BUTTON" & CInt(button))
            SetOn(control, False)
            If pressButton Then control.Tag = Nothing
        End Sub

        Public Sub CF_setButtonOn(ByVal name As String)
            SetOn(Controls(name.Replace("ON", "")), True)
        End Sub

        Private Sub SetOn(ByVal control As Control, ByVal isOn As Boolean)
            control.Tag = isOn
            control.BackColor = If(isOn, Color.LightGreen, SystemColors.Control)
        End Sub

        Public Sub CF_updateText(ByVal name As String, ByVal text As String)
            Controls(name).Text = text
        End Sub

        Public Sub CF_updateButtonText(ByVal name As String, ByVal text As String)
            Controls(name).Text = text
        End Sub

        ''' <summary>
        ''' The host's texts for the setup pages; the plug-in asks for none of them, so the
        ''' stand-in keeps none.
        ''' </summary>
        Public Sub CF_loadLang(ByVal path As String)
        End Sub

        Private Sub Press(ByVal sender As Object, ByVal e As EventArgs)
            Dim control As Control = CType(sender, Control)
            If TypeOf control.Tag Is Boolean Then SetOn(control, Not CBool(control.Tag))
            Dim isOn As Boolean = Equals(control.Tag, True)
            Select Case control.Name
                Case "BACK" : RaiseEvent CFSetup_back(Me, e)
                Case "FORWARD" : RaiseEvent CFSetup_forward(Me, e)
                Case "OK" : RaiseEvent CFSetup_ok(Me, e)
                Case "CANCEL" : RaiseEvent CFSetup_cancel(Me, e)
                Case "BUTTON1" : RaiseEvent CFSetup_button1(Me, e)
                Case "BUTTON2" : RaiseEvent CFSetup_button2(Me, e)
                Case "BUTTON3" : RaiseEvent CFSetup_button3(Me, e)
                Case "BUTTON4" : RaiseEvent CFSetup_button4(Me, e)
                Case "BUTTON5" : If isOn Then RaiseEvent CFSetup_button5on(Me, e) Else RaiseEvent CFSetup_button5off(Me, e)
                Case "BUTTON6" : If isOn Then RaiseEvent CFSetup_button6on(Me, e) Else RaiseEvent CFSetup_button6off(Me, e)
                Case "BUTTON7" : If isOn Then RaiseEvent CFSetup_button7on(Me, e) Else RaiseEvent CFSetup_button7off(Me, e)
                Case "BUTTON8" : If isOn Then RaiseEvent CFSetup_button8on(Me, e) Else RaiseEvent CFSetup_button8off(Me, e)
            End Select
        End Sub
    End Class

End Namespace
