Option Compare Text
Option Strict Off
Option Explicit On

#Region " Imports "

Imports System.Collections.Specialized

Imports Outlook = Microsoft.Office.Interop.Outlook

Imports GlobalShared
Imports ElnetoShared

#End Region

''' -----------------------------------------------------------------------------
''' Project	 : PowerRulesManager
''' Class	 : CPowerRule
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' CPowerRule is an override of the Outlook Rule object.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Partial Public Class CPowerRule
    Implements Outlook.Rule

#Region " Class Member Declarations "

#End Region

#Region " Public Functions and Subs "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns an expression of the Exceptions properties and values as a String
    ''' </summary>
    ''' <returns>String.  The Exceptions phrase text</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function ExceptionsAsText() As String
        On Error GoTo ErrorHandler
        ExceptionsAsText = "" 'Initializing return value
        Dim intest1 As Integer
        Dim strExceptionsText As String = ""
        Dim intCatIndex As Integer
        Dim strCategoryValue As String
        Dim strExceptionQuestion As String   'The antecedent string to be added before the Exceptions phrase.

        Dim olExceptions As Outlook.RuleConditions          'Declares an Exceptions Conditions variable that holds all exceptions.
        Dim iOLExceptionCount As String                   'Holds a String version of the total number of exceptions in the Exceptions Conditions collection. Used to figure out the loop.
        Dim olExceptionCondition As Outlook.RuleCondition  'Declares an Exception Condition variable that is the specific condition we are working with at the moment in this loop pass.

        'Declare the phrase objects.
        Dim olCCPhrase As Outlook.RuleCondition
        Dim olNotToPhrase As Outlook.RuleCondition
        Dim olToMePhrase As Outlook.RuleCondition
        Dim olToOrCCPhrase As Outlook.RuleCondition
        Dim olSubjectPhrase As Outlook.TextRuleCondition
        Dim olBodyPhrase As Outlook.TextRuleCondition
        Dim olBodyOrSubjectPhrase As Outlook.TextRuleCondition
        Dim olMessageHeaderPhrase As Outlook.TextRuleCondition
        Dim olFromPhrase As Outlook.ToOrFromRuleCondition
        Dim olSentToPhrase As Outlook.ToOrFromRuleCondition
        Dim olAccountPhrase As Outlook.AccountRuleCondition
        Dim olAnyCategoryPhrase As Outlook.RuleCondition
        Dim olCategoryPhrase As Outlook.CategoryRuleCondition
        Dim olFormNamePhrase As Outlook.FormNameRuleCondition
        Dim olOnlyToMePhrase As Outlook.RuleCondition
        Dim olFromAnyRSSFeedPhrase As Outlook.RuleCondition
        Dim olFromRSSFeedPhrase As Outlook.FromRssFeedRuleCondition
        Dim olHasAttachmentPhrase As Outlook.RuleCondition
        Dim olImportancePhrase As Outlook.ImportanceRuleCondition
        Dim olMeetingInviteOrUpdatePhrase As Outlook.RuleCondition
        Dim olSenderAddressPhrase As Outlook.AddressRuleCondition
        Dim olRecipientAddressPhrase As Outlook.AddressRuleCondition
        Dim olSenderInAddressListPhrase As Outlook.SenderInAddressListRuleCondition
        Dim strValue As String
        Dim strArrayListItems() As String
        Dim recips As Outlook.Recipients
        Dim recip As Outlook.Recipient

        ' m_olRule must already be set. If it is Nothing, the failure goes to the error handler
        ' and the result is empty.
        olExceptions = m_olRule.Exceptions    'Get the Exceptions condition collection.
        iOLExceptionCount = olExceptions.Count

        'Begin the loop
        strExceptionsText = ""
        strExceptionQuestion = ""
        ' Under Option Strict Off the String count is converted to Integer for the loop. The
        ' collection is 1-based. A count of 0 skips the loop, so the result is an empty string.
        For intest1 = 1 To iOLExceptionCount
            'Get the object set in the Exceptions Conditions object
            olExceptionCondition = olExceptions.Item(intest1)

            'We are not processing any disabled exceptions.
            If olExceptionCondition.Enabled = False Then Continue For

            'Once text has been added, the next phrase is joined with " and ".
            If strExceptionsText <> "" Then strExceptionQuestion = " and "

            'Determine what type the current condition is, and work up its saved string.
            If olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                'Exceptions are based on certain accounts.
                olAccountPhrase = olExceptions.Account
                If olAccountPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "account name is " & CStr(olAccountPhrase.Account.DisplayName)
                olAccountPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                'Exceptions are for any category.
                olAnyCategoryPhrase = olExceptions.AnyCategory  'Gets a RuleCondition reference
                If olAnyCategoryPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "has a category"
                ' The Enabled check on the typed condition gates the text. A disabled condition
                ' adds nothing, and the joiner stays as it was.
                olCategoryPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                'The Exceptions are based on body text.
                olBodyPhrase = olExceptions.Body   'Gets a TextRuleCondition reference
                If olBodyPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olBodyPhrase.Text   'Collect the string list values of the TextRuleCondition into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "body contains " & strValue
                End If
                olBodyPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                'The Exceptions are based on message text in the body or subject.
                olBodyOrSubjectPhrase = olExceptions.BodyOrSubject   'Gets a TextRuleCondition reference
                If olBodyOrSubjectPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olBodyOrSubjectPhrase.Text   'Collect the string list values of the TextRuleCondition into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "body or subject contains " & strValue
                End If
                olBodyOrSubjectPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                'Rule is based on certain categories.
                olCategoryPhrase = olExceptions.Category
                If olCategoryPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olCategoryPhrase.Categories     'Collect the string list values into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "has these categories: " & strValue
                End If
                olCategoryPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                'Rule is based on messages with my name in the Cc field.
                olCCPhrase = CType(olExceptions.CC, Outlook.RuleCondition)          'Gets a RuleCondition reference.
                If olCCPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "has my name in the CC field"

                olCCPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                'The Exception relates to the time period the message was received.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "message was received in a specified time period"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                'The message has a flag order for a specific action.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "message is flagged for the specified action"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                'The Exceptions are only based on certain forms.
                olFormNamePhrase = olExceptions.FormName
                If olFormNamePhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message uses the form " & olFormNamePhrase.FormName
                olFormNamePhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                'The Exception is to be from particular people or groups.
                olFromPhrase = olExceptions.From     'Gets a ToOrFromRuleCondition reference.
                If olFromPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    recips = olFromPhrase.Recipients
                    With recips
                        For intCatIndex = 1 To .Count
                            ' " or " goes between names, so two recipients give "sender is A or
                            ' B".
                            If intCatIndex > 1 Then strValue = strValue & " or "
                            recip = .Item(intCatIndex)
                            strValue = strValue & recip.Name
                            ' The text shows each recipient's display name, while the contacts
                            ' list gets the SMTP address. It gets the name when no address is
                            ' found, or "" when the lookup fails.
                            strCategoryValue = GetRecipientSMTPAddress(recip)

                            'Add the value to the PowerRule contacts collection
                            m_contactsList.Add(strCategoryValue)
                        Next
                    End With
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "sender is " & strValue
                End If
                olFromPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                'The Exceptions are based on messages from any RSS feeds.
                olFromAnyRSSFeedPhrase = olExceptions.FromAnyRSSFeed    'Gets a RuleCondition reference.
                If olFromAnyRSSFeedPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message is from any RSS feed"
                olFromAnyRSSFeedPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                'The Exceptions are based on messages from certain RSS feeds.
                olFromRSSFeedPhrase = olExceptions.FromRssFeed    'Gets a FromRssFeedRuleCondition reference.
                If olFromRSSFeedPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message is from these RSS feeds: " & FetchTextFromList(olFromRSSFeedPhrase.FromRssFeed)
                olFromRSSFeedPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                'The Exceptions are based on messages that have attachments.
                olHasAttachmentPhrase = olExceptions.HasAttachment   'Gets a RuleCondition reference.
                If olHasAttachmentPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message has an attachment"
                olHasAttachmentPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                'The Exceptions are based on message importance.
                olImportancePhrase = olExceptions.Importance     'Gets an ImportanceRuleCondition reference
                ' The importance value is cast to the enum and printed with ToString, so the text
                ' holds the member name, for example "message has olImportanceHigh level of
                ' importance".
                If olImportancePhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message has " & CType(olImportancePhrase.Importance, Outlook.OlImportance).ToString & " level of importance"
                olImportancePhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                'The Exception is based on the rule running only on this machine.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "rule can only run on this machine"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                'The Exceptions are based on meeting invitation or updates.
                olMeetingInviteOrUpdatePhrase = olExceptions.MeetingInviteOrUpdate    'Gets a RuleCondition reference.
                If olMeetingInviteOrUpdatePhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message is a meeting item or update"
                olMeetingInviteOrUpdatePhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                'The Exceptions are based on text in the message header.
                olMessageHeaderPhrase = olExceptions.MessageHeader       'Gets a TextRuleCondition reference.
                If olMessageHeaderPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olMessageHeaderPhrase.Text   'Collect the string list values of the TextRuleCondition into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "message header contains " & strValue
                End If
                olMessageHeaderPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                'Exception is based on messages that do not have my name in the To field.
                olNotToPhrase = CType(olExceptions.NotTo, Outlook.RuleCondition) 'Gets a RuleCondition reference.
                If olNotToPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message does not have my name in the To field"

                olNotToPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                'Exception is based on messages sent only to me.
                olOnlyToMePhrase = CType(olExceptions.OnlyToMe, Outlook.RuleCondition)   'Gets a RuleCondition reference.
                If olOnlyToMePhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message is only to me"
                olOnlyToMePhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                'Exception is based on Out of Office messages.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "message is an out of office message"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                'Exception is based on the rule running on another machine.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "this rule can only run on a specific machine that is not this one"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                'The Exceptions are based on document properties being those entered.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "document property is exactly, contains, or does not contain specified properties"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                'The Exceptions are based on recipient address.
                olRecipientAddressPhrase = olExceptions.RecipientAddress    'Gets an AddressRuleCondition reference.
                If olRecipientAddressPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olRecipientAddressPhrase.Address   'Collect the string list values into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "recipient address contains " & strValue
                End If
                olRecipientAddressPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                'The Exceptions are based on sender address.
                olSenderAddressPhrase = olExceptions.SenderAddress     'Gets an AddressRuleCondition reference.
                If olSenderAddressPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olSenderAddressPhrase.Address      'Collect the string list values into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "sender address contains " & strValue
                End If
                olSenderAddressPhrase = Nothing


            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                'The Exceptions are based on sender being in an Address Book.
                Dim olAddrList As Outlook.AddressList
                olSenderInAddressListPhrase = olExceptions.SenderInAddressList   'Gets a SenderInAddressListRuleCondition reference.
                If olSenderInAddressListPhrase.Enabled Then
                    'Extract the distribution list names for this object.
                    olAddrList = olSenderInAddressListPhrase.AddressList
                    strValue = FetchAddressListNamesFromList({olAddrList})
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "sender is in the address list specified by " & strValue
                End If
                olSenderInAddressListPhrase = Nothing


            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                'The Exceptions are based on message sensitivity levels.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "message is marked with the specified level of sensitivity"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                'The Exceptions are based on message sent to certain recipients (either To: or Cc:)
                olSentToPhrase = olExceptions.SentTo  'Gets a ToOrFromRuleCondition reference.
                If olSentToPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    recips = olSentToPhrase.Recipients
                    With recips
                        For intCatIndex = 1 To .Count
                            If intCatIndex > 1 Then strValue = strValue & " or "
                            recip = .Item(intCatIndex)
                            strValue = strValue & recip.Name
                            ' Same rule as for the sender list: the names go into the text and the
                            ' resolved addresses go into m_contactsList.
                            strCategoryValue = GetRecipientSMTPAddress(recip)

                            'Add the value to the PowerRule contacts collection
                            m_contactsList.Add(strCategoryValue)
                        Next
                    End With
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "sent to recipients (To or CC): " & strValue
                End If
                olSentToPhrase = Nothing


            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                'The Exceptions are based on message size.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "message has a certain size"

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                'The Exceptions are based on subject text.
                olSubjectPhrase = olExceptions.Subject        'Gets a TextRuleCondition reference
                If olSubjectPhrase.Enabled Then
                    strValue = "" 'Clear the variable
                    strArrayListItems = olSubjectPhrase.Text   'Collect the string list values of the TextRuleCondition into an array
                    strValue = FetchTextFromList(strArrayListItems)  'Extract text from the StringList
                    strExceptionsText = strExceptionsText & strExceptionQuestion & "subject contains " & strValue
                End If
                olSubjectPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                'The Exceptions are based on being sent to me.
                olToMePhrase = CType(olExceptions.ToMe, Outlook.RuleCondition)        'Gets a RuleCondition reference.
                If olToMePhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message is sent to me"
                olToMePhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                'The Exceptions are based on messages with my name in the To or CC field.
                olToOrCCPhrase = CType(olExceptions.ToOrCc, Outlook.RuleCondition)    'Gets a RuleCondition reference.
                If olToOrCCPhrase.Enabled Then strExceptionsText = strExceptionsText & strExceptionQuestion & "message has my name in the To or CC field"

                olToOrCCPhrase = Nothing

            ElseIf olExceptionCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                'Default decision when no identifiable Exception condition.
                strExceptionsText = strExceptionsText & strExceptionQuestion & "unrecognized rule"

            End If

        Next intest1

        '处理结果文本
        If strExceptionsText <> "" Then
            ' The prefix is added only when some phrase was produced. An empty return means no
            ' enabled exception of a handled type was found.
            strExceptionsText = "except when " & strExceptionsText
        End If

        Return strExceptionsText

' This label is reached only through an error, because the normal path returns above. The user
' sees a message box, and the function returns the empty string set at entry, so any text built so
' far is dropped.
ErrorHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(msg, _
                               MsgBoxResult.Ok, _
                               "PowerRulesManager.CPowerRule.ExceptionsAsText")

    End Function

    ''' <summary>
    ''' Wraps each item in single quotes and joins the items with " or ", or with " and " when
    ''' fromActions is True. For example {"a","b"} gives "'a' or 'b'". An empty array gives "", and
    ''' a Nothing array throws on Length. Quotes inside an item are not escaped.
    ''' </summary>
    Private Function FetchTextFromList(ByVal theTextList As String(), Optional ByVal fromActions As Boolean = False) As String
        FetchTextFromList = "" 'Initializing return value
        Dim i As Integer
        Dim retVal As String = "" 'Processing return value

        For i = 0 To theTextList.Length - 1
            If i > 0 Then
                If fromActions Then
                    retVal = retVal & " and "
                Else
                    retVal = retVal & " or "
                End If
            End If
            retVal = retVal & "'" & theTextList(i) & "'"
        Next
        FetchTextFromList = retVal

    End Function
    ''' <summary>
    ''' Joins the list names the same way, always with " or ". For example two lists give "'A' or
    ''' 'B'". An empty array gives "", and a Nothing array throws on Length.
    ''' </summary>
    Private Function FetchAddressListNamesFromList(ByVal theAddressLists As Outlook.AddressList()) As String
        FetchAddressListNamesFromList = "" 'Initializing return value
        Dim i As Integer
        Dim addrList As Outlook.AddressList
        Dim retVal As String = "" 'Processing return value

        For i = 0 To theAddressLists.Length - 1
            If i > 0 Then
                retVal = retVal & " or "
            End If
            addrList = theAddressLists(i)
            retVal = retVal & "'" & addrList.Name & "'"
            addrList = Nothing
        Next
        FetchAddressListNamesFromList = retVal

    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the recipient SMTP address from the Recipient configuration.
    ''' There can be several address options: AE, EX or SMTP.  Sometimes, depending
    ''' on cases, address can be in recip.Address or in recip.AddressEntry.Address
    ''' </summary>
    ''' <param name="recip">Outlook Recipient object</param>
    ''' <returns></returns>
    ''' <remarks>This method works for recip objects that do not need to be refreshed
    ''' at writing into the rule.</remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetRecipientSMTPAddress(ByVal recip As Outlook.Recipient) As String
        On Error GoTo ErrorHandler
        Dim addrEntry As Outlook.AddressEntry
        Dim propAccessor As Outlook.PropertyAccessor
        Dim smtpAddress As String

        GetRecipientSMTPAddress = ""
        smtpAddress = ""
        ' Reading AddressEntry once and reusing it keeps the type checks below on the same entry.
        addrEntry = recip.AddressEntry
        If Not addrEntry Is Nothing Then
            'Need to dig a little deeper to get SMTP address
            If addrEntry.Type = "EX" Then
                ' An Exchange entry of SMTP user type already holds an SMTP address. Other
                ' Exchange entries hold an Exchange address, so the SMTP address is read as a MAPI
                ' property of the recipient.
                If addrEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olSmtpAddressEntry Then
                    smtpAddress = addrEntry.Address
                Else
                    'O365 can also return 00000000-...-xxxxE164
                    'We can try addrEntry.GetExchangeUser.PrimarySmtpAddress instead
                    'However this is a weak approach, because DLs don't work
                    'Have to fall back on using PropertyAccessor to read SMTP address
                    Const PR_SMTP_ADDRESS As String = _
                        "http://schemas.microsoft.com/mapi" & _
                        "/proptag/0x39FE001E"
                    propAccessor = recip.PropertyAccessor
                    ' If the property cannot be read, the call fails and the error handler runs.
                    smtpAddress = propAccessor.GetProperty(PR_SMTP_ADDRESS)
                End If
            Else
                ' For other entry types the recipient's Address is tried first. The entry's own
                ' Address is used only when that is empty.
                smtpAddress = recip.Address
                If smtpAddress = "" Then
                    If addrEntry.Type = "EX" Then
                        ' Need to dig a little deeper to get SMTP address
                        Const PR_SMTP_ADDRESS As String = _
                            "http://schemas.microsoft.com/mapi" & _
                                "/proptag/0x39FE001E"
                        propAccessor = recip.PropertyAccessor
                        smtpAddress = propAccessor.GetProperty(PR_SMTP_ADDRESS)
                    Else
                        smtpAddress = addrEntry.Address
                    End If
                End If
            End If
        Else
            ' Without an AddressEntry the recipient's Address is used as it stands.
            smtpAddress = recip.Address
        End If
        addrEntry = Nothing
        ' Falling back to the display name means a successful lookup never returns "" unless the
        ' name itself is empty.
        If smtpAddress = "" Then
            smtpAddress = recip.Name
        End If
        Return smtpAddress
ErrorHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(msg, _
                               MsgBoxResult.Ok, _
                               "PowerRulesManager.CPowerRule.GetRecipientSMTPAddress")
        ' addrEntry is cleared just before the normal return, so this extra detail appears only
        ' when the failure happened before that point. An error raised inside this handler is not
        ' caught by it and passes to the caller.
        If Not addrEntry Is Nothing Then
            msg = "More information: AddressEntryType: " & addrEntry.AddressEntryUserType.ToString _
                & "; Address: " & addrEntry.Address
            CYSUtil.YSUtil_MsgBox(msg, _
                                   MsgBoxResult.Ok, _
                                   "PowerRulesManager.CPowerRule.GetRecipientInformation")
        End If
        ' After the messages the function returns the empty string set at entry, so a failed
        ' lookup hands "" to callers, and ExceptionsAsText adds that "" to the contacts list.
        Err.Clear()

    End Function

    ''' <summary>
    ''' Fills four outputs for one recipient. fullName is always the display name. recipType is the
    ''' entry type, or "smtp" when there is no AddressEntry. addrEntryId is the entry ID, or ""
    ''' without an entry. For Exchange entries, GetExchangeUser is tried before the MAPI property is
    ''' read.
    ''' </summary>
    Public Shared Sub GetRecipientInformation( _
        ByRef recip As Outlook.Recipient, _
        ByRef SMTPAddress As String, _
        ByRef fullName As String, _
        ByRef recipType As String, _
        ByRef addrEntryId As String)
        On Error GoTo ErrorHandler
        Dim addrEntry As Outlook.AddressEntry
        Dim propAccessor As Outlook.PropertyAccessor
        Dim user As Outlook.ExchangeUser


        ' recipType is not reset here, so if the call fails before it is assigned, the caller's
        ' value stays. After an error the other outputs keep whatever was set before the failure.
        ' SMTPAddress can then still be "", because the name fallback below is skipped.
        SMTPAddress = ""
        fullName = recip.Name
        addrEntryId = ""
        addrEntry = recip.AddressEntry
        If Not addrEntry Is Nothing Then
            recipType = addrEntry.Type
            '移除PXXXX后面的DC查询信息，以PXXXX为ID完成匹配。
            addrEntryId = addrEntry.ID
            'Need to dig a little deeper to get SMTP address
            If addrEntry.Type = "EX" Then
                If addrEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olSmtpAddressEntry Then
                    SMTPAddress = addrEntry.Address
                Else
                    user = addrEntry.GetExchangeUser
                    ' GetExchangeUser returns Nothing for entries that are not Exchange users, and
                    ' only then is the property read below used.
                    If Not user Is Nothing Then
                        SMTPAddress = user.PrimarySmtpAddress()
                    Else
                        'O365 can also return 00000000-...-xxxxE164
                        'We can try addrEntry.GetExchangeUser.PrimarySmtpAddress instead
                        'However this is a weak approach, because DLs don't work
                        'Have to fallback on using PropertyAccessor to read SMTP address
                        Const PR_SMTP_ADDRESS As String = _
                           "http://schemas.microsoft.com/mapi" & _
                          "/proptag/0x39FE001E"
                        propAccessor = recip.PropertyAccessor
                        SMTPAddress = propAccessor.GetProperty(PR_SMTP_ADDRESS)
                    End If
                End If
            Else
                SMTPAddress = recip.Address
                If SMTPAddress = "" Then
                    If addrEntry.Type = "EX" Then
                        user = addrEntry.GetExchangeUser
                        If Not user Is Nothing Then
                            SMTPAddress = user.PrimarySmtpAddress()
                        Else
                            ' Need to dig a little deeper to get SMTP address
                            Const PR_SMTP_ADDRESS As String = _
                               "http://schemas.microsoft.com/mapi" & _
                              "/proptag/0x39FE001E"
                            propAccessor = recip.PropertyAccessor
                            SMTPAddress = propAccessor.GetProperty(PR_SMTP_ADDRESS)
                        End If
                    Else
                        SMTPAddress = addrEntry.Address
                    End If
                End If
            End If
        Else
            ' A recipient with no AddressEntry is reported as a plain SMTP one.
            recipType = "smtp"
            SMTPAddress = recip.Address
        End If
        addrEntry = Nothing
        If SMTPAddress = "" Then
            SMTPAddress = recip.Name
        End If
        Exit Sub
ErrorHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(msg, _
                               MsgBoxResult.Ok, _
                               "PowerRulesManager.CPowerRule.GetRecipientInformation")
        ' As in GetRecipientSMTPAddress, the extra detail appears only when the failure came
        ' before addrEntry was cleared. An error inside this handler passes to the caller.
        If Not addrEntry Is Nothing Then
            msg = "More information: AddressEntryType: " & addrEntry.AddressEntryUserType.ToString _
                & "; Address: " & addrEntry.Address
            CYSUtil.YSUtil_MsgBox(msg, _
                                   MsgBoxResult.Ok, _
                                   "PowerRulesManager.CPowerRule.GetRecipientInformation")
        End If
        Err.Clear()

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' returns an XML string describing this Rule.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function XMLText() As String
        ' Builds the backup text by hand. It holds a Rule element with two-space indented fields,
        ' then the conditions, actions and exceptions fragments in that order, with each line
        ' ended by CRLF. Only Name is escaped, because the other fields are Boolean, number or
        ' enum text.
        XMLText = "<Rule>" & vbCrLf

        ' Boolean ToString gives "True" or "False".
        XMLText = XMLText & "  <Enabled>" & Me.Enabled.ToString() & "</Enabled>" & vbCrLf
        XMLText = XMLText & "  <ExecutionOrder>" & Me.ExecutionOrder.ToString() & "</ExecutionOrder>" & vbCrLf
        XMLText = XMLText & "  <Name>" & XMLEncode(Me.Name) & "</Name>" & vbCrLf
        XMLText = XMLText & "  <IsLocalRule>" & Me.IsLocalRule.ToString() & "</IsLocalRule>" & vbCrLf
        ' ToString on the enum writes the member name, not its number.
        XMLText = XMLText & "  <RuleType>" & Me.RuleType.ToString & "</RuleType>" & vbCrLf

        ' The fragment order fixes the element order in the backup, and any reader of the backup
        ' relies on it.
        XMLText = XMLText & ConditionsAsXML()
        XMLText = XMLText & ActionsAsXML()
        XMLText = XMLText & ExceptionsAsXML()

        XMLText = XMLText & "</Rule>" & vbCrLf
        Dim rulexml As String = XMLText
        ' Every call writes the whole rule XML to the log, so large rules produce large log
        ' entries.
        WriteToLog("XMLText", "Backup XML Text:" & XMLText)
        Return rulexml
    End Function

    Private Function XMLEncode(ByVal expression As String) As String
        Dim result As String
        result = expression
        ' The ampersand must be replaced first; otherwise the "&" inside the "&lt;" and "&gt;"
        ' just produced would be encoded again. For example "a<b&c" becomes "a&lt;b&amp;c". Quote
        ' characters are left as they are, which is enough for element text.
        result = Replace(result, "&", "&amp;", , , CompareMethod.Text)
        result = Replace(result, "<", "&lt;", , , CompareMethod.Text)
        result = Replace(result, ">", "&gt;", , , CompareMethod.Text)
        XMLEncode = result
    End Function

    Private Function XMLDecode(ByVal expression As String) As String
        Dim result As String
        result = expression
        ' Only these three entities are recognised, and CompareMethod.Text makes the match
        ' case-insensitive, so "&AMP;" is decoded as well. Other entities such as "&quot;" stay as
        ' they are.
        result = Replace(result, "&lt;", "<", , , CompareMethod.Text)
        result = Replace(result, "&gt;", ">", , , CompareMethod.Text)
        result = Replace(result, "&amp;", "&", , , CompareMethod.Text)
        XMLDecode = result
    End Function

#End Region

End Class
