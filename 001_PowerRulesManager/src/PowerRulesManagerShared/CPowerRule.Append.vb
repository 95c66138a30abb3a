' Merges the enabled conditions of one Outlook rule into the rule held in m_olRule and reports
' whether the merge went through. AppendConditions changes nothing unless AreConditionsRestorable
' and then AreConditionsIdentical both return True. It then walks the given conditions in order
' and enables each matching condition on the held rule. Each condition's values are then copied,
' overwritten or appended. String-list conditions are grown by AppendTextToList, and recipient
' conditions go through AppendRecipientsToList, which adds and resolves each recipient not already
' present. Option Compare Text makes the address-list name comparison and the "EX" address-type
' test below case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop
Imports ElnetoShared

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule

#Region "Private Members"
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Returns True only when both pre-checks pass and no unsupported condition kind or mismatched
    ''' address list is met. Conditions merged before a False exit stay on the held rule, because
    ''' nothing is rolled back.
    ''' </summary>
    Public Function AppendConditions(ByVal theGivenConditions As Outlook.RuleConditions) As Boolean
        On Error GoTo L1

        Dim theOriginalConditions As Outlook.RuleConditions
        Dim i As Integer
        Dim theOriginalCondition As Outlook.RuleCondition
        Dim theGivenCondition As Outlook.RuleCondition
        Dim aTextList() As String
        Dim aBoolean As Boolean
        Dim theOriginalOneAddressList As Outlook.AddressList
        Dim theGivenOneAddressList As Outlook.AddressList
        Dim iTotalGivenConditions As Integer
        Dim theOriginalTextRuleCondition As Outlook.TextRuleCondition
        Dim theOriginalCategoryRuleCondition As Outlook.CategoryRuleCondition
        Dim theOriginalAddressRuleCondition As Outlook.AddressRuleCondition

        ' Changes made through this Conditions reference go to the held rule's own conditions, so
        ' every branch below edits the target rule.
        theOriginalConditions = m_olRule.Conditions
        ' aBoolean serves as the pre-check result, then as the loop's success flag, and finally as
        ' the return value.
        aBoolean = AreConditionsRestorable(theGivenConditions)
        If aBoolean Then
            aBoolean = AreConditionsIdentical(theGivenConditions)
            If aBoolean Then
                iTotalGivenConditions = theGivenConditions.Count
                ' Outlook collections are 1-based, hence 1 To Count. An empty given collection
                ' skips the loop, leaves aBoolean True and returns True with the target untouched.
                For i = 1 To iTotalGivenConditions
                    theGivenCondition = theGivenConditions(i)
                    ' Disabled given conditions are ignored, so a condition switched off in the
                    ' source never switches anything on in the target.
                    If theGivenCondition.Enabled Then
                        If theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                            ' Account holds one value, so the given account replaces the target's
                            ' rather than being merged with it.
                            theOriginalConditions.Account.Enabled = True
                            theOriginalConditions.Account.Account = theGivenConditions.Account.Account
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                            ' AnyCategory carries no values, so enabling it is the whole merge.
                            ' The same holds for CC, HasAttachment, OnlyToMe and the other
                            ' branches that only set Enabled.
                            theOriginalConditions.AnyCategory.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                            theOriginalConditions.Body.Enabled = True
                            ' An empty target list simply takes the given array. Otherwise the
                            ' given entries are added after the existing ones.
                            If theOriginalConditions.Body.Text Is Nothing Then
                                theOriginalConditions.Body.Text = theGivenConditions.Body.Text
                            Else
                                theOriginalTextRuleCondition = theOriginalConditions.Body
                                ' The array is read into aTextList, grown there, and assigned
                                ' back. The enlarged list only reaches the rule through that final
                                ' assignment.
                                aTextList = theOriginalTextRuleCondition.Text
                                Call AppendTextToList(aTextList, theGivenConditions.Body.Text)
                                theOriginalTextRuleCondition.Text = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                            theOriginalConditions.BodyOrSubject.Enabled = True
                            If theOriginalConditions.BodyOrSubject.Text Is Nothing Then
                                theOriginalConditions.BodyOrSubject.Text = theGivenConditions.BodyOrSubject.Text
                            Else
                                theOriginalTextRuleCondition = theOriginalConditions.BodyOrSubject
                                ' Same read, grow and write-back pattern as Body, applied to the
                                ' body-or-subject word list.
                                aTextList = theOriginalTextRuleCondition.Text
                                Call AppendTextToList(aTextList, theGivenConditions.BodyOrSubject.Text)
                                theOriginalTextRuleCondition.Text = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                            theOriginalConditions.Category.Enabled = True
                            If theOriginalConditions.Category.Categories Is Nothing Then
                                theOriginalConditions.Category.Categories = theGivenConditions.Category.Categories
                            Else
                                theOriginalCategoryRuleCondition = theOriginalConditions.Category
                                ' Categories are merged like text lists. A category present in
                                ' both rules appears twice afterwards, since nothing filters
                                ' duplicates.
                                aTextList = theOriginalCategoryRuleCondition.Categories
                                Call AppendTextToList(aTextList, theGivenConditions.Category.Categories)
                                theOriginalCategoryRuleCondition.Categories = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                            theOriginalConditions.CC.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                            ' These condition kinds cannot be merged. The first one met sets the
                            ' result to False and stops the loop, leaving earlier merges in place.
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                            theOriginalConditions.FormName.Enabled = True
                            ' The given form name list overwrites the target's instead of being
                            ' appended.
                            theOriginalConditions.FormName.FormName = theGivenConditions.FormName.FormName
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                            theOriginalConditions.From.Enabled = True
                            ' Recipients are added one at a time and resolved. An error inside
                            ' re-raises and lands in this function's handler.
                            Call AppendRecipientsToList(theOriginalConditions.From.Recipients, theGivenConditions.From.Recipients)
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                            theOriginalConditions.FromAnyRSSFeed.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                            theOriginalConditions.HasAttachment.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                            theOriginalConditions.Importance.Enabled = True
                            ' The given importance wins over whatever the target had.
                            theOriginalConditions.Importance.Importance = theGivenConditions.Importance.Importance
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                            theOriginalConditions.OnLocalMachine.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                            theOriginalConditions.MeetingInviteOrUpdate.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                            theOriginalConditions.MessageHeader.Enabled = True
                            If theOriginalConditions.MessageHeader.Text Is Nothing Then
                                theOriginalConditions.MessageHeader.Text = theGivenConditions.MessageHeader.Text
                            Else
                                theOriginalTextRuleCondition = theOriginalConditions.MessageHeader
                                aTextList = theOriginalTextRuleCondition.Text
                                Call AppendTextToList(aTextList, theGivenConditions.MessageHeader.Text)
                                theOriginalTextRuleCondition.Text = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                            theOriginalConditions.NotTo.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                            theOriginalConditions.OnlyToMe.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                            ' OtherMachine is passed over without touching the target and without
                            ' failing the merge.
                            Continue For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                            theOriginalConditions.RecipientAddress.Enabled = True
                            If theOriginalConditions.RecipientAddress.Address Is Nothing Then
                                ' Recipient addresses follow the same empty-or-append rule as the
                                ' text lists.
                                theOriginalConditions.RecipientAddress.Address = theGivenConditions.RecipientAddress.Address
                            Else
                                theOriginalAddressRuleCondition = theOriginalConditions.RecipientAddress
                                aTextList = theOriginalAddressRuleCondition.Address
                                Call AppendTextToList(aTextList, theGivenConditions.RecipientAddress.Address)
                                theOriginalAddressRuleCondition.Address = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                            theOriginalConditions.SenderAddress.Enabled = True
                            If theOriginalConditions.SenderAddress.Address Is Nothing Then
                                ' Sender addresses are handled the same way as recipient
                                ' addresses.
                                theOriginalConditions.SenderAddress.Address = theGivenConditions.SenderAddress.Address
                            Else
                                theOriginalAddressRuleCondition = theOriginalConditions.SenderAddress
                                aTextList = theOriginalAddressRuleCondition.Address
                                Call AppendTextToList(aTextList, theGivenConditions.SenderAddress.Address)
                                theOriginalAddressRuleCondition.Address = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                            ' When the target rule already has an address list, only the names of
                            ' the two lists are compared. On a match only Enabled is set, so
                            ' the target's list is kept rather than replaced.
                            If Not theOriginalConditions.SenderInAddressList.AddressList Is Nothing Then
                                ' mimics code inside: HrSameAddressListConditionOneDeep
                                theOriginalOneAddressList = theOriginalConditions.SenderInAddressList.AddressList
                                theGivenOneAddressList = theGivenConditions.SenderInAddressList.AddressList
                                ' Under Option Compare Text, two list names that differ only in
                                ' case count as the same list, so the merge continues.
                                If theOriginalOneAddressList.Name <> theGivenOneAddressList.Name Then
                                    aBoolean = False
                                    Exit For
                                Else
                                    theOriginalConditions.SenderInAddressList.Enabled = True
                                End If
                            Else
                                theOriginalConditions.SenderInAddressList.Enabled = True
                                ' With no list on the target, the given address list is taken over
                                ' whole.
                                theOriginalConditions.SenderInAddressList.AddressList = theGivenConditions.SenderInAddressList.AddressList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                            theOriginalConditions.SentTo.Enabled = True
                            ' Same recipient merge as From, applied to the sent-to recipients.
                            Call AppendRecipientsToList(theOriginalConditions.SentTo.Recipients, theGivenConditions.SentTo.Recipients)
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                            aBoolean = False
                            Exit For
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                            theOriginalConditions.Subject.Enabled = True
                            If theOriginalConditions.Subject.Text Is Nothing Then
                                ' Subject words follow the same empty-or-append rule as Body.
                                theOriginalConditions.Subject.Text = theGivenConditions.Subject.Text
                            Else
                                theOriginalTextRuleCondition = theOriginalConditions.Subject
                                aTextList = theOriginalTextRuleCondition.Text
                                Call AppendTextToList(aTextList, theGivenConditions.Subject.Text)
                                theOriginalTextRuleCondition.Text = aTextList
                            End If
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                            ' The To condition type corresponds to the ToMe property of the
                            ' conditions object.
                            theOriginalConditions.ToMe.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                            theOriginalConditions.ToOrCc.Enabled = True
                        ElseIf theGivenCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                            aBoolean = False
                            Exit For
                        End If
                    End If
                Next

                theOriginalCondition = Nothing
            End If
        End If

        theOriginalConditions = Nothing
        ' Reached only without a runtime error. aBoolean here is False if a pre-check failed or
        ' the loop exited early, and True otherwise.
        AppendConditions = aBoolean

        Exit Function
L1:
        ' After an error the function returns without assigning its name, so the caller gets the
        ' default False.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreConditionsRestorable")
    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Appends the given strings to the end of the original array. For example, original {"a","b"}
    ''' and given {"c"} give j=2 and k=3; after the resize, "c" goes into index 2, giving
    ''' {"a","b","c"}.
    ''' </summary>
    Private Sub AppendTextToList(ByRef theOriginalTextList() As String, ByVal theGivenTextList() As String)
        On Error GoTo L0

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' The old length is also the first free index once the array has been grown.
        j = theOriginalTextList.Length
        ' If either array is Nothing, reading Length raises before the resize. The handler then
        ' only shows a message, so the caller goes on with its array unchanged.
        k = theOriginalTextList.Length + theGivenTextList.Length
        ' Array.Resize puts a new, longer array into the variable and copies the old elements into
        ' it. The parameter is ByRef so the caller's variable receives that new array.
        Array.Resize(theOriginalTextList, k)
        For i = 0 To theGivenTextList.Length - 1
            ' Given entries are copied in order after the old ones, and duplicates are kept.
            theOriginalTextList(j + i) = theGivenTextList(i)
        Next

        Exit Sub
