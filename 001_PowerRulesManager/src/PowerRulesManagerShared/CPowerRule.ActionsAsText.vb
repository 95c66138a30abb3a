' Builds a readable English sentence from the actions of the Outlook rule held in m_olRule, for
' display alongside the rule. ActionsAsText walks the rule's action collection in order and skips
' disabled actions. For each enabled action it picks a branch by action type and appends a phrase,
' joining phrases with " and ". As side effects it adds the SMTP address of every CC, forward and
' redirect recipient to m_contactsList. It also records the target folder of copy and move actions
' in m_folderLongName and m_folderShortName, reading m_useFolderShortNames to choose which folder
' form appears in the text. Any runtime error is reported in a message box instead of being raised
' to the caller.
Option Compare Text

Imports PowerRulesManager.GlobalDefs
Imports PowerRulesManager.PowerRulesManagerGeneral
Imports PowerRulesManager.PowerRulesManagerGlobalDefs
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports System.Windows.Forms.TabControl
Imports Microsoft.Office.Interop.Outlook.ItemProperties
Imports Microsoft.Office.Interop
Imports RichTextBoxEx
Imports i00SpellCheck
Imports C1.Win.C1FlexGrid
Imports System.Text.StringBuilder
Imports System.Collections.Specialized
Imports PowerRulesManager.PowerRulesManagerShared
Namespace PowerRulesManagerShared

    Partial Public Class CPowerRule
        Implements Outlook.Rule

        ''' <summary>
        ''' Returns the phrase for all enabled actions, or an empty string when there are none. For
        ''' example, an enabled delete action followed by an enabled stop action gives "delete the
        ''' message and stop processing more rules on this message".
        ''' </summary>
        Public Function ActionsAsText() As String
            ' Any failure below jumps to SubError, so one unreadable action or recipient abandons
            ' the whole description rather than skipping that action.
            On Error GoTo SubError

            ' This assignment sets the value the function returns when it ends through the error
            ' path. In that case the caller gets an empty string, not the partial text built so
            ' far.
            ActionsAsText = ""
            Dim tempVar As String = ""

            ' Every branch reads its typed action object from this same RuleActions collection.
            Dim actions As Outlook.RuleActions = m_olRule.Actions
            ' The count is held as text and converted back with CInt for the loop bound; a rule
            ' with zero actions skips the loop and returns "".
            Dim actionsCount As String = actions.Count
            Dim andClause As String = ""

            Dim loopCtr As Integer
            ' The Outlook RuleActions collection is indexed from 1, so the loop runs from 1
            ' through Count inclusive.
            For loopCtr = 1 To CInt(actionsCount)
                ' This generic item is used only for its Enabled flag and ActionType. Details such
                ' as recipients or folders come from the matching named property of the
                ' collection.
                Dim action As Outlook.RuleAction = CType(actions, Outlook.RuleActions).Item(loopCtr)
                If action.Enabled Then

                    ' The joiner becomes " and " once any phrase has been written and stays that
                    ' way. The first phrase gets no prefix, and an action that appends nothing
                    ' does not cause a leading joiner.
                    If tempVar <> "" Then
                        andClause = " and "
                    End If

                    ' The chain compares the type against each value of OlRuleActionType. A type
                    ' that matches no branch adds nothing and leaves the joiner unchanged.
                    If action.ActionType = Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
                        ' The named property returns the rule's single category action. Its own
                        ' Enabled flag is checked again before any text is written.
                        Dim catsAct As Outlook.AssignToCategoryRuleAction = CType(actions, Outlook.RuleActions).AssignToCategory
                        If catsAct.Enabled Then
                            Dim curCats() As String = CType(catsAct, Outlook.AssignToCategoryRuleAction).Categories
                            ' FetchTextFromList turns the category array into one string for the
                            ' phrase; the False argument is passed through as given.
                            Dim catsTxt As String = FetchTextFromList(curCats, False)
                            tempVar = tempVar & andClause & "assign the message the categories: " & catsTxt
                        End If
                        catsAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionCcMessage Then
                        ' CC, forward, forward-as-attachment and redirect all use a SendRuleAction
                        ' and build their recipient list the same way.
                        Dim ccAct As Outlook.SendRuleAction = CType(actions, Outlook.RuleActions).CC
                        If ccAct.Enabled Then
                            Dim ccList As String = ""
                            ' Recipients is a 1-based collection, so the loop counter starts at 1
                            ' and runs through Count.
                            Dim curRecipients As Outlook.Recipients = ccAct.Recipients
                            Dim curRecipientsCount As Integer = curRecipients.Count
                            Dim recipCtr As Integer = 1
                            ' Display names are joined with " and ". Two recipients named A and B
                            ' give "CC the message to: A and B", and an empty recipient list
                            ' leaves nothing after the colon.
                            Do While recipCtr <= curRecipientsCount
                                If recipCtr > 1 Then
                                    ccList = ccList & " and "
                                End If
                                Dim curRecip As Outlook.Recipient = curRecipients.Item(recipCtr)
                                ccList = ccList & curRecip.Name
                                ' The display name goes into the text, while the address resolved
                                ' by GetRecipientSMTPAddress is collected separately in
                                ' m_contactsList for the rest of the class to use.
                                Dim tempCli As String = GetRecipientSMTPAddress(curRecip)
                                m_contactsList.Add(tempCli)

                                recipCtr = recipCtr + 1
                            Loop
                            ' The phrase is appended only after the whole recipient loop finishes,
                            ' so the joiner sits before the phrase and not between names.
                            tempVar = tempVar & andClause & "CC the message to: " & ccList
                        End If
                        ccAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionClearCategories Then
                        Dim catsAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).ClearCategories
                        If catsAct.Enabled Then
                            tempVar = tempVar & andClause & "clear all categories for the message"
                        End If
                        catsAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                        ' Copy and move share the folder name fields. If a rule has both,
                        ' whichever comes later in the action order sets the final values.
                        Dim moveOrCopyAct As Outlook.MoveOrCopyRuleAction = CType(actions, Outlook.RuleActions).CopyToFolder
                        If moveOrCopyAct.Enabled Then
                            Dim theFolder As Outlook.MAPIFolder
                            theFolder = moveOrCopyAct.Folder
                            ' A copy action without a resolvable folder still produces text. Both
                            ' name fields are set to the same "Unknown Folder" marker so later
                            ' readers of those fields see a value rather than the previous folder.
                            If theFolder Is Nothing Then
                                m_folderLongName = "Unknown Folder"
                                m_folderShortName = "Unknown Folder"
                                tempVar = tempVar & andClause & "copy the message to an unknown folder"
                            Else
                                ' Both name forms are stored whatever the display setting is.
                                ' FolderPath gives the full hierarchy and Name only the last part.
                                m_folderLongName = theFolder.FolderPath
                                m_folderShortName = theFolder.Name
                                ' With short names on, a folder shows as just its own name;
                                ' otherwise it shows its full path from the store root.
                                If m_useFolderShortNames Then
                                    tempVar = tempVar & andClause & "copy the message to folder " & theFolder.Name
                                Else
                                    tempVar = tempVar & andClause & "copy the message to folder " & theFolder.FolderPath
                                End If
                            End If
                            theFolder = Nothing
                        End If
                        moveOrCopyAct = Nothing

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionCustomAction Then
                        ' This type, and several below such as defer, flag, importance and print,
                        ' append a fixed phrase without reading the action's settings or checking
                        ' a typed Enabled flag, so the text says nothing about their parameters.
                        tempVar = tempVar & andClause & "run a custom action"

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionDefer Then
                        tempVar = tempVar & andClause & "defer the delivery for the specified number of minutes"

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionDelete Then
                        Dim deleteAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).Delete
                        If deleteAct.Enabled Then
                            tempVar = tempVar & andClause & "delete the message"
                        End If
                        deleteAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionDeletePermanently Then
                        Dim deleteAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).DeletePermanently
                        If deleteAct.Enabled Then
                            tempVar = tempVar & andClause & "delete the message permanently"
                        End If
                        deleteAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionDesktopAlert Then
                        Dim desktopAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).DesktopAlert
                        If desktopAct.Enabled Then
                            tempVar = tempVar & andClause & "display a desktop alert"
                        End If
                        desktopAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagClear Then
                        ' The flag branches append fixed wording only; the actual colour or day
                        ' count is not read.
                        tempVar = tempVar & andClause & "clear the message flag"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagColor Then
                        tempVar = tempVar & andClause & "flag the message with a color"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagForActionInDays Then

                        tempVar = tempVar & andClause & "flag the message for action in a specified number of days"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionForward Then
                        Dim forwardAct As Outlook.SendRuleAction = CType(actions, Outlook.RuleActions).Forward
                        If forwardAct.Enabled Then
                            Dim fwdList As String = ""
                            Dim curRecipients As Outlook.Recipients = forwardAct.Recipients
                            Dim curRecipientsCount As Integer = curRecipients.Count
                            Dim recipCtr As Integer = 1
                            Do While recipCtr <= curRecipientsCount
                                If recipCtr > 1 Then
                                    fwdList = fwdList & " and "
                                End If
                                Dim curRecip As Outlook.Recipient = curRecipients.Item(recipCtr)
                                fwdList = fwdList & curRecip.Name
                                Dim tempCli As String = GetRecipientSMTPAddress(curRecip)
                                m_contactsList.Add(tempCli)

                                recipCtr = recipCtr + 1
                            Loop
                            ' Forwarding uses the same recipient handling as CC, but the phrase
                            ' has no colon before the names.
                            tempVar = tempVar & andClause & "forward the message to " & fwdList
                        End If
                        forwardAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
                        Dim forwardAct As Outlook.SendRuleAction = CType(actions, Outlook.RuleActions).ForwardAsAttachment
                        If forwardAct.Enabled Then
                            Dim fwdList As String = ""
                            Dim curRecipients As Outlook.Recipients = forwardAct.Recipients
                            Dim curRecipientsCount As Integer = curRecipients.Count
                            Dim recipCtr As Integer = 1
                            Do While recipCtr <= curRecipientsCount
                                If recipCtr > 1 Then
                                    fwdList = fwdList & " and "
                                End If
                                Dim curRecip As Outlook.Recipient = curRecipients.Item(recipCtr)
                                fwdList = fwdList & curRecip.Name
                                Dim tempCli As String = GetRecipientSMTPAddress(curRecip)
                                m_contactsList.Add(tempCli)

                                recipCtr = recipCtr + 1
                            Loop
                            tempVar = tempVar & andClause & "forward the message as an attachment to " & fwdList
                        End If
                        forwardAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionImportance Then

                        tempVar = tempVar & andClause & "mark the message with the specified importance"

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionMarkAsTask Then
                        ' For a MarkAsTask action, the FlagTo text goes straight into the phrase,
                        ' and then a suffix is added for the interval.
                        Dim markAct As Outlook.MarkAsTaskRuleAction = CType(actions, Outlook.RuleActions).MarkAsTask
                        If markAct.Enabled Then
                            ' The flag text is appended with the joiner, and the interval suffixes
                            ' below are then added directly after it with no joiner.
                            tempVar = tempVar & andClause & "mark the message to " & markAct.FlagTo
                            ' Each known interval maps to one suffix. For example, FlagTo "Follow
                            ' up" with olMarkToday gives "mark the message to Follow up due
                            ' today". An interval value not listed here adds no suffix.
                            If markAct.MarkInterval = Outlook.OlMarkInterval.olMarkComplete Then
                                tempVar = tempVar + " complete"
                            ElseIf markAct.MarkInterval = Outlook.OlMarkInterval.olMarkToday Then
                                tempVar = tempVar + " due today"
                            ElseIf markAct.MarkInterval = Outlook.OlMarkInterval.olMarkTomorrow Then
                                tempVar = tempVar + " due tomorrow"
                            ElseIf markAct.MarkInterval = Outlook.OlMarkInterval.olMarkThisWeek Then
                                tempVar = tempVar + " due this week"
                            ElseIf markAct.MarkInterval = Outlook.OlMarkInterval.olMarkNextWeek Then
                                tempVar = tempVar + " due next week"
                            ElseIf markAct.MarkInterval = Outlook.OlMarkInterval.olMarkNoDate Then
                                tempVar = tempVar + " no due date"
                            End If
                        End If
                        markAct = Nothing

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionMarkRead Then
                        tempVar = tempVar & andClause & "mark the message as read"

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                        ' Move follows the same steps as copy above, differing only in its verb
                        ' and in reading MoveToFolder instead of CopyToFolder.
                        Dim moveOrCopyAct As Outlook.MoveOrCopyRuleAction = CType(actions, Outlook.RuleActions).MoveToFolder
                        If moveOrCopyAct.Enabled Then
                            Dim theFolder As Outlook.MAPIFolder
                            theFolder = moveOrCopyAct.Folder
                            ' As with copy, a missing folder writes the unknown marker into both
                            ' name fields and uses wording that names no folder.
                            If theFolder Is Nothing Then
                                m_folderLongName = "Unknown Folder"
                                m_folderShortName = "Unknown Folder"
                                tempVar = tempVar & andClause & "move the message to an unknown folder"
                            Else
                                m_folderLongName = theFolder.FolderPath
                                m_folderShortName = theFolder.Name
                                If m_useFolderShortNames Then
                                    tempVar = tempVar & andClause & "move the message to folder " & theFolder.Name
                                Else
                                    tempVar = tempVar & andClause & "move the message to folder " & theFolder.FolderPath
                                End If
                            End If
                            theFolder = Nothing
                        End If
                        moveOrCopyAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionNewItemAlert Then
                        ' The alert's Text is quoted inside single quotes exactly as stored, so a
                        ' quote inside the text is not escaped.
                        Dim newItemAct As Outlook.NewItemAlertRuleAction = CType(actions, Outlook.RuleActions).NewItemAlert
                        If newItemAct.Enabled Then
                            tempVar = tempVar & andClause & "display '" & newItemAct.Text & "'"
                        End If
                        newItemAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyDelivery Then
                        Dim notifyDeliveryAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).NotifyDelivery
                        If notifyDeliveryAct.Enabled Then
                            tempVar = tempVar & andClause & "notify that the message has been delivered"
                        End If
                        notifyDeliveryAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyRead Then
                        Dim notifyReadAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).NotifyRead
                        If notifyReadAct.Enabled Then
                            tempVar = tempVar & andClause & "notify that the message has been read"
                        End If
                        notifyReadAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionPlaySound Then
                        ' The sound file path is shown as stored on the action, with no check that
                        ' the file exists.
                        Dim playSoundAct As Outlook.PlaySoundRuleAction = CType(actions, Outlook.RuleActions).PlaySound
                        If playSoundAct.Enabled Then
                            tempVar = tempVar & andClause & "play the sound at " & playSoundAct.FilePath
                        End If
                        playSoundAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionPrint Then
                        tempVar = tempVar & andClause & "print the message"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionRedirect Then
                        ' Redirect builds its recipient list and collects addresses exactly like
                        ' CC and forward.
                        Dim redirectAct As Outlook.SendRuleAction = CType(actions, Outlook.RuleActions).Redirect
                        If redirectAct.Enabled Then
                            Dim redirList As String = ""
                            Dim curRecipients As Outlook.Recipients = redirectAct.Recipients
                            Dim curRecipientsCount As Integer = curRecipients.Count
                            Dim recipCtr As Integer = 1
                            Do While recipCtr <= curRecipientsCount
                                If recipCtr > 1 Then
                                    redirList = redirList & " and "
                                End If
                                Dim curRecip As Outlook.Recipient = curRecipients.Item(recipCtr)
                                redirList = redirList & curRecip.Name
                                Dim tempCli As String = GetRecipientSMTPAddress(curRecip)
                                m_contactsList.Add(tempCli)

                                recipCtr = recipCtr + 1
                            Loop
                            tempVar = tempVar & andClause & "redirect the message to " & redirList
                        End If
                        redirectAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionRunScript Then
                        tempVar = tempVar & andClause & "run a script"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionSensitivity Then

                        tempVar = tempVar & andClause & "mark the message with the specified sensitivity"

                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionServerReply Then
                        tempVar = tempVar & andClause & "have server reply using the specified message"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionStartApplication Then
                        tempVar = tempVar & andClause & "start an application"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionStop Then
                        ' Stop is read from its own typed property like the other simple actions,
                        ' and its phrase appears wherever it falls in the action order, not
                        ' necessarily at the end.
                        Dim stopAct As Outlook.RuleAction = CType(actions, Outlook.RuleActions).Stop
                        If stopAct.Enabled Then
                            tempVar = tempVar & andClause & "stop processing more rules on this message"
                        End If
                        stopAct = Nothing
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionTemplate Then
                        tempVar = tempVar & andClause & "reply using the specified template"
                    ElseIf action.ActionType = Outlook.OlRuleActionType.olRuleActionUnknown Then
                        ' The unknown type still adds text, so such a rule is not shown as having
                        ' no actions.
                        tempVar = tempVar & andClause & "unrecognized rule"
                    End If
                End If
            Next

            ' On success this returns the built text directly and does not fall through into the
            ' error handler below.
            Return tempVar
' This is reached only through the On Error jump.
SubError:
            Dim errString As String = "Error occurred.  Reason: " & Err.Description
            ' The error is shown to the user with the method's full name as the caption. Execution
            ' then reaches End Function, which returns the empty string set at the top.
            CYSUtil.YSUtil_MsgBox(errString, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ActionsAsText")

        End Function


    End Class

End Namespace
