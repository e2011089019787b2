<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGridWarningPrompt
    Inherits System.Windows.Forms.Form 'form inherits from the .Net base class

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

    Friend WithEvents cmdNo As C1.Win.C1Input.C1Button

    Friend WithEvents cmdYes As C1.Win.C1Input.C1Button

    Public WithEvents Frame1 As System.Windows.Forms.GroupBox

    Friend WithEvents cmdOkOnly As C1.Win.C1Input.C1Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGridWarningPrompt))
        Me.cmdNo = New C1.Win.C1Input.C1Button()
        Me.cmdYes = New C1.Win.C1Input.C1Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.PBLogo = New System.Windows.Forms.PictureBox()
        Me.grdExternalRecipients = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.lblConfirmationMessage = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.cmdOkOnly = New C1.Win.C1Input.C1Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.cmdSelectAll = New C1.Win.C1Input.C1Button()
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.PBLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdExternalRecipients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOkOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdSelectAll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdNo
        '
        Me.cmdNo.AutoSize = True
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNo.Location = New System.Drawing.Point(215, 267)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(92, 23)
        Me.cmdNo.TabIndex = 0
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        Me.cmdNo.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdYes
        '
        Me.cmdYes.AutoSize = True
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdYes.Location = New System.Drawing.Point(95, 267)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(92, 23)
        Me.cmdYes.TabIndex = 1
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        Me.cmdYes.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Frame1.Controls.Add(Me.PBLogo)
        Me.Frame1.Controls.Add(Me.grdExternalRecipients)
        Me.Frame1.Controls.Add(Me.lblConfirmationMessage)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(7, 2)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(391, 261)
        Me.Frame1.TabIndex = 3
        Me.Frame1.TabStop = False
        '
        'PBLogo
        '
        Me.PBLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PBLogo.Location = New System.Drawing.Point(5, 14)
        Me.PBLogo.Name = "PBLogo"
        Me.PBLogo.Size = New System.Drawing.Size(102, 51)
        Me.PBLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PBLogo.TabIndex = 7
        Me.PBLogo.TabStop = False
        Me.PBLogo.Visible = False
        '
        'grdExternalRecipients
        '
        Me.grdExternalRecipients.ColumnInfo = resources.GetString("grdExternalRecipients.ColumnInfo")
        Me.grdExternalRecipients.Location = New System.Drawing.Point(5, 67)
        Me.grdExternalRecipients.Name = "grdExternalRecipients"
        Me.grdExternalRecipients.Rows.DefaultSize = 19
        Me.grdExternalRecipients.Size = New System.Drawing.Size(378, 174)
        Me.grdExternalRecipients.TabIndex = 6
        '
        'lblConfirmationMessage
        '
        Me.lblConfirmationMessage.Location = New System.Drawing.Point(8, 10)
        Me.lblConfirmationMessage.Name = "lblConfirmationMessage"
        Me.lblConfirmationMessage.Size = New System.Drawing.Size(378, 89)
        Me.lblConfirmationMessage.TabIndex = 8
        Me.lblConfirmationMessage.Text = "Warning: Multiple external recipients were detected on this message.  Are you sur" &
    "e you want to send this email?"
        Me.lblConfirmationMessage.UseMnemonic = True
        '
        'cmdOkOnly
        '
        Me.cmdOkOnly.AutoSize = True
        Me.cmdOkOnly.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdOkOnly.Location = New System.Drawing.Point(154, 268)
        Me.cmdOkOnly.Name = "cmdOkOnly"
        Me.cmdOkOnly.Size = New System.Drawing.Size(92, 23)
        Me.cmdOkOnly.TabIndex = 4
        Me.cmdOkOnly.Text = "&Ok"
        Me.cmdOkOnly.UseVisualStyleBackColor = True
        Me.cmdOkOnly.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.AutoSize = True
        Me.cmdSelectAll.Location = New System.Drawing.Point(7, 268)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(82, 23)
        Me.cmdSelectAll.TabIndex = 5
        Me.cmdSelectAll.Text = "Select &All"
        Me.cmdSelectAll.UseVisualStyleBackColor = True
        Me.cmdSelectAll.Visible = False
        Me.cmdSelectAll.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frmGridWarningPrompt
        '
        Me.AcceptButton = Me.cmdNo
        Me.C1SizerLight1.SetAutoResize(Me, False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdNo
        Me.ClientSize = New System.Drawing.Size(405, 304)
        Me.Controls.Add(Me.cmdSelectAll)
        Me.Controls.Add(Me.cmdOkOnly)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGridWarningPrompt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Safeguard Send Warning"
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        CType(Me.PBLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdExternalRecipients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOkOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdSelectAll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents cmdSelectAll As C1.Win.C1Input.C1Button
    Friend WithEvents grdExternalRecipients As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PBLogo As PictureBox
    Friend WithEvents lblConfirmationMessage As C1.Win.C1SuperTooltip.C1SuperLabel

End Class
