<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSQLdb
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        isInitialized = True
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
    Private components As System.ComponentModel.IContainer
    Public WithEvents cmbServer As System.Windows.Forms.ComboBox
    Public WithEvents txPassword As System.Windows.Forms.TextBox
    Public WithEvents txUser As System.Windows.Forms.TextBox
    Public WithEvents DBList As System.Windows.Forms.ListBox
    Public WithEvents lblServer As System.Windows.Forms.Label
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUser As System.Windows.Forms.Label
#End Region
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbServer = New System.Windows.Forms.ComboBox
        Me.txPassword = New System.Windows.Forms.TextBox
        Me.txUser = New System.Windows.Forms.TextBox
        Me.cmdCancel = New Mellaria.SAF.SAFCompNET.SAFIButton()
        Me.cmdOK = New Mellaria.SAF.SAFCompNET.SAFIButton()
        Me.DBList = New System.Windows.Forms.ListBox
        Me.cmdShow = New Mellaria.SAF.SAFCompNET.SAFIButton()
        Me.lblServer = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmbServer
        '
        Me.cmbServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbServer.BackColor = System.Drawing.SystemColors.Window
        Me.cmbServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.cmbServer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbServer.Location = New System.Drawing.Point(100, 10)
        Me.cmbServer.Name = "cmbServer"
        Me.cmbServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbServer.Size = New System.Drawing.Size(173, 25)
        Me.cmbServer.TabIndex = 1
        Me.cmbServer.Text = "cmbServer"
        '
        'txPassword
        '
        Me.txPassword.AcceptsReturn = True
        Me.txPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.txPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txPassword.Location = New System.Drawing.Point(99, 90)
        Me.txPassword.MaxLength = 0
        Me.txPassword.Name = "txPassword"
        Me.txPassword.PasswordChar = "*"c
        Me.txPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txPassword.Size = New System.Drawing.Size(173, 24)
        Me.txPassword.TabIndex = 5
        Me.txPassword.Text = "txPassword"
        Me.txPassword.UseSystemPasswordChar = True
        '
        'txUser
        '
        Me.txUser.AcceptsReturn = True
        Me.txUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txUser.BackColor = System.Drawing.SystemColors.Window
        Me.txUser.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.txUser.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txUser.Location = New System.Drawing.Point(99, 50)
        Me.txUser.MaxLength = 0
        Me.txUser.Name = "txUser"
        Me.txUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txUser.Size = New System.Drawing.Size(173, 24)
        Me.txUser.TabIndex = 3
        Me.txUser.Text = "txUser"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(290, 270)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(92, 29)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(190, 270)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(92, 29)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'DBList
        '
        Me.DBList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DBList.BackColor = System.Drawing.SystemColors.Window
        Me.DBList.Cursor = System.Windows.Forms.Cursors.Default
        Me.DBList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DBList.IntegralHeight = False
        Me.DBList.ItemHeight = 17
        Me.DBList.Location = New System.Drawing.Point(20, 130)
        Me.DBList.Name = "DBList"
        Me.DBList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DBList.Size = New System.Drawing.Size(362, 128)
        Me.DBList.TabIndex = 7
        '
        'cmdShow
        '
        Me.cmdShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShow.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShow.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.cmdShow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShow.Location = New System.Drawing.Point(290, 89)
        Me.cmdShow.Name = "cmdShow"
        Me.cmdShow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShow.Size = New System.Drawing.Size(92, 29)
        Me.cmdShow.TabIndex = 6
        Me.cmdShow.Text = "cmdShow"
        Me.cmdShow.UseVisualStyleBackColor = True
        '
        'lblServer
        '
        Me.lblServer.BackColor = System.Drawing.Color.Transparent
        Me.lblServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.lblServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServer.Location = New System.Drawing.Point(9, 14)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServer.Size = New System.Drawing.Size(81, 26)
        Me.lblServer.TabIndex = 0
        Me.lblServer.Text = "lblServer"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(20, 94)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(70, 26)
        Me.lblPassword.TabIndex = 4
        Me.lblPassword.Text = "lblPassword"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUser
        '
        Me.lblUser.BackColor = System.Drawing.Color.Transparent
        Me.lblUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(186, Byte))
        Me.lblUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUser.Location = New System.Drawing.Point(20, 54)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUser.Size = New System.Drawing.Size(70, 26)
        Me.lblUser.TabIndex = 2
        Me.lblUser.Text = "lblUser"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmSQLdb
        '
        Me.AcceptButton = Me.cmdShow
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(402, 315)
        Me.Controls.Add(Me.cmbServer)
        Me.Controls.Add(Me.txPassword)
        Me.Controls.Add(Me.txUser)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.DBList)
        Me.Controls.Add(Me.cmdShow)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUser)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(5, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(420, 360)
        Me.Name = "frmSQLdb"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSQLdb"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As Mellaria.SAF.SAFCompNET.SAFIButton
    Public WithEvents cmdOK As Mellaria.SAF.SAFCompNET.SAFIButton
    Public WithEvents cmdShow As Mellaria.SAF.SAFCompNET.SAFIButton
End Class
