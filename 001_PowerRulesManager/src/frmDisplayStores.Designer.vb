<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDisplayStores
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisplayStores))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.grdStores = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.grdStores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(148, 240)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&Ok"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(236, 240)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Choose a set of rules"
        '
        'grdStores
        '
        Me.grdStores.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdStores.AllowEditing = False
        Me.grdStores.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
        Me.grdStores.AutoClipboard = True
        Me.grdStores.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.grdStores.ColumnInfo = "1,0,0,0,0,85,Columns:0{Width:92;Caption:""Mailbox Name"";AllowDragging:False;AllowE" & _
            "diting:False;Style:""DataType:System.String;TextAlign:LeftCenter;ImageAlign:Cente" & _
            "rCenter;""" & _
            ";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.grdStores.ExtendLastCol = True
        Me.grdStores.Location = New System.Drawing.Point(8, 32)
        Me.grdStores.Name = "grdStores"
        Me.grdStores.Rows.Count = 1
        Me.grdStores.Rows.DefaultSize = 17
        Me.grdStores.ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll
        Me.grdStores.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.grdStores.ShowCellLabels = True
        Me.grdStores.Size = New System.Drawing.Size(312, 194)
        Me.grdStores.TabIndex = 10
        Me.grdStores.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'frmDisplayStores
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(329, 287)
        Me.Controls.Add(Me.grdStores)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDisplayStores"
        Me.Text = "Select Rules To Edit"
        CType(Me.grdStores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grdStores As C1.Win.C1FlexGrid.C1FlexGrid
End Class
