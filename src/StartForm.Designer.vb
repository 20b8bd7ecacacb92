<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.labelHwModel = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.labelSwVersion = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.labelSerialNumber = New System.Windows.Forms.Label()
        Me.RunTestsButton = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ButtonBrowseReportDir = New System.Windows.Forms.Button()
        Me.DataGridViewProjectList = New System.Windows.Forms.DataGridView()
        Me.ColumnProjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnReportLink = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.BackgroundWorkerStartUp = New System.ComponentModel.BackgroundWorker()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusProgress = New System.Windows.Forms.ToolStripProgressBar()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewProjectList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(50, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 1
        '
        'ExitButton
        '
        Me.ExitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ExitButton.Enabled = False
        Me.ExitButton.Location = New System.Drawing.Point(378, 412)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(91, 30)
        Me.ExitButton.TabIndex = 2
        Me.ExitButton.Text = "Exit"
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Hardware Model:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'labelHwModel
        '
        Me.labelHwModel.AutoSize = True
        Me.labelHwModel.Location = New System.Drawing.Point(108, 84)
        Me.labelHwModel.Name = "labelHwModel"
        Me.labelHwModel.Size = New System.Drawing.Size(37, 13)
        Me.labelHwModel.TabIndex = 4
        Me.labelHwModel.Text = "(none)"
        Me.labelHwModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Software Version:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'labelSwVersion
        '
        Me.labelSwVersion.AutoSize = True
        Me.labelSwVersion.Location = New System.Drawing.Point(108, 58)
        Me.labelSwVersion.Name = "labelSwVersion"
        Me.labelSwVersion.Size = New System.Drawing.Size(37, 13)
        Me.labelSwVersion.TabIndex = 6
        Me.labelSwVersion.Text = "(none)"
        Me.labelSwVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 109)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(76, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Serial Number:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'labelSerialNumber
        '
        Me.labelSerialNumber.AutoSize = True
        Me.labelSerialNumber.Location = New System.Drawing.Point(108, 109)
        Me.labelSerialNumber.Name = "labelSerialNumber"
        Me.labelSerialNumber.Size = New System.Drawing.Size(37, 13)
        Me.labelSerialNumber.TabIndex = 8
        Me.labelSerialNumber.Text = "(none)"
        Me.labelSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RunTestsButton
        '
        Me.RunTestsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RunTestsButton.Enabled = False
        Me.RunTestsButton.Location = New System.Drawing.Point(148, 412)
        Me.RunTestsButton.Name = "RunTestsButton"
        Me.RunTestsButton.Size = New System.Drawing.Size(91, 30)
        Me.RunTestsButton.TabIndex = 11
        Me.RunTestsButton.Text = "Run Tests"
        Me.RunTestsButton.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(384, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(85, 85)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 12
        Me.PictureBox1.TabStop = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(284, 26)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "This app runs a basic self-test on your APx instrument."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 146)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Sequences To Run:"
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.Location = New System.Drawing.Point(14, 363)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(457, 27)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Each sequence may require its own cabling. A report is generated for each sequenc" & _
    "e."
        '
        'ButtonBrowseReportDir
        '
        Me.ButtonBrowseReportDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseReportDir.Enabled = False
        Me.ButtonBrowseReportDir.Location = New System.Drawing.Point(245, 412)
        Me.ButtonBrowseReportDir.Name = "ButtonBrowseReportDir"
        Me.ButtonBrowseReportDir.Size = New System.Drawing.Size(127, 30)
        Me.ButtonBrowseReportDir.TabIndex = 19
        Me.ButtonBrowseReportDir.Text = "Browse Reports..."
        Me.ButtonBrowseReportDir.UseVisualStyleBackColor = True
        '
        'DataGridViewProjectList
        '
        Me.DataGridViewProjectList.AllowUserToAddRows = False
        Me.DataGridViewProjectList.AllowUserToDeleteRows = False
        Me.DataGridViewProjectList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewProjectList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewProjectList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnProjectName, Me.ColumnStatus, Me.ColumnReportLink})
        Me.DataGridViewProjectList.Location = New System.Drawing.Point(15, 162)
        Me.DataGridViewProjectList.MultiSelect = False
        Me.DataGridViewProjectList.Name = "DataGridViewProjectList"
        Me.DataGridViewProjectList.ReadOnly = True
        Me.DataGridViewProjectList.RowHeadersVisible = False
        Me.DataGridViewProjectList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridViewProjectList.Size = New System.Drawing.Size(454, 198)
        Me.DataGridViewProjectList.TabIndex = 23
        '
        'ColumnProjectName
        '
        Me.ColumnProjectName.HeaderText = "Project"
        Me.ColumnProjectName.Name = "ColumnProjectName"
        Me.ColumnProjectName.ReadOnly = True
        Me.ColumnProjectName.Width = 250
        '
        'ColumnStatus
        '
        Me.ColumnStatus.HeaderText = "Status"
        Me.ColumnStatus.Name = "ColumnStatus"
        Me.ColumnStatus.ReadOnly = True
        '
        'ColumnReportLink
        '
        Me.ColumnReportLink.HeaderText = "ReportLink"
        Me.ColumnReportLink.Name = "ColumnReportLink"
        Me.ColumnReportLink.ReadOnly = True
        '
        'BackgroundWorkerStartUp
        '
        Me.BackgroundWorkerStartUp.WorkerReportsProgress = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel, Me.ToolStripStatusLabel2, Me.statusProgress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 445)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(483, 22)
        Me.StatusStrip1.TabIndex = 24
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(147, 17)
        Me.statusLabel.Text = "Starting APx500 Software..."
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(219, 17)
        Me.ToolStripStatusLabel2.Spring = True
        '
        'statusProgress
        '
        Me.statusProgress.Name = "statusProgress"
        Me.statusProgress.Size = New System.Drawing.Size(100, 16)
        Me.statusProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'StartForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(483, 467)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.DataGridViewProjectList)
        Me.Controls.Add(Me.ButtonBrowseReportDir)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.RunTestsButton)
        Me.Controls.Add(Me.labelSerialNumber)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.labelSwVersion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.labelHwModel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StartForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Audio Precision APx Self Test"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewProjectList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents labelHwModel As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents labelSwVersion As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents labelSerialNumber As System.Windows.Forms.Label
    Friend WithEvents RunTestsButton As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ButtonBrowseReportDir As System.Windows.Forms.Button
    Friend WithEvents DataGridViewProjectList As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnProjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnReportLink As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents BackgroundWorkerStartUp As System.ComponentModel.BackgroundWorker
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents statusProgress As System.Windows.Forms.ToolStripProgressBar
End Class
