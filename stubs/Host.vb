' Stand-in for the AutoCAD host program: it loads the built plug-in as NETLOAD does, takes command
' names at its "Command:" prompt and runs the plug-in's CommandMethod of that name, then each
' command string the plug-in queued with SendStringToExecute. It ends at QUIT or at the end of input.
' Usage: AutoCADStandIn.exe ObnoRex.dll [drawing.dwg]
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Public Module Host

    <STAThread>
    Public Sub Main(args As String())
        Dim plugin As Assembly = Assembly.LoadFrom(args(0))
        Dim docs As DocumentCollection = Core.Application.DocumentManager
        If args.Length > 1 Then docs.Open(args(1), False)
        Dim shown As Document = Nothing
        Do
            If docs.MdiActiveDocument IsNot shown Then
                shown = docs.MdiActiveDocument
                Console.WriteLine(vbLf & "Active drawing: " & shown.Name)
            End If
            Console.Write(vbLf & "Command: ")
            Dim typed As String = Console.ReadLine()
            If typed Is Nothing OrElse typed.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
            Execute(plugin, typed)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>Runs a command of the plug-in, then the commands it queued, in turn.</summary>
    Public Sub Execute(plugin As Assembly, command As String)
        Document.Queued.Enqueue(command)
        Do While Document.Queued.Count > 0
            Dim name As String = Document.Queued.Dequeue().Trim()
            If name = "" Then Continue Do
            Dim method As MethodInfo = (From type In plugin.GetTypes() From m In type.GetMethods()
                                        Let named = CType(Attribute.GetCustomAttribute(m, GetType(CommandMethodAttribute)), CommandMethodAttribute)
                                        Where named IsNot Nothing AndAlso named.GlobalName.Equals(name, StringComparison.OrdinalIgnoreCase)
                                        Select m).FirstOrDefault()
            If method Is Nothing Then
                Console.WriteLine("Unknown command """ & name.ToUpperInvariant() & """.")
            Else
                method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            End If
        Loop
    End Sub

End Module
