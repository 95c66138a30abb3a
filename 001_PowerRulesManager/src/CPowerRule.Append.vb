Option Compare Text

Imports Microsoft.Office.Interop

Imports Redemption

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ' internal rule

#Region "Conditions"

    ''' <summary>
    ''' Append the given rule conditions to the original rule
    ''' </summary>
    ''' <param name="theGivenConditions">Rule conditions to append</param>
    ''' <returns>True or False indicating success or failure</returns>
    ''' <remarks>This is used in looping routines in the rule wizards to append rule conditions that are different</remarks>
    Public Function AppendConditions(ByVal theGivenConditions As Outlook.RuleConditions) As Boolean
        On Error GoTo ErrorHandler
    
        Dim iLoop As Integer
        Dim objConditions As Outlook.RuleConditions
        Dim bRestorable As Boolean
        Dim olCondition As Outlook.RuleCondition
        Dim objCondition As Outlook.RuleCondition
        Dim olOriginalAddressList As Outlook.AddressList
        Dim olGivenAddressList As Outlook.AddressList

        ' Every change below is made to m_olRule through this conditions object.
        objConditions = m_olRule.Conditions
        ' Both checks must pass before anything is changed; if either fails, the function returns
        ' False and the rule is not touched.
        bRestorable = AreConditionsRestorable(theGivenConditions)

        If bRestorable Then
            ' we know that the new rule 
            ' rule can be restored and are
            ' "similar" to the original rule

            ' do a better check to make sure that the two rules
            ' are similar in nature
            bRestorable = AreConditionsIdentical(theGivenConditions)

            If bRestorable Then
                ' adding the conditions from
                ' the new rule into the original
                ' rule; this allows for the comparison
                ' of more than one rule
                For iLoop = 1 To theGivenConditions.Count
                    olCondition = theGivenConditions.Item(iLoop)

                    ' Conditions that are disabled in the given rule are skipped and change
                    ' nothing.
                    If olCondition.Enabled Then
                        If olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                            objConditions.Account.Enabled = True
                            ' Single-valued condition: the given value replaces the original, so
                            ' when this is called for several rules in turn, the last one wins.
                            ' The same holds for FormName and Importance.
                            objConditions.Account.Account = theGivenConditions.Account.Account

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                            ' For flag-only conditions like this one only Enabled is carried over;
                            ' no value is read from the given rule.
                            objConditions.AnyCategory.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                            objConditions.Body.Enabled = True

                            ' With no list on the original, the given array is taken as it is
                            ' instead of appending to Nothing.
                            If objConditions.Body.Text Is Nothing Then
                                objConditions.Body.Text = theGivenConditions.Body.Text
                            Else
                                ' Passing the property ByRef makes Visual Basic copy the resized
                                ' array back into Body.Text after the call. The same applies to
                                ' every AppendTextToList call below, so the property must stay
                                ' writable.
                                AppendTextToList(objConditions.Body.Text, theGivenConditions.Body.Text)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                            objConditions.BodyOrSubject.Enabled = True

                            If objConditions.BodyOrSubject.Text Is Nothing Then
                                objConditions.BodyOrSubject.Text = theGivenConditions.BodyOrSubject.Text
                            Else
                                AppendTextToList(objConditions.BodyOrSubject.Text, theGivenConditions.BodyOrSubject.Text)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                            objConditions.Category.Enabled = True

                            If objConditions.Category.Categories Is Nothing Then
                                objConditions.Category.Categories = theGivenConditions.Category.Categories
                            Else
                                AppendTextToList(objConditions.Category.Categories, theGivenConditions.Category.Categories)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                            objConditions.CC.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                            ' this type of condition cannot be appended to previous conditions
                            bRestorable = False
                            ' This and every other Exit For that clears bRestorable ends the loop,
                            ' but conditions merged earlier in this pass stay on the rule while
                            ' the result is False.
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                            ' the conditions and/or actions cannot be restored
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                            objConditions.FormName.Enabled = True
                            objConditions.FormName.FormName = theGivenConditions.FormName.FormName

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                            objConditions.From.Enabled = True
                            AppendRecipientsToList(objConditions.From.Recipients, theGivenConditions.From.Recipients)

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                            objConditions.FromAnyRSSFeed.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                            ' the conditions and/or actions cannot be restored
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                            objConditions.HasAttachment.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                            objConditions.Importance.Enabled = True
                            objConditions.Importance.Importance = theGivenConditions.Importance.Importance

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                            objConditions.OnLocalMachine.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                            objConditions.MeetingInviteOrUpdate.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                            objConditions.MessageHeader.Enabled = True

                            If objConditions.MessageHeader.Text Is Nothing Then
                                objConditions.MessageHeader.Text = theGivenConditions.MessageHeader.Text
                            Else
                                AppendTextToList(objConditions.MessageHeader.Text, theGivenConditions.MessageHeader.Text)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                            objConditions.NotTo.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                            objConditions.OnlyToMe.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                            ' the conditions and/or actions cannot be restored
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                            ' the conditions and/or actions cannot be restored
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                            objConditions.RecipientAddress.Enabled = True

                            If objConditions.RecipientAddress.Address Is Nothing Then
                                objConditions.RecipientAddress.Address = theGivenConditions.RecipientAddress.Address
                            Else
                                AppendTextToList(objConditions.RecipientAddress.Address, theGivenConditions.RecipientAddress.Address)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                            objConditions.SenderAddress.Enabled = True

                            If objConditions.SenderAddress.Address Is Nothing Then
                                objConditions.SenderAddress.Address = theGivenConditions.SenderAddress.Address
                            Else
                                AppendTextToList(objConditions.SenderAddress.Address, theGivenConditions.SenderAddress.Address)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                            ' only append if the address book is identical

                            If Not objConditions.SenderInAddressList.AddressList Is Nothing Then
                                ' if the address list is not empty or null,
                                ' then it must be the same address list to perform a similarity check
                                olOriginalAddressList = objConditions.SenderInAddressList.AddressList
                                ' If the given rule has no address list, reading its Name below
                                ' raises, and the handler makes the function return False.
                                olGivenAddressList = theGivenConditions.SenderInAddressList.AddressList

                                ' Under Option Compare Text the list names are compared without
                                ' regard to case.
                                If olOriginalAddressList.Name = olGivenAddressList.Name Then
                                    objConditions.SenderInAddressList.Enabled = True
                                Else
                                    bRestorable = False
                                    Exit For
                                End If
                            Else
                                objConditions.SenderInAddressList.Enabled = True
                                ' When the original rule has no address list, the given one is
                                ' taken over whole.
                                objConditions.SenderInAddressList.AddressList = theGivenConditions.SenderInAddressList.AddressList
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                            ' not restorable
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                            objConditions.SentTo.Enabled = True
                            AppendRecipientsToList(objConditions.SentTo.Recipients, theGivenConditions.SentTo.Recipients)

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                            ' not restorable
                            bRestorable = False
                            Exit For

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                            objConditions.Subject.Enabled = True

                            If objConditions.Subject.Text Is Nothing Then
                                objConditions.Subject.Text = theGivenConditions.Subject.Text
                            Else
                                AppendTextToList(objConditions.Subject.Text, theGivenConditions.Subject.Text)
                            End If

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                            objConditions.ToMe.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                            objConditions.ToOrCc.Enabled = True

                        ElseIf olCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                            ' the conditions and/or actions cannot be restored
                            bRestorable = False
                            Exit For
                        End If
                    End If

                    objCondition = Nothing
                Next iLoop
            End If
        End If

        objConditions = Nothing

        ' True only when both checks passed and no condition type that stops the merge was met.
        AppendConditions = bRestorable

        Exit Function
