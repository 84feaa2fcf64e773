Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports centrafuse.Plugins

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets the plug-in as the host stand-in loads it, from the run folder that the build
''' lays out with stubs/layout.sh, and sees what the plug-in asks of the host. Plug-in types are
''' used only in the tests' own methods, after this has loaded the plug-in's DLL.
''' </summary>
Public MustInherit Class PluginTest

    Private Shared ReadOnly RunFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "run")
    Protected Shared ReadOnly SetingPath As String = Path.Combine(RunFolder, "plugins", "FSProgramm2", "Seting.xml")
    Private Shared ReadOnly ShippedSeting As String = File.ReadAllText(SetingPath)

    Protected ReadOnly Plugin As CFPlugin
    Protected ReadOnly Commands As New List(Of CF_Actions)
    Protected ReadOnly Dialogs As New List(Of String)
    Protected DialogAnswer As DialogResult = DialogResult.OK

    Protected Sub New()
        Directory.SetCurrentDirectory(RunFolder)
        RemoveHandler Application.ThreadException, AddressOf Host.Start.LogError
        AddHandler Application.ThreadException, AddressOf Host.Start.LogError
        Host.Start.SystemCommand = Sub(action, param) Commands.Add(action)
        Host.Start.DisplayDialog = Function(dialog, text)
                                       Dialogs.Add(dialog.ToString & " " & text)
                                       Return DialogAnswer
                                   End Function
        Plugin = Host.Start.LoadPlugin("plugins\FSProgramm2\Plugin.dll")
    End Sub

    ''' <summary>
    ''' Writes the shipped Seting.xml with the given fields ("SCREEN/X", "10", ...) changed.
    ''' </summary>
    Protected Shared Sub WriteSeting(ParamArray fields() As String)
        Dim seting As New XmlDocument
        seting.LoadXml(ShippedSeting)
        For i As Integer = 0 To fields.Length - 1 Step 2
            seting.SelectSingleNode("/APPCONFIG/" & fields(i)).InnerText = fields(i + 1)
        Next
        seting.Save(SetingPath)
    End Sub

    Protected Function Init(ParamArray fields() As String) As CFPlugin
        WriteSeting(fields)
        Plugin.CF_pluginInit()
        Return Plugin
    End Function

    ''' <summary>
    ''' Raises a control's or timer's event as a click or a tick does, through its protected
    ''' OnClick or OnTick.
    ''' </summary>
    Protected Shared Sub Raise(ByVal target As Object, ByVal method As String)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs the steps one a timer tick in the dialogs that the test opens next; the next step is
    ''' timed before one runs, as a step may open a dialog and wait in it. Then any dialog still
    ''' open is closed, so that a failing test ends. A new call drops what is left of the last.
    ''' </summary>
    Protected Shared Sub WhileModal(ParamArray steps() As Action)
        If PendingStep IsNot Nothing Then PendingStep.Dispose()
        Dim timer As New Timer With {.Interval = 100}
        PendingStep = timer
        AddHandler timer.Tick, Sub()
                                   timer.Dispose()
                                   If steps.Length = 0 Then
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(form) form.Modal).ToArray()
                                           dialog.DialogResult = DialogResult.Abort
                                       Next
                                   Else
                                       WhileModal(steps.Skip(1).ToArray())
                                       steps(0)()
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Private Shared PendingStep As Timer

    Protected Shared Function SetupControl(ByVal name As String) As Control
        Return Application.OpenForms.OfType(Of CFSetup).Single().Controls(name)
    End Function

    Protected Shared Sub Press(ByVal name As String)
        CType(SetupControl(name), Button).PerformClick()
    End Sub

End Class
