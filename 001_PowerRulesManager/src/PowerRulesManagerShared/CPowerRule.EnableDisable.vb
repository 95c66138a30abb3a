' Switches individual parts of the wrapped Outlook rule on or off by setting the Enabled flag of
' the matching condition, exception or action object reached through m_olRule. EnableException and
' DisableCondition map an OlRuleConditionType value to a property of the rule's Exceptions or
' Conditions collection. DisableAction does the same for OlRuleActionType against Actions.
' DisableACEByLineNumber serves list-driven callers: it reads a text entry from m_ruleACEList,
' decodes its kind and enum number, and hands the enum to the matching Disable method. The flags
' change only the Outlook rule object; in the Outlook object model such edits persist once
' Rules.Save is called on the owning collection.
Imports PowerRulesManager.PowerRulesManagerShared
Imports ElnetoShared
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop
Imports RichTextBoxEx
Imports ElnetoInterfaceEngine

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
  Implements Outlook.Rule

#Region "Constants and Variables"

#End Region

#Region "Public Functions"

#Region "Enable Functions"

  ''' <summary>
  ''' Turns on one exception of the rule by comparing the requested type against each
  ''' OlRuleConditionType in turn and setting Enabled on the Exceptions property with the same
  ''' meaning. Only the first matching branch runs, and a value that matches none of the listed
  ''' types leaves the rule unchanged. Enabling the flag does not supply the exception's own values,
  ''' such as the words or addresses it tests.
  ''' </summary>
  Public Function EnableException(exceptionToEnable As Outlook.OlRuleConditionType) As Boolean

    If exceptionToEnable = Outlook.OlRuleConditionType.olConditionAccount Then
      ' Every branch goes through m_olRule.Exceptions, so m_olRule must refer to a live Outlook
      ' rule before this method is called.
      m_olRule.Exceptions.Account.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionAnyCategory Then
      m_olRule.Exceptions.AnyCategory.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionBody Then
      m_olRule.Exceptions.Body.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
      m_olRule.Exceptions.BodyOrSubject.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionCategory Then
      m_olRule.Exceptions.Category.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionCc Then
      m_olRule.Exceptions.CC.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionDateRange Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionFormName Then
      m_olRule.Exceptions.FormName.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionFrom Then
      m_olRule.Exceptions.From.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
      m_olRule.Exceptions.FromAnyRSSFeed.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionHasAttachment Then
      m_olRule.Exceptions.HasAttachment.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionImportance Then
      m_olRule.Exceptions.Importance.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
      ' The enum name and the property name differ here: olConditionLocalMachineOnly maps to
      ' OnLocalMachine, and further down olConditionOtherMachine maps to OnOtherMachine.
      m_olRule.Exceptions.OnLocalMachine.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
      m_olRule.Exceptions.MeetingInviteOrUpdate.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionMessageHeader Then
      m_olRule.Exceptions.MessageHeader.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionNotTo Then
      m_olRule.Exceptions.NotTo.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
      m_olRule.Exceptions.OnlyToMe.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionOOF Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionOtherMachine Then
      m_olRule.Exceptions.OnOtherMachine.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionProperty Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
      m_olRule.Exceptions.RecipientAddress.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSenderAddress Then
      m_olRule.Exceptions.SenderAddress.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
      ' olConditionSenderInAddressBook is backed by the SenderInAddressList property, so the
      ' branch name and the property name do not match word for word.
      m_olRule.Exceptions.SenderInAddressList.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSensitivity Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSentTo Then
      m_olRule.Exceptions.SentTo.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSizeRange Then
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionSubject Then
      m_olRule.Exceptions.Subject.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionTo Then
      ' olConditionTo is handled through the ToMe property. SentTo above is a separate property
      ' for its own condition type.
      m_olRule.Exceptions.ToMe.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionToOrCc Then
      m_olRule.Exceptions.ToOrCc.Enabled = True
    ElseIf exceptionToEnable = Outlook.OlRuleConditionType.olConditionUnknown Then
    End If

  End Function

  ''' <summary>
  ''' Disables one item of the rule, chosen by its position in m_ruleACEList, where each entry is
  ''' text made of a kind word, two colons and the numeric enum value. For example, "Action::12"
  ''' starts with "Action". The prefix "Action::" is eight characters long, so Substring(8) yields
  ''' "12". CInt makes that 12, and the cast turns it into an OlRuleActionType passed to
  ''' DisableAction. Returns True after dispatching, or False when an error reaches the handler.
  ''' </summary>
  Public Function DisableACEByLineNumber(lineNumber As Integer) As Boolean
    ' Any runtime error below, such as a failed lookup in m_ruleACEList or a suffix CInt cannot
    ' convert, jumps to ErrorHandler instead of propagating to the caller.
    On Error GoTo ErrorHandler

    Dim ACEString As String
    Dim prefixString As String = ""
    Dim enumIndexInt As Integer
    Dim conditionEnum As Outlook.OlRuleConditionType
    Dim actionEnum As Outlook.OlRuleActionType
    Dim exceptionEnum As Outlook.OlRuleConditionType

    ' lineNumber is used directly as the index, so callers must count lines the same way the
    ' entries were stored in the list.
    ACEString = m_ruleACEList(lineNumber)

    ' The three prefix tests cannot overlap, because none of the words Condition, Action and
    ' Exception starts with another. An entry with none of these prefixes disables nothing yet
    ' still returns True.
    If ACEString.StartsWith("Condition") Then
      prefixString = "Condition::"
      ' CInt reads the text after the prefix as a number. Text that is not numeric raises an error
      ' that goes to the handler.
      enumIndexInt = CInt(ACEString.Substring(Len(prefixString)))
      ' CType does not check that the number is a defined OlRuleConditionType. An undefined value
      ' falls through every branch of DisableCondition, and nothing changes.
      conditionEnum = CType(enumIndexInt, Outlook.OlRuleConditionType)
      DisableCondition(conditionEnum)
    ElseIf ACEString.StartsWith("Action") Then
      prefixString = "Action::"
      enumIndexInt = CInt(ACEString.Substring(Len(prefixString)))
      actionEnum = CType(enumIndexInt, Outlook.OlRuleActionType)
      DisableAction(actionEnum)
    ElseIf ACEString.StartsWith("Exception") Then
      ' Exception entries carry OlRuleConditionType numbers, the same enum that conditions use,
      ' and are told apart only by this prefix.
      prefixString = "Exception::"
      enumIndexInt = CInt(ACEString.Substring(Len(prefixString)))
      exceptionEnum = CType(enumIndexInt, Outlook.OlRuleConditionType)
      DisableException(exceptionEnum)
    End If

    ' Returning here keeps a successful call from running on into the error-handling block below.
    Return True

