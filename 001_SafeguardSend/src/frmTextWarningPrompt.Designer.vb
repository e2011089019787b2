<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTextWarningPrompt
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTextWarningPrompt))
		Me.cmdNo = New C1.Win.C1Input.C1Button()
		Me.cmdYes = New C1.Win.C1Input.C1Button()
		Me.lblConfirmationMessage = New C1.Win.C1SuperTooltip.C1SuperLabel()
		Me.lstExternalRecipients = New C1.Win.C1List.C1List()
		Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
		CType(Me.lstExternalRecipients, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdNo
		'
		Me.cmdNo.AutoSize = True
		Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
		Me.cmdNo.Location = New System.Drawing.Point(201, 215)
		Me.cmdNo.Name = "cmdNo"
		Me.cmdNo.Size = New System.Drawing.Size(92, 23)
		Me.cmdNo.TabIndex = 10
		Me.cmdNo.Text = "&No"
		Me.cmdNo.UseVisualStyleBackColor = True
		Me.cmdNo.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'cmdYes
		'
		Me.cmdYes.AutoSize = True
		Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
		Me.cmdYes.Location = New System.Drawing.Point(81, 215)
		Me.cmdYes.Name = "cmdYes"
		Me.cmdYes.Size = New System.Drawing.Size(92, 23)
		Me.cmdYes.TabIndex = 9
		Me.cmdYes.Text = "&Yes"
		Me.cmdYes.UseVisualStyleBackColor = True
		Me.cmdYes.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'lblConfirmationMessage
		'
		Me.lblConfirmationMessage.AutoSize = True
		Me.lblConfirmationMessage.Location = New System.Drawing.Point(23, 10)
		Me.lblConfirmationMessage.Name = "lblConfirmationMessage"
		Me.lblConfirmationMessage.Size = New System.Drawing.Size(286, 19)
		Me.lblConfirmationMessage.TabIndex = 11
		Me.lblConfirmationMessage.Text = "Are you sure you want to send an email to these recipients?"
		Me.lblConfirmationMessage.UseMnemonic = True
		'
		'lstExternalRecipients
		'
		Me.lstExternalRecipients.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
		Me.lstExternalRecipients.Caption = "External Recipients"
		Me.lstExternalRecipients.ColumnHeaders = False
		Me.lstExternalRecipients.ColumnWidth = 100
		Me.lstExternalRecipients.DataMode = C1.Win.C1List.DataModeEnum.AddItem
		Me.lstExternalRecipients.DeadAreaBackColor = System.Drawing.SystemColors.ControlDark
		Me.lstExternalRecipients.EmptyRows = True
		Me.lstExternalRecipients.ExtendRightColumn = True
		Me.lstExternalRecipients.Images.Add(CType(resources.GetObject("lstExternalRecipients.Images"), System.Drawing.Image))
		Me.lstExternalRecipients.Location = New System.Drawing.Point(23, 42)
		Me.lstExternalRecipients.MatchEntryTimeout = CType(2000, Long)
		Me.lstExternalRecipients.Name = "lstExternalRecipients"
		'
		'
		'
		Me.lstExternalRecipients.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.lstExternalRecipients.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.lstExternalRecipients.PreviewInfo.ZoomFactor = 75
		Me.lstExternalRecipients.PrintInfo.PageSettings = CType(resources.GetObject("lstExternalRecipients.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.lstExternalRecipients.RowSubDividerColor = System.Drawing.Color.DarkGray
		Me.lstExternalRecipients.ShowHeaderCheckBox = False
		Me.lstExternalRecipients.Size = New System.Drawing.Size(310, 139)
		Me.lstExternalRecipients.TabIndex = 12
		Me.lstExternalRecipients.Text = "External Recipients"
		Me.lstExternalRecipients.VisualStyle = C1.Win.C1List.VisualStyle.Office2007Blue
		Me.lstExternalRecipients.PropBag = resources.GetString("lstExternalRecipients.PropBag")
		'
		'C1SizerLight1
		'
		Me.C1SizerLight1.ResizeFonts = False
		Me.C1SizerLight1.SetAutoResize(Me, True)
		'
		'frmTextWarningPrompt
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(375, 262)
		Me.Controls.Add(Me.lstExternalRecipients)
		Me.Controls.Add(Me.lblConfirmationMessage)
		Me.Controls.Add(Me.cmdNo)
		Me.Controls.Add(Me.cmdYes)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmTextWarningPrompt"
		Me.Text = "Safeguard Send Warning"
		CType(Me.lstExternalRecipients, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdNo As C1.Win.C1Input.C1Button
	Friend WithEvents cmdYes As C1.Win.C1Input.C1Button
	Friend WithEvents lblConfirmationMessage As C1.Win.C1SuperTooltip.C1SuperLabel
	Friend WithEvents lstExternalRecipients As C1.Win.C1List.C1List
	Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
#End Region 
End Class
