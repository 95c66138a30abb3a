<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRuleEdit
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
        Dim SpellCheckSettings2 As i00SpellCheck.SpellCheckSettings = New i00SpellCheck.SpellCheckSettings()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRuleEdit))
        Me.lblName = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmdOK = New C1.Win.C1Input.C1Button()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.frameRuleDescription = New System.Windows.Forms.GroupBox()
        Me.rtfExRuleAsText = New RichTextBoxEx.RichTextBoxEx()
        Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar()
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder()
        Me.c1CmdInsertCondition = New C1.Win.C1Command.C1Command()
        Me.C1CmdInsertAction = New C1.Win.C1Command.C1Command()
        Me.c1CmdInsertException = New C1.Win.C1Command.C1Command()
        Me.c1CmdDelete = New C1.Win.C1Command.C1Command()
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink()
        Me.nudExecutionOrder = New System.Windows.Forms.NumericUpDown()
        Me.lblExecutionOrder = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblRuleRunsWhere = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.SelectTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameRuleDescription.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudExecutionOrder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(26, 8)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(92, 18)
        Me.lblName.TabIndex = 6
        Me.lblName.Text = "Rule Name"
        Me.lblName.UseMnemonic = True
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(26, 30)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(260, 20)
        Me.txtName.TabIndex = 5
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(284, 336)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 26)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(394, 336)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 26)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frameRuleDescription
        '
        Me.frameRuleDescription.Controls.Add(Me.rtfExRuleAsText)
        Me.frameRuleDescription.Controls.Add(Me.C1ToolBar1)
        Me.frameRuleDescription.Location = New System.Drawing.Point(14, 90)
        Me.frameRuleDescription.Name = "frameRuleDescription"
        Me.frameRuleDescription.Size = New System.Drawing.Size(488, 230)
        Me.frameRuleDescription.TabIndex = 13
        Me.frameRuleDescription.TabStop = False
        Me.frameRuleDescription.Text = "Rule Description"
        '
        'rtfExRuleAsText
        '
        Me.rtfExRuleAsText.AllowDefaultInsertText = True
        Me.rtfExRuleAsText.AllowDefaultSmartText = True
        Me.rtfExRuleAsText.AllowHyphenation = False
        Me.rtfExRuleAsText.AllowLists = True
        Me.rtfExRuleAsText.AllowPictures = True
        Me.rtfExRuleAsText.AllowSpellCheck = False
        Me.rtfExRuleAsText.AllowSymbols = True
        Me.rtfExRuleAsText.AllowTabs = True
        Me.rtfExRuleAsText.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.rtfExRuleAsText.BackColor = System.Drawing.Color.GhostWhite
        Me.rtfExRuleAsText.CustomContextMenuArray = New System.Windows.Forms.ToolStripItem(-1) {}
        Me.rtfExRuleAsText.CustomToolstripArray = New System.Windows.Forms.ToolStripItem(-1) {}
        Me.rtfExRuleAsText.DisableCustomLinksUpdates = False
        Me.rtfExRuleAsText.DoCustomLinks = True
        Me.rtfExRuleAsText.FilePath = ""
        Me.rtfExRuleAsText.InferURLScheme = True
        Me.rtfExRuleAsText.IsSpellCheckContinuous = True
        Me.rtfExRuleAsText.IsTextChanged = True
        Me.rtfExRuleAsText.KeepHypertextOnRemove = False
        Me.rtfExRuleAsText.Location = New System.Drawing.Point(12, 43)
        Me.rtfExRuleAsText.MaintainSelection = False
        Me.rtfExRuleAsText.Name = "rtfExRuleAsText"
        Me.rtfExRuleAsText.RightMargin = 739
        Me.rtfExRuleAsText.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033{\fonttbl{\f0\fnil\fcharset0 A" & _
    "rial;}}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "{\*\generator Riched20 10.0.19041}\viewkind4\uc1 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "\pard\fs20\par" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.rtfExRuleAsText.SelectedText = ""
        Me.rtfExRuleAsText.SelectionFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfExRuleAsText.SelectionLength = 0
        Me.rtfExRuleAsText.SelectionStart = 0
        Me.rtfExRuleAsText.SetColorWithFont = True
        Me.rtfExRuleAsText.ShowHyperlinkToolTips = False
        Me.rtfExRuleAsText.ShowRuler = False
        Me.rtfExRuleAsText.ShowToolStrip = False
        Me.rtfExRuleAsText.Size = New System.Drawing.Size(465, 181)
        Me.rtfExRuleAsText.SkipLinksOnReplace = True
        SpellCheckSettings2.AllowF7 = False
        SpellCheckSettings2.IgnoreWordsInUpperCase = False
        Me.rtfExRuleAsText.SpellCheckSettings = SpellCheckSettings2
        Me.rtfExRuleAsText.TabIndex = 5
        Me.rtfExRuleAsText.UnitsForRuler = RichTextBoxEx.TextRuler.UnitType.Inches
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AccessibleName = "Tool Bar"
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink1, Me.C1CommandLink3, Me.C1CommandLink4})
        Me.C1ToolBar1.Location = New System.Drawing.Point(12, 20)
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(465, 26)
        Me.C1ToolBar1.Text = "C1ToolBar1"
        Me.C1ToolBar1.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Me.C1ToolBar1.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.c1CmdInsertCondition)
        Me.C1CommandHolder1.Commands.Add(Me.C1CmdInsertAction)
        Me.C1CommandHolder1.Commands.Add(Me.c1CmdInsertException)
        Me.C1CommandHolder1.Commands.Add(Me.c1CmdDelete)
        Me.C1CommandHolder1.Owner = Me
        '
        'c1CmdInsertCondition
        '
        Me.c1CmdInsertCondition.Image = CType(resources.GetObject("c1CmdInsertCondition.Image"), System.Drawing.Image)
        Me.c1CmdInsertCondition.Name = "c1CmdInsertCondition"
        Me.c1CmdInsertCondition.ShortcutText = ""
        Me.c1CmdInsertCondition.Text = "Insert Condition"
        '
        'C1CmdInsertAction
        '
        Me.C1CmdInsertAction.Image = CType(resources.GetObject("C1CmdInsertAction.Image"), System.Drawing.Image)
        Me.C1CmdInsertAction.Name = "C1CmdInsertAction"
        Me.C1CmdInsertAction.ShortcutText = ""
        Me.C1CmdInsertAction.Text = "Insert"
        '
        'c1CmdInsertException
        '
        Me.c1CmdInsertException.Image = CType(resources.GetObject("c1CmdInsertException.Image"), System.Drawing.Image)
        Me.c1CmdInsertException.Name = "c1CmdInsertException"
        Me.c1CmdInsertException.ShortcutText = ""
        Me.c1CmdInsertException.Text = "Insert Exception"
        '
        'c1CmdDelete
        '
        Me.c1CmdDelete.Image = CType(resources.GetObject("c1CmdDelete.Image"), System.Drawing.Image)
        Me.c1CmdDelete.Name = "c1CmdDelete"
        Me.c1CmdDelete.ShortcutText = ""
        Me.c1CmdDelete.Text = "Delete Selected Line"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.ButtonLook = CType((C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image), C1.Win.C1Command.ButtonLookFlags)
        Me.C1CommandLink2.Command = Me.c1CmdInsertCondition
        Me.C1CommandLink2.ToolTipText = "Insert a new condition"
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.ButtonLook = CType((C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image), C1.Win.C1Command.ButtonLookFlags)
        Me.C1CommandLink1.Command = Me.C1CmdInsertAction
        Me.C1CommandLink1.SortOrder = 1
        Me.C1CommandLink1.Text = "Insert Action"
        Me.C1CommandLink1.ToolTipText = "Insert a new action"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.ButtonLook = CType((C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image), C1.Win.C1Command.ButtonLookFlags)
        Me.C1CommandLink3.Command = Me.c1CmdInsertException
        Me.C1CommandLink3.SortOrder = 2
        Me.C1CommandLink3.ToolTipText = "Insert a new exception"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.ButtonLook = CType((C1.Win.C1Command.ButtonLookFlags.Text Or C1.Win.C1Command.ButtonLookFlags.Image), C1.Win.C1Command.ButtonLookFlags)
        Me.C1CommandLink4.Command = Me.c1CmdDelete
        Me.C1CommandLink4.SortOrder = 3
        Me.C1CommandLink4.ToolTipText = "Remove the selected line"
        '
        'nudExecutionOrder
        '
        Me.nudExecutionOrder.Location = New System.Drawing.Point(238, 58)
        Me.nudExecutionOrder.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudExecutionOrder.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudExecutionOrder.Name = "nudExecutionOrder"
        Me.nudExecutionOrder.Size = New System.Drawing.Size(48, 20)
        Me.nudExecutionOrder.TabIndex = 17
        Me.nudExecutionOrder.Value = New Decimal(New Integer() {999, 0, 0, 0})
        '
        'lblExecutionOrder
        '
        Me.lblExecutionOrder.Location = New System.Drawing.Point(144, 59)
        Me.lblExecutionOrder.Name = "lblExecutionOrder"
        Me.lblExecutionOrder.Size = New System.Drawing.Size(92, 18)
        Me.lblExecutionOrder.TabIndex = 16
        Me.lblExecutionOrder.Text = "Execution Order:"
        Me.lblExecutionOrder.UseMnemonic = True
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(28, 60)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(65, 17)
        Me.chkEnabled.TabIndex = 15
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblRuleRunsWhere
        '
        Me.lblRuleRunsWhere.Location = New System.Drawing.Point(36, 334)
        Me.lblRuleRunsWhere.Name = "lblRuleRunsWhere"
        Me.lblRuleRunsWhere.Size = New System.Drawing.Size(170, 18)
        Me.lblRuleRunsWhere.TabIndex = 20
        Me.lblRuleRunsWhere.Text = "Rule runs on server"
        Me.lblRuleRunsWhere.UseMnemonic = True
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        '
        'frmRuleEdit
        '
        Me.AcceptButton = Me.cmdOK
        Me.C1SizerLight1.SetAutoResize(Me, False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(514, 379)
        Me.Controls.Add(Me.lblRuleRunsWhere)
        Me.Controls.Add(Me.nudExecutionOrder)
        Me.Controls.Add(Me.lblExecutionOrder)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.frameRuleDescription)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRuleEdit"
        Me.Text = "Add/Edit Rule"
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameRuleDescription.ResumeLayout(False)
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudExecutionOrder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblName As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents frameRuleDescription As System.Windows.Forms.GroupBox
    Friend WithEvents nudExecutionOrder As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblExecutionOrder As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents c1CmdInsertCondition As C1.Win.C1Command.C1Command
    Friend WithEvents C1CmdInsertAction As C1.Win.C1Command.C1Command
    Friend WithEvents c1CmdInsertException As C1.Win.C1Command.C1Command
    Friend WithEvents c1CmdDelete As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblRuleRunsWhere As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents SelectTimer As System.Windows.Forms.Timer
    Friend WithEvents rtfExRuleAsText As RichTextBoxEx.RichTextBoxEx
End Class
