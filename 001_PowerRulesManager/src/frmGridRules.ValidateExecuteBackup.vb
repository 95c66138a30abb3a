' Validation, execution and backup commands for the rule grid, all driven from ribbon buttons, and
' every button here except Clear refuses to run while Save All is enabled. The three validators
' each rebuild the shared m_ruleViolators list, keyed by the column 1 value of a row and a column
' index. They then set grdRules.ShowErrors so the grid raises GetCellErrorInfo, which looks up
' that list to fill each cell's error text. The stop-processing and consolidation checks also
' record m_ruleViolatorsType and show the single frmFixWanted form so the user can ask for a fix.
' Backup turns every Outlook rule into XML text, writes it to a chosen file, and then exports the
' store's client rules to an .rwz file beside it through a Redemption session that shares
' Outlook's MAPI session. RestoreRulesFromRWZ takes that same store lookup the other way.
Option Compare Text

Imports System.Collections.ObjectModel
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoShared
Imports i00SpellCheck
Imports System.IO
Imports System.Xml
Imports C1.Win.C1FlexGrid
Imports PowerRulesManager.PowerRulesManagerShared


Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags rules whose action summary in column 7 mentions moving or deleting the message but not
    ''' stopping processing; with CompareMethod.Text the matches ignore case. For example, "move the
    ''' message to Archive" is flagged, while "delete the message, stop processing more rules" is
    ''' skipped.
    ''' </summary>
    Private Sub RibbonButtonValidateStopActions_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonValidateStopActions.Click
        On Error GoTo CatchException
        Dim grdRow As C1.Win.C1FlexGrid.Row
        Dim actionsSummary As String
        Dim actionSummaryLength As Integer
        Dim ruleViolator As CRuleViolator
        Dim rowIndex As Integer

        ' Save All being enabled means there are edits not yet saved, so the check is refused
        ' until the rules are saved, as the message says.
        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If

        If Not m_ruleViolators Is Nothing Then
            m_ruleViolators = Nothing
        End If
        ' A new list each run keeps violators from an earlier check out of the grid's error text.
        m_ruleViolators = New Collection(Of CRuleViolator)
        'need to sort on execution order ascending
        grdRules.Sort(SortFlags.Ascending, 1)

        'go through the rules and find ones that don't contain a "move the message" and/or a "delete the message" action
        'that also don't contain a "stop processing" action
        For rowIndex = 0 To grdRules.Rows.Count - 1
            grdRow = grdRules.Rows(rowIndex)
            ' A Nothing or empty cell makes every InStr below return 0, so such a row is never
            ' flagged.
            actionsSummary = grdRow(7)

            ' Despite its name, actionSummaryLength holds InStr's 1-based match position, and 0
            ' means no match; "delete the message" is only searched when "move the message" is
            ' absent.
            actionSummaryLength = InStr(actionsSummary, "move the message", CompareMethod.Text)
            If actionSummaryLength = 0 Then
                actionSummaryLength = InStr(actionsSummary, "delete the message", CompareMethod.Text)
            End If

            If actionSummaryLength > 0 Then
                actionSummaryLength = InStr(actionsSummary, "stop processing", CompareMethod.Text)
                'If the stop processinng action also exist, then don't include this row as a violator
                If actionSummaryLength > 0 Then
                    ' Acts as Continue For, skipping the violator for rules that already stop
                    ' processing.
                    GoTo onto_next_row
                End If
                ruleViolator = New CRuleViolator
                ' Row stores the column 1 value, not the grid index, so GetCellErrorInfo still
                ' finds the right row after the grid is resorted.
                ruleViolator.Row = grdRow(1)
                ruleViolator.Col = 7
                ruleViolator.Description = "This rule contains a Move action but no Stop Processing More Rules action."
                m_ruleViolators.Add(ruleViolator)
            End If
