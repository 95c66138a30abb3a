' Renders the wrapped Outlook rule's actions as readable sentences in a rich text box, with each
' editable value inserted as a link whose target encodes the kind of value, the action type and
' the current value. The one method walks the rule's RuleActions collection by index and filters
' each action by its Enabled flag and by whether the rule is a send or a receive rule. Text is
' always added through SelectedText or InsertLink, so it lands at the box's current insertion
' point, which the caller controls. The method also rebuilds the class-level m_allowableActions
' collection with the type of every action it renders, and it reads the class fields m_olRule and
' EnabledActionsList, which must be set before the call. With allActionsWanted set, it lists the
' actions that have a typed accessor, one per line, using placeholder links in place of this
' rule's values.
Option Compare Text
Option Explicit On
Option Strict On

Imports RichTextBoxLinks
Imports ElnetoShared
Imports C1.Win.C1Input

Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class CPowerRule : Implements Outlook.Rule
#Region "----- CPowerRule Public Methods -----"

    '************
    '*  Name: ActionsAsRTF
    '*
    '*  Parameters: rtfExRuleAsText as RichTextBoxEx (ByRef class level object)
    '*
    '*  Returns: True to Pass, False to Fail
    '*
    '*  Description: 
    '*      This method will iterate throug the collection of Outlook.RuleActions and will
    '*      translate them into the RTF format String which gets entered into the RichTextBoxEx
    '*      object; this rtfExRuleAsText being passed into this method by reference.
    '*
    '*  Notes:
    '*      Currently only certain actions are being included in the Manager control since there 
    '*      does not appear to be a way to create some of the actions.  This seems to be true only
    '*      with actions that do not display a dialog box when their rule is defined.  These actions
    '*      seem to default or set property values based on their actions.
    '*
    '*      As the object model becomes more readily understood those actions may be added fairly
    '*      easily.
    '*
    '***
    Public Function ActionsAsRTF(ByVal rtfExRuleAsText As RichTextBoxEx, _
                        Optional ByVal allActionsWanted As Boolean = False) As Boolean
        ' Any runtime error jumps to ErrHandler, including a failing call on one of the Outlook
        ' COM objects. The handler reports the error and exits with the default False return set
        ' below. Any text already written to the box before the failure stays there.
        On Error GoTo ErrHandler

        ' cAction walks the actions collection. cRecipient is shared by the four recipient loops:
        ' CC, forward, forward as attachment and redirect.
        Dim cAction As Integer, cRecipient As Integer
        Dim olCurAction As Outlook.RuleAction, olActions As Outlook.RuleActions
        ' This flag is True only right after a case has written an action's text. It decides
        ' whether the next action that passes the Enabled test gets a connector, and whether a
        ' closing line break is written after the loop.
        Dim bNeedToLogicalJoin As Boolean
        Dim textToEnter As String

        ' Assigning to the function name sets the value returned when the error path leaves
        ' through Bail. Only the normal end of the method returns True.
        ActionsAsRTF = False    ' Set our Default Return Value
        textToEnter = ""

        ' *** 06/12/09
        ' *** Now Assign the Value of the Actions Collection to our local "Shadow" Collection Object
        Dim cAllActions As Integer
        olActions = m_olRule.Actions
        ' The count fixes the loop bound. Outlook collections are 1-based, so the indexes run from
        ' 1 to cAllActions, and an empty collection skips the loop entirely.
        cAllActions = olActions.Count
        bNeedToLogicalJoin = False

        ' *** 04/01/10
        ' *** Create a new Collection of Action Types; adding them as we process the entry 
        ' *** so that we might know what NOT to show in the Menu if it already appears in the
        ' *** Rule as an Enabled Action.
        m_allowableActions = Nothing
        ' A fresh collection on each call means it holds only the action types rendered by this
        ' call. Each rendering case adds its OlRuleActionType value just before it writes its
        ' text.
        m_allowableActions = New Collection

        ' In the normal view the block opens with 'then ' when the class's EnabledActionsList has
        ' at least one entry. Listing mode writes no prefix.
        If Not allActionsWanted Then
            If EnabledActionsList.Count > 0 Then
                rtfExRuleAsText.SelectedText = "then "
            End If
        End If

        ' Worked example, normal mode, a receive rule with Delete and Stop enabled. The output is
        ' 'then delete the message', a line break, 'and stop processing more rules on this
        ' message', and a final line break.
        For cAction = 1 To cAllActions
            ' The indexer returns the generic RuleAction. Cases that need kind-specific data
            ' (recipients, folder, categories, text, file path, flag fields) fetch the typed
            ' object from the matching RuleActions property and read it there.
            olCurAction = olActions(cAction)
            ' Disabled actions are skipped unless listing mode is on. In listing mode every action
            ' reaches the Select Case, and only the checks inside each case decide what is
            ' written.
            If olCurAction.Enabled Or allActionsWanted Then
                ' *** we only want the "Connectors" between statements
                If bNeedToLogicalJoin Then
                    ' The connector is written only when the previous pass left the flag set, so
                    ' the first action shown never gets one. The 'and ' continues the sentence
                    ' begun with 'then '.
                    If Not allActionsWanted Then
                        rtfExRuleAsText.SelectedText = vbCrLf & "and "
                    Else
                        ' In listing mode each entry goes on its own line with no joining word.
                        rtfExRuleAsText.SelectedText = vbCrLf
                    End If
                End If
                ' The flag is cleared before the case runs, so only a case that actually writes
                ' text sets it again. An action rejected by its rule-type check leaves it False.
                bNeedToLogicalJoin = False

                ' *** Iterate through the Action Collection of the Rule
                Select Case olCurAction.ActionType
                    ' Category assignment has no rule-type check, so it is rendered for both send
                    ' and receive rules.
                    Case Outlook.OlRuleActionType.olRuleActionAssignToCategory
                        Dim olAssignToCategory As Outlook.AssignToCategoryRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        ' The typed object exposes the Categories array. Its ActionType, cast back
                        ' to the enum, supplies the name used in the link target. For example,
                        ' ToString gives 'olRuleActionAssignToCategory', so the target reads
                        ' 'Action::Categories::olRuleActionAssignToCategory::<value>'.
                        olAssignToCategory = olActions.AssignToCategory
                        enumActionType = CType(olAssignToCategory.ActionType, Outlook.OlRuleActionType)

                        If olAssignToCategory.Enabled Or allActionsWanted Then

                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionAssignToCategory)

                            rtfExRuleAsText.SelectedText = "assign the message the categories: "
                            ' *** otherwise, Standard Action
                            Dim bShowAll As Boolean = False

                            ' *** Get the Categories from the Action Collection
                            Dim vCategories As String()
                            ' Categories comes back untyped, and Option Strict requires the
                            ' explicit CType to a String array.
                            vCategories = CType(olAssignToCategory.Categories, String())

                            ' A null array and an empty array both lead to the 'category'
                            ' placeholder with value 'New'. FetchTextFromList is therefore only
                            ' reached with at least one category.
                            If vCategories IsNot Nothing Then
                                If vCategories.Length = 0 Then
                                    bShowAll = True
                                End If
                            Else
                                bShowAll = True
                            End If

                            ' Listing mode always takes the placeholder, even when the rule has
                            ' categories. The listed entry then shows a template, not this rule's
                            ' values.
                            If Not (bShowAll Or allActionsWanted) Then
                                ' *** Convert List into String and enter into Collection
                                Dim sCategories As String
                                ' The string returned here is used both as the visible link text
                                ' and as the last segment of the target, so the link carries the
                                ' current categories.
                                sCategories = FetchTextFromList(vCategories, True)

                                rtfExRuleAsText.InsertLink(sCategories, _
                                            CStr("Action::Categories::" & enumActionType.ToString & "::" & sCategories))

                            Else
                                ' *** If None have yet been set, then enter the Default "Link Text"
                                rtfExRuleAsText.InsertLink("category", _
                                            CStr("Action::Categories::" & enumActionType.ToString & "::New"))

                            End If

                            ' *** Once Action has been added, make sure that it logically
                            ' *** joins with the next entry in the Rules
                            bNeedToLogicalJoin = True
                        End If

                        ' This drops the local reference to the typed action before the next
                        ' iteration. The same step follows each case that fetched a typed object.
                        olAssignToCategory = Nothing

                    ' CC is rendered only for send rules. On a receive rule an enabled CC action
                    ' writes nothing and is not added to m_allowableActions.
                    Case Outlook.OlRuleActionType.olRuleActionCcMessage
                        Dim olCopyTo As Outlook.SendRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olCopyTo = olActions.CC()
                        enumActionType = CType(olCopyTo.ActionType, Outlook.OlRuleActionType)

                        ' *** 04/01/10 - Only Call those Events Appropriate to "RuleType".
                        If olCopyTo.Enabled Or allActionsWanted Then
                            ' The rule type is tested after the Enabled test, so the send-only
                            ' restriction holds in listing mode too.
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleSend Then

                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionCcMessage)

                                Dim recipNames As String
                                Dim nameOfRecip As String
                                Dim nameOfRecipEntryIDs As String
                                Dim olRecipient As Outlook.Recipient
                                Dim olRecipients As Outlook.Recipients

                                recipNames = ""
                                nameOfRecip = ""
                                nameOfRecipEntryIDs = ""
                                ' The fixed phrase is written before the recipients are examined.
                                ' Every branch below therefore completes the sentence, either with
                                ' real names or with the 'recipient' placeholder.
                                rtfExRuleAsText.SelectedText = "CC the message to "
                                olRecipients = olCopyTo.Recipients
                                ' A missing Recipients collection and an empty one both end in the
                                ' placeholder link with value 'New'.
                                If CObj(olRecipients) IsNot Nothing Then
                                    If olRecipients.Count > 0 Then
                                        ' The loop builds two parallel strings: display names
                                        ' joined by ' and ', and identifiers joined by '::'.
                                        ' Example with two recipients, where the first has no
                                        ' entry ID: the display is '<first name> and <second
                                        ' name>' and the value is '<first name>::<second entry
                                        ' ID>'.
                                        For cRecipient = 1 To olRecipients.Count
                                            If cRecipient > 1 Then
                                                nameOfRecip = nameOfRecip & " and "
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & "::"
                                            End If
                                            olRecipient = olRecipients(cRecipient)
                                            nameOfRecip = nameOfRecip & olRecipient.Name
                                            ' A recipient without an entry ID is identified by its
                                            ' name instead. With VB's '=' on strings, a Nothing
                                            ' EntryID also compares equal to the empty string, so
                                            ' it takes this branch as well.
                                            If olRecipient.EntryID = "" Then
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.Name
                                            Else
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.EntryID
                                            End If
                                        Next

                                        ' The identifier list reuses the '::' separator of the
                                        ' target's own fields. Everything after the action type
                                        ' segment is therefore the recipient list, which is a
                                        ' single segment when there is one recipient.
                                        rtfExRuleAsText.InsertLink(nameOfRecip, _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::" & nameOfRecipEntryIDs))
                                    Else
                                        rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                    End If
                                Else
                                    rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olCopyTo = Nothing

                    ' Clearing categories has no rule-type check and no editable value, so it
                    ' writes plain text with no link.
                    Case Outlook.OlRuleActionType.olRuleActionClearCategories
                        Dim olClearCategories As Outlook.RuleAction

                        olClearCategories = olActions.ClearCategories

                        If olClearCategories.Enabled Or allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionClearCategories)

                            rtfExRuleAsText.SelectedText = "clear all categories for the message"

                            ' *** Once Action has been added, make sure that it logically
                            ' *** joins with the next entry in the Rules
                            bNeedToLogicalJoin = True
                        End If

                        olClearCategories = Nothing

                    ' Copy to folder has no rule-type check, so it is rendered for either kind of
                    ' rule.
                    Case Outlook.OlRuleActionType.olRuleActionCopyToFolder
                        Dim olCopyFolder As Outlook.MoveOrCopyRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olCopyFolder = olActions.CopyToFolder()
                        enumActionType = CType(olCopyFolder.ActionType, Outlook.OlRuleActionType)

                        If olCopyFolder.Enabled Or allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionCopyToFolder)

                            ' *** we should have an Outlook Folder in here somewhere
                            Dim olMAPIFolder As Outlook.MAPIFolder, sFolderPath As String
                            ' Folder is the action's target folder. When none is set, or in
                            ' listing mode, the 'folder' placeholder with value 'New' is inserted
                            ' instead.
                            olMAPIFolder = olCopyFolder.Folder
                            rtfExRuleAsText.SelectedText = "copy the message to "
                            If CObj(olMAPIFolder) Is Nothing Or allActionsWanted Then
                                rtfExRuleAsText.InsertLink("folder", _
                                    CStr("Action::Folder::" & enumActionType.ToString & "::New"))
                            Else
                                ' Backslashes are doubled because a backslash starts a control
                                ' word in RTF. For example, the path '\\Mailbox\Inbox' becomes
                                ' '\\\\Mailbox\\Inbox'. The escaped path goes only into the
                                ' target; the folder's Name is the visible text.
                                sFolderPath = Replace(olMAPIFolder.FolderPath, "\", "\\")
                                rtfExRuleAsText.InsertLink(olMAPIFolder.Name, _
                                    CStr("Action::Folder::" & enumActionType.ToString & "::" & sFolderPath))
                            End If

                            ' The flag is set only inside the enabled branch, because nothing is
                            ' written for this action otherwise.
                            bNeedToLogicalJoin = True
                            olMAPIFolder = Nothing
                        End If

                        olCopyFolder = Nothing

                    ' Action types with no typed accessor are described by a fixed sentence and
                    ' never appear in listing mode. The outer Enabled test is the only enabled
                    ' check they get, and custom action has no rule-type check.
                    Case Outlook.OlRuleActionType.olRuleActionCustomAction
                        If Not allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionCustomAction)

                            rtfExRuleAsText.SelectedText = "run a custom action"
                            bNeedToLogicalJoin = True
                        End If

                    ' Defer is send-only, and like the other fixed-text cases it offers no link to
                    ' edit.
                    Case Outlook.OlRuleActionType.olRuleActionDefer
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleSend Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionDefer)

                                rtfExRuleAsText.SelectedText = _
                    "defer the delivery for the specified number of minutes"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Delete is receive-only and has no value to edit, so it writes plain text.
                    Case Outlook.OlRuleActionType.olRuleActionDelete
                        Dim olDeleteAction As Outlook.RuleAction

                        olDeleteAction = olActions.Delete
                        If olDeleteAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionDelete)

                                rtfExRuleAsText.SelectedText = "delete the message"

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olDeleteAction = Nothing

                    ' Permanent delete has the same shape as Delete: it is receive-only and writes
                    ' plain text.
                    Case Outlook.OlRuleActionType.olRuleActionDeletePermanently
                        Dim olDeleteAction As Outlook.RuleAction

                        olDeleteAction = olActions.DeletePermanently
                        If olDeleteAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionDeletePermanently)

                                rtfExRuleAsText.SelectedText = "delete the message permanently"

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olDeleteAction = Nothing

                    ' The desktop alert is receive-only and writes plain text. It has a typed
                    ' accessor, so it also appears in listing mode.
                    Case Outlook.OlRuleActionType.olRuleActionDesktopAlert
                        Dim DesktopAlertAction As Outlook.RuleAction

                        DesktopAlertAction = olActions.DesktopAlert
                        If DesktopAlertAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionDesktopAlert)

                                rtfExRuleAsText.SelectedText = "display a desktop alert"

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        DesktopAlertAction = Nothing

                    ' Flag clear and flag color are receive-only fixed-text entries and are absent
                    ' from listing mode.
                    Case Outlook.OlRuleActionType.olRuleActionFlagClear
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionFlagClear)

                                rtfExRuleAsText.SelectedText = "clear the message flag"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    Case Outlook.OlRuleActionType.olRuleActionFlagColor
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionFlagColor)

                                rtfExRuleAsText.SelectedText = _
                    "flag the message with a color"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Flag for action in days has no rule-type check and no link.
                    Case Outlook.OlRuleActionType.olRuleActionFlagForActionInDays
                        If Not allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionFlagForActionInDays)

                            rtfExRuleAsText.SelectedText = _
                    "flag the message for action in a specified number of days"
                            bNeedToLogicalJoin = True
                        End If

                    ' Forward, forward as attachment and redirect use the same recipient rendering
                    ' as CC but are receive-only. They differ only in the lead-in phrase and in
                    ' the action type named in the target.
                    Case Outlook.OlRuleActionType.olRuleActionForward
                        Dim olForwardAction As Outlook.SendRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olForwardAction = olActions.Forward()
                        enumActionType = CType(olForwardAction.ActionType, Outlook.OlRuleActionType)

                        If olForwardAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionForward)

                                Dim recipNames As String
                                Dim nameOfRecip As String
                                Dim nameOfRecipEntryIDs As String
                                Dim olRecipient As Outlook.Recipient
                                Dim olRecipients As Outlook.Recipients

                                recipNames = ""
                                nameOfRecip = ""
                                nameOfRecipEntryIDs = ""
                                ' The lead-in is written before the recipient check, so the
                                ' sentence always ends with names or the placeholder.
                                rtfExRuleAsText.SelectedText = "forward the message to "
                                olRecipients = olForwardAction.Recipients
                                If CObj(olRecipients) IsNot Nothing Then
                                    If olRecipients.Count > 0 Then
                                        ' This is the same two-string build as in CC: names joined
                                        ' by ' and ', and entry IDs joined by '::', with the name
                                        ' used wherever the ID is empty.
                                        For cRecipient = 1 To olRecipients.Count
                                            If cRecipient > 1 Then
                                                nameOfRecip = nameOfRecip & " and "
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & "::"
                                            End If
                                            olRecipient = olRecipients(cRecipient)
                                            nameOfRecip = nameOfRecip & olRecipient.Name

                                            If olRecipient.EntryID = "" Then
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.Name
                                            Else
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.EntryID
                                            End If
                                        Next

                                        ' Example target with one resolved recipient:
                                        ' 'Action::Recipient::olRuleActionForward::<entry ID>'.
                                        rtfExRuleAsText.InsertLink(nameOfRecip, _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::" & nameOfRecipEntryIDs))
                                    Else
                                        rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                    End If
                                Else
                                    rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olForwardAction = Nothing

                    Case Outlook.OlRuleActionType.olRuleActionForwardAsAttachment
                        Dim olForwardAction As Outlook.SendRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olForwardAction = olActions.ForwardAsAttachment()
                        enumActionType = CType(olForwardAction.ActionType, Outlook.OlRuleActionType)
                        If olForwardAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionForwardAsAttachment)

                                Dim recipNames As String
                                Dim nameOfRecip As String
                                Dim nameOfRecipEntryIDs As String
                                Dim olRecipient As Outlook.Recipient
                                Dim olRecipients As Outlook.Recipients

                                recipNames = ""
                                nameOfRecip = ""
                                nameOfRecipEntryIDs = ""
                                ' The link that follows has the same layout as in the forward
                                ' case, with olRuleActionForwardAsAttachment as the action type
                                ' segment.
                                rtfExRuleAsText.SelectedText = "forward the message as an attachment to "
                                olRecipients = olForwardAction.Recipients
                                If CObj(olRecipients) IsNot Nothing Then
                                    If olRecipients.Count > 0 Then
                                        For cRecipient = 1 To olRecipients.Count
                                            If cRecipient > 1 Then
                                                nameOfRecip = nameOfRecip & " and "
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & "::"
                                            End If
                                            olRecipient = olRecipients(cRecipient)
                                            recipNames = recipNames & olRecipient.Name
                                            nameOfRecip = nameOfRecip & olRecipient.Name
                                            If olRecipient.EntryID = "" Then
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.Name
                                            Else
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.EntryID
                                            End If
                                        Next

                                        ' Display text and value come from the two strings built
                                        ' in the loop, with names for display and identifiers for
                                        ' the target.
                                        rtfExRuleAsText.InsertLink(nameOfRecip, _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::" & nameOfRecipEntryIDs))
                                    Else
                                        rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                    End If
                                Else
                                    rtfExRuleAsText.InsertLink("recipient", _
                                             CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olForwardAction = Nothing

                    ' Importance has no rule-type check and no link.
                    Case Outlook.OlRuleActionType.olRuleActionImportance
                        If Not allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionImportance)

                            rtfExRuleAsText.SelectedText = _
                    "mark the message with the specified importance"
                            bNeedToLogicalJoin = True
                        End If

                    ' Mark as task writes two links joined by ' due ': one for the flag text and
                    ' one for the due interval.
                    Case Outlook.OlRuleActionType.olRuleActionMarkAsTask
                        Dim olMarkAsTask As Outlook.MarkAsTaskRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olMarkAsTask = olActions.MarkAsTask()
                        enumActionType = CType(olMarkAsTask.ActionType, Outlook.OlRuleActionType)

                        If olMarkAsTask.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionMarkAsTask)

                                rtfExRuleAsText.SelectedText = "mark the message as a task to "
                                ' A null FlagTo, or listing mode, gives the defaults: 'follow up'
                                ' with value 'New', and 'next week', whose value is the enum name
                                ' of olMarkNextWeek rather than 'New'.
                                If CObj(olMarkAsTask.FlagTo) Is Nothing Or allActionsWanted Then
                                    rtfExRuleAsText.InsertLink("follow up", _
                                        CStr("Action::FlagTo::" & enumActionType.ToString & "::New"))
                                    rtfExRuleAsText.SelectedText = " due "
                                    rtfExRuleAsText.InsertLink("next week", _
                                        CStr("Action::MarkInterval::" & enumActionType.ToString & "::" & _
                                            Outlook.OlMarkInterval.olMarkNextWeek.ToString()))
                                Else
                                    ' FlagTo is used both as the link text and as the target
                                    ' value, so the target carries the flag text word for word.
                                    rtfExRuleAsText.InsertLink(olMarkAsTask.FlagTo, _
                                        CStr("Action::FlagTo::" & enumActionType.ToString & "::" & _
                                            olMarkAsTask.FlagTo))
                                    rtfExRuleAsText.SelectedText = " due "
                                    ' FetchMarkIntervalText supplies the visible wording for the
                                    ' interval, while the target holds the OlMarkInterval enum
                                    ' name. The display and the stored value can therefore differ.
                                    rtfExRuleAsText.InsertLink( _
                                        FetchMarkIntervalText(olMarkAsTask.MarkInterval), _
                                        CStr("Action::MarkInterval::" & enumActionType.ToString & "::" & _
                                            olMarkAsTask.MarkInterval.ToString()))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olMarkAsTask = Nothing

                    ' Mark as read is a receive-only fixed-text entry.
                    Case Outlook.OlRuleActionType.olRuleActionMarkRead
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionMarkRead)

                                rtfExRuleAsText.SelectedText = "mark the message as read"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Move to folder has the same structure as copy to folder, but it is
                    ' receive-only.
                    Case Outlook.OlRuleActionType.olRuleActionMoveToFolder
                        Dim olMoveFolder As Outlook.MoveOrCopyRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olMoveFolder = olActions.MoveToFolder()
                        enumActionType = CType(olMoveFolder.ActionType, Outlook.OlRuleActionType)
                        If olMoveFolder.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionMoveToFolder)

                                rtfExRuleAsText.SelectedText = "move the message to "

                                ' *** we should have an Outlook Folder in here somewhere
                                Dim olMAPIFolder1 As Outlook.MAPIFolder, sFolderPath1 As String

                                olMAPIFolder1 = olMoveFolder.Folder

                                ' A missing folder, or listing mode, gives the 'folder'
                                ' placeholder with value 'New'.
                                If CObj(olMAPIFolder1) Is Nothing Or allActionsWanted Then
                                    rtfExRuleAsText.InsertLink("folder", _
                                        CStr("Action::Folder::" & enumActionType.ToString & "::New"))
                                Else
                                    ' *** 09/09/09
                                    ' *** Didn't give a correct description of the Folder
                                    sFolderPath1 = olMAPIFolder1.FolderPath
                                    ' After this assignment the link value is the folder's Name,
                                    ' which is also the visible text. The log call below records
                                    ' the exact target passed to InsertLink.
                                    sFolderPath1 = olMAPIFolder1.Name

                                    ' *** Now write this information to the log
                                    GlobalShared.WriteToLog("ActionsAsRTF", _
                        "Adding RTF Statement: " & _
                        CStr("Action::Folder::" & enumActionType.ToString & "::" & sFolderPath1))

                                    rtfExRuleAsText.InsertLink( _
                                        olMAPIFolder1.Name, _
                                        CStr("Action::Folder::" & enumActionType.ToString & "::" & sFolderPath1))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                                olMAPIFolder1 = Nothing
                            End If
                        End If

                        olMoveFolder = Nothing

                    ' New item alert shows custom text. A null Text, or listing mode, gives the
                    ' 'this text' placeholder; otherwise the alert text is both the link text and
                    ' the target value.
                    Case Outlook.OlRuleActionType.olRuleActionNewItemAlert
                        Dim olShowText As Outlook.NewItemAlertRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olShowText = olActions.NewItemAlert
                        enumActionType = CType(olShowText.ActionType, Outlook.OlRuleActionType)

                        If olShowText.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionNewItemAlert)

                                rtfExRuleAsText.SelectedText = "display "
                                If CObj(olShowText.Text) Is Nothing Or allActionsWanted Then
                                    rtfExRuleAsText.InsertLink("this text", _
                                        CStr("Action::Text::" & enumActionType.ToString & "::New"))
                                Else
                                    rtfExRuleAsText.InsertLink(olShowText.Text, _
                                        CStr("Action::Text::" & enumActionType.ToString & "::" & olShowText.Text))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olShowText = Nothing

                    ' Delivery and read notifications are send-only plain-text entries.
                    ' enumActionType is read, but only the fixed sentence is written.
                    Case Outlook.OlRuleActionType.olRuleActionNotifyDelivery
                        Dim olNotifyDelivery As Outlook.RuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olNotifyDelivery = olActions.NotifyDelivery
                        enumActionType = CType(olNotifyDelivery.ActionType, Outlook.OlRuleActionType)

                        If olNotifyDelivery.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleSend Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionNotifyDelivery)

                                rtfExRuleAsText.SelectedText = _
                    "notify when the message has been delivered"

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olNotifyDelivery = Nothing

                    ' The read notification has the same shape as the delivery notification,
                    ' including the send-only check.
                    Case Outlook.OlRuleActionType.olRuleActionNotifyRead
                        Dim olNotifyRead As Outlook.RuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olNotifyRead = olActions.NotifyRead
                        enumActionType = CType(olNotifyRead.ActionType, Outlook.OlRuleActionType)

                        If olNotifyRead.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleSend Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionNotifyRead)

                                rtfExRuleAsText.SelectedText = _
                    "notify when the message has been read"

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olNotifyRead = Nothing

                    ' Play sound is receive-only. An empty or null FilePath, or listing mode,
                    ' gives the 'sound file' placeholder.
                    Case Outlook.OlRuleActionType.olRuleActionPlaySound
                        Dim olPlaySound As Outlook.PlaySoundRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olPlaySound = olActions.PlaySound
                        enumActionType = CType(olPlaySound.ActionType, Outlook.OlRuleActionType)

                        If olPlaySound.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionPlaySound)

                                rtfExRuleAsText.SelectedText = "play the sound at "
                                If olPlaySound.FilePath = "" Or allActionsWanted Then
                                    rtfExRuleAsText.InsertLink("sound file", _
                                        CStr("Action::File::" & enumActionType.ToString & "::New"))
                                Else
                                    ' *** Change all occurences of "\" to "\\"
                                    Dim sFilePath As String
                                    ' The path is escaped the same way as the copy-folder path,
                                    ' but here the escaped string is passed both as the link text
                                    ' and as the target value.
                                    sFilePath = Replace(olPlaySound.FilePath, "\", "\\")
                                    rtfExRuleAsText.InsertLink(sFilePath, _
                                        CStr("Action::File::" & enumActionType.ToString & "::" & sFilePath))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olPlaySound = Nothing

                    ' Print, run script, server reply, start application and template are
                    ' receive-only fixed-text entries that do not appear in listing mode.
                    Case Outlook.OlRuleActionType.olRuleActionPrint
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionPrint)

                                rtfExRuleAsText.SelectedText = _
                    "print the message"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Redirect is receive-only and uses the same recipient rendering as forward.
                    Case Outlook.OlRuleActionType.olRuleActionRedirect
                        Dim olRedirectAction As Outlook.SendRuleAction
                        Dim enumActionType As Outlook.OlRuleActionType

                        olRedirectAction = olActions.Redirect()
                        enumActionType = CType(olRedirectAction.ActionType, Outlook.OlRuleActionType)

                        If olRedirectAction.Enabled Or allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionRedirect)

                                Dim recipNames As String
                                Dim nameOfRecip As String
                                Dim nameOfRecipEntryIDs As String
                                Dim olRecipient As Outlook.Recipient
                                Dim olRecipients As Outlook.Recipients

                                recipNames = ""
                                nameOfRecip = ""
                                nameOfRecipEntryIDs = ""
                                ' The lead-in phrase here is the only text that tells a redirect
                                ' apart from a forward in the output.
                                rtfExRuleAsText.SelectedText = "redirect the message to "
                                olRecipients = olRedirectAction.Recipients
                                If CObj(olRecipients) IsNot Nothing Then
                                    If olRecipients.Count > 0 Then
                                        For cRecipient = 1 To olRecipients.Count
                                            If cRecipient > 1 Then
                                                nameOfRecip = nameOfRecip & " and "
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & "::"
                                            End If
                                            olRecipient = olRecipients(cRecipient)
                                            nameOfRecip = nameOfRecip & olRecipient.Name
                                            If olRecipient.EntryID = "" Then
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.Name
                                            Else
                                                nameOfRecipEntryIDs = nameOfRecipEntryIDs & _
                                                                        olRecipient.EntryID
                                            End If
                                        Next

                                        rtfExRuleAsText.InsertLink(nameOfRecip, _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::" & nameOfRecipEntryIDs))
                                    Else
                                        rtfExRuleAsText.InsertLink("recipient", _
                                            CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                    End If
                                Else
                                    rtfExRuleAsText.InsertLink("recipient", _
                                             CStr("Action::Recipient::" & enumActionType.ToString & "::New"))
                                End If

                                ' *** Once Action has been added, make sure that it logically
                                ' *** joins with the next entry in the Rules
                                bNeedToLogicalJoin = True
                            End If
                        End If

                        olRedirectAction = Nothing

                    Case Outlook.OlRuleActionType.olRuleActionRunScript
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionRunScript)

                                rtfExRuleAsText.SelectedText = "run a script"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Sensitivity is send-only and writes fixed text.
                    Case Outlook.OlRuleActionType.olRuleActionSensitivity
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleSend Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionSensitivity)

                                rtfExRuleAsText.SelectedText = _
                    "mark the message with the specified sensitivity"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    Case Outlook.OlRuleActionType.olRuleActionServerReply
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionServerReply)

                                rtfExRuleAsText.SelectedText = _
                    "have server reply using the specified message"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    Case Outlook.OlRuleActionType.olRuleActionStartApplication
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionStartApplication)

                                rtfExRuleAsText.SelectedText = _
                    "start an application"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' Stop processing has a typed accessor, so it appears in listing mode too. It
                    ' has no rule-type check.
                    Case Outlook.OlRuleActionType.olRuleActionStop
                        Dim olStopProcessingRules As Outlook.RuleAction

                        olStopProcessingRules = olActions.Stop

                        If olStopProcessingRules.Enabled Or allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionStop)

                            rtfExRuleAsText.SelectedText = _
                                "stop processing more rules on this message"

                            ' *** Once Action has been added, make sure that it logically
                            ' *** joins with the next entry in the Rules
                            bNeedToLogicalJoin = True
                        End If

                        olStopProcessingRules = Nothing

                    Case Outlook.OlRuleActionType.olRuleActionTemplate
                        If Not allActionsWanted Then
                            If m_olRule.RuleType() = Outlook.OlRuleType.olRuleReceive Then
                                ' *** 04/01/10
                                m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionTemplate)

                                rtfExRuleAsText.SelectedText = "reply using the specified template"
                                bNeedToLogicalJoin = True
                            End If
                        End If

                    ' An action type Outlook does not classify is still shown as plain text and
                    ' recorded in m_allowableActions, with no rule-type check.
                    Case Outlook.OlRuleActionType.olRuleActionUnknown
                        If Not allActionsWanted Then
                            ' *** 04/01/10
                            m_allowableActions.Add(Outlook.OlRuleActionType.olRuleActionUnknown)

                            rtfExRuleAsText.SelectedText = _
                "unrecognized action"
                            bNeedToLogicalJoin = True
                        End If

                End Select
            End If

        Next

        ' *** If a rule was entered, then make sure there is a Hard Line Break
        ' *** at the end of the insertion.
        If bNeedToLogicalJoin Then
            ' A closing line break is written only when the last processed action wrote text, so
            ' whatever is inserted next at the selection begins on a new line.
            rtfExRuleAsText.SelectedText = vbCrLf
        End If

        ' *** No Error, so indicate Success
        Return True

' Bail is reached only from the error handler, because the normal path has already returned True.
Bail:
        Exit Function

' The handler shows the error description in a message box titled with the method's qualified
' name. It then leaves through Bail, so the function returns the False set at the start.
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, _
            "PowerRulesManager.CPowerRule.ActionsAsRTF")
        GoTo Bail

    End Function

#End Region

End Class
