' Decides whether an Outlook rule can be restored by scanning its enabled conditions, actions and
' exceptions against fixed lists of rejected rule types. It also offers case-insensitive lookups
' of an account or an address list by name. IsRuleRestorable runs the three scans against the rule
' held in m_olRule and returns True only when all three return True. Each scan walks a 1-based COM
' collection, skips disabled entries, and stops at the first enabled entry whose type is rejected.
' A runtime or COM error in any scan or lookup is shown through CYSUtil.YSUtil_MsgBox, and the
' function then returns whatever result it had set so far. The two Fetch helpers work on a
' NameSpace passed in by the caller and share no state with the scans.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Outlook
Imports PowerRulesManager.SharedFunctions
Imports ElnetoShared


Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Microsoft.Office.Interop.Outlook.Rule

    '' com objects
 
#Region "Class Variables"

#End Region

    '---------------------------------------------------------------------------------------
    ' Method   : IsRuleRestorable
    '---------------------------------------------------------------------------------------
    Public Function IsRuleRestorable() As Boolean
        ' Starts as False and becomes True only when all three checks pass, so any path that skips
        ' the assignment below yields False.
        Dim bRuleIsOk As Boolean = False

        ' All three checks run on every call, in this order, before their results are combined. A
        ' rule with a rejected condition still has its actions and exceptions scanned, and each
        ' scan can show its own error box. Passing no argument makes the condition scan use the
        ' rule's own Conditions collection.
        Dim bConditionsAreOk As Boolean = AreConditionsRestorable()
        Dim bActionsAreOK As Boolean = AreActionsRestorable()
        Dim bExceptionsAreOK As Boolean = AreExceptionsRestorable()

        ' The three Booleans were already computed above, so the non-short-circuit And has no
        ' extra side effects. Example: True, False, True gives False, and the rule is reported as
        ' not restorable.
        If bConditionsAreOk And bActionsAreOK And bExceptionsAreOK Then
            bRuleIsOk = True
        End If

        Return bRuleIsOk

    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : AreConditionsRestorable
    ' Purpose  : Review each condition, and flag unrestorable conditions
    '---------------------------------------------------------------------------------------
    Private Function AreConditionsRestorable(Optional theGivenConditions As Microsoft.Office.Interop.Outlook.RuleConditions = Nothing) As Boolean
        ' Any failure inside the loop jumps to ErrorHandler, for example a rule in m_olRule that
        ' is Nothing or a failing Item call. The handler reports the message and leaves through
        ' Cleanup without resetting the return value.
        On Error GoTo ErrorHandler

        ' This is the default result, so an empty collection, or one holding only disabled or
        ' accepted types, returns True. Every rejected type exits the loop at once, so the True
        ' assignments in the branches below never change the outcome. The result is False exactly
        ' when an enabled condition of a rejected type is met.
        AreConditionsRestorable = True

        Dim index As Integer
        Dim olRuleCondition As RuleCondition
        Dim olRuleConditions As RuleConditions

        ' The optional argument lets a caller check another RuleConditions collection with the
        ' same lists. Nothing, the default and what IsRuleRestorable passes, falls back to the
        ' conditions of the rule in m_olRule.
        If theGivenConditions Is Nothing Then
            olRuleConditions = m_olRule.Conditions
        Else
            olRuleConditions = theGivenConditions
        End If

        ' Outlook collections are 1-based, hence 1 To Count. When Count is 0 the body never runs
        ' and the function returns True.
        For index = 1 To olRuleConditions.Count
            olRuleCondition = olRuleConditions.Item(index)
            ' Disabled conditions are not inspected, so a rule whose only rejected condition is
            ' switched off still counts as restorable. Example: From enabled, SizeRange disabled
            ' and Subject enabled returns True. Enabling SizeRange makes the scan stop at index 2
            ' and return False.
            If olRuleCondition.Enabled Then
                ' The trailing yes and no marks show whether each type is accepted. The rejected
                ' types are DateRange, FlaggedForAction, OOF, Property, Sensitivity, SizeRange and
                ' Unknown. A ConditionType matched by no branch falls through and leaves the
                ' result unchanged.
                If olRuleCondition.ConditionType = OlRuleConditionType.olConditionAccount Then                          '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionAnyCategory Then                  '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionBody Then                         '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionBodyOrSubject Then                '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionCategory Then                     '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionCc Then                           '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionDateRange Then                    '   no
                    ' For a rejected type the result is set to False and the item reference is
                    ' dropped before leaving. Exit For skips the rest of the collection, so later
                    ' conditions are never looked at.
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFlaggedForAction Then             '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFormName Then                     '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFrom Then                         '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFromAnyRssFeed Then               '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionHasAttachment Then                '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionImportance Then                   '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionLocalMachineOnly Then             '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionMeetingInviteOrUpdate Then        '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionMessageHeader Then                '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionNotTo Then                        '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOnlyToMe Then                     '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOOF Then                          '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOtherMachine Then                 '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionProperty Then                     '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionRecipientAddress Then             '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSenderAddress Then                '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSenderInAddressBook Then          '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSensitivity Then                  '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSentTo Then                       '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSizeRange Then                    '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSubject Then                      '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionTo Then                           '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionToOrCc Then                       '   yes
                    AreConditionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionUnknown Then                      '   no
                    AreConditionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                End If
            End If
            ' Drops the COM reference on every pass, so no item stays referenced once the loop
            ' moves on.
            olRuleCondition = Nothing
        Next
        ' Runs both after the loop ends normally and after any Exit For, so the collection
        ' reference is dropped on every path that has no error.
        olRuleConditions = Nothing

    ' This is the single exit point. The normal path falls into it, and the error handler jumps
    ' back to it; Exit Function returns the value currently held in the function name.
    Cleanup:

        Exit Function

    ErrorHandler:

        ' Err.Description carries the runtime or COM message, and the third argument names the
        ' method so the user can tell which check failed. When the failure comes before any
        ' rejected condition, the function still returns True after the box is closed.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreConditionsRestorable")
        GoTo Cleanup

    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : AreActionsRestorable
    ' Purpose  : Review each action, and flag unrestorable actions
    '---------------------------------------------------------------------------------------
    Private Function AreActionsRestorable() As Boolean
        ' Follows the same pattern as the condition scan, but takes no argument: it always reads
        ' the Actions collection of the rule in m_olRule.
        On Error GoTo ErrorHandler

        ' This is the default result, so a rule with no actions, or with only disabled or accepted
        ' actions, returns True. The branch assignments of True have no effect on the outcome,
        ' because each rejection exits the loop at once.
        AreActionsRestorable = True

        Dim index As Integer
        Dim olRuleAction As RuleAction
        Dim olRuleActions As RuleActions

        olRuleActions = m_olRule.Actions
        ' This is a 1-based walk. A Count of 0 skips the body and leaves the result True.
        For index = 1 To olRuleActions.Count
            olRuleAction = olRuleActions.Item(index)
            ' Disabled actions are skipped. Example: enabled MoveToFolder and PlaySound give True.
            ' Adding an enabled MarkRead action makes the scan stop at that index and return
            ' False.
            If olRuleAction.Enabled Then
                ' The rejected action types are CustomAction, Defer, FlagClear, FlagColor,
                ' FlagForActionInDays, Importance, MarkRead, Print, RunScript, Sensitivity,
                ' ServerReply, StartApplication, Template and Unknown. Any ActionType not named in
                ' the chain leaves the result unchanged.
                If olRuleAction.ActionType = OlRuleActionType.olRuleActionAssignToCategory Then                 '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionCcMessage Then                    '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionClearCategories Then              '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionCopyToFolder Then                 '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionCustomAction Then                 '   no
                    ' For a rejected action the result becomes False, the reference is released,
                    ' and the rest of the actions are not examined.
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionDefer Then                        '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionDelete Then                       '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionDeletePermanently Then            '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionDesktopAlert Then                 '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionFlagClear Then                    '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionFlagColor Then                    '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionFlagForActionInDays Then          '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionForward Then                      '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionForwardAsAttachment Then          '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionImportance Then                   '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionMarkAsTask Then                   '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionMarkRead Then                     '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionMoveToFolder Then                 '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionNewItemAlert Then                 '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionNotifyDelivery Then               '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionNotifyRead Then                   '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionPlaySound Then                    '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionPrint Then                        '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionRedirect Then                     '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionRunScript Then                    '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionSensitivity Then                  '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionServerReply Then                  '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionStartApplication Then             '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionStop Then                         '   yes
                    AreActionsRestorable = True
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionTemplate Then                     '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                ElseIf olRuleAction.ActionType = OlRuleActionType.olRuleActionUnknown Then                      '   no
                    AreActionsRestorable = False
                    olRuleAction = Nothing
                    Exit For
                End If
            End If
            ' Releases each action reference once it has been checked.
            olRuleAction = Nothing
        Next
        ' Reached after a normal finish or any Exit For, so the actions collection reference is
        ' always released on the non-error path.
        olRuleActions = Nothing

    Cleanup:

        Exit Function

    ErrorHandler:

        ' Reports the failure under this method's name and returns the current value. That value
        ' is still True when the error occurs before any rejected action is found.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreActionsRestorable")
        GoTo Cleanup

    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : AreExceptionsRestorable
    ' Purpose  : Review each exception, and flag unrestorable exceptions
    '---------------------------------------------------------------------------------------
    Private Function AreExceptionsRestorable() As Boolean
        ' Exceptions are held as a RuleConditions collection, so this repeats the condition scan
        ' with the same accepted and rejected types. A change to one list has to be repeated in
        ' the other for conditions and exceptions to be judged alike.
        On Error GoTo ErrorHandler

        ' This is the default result, so a rule with no exceptions, or only disabled or accepted
        ' ones, returns True.
        AreExceptionsRestorable = True

        Dim index As Integer
        Dim olRuleCondition As RuleCondition
        Dim olRuleConditions As RuleConditions

        ' Always reads the Exceptions collection of the rule in m_olRule; unlike the condition
        ' scan, no other collection can be passed in.
        olRuleConditions = m_olRule.Exceptions
        For index = 1 To olRuleConditions.Count
            olRuleCondition = olRuleConditions.Item(index)
            ' Disabled exceptions are ignored. Example: an enabled Subject exception plus a
            ' disabled OOF exception returns True, while enabling the OOF exception returns False.
            If olRuleCondition.Enabled Then
                If olRuleCondition.ConditionType = OlRuleConditionType.olConditionAccount Then                          '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionAnyCategory Then                  '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionBody Then                         '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionBodyOrSubject Then                '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionCategory Then                     '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionCc Then                           '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionDateRange Then                    '   no
                    ' For a rejected exception type the result becomes False, and the loop stops
                    ' without inspecting the remaining exceptions.
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFlaggedForAction Then             '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFormName Then                     '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFrom Then                         '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionFromAnyRssFeed Then               '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionHasAttachment Then                '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionImportance Then                   '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionLocalMachineOnly Then             '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionMeetingInviteOrUpdate Then        '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionMessageHeader Then                '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionNotTo Then                        '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOnlyToMe Then                     '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOOF Then                          '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionOtherMachine Then                 '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionProperty Then                     '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionRecipientAddress Then             '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSenderAddress Then                '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSenderInAddressBook Then          '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSensitivity Then                  '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSentTo Then                       '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSizeRange Then                    '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionSubject Then                      '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionTo Then                           '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionToOrCc Then                       '   yes
                    AreExceptionsRestorable = True
                ElseIf olRuleCondition.ConditionType = OlRuleConditionType.olConditionUnknown Then                      '   no
                    AreExceptionsRestorable = False
                    olRuleCondition = Nothing
                    Exit For
                End If
            End If
            ' Releases each exception reference before the next index is read.
            olRuleCondition = Nothing
        Next
        ' Clears the collection reference after a full pass or an early exit.
        olRuleConditions = Nothing

    Cleanup:

        Exit Function

    ErrorHandler:

        ' Reports the error under this method's name. The function returns True unless a rejected
        ' exception had already set it to False.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreExceptionsRestorable")
        GoTo Cleanup

    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : FetchAccount
    ' Purpose  : Fetch the account with the given name from the user's list of accounts
    '---------------------------------------------------------------------------------------
    Private Function FetchAccount(ByVal olNamespace As Microsoft.Office.Interop.Outlook.NameSpace, ByVal accountName As String) As Microsoft.Office.Interop.Outlook.Account
        ' An error while reading accounts jumps to the handler, and the caller then gets the
        ' current return value, normally Nothing.
        On Error GoTo ErrorHandler

        ' Nothing is returned when no account matches or when the profile has no accounts.
        FetchAccount = Nothing

        ' Reads the accounts of the NameSpace the caller passes in, so the search covers only that
        ' session's accounts.
        Dim theAccounts As Accounts = olNamespace.Accounts
        Dim index As Integer
        Dim curAccount As Account
        Dim iCompare As Integer
        ' This is a 1-based walk over the accounts collection. A Count of 0 skips the loop and
        ' returns Nothing.
        For index = 1 To theAccounts.Count
            curAccount = theAccounts.Item(index)
            ' Passing True as the third argument makes the comparison ignore case, using the
            ' current culture, and 0 means equal. Example: a DisplayName of Work compared with
            ' WORK gives 0 and is a match. A null accountName sorts before every string, so it
            ' matches only a null DisplayName.
            iCompare = String.Compare(curAccount.DisplayName, accountName, True)
            If iCompare = 0 Then
                ' The first match wins; a later account with the same name, differing only in
                ' case, is never returned. The release step below is skipped by Exit For, so the
                ' matched account stays referenced as the result.
                FetchAccount = curAccount
                Exit For
            End If
            ' Only accounts that did not match are released here.
            curAccount = Nothing
        Next
        ' Drops the collection reference after a match or a full pass; the returned account is
        ' still held through the function result.
        theAccounts = Nothing

    Cleanup:

        Exit Function

    ErrorHandler:

        ' Shows the error under this method's name. The result stays Nothing, because a match
        ' assigns it only just before leaving the loop.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchAccount")
        GoTo Cleanup

    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : FetchAddressList
    ' Purpose  : Fetch the AddressList with the given name from the user's list of address lists
    '---------------------------------------------------------------------------------------
    Private Function FetchAddressList(ByVal olNamespace As Microsoft.Office.Interop.Outlook.NameSpace, ByVal addressListName As String) As Microsoft.Office.Interop.Outlook.AddressList
        ' An error while reading address lists jumps to the handler, and the function then returns
        ' its current value, normally Nothing.
        On Error GoTo ErrorHandler

        ' Nothing is returned when no address list has a matching name or the collection is empty.
        FetchAddressList = Nothing

        ' Takes the address lists of the NameSpace given by the caller, so the search covers only
        ' that session.
        Dim theAddressLists As AddressLists = olNamespace.AddressLists
        Dim index As Integer
        Dim reqAddressList As AddressList
        Dim iCompare As Integer
        ' This is a 1-based walk. A Count of 0 returns Nothing without entering the loop.
        For index = 1 To theAddressLists.Count
            reqAddressList = theAddressLists.Item(index)
            ' Compares the list's Name without regard to case, using the current culture. Example:
            ' Contacts and CONTACTS give 0 and match. A null addressListName matches only a null
            ' Name.
            iCompare = String.Compare(reqAddressList.Name, addressListName, True)
            If iCompare = 0 Then
                ' The first list whose name matches is returned. Exit For skips the release below,
                ' so the reference survives as the function result.
                FetchAddressList = reqAddressList
                Exit For
            End If
            ' Releases each non-matching address list before the next index is read.
            reqAddressList = Nothing
        Next
        ' Clears the collection reference; the found list, if any, is still held by the return
        ' value.
        theAddressLists = Nothing

    Cleanup:

        Exit Function

    ErrorHandler:

        ' Reports the failure under this method's name, then returns through Cleanup with the
        ' result usually still Nothing.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchAddressList")
        GoTo Cleanup

    End Function

End Class
End Namespace
