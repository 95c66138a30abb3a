<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplace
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplace))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdChooseFolder = New C1.Win.C1Input.C1Button()
        Me.lblInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.FrameProgress = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblRuleName = New System.Windows.Forms.Label()
        Me.cmdReplace = New C1.Win.C1Input.C1Button()
        Me.txtReplaceWith = New System.Windows.Forms.TextBox()
        Me.txtSearchFor = New System.Windows.Forms.TextBox()
        Me.lblReplaceWith = New System.Windows.Forms.Label()
        Me.lblSearchFor = New System.Windows.Forms.Label()
        Me.optLookInAllRules = New System.Windows.Forms.RadioButton()
        Me.optLookInSelectedRules = New System.Windows.Forms.RadioButton()
        Me.cmdOk = New C1.Win.C1Input.C1Button()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.FrameProgress.SuspendLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdChooseFolder)
        Me.GroupBox1.Controls.Add(Me.lblInstructions)
        Me.GroupBox1.Controls.Add(Me.FrameProgress)
        Me.GroupBox1.Controls.Add(Me.cmdReplace)
        Me.GroupBox1.Controls.Add(Me.txtReplaceWith)
        Me.GroupBox1.Controls.Add(Me.txtSearchFor)
        Me.GroupBox1.Controls.Add(Me.lblReplaceWith)
        Me.GroupBox1.Controls.Add(Me.lblSearchFor)
        Me.GroupBox1.Controls.Add(Me.optLookInAllRules)
        Me.GroupBox1.Controls.Add(Me.optLookInSelectedRules)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(472, 369)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Replace In Rules"
        '
        'cmdChooseFolder
        '
        Me.cmdChooseFolder.Location = New System.Drawing.Point(324, 176)
        Me.cmdChooseFolder.Name = "cmdChooseFolder"
        Me.cmdChooseFolder.Size = New System.Drawing.Size(130, 22)
        Me.cmdChooseFolder.TabIndex = 3
        Me.cmdChooseFolder.Text = "Choose Folder..."
        Me.cmdChooseFolder.UseVisualStyleBackColor = True
        Me.cmdChooseFolder.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(11, 22)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(454, 71)
        Me.lblInstructions.TabIndex = 34
        Me.lblInstructions.Text = resources.GetString("lblInstructions.Text")
        Me.lblInstructions.UseMnemonic = True
        '
        'FrameProgress
        '
        Me.FrameProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.FrameProgress.Controls.Add(Me.ProgressBar1)
        Me.FrameProgress.Controls.Add(Me.lblRuleName)
        Me.FrameProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrameProgress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrameProgress.Location = New System.Drawing.Point(9, 291)
        Me.FrameProgress.Name = "FrameProgress"
        Me.FrameProgress.Padding = New System.Windows.Forms.Padding(0)
        Me.FrameProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameProgress.Size = New System.Drawing.Size(452, 68)
        Me.FrameProgress.TabIndex = 33
        Me.FrameProgress.TabStop = False
        Me.FrameProgress.Text = "Progress"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(9, 36)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(435, 16)
        Me.ProgressBar1.TabIndex = 11
        '
        'lblRuleName
        '
        Me.lblRuleName.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblRuleName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRuleName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRuleName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRuleName.Location = New System.Drawing.Point(10, 17)
        Me.lblRuleName.Name = "lblRuleName"
        Me.lblRuleName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRuleName.Size = New System.Drawing.Size(338, 14)
        Me.lblRuleName.TabIndex = 12
        Me.lblRuleName.Text = "Rule Progress"
        '
        'cmdReplace
        '
        Me.cmdReplace.Image = My.Resources.Resources.searchreplace
        Me.cmdReplace.Location = New System.Drawing.Point(90, 241)
        Me.cmdReplace.Name = "cmdReplace"
        Me.cmdReplace.Size = New System.Drawing.Size(124, 26)
        Me.cmdReplace.TabIndex = 4
        Me.cmdReplace.Text = "&Replace"
        Me.cmdReplace.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdReplace.UseVisualStyleBackColor = True
        Me.cmdReplace.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'txtReplaceWith
        '
        Me.txtReplaceWith.AcceptsReturn = True
        Me.txtReplaceWith.BackColor = System.Drawing.SystemColors.Window
        Me.txtReplaceWith.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReplaceWith.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReplaceWith.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReplaceWith.Location = New System.Drawing.Point(89, 176)
        Me.txtReplaceWith.MaxLength = 0
        Me.txtReplaceWith.Name = "txtReplaceWith"
        Me.txtReplaceWith.ReadOnly = True
        Me.txtReplaceWith.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReplaceWith.Size = New System.Drawing.Size(224, 20)
        Me.txtReplaceWith.TabIndex = 28
        Me.txtReplaceWith.TabStop = False
        '
        'txtSearchFor
        '
        Me.txtSearchFor.AcceptsReturn = True
        Me.txtSearchFor.BackColor = System.Drawing.SystemColors.Window
        Me.txtSearchFor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSearchFor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearchFor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSearchFor.Location = New System.Drawing.Point(89, 150)
        Me.txtSearchFor.MaxLength = 0
        Me.txtSearchFor.Name = "txtSearchFor"
        Me.txtSearchFor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSearchFor.Size = New System.Drawing.Size(225, 20)
        Me.txtSearchFor.TabIndex = 2
        '
        'lblReplaceWith
        '
        Me.lblReplaceWith.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblReplaceWith.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReplaceWith.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReplaceWith.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReplaceWith.Location = New System.Drawing.Point(6, 180)
        Me.lblReplaceWith.Name = "lblReplaceWith"
        Me.lblReplaceWith.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReplaceWith.Size = New System.Drawing.Size(77, 15)
        Me.lblReplaceWith.TabIndex = 30
        Me.lblReplaceWith.Text = "Replace With:"
        '
        'lblSearchFor
        '
        Me.lblSearchFor.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblSearchFor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSearchFor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchFor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSearchFor.Location = New System.Drawing.Point(6, 152)
        Me.lblSearchFor.Name = "lblSearchFor"
        Me.lblSearchFor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSearchFor.Size = New System.Drawing.Size(85, 15)
        Me.lblSearchFor.TabIndex = 29
        Me.lblSearchFor.Text = "Search For:"
        '
        'optLookInAllRules
        '
        Me.optLookInAllRules.AutoSize = True
        Me.optLookInAllRules.Location = New System.Drawing.Point(13, 121)
        Me.optLookInAllRules.Name = "optLookInAllRules"
        Me.optLookInAllRules.Size = New System.Drawing.Size(105, 17)
        Me.optLookInAllRules.TabIndex = 1
        Me.optLookInAllRules.TabStop = True
        Me.optLookInAllRules.Text = "Look In All Rules"
        Me.optLookInAllRules.UseVisualStyleBackColor = True
        '
        'optLookInSelectedRules
        '
        Me.optLookInSelectedRules.AutoSize = True
        Me.optLookInSelectedRules.Location = New System.Drawing.Point(13, 97)
        Me.optLookInSelectedRules.Name = "optLookInSelectedRules"
        Me.optLookInSelectedRules.Size = New System.Drawing.Size(136, 17)
        Me.optLookInSelectedRules.TabIndex = 0
        Me.optLookInSelectedRules.TabStop = True
        Me.optLookInSelectedRules.Text = "Look In Selected Rules"
        Me.optLookInSelectedRules.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(307, 391)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(81, 22)
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(396, 391)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(81, 22)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        '
        'frmReplace
        '
        Me.AcceptButton = Me.cmdOk
        Me.C1SizerLight1.SetAutoResize(Me, False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(488, 429)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmReplace"
        Me.Text = "Replace"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.FrameProgress.ResumeLayout(False)
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdReplace As C1.Win.C1Input.C1Button
    Public WithEvents txtReplaceWith As System.Windows.Forms.TextBox
    Public WithEvents txtSearchFor As System.Windows.Forms.TextBox
    Public WithEvents lblReplaceWith As System.Windows.Forms.Label
    Public WithEvents lblSearchFor As System.Windows.Forms.Label
    Friend WithEvents optLookInAllRules As System.Windows.Forms.RadioButton
    Friend WithEvents optLookInSelectedRules As System.Windows.Forms.RadioButton
    Public WithEvents FrameProgress As System.Windows.Forms.GroupBox
    Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Public WithEvents lblRuleName As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cmdChooseFolder As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Private WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
End Class
