<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExecuteRules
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExecuteRules))
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.cmdRun = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.lblRuleName = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblFolderName = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.cmdMultiFolder = New C1.Win.C1Input.C1Button()
        Me.cmdSingleFolder = New C1.Win.C1Input.C1Button()
        Me.lstFolderName = New C1.Win.C1List.C1List()
        Me.cboRunRulesOn = New System.Windows.Forms.ComboBox()
        Me.lblRunRulesOn = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblProgress = New C1.Win.C1SuperTooltip.C1SuperLabel()
        CType(Me.lstFolderName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(188, 242)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 26)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdRun
        '
        Me.cmdRun.Location = New System.Drawing.Point(58, 242)
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.Size = New System.Drawing.Size(100, 26)
        Me.cmdRun.TabIndex = 13
        Me.cmdRun.Text = "&Run"
        Me.cmdRun.UseVisualStyleBackColor = True
        Me.cmdRun.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExit.Location = New System.Drawing.Point(372, 404)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(100, 26)
        Me.cmdExit.TabIndex = 15
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = True
        Me.cmdExit.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(14, 374)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(468, 16)
        Me.ProgressBar1.TabIndex = 16
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(14, 330)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(468, 16)
        Me.ProgressBar2.TabIndex = 17
        '
        'lblRuleName
        '
        Me.lblRuleName.Location = New System.Drawing.Point(18, 310)
        Me.lblRuleName.Name = "lblRuleName"
        Me.lblRuleName.Size = New System.Drawing.Size(382, 18)
        Me.lblRuleName.TabIndex = 18
        Me.lblRuleName.Text = "Rule Name"
        Me.lblRuleName.UseMnemonic = True
        '
        'lblFolderName
        '
        Me.lblFolderName.Location = New System.Drawing.Point(18, 356)
        Me.lblFolderName.Name = "lblFolderName"
        Me.lblFolderName.Size = New System.Drawing.Size(382, 18)
        Me.lblFolderName.TabIndex = 19
        Me.lblFolderName.Text = "Folder Name"
        Me.lblFolderName.UseMnemonic = True
        '
        'cmdMultiFolder
        '
        Me.cmdMultiFolder.AutoSize = True
        Me.cmdMultiFolder.Location = New System.Drawing.Point(350, 48)
        Me.cmdMultiFolder.Name = "cmdMultiFolder"
        Me.cmdMultiFolder.Size = New System.Drawing.Size(129, 23)
        Me.cmdMultiFolder.TabIndex = 22
        Me.cmdMultiFolder.Text = "Choose Multi Folder..."
        Me.cmdMultiFolder.UseVisualStyleBackColor = True
        Me.cmdMultiFolder.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdSingleFolder
        '
        Me.cmdSingleFolder.AutoSize = True
        Me.cmdSingleFolder.Location = New System.Drawing.Point(350, 20)
        Me.cmdSingleFolder.Name = "cmdSingleFolder"
        Me.cmdSingleFolder.Size = New System.Drawing.Size(129, 23)
        Me.cmdSingleFolder.TabIndex = 21
        Me.cmdSingleFolder.Text = "Choose Folder..."
        Me.cmdSingleFolder.UseVisualStyleBackColor = True
        Me.cmdSingleFolder.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lstFolderName
        '
        Me.lstFolderName.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.lstFolderName.Caption = "Run Rules On These Folders"
        Me.lstFolderName.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me.lstFolderName.DeadAreaBackColor = System.Drawing.SystemColors.ControlDark
        Me.lstFolderName.Images.Add(CType(resources.GetObject("lstFolderName.Images"), System.Drawing.Image))
        Me.lstFolderName.Location = New System.Drawing.Point(20, 16)
        Me.lstFolderName.MatchEntryTimeout = CType(2000, Long)
        Me.lstFolderName.Name = "lstFolderName"
        '
        '
        '
        Me.lstFolderName.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.lstFolderName.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.lstFolderName.PreviewInfo.ZoomFactor = 75.0R
        Me.lstFolderName.PrintInfo.PageSettings = CType(resources.GetObject("lstFolderName.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.lstFolderName.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.lstFolderName.ShowHeaderCheckBox = False
        Me.lstFolderName.Size = New System.Drawing.Size(314, 154)
        Me.lstFolderName.TabIndex = 20
        Me.lstFolderName.Text = "C1List2"
        Me.lstFolderName.VisualStyle = C1.Win.C1List.VisualStyle.Office2007Blue
        Me.lstFolderName.PropBag = resources.GetString("lstFolderName.PropBag")
        '
        'cboRunRulesOn
        '
        Me.cboRunRulesOn.FormattingEnabled = True
        Me.cboRunRulesOn.Location = New System.Drawing.Point(138, 192)
        Me.cboRunRulesOn.Name = "cboRunRulesOn"
        Me.cboRunRulesOn.Size = New System.Drawing.Size(196, 21)
        Me.cboRunRulesOn.TabIndex = 23
        Me.cboRunRulesOn.Text = "All Rules"
        '
        'lblRunRulesOn
        '
        Me.lblRunRulesOn.AutoSize = True
        Me.lblRunRulesOn.Location = New System.Drawing.Point(20, 192)
        Me.lblRunRulesOn.Name = "lblRunRulesOn"
        Me.lblRunRulesOn.Size = New System.Drawing.Size(72, 19)
        Me.lblRunRulesOn.TabIndex = 24
        Me.lblRunRulesOn.Text = "Run rule(s) on"
        Me.lblRunRulesOn.UseMnemonic = True
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(18, 288)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(116, 22)
        Me.lblProgress.TabIndex = 25
        Me.lblProgress.Text = "Progress:"
        Me.lblProgress.UseMnemonic = True
        '
        'frmExecuteRules
        '
        Me.AcceptButton = Me.cmdRun
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(498, 441)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.lblRunRulesOn)
        Me.Controls.Add(Me.cboRunRulesOn)
        Me.Controls.Add(Me.cmdMultiFolder)
        Me.Controls.Add(Me.cmdSingleFolder)
        Me.Controls.Add(Me.lstFolderName)
        Me.Controls.Add(Me.lblFolderName)
        Me.Controls.Add(Me.lblRuleName)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRun)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExecuteRules"
        Me.Text = "Execute Rules"
        CType(Me.lstFolderName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents cmdRun As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblRuleName As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblFolderName As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cmdMultiFolder As C1.Win.C1Input.C1Button
    Friend WithEvents cmdSingleFolder As C1.Win.C1Input.C1Button
    Friend WithEvents lstFolderName As C1.Win.C1List.C1List
    Friend WithEvents cboRunRulesOn As System.Windows.Forms.ComboBox
    Friend WithEvents lblRunRulesOn As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblProgress As C1.Win.C1SuperTooltip.C1SuperLabel
End Class