L0:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AppendTextToList")
    End Sub

    ''' <summary>
    ''' Adds each given recipient missing from the original list and tries, step by step, to get it
    ''' resolved. The steps are a plain Resolve, a second try for EX entries, borrowing the given
    ''' address entry, and finally a one-off address entry built through a Redemption session.
    ''' </summary>
    Private Sub AppendRecipientsToList(ByVal theOriginalRecipientList As Outlook.Recipients, ByVal theGivenRecipientList As Outlook.Recipients)
        On Error GoTo L0

        Dim i As Integer
        Dim iTotal As Integer
        Dim theGivenRecipient As Outlook.Recipient
        Dim theOriginalRecipient As Outlook.Recipient
        Dim strName As String
        Dim bResolved As Boolean
        Dim iErrNumber As Integer
        Dim strErrDescription As String

        iTotal = theGivenRecipientList.Count
        For i = 1 To iTotal
            ' Recipients is a 1-based collection, matching the 1 To Count loop.
            theGivenRecipient = theGivenRecipientList.Item(i)
            strName = theGivenRecipient.Name
            GlobalShared.WriteToLog("AppendRecipientsToList", "Working on " & strName & " [" & theGivenRecipient.Address & "]")

            ' Recipients already in the rule, as judged by IsOnRecipientList, are only logged and
            ' never added twice.
            If IsOnRecipientList(theGivenRecipient, theOriginalRecipientList) Then
                GlobalShared.WriteToLog("AppendRecipientsToList", strName & " is already in the rule")
            Else
                ' The recipient is added by display name only. Its address comes from whichever
                ' resolution step succeeds below.
                theOriginalRecipient = theOriginalRecipientList.Add(strName)
                If theOriginalRecipient.Resolved Then
                    GlobalShared.WriteToLog("AppendRecipientsToList", strName & " is resolved")
                Else
                    ' A plain Resolve is tried first, because most names resolve against the
                    ' address book directly.
                    bResolved = theOriginalRecipient.Resolve

                    If bResolved Then
                        GlobalShared.WriteToLog("AppendRecipientsToList", strName & " has been resolved")
                    Else
                        ' SMTP is the address type used when the given recipient has no address
                        ' entry to read a type from.
                        Dim strType As String = "SMTP"
                        Dim strfake As String
                        Dim oNS As Outlook.NameSpace
                        Dim oRDO As Redemption.RDOSession
                        Dim sEntryID As String
                        Dim oAE As Outlook.AddressEntry

                        If theGivenRecipient.AddressEntry IsNot Nothing Then
                            strType = theGivenRecipient.AddressEntry.Type
                        End If

                        ' The "EX" test runs under text comparison, so "ex" matches too.
                        If strType = "EX" Then
                            ' this might not be resolvable if it's EX type, but trying again anyway...
                            bResolved = theOriginalRecipient.Resolve
                            GlobalShared.WriteToLog("AppendRecipientsToList", strName & " is resolved (via EX): " & bResolved)
                        End If

                        If theGivenRecipient.AddressEntry IsNot Nothing Then
                            ' Borrowing the given recipient's address entry lets the added
                            ' recipient point at the same address before resolving again.
                            theOriginalRecipient.AddressEntry = theGivenRecipient.AddressEntry
                            bResolved = theOriginalRecipient.Resolve
                            GlobalShared.WriteToLog("AppendRecipientsToList", strName & " is resolved (via AddressEntry): " & bResolved)
                        End If

                        ' Reached when no earlier step resolved the recipient, including when the
                        ' given recipient had no address entry at all.
                        If Not bResolved Then
                            ' we need the AE from this to pass to Outlook. Then we lose the AE!
                            ' so create a one-off AE. (weird as hell, but OK)
                            ' and then pull it back out, and attach it to the original recip
                            oNS = m_olRule.Session
                            oRDO = CreateObject("SSOutlook.SSRDOSession")
                            ' Passing the Outlook session's MAPIOBJECT makes the Redemption
                            ' session work on the same logged-on profile as Outlook.
                            oRDO.MAPIOBJECT = oNS.MAPIOBJECT
                            strfake = theGivenRecipient.Address
                            ' The one-off entry ID is built from the display name, the address
                            ' type chosen above and the given recipient's address, so it does not
                            ' depend on the address book.
                            sEntryID = oRDO.CreateOneOffEntryID(strName, strType, strfake)
                            ' Turning the entry ID back into an Outlook AddressEntry gives an
                            ' object that can be assigned to the Outlook recipient.
                            oAE = oNS.GetAddressEntryFromID(sEntryID)
                            theOriginalRecipient.AddressEntry = oAE
                            ' Resolve is only called again if assigning the entry did not already
                            ' leave the recipient resolved. An unresolved recipient still stays on
                            ' the list.
                            If Not theOriginalRecipient.Resolved Then
                                bResolved = theOriginalRecipient.Resolve
                                GlobalShared.WriteToLog("AppendRecipientsToList", strName & " is resolved (via CreateRecipient): " & bResolved)
                            End If
                            oNS = Nothing
                            oRDO = Nothing
                            oAE = Nothing
                        End If
                    End If
                End If

                ' Each recipient reference is dropped at the end of its pass so no COM object is
                ' kept across iterations.
                theOriginalRecipient = Nothing
            End If

            theGivenRecipient = Nothing
        Next

        Exit Sub
L0:
        ' Any error ends the whole loop. Recipients added before it stay on the list, and later
        ' ones are not processed. The error is then passed up to the caller.
        iErrNumber = Err.Number
        strErrDescription = Err.Description
        ' The message is shown here first; the re-raised error then reaches the caller's own
        ' handler, which reports it again.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & strErrDescription, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AppendRecipientsToList")
        Err.Raise(iErrNumber, , strErrDescription)
    End Sub

#End Region

End Class
End Namespace
