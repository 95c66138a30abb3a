' Lets the user pick an Outlook folder and point the copy-to-folder and move-to-folder actions of
' Outlook rules at it, either in every rule of the Rules collection or only in rules whose grid
' rows are selected. The caller must set olApp, Rules and Grid before the form runs.
' cmdChooseFolder stores the picked folder in m_newFolder, which cmdReplace requires before it
' calls one of the two replace routines. A rule is changed only when the search text appears,
' ignoring case, in the text of its actions. OK stays disabled until a replace pass finishes, and
' a sizer handler reads a stored setting once to decide whether controls may be resized.
Option Strict Off
Option Explicit On

Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook
Public Class frmReplace
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Grid column index whose cell holds each row's rule order, read by ReplaceInSelectedRules.
    ''' </summary>
    Private Const m_colOrder = 1
    Private m_olApp As Outlook.Application
    Private m_olRules As Outlook.Rules

    Private m_grdRules As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' Target folder from PickFolder, or Nothing until one is chosen; cmdReplace refuses to run
    ''' while it is Nothing.
    ''' </summary>
    Private m_newFolder As Outlook.MAPIFolder
    ''' <summary>
    ''' The first flag records that the resize setting has been read, so GetSetting runs only on the
    ''' first resize event and the second flag caches the result.
    ''' </summary>
    Private m_resizingControlEnabledInitialized As Boolean
    Private m_resizingControlEnabled As Boolean

    Public Property olApp() As Outlook.Application
        Get
            olApp = m_olApp
        End Get
        Set(Value As Outlook.Application)
            m_olApp = Value
        End Set
    End Property
    Public Property Rules() As Outlook.Rules
        Get
            Rules = m_olRules
        End Get
        Set(Value As Outlook.Rules)
            m_olRules = Value
        End Set
    End Property
    Public Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Grid = m_grdRules
        End Get
        Set(Value As C1.Win.C1FlexGrid.C1FlexGrid)
            m_grdRules = Value
        End Set
    End Property
    Private Sub frmReplace_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
        optLookInAllRules.Checked = True
        ' OK is enabled only after a replace pass completes without error.
        cmdOk.Enabled = False
    End Sub

    Private Sub cmdChooseFolder_Click(sender As Object, e As EventArgs) Handles cmdChooseFolder.Click
        Dim Ns As Outlook.NameSpace
        Ns = olApp.GetNamespace("MAPI")
        ' PickFolder returns Nothing when the dialog is cancelled, which overwrites any earlier
        ' pick, while the text box keeps showing the old path.
        m_newFolder = Ns.PickFolder()

        If Not m_newFolder Is Nothing Then
            txtReplaceWith.Text = m_newFolder.FolderPath
        End If
        Ns = Nothing
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ' OK and Cancel both just close the form, so Cancel does not revert rule actions that a
        ' replace pass has already changed.
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdReplace_Click(sender As Object, e As EventArgs) Handles cmdReplace.Click
        If m_newFolder Is Nothing Then
            MsgBox("Choose a folder to replace with first.", , "Power Rules Manager")
            Exit Sub
        End If
        If optLookInAllRules.Checked Then
            ReplaceInAllRules()
        Else
            ReplaceInSelectedRules()
        End If
    End Sub
    ''' <summary>
    ''' Walks every rule by its 1-based index, and for rules whose action text contains the search
    ''' text, sets the folder of each enabled copy or move action to m_newFolder.
    ''' </summary>
    Private Sub ReplaceInAllRules()
        Dim RuleIndex As Integer
        Dim NumRulesUpdated As Integer
        Dim rule As Outlook.Rule
        Dim MoveOrCopyRuleAction As Outlook.MoveOrCopyRuleAction
        Dim cRule As PowerRulesManagerShared.CPowerRule
        Dim ActionIndex As Integer
        Dim i As Integer
        Dim rulesString As String
        Dim ruleAction As Outlook.RuleAction
        Dim ruleActions As Outlook.RuleActions
        Dim replace As Integer
        Dim SearchFor As String
        Dim ReplaceWith As String
        On Error GoTo Error_Handler
        ' Cancel is disabled during the pass and re-enabled on both the success and error paths.
        cmdCancel.Enabled = False
        NumRulesUpdated = 0
        SearchFor = txtSearchFor.Text
        ReplaceWith = txtReplaceWith.Text
        ' The bar runs from 1 to the rule count, so its value follows RuleIndex directly.
        ProgressBar1.Minimum = 1
        ProgressBar1.Maximum = Rules.Count
        ProgressBar1.Enabled = True
        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Looking for '" & SearchFor & "' replacing with '" & ReplaceWith & "' in " & Rules.Count & " rules")
        For RuleIndex = 1 To m_olRules.Count
            ProgressBar1.Value = RuleIndex
            ProgressBar1.Refresh()
            ' An error from Item is suppressed, and because rule was reset to Nothing at the end
            ' of the previous pass, the failed rule is simply skipped.
            On Error Resume Next
            rule = m_olRules.Item(RuleIndex)
            Err.Clear()
            On Error GoTo Error_Handler
            If Not rule Is Nothing Then
                cRule = New PowerRulesManagerShared.CPowerRule(rule)
                rulesString = cRule.ActionsAsText()
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Considering " & rulesString)

                ' CompareMethod.Text makes the match ignore case, so searching for "inbox" matches
                ' "Inbox"; InStr returns 0 when there is no match.
                replace = InStr(rulesString, SearchFor, CompareMethod.Text)
                If replace <> 0 Then

                    ruleActions = rule.Actions
                    ' The folder is set on the collection's CopyToFolder or MoveToFolder object
                    ' rather than on ruleAction itself, and only while the matching action is
                    ' enabled.
                    ActionIndex = ruleActions.Count
                    For i = 1 To ActionIndex
                        ruleAction = ruleActions.Item(i)
                        If ruleAction.Enabled Then
                            If ruleAction.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                                MoveOrCopyRuleAction = ruleActions.CopyToFolder
                                If Not MoveOrCopyRuleAction Is Nothing Then
                                    MoveOrCopyRuleAction.Folder = m_newFolder
                                    ' This counts actions, not rules, so a rule with both an
                                    ' enabled copy and an enabled move action adds 2.
                                    NumRulesUpdated = NumRulesUpdated + 1
                                    Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Replacing folder in rule '" & cRule.Name & "'")
                                End If
                                MoveOrCopyRuleAction = Nothing
                            ElseIf ruleAction.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                                MoveOrCopyRuleAction = ruleActions.MoveToFolder
                                If Not MoveOrCopyRuleAction Is Nothing Then
                                    MoveOrCopyRuleAction.Folder = m_newFolder
                                    NumRulesUpdated = NumRulesUpdated + 1
                                    Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Replacing folder in rule '" & cRule.Name & "'")
                                End If
                                MoveOrCopyRuleAction = Nothing
                            End If

                        End If
                        ruleAction = Nothing
                    Next
                End If
                cRule = Nothing
            End If
            rule = Nothing
        Next
        ' The reported total is the size of the whole collection, not the number of rules that
        ' matched.
        MsgBox("Replaced " & NumRulesUpdated & " folder(s) in " & Rules.Count & " rules")
        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Replaced " & NumRulesUpdated & " folder(s) in " & Rules.Count & " rules")

        cmdOk.Enabled = True
        cmdCancel.Enabled = True
        Exit Sub

' Any other error ends the pass. Actions changed before the error stay changed, and OK stays
' disabled.
Error_Handler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, ,
            "PowerRulesManager.frmReplace")
        cmdCancel.Enabled = True
    End Sub
    ''' <summary>
    ''' Same replacement as ReplaceInAllRules, but it is driven by the grid: only selected rows are
    ''' used, and each row's Order cell gives the rule's index.
    ''' </summary>
    Private Sub ReplaceInSelectedRules()
        Dim i As Integer
        Dim j As Integer
        Dim RuleIndex As Integer
        Dim NumSelectedRules As Integer
        Dim NumRulesUpdated As Integer
        Dim LineNumber As Integer
        Dim rule As Outlook.Rule
        Dim MoveOrCopyRuleAction As Outlook.MoveOrCopyRuleAction
        Dim cRule As PowerRulesManagerShared.CPowerRule
        Dim ActionIndex As Integer

        Dim rulesString As String
        Dim ruleAction As Outlook.RuleAction
        Dim ruleActions As Outlook.RuleActions
        Dim row As C1.Win.C1FlexGrid.Row
        Dim replace As Integer
        Dim SearchFor As String
        Dim ReplaceWith As String
        On Error GoTo Error_Handler
        cmdCancel.Enabled = False
        ' LineNumber is a checkpoint that the error handler reports to show which step failed.
        LineNumber = 2
        NumRulesUpdated = 0
        NumSelectedRules = 0
        SearchFor = txtSearchFor.Text
        ReplaceWith = txtReplaceWith.Text
        ProgressBar1.Minimum = 1
        ' i runs from 1 to the row count so it can feed the progress bar, while grid rows are
        ' indexed from 0, hence Rows(i - 1).
        ProgressBar1.Maximum = Grid.Rows.Count
        ProgressBar1.Enabled = True
        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInSelectedRules", "Looking for '" & SearchFor & "' replacing with '" & ReplaceWith & "' in " & Rules.Count & " rules")

        For i = 1 To Grid.Rows.Count
            LineNumber = 4
            ProgressBar1.Value = i
            ProgressBar1.Refresh()
            LineNumber = 6
            row = Grid.Rows(i - 1)
            If row.Selected Then
                NumSelectedRules = NumSelectedRules + 1
                LineNumber = 8
                ' The Order column holds the rule's position in m_olRules, which Outlook indexes from 1.
                RuleIndex = row.Item(m_colOrder)
                LineNumber = 10
                On Error Resume Next
                ' An unresolvable index leaves rule as Nothing, because it was reset after the
                ' previous selected row, so that row is skipped.
                rule = m_olRules.Item(RuleIndex)
                Err.Clear()
                On Error GoTo Error_Handler
                If Not rule Is Nothing Then
                    cRule = New PowerRulesManagerShared.CPowerRule(rule)
                    rulesString = cRule.ActionsAsText()
                    Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Considering " & rulesString)

                    replace = InStr(rulesString, SearchFor, CompareMethod.Text)
                    If replace <> 0 Then
                        ' This entry is written once per matching rule, before any action is
                        ' inspected, so it appears even if no enabled copy or move action exists.
                        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInAllRules", "Replacing folder in rule '" & cRule.Name & "'")

                        ruleActions = rule.Actions
                        ActionIndex = ruleActions.Count
                        For j = 1 To ActionIndex
                            ruleAction = ruleActions.Item(j)
                            If ruleAction.Enabled Then
                                If ruleAction.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                                    MoveOrCopyRuleAction = ruleActions.CopyToFolder
                                    If Not MoveOrCopyRuleAction Is Nothing Then
                                        MoveOrCopyRuleAction.Folder = m_newFolder
                                        ' As in ReplaceInAllRules, this counts changed actions
                                        ' rather than rules.
                                        NumRulesUpdated = NumRulesUpdated + 1
                                    End If
                                    MoveOrCopyRuleAction = Nothing
                                ElseIf ruleAction.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                                    MoveOrCopyRuleAction = ruleActions.MoveToFolder
                                    If Not MoveOrCopyRuleAction Is Nothing Then
                                        MoveOrCopyRuleAction.Folder = m_newFolder
                                        NumRulesUpdated = NumRulesUpdated + 1
                                    End If
                                    MoveOrCopyRuleAction = Nothing
                                End If

                            End If
                            ruleAction = Nothing
                        Next
                    End If
                    cRule = Nothing
                End If
                rule = Nothing
            End If
            row = Nothing
        Next
        ' Unlike the all-rules message, this one reports how many rows were selected.
        MsgBox("Replaced " & NumRulesUpdated & " folder(s) in " & NumSelectedRules & " selected rules")
        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReplaceInSelectedRules", "Replaced " & NumRulesUpdated & " folder(s) in " & NumSelectedRules & " selected rules")

        cmdOk.Enabled = True
        cmdCancel.Enabled = True
        Exit Sub

Error_Handler:
        Call YSUtil_MsgBox("Error occurred at line " & LineNumber & ".  Reason: " & Err.Description, ,
            "PowerRulesManager.frmReplace")
        ' The value shown here is the grid row counter i, not the rule's collection index.
        Call YSUtil_MsgBox("RuleIndex: " & i & " of " & Grid.Rows.Count, ,
            "PowerRulesManager.frmReplace")
        cmdCancel.Enabled = True
    End Sub

    ''' <summary>
    ''' Cancels every resize when the stored setting is False, and allows it otherwise.
    ''' </summary>
    Private Sub C1SizerLight1_ResizingControl(sender As Object, e As C1.Win.C1Sizer.C1SizerLightEventArgs) Handles C1SizerLight1.ResizingControl
        Dim bEnabled As Boolean

        If Not m_resizingControlEnabledInitialized Then
            ' this is the first time through
            m_resizingControlEnabled = GetSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "ResizingControlEnabled", "True")
            m_resizingControlEnabledInitialized = True
            bEnabled = m_resizingControlEnabled
        Else
            ' subsequent times through
            bEnabled = m_resizingControlEnabled
        End If

        ' Setting Cancel to True blocks the resize of this control.
        e.Cancel = Not bEnabled
    End Sub
End Class