onto_next_row:
        Next rowIndex

        'we can only display errors and the fix wanted form at one time, so I'll handle flipping back and forth here
        If m_ruleViolators.Count > 0 Then
            ' With ShowErrors on, C1FlexGrid raises GetCellErrorInfo for the cells it paints, and
            ' Refresh forces the repaint so the new violators show at once.
            grdRules.ShowErrors = True
            grdRules.Refresh()
            ' Only one fix form is kept; it is created on first use and recreated once the user
            ' has closed it, because a closed form is disposed and can't be shown again.
            If m_myFrmFixWanted Is Nothing Then
                m_myFrmFixWanted = New frmFixWanted
            End If
            If m_myFrmFixWanted.IsDisposed Then
                m_myFrmFixWanted = Nothing
                m_myFrmFixWanted = New frmFixWanted
            End If
            If m_ruleViolators.Count = 1 Then
                m_myFrmFixWanted.ViolationDescription = "There was 1 rule found that lacked a Stop Processing More Rules action.  Would you like to have it fixed?"
            Else
                m_myFrmFixWanted.ViolationDescription = "There were " & m_ruleViolators.Count & " rules that lacked a Stop Processing More Rules action.  Would you like to have them fixed?"
            End If
            ' Records which check filled m_ruleViolators, so the list is known to hold
            ' stop-processing violators until another check replaces it.
            m_ruleViolatorsType = m_ruleViolatorsTypeStopProcessingMoreRules
            ' Show is non-modal: the handler returns while the form stays open and the grid keeps
            ' its error marks.
            m_myFrmFixWanted.Show()
        Else
            MsgBox("There were no rules found with a Move action and without a Stop Processing More Rules action.", , "Power Rules Manager")
        End If

        Exit Sub

