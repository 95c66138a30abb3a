' Builds an English description of the enabled actions of the wrapped Outlook rule held in
' m_olRule, for the CPowerRule class that implements Outlook.Rule. ActionsAsText walks the rule's
' action collection in order, maps each enabled action type to a fixed phrase or a phrase with
' details, and joins the phrases with " and ". While doing so it also writes shared fields: the
' SMTP address of every recipient of CC, forward, forward-as-attachment and redirect actions is
' added to m_contactsList, and copy or move destinations overwrite m_folderLongName and
' m_folderShortName. m_useFolderShortNames is read, not set, so it must already hold the wanted
' choice before the call. Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic
Imports RichTextBoxLinks.CRichTextBoxLinks
Imports ElnetoInterfaceEngine
Imports ElnetoShared.CPower
Imports stdole

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ''' <summary>
    ''' For a rule whose enabled actions are Delete followed by Stop, this returns "delete the
    ''' message and stop processing more rules on this message". It returns an empty string when no
    ''' action is enabled or when any call fails. The contact list and folder fields written here
    ''' hold their values only after this has run.
    ''' </summary>
    Public Function ActionsAsText() As String
        ' A failure in any of the Outlook calls below jumps straight to ERROR_HANDLER, and the
        ' text built up to that point is discarded.
        On Error GoTo ERROR_HANDLER

        ' Nothing assigns this after its declaration, so the error path always returns an empty
        ' string.
        Dim aMsg As String = ""
        Dim separator As String
        Dim i As Integer, j As Integer
        Dim email As String
        Dim rAction As Outlook.RuleAction
        Dim rActions As Outlook.RuleActions
        Dim strActions As String = ""

        rActions = m_olRule.Actions    ' get actions for a rule

        ' The count is held as a String and converted back to a number by the For loop. Outlook
        ' collections are indexed from 1, which is why the loop starts at 1 and ends at Count.
        Dim iIndex As String = rActions.Count

        ' Stays empty until the first phrase exists, so the result never starts with " and ". Once
        ' set to " and " it keeps that value for the rest of the loop.
        separator = ""
        For i = 1 To iIndex
            rAction = rActions(i)

            ' A disabled action adds no text, and it does not affect the separator, because the
            ' separator is only set from the text already built.
            If rAction.Enabled Then

                If strActions <> "" Then
                    separator = " and "
                End If

                If rAction.ActionType = Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
                    Dim categoriesRuleAction As Outlook.AssignToCategoryRuleAction
                    ' The typed action object is fetched again through the collection's named
                    ' property rather than cast from rAction. Its own Enabled flag is then tested
                    ' a second time, so both flags must be true before any text is added.
                    categoriesRuleAction = rActions.AssignToCategory

                    If categoriesRuleAction.Enabled Then
                        Dim categories() As String = categoriesRuleAction.Categories
                        Dim categoriesStr As String = FetchTextFromList(categories, False)
                        strActions = strActions & separator & "assign the message the categories: " & categoriesStr
                    End If

                    ' Clears the local reference to the COM object once its text is built. Every
                    ' typed action branch below does the same.
                    categoriesRuleAction = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionCcMessage Then
                    Dim ruleActionCC As Outlook.SendRuleAction
                    ruleActionCC = rActions.CC

                    If ruleActionCC.Enabled Then
                        Dim strAddressList As String = ""

                        Dim recip As Outlook.Recipient
                        Dim recips As Outlook.Recipients = ruleActionCC.Recipients
                        ' Recipient names are joined with " and ", so recipients Ann and Bob give
                        ' "Ann and Bob". If the recipient list is empty, the phrase ends with
                        ' nothing after the colon.
                        For j = 1 To recips.Count
                            If j > 1 Then
                                strAddressList = strAddressList & " and "
                            End If
                            recip = recips.Item(j)
                            strAddressList = strAddressList & recip.Name

                            ' The display name goes into the sentence, while the resolved SMTP
                            ' address goes into m_contactsList. The same pairing is repeated for
                            ' forward, forward-as-attachment and redirect.
                            email = GetRecipientSMTPAddress(recip)

                            ' add it to the contact list to make sure people can add it.
                            m_contactsList.Add(email)
                        Next

                        strActions = strActions & separator & "CC the message to: " & strAddressList
                    End If

                    ruleActionCC = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionClearCategories Then
                    Dim ruleActionClearCategories As Outlook.RuleAction
                    ruleActionClearCategories = rActions.ClearCategories

                    If ruleActionClearCategories.Enabled Then
                        strActions = strActions & separator & "clear all categories for the message"
                    End If

                    ruleActionClearCategories = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                    Dim ruleActionCopy As Outlook.MoveOrCopyRuleAction
                    ruleActionCopy = rActions.CopyToFolder

                    If ruleActionCopy.Enabled Then
                        Dim destFolder As Outlook.MAPIFolder
                        destFolder = ruleActionCopy.Folder
                        ' When the destination folder cannot be resolved, both folder fields still
                        ' receive a placeholder, so they do not keep a value left over from
                        ' earlier.
                        If destFolder Is Nothing Then
                            m_folderLongName = "Unknown Folder"
                            m_folderShortName = "Unknown Folder"
                            strActions = strActions & separator & "copy the message to an unknown folder"
                        Else
                            ' If a rule both copies and moves a message, these fields end up
                            ' holding the folder of whichever action comes later in the
                            ' collection.
                            m_folderLongName = destFolder.FolderPath
                            m_folderShortName = destFolder.Name

                            ' The choice is between the folder's bare Name and its full
                            ' FolderPath. Both values are stored in the fields whichever form is
                            ' shown.
                            If m_useFolderShortNames Then
                                strActions = strActions & separator & "copy the message to folder " & (destFolder.Name)
                            Else
                                strActions = strActions & separator & "copy the message to folder " & (destFolder.FolderPath)
                            End If
                        End If

                        destFolder = Nothing
                    End If

                    ruleActionCopy = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionCustomAction Then
                    ' Custom action, defer, flag, importance, print, script, sensitivity, server
                    ' reply, start application and template actions are described only by a fixed
                    ' phrase. No details such as minutes, color, importance level or file are read
                    ' for them.
                    strActions = strActions & separator & "run a custom action"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionDefer Then
                    strActions = strActions & separator & "defer the delivery for the specified number of minutes"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionDelete Then
                    Dim ruleActionDelete As Outlook.RuleAction
                    ruleActionDelete = rActions.Delete

                    If ruleActionDelete.Enabled Then
                        strActions = strActions & separator & "delete the message"
                    End If

                    ruleActionDelete = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionDeletePermanently Then
                    Dim ruleActionDeletePerm As Outlook.RuleAction
                    ruleActionDeletePerm = rActions.DeletePermanently

                    If ruleActionDeletePerm.Enabled Then
                        strActions = strActions & separator & "delete the message permanently"
                    End If

                    ruleActionDeletePerm = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionDesktopAlert Then
                    Dim ruleActionAlert As Outlook.RuleAction
                    ruleActionAlert = rActions.DesktopAlert

                    If ruleActionAlert.Enabled Then
                        strActions = strActions & separator & "display a desktop alert"
                    End If

                    ruleActionAlert = Nothing
                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionFlagClear Then
                    strActions = strActions & separator & "clear the message flag"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionFlagColor Then
                    strActions = strActions & separator & "flag the message with a color"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionFlagForActionInDays Then
                    strActions = strActions & separator & "flag the message for action in a specified number of days"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionForward Then
                    Dim ruleActionForward As Outlook.SendRuleAction
                    ruleActionForward = rActions.Forward

                    If ruleActionForward.Enabled Then

                        Dim strAddressList As String = ""

                        Dim recip As Outlook.Recipient
                        Dim recips As Outlook.Recipients = ruleActionForward.Recipients
                        For j = 1 To recips.Count
                            If j > 1 Then
                                strAddressList = strAddressList & " and "
                            End If
                            recip = recips.Item(j)
                            strAddressList = strAddressList & recip.Name

                            email = GetRecipientSMTPAddress(recip)

                            ' add it to the contact list to make sure people can add it.
                            m_contactsList.Add(email)
                        Next

                        strActions = strActions & separator & "forward the message to " & strAddressList
                    End If

                    ruleActionForward = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
                    Dim ruleActionForwardAttach As Outlook.SendRuleAction
                    ruleActionForwardAttach = rActions.ForwardAsAttachment

                    If ruleActionForwardAttach.Enabled Then
                        Dim strAddressList As String = ""

                        Dim recip As Outlook.Recipient
                        Dim recips As Outlook.Recipients = ruleActionForwardAttach.Recipients
                        For j = 1 To recips.Count
                            If j > 1 Then
                                strAddressList = strAddressList & " and "
                            End If
                            recip = recips.Item(j)
                            strAddressList = strAddressList & recip.Name

                            email = GetRecipientSMTPAddress(recip)

                            ' add it to the contact list to make sure people can add it.
                            m_contactsList.Add(email)
                        Next

                        strActions = strActions & separator & "forward the message as an attachment to " & strAddressList
                    End If

                    ruleActionForwardAttach = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionImportance Then
                    strActions = strActions & separator & "mark the message with the specified importance"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionMarkAsTask Then
                    Dim ruleActionTask As Outlook.MarkAsTaskRuleAction
                    ruleActionTask = rActions.MarkAsTask

                    If ruleActionTask.Enabled Then
                        ' The FlagTo text comes first and the interval suffix follows. For
                        ' example, FlagTo "Follow up" with olMarkToday gives "mark the message to
                        ' Follow up due today". An interval not listed below adds no suffix.
                        strActions = strActions & separator & "mark the message to " & ruleActionTask.FlagTo

                        If ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkComplete Then
                            strActions = strActions & " complete"
                        ElseIf ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkToday Then
                            strActions = strActions & " due today"
                        ElseIf ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkTomorrow Then
                            strActions = strActions & " due tomorrow"
                        ElseIf ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkThisWeek Then
                            strActions = strActions & " due this week"
                        ElseIf ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkNextWeek Then
                            strActions = strActions & " due next week"
                        ElseIf ruleActionTask.MarkInterval = Outlook.OlMarkInterval.olMarkNoDate Then
                            strActions = strActions & " no due date"
                        End If
                    End If

                    ruleActionTask = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionMarkRead Then
                    strActions = strActions & separator & "mark the message as read"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                    Dim ruleActionMove As Outlook.MoveOrCopyRuleAction
                    ruleActionMove = rActions.MoveToFolder

                    If ruleActionMove.Enabled Then
                        Dim destFolder As Outlook.MAPIFolder
                        destFolder = ruleActionMove.Folder

                        ' This block mirrors the copy branch, including the placeholder text and
                        ' the overwrite of the folder fields.
                        If destFolder Is Nothing Then
                            m_folderLongName = "Unknown Folder"
                            m_folderShortName = "Unknown Folder"
                            strActions = strActions & separator & "move the message to an unknown folder"
                        Else
                            ' A move that appears after a copy replaces the copy's folder values
                            ' here.
                            m_folderLongName = destFolder.FolderPath
                            m_folderShortName = destFolder.Name

                            If m_useFolderShortNames Then
                                strActions = strActions & separator & "move the message to folder " & (destFolder.Name)
                            Else
                                strActions = strActions & separator & "move the message to folder " & (destFolder.FolderPath)
                            End If
                        End If

                        destFolder = Nothing
                    End If

                    ruleActionMove = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionNewItemAlert Then
                    Dim ruleActionItemAlert As Outlook.NewItemAlertRuleAction
                    ruleActionItemAlert = rActions.NewItemAlert

                    If ruleActionItemAlert.Enabled Then
                        ' The alert text is placed between single quotes exactly as stored. Any
                        ' quotes inside the text are left as they are.
                        strActions = strActions & separator & "display '" & ruleActionItemAlert.Text & "'"
                    End If

                    ruleActionItemAlert = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyDelivery Then
                    Dim rAction1 As Outlook.RuleAction
                    ' The notify-delivery and notify-read blocks each declare their own rAction1.
                    ' This is allowed because every ElseIf block has its own scope.
                    rAction1 = rActions.NotifyDelivery

                    If rAction1.Enabled Then
                        strActions = strActions & separator & "notify that the message has been delivered"
                    End If

                    rAction1 = Nothing
                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyRead Then
                    Dim rAction1 As Outlook.RuleAction
                    rAction1 = rActions.NotifyRead

                    If rAction1.Enabled Then
                        strActions = strActions & separator & "notify that the message has been read"
                    End If

                    rAction1 = Nothing
                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionPlaySound Then
                    Dim ruleActionSound As Outlook.PlaySoundRuleAction
                    ruleActionSound = rActions.PlaySound

                    If ruleActionSound.Enabled Then
                        ' The sound file path is appended unchanged. An empty path leaves the
                        ' phrase ending in "at ".
                        strActions = strActions & separator & "play the sound at " & ruleActionSound.FilePath
                    End If

                    ruleActionSound = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionPrint Then
                    strActions = strActions & separator & "print the message"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionRedirect Then
                    Dim ruleActionRedirect As Outlook.SendRuleAction
                    ruleActionRedirect = rActions.Redirect

                    If ruleActionRedirect.Enabled Then
                        Dim strAddressList As String = ""

                        Dim recip As Outlook.Recipient
                        Dim recips As Outlook.Recipients = ruleActionRedirect.Recipients
                        ' Redirect builds its recipient list the same way as the CC and forward
                        ' branches, and it also feeds m_contactsList.
                        For j = 1 To recips.Count
                            If j > 1 Then
                                strAddressList = strAddressList & " and "
                            End If
                            recip = recips.Item(j)
                            strAddressList = strAddressList & recip.Name

                            email = GetRecipientSMTPAddress(recip)

                            ' add it to the contact list to make sure people can add it.
                            m_contactsList.Add(email)
                        Next

                        strActions = strActions & separator & "redirect the message to " & strAddressList
                    End If

                    ruleActionRedirect = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionRunScript Then
                    strActions = strActions & separator & "run a script"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionSensitivity Then
                    strActions = strActions & separator & "mark the message with the specified sensitivity"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionServerReply Then
                    strActions = strActions & separator & "have server reply using the specified message"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionStartApplication Then
                    strActions = strActions & separator & "start an application"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionStop Then
                    Dim ruleActionStop As Outlook.RuleAction
                    ' Only the description is produced here. This method does not change whether
                    ' later rules run.
                    ruleActionStop = rActions.Stop

                    If ruleActionStop.Enabled Then
                        strActions = strActions & separator & "stop processing more rules on this message"
                    End If

                    ruleActionStop = Nothing

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionTemplate Then
                    strActions = strActions & separator & "reply using the specified template"

                ElseIf rAction.ActionType = Outlook.OlRuleActionType.olRuleActionUnknown Then
                    ' olRuleActionUnknown is described as an unrecognized rule. An action type
                    ' that matches none of these branches adds no text at all.
                    strActions = strActions & separator & "unrecognized rule"
                End If
            End If
        Next

        ' This explicit Return is needed on the normal path. Without it, execution would fall
        ' through into ERROR_HANDLER and show the error box even when no error occurred.
        Return strActions

ERROR_HANDLER:
        ' Err.Description is shown in a message box titled with the class and method name. This
        ' happens in the middle of the call, so the user sees it before the caller receives any
        ' result.
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ActionsAsText")
        ' The caller gets an empty string rather than a partial description. An empty result
        ' therefore cannot tell a rule with no enabled actions apart from a failure.
        Return aMsg

    End Function

End Class
