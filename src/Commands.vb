Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The command that opens the load status dialog.
''' </summary>
Public Class Commands

    <CommandMethod("MELMEVEX_XREFLoadStatus", CommandFlags.Session)> _
    Public Sub LoadStatus()
        Using LoadForm As New OpenDialogFull
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(LoadForm)
        End Using
    End Sub

End Class
