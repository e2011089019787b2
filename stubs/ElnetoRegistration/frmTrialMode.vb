' Stand-in for the maker's trial screen (outside code that can't be had here). It always refuses: it
' only tells that the module's trial has ended and the module is disabled; it offers no key, no
' activation and no way past it.
Imports XDMessaging

Namespace ElnetoRegistration

    Public Class frmTrialMode

        Public Property AddInId As Integer
        Public Property friendlyName As String
        Public Property AppTitle As String
        Public Property Section As String
        Public Property Engine As IXDBroadcaster
        Public Property Activation As CActivation

        Private Sub frmTrialMode_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)
            Text = friendlyName & " - Trial Ended"
            lblMessage.Text = "The trial period of " & friendlyName & " has ended, and " & friendlyName &
                " has been disabled." & vbCrLf & vbCrLf & "Its licence can't be checked on this computer."
        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
            Close()
        End Sub

    End Class

End Namespace
