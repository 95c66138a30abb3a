' Renders an Outlook rule's conditions as readable text with clickable links in a RichTextBoxEx,
' and records which condition types it rendered in m_allowableConditions. ConditionsAsRTF walks
' the rule's Conditions collection in index order and dispatches on each item's ConditionType. It
' reads the matching typed condition through the named property of the RuleConditions object.
' Editable values become links tagged "Condition::<kind>::<condition type name>::<value>", where
' the value is "New" when nothing is set or when every condition is requested as a template. The
' bRC flag passes between loop iterations whether the previous condition wrote text, which decides
' where separators go. Option Compare Text makes string tests such as the empty EntryID and "None"
' checks case-insensitive.
Option Compare Text

Imports System.Diagnostics.Debug

Imports RichTextBoxLinks
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class CPowerRule
  Implements Outlook.Rule

  ''' <summary>
  ''' Writes at the current selection of rtfExRuleAsText, so the text follows whatever the caller
  ''' already put there. With allConditionsWanted False, only enabled conditions are rendered, as
  ''' one "if ... and ..." clause holding their current values. With True, each condition that
  ''' supports it is listed on its own line as a placeholder link ending in "New", whatever its
  ''' Enabled state, and fixed-wording types are left out. Returns True on completion.
  ''' </summary>
  Public Function ConditionsAsRTF( _
      ByVal rtfExRuleAsText As RichTextBoxEx, _
      Optional ByVal allConditionsWanted As Boolean = False) _
    As Boolean
    ' Any runtime error, including a failed COM call on a condition, jumps to the handler at the
    ' end. Text already inserted stays in the box, and the function falls out of its body
    ' returning the Boolean default False.
    On Error GoTo CRule_ConditionsAsRTFErr
    Dim bRC As Boolean
    Dim oField As Outlook.OlRuleConditionType
    Dim i As Integer
    Dim c As Outlook.RuleCondition
    Dim oConditionCategory As Outlook.RuleCondition
    Dim nConditions As Integer
    Dim oRuleConditions As Outlook.RuleConditions
    Dim cAccount As Outlook.AccountRuleCondition
    Dim cSenderInAddressList As Outlook.SenderInAddressListRuleCondition
    Dim cSentToList As Outlook.ToOrFromRuleCondition
    Dim cFrom As Outlook.ToOrFromRuleCondition
    Dim cRssFeed As Outlook.FromRssFeedRuleCondition
    Dim oConditionAnyRssFeed As Outlook.RuleCondition
    Dim cImportance As Outlook.ImportanceRuleCondition
    Dim sImportance As String
    Dim cAddressRule As Outlook.AddressRuleCondition
    Dim cTextOrig As Outlook.TextRuleCondition
    Dim cTextSentence As Outlook.TextRuleCondition
    Dim cSubject As Outlook.TextRuleCondition
    Dim cTextHeader As Outlook.TextRuleCondition
    Dim cCategoryRule As Outlook.CategoryRuleCondition
    Dim cFormName As Outlook.FormNameRuleCondition
    Dim cAttachment As Outlook.RuleCondition
    Dim oConditionMeeting As Outlook.RuleCondition
    Dim oConditionNotTo As Outlook.RuleCondition
    Dim oConditionOnlyToMe As Outlook.RuleCondition
    Dim oConditionCC As Outlook.RuleCondition
    Dim oConditionToMe As Outlook.RuleCondition
    Dim toOrCc As Outlook.RuleCondition

    Dim oRecipient As Outlook.Recipient
    Dim sRecipient As String
    Dim sRecipientEntryID As String
    Dim colRecipients As Outlook.Recipients
    Dim sSubConditionTmp As String
    Dim sTextDisplay As String
    Dim sTextData As String()
    Dim oAddressList As Object
    Dim sAddressListName As String
    Dim j As Integer

    Dim sRuleCondition As String = ""

    ' Conditions is a COM collection indexed from 1. Its count is read once, before anything is
    ' written, and bounds the loop below.
    oRuleConditions = m_olRule.Conditions
    nConditions = oRuleConditions.Count
    bRC = False
    ' The collection is rebuilt on every call, so after return it holds only the types rendered in
    ' this pass, in the order the loop meets them. The LocalMachineOnly and Unknown branches never
    ' add to it.
    m_allowableConditions = Nothing
    m_allowableConditions = New Collection
    'add to conditions collection

    If (Not allConditionsWanted) AndAlso (EnabledConditionsList(Nothing).Count > 0) Then
      ' The "if " lead-in is written only in the enabled-only mode, and only when
      ' EnabledConditionsList reports at least one entry. The all-conditions listing has no
      ' lead-in.
      rtfExRuleAsText.SelectedText = "if "
    End If

    For i = 1 To nConditions

      ' c is used only for ConditionType and Enabled. Each branch then fetches its typed condition
      ' through the matching property of oRuleConditions, because the generic RuleCondition lacks
      ' type-specific members such as Text, Recipients or Account.
      c = oRuleConditions(i)

      ' In enabled-only mode, disabled conditions are skipped here. That is why branches that test
      ' only allConditionsWanted = False still render only enabled conditions.
      If (c.Enabled) Or (allConditionsWanted = True) Then

        ' The separator is written before the branch below decides whether this condition renders,
        ' so it depends only on bRC from the previous iteration. " and " plus a line break joins
        ' clauses of one sentence, while a bare line break puts each listed condition on its own
        ' line.
        If (bRC = True) Then
          If (allConditionsWanted = False) Then
            rtfExRuleAsText.SelectedText = " and " & vbCrLf
          Else
            rtfExRuleAsText.SelectedText = vbCrLf
          End If
        End If

        ' Cleared here and set to True only by a branch that writes text. The next iteration and
        ' the final line break read it to learn whether this condition produced output.
        bRC = False

        If c.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
          cAccount = oRuleConditions.Account
          oField = cAccount.ConditionType

          If cAccount.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionAccount)
            rtfExRuleAsText.SelectedText = "the account is "
            ' A condition with no account, or the listing mode, gets an "account" placeholder
            ' tagged "New". Otherwise the account's display name serves as both the link text and
            ' the tag value.
            If (cAccount.Account Is Nothing) Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("account", "Condition::Account::" & oField.ToString & "::New")
            Else
              rtfExRuleAsText.InsertLink(cAccount.Account.DisplayName, "Condition::Account::" & oField.ToString & "::" & cAccount.Account.DisplayName)
            End If
            bRC = True
          End If
          cAccount = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
          oConditionCategory = oRuleConditions.AnyCategory
          If oConditionCategory.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionAnyCategory)
            rtfExRuleAsText.SelectedText = "the message has any category"
            bRC = True
          End If
          oConditionCategory = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
          cTextOrig = oRuleConditions.Body
          oField = cTextOrig.ConditionType

          If cTextOrig.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionBody)
            rtfExRuleAsText.SelectedText = "the body contains "
            sTextData = cTextOrig.Text
            ' Text-style conditions share one pattern. A Nothing Text array, or the listing mode,
            ' gives a "text" placeholder; otherwise FetchTextFromList builds one display string
            ' that is both link text and tag value. For a body condition the tag is
            ' "Condition::Text::olConditionBody::" followed by that string, since oField.ToString
            ' yields the enum member name.
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("text", _
                                         "Condition::Text::" & oField.ToString & "::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Text::" & _
                                         oField.ToString & _
                                         "::" & sTextDisplay)
            End If
            bRC = True
          End If
          cTextOrig = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
          ' Same as the body branch except for the wording; its tag differs only in the type name,
          ' olConditionBodyOrSubject.
          cTextSentence = oRuleConditions.BodyOrSubject
          oField = cTextSentence.ConditionType

          If cTextSentence.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionBodyOrSubject)
            rtfExRuleAsText.SelectedText = "the body or subject contains "
            sTextData = cTextSentence.Text
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("text", _
                                         "Condition::Text::" & oField.ToString & "::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Text::" & _
                                         oField.ToString & _
                                         "::" & sTextDisplay)
            End If
            bRC = True
          End If
          cTextSentence = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
          cCategoryRule = oRuleConditions.Category
          oField = cCategoryRule.ConditionType

          If cCategoryRule.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionCategory)
            rtfExRuleAsText.SelectedText = "the message has these categories: "
            sTextData = cCategoryRule.Categories
            ' The category list follows the text pattern but uses the kind "Categories", so its
            ' tag is told apart from free-text conditions.
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then

              rtfExRuleAsText.InsertLink("categories", _
                                         "Condition::Categories::" & oField.ToString & "::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Categories::" & _
                                         oField.ToString & _
                                         "::" & sTextDisplay)
            End If
            bRC = True
          End If
          cCategoryRule = Nothing

        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
          ' Flag-only conditions such as this one carry no value to edit, so they are written as
          ' plain text with no link.
          oConditionCC = oRuleConditions.CC
          If oConditionCC.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionCc)
            rtfExRuleAsText.SelectedText = "the message has my name in the CC field"
            bRC = True
          End If
          oConditionCC = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
          ' Date range, flagged-for-action, other machine, property, sensitivity and size range
          ' are rendered as fixed wording without their settings. They are omitted entirely from
          ' the all-conditions listing, so in that mode they never reach m_allowableConditions.
          If ((allConditionsWanted = False)) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionDateRange)
            rtfExRuleAsText.SelectedText = "the message was received in a specified time period"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
          If (allConditionsWanted = False) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionFlaggedForAction)
            rtfExRuleAsText.SelectedText = "the message is flagged for the specified action"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
          ' The form name array goes through the same FetchTextFromList path as the text
          ' conditions, under the kind "Form".
          cFormName = oRuleConditions.FormName
          oField = cFormName.ConditionType
          If cFormName.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionFormName)
            rtfExRuleAsText.SelectedText = "the message uses the form "
            sTextData = cFormName.FormName
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("form", _
                                         "Condition::Form::" & _
                                         oField.ToString & "::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Form::" & _
                                         oField.ToString & _
                                         "::" & sTextDisplay)
            End If
            bRC = True
          End If
          cFormName = Nothing


        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
          cFrom = oRuleConditions.From
          oField = cFrom.ConditionType
          sRecipient = ""
          sRecipientEntryID = ""
          ' Sender-related conditions are rendered only for receive rules. On any other rule type
          ' this branch writes nothing and records nothing, even when the condition is enabled.
          If (cFrom.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionFrom)
            sSubConditionTmp = ""
            colRecipients = cFrom.Recipients

            rtfExRuleAsText.SelectedText = "the sender is "
            ' Recipients are joined in collection order: display names with " or ", and
            ' identifiers with "::". Each identifier is the EntryID, or the Name when EntryID is
            ' empty. Recipients R1 and R2 with EntryIDs "E1" and "" give link text "R1 or R2" and
            ' tag "Condition::Recipient::olConditionFrom::E1::R2". Each extra recipient adds one
            ' more "::" field to the tag.
            If (colRecipients IsNot Nothing) Then
              For j = 1 To colRecipients.Count
                If (j > 1) Then
                  sRecipient = sRecipient & " or "
                  sRecipientEntryID = sRecipientEntryID & "::"
                End If
                oRecipient = colRecipients(j)
                sRecipient = sRecipient & oRecipient.Name
                If (oRecipient.EntryID = "") Then
                  sRecipientEntryID = sRecipientEntryID & oRecipient.Name
                Else
                  sRecipientEntryID = sRecipientEntryID & oRecipient.EntryID
                End If
              Next

            End If
            ' An empty Recipients collection leaves sRecipient empty and falls to the "sender"
            ' placeholder, just as a missing collection does.
            If (sRecipient = "") Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("sender", _
                                         "Condition::Recipient::" & oField.ToString & "::New")
            Else
              rtfExRuleAsText.InsertLink(sRecipient, _
                                         "Condition::Recipient::" & oField.ToString & "::" & _
                             sRecipientEntryID)
            End If
            bRC = True
          End If
          cFrom = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
          oConditionAnyRssFeed = oRuleConditions.FromAnyRSSFeed
          If (oConditionAnyRssFeed.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionFromAnyRssFeed)
            rtfExRuleAsText.SelectedText = "the message is from any RSS feed"
            bRC = True
          End If
          oConditionAnyRssFeed = Nothing

        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
          cRssFeed = oRuleConditions.FromRssFeed
          ' Unlike its neighbours, this branch tests the condition's own Enabled flag and excludes
          ' the listing mode. It writes the feed names from FetchTextFromList as plain text rather
          ' than as a link.
          If (cRssFeed.Enabled = True) And (allConditionsWanted = False) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionFromRssFeed)
            sTextData = cRssFeed.FromRssFeed
            rtfExRuleAsText.SelectedText = "the message is from these RSS feeds: " & FetchTextFromList(sTextData, False)
            bRC = True
          End If
          cRssFeed = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
          cAttachment = oRuleConditions.HasAttachment
          If cAttachment.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionHasAttachment)
            rtfExRuleAsText.SelectedText = "the message has an attachment"
            bRC = True
          End If
          cAttachment = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
          cImportance = oRuleConditions.Importance
          oField = cImportance.ConditionType
          If cImportance.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionImportance)
            ' Importance is mapped to a display word. Any value other than Low, Normal or High
            ' keeps "None" and is shown as the "importance" placeholder.
            sImportance = "None"
            If (cImportance.Importance = Outlook.OlImportance.olImportanceLow) Then
              sImportance = "Low"
            ElseIf (cImportance.Importance = Outlook.OlImportance.olImportanceNormal) Then
              sImportance = "Normal"
            ElseIf (cImportance.Importance = Outlook.OlImportance.olImportanceHigh) Then
              sImportance = "High"
            End If
            rtfExRuleAsText.SelectedText = "the message has "
            If (sImportance = "None") Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("importance", _
                                         "Condition::Importance::" & oField.ToString & _
                                         "::New")
            Else
              ' The link text is the short word, but the tag ends in the enum member name. A High
              ' condition shows "High" with a tag ending "::olImportanceHigh".
              rtfExRuleAsText.InsertLink(sImportance, _
                                         "Condition::Importance::" & oField.ToString & _
                                         "::" & cImportance.Importance.ToString)
            End If
            ' The closing words follow either link, so the clause reads "the message has High
            ' level of importance".
            rtfExRuleAsText.SelectedText = " level of importance"
            bRC = True
          End If
          cImportance = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
          ' Local-machine-only conditions produce no text in either mode and leave bRC False. The
          ' next condition therefore adds no further separator.
          If (allConditionsWanted = False) Then
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
          oConditionMeeting = oRuleConditions.MeetingInviteOrUpdate
          If oConditionMeeting.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate)
            rtfExRuleAsText.SelectedText = "the message is a meeting item or update"
            bRC = True
          End If
          oConditionMeeting = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
          cTextHeader = oRuleConditions.MessageHeader
          oField = cTextHeader.ConditionType
          If cTextHeader.Enabled = True Or (allConditionsWanted = True) Then
            ' The receive-rule test is nested inside the enabled test here. The effect matches the
            ' combined test in the sender branches: nothing is written or recorded for other rule
            ' types.
            If (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
              m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionMessageHeader)
              rtfExRuleAsText.SelectedText = "the message header contains "
              sTextData = cTextHeader.Text
              If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
                rtfExRuleAsText.InsertLink("text", _
                                           "Condition::Text::" & oField.ToString & "::New")
              Else
                sTextDisplay = FetchTextFromList(sTextData, False)
                rtfExRuleAsText.InsertLink(sTextDisplay, _
                                           "Condition::Text::" & _
                                           oField.ToString & "::" & sTextDisplay)
              End If
              bRC = True
            End If
          End If
          cTextHeader = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
          ' The "me" conditions (NotTo, OnlyToMe, ToMe, ToOrCc) are plain flags. Like the sender
          ' conditions, they are shown only on receive rules.
          oConditionNotTo = oRuleConditions.NotTo
          If (oConditionNotTo.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionNotTo)
            rtfExRuleAsText.SelectedText = "the message does not have my name in the To field"
            bRC = True
          End If
          oConditionNotTo = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
          oConditionOnlyToMe = oRuleConditions.OnlyToMe
          If (oConditionOnlyToMe.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionOnlyToMe)
            rtfExRuleAsText.SelectedText = "the message is only to me"
            bRC = True
          End If
          oConditionOnlyToMe = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
          ' The out-of-office condition joins the fixed-wording group. It is shown only outside
          ' the listing mode and only for receive rules.
          If ((allConditionsWanted = False) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive)) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionOOF)
            rtfExRuleAsText.SelectedText = "the message is an out of office message"
            bRC = True
          End If

        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
          If (allConditionsWanted = False) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionOtherMachine)
            rtfExRuleAsText.SelectedText = "this rule can only run on a specific machine that is not this one"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
          If (allConditionsWanted = False) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionProperty)
            rtfExRuleAsText.SelectedText = "the document property is exactly, contains, or does not contain specified properties"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
          cAddressRule = oRuleConditions.RecipientAddress
          oField = cAddressRule.ConditionType
          If cAddressRule.Enabled = True Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionRecipientAddress)
            rtfExRuleAsText.SelectedText = "the recipient address contains "
            sTextData = cAddressRule.Address
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
              ' Recipient and sender address conditions both use the kind "Text", so "(Recipient)"
              ' or "(Sender)" is appended to the type name to keep their tags distinct. An example
              ' is "Condition::Text::olConditionRecipientAddress(Recipient)::New".
              rtfExRuleAsText.InsertLink("text", _
                                         "Condition::Text::" & oField.ToString & "(Recipient)::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Text::" & oField.ToString & "(Recipient)::" & sTextDisplay)
            End If
            bRC = True
          End If
          cAddressRule = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
          cAddressRule = oRuleConditions.SenderAddress
          oField = cAddressRule.ConditionType
          If (cAddressRule.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSenderAddress)
            rtfExRuleAsText.SelectedText = "the sender address contains "
            sTextData = cAddressRule.Address
            If (sTextData Is Nothing) Or (allConditionsWanted = True) Then
              ' Same pattern as the recipient address branch, with the "(Sender)" suffix and the
              ' receive-rule restriction of the other sender conditions.
              rtfExRuleAsText.InsertLink("text", _
                                         "Condition::Text::" & oField.ToString & "(Sender)::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Text::" & oField.ToString & "(Sender)::" & sTextDisplay)
            End If
            bRC = True
          End If
          cAddressRule = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
          cSenderInAddressList = oRuleConditions.SenderInAddressList
          oField = cSenderInAddressList.ConditionType
          If (cSenderInAddressList.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSenderInAddressBook)
            rtfExRuleAsText.SelectedText = "the sender is in the address list specified by "
            ' AddressList is held as Object and tested for Nothing before the cast below, so an
            ' unset list takes the placeholder path without the cast running.
            oAddressList = cSenderInAddressList.AddressList
            If (oAddressList Is Nothing) Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("address list", _
                                         "Condition::AddressList::" & _
                                         oField.ToString & "::New")
            Else
              ' AddressList comes back as a single AddressList. Its name serves as both the link
              ' text and the tag value.
              sAddressListName = CType(oAddressList, Outlook.AddressList).Name
              rtfExRuleAsText.InsertLink(sAddressListName, _
                                         "Condition::AddressList::" & oField.ToString & _
                                         "::" & sAddressListName)
            End If
            bRC = True
          End If
          cSenderInAddressList = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
          If (allConditionsWanted = False) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSensitivity)
            rtfExRuleAsText.SelectedText = "the message is marked with the specified level of sensitivity"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
          cSentToList = oRuleConditions.SentTo
          oField = cSentToList.ConditionType
          If (cSentToList.Enabled = True) Or (allConditionsWanted = True) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSentTo)
            sSubConditionTmp = ""
            sRecipient = ""
            sRecipientEntryID = ""
            colRecipients = cSentToList.Recipients
            rtfExRuleAsText.SelectedText = "the sent to recipients (To or CC) are: "
            ' Unlike the From branch, an empty or missing collection is tested before the loop, so
            ' names are joined only when at least one recipient exists. The joining and the
            ' EntryID-or-Name fallback match the From branch, with olConditionSentTo as the type
            ' name.
            If (colRecipients Is Nothing OrElse colRecipients.Count = 0) OrElse (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("recipients", _
                                         "Condition::Recipient::" & _
                                         oField.ToString & "::New")
            Else
              For j = 1 To colRecipients.Count
                If (j > 1) Then
                  sRecipient = sRecipient & " or "
                  sRecipientEntryID = sRecipientEntryID & "::"
                End If
                oRecipient = colRecipients(j)
                sRecipient = sRecipient & oRecipient.Name

                If (oRecipient.EntryID = "") Then
                  sRecipientEntryID = sRecipientEntryID & oRecipient.Name
                Else
                  sRecipientEntryID = sRecipientEntryID & oRecipient.EntryID
                End If
              Next

              ' The link text lists names while the tag lists identifiers. A tag for three
              ' recipients carries three "::"-separated values after the type name.
              rtfExRuleAsText.InsertLink(sRecipient, _
                                         "Condition::Recipient::" & _
                                         oField.ToString & "::" & _
                                         sRecipientEntryID)
            End If
            bRC = True
          End If
          cSentToList = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
          If (allConditionsWanted = False) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSizeRange)
            rtfExRuleAsText.SelectedText = "the message has a certain size"
            bRC = True
          End If
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
          cSubject = oRuleConditions.Subject
          oField = cSubject.ConditionType
          If cSubject.Enabled = True Or (allConditionsWanted = True) Then
            ' Here the wording is written before the type is recorded, the reverse of the other
            ' branches. Both happen before the link, so the result is the same.
            rtfExRuleAsText.SelectedText = "the subject contains "
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionSubject)
            sTextData = cSubject.Text

            If sTextData Is Nothing Or (allConditionsWanted = True) Then
              rtfExRuleAsText.InsertLink("text", _
                                         "Condition::Text::" & oField.ToString & "::New")
            Else
              sTextDisplay = FetchTextFromList(sTextData, False)
              rtfExRuleAsText.InsertLink(sTextDisplay, _
                                         "Condition::Text::" & _
                                         oField.ToString & "::" & sTextDisplay)
            End If
            bRC = True
          End If
          cSubject = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
          oConditionToMe = oRuleConditions.ToMe
          If (oConditionToMe.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionTo)
            rtfExRuleAsText.SelectedText = "the message is sent to me"
            bRC = True
          End If
          oConditionToMe = Nothing
        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then

          toOrCc = oRuleConditions.ToOrCc
          If (toOrCc.Enabled = True Or allConditionsWanted = True) AndAlso (m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive) Then
            m_allowableConditions.Add(Outlook.OlRuleConditionType.olConditionToOrCc)
            rtfExRuleAsText.SelectedText = "the message has my name in the To or CC field"
            bRC = True
          End If
          toOrCc = Nothing

        ElseIf c.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
          ' Unknown conditions are described only outside the listing mode and are never added to
          ' m_allowableConditions.
          If (allConditionsWanted = False) Then
            rtfExRuleAsText.SelectedText = "unrecognized condition"
            bRC = True
          End If
        End If
      End If
    Next
    ' A final line break follows only when the last iteration rendered something.
    If bRC Then
      rtfExRuleAsText.SelectedText = vbCrLf
    End If

    ' Returning here skips the handler below, so the label is reached only through On Error.
    Return True
CRule_ConditionsAsRTFErr:
    ' The message shows Err.Description and the method's qualified name. The function then ends
    ' without an explicit return, so the caller receives False.
    YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ConditionsAsRTF")
  End Function

End Class
