Namespace ElnetoShared

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class frmUpgradeCheckComplete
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
            Me.lblInstructions = New System.Windows.Forms.Label()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblInstructions
            '
            Me.lblInstructions.Location = New System.Drawing.Point(12, 12)
            Me.lblInstructions.Name = "lblInstructions"
            Me.lblInstructions.Size = New System.Drawing.Size(360, 50)
            Me.lblInstructions.TabIndex = 1
            '
            'btnOK
            '
            Me.btnOK.Location = New System.Drawing.Point(297, 70)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 0
            Me.btnOK.Text = "OK"
            '
            'frmUpgradeCheckComplete
            '
            Me.AcceptButton = Me.btnOK
            Me.ClientSize = New System.Drawing.Size(384, 105)
            Me.Controls.Add(Me.lblInstructions)
            Me.Controls.Add(Me.btnOK)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmUpgradeCheckComplete"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Upgrade Check"
            Me.TopMost = True
            Me.ResumeLayout(False)

        End Sub

        Public WithEvents lblInstructions As System.Windows.Forms.Label
        Friend WithEvents btnOK As System.Windows.Forms.Button

    End Class

End Namespace
