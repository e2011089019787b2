Namespace ElnetoShared

    ''' <summary>Tells that the upgrade check is over; the caller sets its title and lblInstructions.</summary>
    Public Class frmUpgradeCheckComplete

        Private Sub frmUpgradeCheckComplete_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            CYSUtil.YSUtil_SetTheme(Me)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            Close()
        End Sub

    End Class

End Namespace
