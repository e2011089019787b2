<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSimpleYesNoPrompt
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblConfirmationMessage1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSimpleYesNoPrompt))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.txtConfirmationMessage = New C1.Win.C1Input.C1TextBox()
        Me.lblConfirmationMessage1 = New System.Windows.Forms.Label()
        Me.cmdYes = New C1.Win.C1Input.C1Button()
        Me.cmdNo = New C1.Win.C1Input.C1Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.cmdOkOnly = New C1.Win.C1Input.C1Button()
        Me.Frame1.SuspendLayout()
        CType(Me.txtConfirmationMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOkOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Frame1.Controls.Add(Me.txtConfirmationMessage)
        Me.Frame1.Controls.Add(Me.lblConfirmationMessage1)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(13, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(380, 154)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        '
        'txtConfirmationMessage
        '
        Me.txtConfirmationMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtConfirmationMessage.Location = New System.Drawing.Point(6, 14)
        Me.txtConfirmationMessage.Multiline = True
        Me.txtConfirmationMessage.Name = "txtConfirmationMessage"
        Me.txtConfirmationMessage.Size = New System.Drawing.Size(366, 133)
        Me.txtConfirmationMessage.TabIndex = 4
        Me.txtConfirmationMessage.Tag = Nothing
        Me.txtConfirmationMessage.TextDetached = True
        Me.txtConfirmationMessage.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.txtConfirmationMessage.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblConfirmationMessage1
        '
        Me.lblConfirmationMessage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblConfirmationMessage1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConfirmationMessage1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfirmationMessage1.ForeColor = System.Drawing.Color.Black
        Me.lblConfirmationMessage1.Location = New System.Drawing.Point(3, 13)
        Me.lblConfirmationMessage1.Name = "lblConfirmationMessage1"
        Me.lblConfirmationMessage1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblConfirmationMessage1.Size = New System.Drawing.Size(235, 24)
        Me.lblConfirmationMessage1.TabIndex = 3
        Me.lblConfirmationMessage1.Text = "Are you sure you want to send this email?"
        Me.lblConfirmationMessage1.Visible = False
        '
        'cmdYes
        '
        Me.cmdYes.AutoSize = True
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdYes.Location = New System.Drawing.Point(100, 165)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(92, 23)
        Me.cmdYes.TabIndex = 3
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        Me.cmdYes.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdNo
        '
        Me.cmdNo.AutoSize = True
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNo.Location = New System.Drawing.Point(220, 165)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(92, 23)
        Me.cmdNo.TabIndex = 4
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        Me.cmdNo.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.ResizeFonts = False
        '
        'cmdOkOnly
        '
        Me.cmdOkOnly.AutoSize = True
        Me.cmdOkOnly.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdOkOnly.Location = New System.Drawing.Point(159, 165)
        Me.cmdOkOnly.Name = "cmdOkOnly"
        Me.cmdOkOnly.Size = New System.Drawing.Size(92, 23)
        Me.cmdOkOnly.TabIndex = 5
        Me.cmdOkOnly.Text = "&Ok"
        Me.cmdOkOnly.UseVisualStyleBackColor = True
        Me.cmdOkOnly.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frmSimpleYesNoPrompt
        '
        Me.AcceptButton = Me.cmdNo
        Me.C1SizerLight1.SetAutoResize(Me, True)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdNo
        Me.ClientSize = New System.Drawing.Size(407, 201)
        Me.Controls.Add(Me.cmdOkOnly)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSimpleYesNoPrompt"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Safeguard Send"
        Me.Frame1.ResumeLayout(False)
        CType(Me.txtConfirmationMessage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOkOnly, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents cmdYes As C1.Win.C1Input.C1Button
	Friend WithEvents cmdNo As C1.Win.C1Input.C1Button
	Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
	Friend WithEvents cmdOkOnly As C1.Win.C1Input.C1Button
    Friend WithEvents txtConfirmationMessage As C1.Win.C1Input.C1TextBox
#End Region 
End Class
