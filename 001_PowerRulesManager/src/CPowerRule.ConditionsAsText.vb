' Turns the conditions of the wrapped Outlook rule into readable text and compares them with
' another rule's conditions. AreConditionsIdentical gets a list of enabled condition types for
' each side from EnabledConditionsList and compares the two lists position by position.
' ConditionsAsText walks m_olRule.Conditions and writes one English clause per enabled condition,
' joined with " and ". For From and SentTo conditions it also adds each recipient's SMTP address
' to m_contactsList, so every call has that side effect. Both functions catch errors with a
' message box and then return their default value, False or an empty string.
Option Compare Text

Imports C1.Win.C1FlexGrid
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic
Imports RichTextBoxLinks
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports System.Collections.Specialized
Partial Public Class CPowerRule
    Implements Outlook.Rule

    '**********************************************************************************************************
    Public Function AreConditionsIdentical(ByVal theGivenConditions As Outlook.RuleConditions) As Boolean

        ' Any runtime error, including a COM failure from Outlook or one raised inside
        ' EnabledConditionsList, jumps to ProcError, which shows a message box and leaves the
        ' function. The result is then whatever was assigned before the fault, which is the False
        ' set on the next line.
        On Error GoTo ProcError

        ' Default result. It stays False on the unequal-count path and on any error, so only the
        ' positional match below can return True.
        AreConditionsIdentical = False

        'if count of the enabled conditions is not the same, no need to go on to compare them
        Dim i As Integer
        Dim areSame As Boolean
        Dim exist1Condition As Outlook.OlRuleConditionType
        ' EnabledConditionsList is called with Nothing for this rule's list and with
        ' theGivenConditions for the other list. The comparison below depends on both lists coming
        ' back in the same order, because it matches them slot by slot.
        Dim theConditions As Collection = EnabledConditionsList(Nothing)
        Dim exist2Condition As Outlook.OlRuleConditionType
        Dim theGivenConditionsList As Collection = EnabledConditionsList(theGivenConditions)

        ' The check is by position, not by set. If this rule gives [From, Subject] and the given
        ' conditions give [Subject, From], the counts are both 2, but From <> Subject at index 1,
        ' so the result is False.
        If theConditions.Count = theGivenConditionsList.Count Then
            areSame = True ' initialize
            ' A VB Collection is indexed from 1, so the loop runs from 1 to Count. The first
            ' position that differs ends the loop early with areSame set to False.
            For i = 1 To theConditions.Count
                exist1Condition = theConditions(i)
                exist2Condition = theGivenConditionsList(i)
                If exist1Condition <> exist2Condition Then
                    areSame = False
                    Exit For
                End If
            Next
            ' Reached only when the counts match. True means every position holds the same
            ' condition type. Two empty lists give 0 = 0, the loop body never runs, and the result
            ' is True.
            AreConditionsIdentical = areSame
        Else
            'if the conditions count is different just return false
            Exit Function
        End If

        Exit Function