' The return value is never set on this path, so any error yields False after the message box.
' Changes made before the error stay on the rule.
ErrorHandler:
        ' log error
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AppendConditions")
    End Function

    ''' <summary>
    ''' Append the given text to the text array
    ''' </summary>
    ''' <param name="theOriginalTextList">Text list to be appended</param>
    ''' <param name="theGivenTextList">Text list to append</param>
    ''' <remarks>None</remarks>
    Private Sub AppendTextToList(ByRef theOriginalTextList() As String, ByVal theGivenTextList() As String)
        On Error GoTo ErrorHandler
        Dim iLoop As Integer
        Dim iMaxOriginal As Integer
        Dim iMax As Integer

        iMaxOriginal = theOriginalTextList.Length
        ' Both arrays must be non-Nothing; a Nothing array fails here, the handler shows a message
        ' and the original list is left as it was. Example: {"a","b"} plus {"c","a"} gives
        ' {"a","b","c","a"}; duplicates are kept.
        iMax = theOriginalTextList.Length + theGivenTextList.Length

        ' Array.Resize puts a new, larger array in the variable with the old entries copied in,
        ' and the ByRef parameter hands that new array back to the caller.
        Array.Resize(theOriginalTextList, iMax)

        For iLoop = 0 To theGivenTextList.Length - 1
            theOriginalTextList(iMaxOriginal + iLoop) = theGivenTextList(iLoop)
        Next iLoop

        Exit Sub
