' Wraps an Outlook rule so callers can look up allowable condition, action and exception types by
' position, list the types that are currently enabled, and switch individual conditions or actions
' on. The three GetAllowable lookups read lists held elsewhere in the class and fall back to zero
' when a list is absent. The three Enabled lists walk the one-based Outlook collections of
' m_olRule, or a supplied RuleConditions, and keep the type of each enabled entry in collection
' order. EnableCondition and EnableAction map one enum value to the matching named property on
' m_olRule and set its Enabled flag. m_olRule must be assigned before any member that reads it is
' called.
#Region "Imports"
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoShared
#End Region ' Imports

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule

#Region "Member Variables"

    ' this contains a list (in order) of all available conditions, actions, and exceptions that
    ' are allowed per the current environment
    ' (e.g. some conditions are not allowed for Outlook 2002 and Exchange Server 5.5).
    ' this will be used to present a list of conditions, actions and exceptions to the user
    ' from which to choose.  the index value returned will be the enum value of the condition,
    ' action, or exception type.

#End Region

#Region "Methods"


    ''' <summary>
    ''' Returns the condition type stored at the given position of m_allowableConditions. The index
    ''' is passed straight through with no bounds check, so it must be a valid position in that
    ''' list.
    ''' </summary>
    Public Function GetAllowableConditionByIndex(index As Integer) As OlRuleConditionType
        ' Zero is what the caller gets back when no allowable list has been built, so this result
        ' cannot be told apart from an enum member whose value is zero.
        Dim retValue As Outlook.OlRuleConditionType = 0
        If (Not m_allowableConditions Is Nothing) Then
            retValue = m_allowableConditions(index)
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Same lookup as for conditions, but over m_allowableActions and typed as an action enum. It
    ''' falls back to zero when the list is Nothing, and it has no bounds check.
    ''' </summary>
    Public Function GetAllowableActionByIndex(index As Integer) As OlRuleActionType
        Dim retValue As Outlook.OlRuleActionType = 0
        If (Not m_allowableActions Is Nothing) Then
            retValue = m_allowableActions(index)
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' Exceptions share the condition enum because Outlook models them as RuleConditions. The
    ''' lookup reads m_allowableExceptions and otherwise behaves like GetAllowableConditionByIndex.
    ''' </summary>
    Public Function GetAllowableExceptionByIndex(index As Integer) As OlRuleConditionType
        Dim retValue As Outlook.OlRuleConditionType = 0
        If (Not m_allowableExceptions Is Nothing) Then
            retValue = m_allowableExceptions(index)
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' returns the enabled conditions as a Collection Of type object. Note that Each entry is a
    ''' Microsoft.Office.Interop.Outlook.OlRuleConditionType
    ''' </summary>
    ''' <param name="theGivenConditions">The given conditions.</param>
    Public Function EnabledConditionsList(Optional ByVal theGivenConditions As Microsoft.Office.Interop.Outlook.RuleConditions = Nothing) As Collection(Of Object)

        ' Entries are added as Object, so each one is a boxed OlRuleConditionType that callers
        ' must cast back before comparing.
        Dim listOfEnabledConditions As New Collection(Of Object)

        ' Any failure below jumps to CATCH_EXCEPTION, including a null m_olRule or a failing COM
        ' call. The partly built list is then discarded and the function returns Nothing, not an
        ' empty collection.
        On Error GoTo CATCH_EXCEPTION
        Dim thisConditions As Microsoft.Office.Interop.Outlook.RuleConditions = Nothing
        Dim thisCondition As RuleCondition = Nothing
        Dim thisOlConditionType As OlRuleConditionType
        Dim countOfConditions As Integer, i As Integer

        ' use the given conditions object if specified; otherwise use the conditions from
        ' the underlying Outlook rule object.
        If theGivenConditions Is Nothing Then
            thisConditions = m_olRule.Conditions
        Else
            thisConditions = theGivenConditions
        End If

        ' The count is read once before the loop, so entries added to the collection during the
        ' loop are not visited.
        countOfConditions = thisConditions.Count

        ' Outlook collections are one-based, hence 1 To Count. A count of zero skips the loop and
        ' yields an empty collection. For example, with three conditions where only the second is
        ' enabled, the result holds one entry: the second condition's type.
        For i = 1 To countOfConditions
            thisCondition = thisConditions.Item(i)
            ' we're only interested in conditions that are enabled
            If thisCondition.Enabled Then
                thisOlConditionType = thisCondition.ConditionType
                listOfEnabledConditions.Add(thisOlConditionType)
            End If
        Next

        Return listOfEnabledConditions

