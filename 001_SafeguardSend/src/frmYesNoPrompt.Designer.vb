<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmYesNoPrompt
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
	Public WithEvents chkValidateAnySend As System.Windows.Forms.CheckBox
	Public WithEvents chkValidateBlankSubject As System.Windows.Forms.CheckBox
	Public WithEvents chkValidateNumberOfRecipients As System.Windows.Forms.CheckBox
	Public WithEvents chkValidateKeywords As System.Windows.Forms.CheckBox
	Public WithEvents chkValidateEmailAddressesDomains As System.Windows.Forms.CheckBox
	Public WithEvents chkValidateOutsideDomains As System.Windows.Forms.CheckBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmYesNoPrompt))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.Frame1 = New System.Windows.Forms.GroupBox()
Me.chkValidateAnySend = New System.Windows.Forms.CheckBox()
Me.chkValidateBlankSubject = New System.Windows.Forms.CheckBox()
Me.chkValidateNumberOfRecipients = New System.Windows.Forms.CheckBox()
Me.chkValidateKeywords = New System.Windows.Forms.CheckBox()
Me.chkValidateEmailAddressesDomains = New System.Windows.Forms.CheckBox()
Me.chkValidateOutsideDomains = New System.Windows.Forms.CheckBox()
Me.cmdNo = New C1.Win.C1Input.C1Button()
Me.cmdYes = New C1.Win.C1Input.C1Button()
Me.Frame1.SuspendLayout
Me.SuspendLayout
'
'Frame1
'
Me.Frame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.Frame1.Controls.Add(Me.chkValidateAnySend)
Me.Frame1.Controls.Add(Me.chkValidateBlankSubject)
Me.Frame1.Controls.Add(Me.chkValidateNumberOfRecipients)
Me.Frame1.Controls.Add(Me.chkValidateKeywords)
Me.Frame1.Controls.Add(Me.chkValidateEmailAddressesDomains)
Me.Frame1.Controls.Add(Me.chkValidateOutsideDomains)
Me.Frame1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame1.Location = New System.Drawing.Point(13, 10)
Me.Frame1.Name = "Frame1"
Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame1.Size = New System.Drawing.Size(339, 216)
Me.Frame1.TabIndex = 0
Me.Frame1.TabStop = false
'
'chkValidateAnySend
'
Me.chkValidateAnySend.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateAnySend.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateAnySend.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateAnySend.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateAnySend.Location = New System.Drawing.Point(8, 172)
Me.chkValidateAnySend.Name = "chkValidateAnySend"
Me.chkValidateAnySend.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateAnySend.Size = New System.Drawing.Size(326, 33)
Me.chkValidateAnySend.TabIndex = 8
Me.chkValidateAnySend.Text = "Are you sure you want to send this email?"
Me.chkValidateAnySend.UseVisualStyleBackColor = false
'
'chkValidateBlankSubject
'
Me.chkValidateBlankSubject.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateBlankSubject.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateBlankSubject.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateBlankSubject.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateBlankSubject.Location = New System.Drawing.Point(8, 140)
Me.chkValidateBlankSubject.Name = "chkValidateBlankSubject"
Me.chkValidateBlankSubject.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateBlankSubject.Size = New System.Drawing.Size(326, 33)
Me.chkValidateBlankSubject.TabIndex = 7
Me.chkValidateBlankSubject.Text = "Are you sure you want to send this email with a blank subject?"
Me.chkValidateBlankSubject.UseVisualStyleBackColor = false
'
'chkValidateNumberOfRecipients
'
Me.chkValidateNumberOfRecipients.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateNumberOfRecipients.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateNumberOfRecipients.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateNumberOfRecipients.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateNumberOfRecipients.Location = New System.Drawing.Point(8, 108)
Me.chkValidateNumberOfRecipients.Name = "chkValidateNumberOfRecipients"
Me.chkValidateNumberOfRecipients.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateNumberOfRecipients.Size = New System.Drawing.Size(326, 33)
Me.chkValidateNumberOfRecipients.TabIndex = 6
Me.chkValidateNumberOfRecipients.Text = "Are you sure you want to send this email to all these people?"
Me.chkValidateNumberOfRecipients.UseVisualStyleBackColor = false
'
'chkValidateKeywords
'
Me.chkValidateKeywords.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateKeywords.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateKeywords.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateKeywords.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateKeywords.Location = New System.Drawing.Point(8, 75)
Me.chkValidateKeywords.Name = "chkValidateKeywords"
Me.chkValidateKeywords.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateKeywords.Size = New System.Drawing.Size(326, 33)
Me.chkValidateKeywords.TabIndex = 5
Me.chkValidateKeywords.Text = "Are you sure you want to send this email with these keywords?"
Me.chkValidateKeywords.UseVisualStyleBackColor = false
'
'chkValidateEmailAddressesDomains
'
Me.chkValidateEmailAddressesDomains.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateEmailAddressesDomains.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateEmailAddressesDomains.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateEmailAddressesDomains.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateEmailAddressesDomains.Location = New System.Drawing.Point(8, 43)
Me.chkValidateEmailAddressesDomains.Name = "chkValidateEmailAddressesDomains"
Me.chkValidateEmailAddressesDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateEmailAddressesDomains.Size = New System.Drawing.Size(326, 33)
Me.chkValidateEmailAddressesDomains.TabIndex = 4
Me.chkValidateEmailAddressesDomains.Text = "Are you sure you want to send an email to these addresses?"
Me.chkValidateEmailAddressesDomains.UseVisualStyleBackColor = false
'
'chkValidateOutsideDomains
'
Me.chkValidateOutsideDomains.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.chkValidateOutsideDomains.Cursor = System.Windows.Forms.Cursors.Default
Me.chkValidateOutsideDomains.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.chkValidateOutsideDomains.ForeColor = System.Drawing.SystemColors.ControlText
Me.chkValidateOutsideDomains.Location = New System.Drawing.Point(8, 11)
Me.chkValidateOutsideDomains.Name = "chkValidateOutsideDomains"
Me.chkValidateOutsideDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.chkValidateOutsideDomains.Size = New System.Drawing.Size(326, 33)
Me.chkValidateOutsideDomains.TabIndex = 3
Me.chkValidateOutsideDomains.Text = "Are you sure you want to send this email outside the company?"
Me.chkValidateOutsideDomains.UseVisualStyleBackColor = false
'
'cmdNo
'
Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
Me.cmdNo.Location = New System.Drawing.Point(197, 240)
Me.cmdNo.Name = "cmdNo"
Me.cmdNo.Size = New System.Drawing.Size(92, 22)
Me.cmdNo.TabIndex = 2
Me.cmdNo.Text = "&No"
Me.cmdNo.UseVisualStyleBackColor = true
Me.cmdNo.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
'
'cmdYes
'
Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
Me.cmdYes.Location = New System.Drawing.Point(77, 240)
Me.cmdYes.Name = "cmdYes"
Me.cmdYes.Size = New System.Drawing.Size(92, 22)
Me.cmdYes.TabIndex = 1
Me.cmdYes.Text = "&Yes"
Me.cmdYes.UseVisualStyleBackColor = true
Me.cmdYes.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
'
'frmYesNoPrompt
'
Me.AcceptButton = Me.cmdNo
Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(241,Byte),Integer), CType(CType(250,Byte),Integer))
Me.CancelButton = Me.cmdNo
Me.ClientSize = New System.Drawing.Size(367, 276)
Me.Controls.Add(Me.cmdNo)
Me.Controls.Add(Me.cmdYes)
Me.Controls.Add(Me.Frame1)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
Me.Location = New System.Drawing.Point(3, 29)
Me.MaximizeBox = false
Me.MinimizeBox = false
Me.Name = "frmYesNoPrompt"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
Me.Text = "Safeguard Send"
Me.Frame1.ResumeLayout(false)
Me.ResumeLayout(false)

End Sub
	Friend WithEvents cmdNo As C1.Win.C1Input.C1Button
	Friend WithEvents cmdYes As C1.Win.C1Input.C1Button
#End Region 
End Class
