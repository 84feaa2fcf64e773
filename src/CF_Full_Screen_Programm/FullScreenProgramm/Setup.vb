' Shows the plugin's paged setup screen for assigning hotkeys, built on the host's CFSetup base
' class. The constructor loads the plugin config twice: once into the base class for reading
' fields, and once into a private XmlDocument for editing. setupSection then builds the controls
' and shows page 1. Back and forward move currentpage and redraw through loadSetupPage, which
' refills the captions from the live Hook state via readConfig. Each hotkey button opens FrmHotKey
' centered on this form and, when Hook reports a new combination, writes it into the XmlDocument,
' which is saved to disk only when OK is confirmed.
Imports System.Windows.Forms
Imports System
Imports System.Xml
Imports System.Web

Namespace CF_Full_Screen_Programm.FullScreenProgramm
Public Class setup
    Inherits centrafuse.Plugins.CFSetup


    ''' <summary>
    ''' Editable copy of the config file; the button handlers change only this in-memory document,
    ''' and only the OK handler writes it back to the config path.
    ''' </summary>
    Private configxml As New XmlDocument
    ''' <summary>
    ''' One-based page index, set to 1 in the constructor and changed only by the back and forward
    ''' handlers, which keep it between 1 and totalpages.
    ''' </summary>
    Private currentpage As Integer
    ''' <summary>
    ''' Upper limit for the forward handler and the denominator in the page caption.
    ''' </summary>
    Private totalpages As Integer = 2

    ''' <summary>
    ''' The order matters: the language file name depends on APPLANG, which can only be read after
    ''' CF_loadConfig has loaded the config. For example, APPLANG "en" gives
    ''' plugins/FSProgramm/languages/en.xml.
    ''' </summary>
    Public Sub New()
        Me.currentpage = 1

        CF_loadConfig(FullScreenProgramm.Full_Screen_Programm.GetInstance.ConfigPath)
        Me.CF_loadLang("plugins/FSProgramm/languages/" & pluginConfig.readPluginField("/APPCONFIG/APPLANG") & ".xml")

        ' Loads the same file a second time so the handlers can edit nodes directly without
        ' touching the base class's copy.
        configxml.Load(FullScreenProgramm.Full_Screen_Programm.GetInstance.ConfigPath)

    End Sub




    ''' <summary>
    ''' Redraws the current page: it sets the button layout, refreshes labels and captions through
    ''' readConfig, writes the title and page counter, then repaints.
    ''' </summary>
    Private Sub loadSetupPage()


        Select Case currentpage
            ' Page 1 calls CF_setupButtons with True for buttons 1 to 4 and False for buttons 5 to
            ' 8.
            Case 1
                Me.CF_setupButtons(SetupButtons.BUTTON1, True)
                Me.CF_setupButtons(SetupButtons.BUTTON2, True)
                Me.CF_setupButtons(SetupButtons.BUTTON3, True)
                Me.CF_setupButtons(SetupButtons.BUTTON4, True)
                Me.CF_setupButtons(SetupButtons.BUTTON5, False)
                Me.CF_setupButtons(SetupButtons.BUTTON6, False)
                Me.CF_setupButtons(SetupButtons.BUTTON7, False)
                Me.CF_setupButtons(SetupButtons.BUTTON8, False)

            ' No layout is set here, so page 2 keeps whatever button states page 1 left behind.
            Case 2

            Case 3

        End Select
        Me.readConfig()
        Me.CF_updateText("TITLE", "HotKey")
        ' On the second page with totalpages at 2, this shows "PAGE 2/2".
        Me.CF_updateText("PAGE", "PAGE " & currentpage & "/" & totalpages)
        ' Forces a repaint so the new texts appear at once.
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Button captions come from the hotkeys currently held in Hook, not from configxml, so unsaved
    ''' edits made in this session are not what it reads.
    ''' </summary>
    Sub readConfig()
        Dim i As Short
        Dim C As String
        ' Any exception, such as UBound throwing on a Key array that is Nothing, stops the update
        ' at that point without a message and leaves the rest of the page's text unchanged.
        Try
            Select Case Me.currentpage
                Case 1
                    Me.CF_updateText("LABEL1", "Show")
                    Me.CF_updateText("LABEL2", "Hide")
                    Me.CF_updateText("LABEL3", "Screen/FullScreen")
                    Me.CF_updateText("LABEL4", "AppClose")
                    Me.CF_updateText("LABEL5", "")
                    Me.CF_updateText("LABEL6", "")
                    Me.CF_updateText("LABEL7", "")
                    Me.CF_updateText("LABEL8", "")
                    If Hook.HotKeyShow.Enable Then
                        C = ""
                        ' The codes are joined with "+": a three-code array gives
                        ' first+second+third, each part converted by CharFromKeyCode. An empty
                        ' array has UBound -1, so the loop is skipped and C stays empty.
                        For i = 0 To UBound(Hook.HotKeyShow.Key)
                            If i = 0 Then
                                C = Hook.CharFromKeyCode(Hook.HotKeyShow.Key(i))
                            Else
                                C = C & "+" & Hook.CharFromKeyCode(Hook.HotKeyShow.Key(i))
                            End If
                        Next
                    Else
                        ' A disabled hotkey shows an empty caption.
                        C = ""
                    End If
                    Me.CF_updateButtonText("BUTTON1", C)
                    If Hook.HotKeyHide.Enable Then
                        C = ""
                        For i = 0 To UBound(Hook.HotKeyHide.Key)
                            If i = 0 Then
                                C = Hook.CharFromKeyCode(Hook.HotKeyHide.Key(i))
                            Else
                                C = C & "+" & Hook.CharFromKeyCode(Hook.HotKeyHide.Key(i))
                            End If
                        Next
                    Else
                        C = ""
                    End If
                    Me.CF_updateButtonText("BUTTON2", C)

                    If Hook.HotKeyFullScreen.Enable Then
                        C = ""
                        For i = 0 To UBound(Hook.HotKeyFullScreen.Key)
                            If i = 0 Then
                                C = Hook.CharFromKeyCode(Hook.HotKeyFullScreen.Key(i))
                            Else
                                C = C & "+" & Hook.CharFromKeyCode(Hook.HotKeyFullScreen.Key(i))
                            End If
                        Next
                    Else
                        C = ""
                    End If
                    Me.CF_updateButtonText("BUTTON3", C)

                    If Hook.HotKeyAppClose.Enable Then
                        C = ""
                        For i = 0 To UBound(Hook.HotKeyAppClose.Key)
                            If i = 0 Then
                                C = Hook.CharFromKeyCode(Hook.HotKeyAppClose.Key(i))
                            Else
                                C = C & "+" & Hook.CharFromKeyCode(Hook.HotKeyAppClose.Key(i))
                            End If
                        Next
                    Else
                        C = ""
                    End If
                    Me.CF_updateButtonText("BUTTON4", C)
                    ' The value is upper-cased before comparing, so "true" and "True" both switch
                    ' BUTTON5ON on. Any other value leaves the button as it was, since nothing
                    ' here turns it off.
                    If pluginConfig.readPluginField("/APPCONFIG/FULLSCREEN").ToUpper() = "TRUE" Then
                        Me.CF_setButtonOn("BUTTON5ON")
                    End If
                Case 2

                    Me.CF_updateText("LABEL1", "Fit Window")
                    Me.CF_updateText("LABEL2", "")
                    Me.CF_updateText("LABEL3", "")
                    Me.CF_updateText("LABEL4", "")
                    Me.CF_updateText("LABEL5", "")
                    Me.CF_updateText("LABEL6", "")
                    Me.CF_updateText("LABEL7", "")
                    Me.CF_updateText("LABEL8", "")
                    If Hook.HotKeyFitWindow.Enable Then
                        C = ""
                        For i = 0 To UBound(Hook.HotKeyFitWindow.Key)
                            If i = 0 Then
                                C = Hook.CharFromKeyCode(Hook.HotKeyFitWindow.Key(i))
                            Else
                                C = C & "+" & Hook.CharFromKeyCode(Hook.HotKeyFitWindow.Key(i))
                            End If
                        Next
                    Else
                        C = ""
                    End If
                    Me.CF_updateButtonText("BUTTON1", C)
                    ' Clears captions that page 1 set on buttons 2 to 5.
                    Me.CF_updateButtonText("BUTTON2", "")
                    Me.CF_updateButtonText("BUTTON3", "")
                    Me.CF_updateButtonText("BUTTON4", "")
                    Me.CF_updateButtonText("BUTTON5", "")
                Case 3


                Case Else


            End Select
        Catch ex As Exception

        End Try
    End Sub


    Private Sub section1_CFSetup_back(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_back
        ' Moves back only while the page is above 1, so page 1 stays the lowest.
        If Me.currentpage - 1 > 0 Then
            Me.currentpage -= 1
            Me.loadSetupPage()
        End If
    End Sub

    ''' <summary>
    ''' On page 1 this button edits the show hotkey; on page 2 it edits the fit-window hotkey.
    ''' </summary>
    Private Sub section1_CFSetup_button1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button1
        Try
            If Me.currentpage = 1 Then
                FrmHotKey.DefInstance.Owner = Me
                FrmHotKey.DefInstance.StartPosition = FormStartPosition.Manual
                ' Centers the dialog over this form. With Left 100, Width 800 and a dialog 400
                ' wide, the result is 100 + 400 - 200 = 300. The division yields a Double, which
                ' is converted back to the Integer property.
                FrmHotKey.DefInstance.Left = Me.Left + Me.Width / 2 - FrmHotKey.DefInstance.Width / 2
                FrmHotKey.DefInstance.Top = Me.Top + Me.Height / 2 - FrmHotKey.DefInstance.Height / 2
                ' ShowDialog blocks until the dialog closes, so Hook.SetHotKey is read only after
                ' the user has finished.
                FrmHotKey.DefInstance.ShowDialog()
                If Hook.SetHotKey Then
                    Me.CF_updateButtonText("BUTTON1", Hook.HotKeyComStr)
                    ' The combination is HTML-encoded before being stored as node text. If the
                    ' node is missing, SelectSingleNode returns Nothing and this line throws. The
                    ' catch swallows that, leaving the caption changed while the XML is not.
                    configxml.SelectSingleNode("/APPCONFIG/HOTKEY/SHOW").InnerText = HttpUtility.HtmlEncode(Hook.HotKeyCom)
                End If
            ElseIf Me.currentpage = 2 Then
                FrmHotKey.DefInstance.Owner = Me
                FrmHotKey.DefInstance.StartPosition = FormStartPosition.Manual
                FrmHotKey.DefInstance.Left = Me.Left + Me.Width / 2 - FrmHotKey.DefInstance.Width / 2
                FrmHotKey.DefInstance.Top = Me.Top + Me.Height / 2 - FrmHotKey.DefInstance.Height / 2
                FrmHotKey.DefInstance.ShowDialog()
                If Hook.SetHotKey Then
                    Me.CF_updateButtonText("BUTTON1", Hook.HotKeyComStr)
                    ' Same flow as page 1, but the fit-window hotkey is written to the FITWINDOW
                    ' node.
                    configxml.SelectSingleNode("/APPCONFIG/HOTKEY/FITWINDOW").InnerText = HttpUtility.HtmlEncode(Hook.HotKeyCom)
                End If
            ElseIf Me.currentpage = 3 Then
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Edits the hide hotkey on page 1 and does nothing on other pages.
    ''' </summary>
    Private Sub section1_CFSetup_button2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button2
        Try
            If Me.currentpage = 1 Then
                FrmHotKey.DefInstance.Owner = Me
                FrmHotKey.DefInstance.StartPosition = FormStartPosition.Manual
                FrmHotKey.DefInstance.Left = Me.Left + Me.Width / 2 - FrmHotKey.DefInstance.Width / 2
                FrmHotKey.DefInstance.Top = Me.Top + Me.Height / 2 - FrmHotKey.DefInstance.Height / 2
                FrmHotKey.DefInstance.ShowDialog()
                If Hook.SetHotKey Then
                    Me.CF_updateButtonText("BUTTON2", Hook.HotKeyComStr)
                    configxml.SelectSingleNode("/APPCONFIG/HOTKEY/HIDE").InnerText = HttpUtility.HtmlEncode(Hook.HotKeyCom)
                End If
            ElseIf Me.currentpage = 2 Then

            ElseIf Me.currentpage = 3 Then

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Edits the screen/full-screen hotkey on page 1, stored under SCREENFULLSCREEN.
    ''' </summary>
    Private Sub section1_CFSetup_button3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button3
        Try
            If Me.currentpage = 1 Then
                FrmHotKey.DefInstance.Owner = Me
                FrmHotKey.DefInstance.StartPosition = FormStartPosition.Manual
                FrmHotKey.DefInstance.Left = Me.Left + Me.Width / 2 - FrmHotKey.DefInstance.Width / 2
                FrmHotKey.DefInstance.Top = Me.Top + Me.Height / 2 - FrmHotKey.DefInstance.Height / 2
                FrmHotKey.DefInstance.ShowDialog()
                If Hook.SetHotKey Then
                    Me.CF_updateButtonText("BUTTON3", Hook.HotKeyComStr)
                    configxml.SelectSingleNode("/APPCONFIG/HOTKEY/SCREENFULLSCREEN").InnerText = HttpUtility.HtmlEncode(Hook.HotKeyCom)
                End If
            ElseIf Me.currentpage = 2 Then

            ElseIf Me.currentpage = 3 Then

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Edits the app-close hotkey on page 1, stored under APPCLOSE.
    ''' </summary>
    Private Sub section1_CFSetup_button4(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button4
        Try
            If Me.currentpage = 1 Then
                FrmHotKey.DefInstance.Owner = Me
                FrmHotKey.DefInstance.StartPosition = FormStartPosition.Manual
                FrmHotKey.DefInstance.Left = Me.Left + Me.Width / 2 - FrmHotKey.DefInstance.Width / 2
                FrmHotKey.DefInstance.Top = Me.Top + Me.Height / 2 - FrmHotKey.DefInstance.Height / 2
                FrmHotKey.DefInstance.ShowDialog()
                If Hook.SetHotKey Then
                    Me.CF_updateButtonText("BUTTON4", Hook.HotKeyComStr)
                    configxml.SelectSingleNode("/APPCONFIG/HOTKEY/APPCLOSE").InnerText = HttpUtility.HtmlEncode(Hook.HotKeyCom)
                End If
            ElseIf Me.currentpage = 2 Then

            ElseIf Me.currentpage = 3 Then

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub section1_CFSetup_button5off(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button5off
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then

        End If
    End Sub

    Private Sub section1_CFSetup_button5on(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button5on
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then

        End If
    End Sub

    Private Sub section1_CFSetup_button6off(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button6off
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_button6on(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button6on
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_button7off(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button7off
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_button7on(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button7on
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_button8off(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button8off
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_button8on(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_button8on
        If Me.currentpage = 1 Then


        ElseIf Me.currentpage = 2 Then


        ElseIf Me.currentpage = 3 Then


        End If
    End Sub

    Private Sub section1_CFSetup_cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_cancel
        ' Closes the form with Cancel; edits to configxml are never saved on this path.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub section1_CFSetup_forward(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_forward
        ' Moves forward only while the next page is within totalpages, so currentpage never goes
        ' past 2.
        If Me.currentpage + 1 <= totalpages Then
            Me.currentpage += 1
            Me.loadSetupPage()
        End If
    End Sub

    Private Sub section1_CFSetup_ok(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CFSetup_ok
        Try

            ' The YESNO prompt must return DialogResult.OK before anything is written. Otherwise
            ' the form stays open with its edits still in memory.
            If CF_systemDisplayDialog(centrafuse.Plugins.CF_Dialogs.YESNO, "Save") = DialogResult.OK Then
                'write the files
                configxml.Save(FullScreenProgramm.Full_Screen_Programm.GetInstance.ConfigPath)
                ' Set only after the save succeeds; if Save throws, the catch runs and the form
                ' stays open.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch excpt As Exception
            ' Unlike the other handlers, this one reports failures through the host's error log
            ' instead of swallowing them.
            centrafuse.Plugins.CFTools.writeError(excpt.Message, excpt.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Must be called after construction to build the controls and show page 1. The OK and CANCEL
    ''' captions are set last, after loadSetupPage.
    ''' </summary>
    Public Sub setupSection()
        Me.buildSetup()
        Me.loadSetupPage()
        Me.CF_updateButtonText("OK", "ОК")
        Me.CF_updateButtonText("CANCEL", "CANCEL")
    End Sub
End Class
End Namespace
