' Stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.ApplicationServices and EditorInput). AutoCAD is
' the host program that loads the plug-in; it is not rebuilt here, and this holds only what the
' plug-in calls. Its documents are the drawings the stand-in host (Host.vb) has open.
Imports System.Windows.Forms

Namespace Global.Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application

        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollection
        ' Open documents keep their files locked, as AutoCAD does, until the host ends.
        Private ReadOnly documents As New List(Of Document) From {New Document("Drawing1.dwg")}

        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Return documents(documents.Count - 1)
            End Get
        End Property

        ''' <summary>Opens a drawing and makes it the active document.</summary>
        Public Function Open(fileName As String, forReadOnly As Boolean) As Document
            documents.Add(New Document(fileName))
            Return MdiActiveDocument
        End Function
    End Class

    Public Class Document
        ''' <summary>Command strings queued with SendStringToExecute, for the host to run.</summary>
        Friend Shared ReadOnly Queued As New Queue(Of String)
        Private ReadOnly lock As FileStream

        Friend Sub New(fileName As String)
            Name = Path.GetFullPath(fileName)
            If File.Exists(Name) Then lock = File.Open(Name, FileMode.Open, FileAccess.Read, FileShare.Read)
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Editor As New EditorInput.Editor

        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Queued.Enqueue(command)
        End Sub
    End Class

End Namespace

Namespace Global.Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

End Namespace

Namespace Global.Autodesk.AutoCAD.EditorInput

    Public Class Editor

        ''' <summary>Writes to the command line.</summary>
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class

End Namespace
