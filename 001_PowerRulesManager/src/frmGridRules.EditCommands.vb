' Handles the rules grid's commands: selection tracking that turns the single-row buttons on and
' off, add and edit through a modeless rule editor form, delete, move up and move down, save and
' refresh against the Outlook rules collection, column visibility toggles and find. The enabled
' state of RibbonButtonSaveAll serves as the pending-changes flag. SaveRules sets it, and a
' successful save or a plain refresh clears it. The m_inSelChange and m_inAfterEditingEvent fields
' keep handlers from re-entering. MoveIt edits m_RulesTable, and SetExecutionOrder later copies
' the grid's row order into each Outlook rule's ExecutionOrder.
Imports PowerRulesManager.PowerRulesManagerShared.GlobalShared
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Data
Imports C1.Win.C1FlexGrid
Imports C1.Win.Ribbon
Imports C1.Win.C1Command
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports ElnetoShared

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one string per searchable column, so a match position can be traced back to its row.
    ''' For each row it appends the row delimiter, the row index, the delimiter again and then the
    ''' cell text. Row 2 holding Inbox therefore adds the delimiter, 2, the delimiter and Inbox.
    ''' </summary>
    Private Sub SetEntireColumnText()

        Dim rowStr As String
        Dim folderNames_sb As New StringBuilder
        Dim senderNames_sb As New StringBuilder
        Dim ruleNames_sb As New StringBuilder
        Dim categoryNames_sb As New StringBuilder
        Dim toOrCcAddresses_sb As New StringBuilder
        Dim ExtractedURL_sb As New StringBuilder
        Dim ExtractedEmail_sb As New StringBuilder
        Dim ContactNames_sb As New StringBuilder

        ' Unlike the other loops here, which start at 1, this For Each also visits row 0.
        For Each row As Row In Me.grdRules.Rows
            rowStr = m_rowDelimiter & row.Index & m_rowDelimiter
            folderNames_sb.Append(rowStr & Me.grdRules(row.Index, 1))
            senderNames_sb.Append(rowStr & Me.grdRules(row.Index, 3))
            ruleNames_sb.Append(rowStr & Me.grdRules(row.Index, 11))
            categoryNames_sb.Append(rowStr & Me.grdRules(row.Index, 6))
            toOrCcAddresses_sb.Append(rowStr & Me.grdRules(row.Index, 9))
            ExtractedURL_sb.Append(rowStr & Me.grdRules(row.Index, m_colLongFolderNames))
            ExtractedEmail_sb.Append(rowStr & Me.grdRules(row.Index, 7))
            ContactNames_sb.Append(rowStr & Me.grdRules(row.Index, 8))
        Next

        m_searchableText(1) = folderNames_sb.ToString
        ' Columns 2, 4 and 5 get empty strings, so a search there finds nothing. Slots not
        ' assigned in this method keep whatever they held before.
        m_searchableText(2) = ""
        m_searchableText(3) = senderNames_sb.ToString
        m_searchableText(4) = ""
        m_searchableText(5) = ""
        m_searchableText(11) = ruleNames_sb.ToString
        m_searchableText(6) = categoryNames_sb.ToString
        m_searchableText(9) = toOrCcAddresses_sb.ToString
        m_searchableText(m_colLongFolderNames) = ExtractedURL_sb.ToString
        m_searchableText(7) = ExtractedEmail_sb.ToString
        m_searchableText(8) = ContactNames_sb.ToString

    End Sub

    Private Sub grdRules_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdRules.KeyDown

        ' Delete goes through the same handler as the ribbon button, so the save-first check and
        ' the confirmation still apply.
        If e.KeyCode = Keys.Delete Then
            RibbonButtonDelete_Click(Me, New EventArgs)
        Else
            If e.Control Then
                ' Ctrl+A selects every rule row from 1 upward and skips header row 0. It then
                ' recomputes the button state itself.
                If e.KeyCode = Keys.A Then
                    Dim row As Row
                    For i As Integer = 1 To Me.grdRules.Rows.Count - 1
                        row = Me.grdRules.Rows(i)
                        row.Selected = True
                        row = Nothing
                    Next
                    UpdateSingleRowCommandButtons()
                End If
            End If
        End If

    End Sub

    Private Sub grdRules_AfterSelChange(sender As Object, e As RangeEventArgs) Handles grdRules.AfterSelChange

        ' Ignores selection changes while the grid is being filled, or while
        ' UpdateSingleRowCommandButtons is running.
        If m_fillingGrid Or m_inSelChange Then Return

        UpdateSingleRowCommandButtons()

    End Sub

    Private Sub grdRules_Click(sender As Object, e As EventArgs) Handles grdRules.Click

        ' A click changes the selected rows, as AfterSelChange and Ctrl+A do.
        UpdateSingleRowCommandButtons()

    End Sub

    Private Sub grdRules_AfterEdit(sender As Object, e As RowColEventArgs) Handles grdRules.AfterEdit

        ' Guards against AfterEdit firing again while the rule update below is in progress.
        If m_inAfterEditingEvent Then Return

        m_inAfterEditingEvent = True
        ' Only the Enabled column goes to Outlook. The rule is found by the name in m_colName and
        ' gets the checkbox value. SaveRules then only marks changes as pending.
        If e.Col = m_colEnabled Then
            SetEnableRuleByName(CStr(Me.grdRules(e.Row, m_colName)), CBool(Me.grdRules(e.Row, m_colEnabled)))
            SaveRules(False)
        End If
        m_inAfterEditingEvent = False

    End Sub

    ''' <summary>
    ''' Edit, Move Up and Move Down act on one rule, so they are turned off once two or more rows
    ''' are selected. The count stops at 2 because only "more than one" matters. With 3 rows
    ''' selected the loop exits at 2 and enableSingle is False. With 0 or 1 selected the buttons
    ''' stay on.
    ''' </summary>
    Private Sub UpdateSingleRowCommandButtons()

        If m_inSelChange Then Return

        ' Set while the buttons change, so an AfterSelChange raised meanwhile returns at once.
        m_inSelChange = True

        Dim totalSelectedCount As Integer = 0
        For i As Integer = 1 To Me.grdRules.Rows.Count - 1
            If Me.grdRules.Rows(i).Selected Then
                totalSelectedCount = totalSelectedCount + 1
                If totalSelectedCount > 1 Then Exit For
            End If
        Next
        Dim enableSingle As Boolean = (totalSelectedCount <= 1)

        RibbonButtonEdit.Enabled = enableSingle
        RibbonButtonMoveUp.Enabled = enableSingle
        RibbonButtonMoveDown.Enabled = enableSingle
        m_inSelChange = False

    End Sub

    Private Sub RibbonButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonAdd.Click

        On Error GoTo ErrorHandler

        ' Opens the editor without blocking, in add mode. It shares the Outlook application, the
        ' rules collection and this grid. RuleFinished is handled when the editor is done.
        Dim f As New frmRuleEdit

        f.olApp = Me.m_olApp
        f.olRules = Me.m_olRules
        f.grdRules = Me.grdRules
        f.addRule = True
        f.caller = Me
        AddHandler f.RuleFinished, AddressOf m_ruleEditForm_RuleFinished
        ' With a header and five rule rows, Rows.Count is 6 and m_scrollToRow becomes 4.
        m_scrollToRow = Me.grdRules.Rows.Count - 2
        f.Show()

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, ,"PowerRulesManager.RibbonButtonAdd")

    End Sub

    Private Sub RibbonButtonEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonEdit.Click

        On Error GoTo ErrorHandler

        ' Both selection ends at row 0 means only the header is selected, so there is no rule to
        ' edit.
        If Me.grdRules.Selection.BottomRow = 0 And Me.grdRules.Selection.TopRow = 0 Then
            MsgBox("One row must be selected first.", MsgBoxStyle.OkCancel, "Power Rules Manager")
            Exit Sub
        End If

        Dim f As New frmRuleEdit

        f.olApp = m_olApp
        f.olRules = m_olRules
        f.grdRules = Me.grdRules
        f.addRule = False
        f.caller = Me
        AddHandler f.RuleFinished, AddressOf m_ruleEditForm_RuleFinished
        ' The current row becomes the row to scroll back to after editing.
        m_scrollToRow = Me.grdRules.RowSel
        f.Show()

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, ,"PowerRulesManager.RibbonButtonEdit")

    End Sub

    Private Sub RibbonButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonDelete.Click

        On Error GoTo ErrorHandler

        ' breakPt records how far the method got, and the error message reports it.
        Dim breakPt As Integer
        Dim result As MsgBoxResult
        breakPt = 2
        ' Deleting is refused while changes are pending. The user must run Save All first.
        If Me.RibbonButtonSaveAll.Enabled Then
            breakPt = 4
            result = MsgBox("Save rules before deleting selected rule.", MsgBoxStyle.MsgBoxSetForeground, "Save Warning")
            Exit Sub
        End If

        breakPt = 6
        ' SortedSet drops repeated values and keeps them in ascending order, ready for the reverse
        ' loop below. Cell values are converted to Integer when added, so a value that cannot
        ' convert raises an error that goes to the handler.
        Dim rulesToDelete As New SortedSet(Of Integer)

        For i As Integer = 1 To Me.grdRules.Rows.Count - 1
            If Me.grdRules.Rows(i).Selected Then
                If Me.grdRules(i, 1) IsNot Nothing Then
                    rulesToDelete.Add(Me.grdRules(i, 1))
                End If
            End If
        Next
        Dim nRulesToDelete As Integer = rulesToDelete.Count
        ' If no row carries the Selected flag, the current row RowSel is used instead, as long as
        ' it is not the header.
        If nRulesToDelete = 0 Then
            If Me.grdRules.RowSel > 0 Then
                If Me.grdRules(Me.grdRules.RowSel, 1) IsNot Nothing Then
                    rulesToDelete.Add(Me.grdRules(Me.grdRules.RowSel, 1))
                    nRulesToDelete = rulesToDelete.Count
                End If
            End If
        End If
        If nRulesToDelete = 0 Then
            Exit Sub
        End If

        breakPt = 8
        Dim dialogText As String
        If nRulesToDelete = 1 Then
            dialogText = "Are you sure you want to delete the selected rule?"
        Else
            dialogText = "Are you sure you want to delete the " & nRulesToDelete & " selected rules?"
        End If
        result = MsgBox(dialogText, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, "Confirm Delete")
        breakPt = 10
        WriteToLog("RibbonButtonDelete", "User asked to confirm delete of " & nRulesToDelete & " rule(s): " & result.ToString)
        If result = MsgBoxResult.Yes Then
            breakPt = 12
            Dim rulesArray(nRulesToDelete - 1) As Integer
            rulesToDelete.CopyTo(rulesArray)
            Dim rowNumber As Integer
            ' Removes from the highest value to the lowest, so each removal cannot shift the
            ' positions still waiting. For {2, 5, 7} the order is 7, then 5, then 2. Values of 0
            ' or less are skipped.
            For i As Integer = nRulesToDelete - 1 To 0 Step -1
                rowNumber = rulesArray(i)
                If rowNumber > 0 Then
                    WriteToLog("RibbonButtonDelete", "Removing rule " & rowNumber)
                    Me.m_olRules.Remove(rowNumber)
                End If
            Next
            breakPt = 14
            ' Saves at once and rebuilds the grid from the remaining rules.
            RibbonButtonSaveAll_Click(Me, New System.EventArgs)
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & breakPt & ".  Reason: " & Err.Description, ,"PowerRulesManager.RibbonButtonDelete")

    End Sub

    ''' <summary>
    ''' Keeps m_ruleViolators in step with the grid after a row is removed. It drops the first
    ''' violator on the deleted row and returns True if one was found. Exit For follows RemoveAt, so
    ''' the loop never reads past the shortened list. The second loop then shifts every later row
    ''' down by one, whether or not a match was found. Violators at rows 3, 5 and 8, with row 5
    ''' deleted, become 3 and 7.
    ''' </summary>
    Private Function RemoveRuleViolation(ByVal theDeletedRow As Integer) As Boolean

        On Error GoTo ErrorHandler

        Dim row As CRuleViolator
        RemoveRuleViolation = False
        For i As Integer = 0 To Me.m_ruleViolators.Count - 1
            row = Me.m_ruleViolators(i)
            If theDeletedRow = row.Row Then
                Me.m_ruleViolators.RemoveAt(i)
                RemoveRuleViolation = True
                Exit For
            End If
            row = Nothing
        Next
        For i As Integer = 0 To Me.m_ruleViolators.Count - 1
            row = Me.m_ruleViolators(i)
            If row.Row > theDeletedRow Then
                row.Row -= 1
            End If
            row = Nothing
        Next

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "PowerRulesManager.RemoveRuleViolation")

    End Function

    Private Sub RibbonButtonMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonMoveUp.Click
        MoveIt(True)
    End Sub

    Private Sub RibbonButtonMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonMoveDown.Click
        MoveIt(False)
    End Sub

    Private Sub MoveIt(ByVal up As Boolean)

        On Error GoTo ErrorHandler

        ' Clearing the sort makes grid row n show table row n - 1, with the header at row 0. The
        ' arithmetic below depends on that.
        Me.grdRules.SortDefinition = String.Empty

        If up Then
            ' Row 1 is already the first rule, and row 0 is the header.
            If Me.grdRules.RowSel <= 1 Then
                Exit Sub
            End If
            ' The row's values are copied, the row is removed and a new row is inserted one place
            ' earlier. With RowSel 4, table index 3 is reinserted at index 2, and grid row 3
            ' becomes the selection.
            Dim sourceRowDataLevel As Integer = Me.grdRules.RowSel - 1
            Dim sourceRow As DataRow = Me.m_RulesTable.Rows.Item(sourceRowDataLevel)
            Dim aRowData As Object() = sourceRow.ItemArray()
            Me.m_RulesTable.Rows.Remove(sourceRow)
            Dim newRow As DataRow = Me.m_RulesTable.NewRow
            newRow.ItemArray = aRowData
            Me.m_RulesTable.Rows.InsertAt(newRow, sourceRowDataLevel - 1)
            ' Rebinding the table refreshes the grid. The new order is written to Outlook later,
            ' through SetExecutionOrder during save or refresh.
            Me.grdRules.DataSource = Me.m_RulesTable
            Me.grdRules.Row = sourceRowDataLevel
            Me.grdRules.RowSel = sourceRowDataLevel
            SaveRules(False)
        Else
            ' RowSel equal to the table's row count means the last rule is selected, so it cannot
            ' move down.
            If Me.grdRules.RowSel = Me.m_RulesTable.Rows.Count Then
                Exit Sub
            End If
            Dim sourceRowDataLevel As Integer = Me.grdRules.RowSel - 1
            Dim sourceRow As DataRow = Me.m_RulesTable.Rows.Item(sourceRowDataLevel)
            Dim aRowData As Object() = sourceRow.ItemArray()
            Me.m_RulesTable.Rows.Remove(sourceRow)
            Dim newRow As DataRow = Me.m_RulesTable.NewRow
            newRow.ItemArray = aRowData
            ' With RowSel 4, index 3 is reinserted at index 4. That shows as grid row 5, which is
            ' index + 2, and the selection moves there.
            Me.m_RulesTable.Rows.InsertAt(newRow, sourceRowDataLevel + 1)
            Me.grdRules.DataSource = Me.m_RulesTable
            Me.grdRules.Row = sourceRowDataLevel + 2
            Me.grdRules.RowSel = sourceRowDataLevel + 2
            SaveRules(False)
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, ,"PowerRulesManager.MoveIt")

    End Sub

    Private Sub SetExecutionOrder()

        ' This function does all the work of putting the column ordering
        ' in the correct execution order position

        On Error GoTo ErrorHandler

        Dim breakPt As Integer

        breakPt = 2
        ' ruleIndex is declared outside the For loop so the error handler can still report which
        ' row failed.
        Dim ruleIndex As Integer
        ' Walks the grid from the bottom up. It takes each rule name from column 3, finds the
        ' Outlook rule by that name and sets its ExecutionOrder to the grid row index, so row 1
        ' gets order 1.
        For ruleIndex = Me.grdRules.Rows.Count - 1 To 1 Step -1
            breakPt = 4
            Dim row As Row = Me.grdRules.Rows(ruleIndex)
            breakPt = 6
            Dim myRuleName As String = CType(row(3), String)
            breakPt = 8
            Dim rule As Outlook.Rule = FetchRuleByName(myRuleName)
            breakPt = 10
            rule.ExecutionOrder = ruleIndex
            rule = Nothing
            row = Nothing
        Next
        ' Marks changes as pending, and enables Save All.
        SaveRules(False)

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & breakPt & ".  Reason: " & Err.Description, ,"PowerRulesManager.SetExecutionOrder")
        YSUtil_MsgBox("More information => ruleIndex: " & ruleIndex, ,"PowerRulesManager.SetExecutionOrder")
    End Sub

    Delegate Sub SetStatusTextCallback(ByVal text As String)
    Private Sub SetStatusText(ByVal theStatusMessage As String)

        ' Class to allow cross thread manipulation of Text property

        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.

        If Me.statusBar1.InvokeRequired Then
            ' Off the UI thread, the method calls itself again through the delegate on the form's
            ' thread, where the check is False and the label is set. Invoke waits until that
            ' finishes.
            Dim d As New SetStatusTextCallback(AddressOf SetStatusText)
            Me.Invoke(d, New Object() {theStatusMessage})
        Else
            Me.lblStatus.Text = theStatusMessage
        End If

    End Sub

    Delegate Sub SetRuleCountTextCallback(ByVal text As String)
    Private Sub SetRuleCountText(ByVal theRuleCountMessage As String)

        ' Class to allow cross thread manipulation of Text property

        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.

        If Me.statusBar1.InvokeRequired Then
            ' Marshals the call to the form's thread in the same way as SetStatusText, but updates
            ' the rule count label.
            Dim d As New SetRuleCountTextCallback(AddressOf SetRuleCountText)
            Me.Invoke(d, New Object() {theRuleCountMessage})
        Else
            Me.lblRuleCount.Text = theRuleCountMessage
        End If

    End Sub

    ''' <summary>
    ''' Writes settings under the app title and the PowerRulesManager section. The sort column index
    ''' and flags are stored only when the grid has a sort column. Each column's width is stored as
    ''' ColumnWidth followed by its index, such as ColumnWidth0.
    ''' </summary>
    Private Function SaveGridColumnWidthsAndSort() As Boolean

        On Error GoTo ErrorHandler

        Dim sc As Column = Me.grdRules.SortColumn
        Dim sf As SortFlags
        If sc IsNot Nothing Then
            sf = sc.Sort
            SaveSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "SortColumn", sc.Index)
            SaveSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "SortFlags", sf)
        End If
        Dim cols As ColumnCollection = Me.grdRules.Cols
        Dim c As Column
        For i As Integer = 0 To cols.Count - 1
            c = cols(i)
            WriteToLog("SaveGridColumnWidths", "Column " & c.Name & ".Width: " & c.Width)
            SaveSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "ColumnWidth" & i, c.Width)
        Next

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, ,"PowerRulesManager.SaveGridColumnWidths")

    End Function

    Private Sub RibbonButtonSaveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonSaveAll.Click

        On Error GoTo ErrorHandler

        SetStatusText("Status: Scanning")
        ' Layout is stored before InitializeGrid and FillGrid rebuild the grid below.
        SaveGridColumnWidthsAndSort()

        SetStatusText("Status: Updating")
        Dim olRules As Outlook.Rules = Me.m_olRules
        olRules.Save(True)
        SetRuleCountText("Rule Count: " & m_olRules.Count)
        SetStatusText("Status: Ready")

        InitializeGrid()
        If FillGrid() Then
            ' SetExecutionOrder calls SaveRules, which enables Save All again. That is why the
            ' disable must come after it.
            SetExecutionOrder()
        End If
        Me.RibbonButtonSaveAll.Enabled = False
        olRules = Nothing

        Exit Sub

ErrorHandler:
        Dim errNum As Integer = Err.Number
        ' Only this one error code gets special handling. During form closing it is reported.
        ' Otherwise it is cleared, save mode is reset and ShowInvalidRules selects the offending
        ' rules.
        If errNum = &H80004005 Then
            If Me.m_closingForm Then
                Dim errText As String = "(Error number " & errNum & ") " & Err.Description
                YSUtil_MsgBox("Error occurred while closing the form.  " & errText, MsgBoxStyle.OkOnly, "PowerRulesManager.SaveRules")
                MsgBox("An error occurred while saving the rules.  Reason: " & errText, ,"Power Rules Manager")
            Else
                ' Trapped error in between user edits, just reset save mode
                Err.Clear()
                SetStatusText("Status: Ready")
                Me.RibbonButtonSaveAll.Enabled = False
                ShowInvalidRules()
            End If
        Else
            Dim errText As String = "(Error number " & errNum & ") " & Err.Description
            YSUtil_MsgBox("Error occurred.  " & errText, MsgBoxStyle.OkOnly, "PowerRulesManager.SaveRules")
            MsgBox("An error occurred while saving the rules.  Reason: " & errText, ,"Power Rules Manager")
            SetStatusText("Status: Ready")
            Me.RibbonButtonSaveAll.Enabled = False
        End If

    End Sub

    Private Sub RibbonButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonRefresh.Click

        On Error GoTo ErrorHandler

        Dim breakpt As Integer = 2
        If Me.RibbonButtonSaveAll.Enabled Then
            Dim result As MsgBoxResult = MsgBox("There are unsaved rules. Do you want to save them before Refresh?", MsgBoxStyle.YesNoCancel, "Power Rules Manager")
            ' Yes saves first, No carries on with the reload, and Cancel stops the refresh.
            If result = MsgBoxResult.Cancel Then
                Exit Sub
            End If
            If result = MsgBoxResult.Yes Then
                RibbonButtonSaveAll_Click(Me, New EventArgs)
            End If
        End If

        breakpt = 4

        SetStatusText("Status: Scanning")

        ' Stores layout and pushes the grid order into the Outlook rules before the reload
        ' replaces them.
        SaveGridColumnWidthsAndSort()

        SetExecutionOrder()

        SetStatusText("Status: Updating")

        breakpt = 6
        ' The store name comes from saved settings, and "No Mailbox" is used when none is stored.
        Dim storeName As String = GetSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "StoreName", "No Mailbox")
        ' A True result leaves Save All enabled with a save-needed status. A False result disables
        ' it again, clearing the flag that SetExecutionOrder just set.
        If LoadRulesForStore(storeName, True) Then
            breakpt = 8
            SetRuleCountText("Rule Count: " & m_olRules.Count)
            SetStatusText("Status: Error save needed")
            Me.RibbonButtonSaveAll.Enabled = True
        Else
            breakpt = 10
            SetRuleCountText("Rule Count: " & m_olRules.Count)
            SetStatusText("Status: Ready")
            Me.RibbonButtonSaveAll.Enabled = False
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & breakpt & ".  Reason: " & Err.Description, ,"PowerRulesManager.RibbonButtonRefresh")

    End Sub

    ''' <summary>
    ''' Callers use this method to mark changes as pending. The ReloadGrid argument has no effect.
    ''' </summary>
    Public Sub SaveRules(Optional ByVal ReloadGrid As Boolean = False)

        ' NOTE: Originally, this method done a Save Rules themlsefs, but since Outlook changes retained 
        '       by the desktop client are live updated, there is no need to Save Rules at this time.
        '       Also, do not use the Rules Manager (within Outlook) concurrently while Rules changes
        '       are outstanding, as Outlook can get confused and pending changes can get lost.

        Me.RibbonButtonSaveAll.Enabled = True

    End Sub

    Private Sub ShowInvalidRules()

        MsgBox("An error occurred while saving the rules.  Reason: " &
               "Invalid actions or conditions." & vbNewLine &
               "The invalid rules will now be selected so that you can delete them, perform a bulk replace on them, or otherwise edit the offending rules. Note that you may have to scroll down to see them.", ,
               "Power Rules Manager")

        ' Clears earlier validation, then runs folder and contact validation with
        ' m_selectInvalidRules set only for that call.
        RibbonButtonValidateClear_Click(Me, New EventArgs)
        m_selectInvalidRules = True
        RibbonButtonValidateFoldersAndContacts_Click(Me, New EventArgs)
        m_selectInvalidRules = False

        If m_ruleViolators Is Nothing Then
            ' do nothing
        Else
            Dim cv As CRuleViolator
            ' Selects each violator's grid row. When m_ruleViolators is Nothing, nothing is
            ' selected.
            For i As Integer = 0 To Me.m_ruleViolators.Count - 1
                cv = Me.m_ruleViolators(i)
                Me.grdRules.Rows(cv.Row).Selected = True
                cv = Nothing
            Next
        End If

        ' The selection may now cover several rows, so the single-row buttons are recomputed.
        UpdateSingleRowCommandButtons()

    End Sub

    Private Sub RibbonToggleButtonViewByFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonToggleButtonViewByFolders.Click

        ' Both folder columns follow the toggle together, and m_FolderNamesVisible records the
        ' choice.
        If Me.RibbonToggleButtonViewByFolders.Pressed Then
            m_FolderNamesVisible = True
            Me.grdRules.Cols(m_colShortFolderNames).Visible = True
            Me.grdRules.Cols(m_colLongFolderNames).Visible = True
        Else
            m_FolderNamesVisible = False
            Me.grdRules.Cols(m_colShortFolderNames).Visible = False
            Me.grdRules.Cols(m_colLongFolderNames).Visible = False
        End If

    End Sub

    Private Sub RibbonToggleButtonViewByContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonToggleButtonViewByContacts.Click

        ' The contact column and m_ContactNamesVisible follow the toggle.
        If Me.RibbonToggleButtonViewByContacts.Pressed Then
            m_ContactNamesVisible = True
            Me.grdRules.Cols(m_colContactNames).Visible = True
        Else
            m_ContactNamesVisible = False
            Me.grdRules.Cols(m_colContactNames).Visible = False
        End If

    End Sub

    Private Sub RibbonTextBoxFind_ChangeCanceled(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonTextBoxFind.ChangeCanceled

        SetStatusText("Status: Ready")

    End Sub

    Private Sub RibbonTextBoxFind_ChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonTextBoxFind.ChangeCommitted

        On Error GoTo ErrorHandler

        Dim result As CCoordinate
        Dim breakPt As Integer = 2
        Dim searchForText As String = Me.RibbonTextBoxFind.Text

        ' Moves the cursor to row 1, column 0 before the search.
        Me.grdRules.Row = 1
        Me.grdRules.Col = 0

        Dim startingColumn As Integer = 1
        Dim searchColumn As Integer = 0
        Dim findMatchCase As Integer
        ' The stored setting defaults to "0". Any nonzero number turns on case-sensitive matching,
        ' and a non-numeric value raises an error that goes to the handler.
        findMatchCase = CInt(GetSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "CaseSensitiveSearch", "0"))
        Dim caseSensitive As Boolean
        If findMatchCase Then
            caseSensitive = True
        Else
            caseSensitive = False
        End If
        ' Whole-cell matching and wildcards are always off for this box.
        Dim wholeCellOnly As Boolean = False
        Dim useWildcards As Boolean = False
        breakPt = 4
        result = FindInGrid(searchForText, startingColumn, searchColumn, caseSensitive, wholeCellOnly, useWildcards)
        If result Is Nothing Then
            MsgBox("No matches found.", , "Power Rules Manager")
        Else
            breakPt = 6
            WriteToLog("TextBoxFind", "Found '" & searchForText & "' in row, col: " & result.Row & ", " & result.Col)
            ' Moves the cursor to the match and selects that single cell. The final True asks the
            ' grid to bring it into view.
            Me.grdRules.Row = result.Row
            Me.grdRules.Col = result.Col
            Me.grdRules.Select(result.Row, result.Col, result.Row, result.Col, True)
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & breakPt & ".  Reason: " & Err.Description, ,"PowerRulesManager.RibbonButtonTextBoxFind")

    End Sub

End Class