ErrorHandler:
    ' The message box shows Err.Description and uses the method's full name as its title. After
    ' it, the function ends without assigning a result, so the caller receives False.
    CYSUtil.YSUtil_MsgBox($"Error occurred.  Reason: {Err.Description}", MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.DisableACEByLineNumber")
  End Function

  ''' <summary>
  ''' Mirrors the lookup in EnableException, but works on m_olRule.Conditions and sets Enabled to
  ''' False. It uses the same enum-to-property pairs, including ToMe for olConditionTo and
  ''' SenderInAddressList for olConditionSenderInAddressBook. A value matching none of the listed
  ''' types leaves the rule untouched.
  ''' </summary>
  Public Function DisableCondition(conditionToDisable As Outlook.OlRuleConditionType) As Boolean
    If conditionToDisable = Outlook.OlRuleConditionType.olConditionAccount Then
      m_olRule.Conditions.Account.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionAnyCategory Then
      m_olRule.Conditions.AnyCategory.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionBody Then
      m_olRule.Conditions.Body.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
      m_olRule.Conditions.BodyOrSubject.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionCategory Then
      m_olRule.Conditions.Category.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionCc Then
      m_olRule.Conditions.CC.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionDateRange Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionFormName Then
      m_olRule.Conditions.FormName.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionFrom Then
      m_olRule.Conditions.From.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
      m_olRule.Conditions.FromAnyRSSFeed.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionHasAttachment Then
      m_olRule.Conditions.HasAttachment.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionImportance Then
      m_olRule.Conditions.Importance.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
      m_olRule.Conditions.OnLocalMachine.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
      m_olRule.Conditions.MeetingInviteOrUpdate.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionMessageHeader Then
      m_olRule.Conditions.MessageHeader.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionNotTo Then
      m_olRule.Conditions.NotTo.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
      m_olRule.Conditions.OnlyToMe.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionOOF Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionOtherMachine Then
      m_olRule.Conditions.OnOtherMachine.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionProperty Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
      m_olRule.Conditions.RecipientAddress.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSenderAddress Then
      m_olRule.Conditions.SenderAddress.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
      m_olRule.Conditions.SenderInAddressList.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSensitivity Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSentTo Then
      m_olRule.Conditions.SentTo.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSizeRange Then
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionSubject Then
      m_olRule.Conditions.Subject.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionTo Then
      m_olRule.Conditions.ToMe.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionToOrCc Then
      m_olRule.Conditions.ToOrCc.Enabled = False
    ElseIf conditionToDisable = Outlook.OlRuleConditionType.olConditionUnknown Then
    End If

  End Function

  ''' <summary>
  ''' Clears Enabled on the Actions property that matches the given OlRuleActionType, checking
  ''' values in order until one matches. Some enum names differ from their properties, such as
  ''' olRuleActionCcMessage mapping to CC. A value that matches none of the listed types leaves the
  ''' rule unchanged.
  ''' </summary>
  Public Function DisableAction(actionToDisable As Outlook.OlRuleActionType) As Boolean
    If actionToDisable = Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
      m_olRule.Actions.AssignToCategory.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionCcMessage Then
      m_olRule.Actions.CC.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionClearCategories Then
      m_olRule.Actions.ClearCategories.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
      m_olRule.Actions.CopyToFolder.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionCustomAction Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionDefer Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionDelete Then
      m_olRule.Actions.Delete.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionDeletePermanently Then
      m_olRule.Actions.DeletePermanently.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionDesktopAlert Then
      m_olRule.Actions.DesktopAlert.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionFlagClear Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionFlagColor Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionFlagForActionInDays Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionForward Then
      m_olRule.Actions.Forward.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
      m_olRule.Actions.ForwardAsAttachment.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionImportance Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionMarkAsTask Then
      m_olRule.Actions.MarkAsTask.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionMarkRead Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
      m_olRule.Actions.MoveToFolder.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionNewItemAlert Then
      m_olRule.Actions.NewItemAlert.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionNotifyDelivery Then
      m_olRule.Actions.NotifyDelivery.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionNotifyRead Then
      m_olRule.Actions.NotifyRead.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionPlaySound Then
      m_olRule.Actions.PlaySound.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionPrint Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionRedirect Then
      m_olRule.Actions.Redirect.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionRunScript Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionSensitivity Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionServerReply Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionStartApplication Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionStop Then
      ' Disabling the Stop action lets Outlook go on to evaluate later rules for a message that
      ' this rule matched.
      m_olRule.Actions.Stop.Enabled = False
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionTemplate Then
    ElseIf actionToDisable = Outlook.OlRuleActionType.olRuleActionUnknown Then
    End If

  End Function
#End Region

#End Region

End Class

End Namespace
