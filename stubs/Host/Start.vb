' Stand-in for the host program: its short start. It opens a home window, loads the plug-in from
' plugins\FSProgramm2\Plugin.dll as the host loads plug-ins, and answers the plug-in's commands
' and dialogs. Run it in a run folder that stubs/layout.sh lays out; stubs/start.sh does both.
Imports System.Reflection
Imports centrafuse.Plugins

Namespace Host

    Public Module Start

        Public Home As Form
        Public Plugin As CFPlugin
        ''' <summary>
        ''' Where CFPlugin.CF_systemCommand and CF_systemDisplayDialog go.
        ''' </summary>
        Public SystemCommand As Action(Of CF_Actions, String) = AddressOf Command
        Public DisplayDialog As Func(Of CF_Dialogs, String, DialogResult) = AddressOf ShowMessage

        <STAThread()>
        Public Sub Main()
            AddHandler Application.ThreadException, AddressOf LogError
            Home = New Form With {.Text = "Home", .ClientSize = New Size(800, 480)}
            Plugin = LoadPlugin("plugins\FSProgramm2\Plugin.dll")
            Plugin.MainForm = Home
            Plugin.CF_pluginInit()
            AddButton(Plugin.CF_pluginDisplayName, Sub() Plugin.CF_pluginShow())
            AddButton("Setup", Sub() Plugin.CF_pluginShowSetup())
            AddButton("Exit", Sub() Home.Close())
            AddHandler Home.FormClosing, Sub() Plugin.CF_pluginClose()
            Application.Run(Home)
        End Sub

        Public Sub LogError(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
            CFTools.writeError(e.Exception.ToString)
        End Sub

        ''' <summary>
        ''' Loads the plug-in's DLL and creates the CFPlugin class that it holds.
        ''' </summary>
        Public Function LoadPlugin(ByVal path As String) As CFPlugin
            For Each pluginType As Type In Assembly.LoadFrom(path).GetTypes()
                If pluginType.IsSubclassOf(GetType(CFPlugin)) Then Return CType(Activator.CreateInstance(pluginType), CFPlugin)
            Next
            Return Nothing
        End Function

        Private Sub AddButton(ByVal text As String, ByVal click As Action)
            Dim button As New Button With {.Text = text, .Width = 240, .Height = 60, .Left = 280, .Top = 40 + Home.Controls.Count * 80}
            AddHandler button.Click, Sub() click()
            Home.Controls.Add(button)
        End Sub

        Private Sub Command(ByVal action As CF_Actions, ByVal param As String)
            Select Case action
                Case CF_Actions.CF_ACTION_GOHOME
                    Home.Show()
                    Home.Activate()
                Case CF_Actions.CF_ACTION_SHOWPLUGIN
                    If Plugin.CF_pluginName = param Then Plugin.CF_pluginShow()
                Case CF_Actions.CF_ACTION_BEEP
                    Console.Beep()
            End Select
        End Sub

        ''' <summary>
        ''' A message box; its OK or Yes answers DialogResult.OK.
        ''' </summary>
        Private Function ShowMessage(ByVal dialog As CF_Dialogs, ByVal text As String) As DialogResult
            Dim buttons As MessageBoxButtons = If(dialog = CF_Dialogs.YESNO, MessageBoxButtons.YesNo, MessageBoxButtons.OK)
            Dim answer As DialogResult = MessageBox.Show(text, Home.Text, buttons)
            If answer = DialogResult.Yes Then Return DialogResult.OK
            Return answer
        End Function

    End Module

End Namespace