ErrorHandler:
        ' log error
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AppendTextToList")
    End Sub

    ''' <summary>
    ''' Append the given list of recipients to theOriginalRecipientList
    ''' </summary>
    ''' <param name="theOriginalRecipientList">list of original recipients</param>
    ''' <param name="theGivenRecipientList">list of given recipients</param>
    ''' <remarks></remarks>
    Private Sub AppendRecipientsToList(ByVal theOriginalRecipientList As Outlook.Recipients, ByVal theGivenRecipientList As Outlook.Recipients)
        ' Any error ends the whole sub: later recipients are not processed, and those already
        ' added stay on the list.
        On Error GoTo ErrorHandler

        Dim objGivenRecipient As Outlook.Recipient
        Dim objOriginalRecipient As Outlook.Recipient
        Dim iLoop As Integer
        Dim bResolved As Boolean
        Dim sRecipientName As String
        Dim sEntryType As String
        Dim oRDOSession As Redemption.RDOSession
        Dim oSession As Outlook.NameSpace
        Dim oOneOffEntryID As String
        Dim oAddressEntry As Outlook.AddressEntry
        Dim sAddress As String

        For iLoop = 1 To theGivenRecipientList.Count
            objGivenRecipient = theGivenRecipientList.Item(iLoop)

            sRecipientName = objGivenRecipient.Name
            GlobalShared.WriteToLog("AppendRecipientsToList", "Working on " & sRecipientName & " [" & objGivenRecipient.Address & "]")

            ' check if the recipient and address are already a recipient in the original recipients
            If IsOnRecipientList(objGivenRecipient, theOriginalRecipientList) Then
                GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " is already in the rule")
            Else
                ' recipient does not exist in the list of original recipients
                objOriginalRecipient = theOriginalRecipientList.Add(sRecipientName)

                If objOriginalRecipient.Resolved Then
                    GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " is resolved")
                Else
                    bResolved = objOriginalRecipient.Resolve()

                    If bResolved Then
                        GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " has been resolved")
                    Else
                        ' Without an AddressEntry on the given recipient, the one-off entry below
                        ' is built as SMTP.
                        sEntryType = "SMTP"

                        ' Recipient was not resolved
                        ' control will flow through EX and AddressEntry sections only
                        ' those that are in the Global Address book and not in
                        ' the personal address book

                        If Not objGivenRecipient.AddressEntry Is Nothing Then
                            ' share a common entry type
                            sEntryType = objGivenRecipient.AddressEntry.Type
                        End If

                        If sEntryType = "EX" Then
                            ' AddressEntry is null when the Exchange server address book is used as a source
                            ' or it is a local user
                            bResolved = objOriginalRecipient.Resolve()
                            GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " is resolved (via EX): " & bResolved)
                        End If

                        ' check if the address entry is filled in
                        ' if the address entry has been filled in, then it is from
                        ' personal contacts.
                        If Not objGivenRecipient.AddressEntry Is Nothing Then
                            objOriginalRecipient.AddressEntry = objGivenRecipient.AddressEntry

                            bResolved = objOriginalRecipient.Resolve()
                            GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " is resolved (via AddressEntry): " & bResolved)
                        End If

                        ' Last attempt: build a one-off entry from the given name, entry type and
                        ' address.
                        If Not bResolved Then
                            ' mostly for SMTP entries
                            ' this condition pertains to an SMTP entry that also has
                            ' a valid, CONTACT entry type like an Exchange server entry
                            ' or same Outlook store entry
                            ' most SMTP entries probably fall under this type

                            oSession = m_olRule.Session
                            ' The ProgID must be registered on the machine; if it cannot be
                            ' created, the handler runs and the remaining recipients are skipped.
                            oRDOSession = CreateObject("SSOutlook.SSRDOSession")
                            ' Handing Outlook's MAPIOBJECT to the RDO session lets it use the
                            ' session Outlook is already logged on to.
                            oRDOSession.MAPIOBJECT = oSession.MAPIOBJECT

                            ' get the address entry to use
                            sAddress = objGivenRecipient.Address
                            oOneOffEntryID = oRDOSession.CreateOneOffEntryID(sRecipientName, _
                                                                             sEntryType, _
                                                                             sAddress)

                            ' get the actual address entry for the given one
                            oAddressEntry = oSession.GetAddressEntryFromID(oOneOffEntryID)
                            objOriginalRecipient.AddressEntry = oAddressEntry

                            ' A recipient that still fails to resolve stays on the list; nothing
                            ' removes it.
                            If Not objOriginalRecipient.Resolved Then
                                ' need to resolve recipient
                                bResolved = objOriginalRecipient.Resolve()
                                GlobalShared.WriteToLog("AppendRecipientsToList", sRecipientName & " is resolved (via CreateRecipient): " & bResolved)
                            End If

                            oSession = Nothing
                            oRDOSession = Nothing
                            oAddressEntry = Nothing
                        End If
                    End If
                End If

                objOriginalRecipient = Nothing
            End If

            objGivenRecipient = Nothing
        Next iLoop

        Exit Sub
