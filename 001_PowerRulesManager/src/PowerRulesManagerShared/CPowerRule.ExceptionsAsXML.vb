' Builds an XML text of the enabled exception conditions on the rule held in m_olRule, so the
' rule's exceptions can be exported alongside its other parts. A single pass walks the Outlook
' exception collection, and a Select Case on each condition type appends one element. Depending on
' the type, that element is an empty marker, a list of indexed text children, a list of recipient
' children with address attributes, or a single value child. All output accumulates in one string
' that starts with an Exceptions root, and the method returns it only if no runtime error occurs.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule 'CPowerRules implements the Outlook.Rule object

#Region "Export to XML methods"

#Region "ExceptionsAsXML - Exports rule exceptions to XML"
    ''' <summary>
    ''' Reads the exceptions in the current rule and outputs the list as XML
    ''' </summary>
    ''' <returns>Exceptions as a string containing XML format</returns>
    Public Function ExceptionsAsXML() As String
        ' Any runtime error in the loop, such as a failing COM call while reading one condition,
        ' jumps straight to Failure. The caller then gets the empty vReturn instead of a partial
        ' document, so one unreadable exception loses the whole export rather than just its own
        ' element.
        On Error GoTo Failure

        ' vReturn is returned only from the error path. The success path always returns at least
        ' the opening and closing Exceptions tags, so an empty string from this method means the
        ' export failed.
        Dim vReturn As String = ""
        'Insert into the XML file
        Dim vXML As String = "<Exceptions>"
        ' vXMLTemp holds one finished line at a time, and each append puts vbNewLine before it.
        ' Every element therefore lands on its own line, and the root tag begins the string with
        ' no leading line break.
        Dim vXMLTemp As String = ""

        'Variables used to make the export code easier to read
        Dim vExceptions As Outlook.RuleConditions
        ' The count is held in a String and converted back to a number for the For bound. A rule
        ' with no exceptions gives a count of zero, and the loop body then never runs.
        Dim vExceptionsCount As String
        Dim vExceptionNumber As Integer
        Dim vRecipientNumber As Integer
        Dim vRecipients As Microsoft.Office.Interop.Outlook.Recipients
        Dim vRecipient As Microsoft.Office.Interop.Outlook.Recipient
        Dim vErrorMsg As String
        Dim vSmtpAddress As String
        Dim vDispName As String
        Dim vRecipType As String
        Dim vAddressEntry As String
        ' vArrProps receives the text arrays returned by the list-style conditions (Text,
        ' Categories, FormName, FromRssFeed, Address). Each array is walked from index 0, so an
        ' empty array yields only the wrapper's open and close tags.
        Dim vArrProps() As String
        Dim x As Integer

        'Get the rule exceptions
        vExceptions = m_olRule.Exceptions
        'Get a count of the exceptions
        vExceptionsCount = vExceptions.Count
        vErrorMsg = ""

        'Loop thru each exception and export the data in the exceptions
        For vExceptionNumber = 1 To vExceptionsCount

            ' The four recipient strings are cleared once per exception, not once per recipient.
            ' They are filled through GetRecipientInformation only in the From and SentTo cases.
            vSmtpAddress = ""
            vDispName = ""
            vRecipType = ""
            vAddressEntry = ""

            ' The indexed item supplies only Enabled and ConditionType. The details are then read
            ' from the named, typed property on the whole vExceptions collection (for example
            ' vExceptions.Body), which is why most cases check that property's own Enabled flag as
            ' well.
            With vExceptions(vExceptionNumber)
                ' Disabled exceptions are skipped and leave no element behind, so the XML lists
                ' only active exceptions. Every element written therefore carries the literal
                ' attribute Enabled="True" rather than a value read back from the rule.
                If .Enabled Then
                    ' Each case appends one element named after the exception kind, indented two
                    ' spaces, with any child data indented four. A condition type that matches no
                    ' case adds nothing.
                    Select Case .ConditionType
                        Case OlRuleConditionType.olConditionAccount
                            'From Outlook Code: OK Accounts: ExceptionAccount
                            If vExceptions.Account.Enabled Then
                                ' The account exception is written as a wrapper with exactly one
                                ' child, which holds the account's display name passed through
                                ' XMLEncode.
                                vXMLTemp = "  <ExceptionAccount Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "    <ExceptionAccountName>" & XMLEncode(vExceptions.Account.Account.DisplayName) & "</ExceptionAccountName>"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "  </ExceptionAccount>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionAnyCategory
                            'From Outlook Code: OK Accounts: ExceptionAnyCategory
                            If vExceptions.AnyCategory.Enabled Then
                                ' Any-category is stored as an empty element, because only its
                                ' presence matters on export.
                                vXMLTemp = "  <ExceptionAnyCategory Enabled=""True""></ExceptionAnyCategory>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionBody
                            'From Outlook Code: OK Accounts: ExceptionBodyContains
                            If vExceptions.Body.Enabled Then
                                ' Each body text entry becomes a child whose name carries its
                                ' zero-based index. For example, Text {"invoice","receipt"} gives
                                ' ExceptionBodyContainsData0 and ExceptionBodyContainsData1 inside
                                ' ExceptionBodyContains.
                                vArrProps = vExceptions.Body.Text
                                vXMLTemp = "  <ExceptionBodyContains Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    ' The entry passes through XMLEncode before being wrapped in
                                    ' CDATA. A reader of the file therefore finds the XMLEncode
                                    ' output, not the raw rule text, inside the CDATA section.
                                    vXMLTemp = "    <ExceptionBodyContainsData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionBodyContainsData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionBodyContains>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionBodyOrSubject
                            'From Outlook Code: OK Accounts: ExceptionBodyOrSubjectContains
                            If vExceptions.BodyOrSubject.Enabled Then
                                ' Body-or-subject words use the same shape as the body case: a
                                ' wrapper plus Data0, Data1 and so on, in array order.
                                vArrProps = vExceptions.BodyOrSubject.Text
                                vXMLTemp = "  <ExceptionBodyOrSubjectContains Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionBodyOrSubjectContainsData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionBodyOrSubjectContainsData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionBodyOrSubjectContains>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionCategory
                            'From Outlook Code: OK Accounts: ExceptionCategories
                            If vExceptions.Category.Enabled Then
                                vXMLTemp = "  <ExceptionCategories Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' The category names come from the Categories array and are
                                ' numbered from 0 in the same way as the text lists.
                                vArrProps = vExceptions.Category.Categories
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionCategoriesData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionCategoriesData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionCategories>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionCc
                            'From Outlook Code: OK Accounts: ExceptionCC
                            If vExceptions.CC.Enabled Then
                                ' The CC exception has no data of its own, so only an empty marker
                                ' element is written.
                                vXMLTemp = "  <ExceptionCC Enabled=""True""></ExceptionCC>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        ' A date range exception is written as an empty marker whenever the
                        ' indexed exception is enabled. No typed property is checked and no dates
                        ' are stored, so only its presence survives the export.
                        Case OlRuleConditionType.olConditionDateRange
                            'This is supported via the UI exceptions but not with the Outlook object.
                            vXMLTemp = "  <ExceptionDateRange Enabled=""True""></ExceptionDateRange>"
                            vXML &= vbNewLine & vXMLTemp

                        ' Flagged-for-action is emitted without checking a typed property's
                        ' Enabled flag and without the flag value, so it is again a presence
                        ' marker only.
                        Case OlRuleConditionType.olConditionFlaggedForAction
                            'From Outlook Code: OK Accounts: ExceptionFlaggedForAction
                            vXMLTemp = "  <ExceptionFlaggedForAction Enabled=""True""></ExceptionFlaggedForAction>"
                            vXML &= vbNewLine & vXMLTemp

                        Case OlRuleConditionType.olConditionFormName
                            'From Outlook Code: OK Accounts:ExceptionFormName
                            If vExceptions.FormName.Enabled Then
                                vXMLTemp = "  <ExceptionFormName Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' The form names come from the FormName array. Each one becomes an
                                ' indexed CDATA child starting at ExceptionFormNameData0.
                                vArrProps = vExceptions.FormName.FormName
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionFormNameData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionFormNameData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionFormName>"
                                vXML &= vbNewLine & vXMLTemp
                            End If

                        Case OlRuleConditionType.olConditionFrom
                            'From Outlook Code: OK Accounts:ExceptionFrom
                            If vExceptions.From.Enabled Then
                                vXMLTemp = "  <ExceptionFrom Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' Recipients are walked with 1-based indexes, so children are
                                ' numbered ExceptionFromData1, ExceptionFromData2 and so on. This
                                ' differs from the text lists, which start at Data0.
                                vRecipients = vExceptions.From.Recipients
                                Dim vTotalRecipients As Integer = vRecipients.Count
                                For vRecipientNumber = 1 To vTotalRecipients
                                    vRecipient = vRecipients.Item(vRecipientNumber)
                                    ' GetRecipientInformation is given the recipient and the four
                                    ' strings. Whatever those strings hold after the call is what
                                    ' the next line writes into the element.
                                    GetRecipientInformation(vRecipient, vSmtpAddress, vDispName, vRecipType, vAddressEntry)
                                    ' Each recipient becomes one element with smtpAddress,
                                    ' recipType and addrEntryId attributes and the display name as
                                    ' its text, for example <ExceptionFromData1 smtpAddress="..."
                                    ' recipType="..." addrEntryId="...">Name</ExceptionFromData1>.
                                    vXMLTemp = "    <ExceptionFromData" & vRecipientNumber & " smtpAddress=""" & XMLEncode(vSmtpAddress) & """ recipType=""" & XMLEncode(vRecipType) & """ addrEntryId=""" & vAddressEntry & """>" & XMLEncode(vDispName) & "</ExceptionFromData" & vRecipientNumber & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionFrom>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionFromAnyRssFeed
                            'From Outlook Code: OK Accounts:ExceptionFromAnyRSSFeed
                            If vExceptions.FromAnyRSSFeed.Enabled Then
                                ' The any-RSS-feed exception has no parameters, so an empty marker
                                ' element records it.
                                vXMLTemp = "  <ExceptionFromAnyRSSFeed Enabled=""True""></ExceptionFromAnyRSSFeed>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionFromRssFeed
                            'From Outlook Code: OK Accounts:ExceptionFromRSSFeed
                            If vExceptions.FromRssFeed.Enabled Then
                                vXMLTemp = "  <ExceptionFromRSSFeed Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' The feed names come from the FromRssFeed array and are written
                                ' as zero-based indexed CDATA children.
                                vArrProps = vExceptions.FromRssFeed.FromRssFeed
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionFromRSSFeedData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionFromRSSFeedData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionFromRSSFeed>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionHasAttachment
                            'From Outlook Code: OK Accounts: ExceptionHasAttachment
                            If vExceptions.HasAttachment.Enabled Then
                                ' The has-attachment exception carries no data, so it is exported
                                ' as an empty marker.
                                vXMLTemp = "  <ExceptionHasAttachment Enabled=""True""></ExceptionHasAttachment>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionImportance
                            'From Outlook Code: OK Accounts: ExceptionImportance
                            If vExceptions.Importance.Enabled Then
                                vXMLTemp = "  <ExceptionImportance Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' Calling ToString on the importance enum writes the member name
                                ' (for example olImportanceHigh) rather than its number. Anything
                                ' reading this value back must match it by name.
                                vXMLTemp = "    <ExceptionImportanceData>" & vExceptions.Importance.Importance.ToString & "</ExceptionImportanceData>"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "  </ExceptionImportance>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        ' The local-machine-only exception is written without checking a typed
                        ' property, and its child is filled from the machine running the export
                        ' rather than from the rule.
                        Case OlRuleConditionType.olConditionLocalMachineOnly
                            'From Outlook Code: OK Accounts: ExceptionLocalMachineOnly
                            vXMLTemp = "  <ExceptionLocalMachineOnly Enabled=""True"">"
                            vXML &= vbNewLine & vXMLTemp
                            ' My.Computer.Name returns the current computer's name, so exporting
                            ' the same rule on two machines yields different data in this element.
                            vXMLTemp = "    <ExceptionLocalMachineOnlyData>" & XMLEncode(My.Computer.Name) & "</ExceptionLocalMachineOnlyData>"
                            vXML &= vbNewLine & vXMLTemp
                            vXMLTemp = "  </ExceptionLocalMachineOnly>"
                            vXML &= vbNewLine & vXMLTemp
                        Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                            'From Outlook Code: OK Accounts: ExceptionMeetingInviteOrUpdate
                            If vExceptions.MeetingInviteOrUpdate.Enabled Then
                                ' A meeting invite or update exception is exported as a presence
                                ' marker with no data.
                                vXMLTemp = "  <ExceptionMeetingInviteOrUpdate Enabled=""True""></ExceptionMeetingInviteOrUpdate>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionMessageHeader
                            'From Outlook Code: OK Accounts: ExceptionMessageHeader
                            If vExceptions.MessageHeader.Enabled Then
                                ' The message header text entries are exported like the body
                                ' words: one zero-based CDATA child per array entry.
                                vArrProps = vExceptions.MessageHeader.Text
                                vXMLTemp = "  <ExceptionMessageHeader Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionMessageHeaderData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionMessageHeaderData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionMessageHeader>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionNotTo
                            'From Outlook Code: OK Accounts: ExceptionNotTo
                            If vExceptions.NotTo.Enabled Then
                                ' Not-to is a parameterless exception, so only the empty marker is
                                ' appended.
                                vXMLTemp = "  <ExceptionNotTo Enabled=""True""></ExceptionNotTo>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionOnlyToMe
                            'From Outlook Code: OK Accounts: ExceptionOnlyToMe
                            If vExceptions.OnlyToMe.Enabled Then
                                ' Only-to-me likewise carries no data and is written as an empty
                                ' element.
                                vXMLTemp = "  <ExceptionOnlyToMe Enabled=""True""></ExceptionOnlyToMe>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        ' The out-of-office exception is written whenever the indexed exception is
                        ' enabled, with no typed-property check and no data.
                        Case OlRuleConditionType.olConditionOOF
                            'From Outlook Code: OK Accounts: ExceptionOutOfOffice
                            vXMLTemp = "  <ExceptionOutOfOffice Enabled=""True""></ExceptionOutOfOffice>"
                            vXML &= vbNewLine & vXMLTemp
                        ' The other-machine exception is emitted as an empty marker, so no machine
                        ' name is exported for it.
                        Case OlRuleConditionType.olConditionOtherMachine
                            'From Outlook Code: OK olConditionOtherMachine
                            vXMLTemp = "  <ExceptionOtherMachine Enabled=""True""></ExceptionOtherMachine>"
                            vXML &= vbNewLine & vXMLTemp
                        Case OlRuleConditionType.olConditionProperty
                            ' The property exception is recorded by presence only; none of its
                            ' property details appear in the XML.
                            vXMLTemp = "  <ExceptionProperty Enabled=""True""></ExceptionProperty>"
                            vXML &= vbNewLine & vXMLTemp
                        Case OlRuleConditionType.olConditionRecipientAddress
                            'From Outlook Code: OK Accounts: ExceptionRecipientAddress
                            If vExceptions.RecipientAddress.Enabled Then
                                ' The recipient address strings come from the Address array and
                                ' are numbered from RecipientAddressData0.
                                vArrProps = vExceptions.RecipientAddress.Address
                                vXMLTemp = "  <ExceptionRecipientAddress Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionRecipientAddressData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionRecipientAddressData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionRecipientAddress>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionSenderAddress
                            'From Outlook Code: OK Accounts: ExceptionSenderAddress
                            If vExceptions.SenderAddress.Enabled Then
                                ' The sender address strings use the same zero-based CDATA child
                                ' pattern as the recipient addresses.
                                vArrProps = vExceptions.SenderAddress.Address
                                vXMLTemp = "  <ExceptionSenderAddress Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionSenderAddressData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionSenderAddressData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionSenderAddress>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionSenderInAddressBook
                            'From Outlook Code: OK Accounts: ExceptionSenderInAddressBook
                            If vExceptions.SenderInAddressList.Enabled Then
                                ' The sender-in-address-book exception reads the name of the
                                ' address list from the SenderInAddressList property and writes it
                                ' inside CDATA after XMLEncode.
                                vXMLTemp = "  <ExceptionSenderInAddressBook Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "    <ExceptionSenderInAddressBookData" & x & "><![CDATA[" & XMLEncode((vExceptions.SenderInAddressList.AddressList.Name)) & "]]></ExceptionSenderInAddressBookData" & x & ">"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "    <ExceptionSenderInAddressBookData" & x & "><![CDATA[" & XMLEncode((vExceptions.SenderInAddressList.AddressList.Name)) & "]]></ExceptionSenderInAddressBookData" & x & ">"
                                vXML &= vbNewLine & vXMLTemp
                                vXMLTemp = "  </ExceptionSenderInAddressBook>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        ' The sensitivity exception is exported as an empty marker, with no
                        ' sensitivity level and no typed-property check.
                        Case OlRuleConditionType.olConditionSensitivity
                            'From Outlook Code: OK Accounts: ExceptionSensitivity
                            vXMLTemp = "  <ExceptionSensitivity Enabled=""True""></ExceptionSensitivity>"
                            vXML &= vbNewLine & vXMLTemp
                        Case OlRuleConditionType.olConditionSentTo
                            'From Outlook Code: OK Accounts: ExceptionSentTo
                            If vExceptions.SentTo.Enabled Then
                                vXMLTemp = "  <ExceptionSentTo Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                ' Sent-to recipients follow the From pattern, with 1-based
                                ' numbering starting at ExceptionSentToData1.
                                vRecipients = vExceptions.SentTo.Recipients
                                Dim vTotalRecipients As Integer = vRecipients.Count
                                For vRecipientNumber = 1 To vTotalRecipients
                                    vRecipient = vRecipients.Item(vRecipientNumber)
                                    ' The same four strings are reused here. They are cleared only
                                    ' at the start of this exception, so every recipient in the
                                    ' list passes through GetRecipientInformation before being
                                    ' written.
                                    GetRecipientInformation(vRecipient, vSmtpAddress, vDispName, vRecipType, vAddressEntry)
                                    vXMLTemp = "    <ExceptionSentToData" & vRecipientNumber & " smtpAddress=""" & XMLEncode(vSmtpAddress) & """ recipType=""" & XMLEncode(vRecipType) & """ addrEntryId=""" & vAddressEntry & """>" & XMLEncode(vDispName) & "</ExceptionSentToData" & vRecipientNumber & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionSentTo>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        ' The size range exception is written as an empty marker whenever the
                        ' indexed exception is enabled, with no sizes and no typed-property check.
                        Case OlRuleConditionType.olConditionSizeRange
                            'From Outlook Code: NA Accounts:ExceptionSizeRange
                            'This is supported via the UI exceptions but not with the Outlook object.
                            vXMLTemp = "  <ExceptionSizeRange Enabled=""True""></ExceptionSizeRange>"
                            vXML &= vbNewLine & vXMLTemp
                        Case OlRuleConditionType.olConditionSubject
                            'From Outlook Code: OK Accounts:ExceptionSubject
                            If vExceptions.Subject.Enabled Then
                                ' The subject words become zero-based CDATA children. For example,
                                ' Text {"urgent"} yields a single ExceptionSubjectData0 element.
                                vArrProps = vExceptions.Subject.Text
                                vXMLTemp = "  <ExceptionSubject Enabled=""True"">"
                                vXML &= vbNewLine & vXMLTemp
                                For x = 0 To vArrProps.Length - 1
                                    vXMLTemp = "    <ExceptionSubjectData" & x & "><![CDATA[" & XMLEncode(vArrProps(x)) & "]]></ExceptionSubjectData" & x & ">"
                                    vXML &= vbNewLine & vXMLTemp
                                Next
                                vXMLTemp = "  </ExceptionSubject>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionTo
                            'From Outlook Code: OK Accounts:ExceptionToMe
                            If vExceptions.ToMe.Enabled Then
                                ' The olConditionTo type is read through the ToMe property and
                                ' exported under the element name ExceptionToMe.
                                vXMLTemp = "  <ExceptionToMe Enabled=""True""></ExceptionToMe>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        Case OlRuleConditionType.olConditionToOrCc
                            'From Outlook Code: OK Accounts:ExceptionToOrCC
                            If vExceptions.ToOrCc.Enabled Then
                                ' To-or-CC is a parameterless exception and is exported as an
                                ' empty marker.
                                vXMLTemp = "  <ExceptionToOrCC Enabled=""True""></ExceptionToOrCC>"
                                vXML &= vbNewLine & vXMLTemp
                            End If
                        ' Unknown condition types fall into this empty case and add nothing to the
                        ' XML.
                        Case OlRuleConditionType.olConditionUnknown
                    End Select
                End If
            End With
        Next vExceptionNumber

        'Insert into the XML file
        vXML &= vbNewLine & "</Exceptions>" & vbNewLine

        ' Returning here keeps normal flow from falling through into the Failure label below.
        Return vXML

' This label is reached only through On Error. At that point the partly built vXML is dropped.
Failure:
        ' The error description from Err, plus a title naming this method, is passed to
        ' CYSUtil.YSUtil_MsgBox before the empty vReturn goes back to the caller.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ExceptionsAsXML")
        Return vReturn
    End Function

#End Region

#End Region

End Class
End Namespace
