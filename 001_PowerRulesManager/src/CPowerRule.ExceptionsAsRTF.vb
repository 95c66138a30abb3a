' Renders the exceptions of the wrapped Outlook rule (m_olRule) as an English sentence inside a
' RichTextBoxEx, turning each editable value into a link whose target records what the value
' belongs to. ExceptionsAsRTF walks the rule's Exceptions collection once to see whether any entry
' is enabled, then walks it again and writes one phrase per condition type. In that second pass it
' rebuilds m_allowableExceptions with the type of each condition it wrote. A second mode, chosen
' by allExceptionsWanted, lists the exception types one per line, with "New" placeholder links in
' place of current values. Option Compare Text makes the string equality tests in this file, such
' as the empty EntryID and "None" checks, case-insensitive.
Option Compare Text

#Region "Imports"

Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml

Imports C1.Win.C1FlexGrid

Imports Outlook = Microsoft.Office.Interop.Outlook

Imports ElnetoInterfaceEngine
Imports ElnetoShared.CYSVariant
Imports ElnetoShared.CYSFile
Imports ElnetoShared.CYSUtil

#End Region

Partial Public Class CPowerRule : Implements Outlook.Rule

#Region "Methods"

#Region "Exceptions"

    ''' <summary>
    ''' Returns True once every exception entry has been examined, or False after an error has been
    ''' shown to the user. Normal mode writes "except if " and then each enabled exception, joined
    ''' by a new line and "and ", with links that carry current values. Placeholder mode writes each
    ''' listed type on its own line with a "New" link. For example, a receive rule whose only
    ''' enabled exception is HasAttachment produces "except if message has an attachment". Text goes
    ''' in through SelectedText, so it lands at the control's current selection.
    ''' </summary>
    Public Function ExceptionsAsRTF(rtfExRuleAsText As RichTextBoxLinks.RichTextBoxEx, Optional allExceptionsWanted As Boolean = False) As Boolean
        ' Any COM or runtime error below jumps to procError and abandons the rest of the loop.
        ' Text already written stays in the control, and m_allowableExceptions keeps the types
        ' added so far.
        On Error GoTo procError
        Const cFUNCNM As String = "ExceptionsAsRTF"


        Dim xml As String = "", ra As String

        ' Outlook's RuleConditions collection is 1-based, and both loops rely on this. Its typed
        ' properties (Account, Body, Subject and so on) are read later to get each condition's
        ' details.
        Dim objRuleConditions As Outlook.RuleConditions = m_olRule.Exceptions
        Dim bFirstExceptionSpecified As Boolean = False

        ' The collection is replaced on every call, so it only reflects the most recent rendering.
        ' Each branch below adds the OlRuleConditionType of a condition it actually wrote.
        m_allowableExceptions = Nothing
        m_allowableExceptions = New Collection

        ' With a count of zero neither loop runs, so nothing is written in either mode.
        ' Placeholder mode also only lists types that appear as entries in this collection.
        Dim lRuleConditionCount = objRuleConditions.Count
        Dim bRuleConditionEnabled As Boolean = False


        Dim l As Int32, n As Int32, objRuleCondition As Outlook.RuleCondition
        ' Pre-scan that stops at the first enabled exception, because only the existence of one
        ' matters for deciding whether to write anything at all.
        If lRuleConditionCount > 0 Then
            For l = 1 To lRuleConditionCount
                objRuleCondition = objRuleConditions(l)
                If objRuleCondition.Enabled Then
                    bRuleConditionEnabled = True
                    Exit For
                End If
                objRuleCondition = Nothing
            Next
        End If

        ' With no enabled exception in normal mode, nothing is written, m_allowableExceptions
        ' stays empty and the method still returns True. Placeholder mode goes ahead regardless.
        If bRuleConditionEnabled Or allExceptionsWanted Then
            ' The lead-in is only for normal mode; placeholder output is a bare list of lines.
            If Not allExceptionsWanted Then rtfExRuleAsText.SelectedText = "except if "

            ' An entry here only chooses a branch by its ConditionType. The branch then reads the
            ' matching typed property of objRuleConditions for details such as text, recipients or
            ' importance.
            For l = 1 To lRuleConditionCount
                objRuleCondition = objRuleConditions(l)
                ' In placeholder mode disabled entries pass this test too, so every entry reaches
                ' a branch.
                If objRuleCondition.Enabled Or allExceptionsWanted Then
                    ' The separator is decided before this condition is examined, using only
                    ' whether the previous iteration wrote a phrase. It is therefore written even
                    ' if this condition turns out to produce no text. Placeholder mode uses a
                    ' plain line break, and normal mode adds "and ".
                    If bFirstExceptionSpecified Then
                        If allExceptionsWanted Then
                            rtfExRuleAsText.SelectedText = vbNewLine
                        Else
                            rtfExRuleAsText.SelectedText = vbNewLine & "and "
                        End If
                    End If
                    ' Cleared for every entry so the next iteration sees only whether this one
                    ' wrote something. Each branch sets it True after writing its phrase.
                    bFirstExceptionSpecified = False

                    If objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
                        ' Example link target: an account shown as Work gives
                        ' "Exception::Account::olConditionAccount::Work", because ct.ToString
                        ' yields the enum member name. With no account, or in placeholder mode,
                        ' the link text is "account" and the target ends in "::New".
                        Dim objRuleConditionAs As Outlook.AccountRuleCondition = objRuleConditions.Account
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType

                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionAccount)
                            rtfExRuleAsText.SelectedText = "account name is "
                            ' Or evaluates both sides, but Account is only dereferenced in the
                            ' Else branch, so a Nothing account never reaches DisplayName.
                            If objRuleConditionAs.Account Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("account", "Exception::Account::" & ct.ToString & "::New")
                            Else
                                rtfExRuleAsText.InsertLink(objRuleConditionAs.Account.DisplayName, "Exception::Account::" & ct.ToString & "::" & objRuleConditionAs.Account.DisplayName)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionAnyCategory Then
                        ' Flag-only conditions like this one carry no value, so they write fixed
                        ' text and no link.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.AnyCategory
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionAnyCategory)
                            rtfExRuleAsText.SelectedText = "the message has any category"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBody Then
                        ' Text conditions share one link shape: kind "Text", the condition type
                        ' name, then either "New" or the string FetchTextFromList returns for the
                        ' Text array. That returned string is also the visible link text. A
                        ' Nothing array falls back to the placeholder.
                        Dim objRuleConditionAs As Outlook.TextRuleCondition = objRuleConditions.Body
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionBody)
                            rtfExRuleAsText.SelectedText = "body contains "
                            ' An empty but non-Nothing array is not caught by the Nothing test and
                            ' goes to FetchTextFromList.
                            Dim stringArray As String() = objRuleConditionAs.Text

                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionBodyOrSubject Then
                        ' Handled exactly as the body branch; the different condition type name in
                        ' ct keeps the link targets of the two branches distinct.
                        Dim objRuleConditionAs As Outlook.TextRuleCondition = objRuleConditions.BodyOrSubject
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionBodyOrSubject)
                            rtfExRuleAsText.SelectedText = "body or subject contains "
                            Dim stringArray As String() = objRuleConditionAs.Text

                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCategory Then
                        ' Same pattern with link kind "Categories" and the Categories array as the
                        ' value source.
                        Dim objRuleConditionAs As Outlook.CategoryRuleCondition = objRuleConditions.Category
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionCategory)
                            rtfExRuleAsText.SelectedText = "has these categories: "
                            Dim stringArray As String() = objRuleConditionAs.Categories
                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("categories", "Exception::Categories::" & ct.ToString & "::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Categories::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionCc Then
                        ' Flag-only condition: fixed phrase, no link.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.CC
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionCc)
                            rtfExRuleAsText.SelectedText = "has my name in the CC field"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionDateRange Then
                        ' Types with no editable form here appear only in normal mode, as a fixed
                        ' phrase without a link. They need no Enabled check of their own because,
                        ' with allExceptionsWanted False, the enclosing test already required the
                        ' entry to be enabled.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionDateRange)
                            rtfExRuleAsText.SelectedText = "message was received in a specified time period"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFlaggedForAction Then
                        ' Same normal-mode-only pattern as the date range branch.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionFlaggedForAction)
                            rtfExRuleAsText.SelectedText = "message is flagged for the specified action"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFormName Then
                        ' Same pattern as the text branches, with link kind "Form" and the
                        ' FormName array as the value source.
                        Dim objRuleConditionAs As Outlook.FormNameRuleCondition = objRuleConditions.FormName
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionFormName)
                            rtfExRuleAsText.SelectedText = "message uses the form "
                            Dim astr As String() = objRuleConditionAs.FormName
                            If astr Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("form", "Exception::Form::" & ct.ToString & "::New")
                            Else
                                ra = FetchTextFromList(astr, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Form::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
                        ' Sender-based exceptions only apply to receive rules. For any other rule
                        ' type nothing is written or recorded, though a separator may already have
                        ' been written above.
                        Dim objRuleConditionAs As Outlook.ToOrFromRuleCondition = objRuleConditions.From
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        Dim sentByAddress As String = ""
                        Dim sentByAddressListEntry As String = ""

                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionFrom)
                            Dim abc As String = ""
                            ' Builds two strings in step. The visible one joins names with " or ",
                            ' and the link value joins EntryIDs with "::", using the name when a
                            ' recipient has no EntryID. For example, Sales (no EntryID) and
                            ' Support (EntryID E1) give the text "Sales or Support" and the value
                            ' "Sales::E1". The value itself therefore contains "::" whenever there
                            ' is more than one recipient.
                            Dim objRecipients As Outlook.Recipients = objRuleConditionAs.Recipients
                            rtfExRuleAsText.SelectedText = "sender is "
                            ' When Recipients is Nothing, only "sender is " is written and the
                            ' flag stays False, so the next condition gets no separator.
                            If objRecipients IsNot Nothing Then
                                For emailAddressIndex = 1 To objRecipients.Count
                                    If emailAddressIndex > 1 Then
                                        sentByAddress = sentByAddress & " or "
                                        sentByAddressListEntry = sentByAddressListEntry & "::"
                                    End If
                                    Dim objRecipient As Outlook.Recipient = objRecipients(emailAddressIndex)
                                    sentByAddress = sentByAddress & objRecipient.Name
                                    If objRecipient.EntryID = "" Then
                                        sentByAddressListEntry = sentByAddressListEntry & objRecipient.Name
                                    Else
                                        sentByAddressListEntry = sentByAddressListEntry & objRecipient.EntryID
                                    End If
                                Next
                                ' An empty Recipients collection leaves sentByAddress empty and
                                ' falls back to the placeholder link.
                                If sentByAddress = "" Or allExceptionsWanted Then
                                    rtfExRuleAsText.InsertLink("sender", "Exception::Recipient::" & ct.ToString & "::New")
                                Else
                                    rtfExRuleAsText.InsertLink(sentByAddress, "Exception::Recipient::" & ct.ToString & "::" & sentByAddressListEntry)
                                End If
                                bFirstExceptionSpecified = True
                            End If
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromAnyRssFeed Then
                        ' Flag-only and limited to receive rules, like the other sender branches.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.FromAnyRSSFeed
                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionFromAnyRssFeed)
                            rtfExRuleAsText.SelectedText = "message is from any RSS feed"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionFromRssFeed Then
                        Dim objRuleConditionAs As Outlook.FromRssFeedRuleCondition = objRuleConditions.FromRssFeed
                        ' Listed only in normal mode, for an enabled exception on a receive rule.
                        ' The feed names from FetchTextFromList are written as plain text, so they
                        ' get no link.
                        If objRuleConditionAs.Enabled And
                            allExceptionsWanted = False AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionFromRssFeed)
                            rtfExRuleAsText.SelectedText = "message is from these RSS feeds: " & FetchTextFromList(objRuleConditionAs.FromRssFeed, False)
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionHasAttachment Then
                        ' Flag-only condition: fixed phrase, no link.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.HasAttachment
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionHasAttachment)
                            rtfExRuleAsText.SelectedText = "message has an attachment"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionImportance Then
                        ' Maps the importance to a display word. Any value other than Low, Normal
                        ' or High stays "None" and gets the placeholder link. The link value is
                        ' the enum member name, not the display word: High shows "High" but
                        ' targets
                        ' "Exception::Importance::olConditionImportance::olImportanceHigh".
                        Dim objRuleConditionAs As Outlook.ImportanceRuleCondition = objRuleConditions.Importance
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionImportance)
                            Dim strImportance As String = "None"
                            If objRuleConditionAs.Importance = Outlook.OlImportance.olImportanceLow Then
                                strImportance = "Low"
                            ElseIf objRuleConditionAs.Importance = Outlook.OlImportance.olImportanceNormal Then
                                strImportance = "Normal"
                            ElseIf objRuleConditionAs.Importance = Outlook.OlImportance.olImportanceHigh Then
                                strImportance = "High"
                            End If
                            rtfExRuleAsText.SelectedText = "the message has "
                            If strImportance = "None" Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("importance", "Exception::Importance::" & ct.ToString & "::New")
                            Else
                                rtfExRuleAsText.InsertLink(strImportance, "Exception::Importance::" & ct.ToString & "::" & objRuleConditionAs.Importance.ToString)
                            End If
                            ' The closing words follow the link in both cases, giving for example
                            ' "the message has High level of importance".
                            rtfExRuleAsText.SelectedText = " level of importance"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionLocalMachineOnly Then
                        ' Local-machine-only entries are skipped outright, with no text and no
                        ' record. Because the flag was already cleared, the following condition
                        ' gets no separator.
                        Continue For

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate Then
                        ' Flag-only condition: fixed phrase, no link.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.MeetingInviteOrUpdate
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionMeetingInviteOrUpdate)
                            rtfExRuleAsText.SelectedText = "message is a meeting item or update"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionMessageHeader Then
                        ' Enabled is tested before rule type here, unlike the sender branches, but
                        ' the outcome is the same: only receive rules write this phrase.
                        Dim objRuleConditionAs As Outlook.TextRuleCondition = objRuleConditions.MessageHeader
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            If m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                                m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionMessageHeader)
                                rtfExRuleAsText.SelectedText = "message header contains "
                                Dim stringArray As String() = objRuleConditionAs.Text
                                If stringArray Is Nothing Or allExceptionsWanted Then
                                    rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "::New")
                                Else
                                    ra = FetchTextFromList(stringArray, False)
                                    rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "::" & ra)
                                End If
                                bFirstExceptionSpecified = True
                            End If
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionNotTo Then
                        ' Flag-only and written only for receive rules.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.NotTo
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            If m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                                m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionNotTo)
                                rtfExRuleAsText.SelectedText = "message does not have my name in the To field"
                                bFirstExceptionSpecified = True
                            End If
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOnlyToMe Then
                        ' Flag-only and written only for receive rules.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.OnlyToMe
                        If (objRuleConditionAs.Enabled) Or allExceptionsWanted Then
                            If m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                                m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionOnlyToMe)
                                rtfExRuleAsText.SelectedText = "message is only to me"
                                bFirstExceptionSpecified = True
                            End If
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOOF Then
                        ' Shown only in normal mode and only for receive rules, as a fixed phrase.
                        If Not allExceptionsWanted Then
                            If m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                                m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionOOF)
                                rtfExRuleAsText.SelectedText = "message is an out of office message"
                                bFirstExceptionSpecified = True
                            End If
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionOtherMachine Then
                        ' Normal-mode-only fixed phrase, with no rule-type restriction.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionOtherMachine)
                            rtfExRuleAsText.SelectedText = "this rule can only run on a specific machine that is not this one"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionProperty Then
                        ' Normal-mode-only fixed phrase, with no rule-type restriction.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionProperty)
                            rtfExRuleAsText.SelectedText = "document property is exactly, contains, or does not contain specified properties"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionRecipientAddress Then
                        ' Address conditions reuse the "Text" link kind but append "(Recipient)"
                        ' to the type name. The target then reads
                        ' "Exception::Text::olConditionRecipientAddress(Recipient)::" followed by
                        ' the joined addresses or "New".
                        Dim objRuleConditionAs As Outlook.AddressRuleCondition = objRuleConditions.RecipientAddress
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionRecipientAddress)
                            rtfExRuleAsText.SelectedText = "recipient address contains "
                            Dim stringArray As String() = objRuleConditionAs.Address
                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "(Recipient)::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "(Recipient)::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderAddress Then
                        ' Same as the recipient address branch but with the "(Sender)" suffix, and
                        ' written only for receive rules.
                        Dim objRuleConditionAs As Outlook.AddressRuleCondition = objRuleConditions.SenderAddress
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSenderAddress)
                            rtfExRuleAsText.SelectedText = "sender address contains "
                            Dim stringArray As String() = objRuleConditionAs.Address
                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "(Sender)::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "(Sender)::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                        ' AddressList is held as Object and wrapped in a one-element AddressList
                        ' array, because FetchAddressListNamesFromList takes an array. Its result
                        ' serves as both link text and value.
                        Dim objRuleConditionAs As Outlook.SenderInAddressListRuleCondition = objRuleConditions.SenderInAddressList
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSenderInAddressBook)
                            rtfExRuleAsText.SelectedText = "sender is in the address list specified by "
                            Dim addressListObject As Object = objRuleConditionAs.AddressList
                            If addressListObject Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("address list", "Exception::AddressList::" & ct.ToString & "::New")
                            Else
                                ra = FetchAddressListNamesFromList(New Outlook.AddressList() {addressListObject})
                                rtfExRuleAsText.InsertLink(ra, "Exception::AddressList::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSensitivity Then
                        ' Normal-mode-only fixed phrase.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSensitivity)
                            rtfExRuleAsText.SelectedText = "message is marked with the specified level of sensitivity"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
                        ' Unlike the From branch, this one is not limited to receive rules. OrElse
                        ' keeps Count from being read on a Nothing collection. A missing or empty
                        ' list always gets the placeholder link and still sets the flag.
                        Dim objRuleConditionAs As Outlook.ToOrFromRuleCondition = objRuleConditions.SentTo
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSentTo)
                            Dim sentToAddress2 As String = ""
                            Dim sentToAddress As String = ""
                            Dim sentToAddressListEntry As String = ""
                            Dim objRecipients As Outlook.Recipients = objRuleConditionAs.Recipients
                            rtfExRuleAsText.SelectedText = "sent to recipients (To or CC): "
                            If objRecipients Is Nothing OrElse objRecipients.Count = 0 OrElse allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("recipients", "Exception::Recipient::" & ct.ToString & "::New")
                            Else
                                ' Same joining scheme as the sender branch: names joined by " or "
                                ' for display, and EntryIDs or names joined by "::" for the value.
                                For n1 = 1 To objRecipients.Count
                                    If n1 > 1 Then
                                        sentToAddress = sentToAddress & " or "
                                        sentToAddressListEntry = sentToAddressListEntry & "::"
                                    End If
                                    Dim objRecipient As Outlook.Recipient = objRecipients(n1)
                                    sentToAddress = sentToAddress & objRecipient.Name
                                    If objRecipient.EntryID = "" Then
                                        sentToAddressListEntry = sentToAddressListEntry & objRecipient.Name
                                    Else
                                        sentToAddressListEntry = sentToAddressListEntry & objRecipient.EntryID
                                    End If
                                Next
                                rtfExRuleAsText.InsertLink(sentToAddress, "Exception::Recipient::" & ct.ToString & "::" & sentToAddressListEntry)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSizeRange Then
                        ' Normal-mode-only fixed phrase.
                        If Not allExceptionsWanted Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSizeRange)
                            rtfExRuleAsText.SelectedText = "message has a certain size"
                            bFirstExceptionSpecified = True
                        End If

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionSubject Then
                        ' Standard text-condition pattern. The phrase is written before the type
                        ' is recorded, which has no effect on the output.
                        Dim objRuleConditionAs As Outlook.TextRuleCondition = objRuleConditions.Subject
                        Dim ct As Outlook.OlRuleConditionType = objRuleConditionAs.ConditionType
                        ' In placeholder mode the subject condition is listed whether or not it
                        ' is enabled, and gets the placeholder link.
                        If objRuleConditionAs.Enabled Or allExceptionsWanted Then
                            rtfExRuleAsText.SelectedText = "subject contains "
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionSubject)
                            Dim stringArray As String() = objRuleConditionAs.Text
                            If stringArray Is Nothing Or allExceptionsWanted Then
                                rtfExRuleAsText.InsertLink("text", "Exception::Text::" & ct.ToString & "::New")
                            Else
                                ra = FetchTextFromList(stringArray, False)
                                rtfExRuleAsText.InsertLink(ra, "Exception::Text::" & ct.ToString & "::" & ra)
                            End If
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionTo Then
                        ' Flag-only and written only for receive rules.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.ToMe
                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionTo)
                            rtfExRuleAsText.SelectedText = "message is sent to me"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    ElseIf objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionToOrCc Then
                        ' Flag-only and written only for receive rules.
                        Dim objRuleConditionAs As Outlook.RuleCondition = objRuleConditions.ToOrCc
                        If (objRuleConditionAs.Enabled Or allExceptionsWanted) AndAlso
                            m_olRule.RuleType = Outlook.OlRuleType.olRuleReceive Then
                            m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionToOrCc)
                            rtfExRuleAsText.SelectedText = "message has my name in the To or CC field"
                            bFirstExceptionSpecified = True
                        End If
                        objRuleConditionAs = Nothing

                    Else
                        ' Only olConditionUnknown gets a phrase here. Any other type not matched
                        ' above is passed over with nothing written, though a separator may
                        ' already have been written for it.
                        If objRuleCondition.ConditionType = Outlook.OlRuleConditionType.olConditionUnknown Then
                            If Not allExceptionsWanted Then
                                m_allowableExceptions.Add(Outlook.OlRuleConditionType.olConditionUnknown)
                                rtfExRuleAsText.SelectedText = "unrecognized rule"
                                bFirstExceptionSpecified = True
                            End If

                        End If
                    End If
                End If
            Next
        End If

        ' Returning here keeps the success path from falling through into the error handler below.
        Return True
procError:
        ' Err.Description still holds the failure that triggered the jump.
        Dim sErrMsg = "Error occurred.  Reason: " & Err.Description
        ' The error is shown to the user and not rethrown. The False return is the caller's only
        ' signal, and the control may hold a partly written sentence.
        YSUtil_MsgBox(sErrMsg, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ExceptionsAsRTF")
        Return False

    End Function

#End Region

#End Region

End Class
