' About window menu: one item closes the form, one starts an e-mail through Contact.SendEMail, and
' one opens the vendor support site through Contact.GotoWeb. On load, both contact items are
' enabled only when Internet.IsInternetAccessible returns True for a fixed host.
Imports OBVOTIX.Shared.Net
Public Class frmAbout

    Private Sub mnuAppFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAppFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuAppHelpEMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAppHelpEMail.Click
        ' The wait cursor stays up for the whole blocking call and is reset afterwards.
        Me.Cursor = Cursors.WaitCursor
        Contact.SendEMail()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub mnuAppHelpOnlineSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAppHelpOnlineSupport.Click
        Me.Cursor = Cursors.WaitCursor
        Contact.GotoWeb("http://www.vendor-support.example")
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The same reachability check runs once per menu item, so it is made twice on load.
        mnuAppHelpEMail.Enabled = Internet.IsInternetAccessible("www.google.com")
        mnuAppHelpOnlineSupport.Enabled = Internet.IsInternetAccessible("www.google.com")
    End Sub
End Class
