' Turns the exception conditions of a wrapped Outlook rule into one readable English phrase, and
' builds an XML description of the whole rule. ExceptionsAsText walks the rule's Exceptions
' collection and joins a phrase for each enabled condition. It uses FetchTextFromList and
' FetchAddressListNamesFromList to quote keyword and list values. For sender and sent-to
' conditions it also resolves each recipient through GetRecipientSMTPAddress and appends the
' address to the shared m_contactsList. GetRecipientInformation is a shared, fuller form of the
' same address lookup. XMLText writes the rule's scalar properties, with the name escaped by
' XMLEncode, ahead of its condition, action and exception blocks.
Option Compare Text

Imports Microsoft.Office.Interop
Imports System.Environment
Imports System.Collections.Specialized
Imports ElnetoShared

Namespace PowerRulesManagerShared

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ''' <summary>
    ''' Builds text such as "except when subject contains 'x' or 'y' and message has an attachment"
    ''' from two enabled exceptions, or returns "" when none are enabled. Each enabled From or
    ''' SentTo exception adds its recipients' addresses to m_contactsList as a side effect, and they
    ''' are added again on every call. On any runtime error a message box is shown, and the function
    ''' returns the "" assigned at its start, so any partial text is discarded.
    ''' </summary>
    Public Function ExceptionsAsText() As String
        On Error GoTo ErrHandler

        'Purpose:    To convert the rule exceptions into text
        'Inputs:     none
        'Returns:    The rule exceptions as text, or an empty string.

        Const AND_STR As String = " and "
        ' OR_STR joins recipient names inside one condition. AND_STR joins separate conditions, so
        ' the rule reads as "A or B and C".
        Const OR_STR As String = " or "
        ' Assigning the function name here is what makes the error path, which never reaches
        ' Return, yield an empty string instead of Nothing.
        ExceptionsAsText = ""
        Dim strText As String = ""
        Dim ii As Integer, jj As Integer
        ' xCount is a String and is coerced back to a number by the For loop's upper bound.
        Dim xCount As String, xSeparator As String

        Dim olRcipt As Outlook.Recipients
        Dim olRecip As Outlook.Recipient
        Dim recipList As String
        Dim exceptRuleCond As Outlook.RuleConditions
        Dim ruleCond As Outlook.RuleCondition
        Dim ruleCondAcct As Outlook.AccountRuleCondition
        Dim ruleCondBody As Outlook.TextRuleCondition
        Dim ruleCondCat As Outlook.CategoryRuleCondition
        Dim ruleCondFrom As Outlook.ToOrFromRuleCondition
        Dim ruleCondHdr As Outlook.TextRuleCondition
        Dim ruleCondSbj As Outlook.TextRuleCondition
        Dim textList() As String
        Dim keywordList As String

        Dim ruleCondSI As Outlook.SenderInAddressListRuleCondition

        Dim ruleCondAddr As Outlook.AddressRuleCondition

        ' m_olRule is the wrapped Outlook rule. Its Exceptions collection holds every possible
        ' condition slot, enabled or not.
        exceptRuleCond = m_olRule.Exceptions                                'fetch the current exception conditions
        xCount = exceptRuleCond.Count                                       'the number of rule exception conditions

        ' The separator starts empty, so nothing is put before the first phrase.
        xSeparator = ""                                                     'setup for no separator after the current condition

        ' Outlook collections are 1-based, so the loop runs from 1 to Count inclusive.
        For ii = 1 To xCount Step 1

            ruleCond = exceptRuleCond(ii)                                   'set the current rule condition
            ' Disabled slots are skipped entirely, so they neither add text nor change the
            ' separator.
            If ruleCond.Enabled Then                                        'skip this rule condition if it is not enabled

                ' Once any phrase has been written, the separator becomes " and " and is never
                ' reset. If the first enabled slot writes nothing because its typed property is
                ' disabled, the next phrase still gets no leading separator.
                If strText <> "" Then                                       'an exception condition already exists, so add an appropriate separator
                    xSeparator = AND_STR
                End If

                ' Branches on the generic condition's type, then reads the matching strongly typed
                ' property from the Exceptions collection to get its details. A type with no
                ' branch here adds no text.
                If ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                    ' The typed property is checked for Enabled again before its details are read.
                    ' Each branch then releases its COM reference by setting it to Nothing.
                    ruleCondAcct = exceptRuleCond.Account                       'handle 'account name is'
                    If ruleCondAcct.Enabled Then
                        strText = strText & xSeparator & "account name is" & " " & _
                                  ruleCondAcct.Account.DisplayName
                    End If
                    ruleCondAcct = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                    Dim ruleCondAnyCat As Outlook.RuleCondition                 'handle 'has a category'
                    ruleCondAnyCat = exceptRuleCond.AnyCategory
                    If ruleCondAnyCat.Enabled Then strText = strText & xSeparator & "has a category"
                    ruleCondCat = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                    ruleCondBody = exceptRuleCond.Body                          'handle 'body contains'
                    If ruleCondBody.Enabled Then
                        textList = ruleCondBody.Text
                        ' Keywords come back quoted and joined with " or ", for example {"a","b"}
                        ' gives "'a' or 'b'".
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "body contains" & " " & keywordList
                    End If
                    ruleCondBody = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                    ruleCondSbj = exceptRuleCond.BodyOrSubject                  'handle 'body or subject contains'
                    If ruleCondSbj.Enabled Then
                        textList = ruleCondSbj.Text
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "body or subject contains" & " " & keywordList
                    End If
                    ruleCondSbj = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                    ruleCondCat = exceptRuleCond.Category                        'handle 'has these categories:'
                    If ruleCondCat.Enabled Then
                        textList = ruleCondCat.Categories
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "has these categories:" & " " & keywordList
                    End If
                    ruleCondCat = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                    Dim ruleCondCC As Outlook.RuleCondition                      'handle 'has my name in the cc field'
                    ruleCondCC = exceptRuleCond.CC
                    If ruleCondCC.Enabled Then
                        strText = strText & xSeparator & "has my name in the CC field"
                    End If
                    ruleCondCC = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                    'handle 'message was received in a specified time period'
                    strText = strText & xSeparator & "message was received in a specified time period"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                    'handle 'message is flagged for the specified action'
                    strText = strText & xSeparator & "message is flagged for the specified action"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                    Dim ruleCondFn As Outlook.FormNameRuleCondition             'handle 'message uses this form'
                    ruleCondFn = exceptRuleCond.FormName
                    If ruleCondFn.Enabled Then
                        strText = strText & xSeparator & "message uses the form " & ruleCondFn.FormName
                    End If
                    ruleCondFn = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                    ' Lists each sender by display name. Each sender's SMTP address goes into
                    ' m_contactsList, which makes these exceptions available beyond the text
                    ' returned here.
                    ruleCondFrom = exceptRuleCond.From                        'handle 'sender is
                    If ruleCondFrom.Enabled Then
                        recipList = ""
                        olRcipt = ruleCondFrom.Recipients
                        ' The jj > 1 test puts " or " only between names. Two recipients Ann and
                        ' Bob give "Ann or Bob".
                        For jj = 1 To olRcipt.Count Step 1
                            If jj > 1 Then recipList = recipList & OR_STR
                            olRecip = olRcipt.Item(jj)
                            recipList = recipList & olRecip.Name
                            ' GetRecipientSMTPAddress falls back to the recipient's name when no
                            ' address can be found. So the list can hold display names as well as
                            ' addresses.
                            Dim xAddr As String = GetRecipientSMTPAddress(olRecip)  'add recipitne email address to exclusion list
                            m_contactsList.Add(xAddr)
                        Next
                        strText = strText & xSeparator & "sender is" & " " & recipList
                    End If
                    ruleCondFrom = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                    Dim ruleCondFrmAnyRSSFd As Outlook.RuleCondition           'handle 'message is from any RSS feed'
                    ruleCondFrmAnyRSSFd = exceptRuleCond.FromAnyRSSFeed
                    If ruleCondFrmAnyRSSFd.Enabled Then
                        strText = strText & xSeparator & "message is from any RSS feed"
                    End If
                    ruleCondFrmAnyRSSFd = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                    Dim ruleCondFrmRSSFd As Outlook.FromRssFeedRuleCondition    'handle 'message is from these RSS feeds'
                    ruleCondFrmRSSFd = exceptRuleCond.FromRssFeed
                    If ruleCondFrmRSSFd.Enabled Then
                        textList = ruleCondFrmRSSFd.FromRssFeed
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "message is from these RSS feeds:" & " " & _
                                         keywordList
                    End If
                    ruleCondFrmRSSFd = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                    Dim ruleCondAttch As Outlook.RuleCondition                 'handle 'message has an attachment'
                    ruleCondAttch = exceptRuleCond.HasAttachment
                    If ruleCondAttch.Enabled Then
                        strText = strText & xSeparator & "message has an attachment"
                    End If
                    ruleCondAttch = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                    Dim ruleCondImportnce As Outlook.ImportanceRuleCondition   'handle 'message has this level of importance'
                    ruleCondImportnce = exceptRuleCond.Importance
                    If ruleCondImportnce.Enabled Then
                        ' Importance.ToString gives the enum member's name, for example
                        ' "olImportanceHigh", rather than a friendly word.
                        strText = strText & xSeparator & "message has " & _
                            ruleCondImportnce.Importance.ToString() & " level of importance"
                    End If
                    ruleCondImportnce = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                    'handle 'rule can only run on this machine'
                    strText = strText & xSeparator & "rule can only run on this machine"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                    Dim ruleCondMtgInvUp As Outlook.RuleCondition              'handle 'message is a meeting item or update
                    ruleCondMtgInvUp = exceptRuleCond.MeetingInviteOrUpdate
                    If ruleCondMtgInvUp.Enabled Then
                        strText = strText & xSeparator & "message is a meeting item or update"
                    End If
                    ruleCondMtgInvUp = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                    ruleCondHdr = exceptRuleCond.MessageHeader                  'handle 'message header contains'
                    If ruleCondHdr.Enabled Then
                        textList = ruleCondHdr.Text
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "message header contains" & " " & keywordList
                    End If
                    ruleCondHdr = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                    Dim ruleCondNotTo As Outlook.RuleCondition              'handle 'message does not have my name in the To field'
                    ruleCondNotTo = exceptRuleCond.NotTo
                    If ruleCondNotTo.Enabled Then
                        strText = strText & xSeparator & "message does not have my name in the To field"
                    End If
                    ruleCondNotTo = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                    Dim ruleCondOnlyToMe As Outlook.RuleCondition              'handle 'message is only to me'
                    ruleCondOnlyToMe = exceptRuleCond.OnlyToMe
                    If ruleCondOnlyToMe.Enabled Then
                        strText = strText & xSeparator & "message is only to me"
                    End If
                    ruleCondOnlyToMe = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                    'handle 'message is an out of office message'
                    strText = strText & xSeparator & "message is an out of office message"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                    'handle 'rule can only run on a specific machine'
                    strText = strText & xSeparator & "this rule can only run on a specific machine that is not this one"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                    'handle 'document property is exactly, contains, or does not contain specified properties'
                    strText = strText & xSeparator & "document property is exactly, contains, or does not contain specified properties"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                    'handle 'recipients whose email address contains specified text are in the To, CC, or BCC fields'
                    ruleCondAddr = exceptRuleCond.RecipientAddress
                    If ruleCondAddr.Enabled Then
                        textList = ruleCondAddr.Address
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "recipient address contains" & " " & keywordList
                    End If
                    ruleCondAddr = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                    ruleCondAddr = exceptRuleCond.SenderAddress                'handle 'sender email address contains'
                    If ruleCondAddr.Enabled Then
                        textList = ruleCondAddr.Address
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "sender address contains" & " " & keywordList
                    End If
                    ruleCondAddr = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                    ruleCondSI = exceptRuleCond.SenderInAddressList            'handle 'sender is in the specified list of addresses'
                    If ruleCondSI.Enabled Then
                        ' AddressList is held in an Object and passed on. The call converts it to
                        ' Outlook.AddressList at run time, and only that list's name is shown.
                        Dim allContacts As Object                                'caller gets it , iterates it . . .
                        allContacts = ruleCondSI.AddressList
                        keywordList = FetchAddressListNamesFromList(allContacts)
                        strText = strText & xSeparator & "sender is in the address list specified by" & " " & keywordList
                    End If
                    ruleCondSI = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                    'handle 'message is this level of sensitivity'
                    strText = strText & xSeparator & "message is marked with the specified level of sensitivity"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                    ' Handled exactly like the From branch and reuses the same variables. The only
                    ' difference is the label, and these recipients also feed m_contactsList.
                    ruleCondFrom = exceptRuleCond.SentTo                       'handle 'sent to (someone) - To or CC fields'
                    If ruleCondFrom.Enabled Then
                        recipList = ""
                        olRcipt = ruleCondFrom.Recipients
                        For jj = 1 To olRcipt.Count Step 1
                            If jj > 1 Then recipList = recipList & OR_STR
                            olRecip = olRcipt.Item(jj)
                            recipList = recipList & olRecip.Name
                            Dim xAddr As String = GetRecipientSMTPAddress(olRecip)  'add recipitne email address to exclusion list
                            m_contactsList.Add(xAddr)
                        Next
                        strText = strText & xSeparator & "sent to recipients (To or CC):" & " " & recipList
                    End If
                    ruleCondFrom = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                    'handle 'message has this size'
                    strText = strText & xSeparator & "message has a certain size"

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                    ruleCondSbj = exceptRuleCond.Subject                       'handle 'subject contains'
                    If ruleCondSbj.Enabled Then
                        textList = ruleCondSbj.Text
                        keywordList = FetchTextFromList(textList)                'identify text fields
                        strText = strText & xSeparator & "subject contains" & " " & keywordList
                    End If
                    ruleCondSbj = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                    Dim ruleCondToMe As Outlook.RuleCondition                   'handle 'message is sent to me'
                    ruleCondToMe = exceptRuleCond.ToMe
                    If ruleCondToMe.Enabled Then
                        strText = strText & xSeparator & "message is sent to me"
                    End If
                    ruleCondToMe = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                    Dim ruleCondToOrCc As Outlook.RuleCondition              'handle 'message has my name in the to or cc field'
                    ruleCondToOrCc = exceptRuleCond.ToOrCc
                    If ruleCondToOrCc.Enabled Then
                        strText = strText & xSeparator & "message has my name in the To or CC field"
                    End If
                    ruleCondToOrCc = Nothing

                ElseIf ruleCond.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                    ' An unknown condition type still gets a placeholder phrase, so it is not
                    ' silently dropped.
                    strText = strText & xSeparator & "unrecognized rule"
                End If
            End If
        Next

        ' The prefix is added only when at least one phrase was produced, so a rule with no active
        ' exceptions returns "".
        If strText <> "" Then strText = "except when " & strText

        Return strText

ErrHandler:
        ' Reports Err.Description with this method's name as the caption. Control then reaches End
        ' Function, and the function returns the empty string set at its start.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ExceptionsAsText")
    End Function

    ''' <summary>
    ''' Wraps each item in single quotes and joins the items with " or ", or with " and " when
    ''' fromActions is True. For example {"x","y","z"} gives "'x' or 'y' or 'z'", and an empty array
    ''' gives "".
    ''' </summary>
    Private Function FetchTextFromList(ByVal theTextList() As String, Optional ByVal fromActions As Boolean = False) As String
        Dim bRetVal As String = ""
        Dim txtList As String = ""
        Dim ii As Integer

        ' ii > 0 ensures the joining word goes only between items, never before the first.
        For ii = 0 To theTextList.Length - 1 Step 1  'process each text item in the list of text items
            If ii > 0 Then
                If fromActions Then
                    txtList = txtList & " " & "and" & " "
                Else
                    txtList = txtList & " " & "or" & " "
                End If
            End If
            txtList = txtList & "'" & theTextList(ii) & "'"
        Next
        bRetVal = txtList
        Return bRetVal
    End Function

    ''' <summary>
    ''' Returns just the quoted name of the single address list, for example 'Contacts'. No members
    ''' of the list are read.
    ''' </summary>
    Private Function FetchAddressListNamesFromList(ByVal theAddressList As Outlook.AddressList) As String
        Dim bRetVal As String
        Dim txtList As String = String.Empty
        bRetVal = ""
        txtList = txtList & "'" & theAddressList.Name & "'"
        bRetVal = txtList
        Return bRetVal
    End Function

    ''' <summary>
    ''' Resolves a recipient to an SMTP address if it can, otherwise to its display name. Because of
    ''' Option Compare Text, the Type test against "EX" ignores case.
    ''' </summary>
    Private Function GetRecipientSMTPAddress(ByVal recip As Outlook.Recipient) As String
        On Error GoTo ErrHandler

        Dim olAddrEntry As Outlook.AddressEntry
        Dim bRetVal As String = ""

        ' Reading AddressEntry can fail for unresolved recipients. Any failure goes to the handler
        ' below.
        olAddrEntry = recip.AddressEntry
        If olAddrEntry IsNot Nothing Then
            ' An Exchange-type entry can still be tagged as an SMTP entry, and then its Address is
            ' used directly. Otherwise the SMTP address is read as a MAPI property through
            ' PropertyAccessor.
            If olAddrEntry.Type = "EX" Then 'for X500 email addresses
                If olAddrEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olSmtpAddressEntry Then
                    bRetVal = olAddrEntry.Address
                Else
                    ' GetProperty returns an Object, and assigning it to a String converts it. A
                    ' missing property raises an error, which goes to the handler.
                    Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E" 'H 39ED001E for x400
                    Dim olPA As Outlook.PropertyAccessor = recip.PropertyAccessor
                    bRetVal = olPA.GetProperty(PR_SMTP_ADDRESS)
                End If
            Else
                ' Non-Exchange entries use the recipient's own Address. The entry's Address is the
                ' fallback when that is empty.
                bRetVal = recip.Address
                If bRetVal = "" Then
                    If olAddrEntry.Type = "EX" Then 'for X500 email addresses
                        Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E" 'H 39ED001E for x400
                        Dim olPA As Outlook.PropertyAccessor = recip.PropertyAccessor
                        bRetVal = olPA.GetProperty(PR_SMTP_ADDRESS)
                    Else
                        bRetVal = olAddrEntry.Address
                    End If
                End If
            End If
        Else
            ' Without an address entry, only the recipient's Address is available.
            bRetVal = recip.Address
        End If
        olAddrEntry = Nothing

        ' The final fallback is the display name, so a normal return is an empty string only when
        ' the name is also empty.
        If bRetVal = "" Then
            bRetVal = recip.Name
        End If

        Return bRetVal

