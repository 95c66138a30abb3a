' Serializes the enabled actions of the rule in m_olRule into an XML fragment returned as a
' string. ActionsAsXML walks the rule's actions collection and picks a branch by action type for
' each enabled action. Types that carry settings re-read the matching typed action object from the
' same collection and write those settings as child elements. Recipient details come from
' GetRecipientInformation, and text values pass through XMLEncode. Errors are reported through
' YSUtil_MsgBox instead of being raised to the caller.
Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil
Imports ElnetoShared.Utility

Partial Public Class CPowerRule
    Implements Outlook.Rule


    ''' <summary>
    ''' Builds the result by appending to the function's own return variable. It opens with
    ''' &lt;Actions&gt;, adds one line per element, each preceded by vbCrLf, and ends with
    ''' &lt;/Actions&gt; plus a trailing vbCrLf. A rule with no enabled actions yields
    ''' "&lt;Actions&gt;" &amp; vbCrLf &amp; "&lt;/Actions&gt;" &amp; vbCrLf. Child elements carry a
    ''' counter suffix in their tag names, so each child of an action has its own tag name.
    ''' </summary>
    Public Function ActionsAsXML() As String
        ' Any runtime error jumps to Whoa, which shows a message box and leaves the function. The
        ' caller then receives the text built up to the failure, without the closing </Actions>
        ' tag, and no exception.
        On Error GoTo Whoa
        ActionsAsXML = ""
        Dim Action As Outlook.RuleAction 'Each action
        Dim Actions As Outlook.RuleActions 'The actions collection
        Dim cActionType As String
        Dim ix As Integer
        Dim ix2 As Integer

        ActionsAsXML = "<Actions>"
        Dim sAction As String
        sAction = ""
        ' Actions is read once from m_olRule. The typed properties used below (AssignToCategory,
        ' cc, Forward and so on) are read from this same collection, so the generic Action of the
        ' loop only selects the branch.
        Actions = m_olRule.Actions

        Dim cActions As String
        ' The count is held in a String and converted back to a number as the loop bound. A
        ' collection with zero items skips the loop and leaves only the opening and closing tags.
        cActions = Actions.Count
        cActionType = ""
        ' Outlook collections are indexed from 1, so the loop runs from 1 to Count inclusive.
        For ix = 1 To cActions
            Dim sEmailAddress As String
            Dim sName As String
            Dim sRecipType As String
            Dim sAddrEntryId As String
            ' These four values are reset once per action, not once per recipient. Inside a
            ' recipient loop, each call to GetRecipientInformation is handed whatever the previous
            ' recipient left in them.
            sEmailAddress = ""
            sName = ""
            sRecipType = ""
            sAddrEntryId = ""
            Action = Actions.Item(ix)
            'Only active actions are saved
            If Action.Enabled = True Then
                ' Exactly one branch runs per action, chosen by ActionType. Types with no branch
                ' here, and olRuleUnknown, add nothing to the output.
                If Action.ActionType = Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
                    'Assign to Category 
                    Dim CategoryAction As Outlook.AssignToCategoryRuleAction
                    ' The typed AssignToCategoryRuleAction comes from the collection's property,
                    ' not from Action, and its own Enabled flag is tested again before anything is
                    ' written. If it is False, the branch writes nothing at all, not even an empty
                    ' element.
                    CategoryAction = Actions.AssignToCategory
                    If CategoryAction.Enabled = True Then
                        Dim Categories() As String
                        Categories = CategoryAction.Categories
                        sAction = "  <ActionAssignToCategory Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' Categories is a zero-based array, so child tags are numbered from 0. For
                        ' example, categories Red and Blue give ActionAssignToCategoryData0 and
                        ' ActionAssignToCategoryData1. An empty array writes the opening and
                        ' closing tags with no children.
                        For ix2 = 0 To Categories.Length - 1
                            ' The category text goes through XMLEncode and is then wrapped in
                            ' CDATA. The stored text is therefore the encoded form, and a reader
                            ' has to undo the encoding after taking the CDATA content.
                            sAction = "    <ActionAssignToCategoryData" & ix2 & "><![CDATA[" & XMLEncode(Categories(ix2)) & "]]></ActionAssignToCategoryData" & ix2 & ">"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Next ix2
                        sAction = "  </ActionAssignToCategory>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    CategoryAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionCcMessage Then
                    Dim cc As Outlook.SendRuleAction

                    ' The CC branch, like Forward, ForwardAsAttachment and Redirect below, reads a
                    ' SendRuleAction and writes one child element per recipient.
                    cc = Actions.cc
                    If cc.Enabled = True Then
                        sAction = "  <ActionCCMessage Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction


                        Dim oRecipients As Outlook.Recipients
                        Dim oRecipient As Outlook.Recipient


                        oRecipients = cc.Recipients

                        ' Recipients is 1-based, so these children are numbered from 1. Two CC
                        ' recipients produce ActionCCMessageData1 and ActionCCMessageData2.
                        For ix2 = 1 To oRecipients.Count
                            oRecipient = oRecipients.Item(ix2)

                            ' After this call, the four string variables are written into the
                            ' element, so whatever GetRecipientInformation leaves in them is what
                            ' gets saved.
                            GetRecipientInformation(oRecipient, sEmailAddress, sName, sRecipType, sAddrEntryId)

                            ' Address, recipient type and name go through XMLEncode, while the
                            ' address entry ID goes into its attribute as it stands. The display
                            ' name becomes the element's text, not an attribute.
                            sAction = "    <ActionCCMessageData" & ix2 & " smtpAddress=""" & XMLEncode(sEmailAddress) & """ recipType=""" & XMLEncode(sRecipType) & """ addrEntryId=""" & sAddrEntryId & """>" & XMLEncode(sName) & "</ActionCCMessageData" & ix2 & ">"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Next ix2

                        sAction = "  </ActionCCMessage>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction

                    End If
                    ' Setting the local to Nothing drops this method's reference to the COM object
                    ' once the branch is done. The same pattern follows every typed action below.
                    cc = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionClearCategories Then
                    Dim ClearCategoriesAction As Outlook.RuleAction
                    ' ClearCategories, Delete, DeletePermanently, DesktopAlert, NotifyDelivery,
                    ' NotifyRead and Stop have no settings to save. Unlike the marker-only types,
                    ' they still re-check the typed action's Enabled flag before writing an empty
                    ' element.
                    ClearCategoriesAction = Actions.ClearCategories
                    If ClearCategoriesAction.Enabled = True Then
                        sAction = "  <ActionClearCategories Enabled=""True""></ActionClearCategories>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    ClearCategoriesAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                    Dim CopyToFolderAction As Outlook.MoveOrCopyRuleAction
                    Dim oCopyToFolder As Outlook.MAPIFolder
                    CopyToFolderAction = Actions.CopyToFolder
                    If CopyToFolderAction.Enabled = True Then
                        sAction = "  <ActionCopyToFolder Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        oCopyToFolder = CopyToFolderAction.Folder
                        ' A copy action whose Folder is Nothing still gets a data element, holding
                        ' the literal text Unknown instead of a folder path.
                        If oCopyToFolder Is Nothing Then
                            sAction = "    <ActionCopyToFolderData>Unknown</ActionCopyToFolderData>"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Else
                            ' Only FolderPath is stored, not any folder ID, so the target folder
                            ' is identified by its path alone.
                            sAction = "    <ActionCopyToFolderData><![CDATA[" & XMLEncode(oCopyToFolder.FolderPath) & "]]></ActionCopyToFolderData>"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        End If
                        sAction = "  </ActionCopyToFolder>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        oCopyToFolder = Nothing
                    End If
                    CopyToFolderAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionCustomAction Then
                    ' This branch and the other marker-only types (Defer, FlagClear, FlagColor,
                    ' FlagForActionInDays, Importance, MarkRead, Print, RunScript, Sensitivity,
                    ' ServerReply, StartApplication, Template) read no typed object and save no
                    ' settings. The element records only that the action was present and enabled,
                    ' which the outer check already ensured.
                    sAction = "  <ActionCustomAction Enabled=""True""></ActionCustomAction>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionDefer Then
                    sAction = "  <ActionDefer Enabled=""True""></ActionDefer>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionDelete Then
                    Dim Delete As Outlook.RuleAction
                    Delete = Actions.Delete
                    If Delete.Enabled = True Then
                        sAction = "  <ActionDelete Enabled=""True""></ActionDelete>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    Delete = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionDeletePermanently Then
                    Dim DeletePermanently As Outlook.RuleAction
                    DeletePermanently = Actions.DeletePermanently
                    If DeletePermanently.Enabled = True Then
                        sAction = "  <ActionDeletePermanently Enabled=""True""></ActionDeletePermanently>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    DeletePermanently = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionDesktopAlert Then 'Display A Desktop Alert

                    Dim DesktopAlert As Outlook.RuleAction
                    DesktopAlert = Actions.DesktopAlert
                    If DesktopAlert.Enabled Then
                        sAction = "  <ActionDesktopAlert Enabled=""True""></ActionDesktopAlert>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    DesktopAlert = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagClear Then
                    sAction = "  <ActionFlagClear Enabled=""True""></ActionFlagClear>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagColor Then
                    sAction = "  <ActionFlagColor Enabled=""True""></ActionFlagColor>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionFlagForActionInDays Then
                    sAction = "  <ActionFlagForActionInDays Enabled=""True""></ActionFlagForActionInDays>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionForward Then
                    Dim Forward As Outlook.SendRuleAction
                    Forward = Actions.Forward
                    If Forward.Enabled = True Then
                        sAction = "  <ActionForward Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Dim oRecipients As Outlook.Recipients
                        Dim oRecipient As Outlook.Recipient

                        oRecipients = Forward.Recipients
                        ' Forward uses the same per-recipient layout as CC, with tags
                        ' ActionForwardData1, ActionForwardData2 and so on.
                        For ix2 = 1 To oRecipients.Count
                            oRecipient = oRecipients.Item(ix2)

                            GetRecipientInformation(oRecipient, sEmailAddress, sName, sRecipType, sAddrEntryId)

                            sAction = "    <ActionForwardData" & ix2 & " smtpAddress=""" & XMLEncode(sEmailAddress) & """ recipType=""" & XMLEncode(sRecipType) & """ addrEntryId=""" & sAddrEntryId & """>" & XMLEncode(sName) & "</ActionForwardData" & ix2 & ">"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Next ix2
                        sAction = "  </ActionForward>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    Forward = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
                    Dim ForwardAsAttachment As Outlook.SendRuleAction
                    ForwardAsAttachment = Actions.ForwardAsAttachment
                    ' ForwardAsAttachment gets its own element names, which tell it apart from a
                    ' plain forward, but its recipient data is laid out the same way.
                    If ForwardAsAttachment.Enabled Then
                        sAction = "  <ActionForwardAsAttachment Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Dim oRecipients As Outlook.Recipients
                        Dim oRecipient As Outlook.Recipient

                        oRecipients = ForwardAsAttachment.Recipients
                        For ix2 = 1 To oRecipients.Count
                            oRecipient = oRecipients.Item(ix2)

                            GetRecipientInformation(oRecipient, sEmailAddress, sName, sRecipType, sAddrEntryId)

                            sAction = "    <ActionForwardAsAttachmentData" & ix2 & " smtpAddress=""" & XMLEncode(sEmailAddress) & """ recipType=""" & XMLEncode(sRecipType) & """ addrEntryId=""" & sAddrEntryId & """>" & XMLEncode(sName) & "</ActionForwardAsAttachmentData" & ix2 & ">"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Next ix2
                        sAction = "  </ActionForwardAsAttachment>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    ForwardAsAttachment = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionImportance Then
                    sAction = "  <ActionImportance Enabled=""True""></ActionImportance>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionMarkAsTask Then
                    Dim MarkAsTask As Outlook.MarkAsTaskRuleAction
                    MarkAsTask = Actions.MarkAsTask
                    If MarkAsTask.Enabled = True Then
                        sAction = "  <ActionMarkAsTask Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' MarkInterval is an enumeration, so ToString stores the member name
                        ' rather than its number; a value such as olMarkToday is saved as that
                        ' text.
                        sAction = "    <ActionMarkAsTaskMarkIntervalData><![CDATA[" & XMLEncode(MarkAsTask.MarkInterval.ToString) & "]]></ActionMarkAsTaskMarkIntervalData>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' FlagTo is encoded and wrapped in CDATA in the same way as the interval
                        ' above it.
                        sAction = "    <ActionMarkAsTaskFlagToData><![CDATA[" & XMLEncode(MarkAsTask.FlagTo) & "]]></ActionMarkAsTaskFlagToData>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        'Reminders are not supported
                        sAction = "  </ActionMarkAsTask>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    MarkAsTask = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionMarkRead Then
                    sAction = "  <ActionMarkRead Enabled=""True""></ActionMarkRead>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                    Dim MoveToFolderAction As Outlook.MoveOrCopyRuleAction
                    Dim oMoveToFolder As Outlook.MAPIFolder
                    MoveToFolderAction = Actions.MoveToFolder
                    If MoveToFolderAction.Enabled = True Then
                        sAction = "  <ActionMoveToFolder Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' Move to folder is written exactly like copy to folder, including the
                        ' Unknown text when Folder is Nothing.
                        oMoveToFolder = MoveToFolderAction.Folder
                        If oMoveToFolder Is Nothing Then
                            sAction = "    <ActionMoveToFolderData>Unknown</ActionMoveToFolderData>"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Else
                            sAction = "    <ActionMoveToFolderData><![CDATA[" & XMLEncode(oMoveToFolder.FolderPath) & "]]></ActionMoveToFolderData>"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        End If
                        sAction = "  </ActionMoveToFolder>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        oMoveToFolder = Nothing
                    End If
                    MoveToFolderAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionNewItemAlert Then
                    Dim NewItemAlertAction As Outlook.NewItemAlertRuleAction
                    NewItemAlertAction = Actions.NewItemAlert
                    If NewItemAlertAction.Enabled = True Then
                        sAction = "  <ActionNewItemAlert Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' Only the alert text is saved, encoded and CDATA-wrapped like the
                        ' category names.
                        sAction = "    <ActionNewItemAlertData><![CDATA[" & XMLEncode(NewItemAlertAction.Text) & "]]></ActionNewItemAlertData>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        sAction = "  </ActionNewItemAlert>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    NewItemAlertAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyDelivery Then
                    Dim NotifyDelivery As Outlook.RuleAction
                    NotifyDelivery = Actions.NotifyDelivery
                    If NotifyDelivery.Enabled = True Then
                        sAction = "  <ActionNotifyDelivery Enabled=""True""></ActionNotifyDelivery>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    NotifyDelivery = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionNotifyRead Then
                    Dim NotifyRead As Outlook.RuleAction
                    NotifyRead = Actions.NotifyRead
                    If NotifyRead.Enabled = True Then
                        sAction = "  <ActionNotifyRead Enabled=""True""></ActionNotifyRead>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    NotifyRead = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionPlaySound Then
                    Dim PlaySoundAction As Outlook.PlaySoundRuleAction
                    PlaySoundAction = Actions.PlaySound
                    If PlaySoundAction.Enabled = True Then
                        sAction = "  <ActionPlaySound Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        ' Unlike the other free-text values, the sound file path is XMLEncode'd
                        ' but not placed in a CDATA section.
                        sAction = "    <ActionPlaySoundFileNameData>" & XMLEncode(PlaySoundAction.FilePath) & "</ActionPlaySoundFileNameData>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        sAction = "  </ActionPlaySound>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    PlaySoundAction = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionPrint Then
                    sAction = "  <ActionPrint Enabled=""True""></ActionPrint>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionRedirect Then
                    Dim Redirect As Outlook.SendRuleAction
                    Redirect = Actions.Redirect
                    If Redirect.Enabled = True Then
                        sAction = "  <ActionRedirect Enabled=""True"">"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Dim oRecipients As Outlook.Recipients
                        Dim oRecipient As Outlook.Recipient

                        oRecipients = Redirect.Recipients
                        For ix2 = 1 To oRecipients.Count
                            oRecipient = oRecipients.Item(ix2)

                            GetRecipientInformation(oRecipient, sEmailAddress, sName, sRecipType, sAddrEntryId)

                            ' Redirect follows the CC and Forward layout, numbering its
                            ' ActionRedirectData tags from 1.
                            sAction = "    <ActionRedirectData" & ix2 & " smtpAddress=""" & XMLEncode(sEmailAddress) & """ recipType=""" & XMLEncode(sRecipType) & """ addrEntryId=""" & sAddrEntryId & """>" & XMLEncode(sName) & "</ActionRedirectData" & ix2 & ">"
                            ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                        Next ix2
                        sAction = "  </ActionRedirect>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    Redirect = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionRunScript Then
                    sAction = "  <ActionRunScript Enabled=""True""></ActionRunScript>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionSensitivity Then
                    sAction = "  <ActionSensitivity Enabled=""True""></ActionSensitivity>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionServerReply Then
                    sAction = "  <ActionServerReply Enabled=""True""></ActionServerReply>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionStartApplication Then
                    sAction = "  <ActionStartApplication Enabled=""True""></ActionStartApplication>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionStop Then
                    Dim CStop As Outlook.RuleAction
                    CStop = Actions.Stop
                    If CStop.Enabled = True Then
                        sAction = "  <ActionStop Enabled=""True""></ActionStop>"
                        ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                    End If
                    CStop = Nothing
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleActionTemplate Then
                    sAction = "  <ActionTemplate Enabled=""True""></ActionTemplate>"
                    ActionsAsXML = ActionsAsXML & vbCrLf & sAction
                ElseIf Action.ActionType = Outlook.OlRuleActionType.olRuleUnknown Then
                    'Do nothing
                End If
            End If 'if enabled
        Next 'Action - Actions.Item(ix)

        ' The closing tag is added only when the loop finishes without error, because the handler
        ' below exits without appending it.
        ActionsAsXML = ActionsAsXML & vbCrLf & "</Actions>" & vbCrLf
        Exit Function
Whoa:
        ' The message box is the only report of the failure; the error is not re-raised. The
        ' caption names the class and method where the error happened.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ActionsAsXML")
    End Function

End Class
