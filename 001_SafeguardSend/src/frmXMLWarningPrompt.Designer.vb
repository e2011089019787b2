<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmXMLWarningPrompt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmXMLWarningPrompt))
        Me.cmdYes = New System.Windows.Forms.Button()
        Me.cmdNo = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.C1Editor1 = New C1.Win.C1Editor.C1Editor()
        Me.cmdOkOnly = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.C1Editor1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdYes
        '
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdYes.Location = New System.Drawing.Point(76, 270)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(90, 28)
        Me.cmdYes.TabIndex = 1
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        '
        'cmdNo
        '
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdNo.Location = New System.Drawing.Point(234, 270)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(90, 28)
        Me.cmdNo.TabIndex = 0
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.C1Editor1)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(398, 254)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        '
        'C1Editor1
        '
        Me.C1Editor1.Location = New System.Drawing.Point(4, 12)
        Me.C1Editor1.Name = "C1Editor1"
        Me.C1Editor1.Size = New System.Drawing.Size(390, 236)
        Me.C1Editor1.TabIndex = 26
        Me.C1Editor1.Xml = resources.GetString("C1Editor1.Xml")
        Me.C1Editor1.XmlExtensions = Nothing
        '
        'cmdOkOnly
        '
        Me.cmdOkOnly.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOkOnly.Location = New System.Drawing.Point(151, 270)
        Me.cmdOkOnly.Name = "cmdOkOnly"
        Me.cmdOkOnly.Size = New System.Drawing.Size(90, 28)
        Me.cmdOkOnly.TabIndex = 29
        Me.cmdOkOnly.Text = "&Ok"
        Me.cmdOkOnly.UseVisualStyleBackColor = True
        '
        'frmXMLWarningPrompt
        '
        Me.AcceptButton = Me.cmdNo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdNo
        Me.ClientSize = New System.Drawing.Size(414, 310)
        Me.Controls.Add(Me.cmdOkOnly)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmXMLWarningPrompt"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Safeguard Send"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.C1Editor1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents cmdNo As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents C1Editor1 As C1.Win.C1Editor.C1Editor
    Friend WithEvents cmdOkOnly As System.Windows.Forms.Button
End Class
