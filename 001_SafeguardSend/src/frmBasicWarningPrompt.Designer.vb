<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBasicWarningPrompt
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()>
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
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
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBasicWarningPrompt))
        Me.cmdYes = New System.Windows.Forms.Button()
        Me.cmdNo = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.grdExternalRecipients = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblMessageText = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblTitleText = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.cmdOkOnly = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.grdExternalRecipients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdYes
        '
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdYes.Location = New System.Drawing.Point(117, 324)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(90, 28)
        Me.cmdYes.TabIndex = 1
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        '
        'cmdNo
        '
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdNo.Location = New System.Drawing.Point(275, 324)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(90, 28)
        Me.cmdNo.TabIndex = 0
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.grdExternalRecipients)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.lblMessageText)
        Me.GroupBox1.Controls.Add(Me.lblTitleText)
        Me.GroupBox1.Location = New System.Drawing.Point(1, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(491, 303)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        '
        'grdExternalRecipients
        '
        Me.grdExternalRecipients.AllowBigSelection = False
        Me.grdExternalRecipients.AllowSelection = False
        Me.grdExternalRecipients.AutoResize = True
        Me.grdExternalRecipients.AutoSizeMode = C1.Win.C1FlexGrid.Classic.AutoSizeSettings.flexAutoSizeRowHeight
        Me.grdExternalRecipients.Cols = 3
        Me.grdExternalRecipients.ColumnInfo = "3,0,0,0,0,95,Columns:0{ShowSparkline:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{ShowSparkline:False;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{ShowSparkline:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.grdExternalRecipients.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
        Me.grdExternalRecipients.ExtendLastCol = True
        Me.grdExternalRecipients.FixedCols = 0
        Me.grdExternalRecipients.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.grdExternalRecipients.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.grdExternalRecipients.Location = New System.Drawing.Point(50, 162)
        Me.grdExternalRecipients.Name = "grdExternalRecipients"
        Me.grdExternalRecipients.NodeClosedPicture = Nothing
        Me.grdExternalRecipients.NodeOpenPicture = Nothing
        Me.grdExternalRecipients.OutlineCol = -1
        Me.grdExternalRecipients.Rows = 5
        Me.grdExternalRecipients.Size = New System.Drawing.Size(414, 132)
        Me.grdExternalRecipients.TabIndex = 6
        Me.grdExternalRecipients.TreeColor = System.Drawing.Color.DarkGray
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 31)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(80, 86)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'lblMessageText
        '
        Me.lblMessageText.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageText.Location = New System.Drawing.Point(104, 65)
        Me.lblMessageText.Name = "lblMessageText"
        Me.lblMessageText.Size = New System.Drawing.Size(357, 93)
        Me.lblMessageText.TabIndex = 1
        Me.lblMessageText.Text = "Your email is being sent to an external recipient.  Are you sure you want to send" & _
    " this email?"
        Me.lblMessageText.UseMnemonic = True
        '
        'lblTitleText
        '
        Me.lblTitleText.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitleText.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTitleText.Location = New System.Drawing.Point(113, 26)
        Me.lblTitleText.Name = "lblTitleText"
        Me.lblTitleText.Size = New System.Drawing.Size(324, 35)
        Me.lblTitleText.TabIndex = 0
        Me.lblTitleText.Text = "External Recipient Warning"
        Me.lblTitleText.UseMnemonic = True
        '
        'cmdOkOnly
        '
        Me.cmdOkOnly.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOkOnly.Location = New System.Drawing.Point(192, 324)
        Me.cmdOkOnly.Name = "cmdOkOnly"
        Me.cmdOkOnly.Size = New System.Drawing.Size(90, 28)
        Me.cmdOkOnly.TabIndex = 29
        Me.cmdOkOnly.Text = "&Ok"
        Me.cmdOkOnly.UseVisualStyleBackColor = True
        '
        'frmBasicWarningPrompt
        '
        Me.AcceptButton = Me.cmdNo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdNo
        Me.ClientSize = New System.Drawing.Size(494, 375)
        Me.Controls.Add(Me.cmdOkOnly)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBasicWarningPrompt"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Safeguard Send"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.grdExternalRecipients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents cmdYes As System.Windows.Forms.Button
        Friend WithEvents cmdNo As System.Windows.Forms.Button
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents cmdOkOnly As System.Windows.Forms.Button
        Friend WithEvents PictureBox1 As PictureBox
        Friend WithEvents lblMessageText As C1.Win.C1SuperTooltip.C1SuperLabel
        Friend WithEvents lblTitleText As C1.Win.C1SuperTooltip.C1SuperLabel
        Friend WithEvents grdExternalRecipients As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
#End Region
    End Class
