<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTips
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTips))
        Me.grpHelpfulTips = New System.Windows.Forms.GroupBox()
        Me.lblTip = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.chkShowTipsWanted = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New C1.Win.C1Input.C1Button()
        Me.grpHelpfulTips.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpHelpfulTips
        '
        Me.grpHelpfulTips.Controls.Add(Me.lblTip)
        Me.grpHelpfulTips.Location = New System.Drawing.Point(10, 13)
        Me.grpHelpfulTips.Name = "grpHelpfulTips"
        Me.grpHelpfulTips.Size = New System.Drawing.Size(305, 96)
        Me.grpHelpfulTips.TabIndex = 5
        Me.grpHelpfulTips.TabStop = False
        Me.grpHelpfulTips.Text = "Helpful Tip"
        '
        'lblTip
        '
        Me.lblTip.Location = New System.Drawing.Point(11, 23)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(283, 60)
        Me.lblTip.TabIndex = 0
        Me.lblTip.Text = "Rules are case sensitive."
        Me.lblTip.UseMnemonic = True
        '
        'chkShowTipsWanted
        '
        Me.chkShowTipsWanted.AutoSize = True
        Me.chkShowTipsWanted.Location = New System.Drawing.Point(11, 159)
        Me.chkShowTipsWanted.Name = "chkShowTipsWanted"
        Me.chkShowTipsWanted.Size = New System.Drawing.Size(148, 17)
        Me.chkShowTipsWanted.TabIndex = 1
        Me.chkShowTipsWanted.Text = "Do not show tips anymore"
        Me.chkShowTipsWanted.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Location = New System.Drawing.Point(223, 124)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(91, 26)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Ok"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frmTips
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(324, 180)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkShowTipsWanted)
        Me.Controls.Add(Me.grpHelpfulTips)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTips"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tip"
        Me.grpHelpfulTips.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpHelpfulTips As System.Windows.Forms.GroupBox
    Friend WithEvents lblTip As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents chkShowTipsWanted As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
End Class