CatchException:
        ' Any runtime error in the handler lands here, and whatever violators were added before it
        ' stay in m_ruleViolators.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateStopActions")

    End Sub

    ''' <summary>
    ''' Wraps each Outlook rule in CPowerRule and records the ones whose Invalid property is true,
    ''' using InvalidDescription as the error text. An InvalidACE value of 2 marks column 7, and
    ''' every other value marks column 6.
    ''' </summary>
    Private Sub RibbonButtonValidateFoldersAndContacts_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonValidateFoldersAndContacts.Click
        On Error GoTo CatchException
        Dim ruleIndex As Integer
        Dim olRule As Outlook.Rule
        Dim ppmRule As CPowerRule
        Dim ruleViolator As CRuleViolator

        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If

        If Not m_ruleViolators Is Nothing Then
            m_ruleViolators = Nothing
        End If
        m_ruleViolators = New Collection(Of CRuleViolator)
        ' The grid is left sorted by column 7, which doesn't affect error display because matching
        ' uses the column 1 value.
        grdRules.Sort(SortFlags.Ascending, 7)

        'go throught the outlook rules and compare them to the ones in the grid to see if any are invalid
        For ruleIndex = 1 To m_olRules.Count
            ' Outlook collections are 1-based, so the loop runs from 1 to Count.
            olRule = m_olRules.Item(ruleIndex)
            ppmRule = New CPowerRule(olRule)
            'compare them
            If (ppmRule.Invalid) Then
                GlobalShared.WriteToLog("RibbonButtonValidateFoldersAndContacts", "Found invalid rule: " & ppmRule.Name)
                ruleViolator = New CRuleViolator
                ' The cell only gets its error text if the grid's column 1 holds this same
                ' ExecutionOrder value.
                ruleViolator.Row = olRule.ExecutionOrder
                ruleViolator.Description = ppmRule.InvalidDescription
                If ppmRule.InvalidACE = 2 Then
                    ruleViolator.Col = 7
                Else
                    ruleViolator.Col = 6
                End If
                m_ruleViolators.Add(ruleViolator)
            End If
        Next ruleIndex
        GlobalShared.WriteToLog("RibbonButtonValidateFoldersAndContacts", "Found " & m_ruleViolators.Count & " invalid rules")

        If m_ruleViolators.Count > 0 Then
            grdRules.ShowErrors = True
            grdRules.Refresh()
            ' Unlike the other two checks, this one offers no fix form, only a count.
            MsgBox("There were " & m_ruleViolators.Count & " invalid rules found.", , "Power Rules Manager")
        Else
            MsgBox("There were no invalid rules found.", , "Power Rules Manager")
        End If

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateFoldersAndContacts")

    End Sub

    ''' <summary>
    ''' Finds neighbouring grid rows that could be merged into one rule. They must match
    ''' case-insensitively on columns 5, 7 and 8, both must be enabled in column 2, and
    ''' AreConditionsIdentical must report the same conditions. Only adjacent rows are compared, so
    ''' three matching rules in rows 4, 5 and 6 give two candidates: (4,5) and (5,6).
    ''' </summary>
    Private Sub RibbonButtonValidateConsolidation_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonValidateConsolidation.Click
        On Error GoTo CatchException
        Dim rowIndex As Integer
        Dim grdRow1 As C1.Win.C1FlexGrid.Row
        Dim toFolderA As String
        Dim grdRow2 As C1.Win.C1FlexGrid.Row
        Dim toFolderB As String
        Dim ruleViolator As CRuleViolator
        Dim rulePosition As Integer
        Dim olRule1 As Outlook.Rule
        Dim olRule2 As Outlook.Rule
        Dim ppmRule1 As CPowerRule
        Dim rule2Conditions As Outlook.RuleConditions
        Dim canBeConsolidated As Boolean
        Dim actionsSummaryA As String
        Dim actionsSummaryB As String
        Dim enabledA As Boolean
        Dim enabledB As Boolean
        ' currentLineNumber is a checkpoint set before each risky step, so the error message can
        ' say how far the scan got; its values are labels, not positions in the source.
        Dim currentLineNumber As Integer = 2

        'check for errors in the logic and in params
        'Validate errors will not always work due to ordering (ie, can't consolidate rules with move/copy and delete actions
        'after it if RicohQueue rule gets executed first and puts it in RicohQueue
        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If
        currentLineNumber = 4

        If Not m_ruleViolators Is Nothing Then
            m_ruleViolators = Nothing
        End If
        m_ruleViolators = New Collection(Of CRuleViolator)

        currentLineNumber = 6
        ' Sorting on columns 7 then 8 puts rules with equal summaries next to each other, which
        ' the neighbour-only comparison below relies on.
        grdRules.Sort(SortFlags.Ascending, 7, 8)

        currentLineNumber = 8
        ' Stopping at Count - 2 keeps rowIndex + 1 inside the grid. With 5 rows, rowIndex runs 1
        ' to 3 and compares rows 1 and 2, 2 and 3, then 3 and 4.
        For rowIndex = 1 To grdRules.Rows.Count - 2
            currentLineNumber = 10
            grdRow1 = grdRules.Rows(rowIndex)
            currentLineNumber = 12
            toFolderA = grdRow1(5)
            ' A Nothing cell becomes a Nothing string, so ToLower throws and the whole scan ends
            ' in the handler at checkpoint 12 or 16.
            toFolderA = toFolderA.ToLower
            currentLineNumber = 14
            grdRow2 = grdRules.Rows(rowIndex + 1)
            currentLineNumber = 16
            toFolderB = grdRow2(5)
            toFolderB = toFolderB.ToLower

            currentLineNumber = 18
            If toFolderA = toFolderB Then
                currentLineNumber = 20
                actionsSummaryA = grdRow1(7)
                actionsSummaryA = actionsSummaryA.ToLower
                actionsSummaryB = grdRow2(7)
                actionsSummaryB = actionsSummaryB.ToLower
                If actionsSummaryA = actionsSummaryB Then
                    currentLineNumber = 22
                    actionsSummaryA = grdRow1(8)
                    actionsSummaryA = actionsSummaryA.ToLower
                    actionsSummaryB = grdRow2(8)
                    actionsSummaryB = actionsSummaryB.ToLower
                    If actionsSummaryA = actionsSummaryB Then
                        'only do those who are enabled
                        enabledA = grdRow1(2)
                        enabledB = grdRow2(2)
                        If enabledA And enabledB Then
                            'look at the conditions
                            currentLineNumber = 24
                            ' The column 1 value is used directly as the 1-based index into
                            ' m_olRules, so it must equal the rule's position in that collection.
                            rulePosition = grdRow1(1)
                            currentLineNumber = 26
                            olRule1 = m_olRules.Item(rulePosition)
                            currentLineNumber = 28
                            rulePosition = grdRow2(1)
                            currentLineNumber = 30
                            olRule2 = m_olRules.Item(rulePosition)
                            currentLineNumber = 32
                            ppmRule1 = New CPowerRule(olRule1)
                            currentLineNumber = 34
                            rule2Conditions = olRule2.Conditions
                            currentLineNumber = 36
                            ' Only the first rule is wrapped; the second rule's raw RuleConditions
                            ' are passed in for comparison.
                            canBeConsolidated = ppmRule1.AreConditionsIdentical(rule2Conditions)
                            currentLineNumber = 38
                            If canBeConsolidated Then
                                'add to the list as a consolidation candidate
                                currentLineNumber = 40
                                ruleViolator = New CRuleViolator
                                ruleViolator.Row = grdRow1(1)
                                ruleViolator.Col = 1
                                ' Row marks the first rule of the pair and OtherRule the second;
                                ' column 1 is the cell that shows the message.
                                ruleViolator.Description = "This rule can be consolidated with the one in row " & grdRow2(1)
                                ruleViolator.OtherRule = grdRow2(1)
                                ' Inserted through InsertInOtherRuleOrder instead of Add, so the
                                ' list stays ascending by OtherRule.
                                InsertInOtherRuleOrder(ruleViolator)
                                ruleViolator = Nothing
                            End If
                            ' References are dropped for each pair so the COM objects from one
                            ' comparison are not held through the rest of the scan.
                            rule2Conditions = Nothing
                            ppmRule1 = Nothing
                            olRule2 = Nothing
                            olRule1 = Nothing
                        End If
                    End If
                End If
            End If
        Next rowIndex

        currentLineNumber = 50
        ' Restores the execution-order view once the scan is done; error marks still land
        ' correctly because they are keyed by the column 1 value.
        grdRules.Sort(SortFlags.Ascending, 1)

        If m_ruleViolators.Count > 0 Then
            grdRules.ShowErrors = True
            grdRules.Refresh()
            'we can only display errors and the fix wanted form at one time, so I'll handle flipping back and forth here
            If m_myFrmFixWanted Is Nothing Then
                m_myFrmFixWanted = New frmFixWanted
            End If
            If m_myFrmFixWanted.IsDisposed Then
                m_myFrmFixWanted = Nothing
                m_myFrmFixWanted = New frmFixWanted
            End If
            If m_ruleViolators.Count = 1 Then
                m_myFrmFixWanted.ViolationDescription = "There was 1 rule found that could be consolidated.  Would you like to consolidate it?"
            Else
                m_myFrmFixWanted.ViolationDescription = "There were " & m_ruleViolators.Count & " rules found that could be consolidated.  Would you like to consolidate them?"
            End If
            ' Marks the list as consolidation candidates, replacing any earlier stop-processing
            ' marking.
            m_ruleViolatorsType = m_ruleViolatorsTypeConsolidateRules
            m_myFrmFixWanted.Show()
        Else
            MsgBox("There were no rules that could be consolidated found.", , "Power Rules Manager")
        End If

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred at line " & currentLineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateConsolidation")
        ' A second box reports rowIndex, which together with the checkpoint locates the pair being
        ' compared.
        YSUtil_MsgBox("More information => RowIndex: " & rowIndex, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateConsolidation")
    End Sub

    ''' <summary>
    ''' Keeps m_ruleViolators ascending by OtherRule by inserting before the first entry with a
    ''' larger OtherRule, so equal values go after the ones already there. With existing values 3, 7
    ''' and 9, an incoming 7 is placed at index 2, giving 3, 7, 7 and 9, and an incoming 12 finds
    ''' nothing larger and is appended.
    ''' </summary>
    Private Sub InsertInOtherRuleOrder(ByVal ruleViolator As CRuleViolator)
        'insert the rule violator into current collection of other rules based on their other rule order value in ascending order.
        'I'll do this by looking at each current comparison to the rongging one.  If the incoming one is smaller (lower), then I'll put it at that point.
        'if reach the end and no spot is found, then I'll tack it at the end.
        On Error GoTo CatchException

        Dim testRow As Integer
        Dim testRuleViolator As CRuleViolator
        Dim i As Integer
        Dim insertPosition As Integer

        If Me.m_ruleViolators.Count = 0 Then
            Me.m_ruleViolators.Add(ruleViolator)
        Else
            insertPosition = -1
            testRow = ruleViolator.OtherRule
            For i = 0 To m_ruleViolators.Count - 1
                testRuleViolator = Me.m_ruleViolators(i)
                If testRuleViolator.OtherRule > testRow Then
                    testRow = testRuleViolator.OtherRule
                    insertPosition = i
                    Exit For
                End If
                testRuleViolator = Nothing
            Next i
            ' insertPosition stays -1 only when no existing entry has a larger OtherRule.
            If insertPosition = -1 Then
                m_ruleViolators.Add(ruleViolator)
            Else
                m_ruleViolators.Insert(insertPosition, ruleViolator)
            End If
        End If
        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.InsertIntoOtherRuleOrder")

    End Sub

    ''' <summary>
    ''' Runs for each painted cell while ShowErrors is on. It takes the column 1 value of the grid
    ''' row and returns the description of the first violator with that Row and the cell's column.
    ''' The search is linear over all violators for every cell, and a cell with no match keeps empty
    ''' error text.
    ''' </summary>
    Private Sub grdRules_GetCellErrorInfo(sender As System.Object, e As C1.Win.C1FlexGrid.GetErrorInfoEventArgs) Handles grdRules.GetCellErrorInfo
        On Error GoTo CatchException

        Dim ruleViolatorIndex As Integer
        Dim ruleViolator As Global.PowerRulesManager.CRuleViolator
        Dim olRow As Integer

        ' After Clear sets the list to Nothing, no cell gets error text even if ShowErrors were
        ' still on.
        If Not m_ruleViolators Is Nothing Then
            For ruleViolatorIndex = 0 To m_ruleViolators.Count - 1
                ruleViolator = m_ruleViolators.Item(ruleViolatorIndex)
                olRow = grdRules.Rows(e.Row)(1)
                If ruleViolator.Row = olRow Then
                    If ruleViolator.Col = e.Col Then
                        e.ErrorText = ruleViolator.Description
                        Exit For
                    End If
                End If
            Next
        End If

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.grdRules.GetCellErrorInfo")

    End Sub

    Private Sub RibbonButtonValidateClear_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonValidateClear.Click
        On Error GoTo CatchException

        ' Dropping the list and turning off ShowErrors removes all error marks; the fix form, if
        ' open, is left as it is.
        m_ruleViolators = Nothing
        grdRules.ShowErrors = False
        grdRules.Refresh()

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateClear")

    End Sub

    ''' <summary>
    ''' Passes the Outlook application, the rules collection and the grid itself to the execute
    ''' form. ShowDialog blocks until that form closes.
    ''' </summary>
    Private Sub RibbonButtonExecuteAllRules_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonExecuteAllRules.Click
        On Error GoTo CatchException
        Dim myExecuteForm As frmExecuteRules

        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If

        myExecuteForm = New frmExecuteRules
        myExecuteForm.olApp = Me.m_olApp
        myExecuteForm.olRules = Me.m_olRules
        myExecuteForm.grdRules = grdRules
        myExecuteForm.ExecuteAll = True
        myExecuteForm.ShowDialog()
        myExecuteForm = Nothing


        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonExecuteAllRules")

    End Sub

    ''' <summary>
    ''' Differs from Execute All only by setting ExecuteAll to False.
    ''' </summary>
    Private Sub RibbonButtonExecuteSelectedRules_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonExecuteSelectedRules.Click
        On Error GoTo CatchException
        Dim myExecuteForm As frmExecuteRules

        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If

        myExecuteForm = New frmExecuteRules
        myExecuteForm.olApp = Me.m_olApp
        myExecuteForm.olRules = Me.m_olRules
        myExecuteForm.grdRules = grdRules
        myExecuteForm.ExecuteAll = False
        myExecuteForm.ShowDialog()
        myExecuteForm = Nothing

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonExecuteSelectedRules")

    End Sub

    ''' <summary>
    ''' Builds the XML before asking for a file name, so a failed build ends the command without a
    ''' prompt. After the XML is written, the rwz name is derived from it: choosing
    ''' C:\Backups\Rules.xml gives C:\Backups\Rules-ClientRulesOnly.rwz. The rwz export runs whether
    ''' or not the XML write succeeded.
    ''' </summary>
    Private Sub RibbonButtonBackup_Click(sender As System.Object, e As System.EventArgs) Handles RibbonButtonBackup.Click
        On Error GoTo CatchException
        Dim xmlContent As String
        Dim xmlFileName As String
        Dim rwZFileName As String
        Dim xmlResult As Boolean

        If RibbonButtonSaveAll.Enabled Then
            MsgBox("You must Save All Rules before performing this action.", , "Power Rules Manager")
            Exit Sub
        End If

        xmlContent = BackupRulesToXML()
        ' BackupRulesToXML returns Nothing only when its error handler ran, since the function
        ' result is never assigned on that path.
        If xmlContent Is Nothing Then
            Exit Sub
        End If
        xmlFileName = SaveAsXML(YSUtil_GetUserDefaultFolder(False) & "Rules.xml")
        ' An empty name from SaveAsXML skips both files.
        If xmlFileName <> "" Then
            'do the xml file
            xmlResult = WriteToXMLFile(xmlFileName, xmlContent)
            'do the rwz file
            rwZFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(xmlFileName), _
                                                 System.IO.Path.GetFileNameWithoutExtension(xmlFileName) & "-ClientRulesOnly.rwz")
            BackupRulesToRWZ(rwZFileName)
        End If

        Exit Sub