ErrHandler:
        ' After the messages, the function ends without assigning its own name, so the caller gets
        ' the default Nothing rather than bRetVal.
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.GetRecipientSMTPAddress")
        If olAddrEntry IsNot Nothing Then
            Call CYSUtil.YSUtil_MsgBox("More information: AddressEntryType: " & olAddrEntry.AddressEntryUserType.ToString & "; Address: " & olAddrEntry.Address, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.GetRecipientInformation")
        End If

        ' Clearing Err stops the error from reaching the caller. The caller therefore carries on
        ' with the value returned.
        Err.Clear()
    End Function

    ''' <summary>
    ''' A shared counterpart of GetRecipientSMTPAddress that reports all of its results through
    ''' ByRef arguments: SMTP address, display name, address-entry type and entry ID. It also tries
    ''' the entry's ExchangeUser PrimarySmtpAddress before the MAPI property.
    ''' </summary>
    Public Shared Sub GetRecipientInformation(ByRef recip As Outlook.Recipient, _
                                              ByRef SMTPAddress As String, _
                                              ByRef fullName As String, _
                                              ByRef recipType As String, _
                                              ByRef addrEntryId As String)
        On Error GoTo ErrHandler

        SMTPAddress = ""
        ' fullName is set first, so it is already filled if a later step fails. recipType is only
        ' assigned further down and may stay unchanged after an early error.
        fullName = recip.Name
        addrEntryId = ""

        Dim olAddrEntry As Outlook.AddressEntry
        olAddrEntry = recip.AddressEntry
        If olAddrEntry IsNot Nothing Then
            ' The entry's Type and ID are recorded before any address lookup, so they are returned
            ' even when the SMTP address falls back to the name.
            recipType = olAddrEntry.Type
            addrEntryId = olAddrEntry.ID
            If olAddrEntry.Type = "EX" Then 'for X500 email addresses
                ' Same order as GetRecipientSMTPAddress: first the direct SMTP entry, then the
                ' Exchange user, then the MAPI property.
                If olAddrEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olSmtpAddressEntry Then
                    SMTPAddress = olAddrEntry.Address
                Else
                    Dim exchUser As Outlook.ExchangeUser
                    ' GetExchangeUser returns Nothing when the entry does not map to an Exchange
                    ' user. The code then falls back to PropertyAccessor.
                    exchUser = olAddrEntry.GetExchangeUser
                    If exchUser IsNot Nothing Then
                        SMTPAddress = exchUser.PrimarySmtpAddress
                    Else
                        Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E" 'H 39ED001E for x400
                        Dim olPA As Outlook.PropertyAccessor = recip.PropertyAccessor
                        SMTPAddress = olPA.GetProperty(PR_SMTP_ADDRESS)
                    End If
                End If
            Else
                SMTPAddress = recip.Address
                If SMTPAddress = "" Then
                    If olAddrEntry.Type = "EX" Then 'for X500 email addresses
                        Dim exchUser As Outlook.ExchangeUser
                        exchUser = olAddrEntry.GetExchangeUser
                        If exchUser IsNot Nothing Then
                            SMTPAddress = exchUser.PrimarySmtpAddress
                        Else
                            Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E" 'H 39ED001E for x400
                            Dim olPA As Outlook.PropertyAccessor = recip.PropertyAccessor
                            SMTPAddress = olPA.GetProperty(PR_SMTP_ADDRESS)
                        End If
                    Else
                        SMTPAddress = olAddrEntry.Address
                    End If
                End If
            End If
        Else
            ' Without an address entry the type is reported as "smtp" and the entry ID stays "".
            recipType = "smtp"
            SMTPAddress = recip.Address
        End If
        olAddrEntry = Nothing

        ' The display name is the final fallback, matching GetRecipientSMTPAddress.
        If SMTPAddress = "" Then
            SMTPAddress = recip.Name
        End If

        ' Exit Sub keeps the normal path from running into the error handler below.
        Exit Sub
ErrHandler:
        Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.GetRecipientInformation")
        If olAddrEntry IsNot Nothing Then
            Call CYSUtil.YSUtil_MsgBox("More information: AddressEntryType: " & olAddrEntry.AddressEntryUserType.ToString & "; Address: " & olAddrEntry.Address, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.GetRecipientInformation")
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Builds a &lt;Rule&gt; element with one CRLF-terminated child per line. The order is Enabled,
    ''' ExecutionOrder, Name, IsLocalRule and RuleType, followed by the condition, action and
    ''' exception blocks.
    ''' </summary>
    Public Function XMLText() As String
        'Purpose:   To convert the rule into XML text
        'Inputs:    none
        'Return:    The entire rule as XML text.

        Dim myText As String = "<Rule>" & vbCrLf
        ' Booleans and numbers are written with ToString, giving values such as "True". Only Name
        ' passes through XMLEncode.
        myText &= "  <Enabled>" & Enabled.ToString & "</Enabled>" & vbCrLf
        myText &= "  <ExecutionOrder>" & ExecutionOrder.ToString & "</ExecutionOrder>" & vbCrLf
        myText &= "  <Name>" & XMLEncode(Name) & "</Name>" & vbCrLf
        myText &= "  <IsLocalRule>" & IsLocalRule.ToString & "</IsLocalRule>" & vbCrLf
        myText &= "  <RuleType>" & RuleType.ToString & "</RuleType>" & vbCrLf
        ' The three blocks are appended in the order conditions, actions, exceptions, all inside
        ' <Rule>.
        myText &= ConditionsAsXML()
        myText &= ActionsAsXML()
        myText &= ExceptionsAsXML()
        myText &= "</Rule>" & vbCrLf

        XMLText = myText
        ' The returned value is set before logging, and the full XML is also written to the log.
        GlobalShared.WriteToLog("XMLText", "Backup XML Text:" & myText)
    End Function

    ''' <summary>
    ''' "&amp;" is replaced first so the ampersands added by "&amp;lt;" and "&amp;gt;" are not
    ''' escaped again. For example "a&lt;b&amp;c" becomes "a&amp;lt;b&amp;amp;c". Quote characters
    ''' are left unchanged.
    ''' </summary>
    Private Function XMLEncode(ByVal expression As String) As String
        Dim bRetVal As String = expression
        ' CompareMethod.Text makes the match case-insensitive. That has no effect on these symbol
        ' characters but matters in XMLDecode.
        bRetVal = Replace(bRetVal, "&", "&amp;", , , CompareMethod.Text)
        bRetVal = Replace(bRetVal, "<", "&lt;", , , CompareMethod.Text)
        bRetVal = Replace(bRetVal, ">", "&gt;", , , CompareMethod.Text)
        Return bRetVal
    End Function
    ''' <summary>
    ''' Reverses XMLEncode. Because the comparison is case-insensitive, "&amp;LT;" also decodes to
    ''' "&lt;".
    ''' </summary>
    Private Function XMLDecode(ByVal expression As String) As String
        Dim bRetVal As String = expression
        bRetVal = Replace(bRetVal, "&lt;", "<", , , CompareMethod.Text)
        bRetVal = Replace(bRetVal, "&gt;", ">", , , CompareMethod.Text)
        ' "&amp;" is decoded last so that "&amp;lt;" becomes the literal text "&lt;" rather than
        ' "<".
        bRetVal = Replace(bRetVal, "&amp;", "&", , , CompareMethod.Text)
        Return bRetVal
    End Function

End Class

End Namespace
