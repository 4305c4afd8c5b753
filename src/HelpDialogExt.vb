''' <summary>
''' A dialog that shows the application version when it loads and closes with OK or Cancel as its
''' result. Each link label opens a web page in a browser. Every link handler marks its label
''' visited before it starts that browser.
''' </summary>
Public Class HelpDialogExt

    Private Sub Help_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblVersion.Text = "App Version: " + _
            String.Format("{0}", My.Application.Info.Version.ToString)
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before Close lets a caller of ShowDialog read OK once the form is
        ' gone.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel is set before Close so ShowDialog returns Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub linkMELMEVEX_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkMELMEVEX.LinkClicked
        ' LinkVisited is set first, so the visited colour shows even if the start below throws.
        Me.linkMELMEVEX.LinkVisited = True
        ' The browser executable is started by name with the address as its argument, rather than
        ' through the system's default handler.
        System.Diagnostics.Process.Start("IExplore", "http://www.sampleengineering.example")
    End Sub
    Private Sub linkExchange_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkExchange.LinkClicked
        Me.linkExchange.LinkVisited = True
        System.Diagnostics.Process.Start("IExplore", "http://apps.exchange.autodesk.com/CIV3D/list/search?facet=author/Sample+Engineering+Group")
    End Sub
    Private Sub linkFacebook_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkFacebook.LinkClicked
        Me.linkFacebook.LinkVisited = True
        System.Diagnostics.Process.Start("IExplore", "https://www.facebook.com/SampleEngineeringGroup")
    End Sub
    Private Sub linkLinkedIn_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLinkedIn.LinkClicked
        Me.linkLinkedIn.LinkVisited = True
        System.Diagnostics.Process.Start("IExplore", "http://www.linkedin.com/company/sample-engineering-group")
    End Sub

    ''' <summary>
    ''' Follows the same visited-then-launch order as the other link handlers.
    ''' </summary>
    Private Sub linkYouTube_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkYouTube.LinkClicked
        Me.linkYouTube.LinkVisited = True
        System.Diagnostics.Process.Start("IExplore", "http://www.youtube.com/user/sampleuser")
    End Sub
End Class