CatchException:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonBackup")
    End Sub

    ''' <summary>
    ''' Exports the client rules of the mailbox named in RibbonCBOMailbox to an rwz file. It finds
    ''' the Outlook store whose DisplayName matches that text, opens it in a Redemption session that
    ''' shares Outlook's MAPI session, and reaches ClientRules through RDOStore2. It returns True
    ''' only after Export completes; a missing store shows a message and returns False.
    ''' </summary>
    Private Function BackupRulesToRWZ(rwzFileName As String) As Boolean
        On Error GoTo CatchException
        Dim wasSuccessful As Boolean = False
        Dim olNameSpace As Microsoft.Office.Interop.Outlook.NameSpace
        Dim olStores As Microsoft.Office.Interop.Outlook.Stores
        Dim olStore As Microsoft.Office.Interop.Outlook.Store
        Dim rdoSession As Redemption.RDOSession
        Dim rdoStore As Redemption.RDOStore
        Dim rdoStore2 As Redemption.RDOStore2
        Dim rdoClientRules As Redemption.RDOClientRules
        Dim storePosition As Integer
        Dim storeName As String
        Dim currentLineNumber As Integer = 2

        storeName = Me.RibbonCBOMailbox.Text
        GlobalShared.WriteToLog("BackupRulesToRWZ", "Backing up client rules for store '" & storeName & "' to " & rwzFileName)

        currentLineNumber = 4
        olNameSpace = Me.m_olApp.GetNamespace("MAPI")
        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        ' Assigning MAPIOBJECT makes the Redemption session reuse Outlook's logged-on MAPI session
        ' instead of logging on again.
        rdoSession.MAPIOBJECT = olNameSpace.MAPIOBJECT

        currentLineNumber = 6
        olStores = olNameSpace.Stores
        For storePosition = 1 To olStores.Count
            olStore = olStores.Item(storePosition)
            ' Option Compare Text makes this name match case-insensitive, and the first matching
            ' store wins.
            If olStore.DisplayName = storeName Then
                currentLineNumber = 8
                rdoStore = rdoSession.GetStoreFromID(olStore.StoreID)
                Exit For
            End If
            olStore = Nothing
        Next storePosition
        ' rdoStore is still Nothing only when no store's DisplayName matched.
        If rdoStore Is Nothing Then
            YSUtil_MsgBox("Could not find the store '" & storeName & "' for the RWZ backup.", MsgBoxResult.Ok, "PowerRulesManager.BackupRulesToRWZ")
            GoTo wrap_up
        End If

        currentLineNumber = 10
        rdoStore2 = rdoStore
        rdoClientRules = rdoStore2.ClientRules
        currentLineNumber = 12
        rdoClientRules.Export(rwzFileName)
        GlobalShared.WriteToLog("BackupRulesToRWZ", "Saved client rules to " & rwzFileName)
        wasSuccessful = True