' Reached only through the error jump. There is no Return after the message box, so the function
' ends with its default value of Nothing.
CATCH_EXCEPTION:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.EnabledConditionsList")
    End Function


    ''' <summary>
    ''' enabledActionsList
    ''' </summary>
    Public Function EnabledActionsList() As Collection(Of Object)

        Dim listOfEnabledActions As New Collection(Of Object)

        ' An error anywhere after this point shows the message box and makes the function return
        ' Nothing instead of a list.
        On Error GoTo CATCH_EXCEPTION
        Dim thisActions As RuleActions = Nothing
        Dim thisAction As RuleAction = Nothing
        Dim thisOlActionType As OlRuleActionType
        Dim countOfActions As Integer, i As Integer

        ' Unlike EnabledConditionsList, there is no parameter to substitute another RuleActions,
        ' so the actions are always those of the wrapped rule.
        thisActions = m_olRule.Actions

        countOfActions = thisActions.Count

        ' Walks positions 1 through Count of the one-based collection and keeps only the enabled
        ' actions, in their collection order. A rule with no actions yields an empty collection.
        For i = 1 To countOfActions
            thisAction = thisActions.Item(i)
            ' we're only interested in actions that are enabled
            If thisAction.Enabled Then
                thisOlActionType = thisAction.ActionType
                listOfEnabledActions.Add(thisOlActionType)
            End If
        Next

        Return listOfEnabledActions

' Reached only on error. The caller then receives Nothing, so callers that iterate the result need
' a null check.
CATCH_EXCEPTION:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.EnabledActionsList")
    End Function

    ''' <summary>
    ''' enabledExceptionsList
    ''' </summary>
    Public Function EnabledExceptionsList() As Collection(Of Object)

        ' exceptions are "reverse" conditions; that is, if ALL of the exceptions are false
        ' then the rule is processed.
        ' they conceptually live in the realm of conditions (i.e., same dialogs)
        ' and thus are part of the RuleConditions object set (i.e., "Rule.Exceptions" is
        ' a RuleConditions object in the object model).

        Dim listOfEnabledExceptions As New Collection(Of Object)

        ' As in the other two list functions, a failure jumps to the handler and the function
        ' yields Nothing.
        On Error GoTo CATCH_EXCEPTION
        Dim thisExceptions As Microsoft.Office.Interop.Outlook.RuleConditions = Nothing
        Dim thisException As Outlook.RuleCondition = Nothing
        Dim thisOlExceptionType As Outlook.OlRuleConditionType
        Dim countOfExceptions As Integer, i As Integer

        ' Rule.Exceptions is a RuleConditions object, so each entry is read through ConditionType
        ' rather than an action type.
        thisExceptions = m_olRule.Exceptions

        countOfExceptions = thisExceptions.Count

        ' One-based walk over the exceptions. An empty exception set returns an empty collection.
        For i = 1 To countOfExceptions
            thisException = thisExceptions.Item(i)
            ' we're only interested in exceptions that are enabled
            If thisException.Enabled Then
                thisOlExceptionType = thisException.ConditionType
                listOfEnabledExceptions.Add(thisOlExceptionType)
            End If
        Next

        Return listOfEnabledExceptions

