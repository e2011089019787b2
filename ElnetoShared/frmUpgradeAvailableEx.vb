Namespace ElnetoShared

    ''' <summary>
    ''' Shows the upgrade server's message. With UpgradeAvailable it asks whether to upgrade now (Yes or
    ''' No as the dialog result); without, it only informs (one OK button).
    ''' </summary>
    Public Class frmUpgradeAvailableEx

        Public Property UpgradeAvailable As Boolean

        Private Sub frmUpgradeAvailableEx_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            CYSUtil.YSUtil_SetTheme(Me)
            If UpgradeAvailable Then
                Text = "Upgrade Available"
                lblQuestion.Text = "Do you want to download and install the upgrade now?"
            Else
                Text = "Upgrade Check"
                lblQuestion.Text = ""
                btnYes.Visible = False
                btnNo.Text = "OK"
            End If
            txtMessage.Select(0, 0)
        End Sub

    End Class

End Namespace