ProcError:
        ' The caller only receives False after this message, so a failed comparison looks the same
        ' as a real mismatch.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreConditionsIdentical")
        Exit Function
    End Function

    '*************************************************************
    Public Function ConditionsAsText() As String
        ' An error while reading any condition throws away the whole text. The message box is
        ' shown and the function returns the "" set on the next line, because the built text is
        ' assigned to the result only after the loop ends. Recipient addresses already added to
        ' m_contactsList stay there.
        On Error GoTo ProcError

        ConditionsAsText = ""
        ' theStr is the separator put before each clause. It is "" until the first clause has been
        ' written and " and " after that, so the result reads like "subject contains X and message
        ' has an attachment".
        Dim theStr As String = ""
        Dim i As Integer
        Dim jenga_num As Integer
        Dim theAddr As String
        Dim theAccount As Outlook.AccountRuleCondition
        Dim theAddrCondition As Outlook.AddressRuleCondition
        Dim theHasAttachmentCondition As Outlook.RuleCondition
        Dim theTextCondition As Outlook.TextRuleCondition
        Dim theCategoryCondition As Outlook.CategoryRuleCondition
        Dim theTempCondition As Outlook.RuleCondition
        Dim theConditions As String = ""
        Dim theRuleConditions As Outlook.RuleConditions

        theRuleConditions = m_olRule.Conditions
        ' This counts all conditions of m_olRule, enabled or not. The loop below filters on
        ' Enabled.
        Dim theConditionCount As String = theRuleConditions.Count

        theStr = ""
        ' Outlook's RuleConditions collection is indexed from 1.
        For i = 1 To theConditionCount  'i starts at 1
            ' The generic RuleCondition is used only to read Enabled and ConditionType. Each
            ' branch then fetches the matching typed property from theRuleConditions to read the
            ' details.
            theTempCondition = theRuleConditions(i)

            ' Disabled conditions add no text and do not change the separator.
            If theTempCondition.Enabled = True Then

                ' This tests the text built so far rather than the loop index. If earlier enabled
                ' conditions wrote nothing, either because no branch matched their type or because
                ' the typed condition's own Enabled was False, the first clause actually written
                ' still gets no leading " and ".
                If theConditions <> "" Then
                    theStr = " and "
                End If

                If theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                    theAccount = theRuleConditions.Account
                    ' The typed condition's own Enabled flag is checked again. When it is False
                    ' nothing is appended and theStr keeps its current value.
                    If theAccount.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "account name is " & theAccount.Account.DisplayName
                    End If
                    theAccount = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                    Dim theAnyCategoryCondition As Outlook.RuleCondition = theRuleConditions.AnyCategory
                    If theAnyCategoryCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                        "has a category"
                    End If
                    theCategoryCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                    theTextCondition = theRuleConditions.Body
                    If theTextCondition.Enabled = True Then
                        Dim strArr() As String = theTextCondition.Text
                        ' The Body, BodyOrSubject, Category, FormName, MessageHeader, address and
                        ' Subject branches all pass their string array to FetchTextFromList with
                        ' False. Whatever string it returns goes after the branch's fixed phrase.
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                       "body contains " & theAddr
                    End If
                    theTextCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                    theTextCondition = theRuleConditions.BodyOrSubject
                    If theTextCondition.Enabled = True Then
                        Dim strArr() As String = theTextCondition.Text
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                       "body or subject contains " & theAddr
                    End If
                    theTextCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                    theCategoryCondition = theRuleConditions.Category
                    If theCategoryCondition.Enabled = True Then
                        Dim strArr() As String = theCategoryCondition.Categories
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                       "has these categories: " & theAddr
                    End If
                    theCategoryCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                    Dim theCCCondition As Outlook.RuleCondition = theRuleConditions.CC
                    If theCCCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                        "has my name in the CC field"
                    End If
                    theCCCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                    ' The date range, flagged, local machine, OOF, other machine, property,
                    ' sensitivity and size range branches append only a fixed phrase. None of
                    ' these reads the condition's parameters, so two rules with different date
                    ' ranges or sizes produce the same text.
                    theConditions = theConditions & theStr & _
                                   "message was received in a specified time period"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                    theConditions = theConditions & theStr & _
                                   "message is flagged for the specified action"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                    Dim theFormNameCondition As Outlook.FormNameRuleCondition = theRuleConditions.FormName
                    If theFormNameCondition.Enabled = True Then
                        Dim strArr() As String = theFormNameCondition.FormName
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                       "message uses the form " & theAddr
                    End If
                    theFormNameCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                    ' This branch and the SentTo branch are the only ones that read individual
                    ' recipients. They are also the only ones that change state outside the
                    ' returned string.
                    Dim theFromCondition As Outlook.ToOrFromRuleCondition = theRuleConditions.From
                    If theFromCondition.Enabled = True Then
                        Dim theSender As String
                        theSender = ""
                        Dim allRecipients As Outlook.Recipients = theFromCondition.Recipients
                        ' Recipient names are joined with " or ": two recipients named A and B
                        ' give "sender is A or B". With zero recipients the loop does not run and
                        ' the clause ends after "sender is ". jenga_num is shared with the SentTo
                        ' loop, and each For resets it.
                        For jenga_num = 1 To allRecipients.Count
                            If jenga_num > 1 Then
                                theSender = theSender & " or "
                            End If
                            Dim theRecipient As Outlook.Recipient = allRecipients.Item(jenga_num)
                            theSender = theSender & theRecipient.Name
                            theAddr = GetRecipientSMTPAddress(theRecipient)
                            ' Each recipient's address from GetRecipientSMTPAddress is passed to
                            ' m_contactsList.Add on every call. Calling ConditionsAsText twice
                            ' therefore adds the same addresses twice, and how repeats are kept
                            ' depends on m_contactsList.
                            m_contactsList.Add(theAddr)
                        Next
                        theConditions = theConditions & theStr & _
                                       "sender is " & theSender
                    End If
                    theFromCondition = Nothing


                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                    Dim theFromAnyRSSFeedCondition As Outlook.RuleCondition = theRuleConditions.FromAnyRSSFeed
                    If theFromAnyRSSFeedCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                        "message is from any RSS feed"
                    End If
                    theFromAnyRSSFeedCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                    Dim theFromRSSFeedCondition As Outlook.FromRssFeedRuleCondition = theRuleConditions.FromRssFeed
                    If theFromRSSFeedCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "message is from these RSS feeds: " & FetchTextFromList(theFromRSSFeedCondition.FromRssFeed, False)
                    End If
                    theFromRSSFeedCondition = Nothing
                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                    theHasAttachmentCondition = theRuleConditions.HasAttachment
                    If theHasAttachmentCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                        "message has an attachment"
                    End If
                    theHasAttachmentCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                    Dim theImpCondition As Outlook.ImportanceRuleCondition = theRuleConditions.Importance
                    If theImpCondition.Enabled = True Then
                        ' Importance.ToString gives the enum member name. A high-importance
                        ' condition therefore reads "message has olImportanceHigh level of
                        ' importance".
                        theConditions = theConditions & theStr & _
                                       "message has " & theImpCondition.Importance.ToString & " level of importance"
                    End If
                    theImpCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                    theConditions = theConditions & theStr & _
                                   "rule can only run on this machine"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                    Dim theMeetingInviteOrUpdateCondition As Outlook.RuleCondition = theRuleConditions.MeetingInviteOrUpdate
                    If theMeetingInviteOrUpdateCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                        "message is a meeting item or update"
                    End If
                    theMeetingInviteOrUpdateCondition = Nothing
                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                    Dim theTempTextCondition As Outlook.TextRuleCondition = theRuleConditions.MessageHeader
                    If theTempTextCondition.Enabled = True Then
                        Dim strArr() As String = theTempTextCondition.Text
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                        "message header contains " & theAddr
                    End If
                    theTempTextCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                    ' Reusing the loop variable to hold the typed property does not disturb the
                    ' loop. It is reassigned from theRuleConditions at the top of every pass.
                    theTempCondition = theRuleConditions.NotTo
                    If theTempCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "message does not have my name in the To field"
                    End If
                    theTempCondition = Nothing


                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                    theTempCondition = theRuleConditions.OnlyToMe
                    If theTempCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "message is only to me"
                    End If
                    theTempCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                    theConditions = theConditions & theStr & _
                                   "message is an out of office message"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                    theConditions = theConditions & theStr & _
                                   "this rule can only run on a specific machine that is not this one"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                    theConditions = theConditions & theStr & _
                                   "document property is exactly, contains, or does not contain specified properties"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                    theAddrCondition = theRuleConditions.RecipientAddress
                    If theAddrCondition.Enabled = True Then
                        Dim strArr() As String = theAddrCondition.Address
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                        "recipient address contains " & theAddr
                    End If
                    theAddrCondition = Nothing
                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                    theAddrCondition = theRuleConditions.SenderAddress
                    If theAddrCondition.Enabled = True Then
                        Dim strArr() As String = theAddrCondition.Address
                        theAddr = FetchTextFromList(strArr, False)
                        theConditions = theConditions & theStr & _
                                           "sender address contains " & theAddr
                    End If
                    theAddrCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                    Dim theSenderInAddrListCondition As Outlook.SenderInAddressListRuleCondition = theRuleConditions.SenderInAddressList
                    If theSenderInAddrListCondition.Enabled = True Then
                        Dim theAddressList As Object = theSenderInAddrListCondition.AddressList
                        ' AddressList is read as Object and wrapped in a one-element array because
                        ' FetchAddressListNamesFromList takes an array of AddressList. The Object
                        ' is converted to AddressList when the array is built.
                        theAddr = FetchAddressListNamesFromList(New Outlook.AddressList() {theAddressList})
                        theConditions = theConditions & theStr & _
                                       "sender is in the address list specified by " & theAddr
                    End If
                    theSenderInAddrListCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                    theConditions = theConditions & theStr & _
                                   "message is marked with the specified level of sensitivity"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                    Dim theToOrFromCondition As Outlook.ToOrFromRuleCondition = theRuleConditions.SentTo
                    If theToOrFromCondition.Enabled = True Then
                        Dim theRcvr As String
                        theRcvr = ""
                        Dim allRecipients As Outlook.Recipients = theToOrFromCondition.Recipients
                        ' This uses the same " or " join as the From branch, for example "sent to
                        ' recipients (To or CC): A or B".
                        For jenga_num = 1 To allRecipients.Count
                            If jenga_num > 1 Then
                                theRcvr = theRcvr & " or "
                            End If
                            Dim theRecipient As Outlook.Recipient = allRecipients.Item(jenga_num)
                            theRcvr = theRcvr & theRecipient.Name
                            theAddr = GetRecipientSMTPAddress(theRecipient)
                            ' Each SentTo recipient's address is added to m_contactsList on every
                            ' call, just as in the From branch.
                            m_contactsList.Add(theAddr)
                        Next
                        theConditions = theConditions & theStr & _
                                       "sent to recipients (To or CC): " & theRcvr
                    End If
                    theToOrFromCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                    theConditions = theConditions & theStr & _
                                   "message has a certain size"

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                    theTextCondition = theRuleConditions.Subject
                    If theTextCondition.Enabled = True Then
                        Dim theArr() As String = theTextCondition.Text
                        theAddr = FetchTextFromList(theArr, False)
                        theConditions = theConditions & theStr & _
                                       "subject contains " & theAddr
                    End If
                    theTextCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                    ' olConditionTo is described from the ToMe property. Only its Enabled flag is
                    ' read.
                    theTempCondition = theRuleConditions.ToMe
                    If theTempCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "message is sent to me"
                    End If
                    theTempCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                    theTempCondition = theRuleConditions.ToOrCc
                    If theTempCondition.Enabled = True Then
                        theConditions = theConditions & theStr & _
                                       "message has my name in the To or CC field"
                    End If
                    theTempCondition = Nothing

                ElseIf theTempCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                    ' olConditionUnknown gets a placeholder phrase. An enabled condition whose
                    ' type matches none of these branches adds nothing at all.
                    theConditions = theConditions & theStr & _
                                    "unrecognized rule"

                End If
            End If
        Next

        ' This is the only place the built text becomes the result. It is reached only when every
        ' condition was read without error.
        ConditionsAsText = theConditions
        Exit Function

ProcError:
        ' After the message the function returns "", so callers cannot tell a failure apart from a
        ' rule with no enabled conditions.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ConditionsAsText")
        Exit Function

    End Function

End Class 'end of CPowerRule class