CATCH_EXCEPTION:
        ' Reached only through On Error. No Return follows, so the result is Nothing.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.EnabledExceptionsList")
    End Function


    ''' <summary>
    ''' Only turns the mapped condition on. It never turns other conditions off and never fills in
    ''' the condition's own values such as addresses or words.
    ''' </summary>
    Public Function EnableCondition(conditionToEnable As Microsoft.Office.Interop.Outlook.OlRuleConditionType) As Boolean
        ' Declared as Object because each Conditions property returns a different condition class.
        ' The Enabled assignment is therefore late-bound and resolved at run time.
        Dim origCondition As Object

        ' DateRange, FlaggedForAction, OOF, Property, Sensitivity, SizeRange and Unknown match
        ' empty branches below, as does any value not listed. For these types the rule is left
        ' unchanged.
        If (conditionToEnable = OlRuleConditionType.olConditionAccount) Then
            origCondition = m_olRule.Conditions.Account
            ' This flips the flag on the in-memory rule object; Outlook keeps the change only once
            ' the owning Rules collection is saved.
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionAnyCategory) Then
            origCondition = m_olRule.Conditions.AnyCategory
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionBody) Then
            origCondition = m_olRule.Conditions.Body
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionBodyOrSubject) Then
            origCondition = m_olRule.Conditions.BodyOrSubject
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionCategory) Then
            origCondition = m_olRule.Conditions.Category
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionCc) Then
            origCondition = m_olRule.Conditions.CC
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionDateRange) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionFlaggedForAction) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionFormName) Then
            origCondition = m_olRule.Conditions.FormName
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionFrom) Then
            origCondition = m_olRule.Conditions.From
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionFromAnyRssFeed) Then
            origCondition = m_olRule.Conditions.FromAnyRSSFeed
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionHasAttachment) Then
            origCondition = m_olRule.Conditions.HasAttachment
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionImportance) Then
            origCondition = m_olRule.Conditions.Importance
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionLocalMachineOnly) Then
            ' The enum name and the property name differ here: olConditionLocalMachineOnly maps to
            ' Conditions.OnLocalMachine.
            origCondition = m_olRule.Conditions.OnLocalMachine
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionMeetingInviteOrUpdate) Then
            origCondition = m_olRule.Conditions.MeetingInviteOrUpdate
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionMessageHeader) Then
            origCondition = m_olRule.Conditions.MessageHeader
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionNotTo) Then
            origCondition = m_olRule.Conditions.NotTo
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionOnlyToMe) Then
            origCondition = m_olRule.Conditions.OnlyToMe
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionOOF) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionOtherMachine) Then
            origCondition = m_olRule.Conditions.OnOtherMachine
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionProperty) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionRecipientAddress) Then
            origCondition = m_olRule.Conditions.RecipientAddress
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSenderAddress) Then
            origCondition = m_olRule.Conditions.SenderAddress
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSenderInAddressBook) Then
            ' olConditionSenderInAddressBook is served by the SenderInAddressList property.
            origCondition = m_olRule.Conditions.SenderInAddressList
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSensitivity) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSentTo) Then
            origCondition = m_olRule.Conditions.SentTo
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSizeRange) Then
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionSubject) Then
            origCondition = m_olRule.Conditions.Subject
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionTo) Then
            ' olConditionTo is served by the ToMe property, not by a property named To.
            origCondition = m_olRule.Conditions.ToMe
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionToOrCc) Then
            origCondition = m_olRule.Conditions.ToOrCc
            origCondition.Enabled = True
        ElseIf (conditionToEnable = OlRuleConditionType.olConditionUnknown) Then
        End If

    End Function

    ''' <summary>
    ''' Mirrors EnableCondition for actions. It only sets Enabled on the mapped action and leaves
    ''' that action's targets, such as folders or recipients, to be set elsewhere.
    ''' </summary>
    Public Function EnableAction(actionToEnable As Microsoft.Office.Interop.Outlook.OlRuleActionType) As Boolean
        ' Late-bound Object, because each Actions property returns a different action class that
        ' all expose Enabled.
        Dim origAction As Object

        ' CustomAction, Defer, the three Flag types, Importance, MarkRead, Print, RunScript,
        ' Sensitivity, ServerReply, StartApplication, Template, Unknown and any unlisted value
        ' match empty branches below. For these types nothing is changed.
        If (actionToEnable = OlRuleActionType.olRuleActionAssignToCategory) Then
            origAction = m_olRule.Actions.AssignToCategory
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionCcMessage) Then
            ' olRuleActionCcMessage maps to the Actions.CC property.
            origAction = m_olRule.Actions.CC
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionClearCategories) Then
            origAction = m_olRule.Actions.ClearCategories
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionCopyToFolder) Then
            origAction = m_olRule.Actions.CopyToFolder
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionCustomAction) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionDefer) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionDelete) Then
            origAction = m_olRule.Actions.Delete
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionDeletePermanently) Then
            origAction = m_olRule.Actions.DeletePermanently
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionDesktopAlert) Then
            origAction = m_olRule.Actions.DesktopAlert
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionFlagClear) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionFlagColor) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionFlagForActionInDays) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionForward) Then
            origAction = m_olRule.Actions.Forward
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionForwardAsAttachment) Then
            origAction = m_olRule.Actions.ForwardAsAttachment
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionImportance) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionMarkAsTask) Then
            origAction = m_olRule.Actions.MarkAsTask
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionMarkRead) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionMoveToFolder) Then
            ' Only the enabled flag is set; which folder the message is moved to comes from the
            ' MoveToFolder action's own settings.
            origAction = m_olRule.Actions.MoveToFolder
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionNewItemAlert) Then
            origAction = m_olRule.Actions.NewItemAlert
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionNotifyDelivery) Then
            origAction = m_olRule.Actions.NotifyDelivery
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionNotifyRead) Then
            origAction = m_olRule.Actions.NotifyRead
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionPlaySound) Then
            origAction = m_olRule.Actions.PlaySound
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionPrint) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionRedirect) Then
            origAction = m_olRule.Actions.Redirect
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionRunScript) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionSensitivity) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionServerReply) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionStartApplication) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionStop) Then
            ' The stop action is switched on here like any other action; its effect on later rules
            ' is decided by Outlook when rules run.
            origAction = m_olRule.Actions.Stop
            origAction.Enabled = True
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionTemplate) Then
        ElseIf (actionToEnable = OlRuleActionType.olRuleActionUnknown) Then
        End If

    End Function


#End Region

End Class
End Namespace
