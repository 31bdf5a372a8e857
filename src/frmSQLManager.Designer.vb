<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSQLManager
    Inherits System.Windows.Forms.Form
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
    Public WithEvents tmrDuration As System.Windows.Forms.Timer

	Public FileDlgOpen As System.Windows.Forms.OpenFileDialog
    Public FileDlgSave As System.Windows.Forms.SaveFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSQLManager))
        Me.tmrDuration = New System.Windows.Forms.Timer(Me.components)
        Me.FileDlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.FileDlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.tlbTools = New System.Windows.Forms.ToolStrip()
        Me.sbStatus = New System.Windows.Forms.StatusStrip()
        Me.message = New System.Windows.Forms.ToolStripStatusLabel()
        Me.records = New System.Windows.Forms.ToolStripStatusLabel()
        Me.durations = New System.Windows.Forms.ToolStripStatusLabel()
        Me.splitSQL = New System.Windows.Forms.SplitContainer()
        Me.txQuery = New System.Windows.Forms.TextBox()
        Me.txResult = New System.Windows.Forms.TextBox()
        Me.dgResult = New System.Windows.Forms.DataGridView()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Open = New System.Windows.Forms.ToolStripButton()
        Me.Save = New System.Windows.Forms.ToolStripButton()
        Me.Run = New System.Windows.Forms.ToolStripButton()
        Me.Break = New System.Windows.Forms.ToolStripButton()
        Me.Find = New System.Windows.Forms.ToolStripButton()
        Me.FindNext = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.tlbTools.SuspendLayout()
        Me.sbStatus.SuspendLayout()
        CType(Me.splitSQL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitSQL.Panel1.SuspendLayout()
        Me.splitSQL.Panel2.SuspendLayout()
        Me.splitSQL.SuspendLayout()
        CType(Me.dgResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrDuration
        '
        Me.tmrDuration.Interval = 1000
        '
        'tlbTools
        '
        Me.tlbTools.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tlbTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Open, Me.Save, Me.Run, Me.Break, Me.Find, Me.FindNext})
        Me.tlbTools.Location = New System.Drawing.Point(0, 0)
        Me.tlbTools.Name = "tlbTools"
        Me.tlbTools.Size = New System.Drawing.Size(724, 27)
        Me.tlbTools.TabIndex = 2
        '
        'sbStatus
        '
        Me.sbStatus.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.sbStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.message, Me.records, Me.durations})
        Me.sbStatus.Location = New System.Drawing.Point(0, 508)
        Me.sbStatus.Name = "sbStatus"
        Me.sbStatus.Padding = New System.Windows.Forms.Padding(1, 0, 19, 0)
        Me.sbStatus.Size = New System.Drawing.Size(724, 29)
        Me.sbStatus.TabIndex = 3
        Me.sbStatus.Text = "StatusStrip1"
        '
        'message
        '
        Me.message.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.message.Name = "message"
        Me.message.Size = New System.Drawing.Size(575, 24)
        Me.message.Spring = True
        Me.message.Text = "Message pane"
        '
        'records
        '
        Me.records.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.records.Name = "records"
        Me.records.Size = New System.Drawing.Size(69, 24)
        Me.records.Text = "Records:"
        '
        'durations
        '
        Me.durations.AutoSize = False
        Me.durations.Name = "durations"
        Me.durations.Size = New System.Drawing.Size(60, 24)
        Me.durations.Text = "00:00:00"
        '
        'splitSQL
        '
        Me.splitSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitSQL.Location = New System.Drawing.Point(0, 27)
        Me.splitSQL.Name = "splitSQL"
        Me.splitSQL.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitSQL.Panel1
        '
        Me.splitSQL.Panel1.Controls.Add(Me.txQuery)
        '
        'splitSQL.Panel2
        '
        Me.splitSQL.Panel2.Controls.Add(Me.txResult)
        Me.splitSQL.Panel2.Controls.Add(Me.dgResult)
        Me.splitSQL.Size = New System.Drawing.Size(724, 481)
        Me.splitSQL.SplitterDistance = 229
        Me.splitSQL.SplitterWidth = 5
        Me.splitSQL.TabIndex = 4
        '
        'txQuery
        '
        Me.txQuery.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txQuery.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txQuery.Location = New System.Drawing.Point(0, 0)
        Me.txQuery.Margin = New System.Windows.Forms.Padding(4)
        Me.txQuery.Multiline = True
        Me.txQuery.Name = "txQuery"
        Me.txQuery.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txQuery.Size = New System.Drawing.Size(724, 229)
        Me.txQuery.TabIndex = 0
        '
        'txResult
        '
        Me.txResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txResult.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txResult.Location = New System.Drawing.Point(0, 0)
        Me.txResult.Margin = New System.Windows.Forms.Padding(4)
        Me.txResult.Multiline = True
        Me.txResult.Name = "txResult"
        Me.txResult.Size = New System.Drawing.Size(724, 247)
        Me.txResult.TabIndex = 1
        '
        'dgResult
        '
        Me.dgResult.AllowUserToAddRows = False
        Me.dgResult.AllowUserToDeleteRows = False
        Me.dgResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgResult.Location = New System.Drawing.Point(0, 0)
        Me.dgResult.Name = "dgResult"
        Me.dgResult.ReadOnly = True
        Me.dgResult.RowHeadersWidth = 30
        Me.dgResult.RowTemplate.Height = 24
        Me.dgResult.Size = New System.Drawing.Size(724, 247)
        Me.dgResult.TabIndex = 0
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(111, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'Open
        '
        Me.Open.Image = My.Resources.Resources.folder_action_open
        Me.Open.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Open.Name = "Open"
        Me.Open.Size = New System.Drawing.Size(123, 24)
        Me.Open.Text = "&Open(Ctrl+O)"
        '
        'Save
        '
        Me.Save.Image = My.Resources.Resources.save
        Me.Save.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Save.Name = "Save"
        Me.Save.Size = New System.Drawing.Size(115, 24)
        Me.Save.Text = "&Save(Ctrl+S)"
        '
        'Run
        '
        Me.Run.Image = My.Resources.Resources.database_control_play
        Me.Run.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Run.Name = "Run"
        Me.Run.Size = New System.Drawing.Size(83, 24)
        Me.Run.Text = "Run(F5)"
        '
        'Break
        '
        Me.Break.Image = My.Resources.Resources._stop
        Me.Break.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Break.Name = "Break"
        Me.Break.Size = New System.Drawing.Size(124, 24)
        Me.Break.Text = "Break(Ctrl+Q)"
        '
        'Find
        '
        Me.Find.Image = My.Resources.Resources.search
        Me.Find.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Find.Name = "Find"
        Me.Find.Size = New System.Drawing.Size(111, 24)
        Me.Find.Text = "Find(Ctrl+F)"
        '
        'FindNext
        '
        Me.FindNext.Image = My.Resources.Resources.search_right1
        Me.FindNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindNext.Name = "FindNext"
        Me.FindNext.Size = New System.Drawing.Size(118, 24)
        Me.FindNext.Text = "Find next(F3)"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'frmSQLManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(724, 537)
        Me.Controls.Add(Me.splitSQL)
        Me.Controls.Add(Me.sbStatus)
        Me.Controls.Add(Me.tlbTools)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSQLManager"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "SQL Manager"
        Me.tlbTools.ResumeLayout(False)
        Me.tlbTools.PerformLayout()
        Me.sbStatus.ResumeLayout(False)
        Me.sbStatus.PerformLayout()
        Me.splitSQL.Panel1.ResumeLayout(False)
        Me.splitSQL.Panel1.PerformLayout()
        Me.splitSQL.Panel2.ResumeLayout(False)
        Me.splitSQL.Panel2.PerformLayout()
        CType(Me.splitSQL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitSQL.ResumeLayout(False)
        CType(Me.dgResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlbTools As System.Windows.Forms.ToolStrip
    Friend WithEvents Open As System.Windows.Forms.ToolStripButton
    Friend WithEvents Save As System.Windows.Forms.ToolStripButton
    Friend WithEvents sbStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents splitSQL As System.Windows.Forms.SplitContainer
    Friend WithEvents txQuery As System.Windows.Forms.TextBox
    Friend WithEvents dgResult As System.Windows.Forms.DataGridView
    Friend WithEvents txResult As System.Windows.Forms.TextBox
    Friend WithEvents message As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents records As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents durations As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Run As System.Windows.Forms.ToolStripButton
    Friend WithEvents Break As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Find As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindNext As System.Windows.Forms.ToolStripButton
#End Region
End Class