' Reached both after a successful export and after a missing store, so references are dropped on
' both paths.
wrap_up:
        rdoClientRules = Nothing
        rdoStore2 = Nothing
        rdoStore = Nothing
        rdoSession = Nothing
        olStore = Nothing
        olStores = Nothing
        olNameSpace = Nothing
        Return wasSuccessful

' The error path returns without running wrap_up, and wasSuccessful is still False because it is
' set only after Export.
CatchException:
        YSUtil_MsgBox("Error occurred at line " & currentLineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.BackupRulesToRWZ")
        Return wasSuccessful

    End Function

    ''' <summary>
    ''' Mirrors BackupRulesToRWZ with the same store lookup and cleanup, but calls Import.
    ''' replaceExistingRules is passed straight through to Import.
    ''' </summary>
    Private Function RestoreRulesFromRWZ(rwzFileName As String, replaceExistingRules As Boolean) As Boolean
        'replicates the import rules functionality in Outlook 2013, which is still missing as of Office 365 as of 2018
        On Error GoTo CatchException
        Dim wasSuccessful As Boolean = False
        Dim olNameSpace As Microsoft.Office.Interop.Outlook.NameSpace
        Dim olStores As Microsoft.Office.Interop.Outlook.Stores
        Dim olStore As Microsoft.Office.Interop.Outlook.Store
        Dim rdoSession As Redemption.RDOSession
        Dim rdoStore As Redemption.RDOStore
        Dim rdoStore2 As Redemption.RDOStore2
        Dim rdoClientRules As Redemption.RDOClientRules
        Dim storePosition As Integer
        Dim storeName As String
        Dim currentLineNumber As Integer = 2

        storeName = Me.RibbonCBOMailbox.Text
        GlobalShared.WriteToLog("RestoreRulesFromRWZ", "Restoring client rules for store '" & storeName & "' from " & rwzFileName & "; ReplaceExistingRules=" & replaceExistingRules)

        currentLineNumber = 4
        olNameSpace = Me.m_olApp.GetNamespace("MAPI")
        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        rdoSession.MAPIOBJECT = olNameSpace.MAPIOBJECT

        currentLineNumber = 6
        olStores = olNameSpace.Stores
        For storePosition = 1 To olStores.Count
            olStore = olStores.Item(storePosition)
            If olStore.DisplayName = storeName Then
                currentLineNumber = 8
                rdoStore = rdoSession.GetStoreFromID(olStore.StoreID)
                Exit For
            End If
            olStore = Nothing
        Next storePosition
        If rdoStore Is Nothing Then
            YSUtil_MsgBox("Could not find the store '" & storeName & "' for the RWZ restore.", MsgBoxResult.Ok, "PowerRulesManager.RestoreRulesFromRWZ")
            GoTo wrap_up
        End If

        currentLineNumber = 10
        rdoStore2 = rdoStore
        rdoClientRules = rdoStore2.ClientRules
        currentLineNumber = 12
        rdoClientRules.Import(rwzFileName, replaceExistingRules)
        GlobalShared.WriteToLog("RestoreRulesFromRWZ", "Imported client rules from " & rwzFileName)
        wasSuccessful = True
wrap_up:
        rdoClientRules = Nothing
        rdoStore2 = Nothing
        rdoStore = Nothing
        rdoSession = Nothing
        olStore = Nothing
        olStores = Nothing
        olNameSpace = Nothing
        Return wasSuccessful

CatchException:
        YSUtil_MsgBox("Error occurred at line " & currentLineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RestoreRulesFromRWZ")
        Return wasSuccessful

    End Function

    ''' <summary>
    ''' Builds one XML string from every rule in m_olRules, in collection order, appending each
    ''' CPowerRule's XMLText between a Rules root and a FileVersion 4.0 header. A rule with empty
    ''' XMLText is skipped, with a warning unless silenceWanted is set. Any error other than
    ''' fetching an item leaves the result as Nothing.
    ''' </summary>
    Private Function BackupRulesToXML(Optional ByVal silenceWanted As Boolean = False) As String
        On Error GoTo CatchException
        Dim xmlContent As String
        Dim rulePosition As Integer

        Dim olRule As Outlook.Rule
        Dim ppmRule As CPowerRule
        Dim ruleXML As String
        Dim currentLineNumber As Integer = 2

        ' The document is built by string concatenation; rule fragments are appended as given,
        ' with no escaping or validation here.
        xmlContent = "<?xml version=""1.0""?>" & vbCrLf
        xmlContent &= "<Rules>" & vbCrLf
        xmlContent &= "<FileVersion>4.0</FileVersion>" & vbCrLf

        currentLineNumber = 4
        ' Sorts the grid by column 1 as a side effect; the XML order follows m_olRules, not the
        ' grid.
        grdRules.Sort(SortFlags.Ascending, 1)

        For rulePosition = 1 To m_olRules.Count
            'try catch here may not work in this scenario
            On Error Resume Next
            currentLineNumber = 6
            olRule = m_olRules.Item(rulePosition)
            'need to go liek this since getting a redemption wrapped om CDO object 
            If Not olRule Is Nothing Then
                ' Clears any error from the fetch and restores the handler before working on a
                ' rule that was fetched.
                Err.Clear()
                On Error GoTo CatchException
                currentLineNumber = 8
                ppmRule = New CPowerRule(olRule)
                currentLineNumber = 10
                ruleXML = ppmRule.XMLText
                If ruleXML = "" Then
                    If Not silenceWanted Then
                        MsgBox("Warning: Could not backup rule '" & olRule.Name & "'.  It will be skipped.", , "Power Rules Manager")
                    End If
                Else
                    xmlContent &= ruleXML
                End If
                ppmRule = Nothing
                currentLineNumber = 12
                ' Releases the runtime wrapper for each rule at once instead of waiting for
                ' garbage collection.
                If Runtime.InteropServices.Marshal.IsComObject(olRule) Then Runtime.InteropServices.Marshal.ReleaseComObject(olRule)
            End If
            ' Resetting olRule every pass is what makes a failed fetch on the next pass show up as
            ' Nothing instead of the previous rule.
            olRule = Nothing
        Next rulePosition

        xmlContent &= "</Rules>" & vbCrLf

        BackupRulesToXML = xmlContent
        Exit Function
CatchException:
        YSUtil_MsgBox("Error occurred at line " & currentLineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.BackupRulesToXML")
        YSUtil_MsgBox("Attempting to work on rule: " & rulePosition, MsgBoxResult.Ok, "PowerRulesManager.BackupRulesToXML")
    End Function

    ''' <summary>
    ''' Overwrites the file, or appends when append is True, then writes, flushes and closes,
    ''' returning True. On any failure it shows an OkCancel warning whose answer is ignored and
    ''' returns False. The ByRef arguments are not changed.
    ''' </summary>
    Private Function WriteToXMLFile(ByRef fullPathName As String, ByRef xmlContent As String, Optional ByVal append As Boolean = False) As Boolean
        On Error GoTo CatchException
        Dim result As Boolean = False
        Dim outStream As StreamWriter
        outStream = My.Computer.FileSystem.OpenTextFileWriter(fullPathName, append)
        outStream.Write(xmlContent)
        outStream.Flush()
        outStream.Close()
        Return True


CatchException:
        MsgBox("Warning: Could not write to file '" & fullPathName & "'.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.WriteToXMLFile")
        Err.Clear()
        Return result

    End Function
End Class
