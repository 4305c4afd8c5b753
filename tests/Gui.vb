Imports System.Reflection

' The dialogs are modal, and one window at a time takes the user's input.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the user at the stand-in host: types a command, and while a modal dialog is up answers the
''' top one on each Application.Idle. The file dialog gets Pick; a message box is read into Messages
''' and closed; the plug-in's own dialogs take the test's steps in turn.
''' </summary>
Friend Module Gui
    Public ReadOnly Messages As New List(Of String)
    Public Pick As String
    Private ReadOnly Steps As New Queue(Of Action(Of Form))
    ' The dialogs whose step is running: one of them waits on a dialog it opened, not yet shown.
    Private ReadOnly Busy As New List(Of Form)
    ' A step that failed: its dialog is closed, and the failure raised once the command is done.
    Private failure As Runtime.ExceptionServices.ExceptionDispatchInfo

    ''' <summary>Runs a command as typed at the host; returns what it wrote to the command line.</summary>
    Public Function Type(command As String, ParamArray actions As Action(Of Form)()) As String
        Messages.Clear()
        Array.ForEach(actions, AddressOf Steps.Enqueue)
        Dim commandLine As New StringWriter
        Dim console0 As TextWriter = Console.Out
        Console.SetOut(commandLine)
        AddHandler Application.Idle, AddressOf Answer
        Try
            AutoCADStandIn.Host.Execute(GetType(OpenDialogFull).Assembly, command)
        Finally
            RemoveHandler Application.Idle, AddressOf Answer
            Console.SetOut(console0)
            Steps.Clear()
        End Try
        If failure IsNot Nothing Then
            Dim raised = failure
            failure = Nothing
            raised.Throw()
        End If
        Return commandLine.ToString()
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        If top Is Nothing Then Return
        If top.GetType().Name = "MessageBoxForm" Then
            Messages.Add(top.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(top))
            top.Close()
        ElseIf TypeOf top Is OpenDialogFull OrElse TypeOf top Is HelpDialogExt Then
            If Busy.Contains(top) Then Return
            If Steps.Count > 0 Then
                Busy.Add(top)
                Try
                    Steps.Dequeue()(top)
                Catch ex As Exception
                    failure = If(failure, Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex))
                    top.Close()
                Finally
                    Busy.Remove(top)
                End Try
            Else
                Messages.Add("left open: " & top.Text)
                top.Close()
            End If
        Else
            ' Mono's file dialog: an empty "File name" box and an "Open" button.
            Find(Of ComboBox)(top, Function(box) box.Text = "").Text = Pick
            Find(Of Button)(top, Function(button) button.Text = "Open").PerformClick()
        End If
    End Sub

    Private Function Find(Of T As Control)(parent As Control, match As Func(Of T, Boolean)) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso match(child) Then Return child
            Dim inner As T = Find(child, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>A control of the plug-in's dialog, by its name.</summary>
    Public Function Part(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    Public Sub Click(form As Form, name As String)
        CType(Part(form, name), Button).PerformClick()
    End Sub

    ''' <summary>A list toolbar's button, as XREFBar1 (unloaded list) or XREFBar2 (loaded list) holds it.</summary>
    Public Sub Tool(form As Form, bar As String, name As String)
        CType(Part(form, bar), ToolStrip).Items(name).PerformClick()
    End Sub

    Public Function Items(form As Form, list As String) As String()
        Return CType(Part(form, list), ListBox).Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>Picks a drawing with "Select Drawing File to Open...".</summary>
    Public Function Choose(drawing As String) As Action(Of Form)
        Return Sub(form)
                   Pick = drawing
                   Click(form, "btn_Load")
               End Sub
    End Function

    Public Function Label(form As Form) As String
        Return Part(form, "lblDrawing").Text
    End Function

    Public Function ActiveDrawing() As String
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name
    End Function

    ''' <summary>A new folder holding stand-in drawings (name, then its lines, in a subfolder as "sub/B.dwg") and plain files.</summary>
    Public Function Folder(drawings As Dictionary(Of String, String()), ParamArray files As String()) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "obnorex-" & Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For Each entry In drawings
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, entry.Key)))
            File.WriteAllLines(Path.Combine(dir, entry.Key), {"STAND-IN DRAWING"}.Concat(entry.Value))
        Next
        For Each name As String In files
            File.WriteAllText(Path.Combine(dir, name), "")
        Next
        Return dir
    End Function

    ''' <summary>
    ''' Host.dwg with each kind and status of reference: A (holding the nested N and a missing
    ''' image), Zone unloaded, missing files, an xref whose graph name is no block name.
    ''' </summary>
    Public Function Sample() As String
        Return Folder(New Dictionary(Of String, String()) From {
            {"Host.dwg", {"XREF|A|.\A.dwg|Loaded", "XREF|Zone|Zone.dwg|Unloaded", "XREF|Gone|Gone.dwg|Loaded", "XREF|lib\Old|Old.dwg|Loaded",
                          "IMAGE|.\site.png|Loaded", "IMAGE|logo.png|Unloaded", "IMAGE|gone.png|Loaded",
                          "DWF|plan.dwf|Loaded", "PDF|spec.pdf|Unloaded", "DGN|survey.dgn|Loaded"}},
            {"A.dwg", {"XREF|N|N.dwg|Loaded", "IMAGE|inner.png|Loaded"}},
            {"Zone.dwg", {}}}, "site.png", "logo.png", "plan.dwf", "spec.pdf")
    End Function
End Module
