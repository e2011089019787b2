<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.grpInstructions = New System.Windows.Forms.GroupBox()
        Me.lblInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.grpInstructions.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpInstructions
        '
        Me.grpInstructions.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.grpInstructions.Controls.Add(Me.lblInstructions)
        Me.grpInstructions.Location = New System.Drawing.Point(10, 11)
        Me.grpInstructions.Name = "grpInstructions"
        Me.grpInstructions.Size = New System.Drawing.Size(444, 49)
        Me.grpInstructions.TabIndex = 0
        Me.grpInstructions.TabStop = False
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(13, 19)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(422, 22)
        Me.lblInstructions.TabIndex = 3
        Me.lblInstructions.Text = "Checking for upgrades....please wait"
        Me.lblInstructions.UseMnemonic = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(464, 73)
        Me.Controls.Add(Me.grpInstructions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upgrade Check"
        Me.TopMost = True
        Me.grpInstructions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents lblInstructions As C1.Win.C1SuperTooltip.C1SuperLabel

End Class
