Imports System.Data.SqlClient
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFCompNET

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SAFLogon
    Inherits SAFIForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        User = New System.Windows.Forms.TextBox()
        Password = New System.Windows.Forms.TextBox()
        CmdCancel = New System.Windows.Forms.Button()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        cmdOK = New System.Windows.Forms.Button()
        FileDlgOpen = New System.Windows.Forms.OpenFileDialog()
        ToolTip1 = New System.Windows.Forms.ToolTip(components)
        DataSource = New System.Windows.Forms.ComboBox()
        cmdBrowse = New System.Windows.Forms.Button()
        SuspendLayout()
        '
        'User
        '
        User.AcceptsReturn = True
        User.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        User.BackColor = System.Drawing.SystemColors.Window
        User.Cursor = System.Windows.Forms.Cursors.IBeam
        User.ForeColor = System.Drawing.SystemColors.WindowText
        User.Location = New System.Drawing.Point(100, 62)
        User.Name = "User"
        User.RightToLeft = System.Windows.Forms.RightToLeft.No
        User.Size = New System.Drawing.Size(280, 27)
        User.TabIndex = 9
        '
        'Password
        '
        Password.AcceptsReturn = True
        Password.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        Password.BackColor = System.Drawing.SystemColors.Window
        Password.Cursor = System.Windows.Forms.Cursors.IBeam
        Password.ForeColor = System.Drawing.SystemColors.WindowText
        Password.ImeMode = System.Windows.Forms.ImeMode.Disable
        Password.Location = New System.Drawing.Point(100, 102)
        Password.MaxLength = 0
        Password.Name = "Password"
        Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Password.RightToLeft = System.Windows.Forms.RightToLeft.No
        Password.Size = New System.Drawing.Size(280, 27)
        Password.TabIndex = 11
        Password.UseSystemPasswordChar = True
        '
        'CmdCancel
        '
        CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        CmdCancel.BackColor = System.Drawing.SystemColors.Control
        CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        CmdCancel.Location = New System.Drawing.Point(288, 147)
        CmdCancel.Margin = New System.Windows.Forms.Padding(4)
        CmdCancel.Name = "CmdCancel"
        CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        CmdCancel.Size = New System.Drawing.Size(92, 29)
        CmdCancel.TabIndex = 13
        CmdCancel.Text = "Tagasi"
        CmdCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Label1.BackColor = System.Drawing.SystemColors.Control
        Label1.Cursor = System.Windows.Forms.Cursors.Default
        Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Label1.Location = New System.Drawing.Point(22, 65)
        Label1.Name = "Label1"
        Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label1.Size = New System.Drawing.Size(70, 24)
        Label1.TabIndex = 8
        Label1.Text = "&Kasutaja:"
        Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Label2.BackColor = System.Drawing.SystemColors.Control
        Label2.Cursor = System.Windows.Forms.Cursors.Default
        Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Label2.Location = New System.Drawing.Point(22, 105)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(70, 24)
        Label2.TabIndex = 10
        Label2.Text = "&Parool:"
        Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdOK
        '
        cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        cmdOK.BackColor = System.Drawing.SystemColors.Control
        cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        cmdOK.Location = New System.Drawing.Point(183, 147)
        cmdOK.Name = "cmdOK"
        cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        cmdOK.Size = New System.Drawing.Size(92, 29)
        cmdOK.TabIndex = 12
        cmdOK.Text = "OK"
        cmdOK.UseVisualStyleBackColor = True
        '
        'DataSource
        '
        DataSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        DataSource.BackColor = System.Drawing.SystemColors.Window
        DataSource.Cursor = System.Windows.Forms.Cursors.Default
        DataSource.ForeColor = System.Drawing.SystemColors.WindowText
        DataSource.Location = New System.Drawing.Point(30, 20)
        DataSource.Margin = New System.Windows.Forms.Padding(4)
        DataSource.Name = "DataSource"
        DataSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        DataSource.Size = New System.Drawing.Size(317, 28)
        DataSource.TabIndex = 14
        DataSource.Text = "Combo1"
        '
        'cmdBrowse
        '
        cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),  _
            System.Windows.Forms.AnchorStyles)
        cmdBrowse.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        cmdBrowse.Image = My.Resources.Resources.database_find1
        cmdBrowse.Location = New System.Drawing.Point(352, 20)
        cmdBrowse.Margin = New System.Windows.Forms.Padding(4)
        cmdBrowse.Name = "cmdBrowse"
        cmdBrowse.Size = New System.Drawing.Size(28, 25)
        cmdBrowse.TabIndex = 15
        cmdBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        cmdBrowse.UseCompatibleTextRendering = True
        cmdBrowse.UseVisualStyleBackColor = True
        '
        'SAFLogon
        '
        AcceptButton = cmdOK
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        BackColor = System.Drawing.SystemColors.Control
        ClientSize = New System.Drawing.Size(407, 193)
        Controls.Add(cmdBrowse)
        Controls.Add(User)
        Controls.Add(Password)
        Controls.Add(CmdCancel)
        Controls.Add(Label1)
        Controls.Add(Label2)
        Controls.Add(cmdOK)
        Controls.Add(DataSource)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "SAFLogon"
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "Logon"
        ResumeLayout(False)
        PerformLayout()

    End Sub
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Public WithEvents Password As System.Windows.Forms.TextBox
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents FileDlgOpen As System.Windows.Forms.OpenFileDialog
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents DataSource As System.Windows.Forms.ComboBox
    Public WithEvents User As System.Windows.Forms.TextBox
End Class
