' Builds an XML text that describes the enabled conditions of the Outlook rule held by this
' CPowerRule. ConditionsAsXML reads the rule's condition collection once, walks it by index and,
' for each enabled condition, picks a branch by ConditionType and appends one indented element,
' with numbered child elements for any list values. The text grows line by line in a local string
' and is returned only after the closing root tag is added. Any runtime error shows a message box
' naming the routine and the last progress marker, and the function then returns an empty string.
Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace PowerRulesManagerShared

    Partial Public Class CPowerRule
        Implements Outlook.Rule

#Region "FUNCTIONS"

        ''' <summary>
        ''' Returns a string whose first line is &lt;Conditions&gt; and whose last line is
        ''' &lt;/Conditions&gt; followed by a newline. Each element in between comes from one
        ''' enabled condition, in the order the collection gives them. A rule with no enabled
        ''' conditions yields just the two root lines.
        ''' </summary>
        Public Function ConditionsAsXML() As String
            ' Used only to build the message box title in ERROR_HANDLER, so a failure reports
            ' itself as PowerRulesManager.CPowerRule.ConditionsAsXML.
            Const S_ROUTINE As String = "ConditionsAsXML"

            ' From here on, any runtime error jumps to ERROR_HANDLER. The only exception is the
            ' short On Error Resume Next window in the SenderInAddressBook branch, which restores
            ' this handler before leaving.
            On Error GoTo ERROR_HANDLER

            Dim counter As Integer
            Dim sXML As String
            Dim sXML2 As String
            Dim sXML3 As String
            ' Progress marker rather than a count. Each branch sets it to its own value (20, 30, …
            ' 330, plus 262, 264 and 266 inside the address book retry), so the error message
            ' shows which branch was running when the failure happened.
            Dim conditionCounter As Integer
            Dim conditionCount As Integer
            Dim i As Integer
            Dim j As Integer
            Dim sArray As String()
            Dim oColRecipients As Microsoft.Office.Interop.Outlook.Recipients
            Dim oRecipient As Microsoft.Office.Interop.Outlook.Recipient

            Dim oRuleConditions As Outlook.RuleConditions
            Dim oRuleCondition As Outlook.RuleCondition

            Dim oRuleAccount As Outlook.AccountRuleCondition
            Dim oRuleAnyCategory As Outlook.RuleCondition
            Dim oRuleBody As Outlook.TextRuleCondition
            Dim oRuleBodyOrSubject As Outlook.TextRuleCondition
            Dim oRuleCategory As Outlook.CategoryRuleCondition
            Dim oRuleCC As Outlook.RuleCondition
            Dim oRuleFormName As Outlook.FormNameRuleCondition
            Dim oRuleFrom As Outlook.ToOrFromRuleCondition
            Dim oRuleFromAnyRSSFeed As Outlook.RuleCondition
            Dim oRuleFromRSSFeed As Outlook.FromRssFeedRuleCondition
            Dim oRuleHasAttachment As Outlook.RuleCondition
            Dim oRuleImportance As Outlook.ImportanceRuleCondition
            Dim oRuleMeetingInviteOrUpdate As Outlook.RuleCondition
            Dim oRuleMessageHeader As Outlook.TextRuleCondition
            Dim oRuleNotTo As Outlook.RuleCondition
            Dim oRuleOnlyToMe As Outlook.RuleCondition
            Dim oRuleRecipientAddress As Outlook.AddressRuleCondition
            Dim oRuleSenderAddress As Outlook.AddressRuleCondition
            Dim oRuleSenderInAddressBook As Outlook.SenderInAddressListRuleCondition
            Dim oRuleSentTo As Outlook.ToOrFromRuleCondition
            Dim oRuleSubject As Outlook.TextRuleCondition
            Dim oRuleToMe As Outlook.RuleCondition
            Dim oRuleToOrCC As Outlook.RuleCondition

            Dim sName_val As String
            Dim sAddress_val As String
            Dim sTypeText_val As String
            Dim sAddrEntryID_val As String

            Dim oAddrList As Microsoft.Office.Interop.Outlook.AddressList

            ' The value 2 marks failures that happen before any branch runs, such as reading
            ' m_olRule.Conditions or its Count.
            conditionCounter = 2                ' DEBUG ONLY

            ' Presetting the return value to an empty string means an error that reaches
            ' ERROR_HANDLER returns "" instead of a half-built document.
            ConditionsAsXML = ""

            ' sXML3 gathers the whole document, and sXML2 holds the single line about to be
            ' appended. Every append puts vbNewLine before the line, so the root tag stays first
            ' with no leading blank line.
            sXML3 = "<Conditions>"
            sXML2 = ""

            ' m_olRule is the Outlook rule this object wraps. Its Conditions collection is read
            ' once here, and both the per-index items and the typed condition properties are taken
            ' from this one reference.
            oRuleConditions = m_olRule.Conditions
            conditionCount = oRuleConditions.Count

            sXML = ""

            ' Outlook collections are indexed from 1, so the loop runs from 1 to Count. A Count of
            ' zero skips the loop and leaves just the empty root element.
            For counter = 1 To conditionCount
                ' Clearing the recipient fields at the start of each condition keeps values from
                ' an earlier From or SentTo condition out of a later one.
                sName_val = ""
                sAddress_val = ""
                sTypeText_val = ""
                sAddrEntryID_val = ""

                ' Calls the collection's default Item member with a 1-based index to get the
                ' generic RuleCondition, which is used only for its Enabled and ConditionType
                ' values.
                oRuleCondition = oRuleConditions(counter)

                ' Disabled conditions are skipped entirely and leave no element, so anything that
                ' reads this XML cannot tell a disabled condition from an absent one.
                If oRuleCondition.Enabled Then

                    ' The ElseIf chain tests ConditionType one value at a time. Each branch reads
                    ' the matching typed property (Account, Body, From and so on) from
                    ' oRuleConditions, because only that typed object exposes the condition's
                    ' data. A type that matches no branch writes nothing.
                    If oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                        conditionCounter = 20                ' DEBUG ONLY
                        ' Account.                OK
                        oRuleAccount = oRuleConditions.Account
                        ' The typed object's own Enabled flag is checked again, so an element is
                        ' written only when both the generic item and the typed property report
                        ' enabled.
                        If oRuleAccount.Enabled Then
                            sXML2 = "  <ConditionAccount Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' Writes the display name of the account the condition refers to. For
                            ' an account shown as Work, this branch emits three lines: the opening
                            ' tag, <ConditionAccountName>Work</ConditionAccountName>, and the
                            ' closing tag.
                            sXML2 = "    <ConditionAccountName>" & XMLEncode(oRuleAccount.Account.DisplayName) & "</ConditionAccountName>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            sXML2 = "  </ConditionAccount>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        ' Drops the reference to the COM wrapper as soon as the branch is done, a
                        ' pattern every data-reading branch repeats.
                        oRuleAccount = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                        conditionCounter = 30                ' DEBUG ONLY
                        ' Messages that have been assigned any category.              OK
                        oRuleAnyCategory = oRuleConditions.AnyCategory
                        If oRuleAnyCategory.Enabled Then
                            ' Some conditions carry no data beyond being on, so they are written
                            ' as a single empty element with Enabled="True".
                            sXML2 = "  <ConditionAnyCategory Enabled=""True""></ConditionAnyCategory>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleCategory = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                        conditionCounter = 40                ' DEBUG ONLY
                        ' Messages that contain the specified text in the Body. 
                        oRuleBody = oRuleConditions.Body
                        If oRuleBody.Enabled Then
                            ' Text is a string array holding each word or phrase the body must
                            ' contain.
                            sArray = oRuleBody.Text      ' OK
                            sXML2 = "  <ConditionBodyContains Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' The element name gets a zero-based suffix. For Text = {"invoice",
                            ' "urgent"} this writes ConditionBodyContainsData0 and
                            ' ConditionBodyContainsData1. An empty array runs the loop zero times
                            ' and leaves only the opening and closing tags.
                            For j = 0 To sArray.Length - 1
                                ' Each value is passed through XMLEncode and then placed inside a
                                ' CDATA section in its own numbered element.
                                sXML2 = "    <ConditionBodyContainsData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionBodyContainsData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionBodyContains>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleBody = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                        conditionCounter = 50                ' DEBUG ONLY
                        ' Messages that contain specified text in the body or the subject.
                        oRuleBodyOrSubject = oRuleConditions.BodyOrSubject
                        If oRuleBodyOrSubject.Enabled Then
                            ' Same layout as the Body branch, but the phrases are the ones matched
                            ' against either the body or the subject.
                            sArray = oRuleBodyOrSubject.Text      ' OK
                            sXML2 = "  <ConditionBodyOrSubjectContains Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionBodyOrSubjectContainsData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionBodyOrSubjectContainsData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionBodyOrSubjectContains>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleBodyOrSubject = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                        conditionCounter = 60                ' DEBUG ONLY
                        ' Messages that have been assigned the specified categories.
                        oRuleCategory = oRuleConditions.Category
                        If oRuleCategory.Enabled Then
                            sXML2 = "  <ConditionCategories Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2
                            ' Categories is read only after the opening tag is written, so a
                            ' failure here leaves that tag in sXML3. The error path still returns
                            ' "" because the result was preset.
                            sArray = oRuleCategory.Categories      ' OK

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionCategoriesData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionCategoriesData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionCategories>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleCategory = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCC Then
                        conditionCounter = 70                ' DEBUG ONLY
                        ' Messages that have the user’s name listed in the CC field of the message.        ' n/a
                        oRuleCC = oRuleConditions.CC
                        If oRuleCC.Enabled Then
                            ' The CC condition has no data to record, so only its on state is
                            ' written.
                            sXML2 = "  <ConditionCC Enabled=""True""></ConditionCC>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleCC = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                        conditionCounter = 80                ' DEBUG ONLY
                        ' Messages according to a date range. (An array with two elements, a start date and an end date.)

                        ' just like the conditionFormName below, the documentation for the DateRange property (olConditionDateRange) references a property that no longer exists.

                        ' PROPERTY NOT AVAILABLE

                        sXML2 = "  <ConditionDateRange Enabled=""True""></ConditionDateRange>"
                        ' DateRange is not read from the rule. The element is written with
                        ' Enabled="True" and no dates, based only on the condition type.
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                        conditionCounter = 90                ' DEBUG ONLY
                        ' Messages that are flagged for action.

                        ' just like the conditionFormName below, the documentation for the FlaggedForAction property (olConditionFlagForAction) references a property that no longer exists.

                        ' PROPERTY NOT AVAILABLE

                        sXML2 = "  <ConditionFlaggedForAction Enabled=""True""></ConditionFlaggedForAction>"
                        ' FlaggedForAction is likewise written from the type alone, with no flag
                        ' data read from the rule.
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                        conditionCounter = 100               ' DEBUG ONLY
                        ' Determines if a message is of an existing form.
                        oRuleFormName = oRuleConditions.FormName
                        If oRuleFormName.Enabled Then
                            sXML2 = "  <ConditionFormName Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' FormName returns an array of form names, and each one becomes a
                            ' zero-indexed ConditionFormNameData element.
                            sArray = oRuleFormName.FormName      ' OK

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionFormNameData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionFormNameData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionFormName>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleFormName = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                        conditionCounter = 110               ' DEBUG ONLY
                        ' Messages that have been sent by a particular user or distribution list.
                        oRuleFrom = oRuleConditions.From
                        If oRuleFrom.Enabled Then
                            sXML2 = "  <ConditionFrom Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2
                            ' Recipients is a COM collection indexed from 1, unlike the zero-based
                            ' string arrays used by the text branches.
                            oColRecipients = oRuleFrom.Recipients      ' OK

                            ' Recipient elements use the 1-based index i as their suffix, so the
                            ' first sender becomes ConditionFromData1. The text-array branches
                            ' start from Data0.
                            For i = 1 To oColRecipients.Count
                                oRecipient = oColRecipients.Item(i)

                                ' The four string variables are passed to GetRecipientInformation
                                ' and then read back into the element built on the next line.
                                Call GetRecipientInformation(oRecipient, sAddress_val, sName_val, sTypeText_val, sAddrEntryID_val)

                                ' The address, type text and name go through XMLEncode. The entry
                                ' ID is inserted as it comes back, and the display name becomes
                                ' the element's text content.
                                sXML2 = "    <ConditionFromData" & CStr(i) & " smtpAddress=""" & XMLEncode(sAddress_val) & """ recipType=""" & XMLEncode(sTypeText_val) & """ addrEntryId=""" & sAddrEntryID_val & """>" & XMLEncode(sName_val) & "</ConditionFromData" & i & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionFrom>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleFrom = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRSSFeed Then
                        conditionCounter = 120               ' DEBUG ONLY
                        ' Messages that come from any RSS Feed.         
                        oRuleFromAnyRSSFeed = oRuleConditions.FromAnyRSSFeed
                        If oRuleFromAnyRSSFeed.Enabled Then
                            ' Only the on state of the any-RSS-feed condition is recorded.
                            sXML2 = "  <ConditionFromAnyRSSFeed Enabled=""True""></ConditionFromAnyRSSFeed>"
                            sXML3 = sXML3 & vbNewLine & sXML2
                        End If

                        oRuleFromAnyRSSFeed = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                        conditionCounter = 130               ' DEBUG ONLY
                        ' Messages that come from a specific RSS Feed.
                        oRuleFromRSSFeed = oRuleConditions.FromRssFeed
                        If oRuleFromRSSFeed.Enabled Then
                            sXML2 = "  <ConditionFromRSSFeed Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' FromRssFeed returns the feed names as a string array, and each one
                            ' is written inside CDATA with a zero-based suffix.
                            sArray = oRuleFromRSSFeed.FromRssFeed
                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionFromRSSFeedData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionFromRSSFeedData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionFromRSSFeed>"
                            sXML3 = sXML3 & vbNewLine & sXML2
                        End If

                        oRuleFromRSSFeed = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                        conditionCounter = 140               ' DEBUG ONLY
                        ' Messages that have at least one attachment.
                        oRuleHasAttachment = oRuleConditions.HasAttachment
                        If oRuleHasAttachment.Enabled Then
                            ' An attachment condition has no parameters, so an empty element is
                            ' enough.
                            sXML2 = "  <ConditionHasAttachment Enabled=""True""></ConditionHasAttachment>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleHasAttachment = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                        conditionCounter = 150               ' DEBUG ONLY
                        ' Messages of the specified importance.
                        oRuleImportance = oRuleConditions.Importance
                        If oRuleImportance.Enabled Then
                            sXML2 = "  <ConditionImportance Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' Calling ToString on the OlImportance enum writes the member's name
                            ' rather than its number, for example olImportanceHigh.
                            sXML2 = "    <ConditionImportanceData>" & oRuleImportance.Importance.ToString & "</ConditionImportanceData>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        sXML2 = "</ConditionImportance>"
                        sXML3 = sXML3 & vbNewLine & sXML2

                        oRuleImportance = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                        conditionCounter = 160               ' DEBUG ONLY
                        ' Messages that are processed on the local computer.

                        sXML2 = "  <ConditionLocalMachineOnly Enabled=""True"">"
                        ' This branch does not check a typed Enabled property. The outer Enabled
                        ' test is the only filter.
                        sXML3 = sXML3 & vbNewLine & sXML2

                        ' My.Computer.Name is the name of the computer running this code at the
                        ' time of export. It is not a value stored in the rule.
                        sXML2 = "    <ConditionLocalMachineOnlyData>" & XMLEncode(My.Computer.Name) & "</ConditionLocalMachineOnlyData>"
                        sXML3 = sXML3 & vbNewLine & sXML2

                        sXML2 = "  </ConditionLocalMachineOnly>"
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                        conditionCounter = 170               ' DEBUG ONLY
                        ' Messages that have a MeetingTask value of olMeetingInviter or olMeetingInviteUpdate.
                        oRuleMeetingInviteOrUpdate = oRuleConditions.MeetingInviteOrUpdate
                        If oRuleMeetingInviteOrUpdate.Enabled Then
                            ' Meeting invite or update is recorded only as being on.
                            sXML2 = "  <ConditionMeetingInviteOrUpdate Enabled=""True""></ConditionMeetingInviteOrUpdate>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleMeetingInviteOrUpdate = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                        conditionCounter = 180               ' DEBUG ONLY
                        ' Messages with the specified header.
                        oRuleMessageHeader = oRuleConditions.MessageHeader
                        If oRuleMessageHeader.Enabled Then
                            ' MessageHeader.Text holds the header strings to match, and each
                            ' becomes a numbered CDATA element.
                            sArray = oRuleMessageHeader.Text      ' OK
                            sXML2 = "  <ConditionMessageHeader Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionMessageHeaderData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionMessageHeaderData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionMessageHeader>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleMessageHeader = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                        conditionCounter = 190               ' DEBUG ONLY
                        ' Messages where they and the recipient are not listed in the To box.
                        oRuleNotTo = oRuleConditions.NotTo
                        If oRuleNotTo.Enabled Then
                            ' NotTo carries no data, so it is written as an empty element.
                            sXML2 = "  <ConditionNotTo Enabled=""True""></ConditionNotTo>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleNotTo = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                        conditionCounter = 200               ' DEBUG ONLY
                        ' Messages that are sent only to the recipient’s name and no one else.
                        oRuleOnlyToMe = oRuleConditions.OnlyToMe
                        If oRuleOnlyToMe.Enabled Then
                            ' OnlyToMe carries no data, so it is written as an empty element.
                            sXML2 = "  <ConditionOnlyToMe Enabled=""True""></ConditionOnlyToMe>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleOnlyToMe = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                        conditionCounter = 210               ' DEBUG ONLY
                        ' Determines whether an automatic reply should be generated.

                        sXML2 = "  <ConditionOutOfOffice Enabled=""True""></ConditionOutOfOffice>"
                        ' The out-of-office condition is written from its type alone, with no
                        ' typed property read.
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                        conditionCounter = 220               ' DEBUG ONLY
                        ' Messages that are processed on a computer other than the local computer.
                        ' There is no property available to define if you want to have this rule applied only to your local machine,
                        ' so the Enabled property must be set to true.

                        sXML2 = "  <ConditionOtherMachine Enabled=""True""></ConditionOtherMachine>"
                        ' OtherMachine is written from its type alone, with Enabled="True".
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                        conditionCounter = 230               ' DEBUG ONLY
                        ' Messages according to a message property.
                        ' This condition currently is not exposed through the Rules and Alert Manager user interface.

                        sXML2 = "  <ConditionProperty Enabled=""True""></ConditionProperty>"
                        ' The property condition is recorded by type only, and no property details
                        ' are read.
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                        conditionCounter = 240               ' DEBUG ONLY
                        ' Messages that have been sent to a particular e-mail address.
                        oRuleRecipientAddress = oRuleConditions.RecipientAddress
                        If oRuleRecipientAddress.Enabled Then
                            ' Address returns the recipient addresses as a string array. Each
                            ' address becomes a zero-indexed CDATA element.
                            sArray = oRuleRecipientAddress.Address      ' OK
                            sXML2 = "  <ConditionRecipientAddress Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionRecipientAddressData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionRecipientAddressData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionRecipientAddress>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleRecipientAddress = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                        conditionCounter = 250               ' DEBUG ONLY
                        ' Messages that have been sent by particular e-mail address.
                        oRuleSenderAddress = oRuleConditions.SenderAddress
                        If oRuleSenderAddress.Enabled Then
                            ' The sender addresses follow the same array-to-numbered-element
                            ' layout as the recipient addresses.
                            sArray = oRuleSenderAddress.Address      ' OK
                            sXML2 = "  <ConditionSenderAddress Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionSenderAddressData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionSenderAddressData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionSenderAddress>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleSenderAddress = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                        conditionCounter = 260               ' DEBUG ONLY
                        ' Messages that have been sent from an address listed in a particular address book.
                        oRuleSenderInAddressBook = oRuleConditions.SenderInAddressList
                        If oRuleSenderInAddressBook.Enabled Then
                            ' The opening tag is written before the address list is read, so both
                            ' the first attempt and the retry add their data lines inside it.
                            sXML2 = "  <ConditionSenderInAddressBook Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            ' OK
                            On Error Resume Next
                            ' Clearing Err right after switching to Resume Next means the
                            ' Err.Number test below reflects only the next two statements.
                            Err.Clear()
                            ' Under Resume Next, a failure to read AddressList does not leave the
                            ' function. Execution simply continues with the following statements.
                            oAddrList = oRuleSenderInAddressBook.AddressList        ' Generates an error in certain situations


                            sXML2 = "    <ConditionSenderInAddressBookData" & j & "><![CDATA[" & XMLEncode(oAddrList.Name) & "]]></ConditionSenderInAddressBookData" & j & ">"
                            sXML3 = sXML3 & vbNewLine & sXML2
                            ' If either statement above raised an error, the normal handler is
                            ' restored before the read is tried a second time. A second failure
                            ' then goes to ERROR_HANDLER, and the function returns "".
                            If Err.Number Then
                                Err.Clear()
                                On Error GoTo ERROR_HANDLER     ' re-enable error handler
                                ' Markers 262, 264 and 266 bracket the retry, so the error message
                                ' shows whether it failed while reading the list, building the
                                ' line or appending it.
                                conditionCounter = 262               ' DEBUG ONLY

                                oAddrList = oRuleSenderInAddressBook.AddressList        ' THIS WAS OLD, UNALTERED CODE
                                conditionCounter = 264               ' DEBUG ONLY
                                sXML2 = "    <ConditionSenderInAddressBookData" & j & "><![CDATA[" & XMLEncode(oAddrList.Name) & "]]></ConditionSenderInAddressBookData" & j & ">"
                                conditionCounter = 266               ' DEBUG ONLY
                                sXML3 = sXML3 & vbNewLine & sXML2

                            End If
                            ' Restores the normal handler on the path where no error occurred, so
                            ' the Resume Next window never reaches past this branch.
                            On Error GoTo ERROR_HANDLER


                            ' The closing tag is appended after either the first attempt or the
                            ' retry.
                            sXML2 = "  </ConditionSenderInAddressBook>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleSenderInAddressBook = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                        conditionCounter = 280               ' DEBUG ONLY
                        ' Messages with the specified sensitivity, depending on the message option settings.       ' n/a
                        sXML2 = "  <ConditionSensitivity Enabled=""True""></ConditionSensitivity>"
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                        conditionCounter = 290               ' DEBUG ONLY
                        ' Messages sent to a particular name or distribution list.
                        oRuleSentTo = oRuleConditions.SentTo
                        If oRuleSentTo.Enabled Then
                            sXML2 = "  <ConditionSentTo Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2
                            ' OK
                            oColRecipients = oRuleSentTo.Recipients

                            ' Each recipient the message must be sent to gets its own element with
                            ' a 1-based suffix, starting at ConditionSentToData1.
                            For i = 1 To oColRecipients.Count
                                oRecipient = oColRecipients.Item(i)

                                Call GetRecipientInformation(oRecipient, sAddress_val, sName_val, sTypeText_val, sAddrEntryID_val)

                                ' Uses the same attribute layout as the From branch. The name is
                                ' the element text, and the address and type text are encoded.
                                sXML2 = "    <ConditionSentToData" & CStr(i) & " smtpAddress=""" & XMLEncode(sAddress_val) & """ recipType=""" & XMLEncode(sTypeText_val) & """ addrEntryID=""" & sAddrEntryID_val & """>" & XMLEncode(sName_val) & "</ConditionSentToData" & i & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2

                            Next

                            sXML2 = "  </ConditionSentTo>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If


                        oRuleSentTo = Nothing


                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                        conditionCounter = 300               ' DEBUG ONLY
                        ' Messages within a particular size range (in KB). (An array containing the start size and end size.)      ' n/a
                        sXML2 = "  <ConditionSizeRange Enabled=""True""></ConditionSizeRange>"
                        sXML3 = sXML3 & vbNewLine & sXML2

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                        conditionCounter = 310               ' DEBUG ONLY
                        ' Messages that contain the specified text in the Subject.
                        oRuleSubject = oRuleConditions.Subject
                        If oRuleSubject.Enabled Then
                            ' Subject.Text holds the subject phrases, and each becomes a
                            ' ConditionSubjectData element numbered from 0.
                            sArray = oRuleSubject.Text      ' OK
                            sXML2 = "  <ConditionSubject Enabled=""True"">"
                            sXML3 = sXML3 & vbNewLine & sXML2

                            For j = 0 To sArray.Length - 1
                                sXML2 = "    <ConditionSubjectData" & j & "><![CDATA[" & XMLEncode(sArray(j)) & "]]></ConditionSubjectData" & j & ">"
                                sXML3 = sXML3 & vbNewLine & sXML2
                            Next

                            sXML2 = "  </ConditionSubject>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleSubject = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                        conditionCounter = 320               ' DEBUG ONLY
                        ' Messages that are sent to the recipient’s name.
                        oRuleToMe = oRuleConditions.ToMe
                        If oRuleToMe.Enabled Then
                            sXML2 = "  <ConditionToMe Enabled=""True""></ConditionToMe>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleToMe = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                        conditionCounter = 330               ' DEBUG ONLY
                        ' Messages that list the recipient’s name in the To or CC fields.
                        oRuleToOrCC = oRuleConditions.ToOrCc
                        If oRuleToOrCC.Enabled Then
                            sXML2 = "  <ConditionToOrCC Enabled=""True""></ConditionToOrCC>"
                            sXML3 = sXML3 & vbNewLine & sXML2

                        End If

                        oRuleToOrCC = Nothing

                    ElseIf oRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                        ' Condition that does not correspond with a currently documented condition.
                    End If

                End If

            Next counter

            ' The closing root tag is added only after the loop finishes. A document cut short by
            ' an error is never returned.
            sXML3 = sXML3 & vbNewLine & "</Conditions>" & vbNewLine
            sXML = sXML3

            ' The assembled text becomes the return value only on this success path.
            ConditionsAsXML = sXML

            ' Exit Function keeps a successful run from falling through into the error handler's
            ' message box.
            Exit Function

' Reached from any statement covered by On Error GoTo ERROR_HANDLER. The return value keeps the
' empty string set at the start.
ERROR_HANDLER:
            ' The word "line" in the message is filled from the progress marker in
            ' conditionCounter, so a report of 250 points to the SenderAddress branch.
            ' Err.Description supplies the reason.
            CYSUtil.YSUtil_MsgBox("Error occurred at line " & conditionCounter & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule." & S_ROUTINE)
        End Function

#End Region

    End Class

End Namespace
