' Stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.Runtime). AutoCAD is the host program that loads
' the plug-in; it is not rebuilt here, and this holds only what the plug-in calls.

Namespace Global.Autodesk.AutoCAD.Runtime

    Public Enum CommandFlags
        Session
    End Enum

    ''' <summary>Names the command that runs the method it marks.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub

        Public ReadOnly Property GlobalName As String
    End Class

    ''' <summary>The error the API raises, here for a file that is no drawing.</summary>
    Public Class Exception
        Inherits System.Exception

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
