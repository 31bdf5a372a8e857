<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmMsgBox
	Inherits Mellaria.SAF.SAFCompNET.SAFIForm
	
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			Static fTerminateCalled As Boolean
			If Not fTerminateCalled Then
				fTerminateCalled = True
			End If
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents txtPromptS As System.Windows.Forms.TextBox
    Public WithEvents txtPrompt As System.Windows.Forms.TextBox
    Public WithEvents chkDontDisplay As System.Windows.Forms.CheckBox
    Public WithEvents cmdCancel As SAF.SAFCompNET.SAFIButton
    Public WithEvents cmdHelp As SAF.SAFCompNET.SAFIButton
    Public WithEvents cmdNo As SAF.SAFCompNET.SAFIButton
    Public WithEvents cmdYes As SAF.SAFCompNET.SAFIButton
    Public WithEvents lblPrompt As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.txtPromptS = New System.Windows.Forms.TextBox
		Me.txtPrompt = New System.Windows.Forms.TextBox
		Me.chkDontDisplay = New System.Windows.Forms.CheckBox
		Me.cmdCancel = New SAF.SAFCompNET.SAFIButton
		Me.cmdHelp = New SAF.SAFCompNET.SAFIButton
		Me.cmdNo = New SAF.SAFCompNET.SAFIButton
		Me.cmdYes = New SAF.SAFCompNET.SAFIButton
		Me.lblPrompt = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.txtPromptS.AcceptsReturn = True
		Me.txtPromptS.BackColor = System.Drawing.SystemColors.Control
		Me.txtPromptS.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtPromptS.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPromptS.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPromptS.Location = New System.Drawing.Point(270, 80)
		Me.txtPromptS.MaxLength = 0
		Me.txtPromptS.Multiline = True
		Me.txtPromptS.Name = "txtPromptS"
		Me.txtPromptS.ReadOnly = True
		Me.txtPromptS.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtPromptS.Size = New System.Drawing.Size(102, 22)
		Me.txtPromptS.TabIndex = 7
		Me.txtPromptS.Text = "Text1"
		Me.txtPrompt.AcceptsReturn = True
		Me.txtPrompt.BackColor = System.Drawing.SystemColors.Control
		Me.txtPrompt.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtPrompt.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPrompt.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPrompt.Location = New System.Drawing.Point(150, 40)
		Me.txtPrompt.MaxLength = 0
		Me.txtPrompt.Multiline = True
		Me.txtPrompt.Name = "txtPrompt"
		Me.txtPrompt.ReadOnly = True
		Me.txtPrompt.Size = New System.Drawing.Size(102, 22)
		Me.txtPrompt.TabIndex = 6
		Me.txtPrompt.Text = "Text1"
		Me.chkDontDisplay.BackColor = System.Drawing.Color.Transparent
		Me.chkDontDisplay.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkDontDisplay.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.chkDontDisplay.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDontDisplay.Location = New System.Drawing.Point(10, 100)
		Me.chkDontDisplay.Name = "chkDontDisplay"
		Me.chkDontDisplay.Size = New System.Drawing.Size(202, 22)
		Me.chkDontDisplay.TabIndex = 5
		Me.chkDontDisplay.Text = "chkDontDisplay"
		Me.chkDontDisplay.UseVisualStyleBackColor = True
		Me.chkDontDisplay.Visible = False
		Me.cmdCancel.BackColor = System.Drawing.Color.Transparent
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(196, 129)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(85, 27)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		Me.cmdHelp.BackColor = System.Drawing.Color.Transparent
		Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdHelp.Location = New System.Drawing.Point(289, 129)
		Me.cmdHelp.Name = "cmdHelp"
		Me.cmdHelp.Size = New System.Drawing.Size(85, 27)
		Me.cmdHelp.TabIndex = 3
		Me.cmdHelp.Text = "&Help"
		Me.cmdHelp.UseVisualStyleBackColor = False
		Me.cmdHelp.Visible = False
		Me.cmdNo.BackColor = System.Drawing.Color.Transparent
		Me.cmdNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNo.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdNo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNo.Location = New System.Drawing.Point(103, 129)
		Me.cmdNo.Name = "cmdNo"
		Me.cmdNo.Size = New System.Drawing.Size(85, 27)
		Me.cmdNo.TabIndex = 1
		Me.cmdNo.Text = "&No"
		Me.cmdNo.UseVisualStyleBackColor = False
		Me.cmdYes.BackColor = System.Drawing.Color.Transparent
		Me.cmdYes.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYes.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdYes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYes.Location = New System.Drawing.Point(10, 129)
		Me.cmdYes.Name = "cmdYes"
		Me.cmdYes.Size = New System.Drawing.Size(85, 27)
		Me.cmdYes.TabIndex = 0
		Me.cmdYes.Text = "&Yes"
		Me.cmdYes.UseVisualStyleBackColor = False
		Me.lblPrompt.AutoSize = True
		Me.lblPrompt.BackColor = System.Drawing.SystemColors.Control
		Me.lblPrompt.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPrompt.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblPrompt.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPrompt.Location = New System.Drawing.Point(73, 14)
		Me.lblPrompt.Name = "lblPrompt"
		Me.lblPrompt.Size = New System.Drawing.Size(53, 20)
		Me.lblPrompt.TabIndex = 4
		Me.lblPrompt.Text = "Label1"
		Me.lblPrompt.UseMnemonic = False
		Me.lblPrompt.Visible = False
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(390, 162)
		Me.ControlBox = False
		Me.Controls.Add(Me.txtPromptS)
		Me.Controls.Add(Me.txtPrompt)
		Me.Controls.Add(Me.chkDontDisplay)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdHelp)
		Me.Controls.Add(Me.cmdNo)
		Me.Controls.Add(Me.cmdYes)
		Me.Controls.Add(Me.lblPrompt)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(4, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMsgBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = " SAF"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
End Class
