' Turns the enabled conditions of the wrapped Outlook rule (m_olRule) into one English sentence,
' compares condition sets by type, and checks whether a recipient is already in a recipient
' collection. ConditionsAsText walks m_olRule.Conditions in order and adds a phrase for each
' enabled condition, joined by " and ". For sender and sent-to conditions it also adds each
' recipient's SMTP address to m_contactsList as a side effect. Every method uses On Error GoTo: a
' failure shows a message box through CYSUtil and returns a fallback value instead of raising.
' Option Compare Text makes every string = and <> in this file ignore case.
Option Compare Text

#Region "Imports"
Imports System.IO
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel
Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook

#End Region

Namespace PowerRulesManagerShared
   Partial Public Class CPowerRule
      Implements Outlook.Rule

#Region "Data Members"


#End Region


#Region "Members"

#Region "General"
      ''' <summary>
      ''' Scans the 1-based Outlook Recipients collection for an entry whose Name and Address both
      ''' equal the given recipient's, ignoring case because of Option Compare Text. An empty
      ''' collection skips the loop and returns False.
      ''' </summary>
      Private Function IsOnRecipientList(ByVal theGivenRecipient As Outlook.Recipient, ByVal theOriginalRecipientList As Outlook.Recipients) As Boolean
         ' Any COM failure while reading Count, Item, Name or Address jumps to ErrHandler below.
         On Error GoTo ErrHandler

         Dim bIsOnList As Boolean = False

         For iCounter As Integer = 1 To theOriginalRecipientList.Count
            Dim theOriginalRecipient As Outlook.Recipient = theOriginalRecipientList.Item(iCounter)
            If theOriginalRecipient.Name = theGivenRecipient.Name Then
               ' A matching display name alone is not enough, so two entries called "Sales" with
               ' different addresses count as different recipients.
               If theOriginalRecipient.Address = theGivenRecipient.Address Then
                  bIsOnList = True
                  GlobalShared.WriteToLog("IsOnRecipientList", "Found " & theGivenRecipient.Name & " already on the list of recipients")
                  ' Stops at the first match, so the log line is written at most once per call.
                  Exit For
               End If
            End If
            ' Drops the reference to a non-matching recipient before the next item is read. A
            ' matched item leaves through Exit For and skips this line.
            theOriginalRecipient = Nothing
         Next

         ' Returns here so the normal path never falls into the error handler below.
         Return bIsOnList

ErrHandler:
         CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.IsOnRecipientList")
         ' Returns bIsOnList as it was when the error happened. If the log write fails after a
         ' match, the result is still True.
         Return bIsOnList
      End Function

#End Region

#Region "ActionsAsText"

      ''' <summary>
      ''' Returns bool if two RuleConditions objects hold identical conditions
      ''' Remember, don't compare the text strings because corresponding keywords
      ''' to rules can change between Outlook versions as hard coded into Outlook.
      ''' </summary>
      ''' <remarks>No corresponding C++ function.  New.</remarks>
      Public Function AreConditionsIdentical(ByVal theGivenConditions As Outlook.RuleConditions) As Boolean
         ' Compares only the ordered condition types, never their parameters. "subject contains A"
         ' and "subject contains B" therefore count as identical. Errors return False.
         On Error GoTo ErrHandler

         Dim bRetVal As Boolean = False
         Dim olTypeRule As Outlook.OlRuleConditionType
         Dim olTypeRule2 As Outlook.OlRuleConditionType
         Dim iCounter As Integer

         'First check count to ensure same number of enabled conditions between 2 rules
         Dim colMyEnabledConditions As Collection(Of Object) = EnabledConditionsList(Nothing)
         ' This rule's own list comes from passing Nothing, and the other rule's list from passing
         ' the given conditions. Both lists are compared item by item below.
         Dim colGivenEnabledConditions As Collection(Of Object) = EnabledConditionsList(theGivenConditions)

         ' If the counts differ, bRetVal stays False and the method skips straight to the final
         ' Return without comparing any items.
         If colMyEnabledConditions.Count = colGivenEnabledConditions.Count Then
            bRetVal = True 'Assume True unless find otherwise
            ' Collection(Of Object) is 0-based, unlike the Outlook collections. Pairs are compared
            ' by position, so [Subject, From] against [From, Subject] returns False even though
            ' the same types appear.
            For iCounter = 0 To colMyEnabledConditions.Count - 1
               ' Each stored Object is converted to the condition-type enum when assigned, so a
               ' non-numeric item would raise and land in ErrHandler.
               olTypeRule = colMyEnabledConditions.Item(iCounter)
               olTypeRule2 = colGivenEnabledConditions.Item(iCounter)
               If olTypeRule <> olTypeRule2 Then
                  bRetVal = False
                  Exit For
               End If
            Next
            ' Reached only when the counts match. It returns True unless some position held
            ' different types.
            Return bRetVal
         End If

         Return bRetVal

ErrHandler:
         CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreConditionsIdentical")
         ' An error returns False, so a comparison that fails is treated as "not identical".
         Return False
      End Function

#Region "Specializing for off list action"
      '''<summary>
      ''' Returns a string version of what the rule conditions are
      ''' </summary>
      ''' <returns>string</returns>
      ''' <remarks>No corresponding C++ function.  New.  
      ''' SEE THE C++ Code when need to make enhancements to this.
      ''' </remarks>
      Public Function ConditionsAsText() As String
         ' Builds the description in sToMerge by checking each condition type against a fixed
         ' chain of ElseIf branches. A rule with no enabled conditions returns an empty string.
         On Error GoTo ErrHandler

         ' sReturnValue is never changed, so the error handler returns an empty string and throws
         ' away any partial text already in sToMerge.
         Dim sReturnValue As String = ""
         Dim sToMerge As String = ""
         Dim sNumConditions As String
         Dim sAnd As String
         Dim iCounter As Integer
         Dim iRecipientCounter As Integer
         Dim theRecipients As Outlook.Recipients
         Dim theCurrentRecipient As Outlook.Recipient
         Dim sNamesCommaSeparated As String

         Dim olTheRules As Outlook.RuleConditions = m_olRule.Conditions
         ' The count is held as a string and converted back with CInt at the loop head. The loop
         ' bounds are therefore the Outlook count, read once.
         sNumConditions = olTheRules.Count
         Dim theParams() As String
         Dim sText As String
         Dim sRetValue As String


         'FOR NOW:
         sAnd = ""

         'Now do a FOR loop to string it together with AND or longhand if missing the relevent enum 
         For iCounter = 1 To CInt(sNumConditions)
            ' Outlook's RuleConditions is 1-based, so items run from 1 to Count.
            Dim olCurrentCondition As Outlook.RuleCondition = olTheRules.Item(iCounter)
            ' Disabled conditions add nothing. They also do not switch on the " and " separator.
            If olCurrentCondition.Enabled = True Then

               ' The separator turns on once any phrase has been added and stays " and " for the
               ' rest of the loop. For example, enabled Subject then HasAttachment gives "subject
               ' contains X and message has an attachment", with no leading "and".
               If sToMerge <> "" Then 'On the first loop this is false, otherwise, every loop IS true
                  sAnd = " and "
               End If

               ' Most branches fetch the typed condition from its own RuleConditions property
               ' rather than using olCurrentCondition, so they can read its parameters. They check
               ' Enabled again on that typed object.
               If olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                  Dim olTypeRule As Outlook.AccountRuleCondition = olTheRules.Account
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "account name is " & olTypeRule.Account.DisplayName
                  End If
                  ' Each typed condition is set to Nothing once its text is added, dropping the
                  ' COM reference before the next item.
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.AnyCategory
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "has a category"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody) Then
                  Dim olTypeRule As Outlook.TextRuleCondition = olTheRules.Body
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Text
                     ' Every branch whose parameters come as a string array (text, categories,
                     ' form names, RSS feeds, addresses) turns it into text through
                     ' FetchTextFromList with False as the second argument.
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "body contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject) Then
                  Dim olTypeRule As Outlook.TextRuleCondition = olTheRules.BodyOrSubject
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Text
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "body or subject contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory) Then
                  Dim olTypeRule As Outlook.CategoryRuleCondition = olTheRules.Category
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Categories
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "has these categories: " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.CC
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "has my name in the CC field"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange) Then
                  ' Date range, flagged, local machine, out of office, other machine, property,
                  ' sensitivity, size range and unknown add a fixed phrase. These branches read no
                  ' parameters and do no second Enabled check.
                  sToMerge = sToMerge & sAnd & "message was received in a specified time period"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction) Then
                  sToMerge = sToMerge & sAnd & "message is flagged for the specified action"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName) Then
                  Dim olTypeRule As Outlook.FormNameRuleCondition = olTheRules.FormName
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.FormName
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "message uses the form " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom) Then
                  Dim olTypeRule As Outlook.ToOrFromRuleCondition = olTheRules.From
                  If olTypeRule.Enabled Then
                     'Use its recipients collection
                     Dim sNamesCommaSeparatedFrom As String = ""
                     ' Sender names are joined with " or " in collection order. Recipients named A
                     ' and B produce "sender is A or B".
                     theRecipients = olTypeRule.Recipients
                     For iRecipientCounter = 1 To theRecipients.Count
                        If iRecipientCounter > 1 Then
                           sNamesCommaSeparatedFrom = sNamesCommaSeparatedFrom & " or "
                        End If
                        theCurrentRecipient = theRecipients.Item(iRecipientCounter)
                        sNamesCommaSeparatedFrom = sNamesCommaSeparatedFrom & theCurrentRecipient.Name
                        ' Besides the text, each sender's SMTP address goes into m_contactsList.
                        ' Every call to this method adds them again, and the SentTo branch below
                        ' does the same.
                        Dim tempSmtpAddress1 As String = GetRecipientSMTPAddress(theCurrentRecipient)
                        m_contactsList.Add(tempSmtpAddress1)
                     Next
                     sToMerge = sToMerge & sAnd & "sender is " & sNamesCommaSeparatedFrom
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.FromAnyRSSFeed
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message is from any RSS feed"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed) Then
                  Dim olTypeRule As Outlook.FromRssFeedRuleCondition = olTheRules.FromRssFeed
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.FromRssFeed
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "message is from these RSS feeds: " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.HasAttachment
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message has an attachment"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance) Then
                  Dim olTypeRule As Outlook.ImportanceRuleCondition = olTheRules.Importance
                  If olTypeRule.Enabled Then
                     ' Importance.ToString() gives the enum member's name, such as
                     ' olImportanceHigh, rather than a friendly word.
                     sToMerge = sToMerge & sAnd & "message has " & olTypeRule.Importance.ToString() & " level of importance"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly) Then
                  sToMerge = sToMerge & sAnd & "rule can only run on this machine"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.MeetingInviteOrUpdate
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message is a meeting item or update"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader) Then
                  Dim olTypeRule As Outlook.TextRuleCondition = olTheRules.MessageHeader
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Text
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "message header contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.NotTo
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message does not have my name in the To field"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.OnlyToMe
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message is only to me"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF) Then
                  sToMerge = sToMerge & sAnd & "message is an out of office message"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine) Then
                  sToMerge = sToMerge & sAnd & "this rule can only run on a specific machine that is not this one"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty) Then
                  sToMerge = sToMerge & sAnd & "document property is exactly, contains, or does not contain specified properties"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress) Then
                  Dim olTypeRule As Outlook.AddressRuleCondition = olTheRules.RecipientAddress
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Address
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "recipient address contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress) Then
                  Dim olTypeRule As Outlook.AddressRuleCondition = olTheRules.SenderAddress
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Address
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "sender address contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook) Then
                  Dim olTypeRule As Outlook.SenderInAddressListRuleCondition = olTheRules.SenderInAddressList
                  If olTypeRule.Enabled Then
                     Dim olTheList As Object
                     ' The address list is held as Object and handed to
                     ' FetchAddressListNamesFromList. Its text is reused through sRetValue.
                     olTheList = olTypeRule.AddressList

                     sRetValue = FetchAddressListNamesFromList(olTheList)

                     sToMerge = sToMerge & sAnd & "sender is in the address list specified by " & sRetValue
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity) Then
                  'no conditions apply
                  sToMerge = sToMerge & sAnd & "message is marked with the specified level of sensitivity"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo) Then
                  'SENTTO is the name that Outlook calls TO or CC.
                  'I had made up "To or CC" for the line below to give an english translation (person wanted, from the UI, not ini file)
                  'but will use only the outlook UI name to be consistent (use the words above)
                  Dim olTypeRule As Outlook.ToOrFromRuleCondition = olTheRules.SentTo
                  ' Follows the same pattern as the From branch: names joined with " or ", and
                  ' each recipient's SMTP address added to m_contactsList.
                  If olTypeRule.Enabled Then
                     'Use its recipients collection
                     Dim sNamesCommaSeparatedCCorTO As String = ""

                     theRecipients = olTypeRule.Recipients
                     For iRecipientCounter = 1 To theRecipients.Count
                        If iRecipientCounter > 1 Then
                           sNamesCommaSeparatedCCorTO = sNamesCommaSeparatedCCorTO & " or "
                        End If
                        theCurrentRecipient = theRecipients.Item(iRecipientCounter)
                        sNamesCommaSeparatedCCorTO = sNamesCommaSeparatedCCorTO & theCurrentRecipient.Name
                        Dim tempSmtpAddress As String = GetRecipientSMTPAddress(theCurrentRecipient)
                        m_contactsList.Add(tempSmtpAddress)
                     Next
                     sToMerge = sToMerge & sAnd & "sent to recipients (To or CC): " & sNamesCommaSeparatedCCorTO
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange) Then
                  sToMerge = sToMerge & sAnd & "message has a certain size"
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject) Then
                  Dim olTypeRule As Outlook.TextRuleCondition = olTheRules.Subject
                  If olTypeRule.Enabled Then
                     theParams = olTypeRule.Text
                     sText = FetchTextFromList(theParams, False)
                     sToMerge = sToMerge & sAnd & "subject contains " & sText
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.ToMe
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message is sent to me"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc) Then
                  Dim olTypeRule As Outlook.RuleCondition = olTheRules.ToOrCc
                  If olTypeRule.Enabled Then
                     sToMerge = sToMerge & sAnd & "message has my name in the To or CC field"
                  End If
                  olTypeRule = Nothing
               ElseIf (olCurrentCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown) Then
                  ' A condition Outlook reports as unknown still adds a phrase, so the sentence
                  ' shows that something was there.
                  sToMerge = sToMerge & sAnd & "unrecognized rule"
               End If
            End If
         Next
         ' Normal exit, placed before ErrHandler so the handler runs only after a failure.
         Return sToMerge
ErrHandler:
         CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ConditionsAsText")
         ' After any error the caller gets an empty string, the same value a rule with no enabled
         ' conditions returns. The two cases cannot be told apart from the result.
         Return sReturnValue

      End Function 'ConditionsAsText
#End Region

#End Region

#End Region

   End Class
End Namespace
