' Stand-in for the maker's trial screen (outside code that can't be had here): its layout.
Namespace ElnetoRegistration

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class frmTrialMode
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.lblMessage = New System.Windows.Forms.Label()
            Me.btnClose = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblMessage
            '
            Me.lblMessage.Location = New System.Drawing.Point(12, 12)
            Me.lblMessage.Name = "lblMessage"
            Me.lblMessage.Size = New System.Drawing.Size(360, 80)
            Me.lblMessage.TabIndex = 0
            '
            'btnClose
            '
            Me.btnClose.Location = New System.Drawing.Point(297, 100)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Size = New System.Drawing.Size(75, 23)
            Me.btnClose.TabIndex = 1
            Me.btnClose.Text = "Close"
            '
            'frmTrialMode
            '
            Me.AcceptButton = Me.btnClose
            Me.ClientSize = New System.Drawing.Size(384, 135)
            Me.Controls.Add(Me.lblMessage)
            Me.Controls.Add(Me.btnClose)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmTrialMode"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Trial Ended"
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents lblMessage As System.Windows.Forms.Label
        Friend WithEvents btnClose As System.Windows.Forms.Button

    End Class

End Namespace
