Partial Class frmGridRules
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGridRules))
		Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
		Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder()
		Me.C1Ribbon1 = New C1.Win.Ribbon.C1Ribbon()
		Me.RibbonApplicationMenu1 = New C1.Win.Ribbon.RibbonApplicationMenu()
		Me.RibbonBottomToolBar1 = New C1.Win.Ribbon.RibbonBottomToolBar()
		Me.RibbonConfigToolBar1 = New C1.Win.Ribbon.RibbonConfigToolBar()
		Me.RibbonQat1 = New C1.Win.Ribbon.RibbonQat()
		Me.RibbonTab1 = New C1.Win.Ribbon.RibbonTab()
		Me.RibbonGroupOperations = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonClose = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonSave = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonPrint = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonSaveAll = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonRefresh = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupEdit11 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonToggleButtonViewByFolders = New C1.Win.Ribbon.RibbonToggleButton()
		Me.RibbonToggleButtonViewByContacts = New C1.Win.Ribbon.RibbonToggleButton()
		Me.RibbonGroupEdit = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonAdd = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonEdit = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonDelete = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupEdit2 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonMoveUp = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonMoveDown = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonSetExecutionOrder = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupSearch = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonTextBoxFind = New C1.Win.Ribbon.RibbonTextBox()
		Me.RibbonButtonFindNext = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonReplace = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupEdit111 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonHelp = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonTab2 = New C1.Win.Ribbon.RibbonTab()
		Me.RibbonGroupOperations11 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonBackup = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonRestore = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupEdit1 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonValidateRuleNames = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonValidateDuplicates = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonValidateStopActions = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonValidateFoldersAndContacts = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonValidateConsolidation = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonValidateClear = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonGroupOperations1 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonButtonExecuteAllRules = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonButtonExecuteSelectedRules = New C1.Win.Ribbon.RibbonButton()
		Me.RibbonTab3 = New C1.Win.Ribbon.RibbonTab()
		Me.RibbonGroup1 = New C1.Win.Ribbon.RibbonGroup()
		Me.RibbonTopToolBar1 = New C1.Win.Ribbon.RibbonTopToolBar()
		Me.statusBar1 = New C1.Win.Ribbon.C1StatusBar()
		Me.lblStatus = New C1.Win.Ribbon.RibbonLabel()
		Me.RibbonSeparator1 = New C1.Win.Ribbon.RibbonSeparator()
		Me.RibbonCBOMailbox = New C1.Win.Ribbon.RibbonComboBox()
		Me.lblMailbox = New C1.Win.Ribbon.RibbonLabel()
		Me.RibbonSeparator2 = New C1.Win.Ribbon.RibbonSeparator()
		Me.lblRuleCount = New C1.Win.Ribbon.RibbonLabel()
		Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
		Me.grdRules = New C1.Win.C1FlexGrid.C1FlexGrid()
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.C1Ribbon1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.statusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.grdRules, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'C1SizerLight1
		'
		Me.C1SizerLight1.ResizeFonts = False
		'
		'C1CommandHolder1
		'
		Me.C1CommandHolder1.Owner = Me
		'
		'C1Ribbon1
		'
		Me.C1Ribbon1.ApplicationMenuHolder = Me.RibbonApplicationMenu1
		Me.C1Ribbon1.BottomToolBarHolder = Me.RibbonBottomToolBar1
		Me.C1Ribbon1.ConfigToolBarHolder = Me.RibbonConfigToolBar1
		Me.C1Ribbon1.Location = New System.Drawing.Point(0, 0)
		Me.C1Ribbon1.Name = "C1Ribbon1"
		Me.C1Ribbon1.QatHolder = Me.RibbonQat1
		Me.C1Ribbon1.Size = New System.Drawing.Size(908, 161)
		Me.C1Ribbon1.Tabs.Add(Me.RibbonTab1)
		Me.C1Ribbon1.Tabs.Add(Me.RibbonTab2)
		Me.C1Ribbon1.Tabs.Add(Me.RibbonTab3)
		Me.C1Ribbon1.TopToolBarHolder = Me.RibbonTopToolBar1
		Me.RibbonApplicationMenu1.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, My.Resources.Resources.RulesAlertsManagerBig), C1.Framework.C1Icon))
		Me.RibbonApplicationMenu1.Name = "RibbonApplicationMenu1"
		Me.RibbonBottomToolBar1.Name = "RibbonBottomToolBar1"
		Me.RibbonConfigToolBar1.Name = "RibbonConfigToolBar1"
		Me.RibbonQat1.Name = "RibbonQat1"
		'
		'RibbonTab1
		'
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupOperations)
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupEdit11)
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupEdit)
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupEdit2)
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupSearch)
		Me.RibbonTab1.Groups.Add(Me.RibbonGroupEdit111)
		Me.RibbonTab1.Name = "RibbonTab1"
		Me.RibbonTab1.Text = "Home"
		'
		'RibbonGroupOperations
		'
		Me.RibbonGroupOperations.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupOperations.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupOperations.Items.Add(Me.RibbonButtonClose)
		Me.RibbonGroupOperations.Items.Add(Me.RibbonButtonSave)
		Me.RibbonGroupOperations.Items.Add(Me.RibbonButtonPrint)
		Me.RibbonGroupOperations.Items.Add(Me.RibbonButtonSaveAll)
		Me.RibbonGroupOperations.Items.Add(Me.RibbonButtonRefresh)
		Me.RibbonGroupOperations.LauncherToolTip = "Save or Print the rules"
		Me.RibbonGroupOperations.Name = "RibbonGroupOperations"
		Me.RibbonGroupOperations.Text = "File"
		'
		'RibbonButtonClose
		'
		Me.RibbonButtonClose.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonClose.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonClose.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonClose.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonClose.Name = "RibbonButtonClose"
		Me.RibbonButtonClose.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonClose.Text = "&Close"
		'
		'RibbonButtonSave
		'
		Me.RibbonButtonSave.Description = "Save the rules to a human readable file"
		Me.RibbonButtonSave.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSave.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSave.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSave.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSave.Name = "RibbonButtonSave"
		Me.RibbonButtonSave.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonSave.Text = "&Save As"
		Me.RibbonButtonSave.ToolTip = "Save the rules to a non-restorable but human readable file"
		Me.RibbonButtonSave.Visible = False
		'
		'RibbonButtonPrint
		'
		Me.RibbonButtonPrint.Description = "Print the rules"
		Me.RibbonButtonPrint.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonPrint.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonPrint.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonPrint.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonPrint.Name = "RibbonButtonPrint"
		Me.RibbonButtonPrint.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonPrint.Text = "&Print Rules"
		Me.RibbonButtonPrint.ToolTip = "Print the rules"
		'
		'RibbonButtonSaveAll
		'
		Me.RibbonButtonSaveAll.Description = "Save all the rules"
		Me.RibbonButtonSaveAll.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSaveAll.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSaveAll.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSaveAll.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSaveAll.Name = "RibbonButtonSaveAll"
		Me.RibbonButtonSaveAll.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonSaveAll.Text = "Save All Rules"
		Me.RibbonButtonSaveAll.ToolTip = "Save all the rules"
		'
		'RibbonButtonRefresh
		'
		Me.RibbonButtonRefresh.Description = "Refresh all the rules"
		Me.RibbonButtonRefresh.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonRefresh.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonRefresh.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonRefresh.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonRefresh.Name = "RibbonButtonRefresh"
		Me.RibbonButtonRefresh.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonRefresh.Text = "Refresh"
		Me.RibbonButtonRefresh.ToolTip = "Refresh all the rules"
		'
		'RibbonGroupEdit11
		'
		Me.RibbonGroupEdit11.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupEdit11.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupEdit11.Items.Add(Me.RibbonToggleButtonViewByFolders)
		Me.RibbonGroupEdit11.Items.Add(Me.RibbonToggleButtonViewByContacts)
		Me.RibbonGroupEdit11.LauncherToolTip = "Use these buttons to check the integrity of your rules"
		Me.RibbonGroupEdit11.Name = "RibbonGroupEdit11"
		Me.RibbonGroupEdit11.Text = "View"
		'
		'RibbonToggleButtonViewByFolders
		'
		Me.RibbonToggleButtonViewByFolders.Description = "View both short and long folder names"
		Me.RibbonToggleButtonViewByFolders.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonToggleButtonViewByFolders.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonToggleButtonViewByFolders.Name = "RibbonToggleButtonViewByFolders"
		Me.RibbonToggleButtonViewByFolders.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonToggleButtonViewByFolders.Text = "View By Folders"
		Me.RibbonToggleButtonViewByFolders.ToolTip = "View both short and long folder names"
		'
		'RibbonToggleButtonViewByContacts
		'
		Me.RibbonToggleButtonViewByContacts.Description = "View contacts in their own column"
		Me.RibbonToggleButtonViewByContacts.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonToggleButtonViewByContacts.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonToggleButtonViewByContacts.Name = "RibbonToggleButtonViewByContacts"
		Me.RibbonToggleButtonViewByContacts.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonToggleButtonViewByContacts.Text = "View By Contacts"
		Me.RibbonToggleButtonViewByContacts.ToolTip = "View contacts in their own column"
		'
		'RibbonGroupEdit
		'
		Me.RibbonGroupEdit.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupEdit.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupEdit.Items.Add(Me.RibbonButtonAdd)
		Me.RibbonGroupEdit.Items.Add(Me.RibbonButtonEdit)
		Me.RibbonGroupEdit.Items.Add(Me.RibbonButtonDelete)
		Me.RibbonGroupEdit.LauncherToolTip = "Use these buttons to perform basic editing"
		Me.RibbonGroupEdit.Name = "RibbonGroupEdit"
		Me.RibbonGroupEdit.Text = "Edit"
		'
		'RibbonButtonAdd
		'
		Me.RibbonButtonAdd.Description = "Edit one or more rules simultaneously"
		Me.RibbonButtonAdd.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonAdd.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonAdd.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonAdd.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonAdd.Name = "RibbonButtonAdd"
		Me.RibbonButtonAdd.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonAdd.Text = "Add Rule"
		Me.RibbonButtonAdd.ToolTip = "Add a new rule"
		'
		'RibbonButtonEdit
		'
		Me.RibbonButtonEdit.Description = "Edit selected rule"
		Me.RibbonButtonEdit.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonEdit.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonEdit.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonEdit.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonEdit.Name = "RibbonButtonEdit"
		Me.RibbonButtonEdit.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonEdit.Text = "&Edit Rule"
		Me.RibbonButtonEdit.ToolTip = "Edit selected rule"
		'
		'RibbonButtonDelete
		'
		Me.RibbonButtonDelete.Description = "Delete the selected rule(s)"
		Me.RibbonButtonDelete.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonDelete.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonDelete.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonDelete.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonDelete.Name = "RibbonButtonDelete"
		Me.RibbonButtonDelete.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonDelete.Text = "&Delete Rule"
		Me.RibbonButtonDelete.ToolTip = "Delete  the selected rule(s)"
		'
		'RibbonGroupEdit2
		'
		Me.RibbonGroupEdit2.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupEdit2.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupEdit2.Items.Add(Me.RibbonButtonMoveUp)
		Me.RibbonGroupEdit2.Items.Add(Me.RibbonButtonMoveDown)
		Me.RibbonGroupEdit2.Items.Add(Me.RibbonButtonSetExecutionOrder)
		Me.RibbonGroupEdit2.LauncherToolTip = "Use these buttons to set rule execution order"
		Me.RibbonGroupEdit2.Name = "RibbonGroupEdit2"
		Me.RibbonGroupEdit2.Text = "Rule Order"
		'
		'RibbonButtonMoveUp
		'
		Me.RibbonButtonMoveUp.Description = "Move the rule up in execution order"
		Me.RibbonButtonMoveUp.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonMoveUp.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonMoveUp.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonMoveUp.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonMoveUp.Name = "RibbonButtonMoveUp"
		Me.RibbonButtonMoveUp.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonMoveUp.Text = "Move &Up"
		Me.RibbonButtonMoveUp.ToolTip = "Move the rule up in execution order"
		'
		'RibbonButtonMoveDown
		'
		Me.RibbonButtonMoveDown.Description = "Move the rule down in execution order"
		Me.RibbonButtonMoveDown.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonMoveDown.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonMoveDown.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonMoveDown.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonMoveDown.Name = "RibbonButtonMoveDown"
		Me.RibbonButtonMoveDown.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonMoveDown.Text = "Move D&own"
		Me.RibbonButtonMoveDown.ToolTip = "Move the rule down in execution order"
		'
		'RibbonButtonSetExecutionOrder
		'
		Me.RibbonButtonSetExecutionOrder.Description = "Set Execution Order"
		Me.RibbonButtonSetExecutionOrder.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSetExecutionOrder.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSetExecutionOrder.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonSetExecutionOrder.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonSetExecutionOrder.Name = "RibbonButtonSetExecutionOrder"
		Me.RibbonButtonSetExecutionOrder.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonSetExecutionOrder.Text = "Set Execution Order"
		Me.RibbonButtonSetExecutionOrder.ToolTip = "Set the execution order of all the rules to be what is shown in the grid"
		'
		'RibbonGroupSearch
		'
		Me.RibbonGroupSearch.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupSearch.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupSearch.Items.Add(Me.RibbonTextBoxFind)
		Me.RibbonGroupSearch.Items.Add(Me.RibbonButtonFindNext)
		Me.RibbonGroupSearch.Items.Add(Me.RibbonButtonReplace)
		Me.RibbonGroupSearch.LauncherToolTip = "Find all occurrences of a pattern"
		Me.RibbonGroupSearch.Name = "RibbonGroupSearch"
		Me.RibbonGroupSearch.Text = "Search"
		'
		'RibbonTextBoxFind
		'
		Me.RibbonTextBoxFind.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonTextBoxFind.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonTextBoxFind.Label = "&Find"
		Me.RibbonTextBoxFind.Name = "RibbonTextBoxFind"
		Me.RibbonTextBoxFind.TextAreaWidth = 160
		Me.RibbonTextBoxFind.ToolTip = "Find the given text in any column"
		'
		'RibbonButtonFindNext
		'
		Me.RibbonButtonFindNext.Description = "Find the next occurrence in the rules"
		Me.RibbonButtonFindNext.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonFindNext.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonFindNext.Name = "RibbonButtonFindNext"
		Me.RibbonButtonFindNext.Text = "Find &Next"
		Me.RibbonButtonFindNext.ToolTip = "Find the next occurrence in the rules"
		'
		'RibbonButtonReplace
		'
		Me.RibbonButtonReplace.Description = "Replace people or folders"
		Me.RibbonButtonReplace.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonReplace.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonReplace.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonReplace.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonReplace.Name = "RibbonButtonReplace"
		Me.RibbonButtonReplace.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonReplace.Text = "Replace"
		Me.RibbonButtonReplace.ToolTip = "Replace people or folders in bulk"
		'
		'RibbonGroupEdit111
		'
		Me.RibbonGroupEdit111.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupEdit111.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupEdit111.Items.Add(Me.RibbonButtonHelp)
		Me.RibbonGroupEdit111.LauncherToolTip = "Use these buttons to check the integrity of your rules"
		Me.RibbonGroupEdit111.Name = "RibbonGroupEdit111"
		Me.RibbonGroupEdit111.Text = "Help"
		'
		'RibbonButtonHelp
		'
		Me.RibbonButtonHelp.Description = "View the help file (requires PDF reader)"
		Me.RibbonButtonHelp.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonHelp.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonHelp.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonHelp.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonHelp.Name = "RibbonButtonHelp"
		Me.RibbonButtonHelp.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonHelp.Text = "View Help"
		Me.RibbonButtonHelp.ToolTip = "View the help file"
		'
		'RibbonTab2
		'
		Me.RibbonTab2.Groups.Add(Me.RibbonGroupOperations11)
		Me.RibbonTab2.Groups.Add(Me.RibbonGroupEdit1)
		Me.RibbonTab2.Groups.Add(Me.RibbonGroupOperations1)
		Me.RibbonTab2.Name = "RibbonTab2"
		Me.RibbonTab2.Text = "Actions"
		Me.RibbonTab2.ToolTip = "Actions that can be performed on or by rules"
		'
		'RibbonGroupOperations11
		'
		Me.RibbonGroupOperations11.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupOperations11.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupOperations11.Items.Add(Me.RibbonButtonBackup)
		Me.RibbonGroupOperations11.Items.Add(Me.RibbonButtonRestore)
		Me.RibbonGroupOperations11.LauncherToolTip = "Save or Print the rules"
		Me.RibbonGroupOperations11.Name = "RibbonGroupOperations11"
		Me.RibbonGroupOperations11.Text = "Backup"
		'
		'RibbonButtonBackup
		'
		Me.RibbonButtonBackup.Description = "Backup all rules"
		Me.RibbonButtonBackup.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonBackup.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonBackup.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonBackup.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonBackup.Name = "RibbonButtonBackup"
		Me.RibbonButtonBackup.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonBackup.Text = "Backup"
		Me.RibbonButtonBackup.ToolTip = "Backup all your rules"
		'
		'RibbonButtonRestore
		'
		Me.RibbonButtonRestore.Description = "Restore rules from a backup"
		Me.RibbonButtonRestore.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonRestore.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonRestore.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonRestore.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonRestore.Name = "RibbonButtonRestore"
		Me.RibbonButtonRestore.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonRestore.Text = "Restore"
		Me.RibbonButtonRestore.ToolTip = "Restore rules from a backup"
		'
		'RibbonGroupEdit1
		'
		Me.RibbonGroupEdit1.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupEdit1.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateRuleNames)
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateDuplicates)
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateStopActions)
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateFoldersAndContacts)
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateConsolidation)
		Me.RibbonGroupEdit1.Items.Add(Me.RibbonButtonValidateClear)
		Me.RibbonGroupEdit1.LauncherToolTip = "Use these buttons to check the integrity of your rules"
		Me.RibbonGroupEdit1.Name = "RibbonGroupEdit1"
		Me.RibbonGroupEdit1.Text = "Check Rules Integrity"
		'
		'RibbonButtonValidateRuleNames
		'
		Me.RibbonButtonValidateRuleNames.Description = "Find all rules with duplicate names"
		Me.RibbonButtonValidateRuleNames.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateRuleNames.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateRuleNames.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateRuleNames.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateRuleNames.Name = "RibbonButtonValidateRuleNames"
		Me.RibbonButtonValidateRuleNames.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateRuleNames.Text = "Identify Repeated Rule Names"
		Me.RibbonButtonValidateRuleNames.ToolTip = "Find all rules with duplicate names"
		'
		'RibbonButtonValidateDuplicates
		'
		Me.RibbonButtonValidateDuplicates.Description = "Find rules that perform the same actions with identical conditions"
		Me.RibbonButtonValidateDuplicates.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateDuplicates.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateDuplicates.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateDuplicates.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateDuplicates.Name = "RibbonButtonValidateDuplicates"
		Me.RibbonButtonValidateDuplicates.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateDuplicates.Text = "Find And Repair Duplicate Rules"
		Me.RibbonButtonValidateDuplicates.ToolTip = "Find rules that perform the same actions with identical conditions"
		'
		'RibbonButtonValidateStopActions
		'
		Me.RibbonButtonValidateStopActions.Description = "Find rules that don't end in a Stop action but should"
		Me.RibbonButtonValidateStopActions.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateStopActions.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateStopActions.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateStopActions.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateStopActions.Name = "RibbonButtonValidateStopActions"
		Me.RibbonButtonValidateStopActions.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateStopActions.Text = "Validate Stop Actions"
		Me.RibbonButtonValidateStopActions.ToolTip = "Find rules that don't end in a Stop action but should"
		'
		'RibbonButtonValidateFoldersAndContacts
		'
		Me.RibbonButtonValidateFoldersAndContacts.Description = "Find rules that don't contain valid contacts or folders"
		Me.RibbonButtonValidateFoldersAndContacts.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateFoldersAndContacts.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateFoldersAndContacts.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateFoldersAndContacts.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateFoldersAndContacts.Name = "RibbonButtonValidateFoldersAndContacts"
		Me.RibbonButtonValidateFoldersAndContacts.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateFoldersAndContacts.Text = "Verify Folders And Contacts"
		Me.RibbonButtonValidateFoldersAndContacts.ToolTip = "Find rules that don't contain valid contacts or folders"
		'
		'RibbonButtonValidateConsolidation
		'
		Me.RibbonButtonValidateConsolidation.Description = "Merge similar rules"
		Me.RibbonButtonValidateConsolidation.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateConsolidation.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateConsolidation.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateConsolidation.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateConsolidation.Name = "RibbonButtonValidateConsolidation"
		Me.RibbonButtonValidateConsolidation.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateConsolidation.Text = "Consolidate Rules"
		Me.RibbonButtonValidateConsolidation.ToolTip = "Merge similar rules"
		'
		'RibbonButtonValidateClear
		'
		Me.RibbonButtonValidateClear.Description = "Clear the warning flags"
		Me.RibbonButtonValidateClear.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateClear.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateClear.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonValidateClear.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonValidateClear.Name = "RibbonButtonValidateClear"
		Me.RibbonButtonValidateClear.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonValidateClear.Text = "Clear Violations"
		Me.RibbonButtonValidateClear.ToolTip = "Clear the warning flags"
		'
		'RibbonGroupOperations1
		'
		Me.RibbonGroupOperations1.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonGroupOperations1.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonGroupOperations1.Items.Add(Me.RibbonButtonExecuteAllRules)
		Me.RibbonGroupOperations1.Items.Add(Me.RibbonButtonExecuteSelectedRules)
		Me.RibbonGroupOperations1.LauncherToolTip = "Save or Print the rules"
		Me.RibbonGroupOperations1.Name = "RibbonGroupOperations1"
		Me.RibbonGroupOperations1.Text = "Execute Actions"
		'
		'RibbonButtonExecuteAllRules
		'
		Me.RibbonButtonExecuteAllRules.Description = "Execute all rules"
		Me.RibbonButtonExecuteAllRules.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonExecuteAllRules.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonExecuteAllRules.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonExecuteAllRules.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonExecuteAllRules.Name = "RibbonButtonExecuteAllRules"
		Me.RibbonButtonExecuteAllRules.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonExecuteAllRules.Text = "Execute &All Rules"
		Me.RibbonButtonExecuteAllRules.ToolTip = "Execute all rules"
		'
		'RibbonButtonExecuteSelectedRules
		'
		Me.RibbonButtonExecuteSelectedRules.Description = "Execute the selected rules"
		Me.RibbonButtonExecuteSelectedRules.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonExecuteSelectedRules.IconSet"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonExecuteSelectedRules.IconSet.Add(CType(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("RibbonButtonExecuteSelectedRules.IconSet1"), System.Drawing.Image)), C1.Framework.C1Icon))
		Me.RibbonButtonExecuteSelectedRules.Name = "RibbonButtonExecuteSelectedRules"
		Me.RibbonButtonExecuteSelectedRules.SupportedGroupSizing = C1.Win.Ribbon.SupportedGroupSizing.LargeImageOnly
		Me.RibbonButtonExecuteSelectedRules.Text = "Execute Selected Rule"
		Me.RibbonButtonExecuteSelectedRules.ToolTip = "Execute the selected rule"
		'
		'RibbonTab3
		'
		Me.RibbonTab3.Groups.Add(Me.RibbonGroup1)
		Me.RibbonTab3.Name = "RibbonTab3"
		Me.RibbonTab3.Text = "Tab"
		Me.RibbonTab3.Visible = False
		'
		'RibbonGroup1
		'
		Me.RibbonGroup1.Name = "RibbonGroup1"
		Me.RibbonGroup1.Text = "Group"
		'
		'RibbonTopToolBar1
		'
		Me.RibbonTopToolBar1.Name = "RibbonTopToolBar1"
		'
		'statusBar1
		'
		Me.statusBar1.LeftPaneItems.Add(Me.lblStatus)
		Me.statusBar1.LeftPaneItems.Add(Me.RibbonSeparator1)
		Me.statusBar1.LeftPaneItems.Add(Me.RibbonCBOMailbox)
		Me.statusBar1.LeftPaneItems.Add(Me.lblMailbox)
		Me.statusBar1.LeftPaneItems.Add(Me.RibbonSeparator2)
		Me.statusBar1.LeftPaneItems.Add(Me.lblRuleCount)
		Me.statusBar1.Location = New System.Drawing.Point(0, 422)
		Me.statusBar1.Name = "statusBar1"
		Me.statusBar1.Size = New System.Drawing.Size(908, 22)
		'
		'lblStatus
		'
		Me.lblStatus.Description = "Status Indicator"
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Text = "Status:"
		Me.lblStatus.ToolTip = "Status Indicator"
		'
		'RibbonSeparator1
		'
		Me.RibbonSeparator1.Name = "RibbonSeparator1"
		'
		'RibbonCBOMailbox
		'
		Me.RibbonCBOMailbox.Label = "Mailbox:"
		Me.RibbonCBOMailbox.Name = "RibbonCBOMailbox"
		Me.RibbonCBOMailbox.TextAreaWidth = 160
		Me.RibbonCBOMailbox.ToolTip = "Mailbox that contains the set of rules you're currently working with"
		'
		'lblMailbox
		'
		Me.lblMailbox.Description = "Mailbox Owner"
		Me.lblMailbox.Name = "lblMailbox"
		Me.lblMailbox.ToolTip = "Mailbox Owner"
		'
		'RibbonSeparator2
		'
		Me.RibbonSeparator2.Name = "RibbonSeparator2"
		'
		'lblRuleCount
		'
		Me.lblRuleCount.Description = "Number of Rules"
		Me.lblRuleCount.Name = "lblRuleCount"
		Me.lblRuleCount.Text = "Rule Count:"
		Me.lblRuleCount.ToolTip = "This is the number of rules"
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.FileName = "OpenFileDialog1"
		'
		'grdRules
		'
		Me.grdRules.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.grdRules.ColumnInfo = resources.GetString("grdRules.ColumnInfo")
		Me.grdRules.ColumnPickerInfo.SearchMode = C1.Win.C1FlexGrid.ColumnPickerSearchMode.None
		Me.grdRules.ColumnPickerInfo.ShowColumnMenuItem = False
		Me.grdRules.ColumnPickerInfo.ShowToolButton = False
		Me.grdRules.Dock = System.Windows.Forms.DockStyle.Fill
		Me.grdRules.Location = New System.Drawing.Point(0, 161)
		Me.grdRules.Name = "grdRules"
		Me.grdRules.Rows.DefaultSize = 19
		Me.grdRules.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
		Me.grdRules.Size = New System.Drawing.Size(908, 261)
		Me.grdRules.TabIndex = 14
		Me.grdRules.UseCompatibleTextRendering = False
		'
		'frmGridRules
		'
		Me.C1SizerLight1.SetAutoResize(Me, True)
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(908, 444)
		Me.Controls.Add(Me.grdRules)
		Me.Controls.Add(Me.statusBar1)
		Me.Controls.Add(Me.C1Ribbon1)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(924, 300)
		Me.Name = "frmGridRules"
		Me.Text = "Power Rules Manager"
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.C1Ribbon1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.statusBar1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.grdRules, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
