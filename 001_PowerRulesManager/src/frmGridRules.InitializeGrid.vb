Imports ElnetoShared

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

#Region "Grid Code"

    ''' <summary>
    ''' Rebuilds all twelve columns from scratch, restores the saved column widths and row height,
    ''' then binds m_RulesTable. Any error goes to ErrHandler and is only reported, not raised.
    ''' </summary>
    Private Function InitializeGrid() As Boolean
        On Error GoTo ErrHandler
        ' Called while the grid still holds its current data and sort, before anything below
        ' unbinds or clears it.
        CaptureGridSort()
        'Prepare the grid
        grdRules.DataSource = Nothing
        ' Drops per-row user data left over from the previous load so it cannot attach to the
        ' wrong rows.
        grdRules.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
        grdRules.Cols.Count = 12
        ' Leaves only the single fixed header row; data rows come from the binding at the end.
        grdRules.Rows.Count = 1
        grdRules.Rows.Fixed = 1

        grdRules.Cols(0).Caption = ""
        grdRules.Cols(0).Name = ""
        grdRules.Cols(0).Visible = True
        grdRules.Cols(0).DataType = GetType(System.Int32)
        grdRules.Cols(0).AllowSorting = False

        grdRules.Cols(1).Caption = "Order"
        grdRules.Cols(1).Name = "Order"
        grdRules.Cols(1).Visible = True
        grdRules.Cols(1).DataType = GetType(System.Int32)
        ' Saved widths are keyed by column index, so "ColumnWidth" & 1 reads "ColumnWidth1", and
        ' 40 is used when nothing is saved. The setting comes back as a string, so a non-numeric
        ' value raises an error and jumps to ErrHandler.
        grdRules.Cols(1).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 1, 40)
        grdRules.Cols(1).AllowEditing = False
        grdRules.Cols(1).AllowSorting = True

        grdRules.Cols(2).Caption = "Enabled"
        grdRules.Cols(2).Name = "Enabled"
        grdRules.Cols(2).Visible = True
        grdRules.Cols(2).DataType = GetType(System.Boolean)
        grdRules.Cols(2).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 2, 50)
        grdRules.Cols(2).AllowEditing = True
        grdRules.Cols(2).AllowSorting = True

        grdRules.Cols(3).Caption = "Name"
        grdRules.Cols(3).Name = "Name"
        grdRules.Cols(3).Visible = True
        grdRules.Cols(3).DataType = GetType(System.String)
        grdRules.Cols(3).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 3, 200)
        grdRules.Cols(3).AllowEditing = False
        grdRules.Cols(3).AllowSorting = True

        grdRules.Cols(4).Caption = "Runs On"
        grdRules.Cols(4).Name = "RunsOn"
        grdRules.Cols(4).Visible = True
        grdRules.Cols(4).DataType = GetType(System.String)
        grdRules.Cols(4).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 4, 50)
        grdRules.Cols(4).AllowEditing = False
        grdRules.Cols(4).AllowSorting = True

        grdRules.Cols(5).Caption = "Rule Applies When"
        grdRules.Cols(5).Name = "RuleAppliesWhen"
        grdRules.Cols(5).Visible = True
        grdRules.Cols(5).DataType = GetType(System.String)
        grdRules.Cols(5).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 5, 110)
        grdRules.Cols(5).AllowEditing = False
        grdRules.Cols(5).AllowSorting = True

        grdRules.Cols(6).Caption = "Conditions"
        grdRules.Cols(6).Name = "Conditions"
        grdRules.Cols(6).Visible = True
        grdRules.Cols(6).DataType = GetType(System.String)
        grdRules.Cols(6).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 6, 250)
        grdRules.Cols(6).AllowEditing = False
        grdRules.Cols(6).AllowSorting = True

        grdRules.Cols(7).Caption = "Actions"
        grdRules.Cols(7).Name = "Actions"
        grdRules.Cols(7).Visible = True
        grdRules.Cols(7).DataType = GetType(System.String)
        grdRules.Cols(7).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 7, 250)
        grdRules.Cols(7).AllowEditing = False
        grdRules.Cols(7).AllowSorting = True

        grdRules.Cols(8).Caption = "Exceptions"
        grdRules.Cols(8).Name = "Exceptions"
        grdRules.Cols(8).Visible = True
        grdRules.Cols(8).DataType = GetType(System.String)
        grdRules.Cols(8).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 8, 100)
        grdRules.Cols(8).AllowEditing = False
        grdRules.Cols(8).AllowSorting = True

        grdRules.Cols(9).Caption = "Short Folder Names"
        grdRules.Cols(9).Name = "ShortFolders"
        ' Columns 9 to 11 are hidden but still defined and typed, so their data is still loaded
        ' and sortable.
        grdRules.Cols(9).Visible = False
        grdRules.Cols(9).DataType = GetType(System.String)
        grdRules.Cols(9).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 9, 100)
        grdRules.Cols(9).AllowEditing = False
        grdRules.Cols(9).AllowSorting = True

        '--------------------------------------------------------------------------------
        grdRules.Cols(m_colLongFolderNames).Caption = "Long Folder Names"
        grdRules.Cols(m_colLongFolderNames).Name = "LongFolders"
        grdRules.Cols(m_colLongFolderNames).Visible = False
        grdRules.Cols(m_colLongFolderNames).DataType = GetType(System.String)
        grdRules.Cols(m_colLongFolderNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colLongFolderNames, 100)
        grdRules.Cols(10).Width = 100
        grdRules.Cols(m_colLongFolderNames).AllowEditing = False
        grdRules.Cols(m_colLongFolderNames).AllowSorting = True
        '--------------------------------------------------------------------------------

        grdRules.Cols(11).Caption = "Contact"
        grdRules.Cols(11).Name = "Contact"
        grdRules.Cols(11).Visible = False
        grdRules.Cols(11).DataType = GetType(System.String)
        grdRules.Cols(11).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & 11, 100)
        grdRules.Cols(11).AllowEditing = False
        grdRules.Cols(11).AllowSorting = True

        ' The default height follows the system menu height. For example, a MenuHeight of 20 gives
        ' 17-pixel rows.
        grdRules.Rows.DefaultSize = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "GridRowHeight", SystemInformation.MenuHeight - 3)
        'Formatting options
        grdRules.ExtendLastCol = True
        grdRules.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows

        grdRules.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn

        grdRules.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox

        'Fill the grid
        grdRules.DataSource = m_RulesTable
        ' Keeps a successful run from falling into the error handler.
        Exit Function

' If an error happens after DataSource was set to Nothing, the grid stays unbound and only partly
' configured.
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "PowerRulesManager.InitializeGrid")
    End Function
#End Region

End Class
