Imports ElnetoShared
Imports Microsoft.Office.Interop

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ''' <summary>
    ''' Builds a &lt;Conditions&gt; XML fragment with one child element per enabled condition of
    ''' m_olRule. Returns an empty string if any step fails.
    ''' </summary>
    Public Function ConditionsAsXML() As String
        ' Turns on the handler for the whole function. The sender-in-address-book case switches it
        ' to Resume Next for a few steps and turns it back on afterwards, so a failure anywhere
        ' else still jumps to ErrorHandler.
        On Error GoTo ErrorHandler

        ' This is a step marker, not a source line. Each Case overwrites it (20, 30, ... 330), so
        ' the error message names the last condition type reached. Errors before the loop report
        ' 2.
        Dim lngErrLine As Integer = 2
        ' Accumulates the whole fragment. Each element is appended as vbCrLf followed by one line
        ' of text, so the string is rebuilt on every append, and its length grows with the number
        ' of conditions and list entries.
        Dim strTemp As String
        ' The result is assigned only on the success path at the end. If the handler runs, the
        ' caller gets this empty string rather than a partial fragment.
        ConditionsAsXML = ""

        ' Holds the single line being built before it is appended to strTemp. Every case reuses
        ' it, and it is only overwritten, never cleared, between appends.
        Dim strLine As String
        Dim lngCond As Integer
        ' Index into the 0-based String arrays that the text, category, form, address and
        ' address-list conditions return. It produces the numeric suffix of each ...DataN element
        ' name.
        Dim lngX As Integer
        Dim lngEnd As Integer
        ' Index into the 1-based Recipients collections of the From and SentTo conditions. It
        ' produces the numeric suffix of ConditionFromDataN and ConditionSentToDataN.
        Dim lngRecip As Integer
        ' These four strings go to GetRecipientInformation for each recipient and are then written
        ' as the smtpAddress, recipType and addrEntryId attributes and the element text.
        Dim strSMTPAddress As String
        Dim strRecipType As String
        Dim strEntryID As String
        Dim strDisplayName As String

        ' The generic entry taken from the collection by position. Only its Enabled flag and
        ' ConditionType are read. The detail for each type comes from the named typed property of
        ' olConditions.
        Dim olCondition As Outlook.RuleCondition
        Dim olAccountCondition As Outlook.AccountRuleCondition
        Dim olAddresses As Outlook.AddressList
        ' Left as Object so that the AddressList value can be read with late binding, first as an
        ' array and then, if that fails, as a single list.
        Dim olTempObject As Object
        Dim olAddressCondition As Outlook.AddressRuleCondition
        Dim olRuleCondition As Outlook.RuleCondition
        Dim olTextRuleCondition As Outlook.TextRuleCondition
        Dim olTextRuleCondition2 As Outlook.TextRuleCondition
        Dim olCategoryRuleCondition As Outlook.CategoryRuleCondition

        ' Cases that read a typed property keep it in one of these variables and set it back to
        ' Nothing once their element is written. No typed condition reference is left over when
        ' the next loop pass starts.
        Dim olFilter As Outlook.RuleCondition
        Dim olCC As Outlook.RuleCondition
        Dim olDateRange As Outlook.RuleCondition
        Dim olFlaggedForAction As Outlook.RuleCondition
        Dim olFormNameRuleCondition As Outlook.FormNameRuleCondition
        Dim olFrom As Outlook.ToOrFromRuleCondition
        Dim olFromAnyRSSFeed As Outlook.RuleCondition
        Dim olFromRssFeedRuleCondition As Outlook.FromRssFeedRuleCondition
        Dim olHasAttachment As Outlook.RuleCondition
        Dim OlImportanceRuleCondition As Outlook.ImportanceRuleCondition
        Dim olLocalMachineOnly As Outlook.RuleCondition
        Dim olMeetingInviteOrUpdate As Outlook.RuleCondition
        Dim olMessageHeader As Outlook.TextRuleCondition
        Dim olNotTo As Outlook.RuleCondition
        Dim olOnlyToMe As Outlook.RuleCondition
        Dim olOutOfOffice As Outlook.RuleCondition
        Dim olOtherMachine As Outlook.RuleCondition
        Dim olProperty As Outlook.RuleCondition
        Dim olRecipientAddress As Outlook.AddressRuleCondition
        Dim olSenderAddress As Outlook.AddressRuleCondition
        Dim olSenderInAddressList As Outlook.SenderInAddressListRuleCondition
        Dim olSensitivity As Outlook.RuleCondition
        Dim olSentTo As Outlook.ToOrFromRuleCondition
        Dim olSizeRange As Outlook.RuleCondition
        Dim olSubject As Outlook.TextRuleCondition
        Dim olToMe As Outlook.RuleCondition
        Dim olToOrCC As Outlook.RuleCondition
        Dim olUnknown As Outlook.RuleCondition

        ' The rule's conditions collection. The loop indexes it by position, and each case also
        ' reads its named properties such as Body, From and SentTo.
        Dim olConditions As Outlook.RuleConditions

        ' Every element after this one is preceded by vbCrLf. For a rule with only a CC condition
        ' the result is "<Conditions>", "  <ConditionCC Enabled="True"></ConditionCC>",
        ' "</Conditions>" on separate lines.
        strTemp = "<Conditions>"
        strLine = ""

        ' m_olRule must already refer to an Outlook rule. If reading Conditions fails, the handler
        ' runs with step marker 2 and the result stays empty.
        olConditions = m_olRule.Conditions
        ' The count is read once, before the loop. Outlook collections are 1-based, so the loop
        ' runs from 1 to Count, and an empty rule yields just the root element.
        lngEnd = olConditions.Count
        strEntryID = ""

        ' Output follows the order of the conditions collection, so two exports of an unchanged
        ' rule produce their elements in the same order.
        For lngCond = 1 To lngEnd
            ' These are cleared for each condition so that recipient data from one condition
            ' cannot appear under the next.
            strSMTPAddress = ""
            strDisplayName = ""
            strRecipType = ""
            strEntryID = ""
            ' Item takes the 1-based position. The first pass reads Item(1) and the last reads
            ' Item(lngEnd).
            olCondition = olConditions.Item(lngCond)

            ' Only enabled conditions produce output. A disabled condition, or an
            ' olConditionUnknown one, adds nothing to the fragment.
            If olCondition.Enabled Then
                ' Each case reads the matching typed property of olConditions (Body, From, CC,
                ' ...) rather than olCondition itself, then checks Enabled again on that typed
                ' object before writing.
                Select Case olCondition.ConditionType
                    ' Account condition: one wrapper element holding a single ConditionAccountName
                    ' child.
                    Case Outlook.OlRuleConditionType.olConditionAccount
                        'Account
                        lngErrLine = 20
                        ' Account is cast to Outlook.Account so that its DisplayName can be read.
                        ' Only the account's display name is saved.
                        olAccountCondition = olConditions.Account
                        ' The typed Account object has its own Enabled flag, which is checked
                        ' again before anything is written for it.
                        If olAccountCondition.Enabled Then
                            strLine = "  <ConditionAccount Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' If the condition's Account is Nothing, the cast yields Nothing, and
                            ' reading DisplayName raises. The handler then reports step 20 and the
                            ' whole result is empty.
                            strLine = "    <ConditionAccountName>" & XMLEncode(CType(olAccountCondition.Account, Outlook.Account).DisplayName) & "</ConditionAccountName>"
                            strTemp = strTemp & vbCrLf & strLine
                            strLine = "  </ConditionAccount>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olAccountCondition = Nothing

                    ' Any-category condition: this writes an empty marker element and stores no
                    ' category names.
                    Case Outlook.OlRuleConditionType.olConditionAnyCategory
                        lngErrLine = 30
                        olRuleCondition = olConditions.AnyCategory
                        If olRuleCondition.Enabled Then
                            strLine = "  <ConditionAnyCategory Enabled=""True""></ConditionAnyCategory>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olCategoryRuleCondition = Nothing

                    ' Body-contains condition: one wrapper element with one numbered CDATA child
                    ' per search text.
                    Case Outlook.OlRuleConditionType.olConditionBody
                        lngErrLine = 40
                        olTextRuleCondition = olConditions.Body
                        ' Enabled() with parentheses reads the same property as Enabled without
                        ' them.
                        If olTextRuleCondition.Enabled() Then
                            ' The Text array is copied into sa once, so the loop below reads a
                            ' local array rather than going back to Outlook for each index. If the
                            ' array is empty, the loop does not run and the wrapper is written
                            ' with no children.
                            Dim sa() As String = olTextRuleCondition.Text
                            strLine = "  <ConditionBodyContains Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' Each text gets its own element whose name ends with its 0-based
                            ' index. For two texts this writes ConditionBodyContainsData0 and
                            ' ConditionBodyContainsData1.
                            For lngX = 0 To sa.Length - 1
                                ' The text goes through XMLEncode even inside CDATA, so a reader
                                ' must decode it with the matching routine, not take the CDATA
                                ' content as-is.
                                strLine = "    <ConditionBodyContainsData" &(CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionBodyContainsData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionBodyContains>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olTextRuleCondition = Nothing

                    ' Body-or-subject condition: same layout as the body case, with
                    ' ConditionBodyOrSubjectContainsDataN children.
                    Case Outlook.OlRuleConditionType.olConditionBodyOrSubject
                        lngErrLine = 50
                        olTextRuleCondition2 = olConditions.BodyOrSubject
                        If olTextRuleCondition2.Enabled Then
                            Dim sa() As String = olTextRuleCondition2.Text
                            strLine = "  <ConditionBodyOrSubjectContains Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionBodyOrSubjectContainsData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionBodyOrSubjectContainsData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionBodyOrSubjectContains>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olTextRuleCondition2 = Nothing

                    ' Category condition: the wrapper is opened before the Categories array is
                    ' read, and the output has the same shape as the text cases, with
                    ' ConditionCategoriesDataN children.
                    Case Outlook.OlRuleConditionType.olConditionCategory
                        lngErrLine = 60
                        olCategoryRuleCondition = olConditions.Category
                        If olCategoryRuleCondition.Enabled Then
                            strLine = "  <ConditionCategories Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            Dim sa() As String = olCategoryRuleCondition.Categories
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionCategoriesData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionCategoriesData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionCategories>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olCategoryRuleCondition = Nothing

                    ' CC condition: an empty marker, since this condition carries no list of its
                    ' own.
                    Case Outlook.OlRuleConditionType.olConditionCc
                        lngErrLine = 70
                        olCC = olConditions.CC
                        If olCC.Enabled Then
                            strLine = "  <ConditionCC Enabled=""True""></ConditionCC>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olCC = Nothing

                    ' Date range, flagged-for-action, out-of-office, other machine, property,
                    ' sensitivity and size range write only an empty marker element. None of their
                    ' parameters are stored, and the typed property is not read again.
                    Case Outlook.OlRuleConditionType.olConditionDateRange
                        ' Unlike most cases, this one does not read the typed property or check
                        ' its Enabled flag. The generic Enabled check on olCondition is the only
                        ' test.
                        lngErrLine = 80
                        strLine = "  <ConditionDateRange Enabled=""True""></ConditionDateRange>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Flagged-for-action: only the marker is written, without the flag action.
                    Case Outlook.OlRuleConditionType.olConditionFlaggedForAction
                        lngErrLine = 90
                        strLine = "  <ConditionFlaggedForAction Enabled=""True""></ConditionFlaggedForAction>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Form-name condition: each form name becomes a numbered CDATA child, starting
                    ' at ConditionFormNameData0.
                    Case Outlook.OlRuleConditionType.olConditionFormName
                        lngErrLine = 100
                        olFormNameRuleCondition = olConditions.FormName
                        If olFormNameRuleCondition.Enabled Then
                            strLine = "  <ConditionFormName Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            Dim sa() As String = olFormNameRuleCondition.FormName
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionFormNameData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionFormNameData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionFormName>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olFormNameRuleCondition = Nothing

                    ' From condition: one child per sender recipient, carrying address details as
                    ' attributes.
                    Case Outlook.OlRuleConditionType.olConditionFrom
                        lngErrLine = 110
                        olFrom = olConditions.From
                        If olFrom.Enabled Then
                            strLine = "  <ConditionFrom Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' The With block reads olFrom.Recipients once, and the loop uses
                            ' .Count and .Item on that same collection.
                            With olFrom.Recipients
                                ' Recipient collections are 1-based, so recipient elements are
                                ' numbered from 1 (ConditionFromData1, ConditionFromData2). Text
                                ' lists elsewhere are numbered from 0.
                                For lngRecip = 1 To .Count
                                    ' The 1-based index is passed as Object, which is the form
                                    ' Item is called with here. For two senders this call runs
                                    ' with 1 and then 2.
                                    GetRecipientInformation(.Item(CType(lngRecip, Object)), strSMTPAddress, strDisplayName, strRecipType, strEntryID)
                                    ' Each recipient becomes one element. smtpAddress, recipType
                                    ' and addrEntryId are attributes, and the display name is the
                                    ' element text. The four strings are cleared once per
                                    ' condition, not once per recipient.
                                    strLine = "    <ConditionFromData" & (CType(lngRecip, String)) & " smtpAddress=""" & XMLEncode(strSMTPAddress) &
                                        """ recipType=""" & XMLEncode(strRecipType) &
                                        """ addrEntryId=""" & strEntryID & """>" & XMLEncode(strDisplayName) &
                                        "</ConditionFromData" & (CType(lngRecip, String)) & ">"
                                    ' Each recipient line is appended as soon as it is built, so
                                    ' an error on a later recipient still discards everything,
                                    ' because strTemp is only returned on success.
                                    strTemp = strTemp & vbCrLf & strLine
                                Next
                            End With
                            strLine = "  </ConditionFrom>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olFrom = Nothing


                    ' From-any-RSS-feed: an empty marker with no feed names.
                    Case Outlook.OlRuleConditionType.olConditionFromAnyRssFeed
                        lngErrLine = 120
                        olFromAnyRSSFeed = olConditions.FromAnyRSSFeed
                        If olFromAnyRSSFeed.Enabled Then
                            strLine = "  <ConditionFromAnyRSSFeed Enabled=""True""></ConditionFromAnyRSSFeed>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olFromAnyRSSFeed = Nothing

                    ' From-specific-RSS-feeds: feed names are stored as child elements.
                    Case Outlook.OlRuleConditionType.olConditionFromRssFeed
                        lngErrLine = 130
                        olFromRssFeedRuleCondition = olConditions.FromRssFeed
                        If olFromRssFeedRuleCondition.Enabled Then
                            strLine = "  <ConditionFromRSSFeed Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' Each feed name goes into an unnumbered ConditionFromRSSFeedData
                            ' element with no CDATA. Two feeds give two elements with the same
                            ' name, so a reader has to take them in document order instead of by
                            ' suffix.
                            For Each strFeed As String In CType(olFromRssFeedRuleCondition.FromRssFeed, String())
                                strLine = "    <ConditionFromRSSFeedData>" & XMLEncode(strFeed) & "</ConditionFromRSSFeedData>"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionFromRSSFeed>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olFromRssFeedRuleCondition = Nothing

                    Case Outlook.OlRuleConditionType.olConditionHasAttachment
                        lngErrLine = 140
                        olHasAttachment = olConditions.HasAttachment
                        If olHasAttachment.Enabled Then
                            strLine = "  <ConditionHasAttachment Enabled=""True""></ConditionHasAttachment>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olHasAttachment = Nothing

                    ' Importance condition: the wrapper holds one ConditionImportanceData child
                    ' with the importance level.
                    Case Outlook.OlRuleConditionType.olConditionImportance
                        lngErrLine = 150
                        OlImportanceRuleCondition = olConditions.Importance
                        If OlImportanceRuleCondition.Enabled Then
                            strLine = "  <ConditionImportance Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' The importance is stored as the enum member name, not its number, so
                            ' a reader has to parse it back by name.
                            strLine = "    <ConditionImportanceData>" & CType(OlImportanceRuleCondition.Importance, Outlook.OlImportance).ToString & "</ConditionImportanceData>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        strLine = "</ConditionImportance>"
                        strTemp = strTemp & vbCrLf & strLine
                        OlImportanceRuleCondition = Nothing

                    ' Local-machine-only condition: the typed property is not read, and the child
                    ' element records the exporting computer's name.
                    Case Outlook.OlRuleConditionType.olConditionLocalMachineOnly
                        lngErrLine = 160
                        strLine = "  <ConditionLocalMachineOnly Enabled=""True"">"
                        strTemp = strTemp & vbCrLf & strLine
                        ' This stores the name of the computer running the export, not a value
                        ' read from the rule.
                        strLine = "    <ConditionLocalMachineOnlyData>" & XMLEncode(My.Computer.Name) & "</ConditionLocalMachineOnlyData>"
                        strTemp = strTemp & vbCrLf & strLine
                        strLine = "  </ConditionLocalMachineOnly>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Meeting-invite-or-update: an empty marker element, written only when the
                    ' typed condition is enabled.
                    Case Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate
                        lngErrLine = 170
                        olMeetingInviteOrUpdate = olConditions.MeetingInviteOrUpdate
                        If olMeetingInviteOrUpdate.Enabled Then
                            strLine = "  <ConditionMeetingInviteOrUpdate Enabled=""True""></ConditionMeetingInviteOrUpdate>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olMeetingInviteOrUpdate = Nothing

                    ' Message-header condition: each header search text becomes a numbered CDATA
                    ' child, like the body case.
                    Case Outlook.OlRuleConditionType.olConditionMessageHeader
                        lngErrLine = 180
                        olMessageHeader = olConditions.MessageHeader
                        If olMessageHeader.Enabled Then
                            Dim sa() As String = olMessageHeader.Text
                            strLine = "  <ConditionMessageHeader Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionMessageHeaderData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionMessageHeaderData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionMessageHeader>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olMessageHeader = Nothing

                    ' Not-to condition: an empty marker, written when the typed NotTo condition is
                    ' enabled.
                    Case Outlook.OlRuleConditionType.olConditionNotTo
                        lngErrLine = 190
                        olNotTo = olConditions.NotTo
                        If olNotTo.Enabled Then
                            strLine = "  <ConditionNotTo Enabled=""True""></ConditionNotTo>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olNotTo = Nothing

                    ' Only-to-me condition: an empty marker, written when the typed OnlyToMe
                    ' condition is enabled.
                    Case Outlook.OlRuleConditionType.olConditionOnlyToMe
                        lngErrLine = 200
                        olOnlyToMe = olConditions.OnlyToMe
                        If olOnlyToMe.Enabled Then
                            strLine = "  <ConditionOnlyToMe Enabled=""True""></ConditionOnlyToMe>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olOnlyToMe = Nothing

                    ' Out-of-office: the element name is ConditionOutOfOffice, not the enum's OOF
                    ' abbreviation.
                    Case Outlook.OlRuleConditionType.olConditionOOF
                        lngErrLine = 210
                        strLine = "  <ConditionOutOfOffice Enabled=""True""></ConditionOutOfOffice>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Other-machine condition: a marker only, with no machine name stored.
                    Case Outlook.OlRuleConditionType.olConditionOtherMachine
                        lngErrLine = 220
                        strLine = "  <ConditionOtherMachine Enabled=""True""></ConditionOtherMachine>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Property condition: a marker only, with none of the property tests stored.
                    Case Outlook.OlRuleConditionType.olConditionProperty
                        lngErrLine = 230
                        strLine = "  <ConditionProperty Enabled=""True""></ConditionProperty>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Recipient-address condition: each address text becomes a numbered CDATA
                    ' child, ConditionRecipientAddressData0, 1 and so on.
                    Case Outlook.OlRuleConditionType.olConditionRecipientAddress
                        lngErrLine = 240
                        olRecipientAddress = olConditions.RecipientAddress
                        If olRecipientAddress.Enabled Then
                            Dim sa() As String = olRecipientAddress.Address
                            strLine = "  <ConditionRecipientAddress Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionRecipientAddressData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionRecipientAddressData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionRecipientAddress>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olRecipientAddress = Nothing

                    ' Sender-address condition: same layout as the recipient-address case, under
                    ' ConditionSenderAddress.
                    Case Outlook.OlRuleConditionType.olConditionSenderAddress
                        lngErrLine = 250
                        olSenderAddress = olConditions.SenderAddress
                        If olSenderAddress.Enabled Then
                            Dim sa() As String = olSenderAddress.Address
                            strLine = "  <ConditionSenderAddress Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionSenderAddressData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionSenderAddressData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionSenderAddress>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olSenderAddress = Nothing

                    ' Sender-in-address-book condition: each address list is stored by its Name,
                    ' not by any identifier.
                    Case Outlook.OlRuleConditionType.olConditionSenderInAddressBook
                        lngErrLine = 260
                        olSenderInAddressList = olConditions.SenderInAddressList
                        If olSenderInAddressList.Enabled Then
                            strLine = "  <ConditionSenderInAddressBook Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' AddressList may come back either as an array of address lists or as
                            ' a single one. Errors are ignored here so the array attempt can fail
                            ' quietly, and the Err check below then takes the single-object path.
                            On Error Resume Next
                            Err.Clear()
                            ' Under Resume Next a failure in this read does not leave the case.
                            ' Execution goes on to the loop, and the Err check afterwards sends it
                            ' to the fallback.
                            olTempObject = olSenderInAddressList.AddressList
                            ' olTempObject is declared As Object, so Length and the indexing on
                            ' the next line are late-bound and resolved only at run time. For two
                            ' lists the elements are suffixed 0 and 1.
                            For lngX = 0 To olTempObject.Length - 1
                                ' Each array entry is assigned to olAddresses as an AddressList,
                                ' and only its Name is written.
                                olAddresses = olTempObject(lngX)
                                strLine = "    <ConditionSenderInAddressBookData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(olAddresses.Name) &
                                    "]]></ConditionSenderInAddressBookData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            ' Any error raised while reading the list as an array lands here. The
                            ' error is cleared and the handler restored before the fallback, so a
                            ' failure in the single-list path reports step 262, 264 or 266.
                            If Err.Number <> 0 Then
                                Err.Clear()
                                On Error GoTo ErrorHandler
                                ' The step markers 262, 264 and 266 tell the message box whether
                                ' the fallback failed reading the list, building the line or
                                ' appending it.
                                lngErrLine = 262
                                ' In the fallback the property is assigned straight to a single
                                ' AddressList, so only one data element is written.
                                olAddresses = olSenderInAddressList.AddressList
                                lngErrLine = 264
                                strLine = "    <ConditionSenderInAddressBookData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(olAddresses.Name) &
                                    "]]></ConditionSenderInAddressBookData" & (CType(lngX, String)) & ">"
                                lngErrLine = 266
                                strTemp = strTemp & vbCrLf & strLine
                            End If
                            ' Restores the normal handler on both paths, whether or not the array
                            ' attempt failed, before the wrapper is closed.
                            On Error GoTo ErrorHandler
                            strLine = "  </ConditionSenderInAddressBook>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olSenderInAddressList = Nothing

                    ' Sensitivity condition: a marker only, with no sensitivity level stored.
                    Case Outlook.OlRuleConditionType.olConditionSensitivity
                        lngErrLine = 280
                        strLine = "  <ConditionSensitivity Enabled=""True""></ConditionSensitivity>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Sent-to condition: the same layout as From, with children named
                    ' ConditionSentToDataN.
                    Case Outlook.OlRuleConditionType.olConditionSentTo
                        lngErrLine = 290
                        olSentTo = olConditions.SentTo
                        If olSentTo.Enabled Then
                            strLine = "  <ConditionSentTo Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            ' The recipients are read once through the With block, and the index
                            ' runs from 1 to .Count.
                            With olSentTo.Recipients
                                For lngRecip = 1 To .Count
                                    GetRecipientInformation(.Item(CType(lngRecip, Object)), strSMTPAddress, strDisplayName, strRecipType, strEntryID)
                                    ' This attribute is spelled addrEntryID here but addrEntryId
                                    ' under ConditionFrom. XML names are case-sensitive, so a
                                    ' reader has to match each spelling separately.
                                    strLine = "    <ConditionSentToData" & (CType(lngRecip, String)) & " smtpAddress=""" & XMLEncode(strSMTPAddress) &
                                        """ recipType=""" & XMLEncode(strRecipType) &
                                        """ addrEntryID=""" & strEntryID & """>" & XMLEncode(strDisplayName) &
                                        "</ConditionSentToData" & (CType(lngRecip, String)) & ">"
                                    strTemp = strTemp & vbCrLf & strLine
                                Next
                            End With
                            strLine = "  </ConditionSentTo>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olSentTo = Nothing

                    ' Size-range condition: a marker only, with no size bounds stored.
                    Case Outlook.OlRuleConditionType.olConditionSizeRange
                        lngErrLine = 300
                        strLine = "  <ConditionSizeRange Enabled=""True""></ConditionSizeRange>"
                        strTemp = strTemp & vbCrLf & strLine

                    ' Subject condition: each subject text becomes a numbered CDATA child,
                    ' starting at ConditionSubjectData0.
                    Case Outlook.OlRuleConditionType.olConditionSubject
                        lngErrLine = 310
                        olSubject = olConditions.Subject
                        If olSubject.Enabled Then
                            Dim sa() As String = olSubject.Text
                            strLine = "  <ConditionSubject Enabled=""True"">"
                            strTemp = strTemp & vbCrLf & strLine
                            For lngX = 0 To sa.Length - 1
                                strLine = "    <ConditionSubjectData" & (CType(lngX, String)) & "><![CDATA[" &
                                    XMLEncode(sa(lngX)) &
                                    "]]></ConditionSubjectData" & (CType(lngX, String)) & ">"
                                strTemp = strTemp & vbCrLf & strLine
                            Next
                            strLine = "  </ConditionSubject>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olSubject = Nothing

                    ' The olConditionTo type is read through the ToMe property and written as
                    ' ConditionToMe.
                    Case Outlook.OlRuleConditionType.olConditionTo
                        lngErrLine = 320
                        olToMe = olConditions.ToMe
                        If olToMe.Enabled Then
                            strLine = "  <ConditionToMe Enabled=""True""></ConditionToMe>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olToMe = Nothing

                    ' To-or-CC condition: an empty marker, written only when the typed ToOrCc
                    ' condition is enabled.
                    Case Outlook.OlRuleConditionType.olConditionToOrCc
                        lngErrLine = 330
                        olToOrCC = olConditions.ToOrCc
                        If olToOrCC.Enabled Then
                            strLine = "  <ConditionToOrCC Enabled=""True""></ConditionToOrCC>"
                            strTemp = strTemp & vbCrLf & strLine
                        End If
                        olToOrCC = Nothing

                    ' Unknown conditions write nothing.
                    Case Outlook.OlRuleConditionType.olConditionUnknown

                End Select
            End If
        Next

        ' Closes the root element. The result ends with a trailing vbCrLf.
        strTemp = strTemp & vbCrLf & "</Conditions>" & vbCrLf

        ' The built text is copied out only here, after the closing root tag has been appended, so
        ' the caller gets either the full fragment or an empty string.
        ConditionsAsXML = strTemp
        ' This skips the handler on success. Without it, the message box would be shown after
        ' every export.
        Exit Function

' Reached from any failing step except those inside the address-list Resume Next window. No error
' is re-raised, so the caller sees only the empty return value.
ErrorHandler:
        ' Reports the step number held in lngErrLine together with Err.Description. The function
        ' then ends with the empty result set at the start.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CType(lngErrLine, String) &
                        ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ConditionsAsXML")

    End Function
End Class