ErrorHandler:
        ' log error
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AppendRecipientsToList")
    End Sub

    ''' <summary>
    ''' determinethe given Recipient is already on the Rule;
    ''' if condition is already on the Rule, then return True
    ''' </summary>
    ''' <param name="theGivenRecipient">Recipient to check</param>
    ''' <returns>True or False if already on the Rule</returns>
    ''' <remarks>none</remarks>
    Private Function IsOnRecipientList(ByVal theGivenRecipient As Outlook.Recipient, ByVal theOriginalRecipientList As Outlook.Recipients) As Boolean
        On Error GoTo ErrorHandler

        Dim iLoop As Integer
        Dim bFound As Boolean
        Dim objCurrentRecipient As Outlook.Recipient

        bFound = False

        ' search for the recipient in list
        For iLoop = 1 To (theOriginalRecipientList.Count)
            objCurrentRecipient = theOriginalRecipientList.Item(iLoop)

            ' Option Compare Text makes both comparisons case-insensitive, so "ann" and "Ann"
            ' count as the same. Name and address must both match; the same name with a different
            ' address is not found, and the caller adds it as another recipient.
            If objCurrentRecipient.Name = theGivenRecipient.Name AndAlso _
             objCurrentRecipient.Address = theGivenRecipient.Address Then
                bFound = True
                GlobalShared.WriteToLog("IsOnRecipientList", "Found " & theGivenRecipient.Name & " already on the list of recipients")

                Exit For
            End If

            objCurrentRecipient = Nothing
        Next iLoop

        IsOnRecipientList = bFound

        Exit Function
ErrorHandler:
        ' On error this returns what was found so far, which is False unless a match was already
        ' made, so the caller then adds the recipient.
        IsOnRecipientList = bFound

        ' log error
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.IsOnRecipientList")
    End Function

#End Region

End Class
