Namespace ElnetoShared

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class frmUpgradeAvailableEx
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
            Me.txtMessage = New System.Windows.Forms.TextBox()
            Me.lblQuestion = New System.Windows.Forms.Label()
            Me.btnYes = New System.Windows.Forms.Button()
            Me.btnNo = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'txtMessage
            '
            Me.txtMessage.Location = New System.Drawing.Point(12, 12)
            Me.txtMessage.Multiline = True
            Me.txtMessage.Name = "txtMessage"
            Me.txtMessage.ReadOnly = True
            Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.txtMessage.Size = New System.Drawing.Size(400, 110)
            Me.txtMessage.TabIndex = 3
            '
            'lblQuestion
            '
            Me.lblQuestion.Location = New System.Drawing.Point(12, 130)
            Me.lblQuestion.Name = "lblQuestion"
            Me.lblQuestion.Size = New System.Drawing.Size(400, 20)
            Me.lblQuestion.TabIndex = 2
            '
            'btnYes
            '
            Me.btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes
            Me.btnYes.Location = New System.Drawing.Point(256, 158)
            Me.btnYes.Name = "btnYes"
            Me.btnYes.Size = New System.Drawing.Size(75, 23)
            Me.btnYes.TabIndex = 0
            Me.btnYes.Text = "Yes"
            '
            'btnNo
            '
            Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.No
            Me.btnNo.Location = New System.Drawing.Point(337, 158)
            Me.btnNo.Name = "btnNo"
            Me.btnNo.Size = New System.Drawing.Size(75, 23)
            Me.btnNo.TabIndex = 1
            Me.btnNo.Text = "No"
            '
            'frmUpgradeAvailableEx
            '
            Me.CancelButton = Me.btnNo
            Me.ClientSize = New System.Drawing.Size(424, 193)
            Me.Controls.Add(Me.txtMessage)
            Me.Controls.Add(Me.lblQuestion)
            Me.Controls.Add(Me.btnYes)
            Me.Controls.Add(Me.btnNo)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmUpgradeAvailableEx"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Upgrade Available"
            Me.TopMost = True
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Public WithEvents txtMessage As System.Windows.Forms.TextBox
        Friend WithEvents lblQuestion As System.Windows.Forms.Label
        Friend WithEvents btnYes As System.Windows.Forms.Button
        Friend WithEvents btnNo As System.Windows.Forms.Button

    End Class

End Namespace
