' Rebuilds the rules grid from scratch and binds it to the rules table. It first calls
' CaptureGridSort while the grid is still bound, then unbinds and clears it. Next it defines each
' column's caption, name, type, editability and sorting, taking widths and row height from saved
' user settings. Finally it rebinds the grid to m_RulesTable. Any error along the way is reported
' in a message box and stops the setup wherever it reached.
Imports ElnetoShared

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

#Region "Grid Code"

    Private Function InitializeGrid() As Boolean
        On Error GoTo ErrHandler
        ' Runs before anything is cleared, so it reads the grid in its current, still-bound state.
        CaptureGridSort()
        'Prepare the grid
        grdRules.DataSource = Nothing
        grdRules.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
        ' Twelve columns are the unnamed first column plus the eleven m_col positions set up
        ' below, so each of those positions must be an index from 0 to 11.
        grdRules.Cols.Count = 12
        ' Only the single fixed header row is kept, so no stale data rows remain before rebinding.
        grdRules.Rows.Count = 1
        grdRules.Rows.Fixed = 1

        ' Column 0 has no caption or name, cannot be sorted, and is typed as an integer.
        grdRules.Cols(0).Caption = ""
        grdRules.Cols(0).Name = ""
        grdRules.Cols(0).Visible = True
        grdRules.Cols(0).DataType = GetType(System.Int32)
        grdRules.Cols(0).AllowSorting = False

        grdRules.Cols(m_colOrder).Caption = "Order"
        grdRules.Cols(m_colOrder).Name = "Order"
        grdRules.Cols(m_colOrder).Visible = True
        grdRules.Cols(m_colOrder).DataType = GetType(System.Int32)
        ' Saved widths are keyed by column index, e.g. "ColumnWidth1" if m_colOrder is 1, so
        ' renumbering a column makes it pick up another column's stored width. The last argument,
        ' 40, is used when nothing is stored. GetSetting returns a string that is converted
        ' implicitly to the width, so a non-numeric stored value raises an error and jumps to
        ' ErrHandler.
        grdRules.Cols(m_colOrder).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colOrder, 40)
        grdRules.Cols(m_colOrder).AllowEditing = False
        grdRules.Cols(m_colOrder).AllowSorting = True

        grdRules.Cols(m_colEnabled).Caption = "Enabled"
        grdRules.Cols(m_colEnabled).Name = "Enabled"
        grdRules.Cols(m_colEnabled).Visible = True
        grdRules.Cols(m_colEnabled).DataType = GetType(System.Boolean)
        grdRules.Cols(m_colEnabled).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colEnabled, 50)
        ' Enabled is the only column set to allow editing here. Every other data column is
        ' read-only in the grid.
        grdRules.Cols(m_colEnabled).AllowEditing = True
        grdRules.Cols(m_colEnabled).AllowSorting = True

        grdRules.Cols(m_colName).Caption = "Name"
        grdRules.Cols(m_colName).Name = "Name"
        grdRules.Cols(m_colName).Visible = True
        grdRules.Cols(m_colName).DataType = GetType(System.String)
        grdRules.Cols(m_colName).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colName, 200)
        grdRules.Cols(m_colName).AllowEditing = False
        grdRules.Cols(m_colName).AllowSorting = True

        grdRules.Cols(m_colRunsLocally).Caption = "Runs On"
        grdRules.Cols(m_colRunsLocally).Name = "RunsOn"
        grdRules.Cols(m_colRunsLocally).Visible = True
        grdRules.Cols(m_colRunsLocally).DataType = GetType(System.String)
        grdRules.Cols(m_colRunsLocally).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colRunsLocally, 50)
        grdRules.Cols(m_colRunsLocally).AllowEditing = False
        grdRules.Cols(m_colRunsLocally).AllowSorting = True

        grdRules.Cols(m_colRuleType).Caption = "Rule Applies When"
        grdRules.Cols(m_colRuleType).Name = "RuleAppliesWhen"
        grdRules.Cols(m_colRuleType).Visible = True
        grdRules.Cols(m_colRuleType).DataType = GetType(System.String)
        grdRules.Cols(m_colRuleType).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colRuleType, 110)
        grdRules.Cols(m_colRuleType).AllowEditing = False
        grdRules.Cols(m_colRuleType).AllowSorting = True

        grdRules.Cols(m_colConditions).Caption = "Conditions"
        grdRules.Cols(m_colConditions).Name = "Conditions"
        grdRules.Cols(m_colConditions).Visible = True
        grdRules.Cols(m_colConditions).DataType = GetType(System.String)
        grdRules.Cols(m_colConditions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colConditions, 250)
        grdRules.Cols(m_colConditions).AllowEditing = False
        grdRules.Cols(m_colConditions).AllowSorting = True

        grdRules.Cols(m_colActions).Caption = "Actions"
        grdRules.Cols(m_colActions).Name = "Actions"
        grdRules.Cols(m_colActions).Visible = True
        grdRules.Cols(m_colActions).DataType = GetType(System.String)
        grdRules.Cols(m_colActions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colActions, 250)
        grdRules.Cols(m_colActions).AllowEditing = False
        grdRules.Cols(m_colActions).AllowSorting = True

        grdRules.Cols(m_colExceptions).Caption = "Exceptions"
        grdRules.Cols(m_colExceptions).Name = "Exceptions"
        grdRules.Cols(m_colExceptions).Visible = True
        grdRules.Cols(m_colExceptions).DataType = GetType(System.String)
        grdRules.Cols(m_colExceptions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colExceptions, 100)
        grdRules.Cols(m_colExceptions).AllowEditing = False
        grdRules.Cols(m_colExceptions).AllowSorting = True

        grdRules.Cols(m_colShortFolderNames).Caption = "Short Folder Names"
        grdRules.Cols(m_colShortFolderNames).Name = "ShortFolders"
        ' The two folder-name columns and the Contact column are created and sized but hidden, so
        ' their data stays in the grid without being shown.
        grdRules.Cols(m_colShortFolderNames).Visible = False
        grdRules.Cols(m_colShortFolderNames).DataType = GetType(System.String)
        grdRules.Cols(m_colShortFolderNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colShortFolderNames, 100)
        grdRules.Cols(m_colShortFolderNames).AllowEditing = False
        grdRules.Cols(m_colShortFolderNames).AllowSorting = True

        '--------------------------------------------------------------------------------
        grdRules.Cols(m_colLongFolderNames).Caption = "Long Folder Names"
        grdRules.Cols(m_colLongFolderNames).Name = "LongFolders"
        grdRules.Cols(m_colLongFolderNames).Visible = False
        grdRules.Cols(m_colLongFolderNames).DataType = GetType(System.String)
        grdRules.Cols(m_colLongFolderNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colLongFolderNames, 100)
        grdRules.Cols(m_colLongFolderNames).Width = 100
        grdRules.Cols(m_colLongFolderNames).AllowEditing = False
        grdRules.Cols(m_colLongFolderNames).AllowSorting = True
        '--------------------------------------------------------------------------------

        grdRules.Cols(m_colContactNames).Caption = "Contact"
        grdRules.Cols(m_colContactNames).Name = "Contact"
        grdRules.Cols(m_colContactNames).Visible = False
        grdRules.Cols(m_colContactNames).DataType = GetType(System.String)
        grdRules.Cols(m_colContactNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colContactNames, 100)
        grdRules.Cols(m_colContactNames).AllowEditing = False
        grdRules.Cols(m_colContactNames).AllowSorting = True

        ' The default row height is the system menu height less three pixels unless the user has a
        ' saved value. For example, a menu height of 20 gives rows of 17.
        grdRules.Rows.DefaultSize = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "GridRowHeight", SystemInformation.MenuHeight - 3)
        'Formatting options
        grdRules.ExtendLastCol = True
        ' Whole rows can be dragged by the user.
        grdRules.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows

        ' Only one column can sort the grid at a time.
        grdRules.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn

        ' ListBox mode selects whole rows, in the manner of a list box.
        grdRules.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox

        'Fill the grid
        grdRules.DataSource = m_RulesTable
        Exit Function

ErrHandler:
        ' The message names this method and includes Err.Description. The grid keeps whatever
        ' state it had reached when the error occurred.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "PowerRulesManager.InitializeGrid")
    End Function
#End Region

End Class
