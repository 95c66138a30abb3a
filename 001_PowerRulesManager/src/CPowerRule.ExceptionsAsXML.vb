Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoInterfaceEngine


''' <summary>
''' CPowerRule interface for Office.Outlook namespace Rule class
''' </summary>
Partial Public Class CPowerRule
    Implements Microsoft.Office.Interop.Outlook.Rule


    ''' <summary>
    ''' Produce XML of the Exceptions to this rule (could be just 
    ''' "<Exceptions></Exceptions>" for no Exceptions.
    ''' </summary>
    Public Function ExceptionsAsXML() As String


        ' Any runtime error from here to the Return jumps to ProcError. The caller then gets an
        ' empty string, not a partial document. An empty result therefore means failure, while
        ' "<Exceptions>" with its closing tag means a rule with no exceptions.
        On Error GoTo ProcError


        Dim xRet As String = ""
        Dim bytBuf() As Byte
        Dim xName As String
        Dim x As String
        Dim c As Integer
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim smtpAddress As String
        Dim name As String
        Dim type As String
        Dim addrEntryId As String

        Dim RulCon As Outlook.RuleCondition
        Dim RulCond As Outlook.RuleCondition
        Dim RulCondition As Outlook.RuleCondition
        Dim RulCondAcct As Outlook.AccountRuleCondition
        Dim RulCondAdd As Outlook.AddressRuleCondition
        Dim RulCondCat As Outlook.CategoryRuleCondition
        Dim RulCondFrm As Outlook.FormNameRuleCondition
        Dim RulCondFromUs As Outlook.ToOrFromRuleCondition
        Dim RulCondRSS As Outlook.FromRssFeedRuleCondition
        Dim RulCondImp As Outlook.ImportanceRuleCondition
        Dim RulCondText As Outlook.TextRuleCondition
        Dim RulCondText1 As Outlook.TextRuleCondition
        Dim RulCondUser As Outlook.ToOrFromRuleCondition
        Dim RulCondAdrList As Outlook.SenderInAddressListRuleCondition
        Dim Recip As Outlook.Recipient
        Dim Recips As Outlook.Recipients
        Dim RulCons As Outlook.RuleConditions
        Dim RulConsCount As String
        Dim index As Integer
        Dim f As Integer
        Dim arrString() As String
        Dim Addr As Outlook.AddressList
        Dim AdrL As Object

        ' All output is built by appending to this one string. Every element after the opening tag
        ' begins with a new line and two spaces of indent, and data elements use four.
        xRet = "<Exceptions>"
        xName = "" 'make sure this will not see a prev name off the end of the string
        '----------------------------------------------------------
        ' conditions
        '----------------------------------------------------------
        'UPGRADE_WARNING: Couldn't resolve default property of object m_olRule.Exceptions. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        RulCons = m_olRule.Exceptions()


        ' The count is held as a String and converted back to a number by the For statement. This
        ' works only because Option Strict is Off. With a count of 0 the loop body never runs and
        ' the result is "<Exceptions>", a new line, "</Exceptions>" and a trailing new line.
        RulConsCount = CStr(RulCons.Count)
        x = ""
        For i = 1 To RulConsCount

            ' These four values are cleared once per condition, not once per recipient. Inside a
            ' From or SentTo loop, each recipient's values replace the previous ones only as far
            ' as GetRecipientInformation assigns them.
            smtpAddress = ""
            name = ""
            type = ""
            addrEntryId = ""
            ' The collection is indexed from 1 to Count, so index 0 is never read.
            RulCondition = RulCons.Item(i)
            ' Disabled conditions are skipped entirely and produce no element. That is why every
            ' element written below carries Enabled="True" as a fixed literal rather than reading
            ' the flag.
            If RulCondition.Enabled Then
                'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                If RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                    RulCondAcct = RulCons.Account
                    ' This is a second Enabled check, on the typed condition. If it is false, the
                    ' condition writes nothing even though the outer check passed.
                    If RulCondAcct.Enabled Then
                        ' The account is exported by display name only. Restoring it from this XML
                        ' therefore depends on an account with the same display name existing in
                        ' the profile.
                        xRet = xRet & vbNewLine & "  <ExceptionAccount Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object RulCondAcct.Account. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        xRet = xRet & vbNewLine & "    <ExceptionAccountName>" & XMLEncode(RulCondAcct.Account.DisplayName) & "</ExceptionAccountName>"
                        xRet = xRet & vbNewLine & "  </ExceptionAccount>"
                    End If
                    RulCondAcct = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                    RulCond = RulCons.AnyCategory
                    If RulCond.Enabled Then
                        ' Any-category, CC, any-RSS-feed, has-attachment and meeting-invite
                        ' conditions write an empty element only after their own typed Enabled
                        ' check passes.
                        xRet = xRet & vbNewLine & "  <ExceptionAnyCategory Enabled=""True""></ExceptionAnyCategory>"
                    End If
                    RulCondCat = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                    RulCondText = RulCons.Body
                    If RulCondText.Enabled Then
                        ' If the condition's Text returns no array, reading Length raises an
                        ' error, and the whole export ends in ProcError with an empty result.
                        arrString = RulCondText.Text()
                        xRet = xRet & vbNewLine & "  <ExceptionBodyContains Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            ' Each text entry is entity-encoded by XMLEncode and then also wrapped
                            ' in CDATA. A reader that unwraps the CDATA still has to decode the
                            ' entities once more to get the original text. Entries are numbered
                            ' from 0, so two words give ExceptionBodyContainsData0 and
                            ' ExceptionBodyContainsData1.
                            xRet = xRet & vbNewLine & "    <ExceptionBodyContainsData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionBodyContainsData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionBodyContains>"
                    End If
                    RulCondText = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                    RulCondText1 = RulCons.BodyOrSubject
                    If RulCondText1.Enabled Then
                        arrString = RulCondText1.Text()
                        xRet = xRet & vbNewLine & "  <ExceptionBodyOrSubjectContains Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionBodyOrSubjectContainsData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionBodyOrSubjectContainsData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionBodyOrSubjectContains>"
                    End If
                    RulCondText1 = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                    RulCondCat = RulCons.Category
                    If RulCondCat.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionCategories Enabled=""True"">"
                        ' Each category goes through XMLEncode and is written as its own element.
                        arrString = RulCondCat.Categories
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionCategoriesData>" & XMLEncode(arrString(f)) & "</ExceptionCategoriesData>"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionCategories>"
                    End If
                    RulCondCat = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                    RulCond = RulCons.CC
                    If RulCond.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionCC Enabled=""True""></ExceptionCC>"
                    End If
                    RulCond = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                    ' Date range, flagged, sensitivity and size range conditions are written as
                    ' empty markers only. Their settings are not exported, so a reader can restore
                    ' the presence of the condition but not its values.
                    x = "  <ExceptionDateRange Enabled=""True""></ExceptionDateRange>"
                    xRet = xRet & vbNewLine & x
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                    x = "  <ExceptionFlaggedForAction Enabled=""True""></ExceptionFlaggedForAction>"
                    xRet = xRet & vbNewLine & x
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                    RulCondFrm = RulCons.FormName
                    If RulCondFrm.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionFormName Enabled=""True"">"
                        ' Each form name is written as its own data element, encoded with
                        ' XMLEncode but not wrapped in CDATA.
                        arrString = RulCondFrm.FormName
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionFormNameData>" & XMLEncode(arrString(f)) & "</ExceptionFormNameData>"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionFormName>"
                    End If
                    RulCondFrm = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                    RulCondFromUs = RulCons.From
                    If RulCondFromUs.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionFrom Enabled=""True"">"
                        Recips = RulCondFromUs.Recipients
                        For j = 1 To Recips.Count
                            Recip = Recips.Item(j)
                            GetRecipientInformation(Recip, smtpAddress, name, type, addrEntryId)
                            ' Recipient elements are numbered from 1, unlike the text elements,
                            ' which start at 0. Two senders give ExceptionFromData1 and
                            ' ExceptionFromData2. The SMTP address, recipient type and entry id go
                            ' into attributes, and the display name is the element text.
                            xRet = xRet & vbNewLine & "    <ExceptionFromData" & CStr(j) & " smtpAddress=""" & XMLEncode(smtpAddress) & """ " & _
                                                               "recipType=""" & XMLEncode(type) & """ " & _
                                                               "addrEntryId=""" & addrEntryId & """>" & XMLEncode(name) & "</ExceptionFromData" & CStr(j) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionFrom>"
                    End If
                    RulCondFromUs = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                    RulCond = RulCons.FromAnyRSSFeed
                    If RulCond.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionFromAnyRSSFeed Enabled=""True""></ExceptionFromAnyRSSFeed>"
                    End If
                    RulCond = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                    RulCondRSS = RulCons.FromRssFeed
                    If RulCondRSS.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionFromRSSFeed Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object RulCondRSS.FromRssFeed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        arrString = RulCondRSS.FromRssFeed
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionFromRSSFeedData>" & XMLEncode(arrString(f)) & "</ExceptionFromRSSFeedData>"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionFromRSSFeed>"
                    End If
                    RulCondRSS = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                    RulCond = RulCons.HasAttachment
                    If RulCond.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionHasAttachment Enabled=""True""></ExceptionHasAttachment>"
                    End If
                    RulCond = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                    RulCondImp = RulCons.Importance
                    If RulCondImp.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionImportance Enabled=""True"">"
                        ' The importance is written as its enum name through ToString, without
                        ' XMLEncode. Enum member names are plain identifiers, so no encoding is
                        ' needed.
                        xRet = xRet & vbNewLine & "    <ExceptionImportanceData>" & RulCondImp.Importance.ToString & "</ExceptionImportanceData>"
                        xRet = xRet & vbNewLine & "  </ExceptionImportance>"
                    End If
                    RulCondImp = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                    ' This branch has no typed Enabled check, only the outer one. The data written
                    ' is the name of the computer running this export, taken from My.Computer, not
                    ' a value stored in the rule.
                    xRet = xRet & vbNewLine & "  <ExceptionLocalMachineOnly Enabled=""True"">"
                    xRet = xRet & vbNewLine & "    <ExceptionLocalMachineOnlyData>" & XMLEncode(My.Computer.Name) & "</ExceptionLocalMachineOnlyData>"
                    xRet = xRet & vbNewLine & "  </ExceptionLocalMachineOnly>"
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                    RulCond = RulCons.MeetingInviteOrUpdate
                    If RulCond.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionMeetingInviteOrUpdate Enabled=""True""></ExceptionMeetingInviteOrUpdate>"
                    End If
                    RulCond = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                    RulCondText = RulCons.MessageHeader
                    If RulCondText.Enabled Then
                        arrString = RulCondText.Text()
                        xRet = xRet & vbNewLine & "  <ExceptionMessageHeader Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionMessageHeaderData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionMessageHeaderData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionMessageHeader>"
                    End If
                    RulCondText = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                    ' NotTo, OnlyToMe, ToMe and ToOrCc carry no data of their own. Only their
                    ' presence is exported, as an empty element.
                    RulCon = RulCons.NotTo
                    If RulCon.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionNotTo Enabled=""True""></ExceptionNotTo>"
                    End If
                    RulCon = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                    RulCon = RulCons.OnlyToMe
                    If RulCon.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionOnlyToMe Enabled=""True""></ExceptionOnlyToMe>"
                    End If
                    RulCon = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                    ' Out-of-office, other-machine and property conditions are written as empty
                    ' markers from the outer Enabled check alone. No typed condition object is
                    ' read for them.
                    xRet = xRet & vbNewLine & "  <ExceptionOutOfOffice Enabled=""True""></ExceptionOutOfOffice>"
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                    xRet = xRet & vbNewLine & "  <ExceptionOtherMachine Enabled=""True""></ExceptionOtherMachine>"
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                    xRet = xRet & vbNewLine & "  <ExceptionProperty Enabled=""True""></ExceptionProperty>"
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                    ' Recipient and sender addresses use the same 0-based numbering and CDATA
                    ' wrapping as the text conditions. They differ only in the tag prefix and in
                    ' reading Address instead of Text.
                    RulCondAdd = RulCons.RecipientAddress
                    If RulCondAdd.Enabled Then
                        arrString = RulCondAdd.Address()
                        xRet = xRet & vbNewLine & "  <ExceptionRecipientAddress Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionRecipientAddressData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionRecipientAddressData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionRecipientAddress>"
                    End If
                    RulCondAdd = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                    RulCondAdd = RulCons.SenderAddress
                    If RulCondAdd.Enabled Then
                        arrString = RulCondAdd.Address()
                        xRet = xRet & vbNewLine & "  <ExceptionSenderAddress Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionSenderAddressData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionSenderAddressData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionSenderAddress>"
                    End If
                    RulCondAdd = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                    RulCondAdrList = RulCons.SenderInAddressList
                    If RulCondAdrList.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionSenderInAddressBook Enabled=""True"">"
                        AdrL = RulCondAdrList.AddressList
                        If IsArray(AdrL) Then
                            For index = 0 To AdrL.Length - 1
                                Addr = AdrL(index)
                                xRet = xRet & vbNewLine & "    <ExceptionSenderInAddressBookData" & _
                                                CStr(index) & "><![CDATA[" & _
                                                XMLEncode(Addr.Name()) & "]]></ExceptionSenderInAddressBookData" & _
                                                CStr(index) & ">"
                            Next
                        Else
                            Addr = RulCondAdrList.AddressList
                            xRet = xRet & vbNewLine & "    <ExceptionSenderInAddressBookData" & _
                                CStr(index) & "><![CDATA[" & _
                                XMLEncode(Addr.Name()) & "]]></ExceptionSenderInAddressBookData" & _
                                CStr(index) & ">"
                        End If
                        xRet = xRet & vbNewLine & "  </ExceptionSenderInAddressBook>"
                    End If
                    RulCondAdrList = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                    x = "  <ExceptionSensitivity Enabled=""True""></ExceptionSensitivity>"
                    xRet = xRet & vbNewLine & x
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                    RulCondUser = RulCons.SentTo
                    If RulCondUser.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionSentTo Enabled=""True"">"
                        Recips = RulCondUser.Recipients
                        For j = 1 To Recips.Count
                            Recip = Recips.Item(j)
                            GetRecipientInformation(Recip, smtpAddress, name, type, addrEntryId)

                            ' SentTo uses the same layout as From: recipients numbered from 1,
                            ' address details as attributes and the display name as element text.
                            ' Any reader that parses one of these can parse the other by changing
                            ' only the tag prefix.
                            xRet = xRet & vbNewLine & "    <ExceptionSentToData" & CStr(j) & " smtpAddress=""" & XMLEncode(smtpAddress) & """ " & _
                                                               "recipType=""" & XMLEncode(type) & """ " & _
                                                               "addrEntryId=""" & addrEntryId & """>" & XMLEncode(name) & "</ExceptionSentToData" & CStr(j) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionSentTo>"
                    End If
                    RulCondUser = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                    x = "  <ExceptionSizeRange Enabled=""True""></ExceptionSizeRange>"
                    xRet = xRet & vbNewLine & x
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                    RulCondText = RulCons.Subject
                    If RulCondText.Enabled Then
                        arrString = RulCondText.Text()
                        xRet = xRet & vbNewLine & "  <ExceptionSubject Enabled=""True"">"
                        'UPGRADE_WARNING: Couldn't resolve default property of object arrString(f). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        For f = 0 To arrString.Length - 1
                            xRet = xRet & vbNewLine & "    <ExceptionSubjectData" & CStr(f) & "><![CDATA[" & XMLEncode(arrString(f)) & "]]></ExceptionSubjectData" & CStr(f) & ">"
                        Next
                        xRet = xRet & vbNewLine & "  </ExceptionSubject>"
                    End If
                    RulCondText = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                    ' The olConditionTo type is read through the ToMe property and written as
                    ' ExceptionToMe. The element name follows the property, not the enum member.
                    RulCon = RulCons.ToMe
                    If RulCon.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionToMe Enabled=""True""></ExceptionToMe>"
                    End If
                    RulCon = Nothing
                    'UPGRADE_WARNING: ConditionType property has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                    ' ToOrCc is written as ExceptionToOrCC, with CC in capitals. A reader that
                    ' matches tag names must use this exact case.
                    RulCon = RulCons.ToOrCc
                    If RulCon.Enabled Then
                        xRet = xRet & vbNewLine & "  <ExceptionToOrCC Enabled=""True""></ExceptionToOrCC>"
                    End If
                    RulCon = Nothing
                ElseIf RulCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                End If
            End If
        Next
        ' The closing tag is followed by a new line, so the result always ends with a line break
        ' when the export succeeds.
        xRet &= vbNewLine & "</Exceptions>" & vbNewLine

        ' This Return must stay ahead of the ProcError label. Without it a successful run would
        ' fall into the error handler, show the message box and return an empty string.
        Return xRet
ProcError:
        ' The message names this method as its source and passes on only the error description.
        ' The position of the failing condition within the rule is not reported.
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ExceptionsAsXML")
        ' The empty string here differs from the no-exceptions output, which always holds the
        ' opening and closing tags. Callers can tell the two cases apart only by that difference.
        Return ""
    End Function

End Class
