' Edits one Outlook rule, either a new one created at load or the one picked from the caller's
' grid, and shows it as rich text that CPowerRule renders into rtfExRuleAsText. Hyperlinks in that
' text carry "::"-separated fields naming the action, condition or exception, the element kind and
' the entity type. A click routes to a Get* helper that shows a dialog, writes the chosen value
' straight onto m_olRule and returns True on confirmation, after which the text is rendered again
' and OK is enabled. OK checks the rule, writes enabled state, order and name, and raises
' RuleFinished(True). Cancel removes a just-created rule or restores the XML snapshot taken at
' load, then raises RuleFinished(False). Both paths then call Cleanup and close, so olApp,
' olRules, grdRules and addRule must be set before the form loads.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports PowerRulesManager.PowerRulesManagerShared
Imports PowerRulesManager.PowerRulesManagerShared.GlobalShared
Imports ElnetoShared.CYSUtil
Imports System.IO
Imports C1.Win.C1FlexGrid

Public Class frmRuleEdit

    ''' <summary>
    ''' Source of the MAPI namespace that the recipient, address list, account, category and folder
    ''' helpers use for their pickers.
    ''' </summary>
    Private m_olApp As Outlook.Application
    ''' <summary>
    ''' Rules collection holding m_olRule. Its Count gives the default name and the upper bound of
    ''' the execution order, and new rules are created in it and removed from it on cancel.
    ''' </summary>
    Private m_olRules As Outlook.Rules
    ''' <summary>
    ''' Only the selected row is read, at load, to find the existing rule to edit.
    ''' </summary>
    Private m_grdRules As C1FlexGrid
    ''' <summary>
    ''' The rule being edited. Every Get* helper and the insert dialogs write to it directly, so
    ''' their changes are already on the rule before OK is pressed.
    ''' </summary>
    Private m_olRule As Outlook.Rule
    ''' <summary>
    ''' Wrapper around m_olRule that renders the rule text, produces and restores the XML snapshot,
    ''' lists enabled actions and disables a line's entry by line number.
    ''' </summary>
    Private m_powerRule As CPowerRule
    Private m_caller As frmGridRules
    ''' <summary>
    ''' XML snapshot of an existing rule, taken at load before any edit. It stays Nothing for a new
    ''' rule, which tells cmdCancel_Click to skip the rollback.
    ''' </summary>
    Private m_ruleAsXML As String
    ''' <summary>
    ''' True when the form creates a new rule. Load and cmdCancel_Click branch on it.
    ''' </summary>
    Private m_addRuleWanted As Boolean
    ''' <summary>
    ''' Last flag text chosen in GetFlagTo. GetMarkInterval reuses it when the rule's MarkAsTask
    ''' action has no FlagTo yet.
    ''' </summary>
    Private m_ruleFlagTo As String
    ''' <summary>
    ''' Set once the resizing setting has been read, so the stored setting is read on the first
    ''' resize event only.
    ''' </summary>
    Private m_resizingControlEnabledInitialized As Boolean
    Private m_resizingControlEnabled As Boolean
    ''' <summary>
    ''' Start and length of the line selection worked out in the click handler and applied later by
    ''' SelectTimer_Tick.
    ''' </summary>
    Private m_SelectFirst As Integer
    Private m_SelectRange As Integer

    ''' <summary>
    ''' Grid column whose value Load uses directly as the index into m_olRules.
    ''' </summary>
    Private Const m_colOrder As Integer = 1

    ''' <summary>
    ''' SaveWanted is True from cmdOK_Click and False from cmdCancel_Click. It is raised while the
    ''' form's references are still set, before Cleanup.
    ''' </summary>
    Public Event RuleFinished(ByVal SaveWanted As Boolean)

    Public Property caller() As frmGridRules
        Get
            caller = Me.m_caller
        End Get
        Set(ByVal Value As frmGridRules)
            Me.m_caller = Value
        End Set
    End Property

    Public Property olApp() As Outlook.Application
        Get
            olApp = Me.m_olApp
        End Get
        Set(ByVal Value As Outlook.Application)
            Me.m_olApp = Value
        End Set
    End Property

    Public Property olRules() As Outlook.Rules
        Get
            olRules = Me.m_olRules
        End Get
        Set(ByVal Value As Outlook.Rules)
            Me.m_olRules = Value
        End Set
    End Property

    Public Property grdRules() As C1FlexGrid
        Get
            grdRules = Me.m_grdRules
        End Get
        Set(ByVal Value As C1FlexGrid)
            Me.m_grdRules = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because Load decides here between creating a rule and
    ''' editing the selected one.
    ''' </summary>
    Public Property addRule() As Boolean
        Get
            Return m_addRuleWanted
        End Get
        Set(ByVal value As Boolean)
            m_addRuleWanted = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the form from either a new or an existing rule. Errors jump to the handler, which
    ''' reports the message and leaves the form open in whatever state it reached.
    ''' </summary>
    Private Sub frmRuleEdit_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        On Error GoTo ErrHandler

        Call YSUtil_SetTheme(Me)

        rtfExRuleAsText.Text = ""

        'Set this to readonly to keep user from messing with the rtf text; they must use the command buttons above the rtf text ot insert new actions, conditions, and exceptions so that the underlying objects are properly assigned.
        rtfExRuleAsText.rtb.ReadOnly = True
        ' Puts the caret at the start with nothing selected.
        rtfExRuleAsText.rtb.Select(0, 0)

        If m_addRuleWanted = True Then
            'A new rule is being created, not an existing modified.  Determine the type and load up the Power Rules ojbect so the user can start building the rule.
            Dim newRuleForm As New frmGetRuleType
            Dim dialogResult As System.Windows.Forms.DialogResult
            Dim RuleTypeWanted As Outlook.OlRuleType
            Dim RuleNameWanted As String
            ' Asks for the rule type first, because Rules.Create needs it.
            dialogResult = newRuleForm.ShowDialog()

            ' On cancel m_olRule is still Nothing, so cmdCancel_Click's search for it matches no
            ' rule and removes nothing. It then raises RuleFinished(False), clears references and
            ' closes; Exit Sub stops Load from touching the cleared fields.
            If dialogResult = Windows.Forms.DialogResult.Cancel Then
                Call cmdCancel_Click(Me, New System.EventArgs)
                Exit Sub
            End If

            RuleTypeWanted = newRuleForm.RuleTypeWanted

            'Create a new rule
            'Default name in Outlook is "Rule N" where n is the number of existing rules+ 1
            RuleNameWanted = "Rule " & m_olRules.Count + 1

            ' Create adds the rule to m_olRules, so Count includes it from here on.
            m_olRule = m_olRules.Create(RuleNameWanted, RuleTypeWanted)

            'Set the powerRule object based on the olRule object
            m_olRule.Enabled = True
            chkEnabled.CheckState = CheckState.Checked
            ' Count now includes the new rule, so with 5 earlier rules the order is 6, the last
            ' position.
            m_olRule.ExecutionOrder = m_olRules.Count

            ' Maximum is raised before Value for the same reason given in the edit branch below.
            ' Here Value equals Count, the top of the range.
            nudExecutionOrder.Maximum = m_olRules.Count
            nudExecutionOrder.Value = m_olRule.ExecutionOrder
            txtName.Text = RuleNameWanted

            ' Wraps the rule only after its enabled state and order are set, so the first
            ' rendering shows them.
            m_powerRule = New CPowerRule(m_olRule)
            m_powerRule.RTFText(Me.rtfExRuleAsText)

        Else
            'An existing rule is being modified. Determine which row was clicked and get the underlying Outlook rule object.
            Dim grcSel As C1.Win.C1FlexGrid.Row
            Dim lngRuleOrder As Integer

            grcSel = grdRules.Rows(grdRules.RowSel)
            ' The value in the order column of the selected row is used as-is as the Item index
            ' into m_olRules.
            lngRuleOrder = m_grdRules(grdRules.RowSel, m_colOrder)
            m_olRule = m_olRules.Item(lngRuleOrder)

            ' A Nothing rule skips the whole block and reaches the message at the end of Load.
            If Not m_olRule Is Nothing Then
                m_powerRule = New CPowerRule(m_olRule)
                If m_powerRule.Enabled = True Then
                    Me.chkEnabled.CheckState = CheckState.Checked
                Else
                    Me.chkEnabled.CheckState = CheckState.Unchecked
                End If
                ' Maximum is set before Value on purpose. NumericUpDown throws if Value is outside
                ' Minimum..Maximum, and the designer default is 999. With 8 rules the range is 1
                ' to 8.
                Me.nudExecutionOrder.Maximum = m_olRules.Count
                Me.nudExecutionOrder.Value = m_powerRule.ExecutionOrder
                Me.txtName.Text = m_powerRule.Name

                If m_powerRule.IsLocalRule = True Then
                    Me.lblRuleRunsWhere.Text = "Rule runs on client"
                Else
                    Me.lblRuleRunsWhere.Text = "Rule runs on server"
                End If

                m_powerRule.RTFText(Me.rtfExRuleAsText)
                ' Snapshot taken before any edit, so cmdCancel_Click can compare the rule against
                ' it and roll back.
                m_ruleAsXML = m_powerRule.XMLText

            End If

        End If

        ' Reached when no rule was found for the selected row. The message asks for a selection
        ' and the form closes.
        If Me.m_olRule Is Nothing Then
            'This means the form was cancelled out.
            MsgBox("One row must be selected first.", MsgBoxStyle.OkCancel, "Power Rules Manager")
            Me.Close()
        End If

        ' Setting the checkbox, the order and the name above fired the change handlers, which
        ' enabled OK. Disabling it here means only later user edits enable saving.
        cmdOK.Enabled = False
        Me.rtfExRuleAsText.Enabled = True

        Me.Refresh()

        Me.Activate()
        Call WriteToLog("frmRuleEdit.Load", "Activating")

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.Load")
    End Sub

    ''' <summary>
    ''' Highlights the whole line that was clicked. For example, if the clicked line starts at
    ''' character 40 and the next line at 72, the selection is 40 with length 32.
    ''' </summary>
    Private Sub rtfExRuleAsText_RTBClickEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtfExRuleAsText.RTBClickEvent
        On Error GoTo ErrHandler

        Dim textStartPt As Integer
        ' Index of the first character of the line holding the caret, which the click has just
        ' placed.
        textStartPt = rtfExRuleAsText.GetFirstCharIndexOfCurrentLine                    ' The first character of the line being edited
        Dim lineNumber As Integer
        lineNumber = rtfExRuleAsText.GetLineFromCharIndex(textStartPt)                  ' The sequential line number of the line being edited
        Dim firstCharOfCurrentLine As Integer
        firstCharOfCurrentLine = rtfExRuleAsText.GetFirstCharIndexFromLine(lineNumber)  ' The character at which the line being edited starts
        Dim firstCharOfNextLine As Integer
        firstCharOfNextLine = rtfExRuleAsText.GetFirstCharIndexFromLine(lineNumber + 1) ' The character at which the next line starts
        ' Past the last line GetFirstCharIndexFromLine returns -1, so the end of the text closes
        ' the range instead.
        If firstCharOfNextLine = -1 Then firstCharOfNextLine = rtfExRuleAsText.TextLength
        m_SelectFirst = firstCharOfCurrentLine
        m_SelectRange = firstCharOfNextLine - firstCharOfCurrentLine
        ' The selection is not applied here. The timer applies it on its next tick, after this
        ' click event has finished.
        SelectTimer.Start()
        Call WriteToLog("RuleLineClicked", "Regular click occurred at line " & lineNumber)
        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.Click")
    End Sub

    ''' <summary>
    ''' Handles a click on a link in the rule text. It parses the link into the ACE kind, the
    ''' element and the entity type, sends the element to the matching Get* helper, and renders the
    ''' rule again if the helper reports a change.
    ''' </summary>
    Private Sub rtfExRuleAsText_HyperlinkClicked(ByVal sender As Object, ByVal e As RichTextBoxEx.CustomLinkInfoEventArgs) Handles rtfExRuleAsText.HyperlinkClicked
        Dim updateStatus As Boolean
        Dim rltLineAsXML As String = String.Empty
        On Error GoTo ErrHandler

        Call WriteToLog("RuleLinkClicked", "Link clicked: " & e.CustomLinkInfo.Hyperlink)
        Dim lineNumber As Integer
        ' lineNumber is a progress marker reported by the error handler, not a line of the rule
        ' text.
        lineNumber = 2
        rltLineAsXML = e.CustomLinkInfo.Hyperlink
        If rltLineAsXML.Contains("file://") Then
            rltLineAsXML = rltLineAsXML.Replace("file://", "")

            updateStatus = False
            Call WriteToLog("RuleLinkClicked", "hyperLinkText: " & rltLineAsXML)

            ' Parse element
            Dim strElements() As String = Split(rltLineAsXML, "::")
            lineNumber = 1001
            Dim strAccountString As String
            Dim strSubElements() As String
            ' With more than three fields, the field four places from the end is split on commas.
            ' With four fields that is field 0, so "Action" yields one part.
            If strElements.Length > 3 Then
                strAccountString = strElements(strElements.Length - 4)
                strSubElements = Split(strAccountString, ",")
            Else
                strSubElements = Nothing
            End If
            Dim rltACE As String
            'Parse out
            If strSubElements IsNot Nothing AndAlso strSubElements.Length > 1 Then rltACE = strSubElements(1) Else rltACE = strElements(0)
            ' Keeps what follows the last "#". Without a "#", LastIndexOf gives -1 and the whole
            ' string is kept, so "x#Condition" becomes "Condition" and "Action" stays "Action".
            rltACE = rltACE.Substring(rltACE.LastIndexOf("#") + 1)
            Dim rltElement As String = strElements(1)
            Dim rltEntityType As String = strElements(2)
            Call WriteToLog("RuleAsText_LinkClicked", "ACE: " & rltACE & "; " & "Element: " & rltElement & "; " & "EntityType: " & rltEntityType)
            lineNumber = 4
            For x As Integer = 3 To strElements.GetLength(0) - 1
                lineNumber = 41
                Dim strEntityString As String = strElements(x)
                lineNumber = 42
                Call WriteToLog("RuleAsText_LinkClicked", "Entity " & x & ": " & strEntityString)
                lineNumber = 43
            Next
            lineNumber = 6
            'Do whatever you need reading and manipulating the elements

            lineNumber = 8
            ' Each helper returns True only when the user confirmed a change that it wrote to
            ' m_olRule. An element not listed here leaves updateStatus False, so nothing is
            ' rendered again.
            If rltElement = "Account" Then
                lineNumber = 10
                updateStatus = GetAccount(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "AddressList" Then
                lineNumber = 12
                updateStatus = GetAddressList(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Categories" Then
                lineNumber = 14
                updateStatus = GetCategory(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Importance" Then
                lineNumber = 16
                updateStatus = GetImportance(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "File" Then
                lineNumber = 18
                updateStatus = GetFile(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Form" Then
                lineNumber = 20
                updateStatus = GetForm(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "FlagTo" Then
                lineNumber = 22
                updateStatus = GetFlagTo(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Folder" Then
                lineNumber = 24
                updateStatus = GetFolder(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "MarkInterval" Then
                lineNumber = 26
                updateStatus = GetMarkInterval(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Recipient" Then
                lineNumber = 28
                updateStatus = GetRecipients(rltACE, rltEntityType, strElements)

            ElseIf rltElement = "Text" Then
                lineNumber = 30
                updateStatus = GetText(rltACE, rltEntityType, strElements)
            Else
                lineNumber = 32
                MsgBox("Unrecognized Entity Type: " & rltEntityType, MsgBoxStyle.OkOnly, "PowerRulesManager.RuleClicked")
            End If

            If strSubElements IsNot Nothing Then Array.Clear(strSubElements, 0, strSubElements.Length)
        Else
            MsgBox("Unrecognized link", MsgBoxStyle.OkOnly, "PowerRulesManager.RuleClicked")
        End If

        lineNumber = 34
        ' The control is emptied before RTFText writes into it, so the rule text is built from
        ' scratch and reflects the change just made.
        If updateStatus = True Then
            Me.rtfExRuleAsText.Text = ""
            m_powerRule.RTFText(Me.rtfExRuleAsText)
            ' Ok to save
            cmdOK.Enabled = True
        End If

        lineNumber = 36

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line :" & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.LinkClicked")
    End Sub

    ''' <summary>
    ''' Drops the references to the Outlook objects, the wrapper, the grid and the caller. Both
    ''' buttons call it after RuleFinished and just before Close, since any later use of m_olRule or
    ''' m_powerRule would fail.
    ''' </summary>
    Private Sub Cleanup()
        m_powerRule = Nothing
        m_olRule = Nothing
        m_olRules = Nothing
        m_olApp = Nothing
        m_grdRules = Nothing
        m_caller = Nothing
    End Sub

    ''' <summary>
    ''' Undoes this session's changes before closing. iLoc is a progress marker reported by the
    ''' error handler.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrHandler

        Dim iLoc As Integer
        iLoc = 2
        ' A new rule already exists in m_olRules from Create in Load, so it is removed again here.
        If m_addRuleWanted = True Then
            iLoc = 4
            'delete the rule because it was just created.  We don't want to leave a stub rule hanging out there.
            Dim itemCount As Integer = m_olRules.Count()
            Dim indx As Integer
            Dim existingRule As Rule

            ' The rules collection is 1-based. The loop stops at the first match, and if m_olRule
            ' is Nothing no entry matches.
            For indx = 1 To itemCount
                iLoc = 6
                existingRule = m_olRules(indx)

                iLoc = 8
                ' Found by reference: a user's rule may have the same name as the new one.
                If existingRule Is m_olRule Then
                    iLoc = 10
                    m_olRules.Remove(indx)
                    Exit For
                End If
            Next indx
        Else
            'In case this is a rollback of changes to an existing rule, let the undo occur.
            Dim m_newRuleAsXML As String
            iLoc = 12
            ' An existing rule is rolled back only if it was loaded with a snapshot and its
            ' current XML differs from that snapshot.
            If Not (m_ruleAsXML Is Nothing) Then
                iLoc = 14
                m_newRuleAsXML = m_powerRule.XMLText()
                iLoc = 16
                If m_newRuleAsXML <> m_ruleAsXML Then
                    Dim result As Boolean
                    iLoc = 18
                    result = m_powerRule.RestoreFromXML(m_ruleAsXML)
                End If
            End If
        End If

        iLoc = 20
        ' The event tells the caller no save is wanted, after the rule has been removed or
        ' restored.
        RaiseEvent RuleFinished(False)

        iLoc = 22
        Call Cleanup()

        iLoc = 24
        Me.Close()

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line:" & iLoc & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdCancel")
    End Sub

    ''' <summary>
    ''' Checks the rule, writes the form's own fields onto m_olRule, and hands it back through
    ''' RuleFinished(True). Conditions, actions and exceptions were already written by the helpers
    ''' and dialogs, so only enabled state, order and name are set here.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrHandler

        Dim lineNumber As Integer = 2

        'Check for any odd text - particularly ::New, which indicates that a parameter that must be specified was not
        Dim rltCurrent As String = rtfExRuleAsText.Rtf()
        ' The form stays open and nothing is written while a "::New" marker remains in the
        ' rendered rule.
        If rltCurrent.Contains("::New") Then
            lineNumber = 4
            MsgBox("This rule has parameters that must still be specified.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        'Check for the presence of at least one action

        lineNumber = 6
        ' A rule with no enabled action is refused in the same way, and the form stays open.
        If m_powerRule.EnabledActionsList.Count() = 0 Then
            MsgBox("This rule needs at least one action.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        lineNumber = 8
        If chkEnabled.CheckState = CheckState.Checked Then
            m_olRule.Enabled = True
        Else
            lineNumber = 10
            m_olRule.Enabled = False
        End If

        lineNumber = 12
        ' The value comes from nudExecutionOrder, whose range is 1 to the rule count, set
        ' at load.
        m_olRule.ExecutionOrder = Convert.ToInt32(nudExecutionOrder.Value)

        ' As in txtName_Validated, an empty box is not written: the rule keeps its name.
        If txtName.Text <> "" Then m_olRule.Name = txtName.Text
        ' The form is hidden before the event, so it is off screen while the handlers run. It is
        ' then cleared and closed.
        Me.Hide()

        lineNumber = 14
        RaiseEvent RuleFinished(True)

        ' m_PowerRule should be deleted since it is no longer used
        Call Cleanup()

        Me.Close()

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line:" & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdOK")
    End Sub

    Private Sub chkEnabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnabled.CheckedChanged
        ' Each of these three change handlers enables OK. Load disables it again after filling the
        ' controls itself.
        Me.cmdOK.Enabled = True
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        Me.cmdOK.Enabled = True
    End Sub

    Private Sub nudExecutionOrder_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudExecutionOrder.ValueChanged
        Me.cmdOK.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the conditions dialog, which works directly on m_olRule. On OK the text is rendered
    ''' again and saving is enabled. The dialog is closed and disposed whatever the result. The
    ''' action and exception commands below follow the same pattern with their own dialogs.
    ''' </summary>
    Private Sub c1CmdInsertCondition_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles c1CmdInsertCondition.Click
        On Error GoTo ErrHandler

        Dim frmGet As New frmGetConditions
        frmGet.ExistingRule = m_olRule
        ' Owner keeps the dialog tied to this form while it is shown modally.
        frmGet.Owner = Me
        Dim dialogResult As Windows.Forms.DialogResult
        dialogResult = frmGet.ShowDialog()

        If dialogResult = Windows.Forms.DialogResult.OK Then
            rtfExRuleAsText.Text = ""
            m_powerRule.RTFText(Me.rtfExRuleAsText)
            cmdOK.Enabled = True
        End If

        frmGet.Close()
        frmGet.Dispose()
        frmGet = Nothing

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdInsertConditions_Click")
    End Sub

    Private Sub c1CmdInsertAction_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles C1CmdInsertAction.Click
        On Error GoTo ErrHandler

        Dim frmGet As New frmGetActions
        frmGet.ExistingRule = m_olRule
        frmGet.Owner = Me
        Dim dialogResult As Windows.Forms.DialogResult
        dialogResult = frmGet.ShowDialog()

        If dialogResult = Windows.Forms.DialogResult.OK Then
            rtfExRuleAsText.Text = ""
            m_powerRule.RTFText(Me.rtfExRuleAsText)
            cmdOK.Enabled = True
        End If

        frmGet.Close()
        frmGet.Dispose()
        frmGet = Nothing

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdInsertActions_Click")
    End Sub

    Private Sub c1CmdInsertException_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles c1CmdInsertException.Click
        On Error GoTo ErrHandler

        Dim frmGet As New frmGetExceptions
        frmGet.ExistingRule = m_olRule
        frmGet.Owner = Me
        Dim dialogResult As Windows.Forms.DialogResult
        dialogResult = frmGet.ShowDialog()

        If dialogResult = Windows.Forms.DialogResult.OK Then
            rtfExRuleAsText.Text = ""
            m_powerRule.RTFText(Me.rtfExRuleAsText)
            cmdOK.Enabled = True
        End If

        frmGet.Close()
        frmGet.Dispose()
        frmGet = Nothing

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdInsertExceptions_Click")
    End Sub

    ''' <summary>
    ''' Works on the line under the caret, which the click handler has highlighted.
    ''' GetLineFromCharIndex gives a 0-based line number, and CPowerRule maps it to an entry. The
    ''' text is rendered again and OK is enabled even when that line held no entry.
    ''' </summary>
    Private Sub c1CmdDelete_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles c1CmdDelete.Click
        ' If there are any actions, conditions or exceptions on the current line then remove
        On Error GoTo ErrHandler

        Dim iCharIndex As Integer
        Dim iLineNumber As Integer

        iCharIndex = rtfExRuleAsText.GetFirstCharIndexOfCurrentLine
        iLineNumber = rtfExRuleAsText.GetLineFromCharIndex(iCharIndex)
        ' If found, Powerrule moves the action/condition/exception into the XML Deleted elements collection
        m_powerRule.DisableACEByLineNumber(iLineNumber)
        rtfExRuleAsText.Text = ""
        m_powerRule.RTFText(Me.rtfExRuleAsText)
        cmdOK.Enabled = True

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.cmdDelete_Cick")
    End Sub

    ''' <summary>
    ''' Lets the user edit the recipients of a From or SentTo condition or exception, or of a CC,
    ''' forward, forward-as-attachment or redirect action. Outlook's select-names dialog edits the
    ''' rule's own Recipients collection in place, and the function returns whether the dialog was
    ''' confirmed.
    ''' </summary>
    Private Function GetRecipients(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean

        ' ruleACE is either Action, Condition or Exception
        ' entityType is the type of condition, action, or exception
        ' listOfEntities is an array that contains the type, AllEntities (a string of all entities); the remainder of the entries are individual entities

        ' The action type must be one of the following types:  "olRuleActionCcMessage", "olRuleActionForward", "olRuleActionForwardAsAttachment", "olRuleActionRedirect", "olConditionFrom", "olConditionSentTo"

        On Error GoTo ErrHandler

        Dim ns As Outlook.NameSpace
        Dim selNames As Outlook.SelectNamesDialog
        Dim Recipients As Outlook.Recipients = Nothing
        Dim Recipient As Outlook.Recipient
        ' Label for the dialog's single selector: "From" for sender tests, "CC" for the CC action,
        ' and "To" for the others.
        Dim toFrom As String = "From"
        Dim result As Boolean
        Dim mrt As OlMailRecipientType

        Dim iLoc As Integer
        iLoc = 2
        If ruleACE = "Condition" Then
            If entityType = "olConditionFrom" Then
                iLoc = 4
                Recipients = m_olRule.Conditions.From.Recipients
                iLoc = 6
                toFrom = "From"
            ElseIf entityType = "olConditionSentTo" Then
                iLoc = 8
                Recipients = m_olRule.Conditions.SentTo.Recipients
                toFrom = "To"
            End If
        ElseIf ruleACE = "Action" Then
            iLoc = 10
            If entityType = "olRuleActionCcMessage" Then
                iLoc = 12
                Recipients = m_olRule.Actions.CC.Recipients
                toFrom = "CC"
            ElseIf entityType = "olRuleActionForward" Then
                iLoc = 14
                Recipients = m_olRule.Actions.Forward.Recipients
                toFrom = "To"
            ElseIf entityType = "olRuleActionForwardAsAttachment" Then
                iLoc = 16
                Recipients = m_olRule.Actions.ForwardAsAttachment.Recipients
                toFrom = "To"
            ElseIf entityType = "olRuleActionRedirect" Then
                iLoc = 18
                Recipients = m_olRule.Actions.Redirect.Recipients
                toFrom = "To"
            End If
        ElseIf ruleACE = "Exception" Then
            iLoc = 20
            If entityType = "olConditionFrom" Then
                iLoc = 22
                Recipients = m_olRule.Exceptions.From.Recipients
                toFrom = "From"
            ElseIf entityType = "olConditionSentTo" Then
                iLoc = 24
                Recipients = m_olRule.Exceptions.SentTo.Recipients
                toFrom = "To"
            End If
        End If

        ' If the ACE and entity type match none of the cases above, Recipients stays Nothing, so
        ' this Count access raises. The handler then shows the error and the function returns
        ' False.
        Call WriteToLog("frmRuleEdit.GetRecipients", "Number of raw recipients: " & Recipients.Count)
        ' Every existing recipient is set to the To type, the only selector the dialog shows
        ' below, so all of them appear under it.
        For indx As Integer = 1 To Recipients.Count
            iLoc = 26
            Recipient = Recipients.Item(indx)
            Call WriteToLog("GetRecipients", "Recipient " & indx & ": " & Recipient.Name)
            Call WriteToLog("GetRecipients", "Before Type: " & Recipient.Type.ToString)
            'unresolve the recipients so that the dialog gets proper information
            Recipient.Type = OlMailRecipientType.olTo
            iLoc = 28
            Recipient = Nothing
        Next

        ns = m_olApp.GetNamespace("MAPI")
        iLoc = 30
        selNames = ns.GetSelectNamesDialog()

        selNames.SetDefaultDisplayMode(OlDefaultSelectNamesDisplayMode.olDefaultMail)
        selNames.AllowMultipleSelection = True
        selNames.Caption = "Select Recipients For The " & ruleACE
        iLoc = 32
        ' Only the To selector is shown; its label comes from toFrom.
        selNames.NumberOfRecipientSelectors = OlRecipientSelectors.olShowTo
        selNames.ToLabel = toFrom
        ' The dialog is bound to the rule's own collection, so any additions or removals change
        ' the rule directly. Display returns True when the user confirms.
        selNames.Recipients = Recipients
        result = selNames.Display
        GetRecipients = result

        ' We need to resolve all recipient names in case they were manually entered
        For indx As Integer = 1 To Recipients.Count
            iLoc = 34
            Recipient = Recipients.Item(indx)
            Call WriteToLog("GetRecipients", "Recipient " & indx & ": " & Recipient.Name)
            mrt = OlMailRecipientType.olTo
            iLoc = 36
            Call WriteToLog("GetRecipients", "After Type: " & mrt)
            Recipient.Type = mrt
            Recipient = Nothing
        Next

        iLoc = 40
        ' Brings this form back to the front after Outlook's dialog.
        Me.BringToFront()
        Me.Activate()
        Me.Refresh()

        'Clean up
        Recipients = Nothing

        selNames = Nothing
        ns = Nothing

        Exit Function

ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line " & iLoc & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetRecipients")

    End Function

    ''' <summary>
    ''' Lets the user pick the address list for a sender-in-address-list condition or exception. The
    ''' current list, which is Nothing if the entity type does not match, is passed as the starting
    ''' choice. On OK the result is written back by ACE kind alone.
    ''' </summary>
    Private Function GetAddressList(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim ns As Outlook.NameSpace
        Dim als As Outlook.AddressLists
        Dim addressList As Outlook.AddressList = Nothing
        GetAddressList = False
        Dim passedAddressList As frmInputAddressList
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultAddressList As Boolean = False


        If ruleACE = "Condition" Then
            If entityType = "olConditionSenderInAddressBook" Then
                addressList = m_olRule.Conditions.SenderInAddressList.AddressList
            End If
        ElseIf ruleACE = "Exception" Then
            If entityType = "olConditionSenderInAddressBook" Then
                addressList = m_olRule.Exceptions.SenderInAddressList.AddressList
            End If
        End If

        ns = olApp.GetNamespace("MAPI")
        als = ns.AddressLists
        passedAddressList = New frmInputAddressList
        ' The dialog gets every address list in the session to choose from.
        passedAddressList.AddressLists = als
        passedAddressList.RuleAddressList = addressList
        passedAddressList.Owner = Me

        dialogResult = passedAddressList.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            addressList = passedAddressList.RuleAddressList
            If ruleACE = "Condition" Then
                m_olRule.Conditions.SenderInAddressList.AddressList = addressList
            ElseIf ruleACE = "Exception" Then
                m_olRule.Exceptions.SenderInAddressList.AddressList = addressList
            End If
            resultAddressList = True
        Else
            resultAddressList = False
        End If

        'clean up
        passedAddressList.Dispose()
        als = Nothing
        ns = Nothing

        ' Returns before the handler. On an error the handler runs instead, and the function
        ' returns its default of False.
        Return resultAddressList

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetAddressList")

    End Function

    ''' <summary>
    ''' Edits the string array of a body, subject, header or address test on a condition or
    ''' exception. The new item alert action uses a simple text prompt instead. Returns True when
    ''' the user confirms.
    ''' </summary>
    Private Function GetText(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        On Error GoTo ErrHandler
        Dim initRuleText() As String = Nothing
        Dim newRuleText() As String
        GetText = False
        Dim passedRuleText As frmInputText
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultText As Boolean = False

        If ruleACE = "Condition" Then
            If entityType = "olConditionBody" Then
                initRuleText = m_olRule.Conditions.Body.Text
                Call WriteToLog("frmRuleEdit.GetText", "Typename(m_olRule.Conditions.Body.Text): " & TypeName(m_olRule.Conditions.Body.Text)) ' This fails
            ElseIf entityType = "olConditionBodyOrSubject" Then
                initRuleText = m_olRule.Conditions.BodyOrSubject.Text
            ElseIf entityType = "olConditionMessageHeader" Then
                initRuleText = m_olRule.Conditions.MessageHeader.Text
            ElseIf entityType = "olConditionRecipientAddress(Recipient)" Then
                initRuleText = m_olRule.Conditions.RecipientAddress.Address
            ElseIf entityType = "olConditionSenderAddress(Sender)" Then
                initRuleText = m_olRule.Conditions.SenderAddress.Address
            ElseIf entityType = "olConditionSubject" Then
                initRuleText = m_olRule.Conditions.Subject.Text
            End If
        ElseIf ruleACE = "Action" Then
            ' InputBox returns an empty string both on cancel and for empty input, so either one
            ' leaves the alert text unchanged and returns False.
            If entityType = "olRuleActionNewItemAlert" Then
                Dim alertText As String = InputBox("Text To Display", "Power Rules Manager", m_olRule.Actions.NewItemAlert.Text)
                If alertText = "" Then Return False
                m_olRule.Actions.NewItemAlert.Text = alertText
                resultText = True
                Return resultText
            End If
        ElseIf ruleACE = "Exception" Then
            If entityType = "olConditionBody" Then
                initRuleText = m_olRule.Exceptions.Body.Text
            ElseIf entityType = "olConditionBodyOrSubject" Then
                initRuleText = m_olRule.Exceptions.BodyOrSubject.Text
            ElseIf entityType = "olConditionMessageHeader" Then
                initRuleText = m_olRule.Exceptions.MessageHeader.Text
            ElseIf entityType = "olConditionRecipientAddress(Recipient)" Then
                initRuleText = m_olRule.Exceptions.RecipientAddress.Address
            ElseIf entityType = "olConditionSenderAddress(Sender)" Then
                initRuleText = m_olRule.Exceptions.SenderAddress.Address
            ElseIf entityType = "olConditionSubject" Then
                initRuleText = m_olRule.Exceptions.Subject.Text
            End If
        End If

        ' The dialog starts from the rule's current array, which is Nothing when the entity type
        ' matched no case above.
        passedRuleText = New frmInputText
        passedRuleText.RuleText = initRuleText
        passedRuleText.Owner = Me
        dialogResult = passedRuleText.ShowDialog()

        If dialogResult = Windows.Forms.DialogResult.OK Then

            ' The edited strings are copied into a new array of the same length. An empty result
            ' makes ReDim with -1, which gives an empty array.
            ReDim newRuleText(passedRuleText.RuleText.Length - 1)
            For indx As Integer = 0 To passedRuleText.RuleText.Length - 1
                newRuleText(indx) = passedRuleText.RuleText(indx)
                Call WriteToLog("frmRuleEdit.GetText", "Rule text " & indx & ": " & newRuleText(indx))
            Next indx
            ' The array is written back to the same property it was read from, chosen by the same
            ' ACE kind and entity type.
            If ruleACE = "Condition" Then
                If entityType = "olConditionBody" Then
                    Call WriteToLog("frmRuleEdit.GetText", "Typename(m_olRule.Conditions.Body.Text): " & TypeName(m_olRule.Conditions.Body.Text)) ' This fails
                    Call WriteToLog("frmRuleEdit.GetText", "Typename(myRuleText): " & TypeName(newRuleText))
                    m_olRule.Conditions.Body.Text = newRuleText
                    Call WriteToLog("frmRuleEdit.GetText", "Assignment succeeded")
                ElseIf entityType = "olConditionBodyOrSubject" Then
                    m_olRule.Conditions.BodyOrSubject.Text = newRuleText
                ElseIf entityType = "olConditionMessageHeader" Then
                    m_olRule.Conditions.MessageHeader.Text = newRuleText
                ElseIf entityType = "olConditionRecipientAddress(Recipient)" Then
                    m_olRule.Conditions.RecipientAddress.Address = newRuleText
                ElseIf entityType = "olConditionSenderAddress(Sender)" Then
                    m_olRule.Conditions.SenderAddress.Address = newRuleText
                ElseIf entityType = "olConditionSubject" Then
                    m_olRule.Conditions.Subject.Text = newRuleText
                End If
            ElseIf ruleACE = "Exception" Then
                If entityType = "olConditionBody" Then
                    m_olRule.Exceptions.Body.Text = newRuleText
                ElseIf entityType = "olConditionBodyOrSubject" Then
                    m_olRule.Exceptions.BodyOrSubject.Text = newRuleText
                ElseIf entityType = "olConditionMessageHeader" Then
                    m_olRule.Exceptions.MessageHeader.Text = newRuleText
                ElseIf entityType = "olConditionRecipientAddress(Recipient)" Then
                    m_olRule.Exceptions.RecipientAddress.Address = newRuleText
                ElseIf entityType = "olConditionSenderAddress(Sender)" Then
                    m_olRule.Exceptions.SenderAddress.Address = newRuleText
                ElseIf entityType = "olConditionSubject" Then
                    m_olRule.Exceptions.Subject.Text = newRuleText
                End If
            End If
            resultText = True
        Else
            resultText = False
        End If

        passedRuleText.Dispose()
        Return resultText

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetText")
    End Function

    ''' <summary>
    ''' Lets the user pick the target folder for a copy or move action. The current folder is
    ''' converted to a Redemption folder so it can be the picker's default. The pick is then
    ''' converted back to an Outlook folder, which is what the rule action accepts.
    ''' </summary>
    Private Function GetFolder(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        ' Redemption library is required because Import/Export. PickFolder as well as ClassicExportFolder grab a stream version
        ' of the users outlook that circumvents the current Outlook profile (even though Application.Session still shows the current
        ' users email address, etc. - even when Application.Session.ExchangeMailboxServerName shows the expected server).
        ' Not sure why this is, but I'm suspecting the copy deployment method is at issue. Just before copying the  PST, the user
        ' profile is removed to convert their existing Outlook session into an ost file. This file seems to be used to allow either
        ' client (local) or server rules to be present. When this is performed, and I think during the first time the user starts
        ' outlook after deployment, a profile is created in memory for this use, then logged into. If the first session is converted
        ' to an ost, we no longer have access to their original profile, only the current in-memory version. This conversion has
        ' occurred by the time we get here.  Grab a handle to the in-memory version to get back to their proper profile. Any NEW
        ' methods should avoid using the Application.Session methods and instead use these Redemption objects.

        On Error GoTo ErrHandler

        GetFolder = False
        Dim rdoSessionRedemption As Redemption.RDOSession
        Dim rdoFolder As Redemption.RDOFolder
        Dim bRetVal As Boolean = False
        Dim ns As Outlook.NameSpace
        Dim MyFolder As Outlook.Folder = Nothing
        Dim dialogMessage As String = Nothing

        ' DETERMINE INPUT EXPECTATION
        If ruleACE = "Action" Then
            If entityType = "olRuleActionCopyToFolder" Then
                MyFolder = m_olRule.Actions.CopyToFolder.Folder
                dialogMessage = "Select the folder to copy the message to:"
            ElseIf entityType = "olRuleActionMoveToFolder" Then
                MyFolder = m_olRule.Actions.MoveToFolder.Folder
                dialogMessage = "Select the folder to move the message to:"
            End If
        End If

        ' GET REDEMPTION VERSION OF FOLDER TO PASS UP AS DEFAULT OPTION
        rdoFolder = Nothing
        ns = m_olApp.GetNamespace("MAPI")
        ' Need for GetRDOObjectFromOutlookObject to grab Rule associated with CURRENT Outlook instance (not the other
        ' version (Redemption grabs) that may be showing up and associated with a DIFFERENT Outlook profile!!)
        rdoSessionRedemption = CType(CreateObject("SSOutlook.SSRDOSession", ""), Redemption.RDOSession)
        rdoSessionRedemption.MAPIOBJECT = ns.MAPIOBJECT
        If Not MyFolder Is Nothing Then
            ' The current folder is converted only when the action already has one. Otherwise the
            ' picker gets Nothing as its default.
            rdoFolder = rdoSessionRedemption.GetRDOObjectFromOutlookObject(MyFolder)
        End If

        ' GET TARGET FOLDER FROM USER (USE REDEMPTION VERSION AS DEFAULT)
        rdoFolder = rdoSessionRedemption.PickFolder(rdoFolder, dialogMessage, Me)

        ' If user gives a valid target
        If Not rdoFolder Is Nothing Then
            ' GRAB REGULAR TARGET OUTLOOK RULE (CGENERIC CALL AS WELL AS ACTIONOBJECTS REQUIRE OUTLOOK VERSION)
            MyFolder = ns.GetFolderFromID(rdoFolder.EntryID, rdoFolder.StoreID)

            ' TIE RULE ACTION OBJECT TARGET TO REGULAR FOLDER
            If entityType = "olRuleActionCopyToFolder" Then
                m_olRule.Actions.CopyToFolder.Folder = MyFolder
            ElseIf entityType = "olRuleActionMoveToFolder" Then
                m_olRule.Actions.MoveToFolder.Folder = MyFolder
            End If
            ' If got to this point, we are done with success
            bRetVal = True
        End If

        ' CLEAN UP ALL VARS
        GetFolder = bRetVal
        rdoFolder = Nothing
        rdoSessionRedemption = Nothing
        MyFolder = Nothing
        ns = Nothing

        Exit Function

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetFolder")
    End Function

    ''' <summary>
    ''' Lets the user choose the account for an account condition or exception. The dialog gets all
    ''' session accounts and the rule's current account, and on OK the choice is written back to the
    ''' condition or exception according to ruleACE.
    ''' </summary>
    Private Function GetAccount(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim ns As Outlook.NameSpace
        ns = m_olApp.GetNamespace("MAPI")
        Dim accts As Outlook.Accounts
        accts = ns.Accounts
        GetAccount = False
        Dim ruleAcct As Outlook.Account = Nothing
        Dim passedAcct As frmInputAccount
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultAcct As Boolean = False

        If ruleACE = "Condition" Then
            If entityType = "olConditionAccount" Then
                ruleAcct = m_olRule.Conditions.Account.Account
            End If
        ElseIf ruleACE = "Exception" Then
            If entityType = "olConditionAccount" Then
                ruleAcct = m_olRule.Exceptions.Account.Account
            End If
        End If

        passedAcct = New frmInputAccount
        passedAcct.Accounts = accts
        passedAcct.CurrentAccount = ruleAcct
        passedAcct.Owner = Me

        dialogResult = passedAcct.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            ruleAcct = passedAcct.CurrentAccount
            If ruleACE = "Condition" Then
                m_olRule.Conditions.Account.Account = ruleAcct
            ElseIf ruleACE = "Exception" Then
                m_olRule.Exceptions.Account.Account = ruleAcct
            End If
            ruleAcct = Nothing
            resultAcct = True
        Else
            resultAcct = False
        End If

        'clean up
        passedAcct.Dispose()
        GetAccount = resultAcct
        ruleAcct = Nothing
        accts = Nothing
        ns = Nothing

        Exit Function

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetAccount")
    End Function

    ''' <summary>
    ''' Edits the category names of a category condition or exception, or of the assign-to-category
    ''' action. The dialog gets every category defined in the session plus the rule's current names,
    ''' and on OK returns the new array that is written back.
    ''' </summary>
    Private Function GetCategory(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim ns As Outlook.NameSpace
        ns = m_olApp.GetNamespace("MAPI")
        Dim cats As Outlook.Categories
        cats = ns.Categories
        ' Current categories defined for this rule
        Dim ruleCats() As String = Nothing
        GetCategory = False
        Dim ruleCat As Outlook.Category = Nothing
        Dim passedCat As frmInputCategory
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultCat As Boolean = False


        If ruleACE = "Condition" Then
            If entityType = "olConditionCategory" Then
                ruleCats = m_olRule.Conditions.Category.Categories
            End If
        ElseIf ruleACE = "Action" Then
            If entityType = "olRuleActionAssignToCategory" Then
                ruleCats = m_olRule.Actions.AssignToCategory.Categories
            End If
        ElseIf ruleACE = "Exception" Then
            If entityType = "olConditionCategory" Then
                ruleCats = m_olRule.Exceptions.Category.Categories
            End If
        End If

        passedCat = New frmInputCategory
        passedCat.Categories = cats
        passedCat.RuleCategories = ruleCats
        passedCat.Owner = Me

        dialogResult = passedCat.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            ruleCats = passedCat.RuleCategories
            If ruleACE = "Condition" Then
                m_olRule.Conditions.Category.Categories = ruleCats
            ElseIf ruleACE = "Action" Then
                m_olRule.Actions.AssignToCategory.Categories = ruleCats
            ElseIf ruleACE = "Exception" Then
                m_olRule.Exceptions.Category.Categories = ruleCats
            End If

            resultCat = True
        Else
            resultCat = False
        End If

        'clean up
        passedCat.Dispose()
        GetCategory = resultCat
        cats = Nothing
        ns = Nothing

        Exit Function

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetCategory")
    End Function

    ''' <summary>
    ''' Lets the user pick the importance of an importance condition or exception. It starts from
    ''' Normal when the entity type does not match, and on OK writes the choice back according to
    ''' ruleACE.
    ''' </summary>
    Private Function GetImportance(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim ruleImportance As OlImportance = OlImportance.olImportanceNormal
        GetImportance = False
        Dim passedImportance As frmInputImportance
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultImportance As Boolean = False


        If ruleACE = "Condition" Then
            If entityType = "olConditionImportance" Then
                ruleImportance = m_olRule.Conditions.Importance.Importance
            End If
        ElseIf ruleACE = "Exception" Then
            If entityType = "olConditionImportance" Then
                ruleImportance = m_olRule.Exceptions.Importance.Importance
            End If
        End If

        passedImportance = New frmInputImportance
        passedImportance.RuleImportance = ruleImportance
        passedImportance.Owner = Me

        dialogResult = passedImportance.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            ruleImportance = passedImportance.RuleImportance
            If ruleACE = "Condition" Then
                m_olRule.Conditions.Importance.Importance = ruleImportance
            ElseIf ruleACE = "Exception" Then
                m_olRule.Exceptions.Importance.Importance = ruleImportance
            End If
            resultImportance = True
        Else
            resultImportance = False
        End If

        passedImportance.Dispose()
        Return resultImportance

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetImportance")
    End Function

    ''' <summary>
    ''' Lets the user choose the sound file for the play-sound action and writes its path onto the
    ''' rule. The current path comes from entity field 3, so the link must carry at least four
    ''' fields.
    ''' </summary>
    Private Function GetFile(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim result As Boolean = False
        Dim curFilePath As String
        Dim dialogResult As System.Windows.Forms.DialogResult

        curFilePath = listOfEntities(3)

        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.FilterIndex = 1

        ' With no current path, browsing starts in the Media folder under the SystemRoot
        ' environment variable. Otherwise it opens at the current file's folder with that file
        ' preselected.
        If curFilePath = "" Then
            OpenFileDialog1.InitialDirectory = Environ("SystemRoot") & "\Media"
            OpenFileDialog1.FileName = ""
        Else
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(curFilePath)
            OpenFileDialog1.FileName = Path.GetFileName(curFilePath)
        End If

        OpenFileDialog1.DefaultExt = "wav"
        OpenFileDialog1.AddExtension = True
        OpenFileDialog1.Title = "Choose sound to play"
        ' FilterIndex 1, set above, selects the first filter here, the .wav files.
        OpenFileDialog1.Filter = "Sound Files (*.wav)|*.wav|All Files (*.*)|*.*"
        OpenFileDialog1.CheckFileExists = True

        dialogResult = OpenFileDialog1.ShowDialog

        If dialogResult = Windows.Forms.DialogResult.OK Then
            ' The path is written only for a confirmed, non-empty choice. Any other outcome
            ' returns False.
            If OpenFileDialog1.FileName <> "" Then
                m_olRule.Actions.PlaySound.FilePath = OpenFileDialog1.FileName
                result = True
            End If
        End If

        Return result

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RuleEdit.GetFile")
    End Function

    ''' <summary>
    ''' Asks for the follow-up flag text of the mark-as-task action. The dialog always starts at
    ''' "Follow up" rather than the rule's current value. The choice is written to the rule and also
    ''' kept in m_ruleFlagTo for GetMarkInterval.
    ''' </summary>
    Private Function GetFlagTo(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim passedString As String = "Follow up"
        GetFlagTo = False
        Dim passedInput As frmInputFlagTo
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultString As Boolean = False

        passedInput = New frmInputFlagTo
        passedInput.RuleFlagTo = passedString
        passedInput.Owner = Me

        dialogResult = passedInput.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            passedString = passedInput.RuleFlagTo
            'Since a value was selected, this rule is a Mark as Task action (follow-up flag kind)
            m_olRule.Actions.MarkAsTask.FlagTo = passedString
            m_ruleFlagTo = passedString
            resultString = True
        Else
            resultString = False
        End If

        'clean up
        passedInput.Dispose()
        passedInput = Nothing
        ' A garbage collection is forced after the dialog is disposed and released.
        System.GC.Collect()

        Return resultString

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetFlagTo")
    End Function

    ''' <summary>
    ''' Sets the mark-as-task interval, starting the dialog from the rule's current interval. On OK
    ''' it enables the action, fills an empty FlagTo, and only then sets the interval. lineNum marks
    ''' progress for the handler.
    ''' </summary>
    Private Function GetMarkInterval(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        'Strictly speaking, the passed array is not needed.
        On Error GoTo ErrHandler

        Dim lineNum As Integer = 2
        Dim ruleMarkInterval As OlMarkInterval = OlMarkInterval.olMarkNextWeek
        GetMarkInterval = False
        Dim passedInput As frmInputMarkInterval
        Dim dialogResult As System.Windows.Forms.DialogResult
        Dim resultInterval As Boolean = False

        'Must ensure that endabled is ALWAYS below mark interval since Enabled is altered by next lines
        lineNum = 4
        ruleMarkInterval = m_olRule.Actions.MarkAsTask.MarkInterval

        passedInput = New frmInputMarkInterval
        lineNum = 6
        passedInput.RuleMarkInterval = ruleMarkInterval
        passedInput.Owner = Me

        dialogResult = passedInput.ShowDialog()
        If dialogResult = Windows.Forms.DialogResult.OK Then
            lineNum = 8
            Call WriteToLog("GetMarkInterval", "Enabled (before): " & m_olRule.Actions.MarkAsTask.Enabled)
            Call WriteToLog("GetMarkInterval", "Flag To (before): " & m_olRule.Actions.MarkAsTask.FlagTo)
            Call WriteToLog("GetMarkInterval", "MarkInterval (before): " & m_olRule.Actions.MarkAsTask.MarkInterval)
            ruleMarkInterval = passedInput.RuleMarkInterval
            ' Ensure that we set our state to "enabled" since a value was selected
            m_olRule.Actions.MarkAsTask.Enabled = True
            ' NOTE: If the user has NOT choosen a Flag kind, when the enabled state is set to true
            '       then the rule defaults to a Flag kind (Follow up status). We must set FlagTo
            '       immediately following "enabled" to avoid this default action.
            If m_olRule.Actions.MarkAsTask.FlagTo = "" Then
                If m_ruleFlagTo = "" Then m_ruleFlagTo = "Follow up"
                m_olRule.Actions.MarkAsTask.FlagTo = m_ruleFlagTo
            End If
            ' Set up our new interval
            lineNum = 10
            m_olRule.Actions.MarkAsTask.MarkInterval = ruleMarkInterval
            Call WriteToLog("GetMarkInterval", "Enabled (after): " & m_olRule.Actions.MarkAsTask.Enabled)
            Call WriteToLog("GetMarkInterval", "Flag To (after): " & m_olRule.Actions.MarkAsTask.FlagTo)
            Call WriteToLog("GetMarkInterval", "MarkInterval (after): " & m_olRule.Actions.MarkAsTask.MarkInterval)
            resultInterval = True
        Else
            resultInterval = False
        End If

        lineNum = 12
        passedInput.Dispose()
        passedInput = Nothing
        System.GC.Collect()

        Return resultInterval

ErrHandler:
        Call YSUtil_MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmRuleEdit.GetMarkInterval")
        ' A failure while writing the interval, marker 10, adds a message that this rule cannot be
        ' saved here and returns False, so the text is not rendered again.
        If lineNum = 10 Then
            MsgBox("This rule cannot be saved.  You can edit it using Outlook's Rules and Alerts manager.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            GetMarkInterval = False
        End If
    End Function

    ''' <summary>
    ''' Form elements cannot be edited here. Returning False leaves the rule text and OK unchanged.
    ''' </summary>
    Private Function GetForm(ByVal ruleACE As String, ByVal entityType As String, ByVal listOfEntities() As String) As Boolean
        MsgBox("This function is not implemented.  Please use the standard Outlook Rules editor to manipulate this rule.", MsgBoxStyle.OkOnly, "Power Rules Manager")
        Return False
    End Function

    ''' <summary>
    ''' Writes a non-empty name onto the rule as soon as the box loses focus. cmdOK_Click writes the
    ''' name again under the same rule.
    ''' </summary>
    Private Sub txtName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.Validated
        If txtName.Text <> "" Then
            If Not (m_olRule Is Nothing) Then
                m_olRule.Name = Me.txtName.Text
            Else
                'deleted rules wind up here.
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored resizing setting on the first resize event, with "True" as the default if
    ''' it is missing, and caches it. Each resize is cancelled when the setting is False.
    ''' </summary>
    Private Sub C1SizerLight1_ResizingControl(ByVal sender As Object, ByVal e As C1.Win.C1Sizer.C1SizerLightEventArgs) Handles C1SizerLight1.ResizingControl
        If m_resizingControlEnabledInitialized = False Then
            m_resizingControlEnabled = CBool(GetSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "ResizingControlEnabled", "True"))
            m_resizingControlEnabledInitialized = True
        End If
        e.Cancel = Not m_resizingControlEnabled
    End Sub

    ''' <summary>
    ''' Applies the line selection stored by the click handler, then stops, so each click selects
    ''' its line once.
    ''' </summary>
    Private Sub SelectTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles SelectTimer.Tick
        rtfExRuleAsText.rtb.Select(m_SelectFirst, m_SelectRange)
        SelectTimer.Stop()
    End Sub
End Class
