' Turns the actions of the wrapped Outlook rule into readable English inside a rich-text box, one
' statement per line. Values a user can edit (categories, recipients, folders, flag text, alert
' text, sound file) go in as custom links whose hyperlink reads "Action::<kind>::<action type
' name>::<value>", or ends in "::New" for an unfilled placeholder. ActionsAsRTF walks
' m_olRule.Actions in collection order and skips any action that does not fit the rule's send or
' receive type. It records each action type it writes in m_allowableActions, which it rebuilds on
' every call. In normal mode it writes only enabled actions, as "then ... and ..."; in template
' mode it writes, one per line, the actions that have a typed RuleActions property, using
' placeholders in place of stored values. Option Compare Text makes the file's "=" string tests
' case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop.Outlook
Imports PowerRulesManager.PowerRulesManagerGlobals
Imports ElnetoShared

Namespace PowerRulesManagerShared
    Partial Public Class CPowerRule
        Implements Microsoft.Office.Interop.Outlook.Rule

        ''' <summary>
        ''' Returns True after the whole action list is written, and False if any error reaches
        ''' Err_Handler. Plain text is inserted through SelectedText, so it lands wherever the box's
        ''' selection is at that moment; before each link, the selection is first moved to the end
        ''' of the text. allActionsWanted switches from normal mode (enabled actions only, with
        ''' stored values) to template mode (all actions, placeholders, no "then"/"and" wording).
        ''' </summary>
        Public Function ActionsAsRTF(ByVal rtfExRuleAsText As RichTextBoxEx.RichTextBoxEx,
                                      Optional ByVal allActionsWanted As Boolean = False) _
                                      As Boolean
            ' Any runtime error goes to Err_Handler, including a Nothing m_olRule or a failing
            ' Outlook property read. The text already inserted and the entries already added to
            ' m_allowableActions are left in place.
            On Error GoTo Err_Handler

            'This function takes a Power Rule and turns it into text.

            Const PROCNAME As String = "ActionsAsRTF"

            ' Each statement ends with a line break. In normal mode the next statement then starts
            ' with "and ", and one last break follows the final statement.
            Const RTF_END_OF_ITEM As String = vbCrLf        'appended after each statement

            ' This value stays the result on the error path, because only the Return before
            ' Err_Handler sets True.
            ActionsAsRTF = False
            Dim strThisItem As String = ""

            ' True while the text ends with a finished statement that the next written statement
            ' must be separated from. It controls both the separator and the closing line break.
            Dim blnStillWorkingOnSomething As Boolean
            Dim lngCount As Integer
            ' Index into the recipients of the current CC, forward or redirect action. Like the
            ' outer index, it counts from 1.
            Dim lngThisCount As Integer
            Dim lngTemp As Integer
            ' TextLength just before the current action's separator was inserted, or -1 when no
            ' separator was inserted for this action. It lets an unused separator be cut out again
            ' after the Select.
            Dim lngSeparatorStart As Integer
            Dim olRecipients As Recipients
            Dim olRecipient As Recipient
            Dim strData As String
            Dim strDataAsPath As String
            Dim rulActions As RuleActions
            Dim arrItems() As String            'Stores the items for a category list returned from the Rule.
            Dim strCategoryList As String       'Stores the categories as text.
            Dim olFromFolder As MAPIFolder      'Stores the given folder.
            Dim olRuleAction As RuleAction
            Dim olRuleActionAssignToCategory As AssignToCategoryRuleAction
            Dim olRuleActionCC As SendRuleAction
            Dim olRuleActionClearCategories As RuleAction
            Dim olRuleActionCopyToFolder As MoveOrCopyRuleAction
            Dim olRuleActionDelete As RuleAction
            Dim olRuleActionDeletePermanently As RuleAction
            Dim olRuleActionDesktopAlert As RuleAction
            Dim olRuleActionForward As SendRuleAction
            Dim olRuleActionForwardAsAttachment As SendRuleAction
            Dim olRuleActionMarkAsTask As MarkAsTaskRuleAction
            Dim olRuleActionNewItemAlert As NewItemAlertRuleAction
            Dim olRuleActionNotifyDelivery As RuleAction
            Dim olRuleActionNotifyRead As RuleAction
            Dim olRuleActionPlaySound As PlaySoundRuleAction
            Dim olRuleActionRedirect As SendRuleAction
            Dim olRuleActionStop As RuleAction

            ' Set from the typed action's ActionType. Its enum member name becomes the third
            ' hyperlink segment; for example olRuleActionForward gives
            ' "Action::Recipient::olRuleActionForward::...".
            Dim olType As OlRuleActionType
            Dim strName As String
            Dim strEntryID As String

            ' Describes one link: Text is what the box shows, Hyperlink is the encoded action
            ' value, and Position is the character offset where the link begins. Every branch sets
            ' Position to the current end of the text.
            Dim oNewLink As RichTextBoxEx.CustomLinkInfo
            Dim strPathName As String
            Dim strFile As String

            'First add the actions.
            rulActions = m_olRule.Actions
            ' The count is read once and the loop runs 1 to Count, since Outlook collections are
            ' 1-based. With zero actions the loop body never runs, the flag stays False, and no
            ' closing line break is written.
            lngCount = rulActions.Count
            blnStillWorkingOnSomething = False

            'Reset the list allowable of actions.
            m_allowableActions = Nothing
            ' A new collection on each call, so it lists only the action types written by this
            ' call, in the order they were written. Each case adds its type only in the branch
            ' that also writes text.
            m_allowableActions = New System.Collections.ObjectModel.Collection(Of Microsoft.Office.Interop.Outlook.OlRuleActionType)

            ' The lead word "then " appears only in normal mode, and only when EnabledActionsList
            ' has at least one entry. Template mode has no lead word.
            If allActionsWanted = False Then
                If Me.EnabledActionsList.Count > 0 Then
                    rtfExRuleAsText.SelectedText = "then "
                End If
            End If

            With rulActions
                ' Actions are written in collection order, so the text follows the rule's own
                ' action order.
                For lngTemp = 1 To lngCount
                    olRuleAction = .Item(lngTemp)
                    ' In normal mode a disabled action is skipped entirely and gets no separator.
                    ' In template mode every action in the collection is considered, enabled or
                    ' not.
                    If olRuleAction.Enabled Or allActionsWanted Then
                        lngSeparatorStart = -1
                        ' A separator is inserted only when a statement is already in the text, so
                        ' the first statement never starts with "and ".
                        If blnStillWorkingOnSomething Then
                            ' The start is taken before the separator is inserted, so selecting
                            ' from here to the end later covers exactly the separator.
                            lngSeparatorStart = rtfExRuleAsText.TextLength
                            'Add some \r\n in preparation for the next statement.
                            If allActionsWanted = False Then
                                'No need to say and on first statement
                                rtfExRuleAsText.SelectedText = RTF_END_OF_ITEM & "and "
                            Else
                                ' In template mode, entries are separated by a line break alone.
                                rtfExRuleAsText.SelectedText = RTF_END_OF_ITEM
                            End If
                        End If

                        'Reset flag.
                        blnStillWorkingOnSomething = False

                        ' Each case that needs type-specific data (categories, recipients, folder,
                        ' text, file) reads the typed action from the matching RuleActions
                        ' property, such as .Forward, rather than from olRuleAction. Cases with no
                        ' such typed read are written only in normal mode.
                        Select Case olRuleAction.ActionType
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionAssignToCategory
                                olRuleActionAssignToCategory = .AssignToCategory
                                olType = olRuleActionAssignToCategory.ActionType
                                ' Template mode bypasses the Enabled test here, as it does in
                                ' every typed case.
                                If olRuleActionAssignToCategory.Enabled Or allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionAssignToCategory)
                                    rtfExRuleAsText.SelectedText = "assign the message the categories: "
                                    ' Categories comes back as a string array, or as Nothing when
                                    ' the action holds none.
                                    arrItems = olRuleActionAssignToCategory.Categories

                                    ' Both a Nothing array and a zero-length array count as blank,
                                    ' and both lead to the placeholder.
                                    Dim blnBlank As Boolean = False
                                    If arrItems IsNot Nothing Then
                                        If arrItems.Length = 0 Then
                                            blnBlank = True
                                        End If
                                    Else
                                        blnBlank = True
                                    End If

                                    ' Template mode always uses the placeholder, even when
                                    ' categories exist. In that case the hyperlink is
                                    ' "Action::Categories::olRuleActionAssignToCategory::New" with
                                    ' the display text "category".
                                    If blnBlank Or allActionsWanted Then
                                        'Add to list.
                                        oNewLink = New RichTextBoxEx.CustomLinkInfo
                                        oNewLink.Text = "category"
                                        oNewLink.Hyperlink = "Action::Categories::" & olType.ToString() &
                                                                "::New"
                                        ' Position is the end of the text, so the Select below has
                                        ' length TextLength - Position, which is zero. That
                                        ' collapses the selection to the end, so the link follows
                                        ' the lead-in phrase just written.
                                        oNewLink.Position = rtfExRuleAsText.TextLength
                                        rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                        rtfExRuleAsText.AddCustomLink(oNewLink)
                                    Else
                                        'Fetch the items from the list.
                                        strCategoryList = FetchTextFromList(arrItems, True)

                                        'Add to list.
                                        oNewLink = New RichTextBoxEx.CustomLinkInfo
                                        oNewLink.Text = strCategoryList
                                        oNewLink.Hyperlink = "Action::Categories::" & olType.ToString() &
                                                                "::" & strCategoryList
                                        oNewLink.Position = rtfExRuleAsText.TextLength
                                        rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                        rtfExRuleAsText.AddCustomLink(oNewLink)
                                    End If
                                    ' Set only inside the Enabled-or-template branch. An
                                    ' assign-category action that fails that test writes nothing,
                                    ' and its separator is removed below.
                                    blnStillWorkingOnSomething = True
                                End If

                                ' Each typed case clears its typed reference once it is done,
                                ' whether or not it wrote anything.
                                olRuleActionAssignToCategory = Nothing

                            ' CC is written only for send rules. An enabled CC action in a receive
                            ' rule writes nothing, and its separator is removed after the Select.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCcMessage
                                olRuleActionCC = .CC
                                olType = olRuleActionCC.ActionType
                                If olRuleActionCC.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleSend Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCcMessage)
                                        ' These accumulators are shared by every recipient case,
                                        ' so each one clears them before appending.
                                        strName = ""
                                        strEntryID = ""
                                        strData = ""
                                        rtfExRuleAsText.SelectedText = "CC the message to "
                                        olRecipients = olRuleActionCC.Recipients
                                        ' A Nothing or empty Recipients collection produces the
                                        ' "recipient" placeholder, with a hyperlink ending in
                                        ' "::New".
                                        If olRecipients IsNot Nothing AndAlso olRecipients.Count > 0 Then
                                            For lngThisCount = 1 To olRecipients.Count
                                                ' Display names are joined with " and ". Keys are
                                                ' joined with "::", the same marker that separates
                                                ' the hyperlink fields, so everything after the type
                                                ' name is the list of recipient keys.
                                                If lngThisCount > 1 Then
                                                    strName &= " and "
                                                    strEntryID &= "::"
                                                End If
                                                olRecipient = olRecipients.Item(lngThisCount)
                                                strName &= olRecipient.Name

                                                ' A recipient with no EntryID contributes its
                                                ' display name as its key. For example, "Ann" with
                                                ' no EntryID and "Bob" with EntryID E give Text "Ann
                                                ' and Bob" and Hyperlink
                                                ' "Action::Recipient::olRuleActionCcMessage::Ann::E".
                                                If olRecipient.EntryID = "" Then
                                                    strEntryID &= olRecipient.Name
                                                Else
                                                    strEntryID &= olRecipient.EntryID
                                                End If
                                            Next

                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = strName
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::" & strEntryID
                                            ' The link starts at the end of "CC the message to ",
                                            ' just inserted, and the zero-length Select places it
                                            ' there.
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "recipient"
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If
                                        blnStillWorkingOnSomething = True
                                    End If

                                End If

                                olRuleActionCC = Nothing

                            ' Clear-categories has no editable value, so it writes a fixed phrase
                            ' with no link. It is allowed for both send and receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionClearCategories
                                olRuleActionClearCategories = .ClearCategories
                                If olRuleActionClearCategories.Enabled Or allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionClearCategories)
                                    rtfExRuleAsText.SelectedText = "clear all categories for the message"
                                    blnStillWorkingOnSomething = True
                                End If

                                olRuleActionClearCategories = Nothing

                            ' Copy-to-folder has no rule-type test, so it is written for both send
                            ' and receive rules. Move-to-folder, by contrast, is limited to
                            ' receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCopyToFolder
                                olRuleActionCopyToFolder = .CopyToFolder
                                olType = olRuleActionCopyToFolder.ActionType
                                If olRuleActionCopyToFolder.Enabled Or allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCopyToFolder)
                                    olFromFolder = olRuleActionCopyToFolder.Folder
                                    rtfExRuleAsText.SelectedText = "copy the message to "
                                    ' The "folder" placeholder is used when the action has no
                                    ' folder, and in every template-mode case.
                                    If olFromFolder Is Nothing Or allActionsWanted Then
                                        'Add NEW placeholder to list.
                                        oNewLink = New RichTextBoxEx.CustomLinkInfo
                                        oNewLink.Text = "folder"
                                        oNewLink.Hyperlink = "Action::Folder::" & olType.ToString() &
                                                                "::New"
                                        oNewLink.Position = rtfExRuleAsText.TextLength
                                        rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                        rtfExRuleAsText.AddCustomLink(oNewLink)
                                    Else
                                        ' Backslashes in the folder path are doubled before the
                                        ' path goes into the hyperlink. For example,
                                        ' "\\Mailbox\Inbox" becomes "\\\\Mailbox\\Inbox". The
                                        ' display text uses the folder's Name, which is not
                                        ' escaped.
                                        strDataAsPath = Replace(olFromFolder.FolderPath, "\", "\\")

                                        'Add to list.
                                        oNewLink = New RichTextBoxEx.CustomLinkInfo
                                        oNewLink.Text = olFromFolder.Name
                                        oNewLink.Hyperlink = "Action::Folder::" & olType.ToString() &
                                                                "::" & strDataAsPath
                                        oNewLink.Position = rtfExRuleAsText.TextLength
                                        rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                        rtfExRuleAsText.AddCustomLink(oNewLink)
                                    End If
                                    blnStillWorkingOnSomething = True
                                    ' The folder reference is cleared inside the branch that read
                                    ' it, before the typed action itself is cleared.
                                    olFromFolder = Nothing
                                End If

                                olRuleActionCopyToFolder = Nothing

                            ' Custom actions have no typed read here. They are written only in
                            ' normal mode, where the outer Enabled test has already passed, and
                            ' for either rule type.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCustomAction
                                If Not allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCustomAction)
                                    rtfExRuleAsText.SelectedText = "run a custom action"
                                    blnStillWorkingOnSomething = True
                                End If

                            ' Defer is written only for send rules and only in normal mode. It is
                            ' plain text with no link for the minutes.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDefer
                                If Not allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleSend Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDefer)
                                        rtfExRuleAsText.SelectedText = "defer the delivery for the specified number of minutes"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Delete applies to receive rules only. In a send rule it writes
                            ' nothing, and any separator added for it is removed.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDelete
                                olRuleActionDelete = .Delete
                                If olRuleActionDelete.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDelete)
                                        rtfExRuleAsText.SelectedText = "delete the message"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionDelete = Nothing

                            ' Permanent delete follows the same receive-only rule as Delete and
                            ' also writes no link.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDeletePermanently
                                olRuleActionDeletePermanently = .DeletePermanently
                                If olRuleActionDeletePermanently.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDeletePermanently)
                                        rtfExRuleAsText.SelectedText = "delete the message permanently"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionDeletePermanently = Nothing

                            ' The desktop alert is receive-only and has no link. In template mode
                            ' it is still listed, because it has a typed property.
                            Case OlRuleActionType.olRuleActionDesktopAlert
                                olRuleActionDesktopAlert = .DesktopAlert
                                If olRuleActionDesktopAlert.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionDesktopAlert)
                                        rtfExRuleAsText.SelectedText = "display a desktop alert"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionDesktopAlert = Nothing

                            ' Clear-flag and the flag cases below have no typed read, so template
                            ' mode skips them. In normal mode they are written for receive rules
                            ' only.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagClear
                                If Not allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagClear)
                                        rtfExRuleAsText.SelectedText = "clear the message flag"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagColor
                                If Not allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagColor)
                                        rtfExRuleAsText.SelectedText = "flag the message with a color"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Flag-for-action has no rule-type test, unlike the other flag cases,
                            ' so normal mode writes it for both send and receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagForActionInDays
                                If Not allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionFlagForActionInDays)
                                    rtfExRuleAsText.SelectedText = "flag the message for action in a specified number of days"
                                    blnStillWorkingOnSomething = True
                                End If

                            ' Forward builds its recipient link the same way as CC, but it is
                            ' allowed only for receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForward
                                olRuleActionForward = .Forward
                                olType = olRuleActionForward.ActionType
                                If olRuleActionForward.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForward)
                                        strName = ""
                                        strEntryID = ""
                                        strData = ""
                                        rtfExRuleAsText.SelectedText = "forward the message to "
                                        olRecipients = olRuleActionForward.Recipients
                                        If olRecipients IsNot Nothing AndAlso olRecipients.Count > 0 Then
                                            For lngThisCount = 1 To olRecipients.Count
                                                If lngThisCount > 1 Then
                                                    strName &= " and "
                                                    strEntryID &= "::"
                                                End If
                                                olRecipient = olRecipients.Item(lngThisCount)
                                                strName &= olRecipient.Name

                                                If olRecipient.EntryID = "" Then
                                                    strEntryID &= olRecipient.Name
                                                Else
                                                    strEntryID &= olRecipient.EntryID
                                                End If
                                            Next

                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = strName
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::" & strEntryID
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "recipient"
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionForward = Nothing

                            ' Forward-as-attachment uses the same recipient encoding as CC and
                            ' Forward, with " and " between names and "::" between keys, and it is
                            ' receive-only.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForwardAsAttachment
                                olRuleActionForwardAsAttachment = .ForwardAsAttachment
                                olType = olRuleActionForwardAsAttachment.ActionType
                                If olRuleActionForwardAsAttachment.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForwardAsAttachment)
                                        strName = ""
                                        strEntryID = ""
                                        strData = ""
                                        rtfExRuleAsText.SelectedText = "forward the message as an attachment to "
                                        olRecipients = olRuleActionForwardAsAttachment.Recipients
                                        If olRecipients IsNot Nothing AndAlso olRecipients.Count > 0 Then
                                            For lngThisCount = 1 To olRecipients.Count
                                                If lngThisCount > 1 Then
                                                    strName &= " and "
                                                    strEntryID &= "::"
                                                End If
                                                olRecipient = olRecipients.Item(lngThisCount)
                                                strData &= olRecipient.Name
                                                strName &= olRecipient.Name
                                                If olRecipient.EntryID = "" Then
                                                    strEntryID &= olRecipient.Name
                                                Else
                                                    strEntryID &= olRecipient.EntryID
                                                End If
                                            Next

                                            ' One link covers all recipients. Clicking it yields
                                            ' the whole key list, not a single recipient.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = strName
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::" & strEntryID
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "recipient"
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionForwardAsAttachment = Nothing

                            ' Importance has no typed read and no rule-type test, so it appears in
                            ' normal mode for either rule type.
                            Case OlRuleActionType.olRuleActionImportance
                                If allActionsWanted = False Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionImportance)
                                    rtfExRuleAsText.SelectedText = "mark the message with the specified importance"
                                    blnStillWorkingOnSomething = True
                                End If

                            ' Mark-as-task produces two links separated by " due ": one for the
                            ' FlagTo text and one for the mark interval. It is receive-only.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMarkAsTask
                                olRuleActionMarkAsTask = .MarkAsTask
                                olType = olRuleActionMarkAsTask.ActionType
                                If olRuleActionMarkAsTask.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMarkAsTask)
                                        rtfExRuleAsText.SelectedText = "mark the message as a task to "

                                        ' With no FlagTo text, or in template mode, both links
                                        ' become placeholders. The interval placeholder's
                                        ' hyperlink carries the olMarkNextWeek member name, not
                                        ' "New", so it already holds a concrete default.
                                        If olRuleActionMarkAsTask.FlagTo Is Nothing Or allActionsWanted Then
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "follow up"
                                            oNewLink.Hyperlink = "Action::FlagTo::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)

                                            rtfExRuleAsText.SelectedText = " due "

                                            'Add NEW placeholder to list.
                                            oNewLink.Text = "next week"
                                            ' For example, this gives
                                            ' "Action::MarkInterval::olRuleActionMarkAsTask::olMarkNextWeek"
                                            ' behind the display text "next week".
                                            oNewLink.Hyperlink = "Action::MarkInterval::" & olType.ToString() &
                                                                    "::" & OlMarkInterval.olMarkNextWeek.ToString
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            ' FlagTo is used unchanged as both the display text
                                            ' and the hyperlink value. Unlike folder and sound
                                            ' paths, it gets no backslash doubling.
                                            oNewLink.Text = olRuleActionMarkAsTask.FlagTo
                                            oNewLink.Hyperlink = "Action::FlagTo::" & olType.ToString() &
                                                                    "::" & olRuleActionMarkAsTask.FlagTo
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)

                                            rtfExRuleAsText.SelectedText = " due "

                                            ' The display wording comes from
                                            ' FetchMarkIntervalText, but the hyperlink stores the
                                            ' enum member name, so what is shown and what is
                                            ' encoded can differ.
                                            oNewLink.Text = FetchMarkIntervalText(olRuleActionMarkAsTask.MarkInterval)
                                            oNewLink.Hyperlink = "Action::MarkInterval::" & olType.ToString() &
                                                                    "::" & olRuleActionMarkAsTask.MarkInterval.ToString
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If

                                        blnStillWorkingOnSomething = True
                                    End If

                                End If

                                olRuleActionMarkAsTask = Nothing

                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMarkRead
                                If Not allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMarkRead)
                                        rtfExRuleAsText.SelectedText = "mark the message as read"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Move-to-folder is read into the same MoveOrCopyRuleAction variable
                            ' as copy, and encodes its folder the same way. Unlike copy, it is
                            ' limited to receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMoveToFolder
                                olRuleActionCopyToFolder = .MoveToFolder
                                olType = olRuleActionCopyToFolder.ActionType
                                If olRuleActionCopyToFolder.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMoveToFolder)
                                        rtfExRuleAsText.SelectedText = "move the message to "
                                        olFromFolder = olRuleActionCopyToFolder.Folder
                                        If olFromFolder Is Nothing Or allActionsWanted Then
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "folder"
                                            oNewLink.Hyperlink = "Action::Folder::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            ' As in the copy case, backslashes are doubled for the
                                            ' hyperlink only. The shown text is the folder Name.
                                            strPathName = olFromFolder.FolderPath
                                            strPathName = Replace(strPathName, "\", "\\")

                                            ' The hyperlink is written to the log before the link
                                            ' is added, so the encoded folder value can be checked
                                            ' there.
                                            GlobalShared.WriteToLog(PROCNAME,
                                                        "Adding RTF Statement: Action::Folder::" &
                                                        olType.ToString() &
                                                        "::" & strPathName)

                                            'Add to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = olFromFolder.Name
                                            oNewLink.Hyperlink = "Action::Folder::" & olType.ToString() &
                                                                    "::" & strPathName
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If

                                        blnStillWorkingOnSomething = True
                                        olFromFolder = Nothing
                                    End If
                                End If

                                olRuleActionCopyToFolder = Nothing

                            ' The new-item alert shows its message text as a link and is
                            ' receive-only.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNewItemAlert
                                olRuleActionNewItemAlert = .NewItemAlert
                                olType = olRuleActionNewItemAlert.ActionType
                                If olRuleActionNewItemAlert.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNewItemAlert)
                                        rtfExRuleAsText.SelectedText = "display "
                                        ' Only a Nothing Text counts as missing here. An empty
                                        ' string takes the Else branch and gives a link with empty
                                        ' display text and a hyperlink ending in "::".
                                        If olRuleActionNewItemAlert.Text Is Nothing Or allActionsWanted Then
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "this text"
                                            oNewLink.Hyperlink = "Action::Text::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            ' The alert text is used unchanged as both the display
                                            ' text and the hyperlink value.
                                            oNewLink.Text = olRuleActionNewItemAlert.Text
                                            oNewLink.Hyperlink = "Action::Text::" & olType.ToString() &
                                                                    "::" & olRuleActionNewItemAlert.Text
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If

                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionNewItemAlert = Nothing

                            ' Delivery notification is written for send rules only and has no
                            ' link.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNotifyDelivery
                                olRuleActionNotifyDelivery = .NotifyDelivery
                                olType = olRuleActionNotifyDelivery.ActionType
                                If olRuleActionNotifyDelivery.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleSend Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNotifyDelivery)
                                        rtfExRuleAsText.SelectedText = "notify when the message has been delivered"
                                        blnStillWorkingOnSomething = True
                                    End If

                                End If

                                olRuleActionNotifyDelivery = Nothing

                            ' Read notification, like delivery notification, is send-only and
                            ' written as a fixed phrase.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNotifyRead
                                olRuleActionNotifyRead = .NotifyRead
                                olType = olRuleActionNotifyRead.ActionType
                                If olRuleActionNotifyRead.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleSend Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionNotifyRead)
                                        rtfExRuleAsText.SelectedText = "notify when the message has been read"
                                        blnStillWorkingOnSomething = True
                                    End If

                                End If

                                olRuleActionNotifyRead = Nothing

                            ' Play-sound is receive-only, and its sound file path becomes the
                            ' link.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionPlaySound
                                olRuleActionPlaySound = .PlaySound
                                olType = olRuleActionPlaySound.ActionType
                                If olRuleActionPlaySound.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionPlaySound)
                                        rtfExRuleAsText.SelectedText = "play the sound at "

                                        ' In Visual Basic, a string "=" test with "" is also true
                                        ' for Nothing, so both a missing path and an empty path
                                        ' give the "sound file" placeholder.
                                        If olRuleActionPlaySound.FilePath = "" Or allActionsWanted Then
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "sound file"
                                            oNewLink.Hyperlink = "Action::File::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            ' The doubled path is used for both the display text
                                            ' and the hyperlink. So, unlike the folder links, the
                                            ' box shows "C:\\Sounds\\a.wav" for C:\Sounds\a.wav.
                                            strFile = Replace(olRuleActionPlaySound.FilePath, "\", "\\")

                                            'Add to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = strFile
                                            oNewLink.Hyperlink = "Action::File::" & olType.ToString() &
                                                                    "::" & strFile
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If

                                        blnStillWorkingOnSomething = True
                                    End If

                                End If

                                olRuleActionPlaySound = Nothing

                            ' Print has no typed read. It is written in normal mode for receive
                            ' rules only.
                            Case OlRuleActionType.olRuleActionPrint
                                If allActionsWanted = False Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionPrint)
                                        rtfExRuleAsText.SelectedText = "print the message"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Redirect uses the same recipient encoding as CC and Forward and is
                            ' limited to receive rules.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionRedirect
                                olRuleActionRedirect = .Redirect
                                olType = olRuleActionRedirect.ActionType
                                If olRuleActionRedirect.Enabled Or allActionsWanted Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionRedirect)
                                        strName = ""
                                        strEntryID = ""
                                        strData = ""
                                        rtfExRuleAsText.SelectedText = "redirect the message to "
                                        olRecipients = olRuleActionRedirect.Recipients
                                        If olRecipients IsNot Nothing AndAlso olRecipients.Count > 0 Then
                                            For lngThisCount = 1 To olRecipients.Count
                                                If lngThisCount > 1 Then
                                                    strName &= " and "
                                                    strEntryID &= "::"
                                                End If
                                                olRecipient = olRecipients.Item(lngThisCount)
                                                strName &= olRecipient.Name

                                                If olRecipient.EntryID = "" Then
                                                    strEntryID &= olRecipient.Name
                                                Else
                                                    strEntryID &= olRecipient.EntryID
                                                End If
                                            Next

                                            'Add to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = strName
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::" & strEntryID
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        Else
                                            'Add NEW placeholder to list.
                                            oNewLink = New RichTextBoxEx.CustomLinkInfo
                                            oNewLink.Text = "recipient"
                                            oNewLink.Hyperlink = "Action::Recipient::" & olType.ToString() &
                                                                    "::New"
                                            oNewLink.Position = rtfExRuleAsText.TextLength
                                            rtfExRuleAsText.rtb.Select(oNewLink.Position, rtfExRuleAsText.TextLength - oNewLink.Position)
                                            rtfExRuleAsText.AddCustomLink(oNewLink)
                                        End If

                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                                olRuleActionRedirect = Nothing

                            ' Run-script is written only in normal mode, only for receive rules,
                            ' and without naming the script.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionRunScript
                                If allActionsWanted = False Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionRunScript)
                                        rtfExRuleAsText.SelectedText = "run a script"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Sensitivity has no typed read and is limited to send rules, as the
                            ' existing comment notes, so template mode never lists it.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionSensitivity
                                If allActionsWanted = False Then
                                    'Send only.
                                    If m_olRule.RuleType = OlRuleType.olRuleSend Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionSensitivity)
                                        rtfExRuleAsText.SelectedText = "mark the message with the specified sensitivity"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Server reply is receive-only and written as a fixed phrase with no
                            ' link.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionServerReply
                                If allActionsWanted = False Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionServerReply)
                                        rtfExRuleAsText.SelectedText = "have server reply using the specified message"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Start-application is receive-only and written as a fixed phrase with
                            ' no link.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionStartApplication
                                If allActionsWanted = False Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionStartApplication)
                                        rtfExRuleAsText.SelectedText = "start an application"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' Stop has a typed read but no rule-type test, so it appears for both
                            ' rule types and also in template mode.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionStop
                                olRuleActionStop = .Stop
                                If olRuleActionStop.Enabled Or allActionsWanted Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionStop)
                                    rtfExRuleAsText.SelectedText = "stop processing more rules on this message"
                                    blnStillWorkingOnSomething = True
                                End If

                                olRuleActionStop = Nothing

                            ' Reply-with-template is receive-only, with no link for the template.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionTemplate
                                If allActionsWanted = False Then
                                    If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                        'Store this in the allowable actions.
                                        m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionTemplate)
                                        rtfExRuleAsText.SelectedText = "reply using the specified template"
                                        blnStillWorkingOnSomething = True
                                    End If
                                End If

                            ' An action whose type Outlook reports as unknown is still shown in
                            ' normal mode, so the number of statements matches the number of
                            ' enabled actions of that kind.
                            Case Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionUnknown
                                If allActionsWanted = False Then
                                    'Store this in the allowable actions.
                                    m_allowableActions.Add(Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionUnknown)
                                    rtfExRuleAsText.SelectedText = "unrecognized action"
                                    blnStillWorkingOnSomething = True
                                End If
                        End Select

                        'Remove a separator that no statement followed.
                        If Not blnStillWorkingOnSomething AndAlso lngSeparatorStart >= 0 Then
                            ' When the Select wrote nothing for this action, the separator
                            ' inserted for it is selected from its recorded start to the end of
                            ' the text and replaced with nothing. The text then ends again with
                            ' the previous statement.
                            rtfExRuleAsText.rtb.Select(lngSeparatorStart, rtfExRuleAsText.TextLength - lngSeparatorStart)
                            rtfExRuleAsText.SelectedText = ""
                            ' The previous statement is still the last text, so the flag goes back
                            ' to True. The next written action then gets its own separator, and
                            ' the closing line break is still written.
                            blnStillWorkingOnSomething = True
                        End If
                    End If

                Next lngTemp
            End With

            ' A closing line break is written only if at least one statement was written. Text
            ' holding only "then " gets none.
            If blnStillWorkingOnSomething Then
                'Add some \r\n in preparation for the next statement.
                rtfExRuleAsText.SelectedText = RTF_END_OF_ITEM
            End If

            ' Returning here keeps the success path from falling into Err_Handler, which would
            ' show an error message and leave the result False.
            Return True

' Reached only through On Error. No Resume follows, so the function ends after the message,
' returning the False set at the start.
Err_Handler:
            ' The error's description is shown under the fixed caption
            ' "PowerRulesManager.CPowerRule.ActionsAsRTF". Nothing is written to the log and the
            ' partial text is not removed.
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ActionsAsRTF")

        End Function

    End Class
End Namespace
