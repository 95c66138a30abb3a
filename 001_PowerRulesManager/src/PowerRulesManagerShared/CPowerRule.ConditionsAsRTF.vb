' Renders the conditions of the wrapped Outlook rule as readable sentence text in a RichTextBoxEx.
' Editable values become custom links whose hyperlink strings follow the pattern
' "Condition::kind::conditionType::value". ConditionsAsRTF walks m_olRule.Conditions by index and
' fetches the typed condition object for each ConditionType. It then writes that condition's
' phrase and records the type in m_allowableConditions, which is rebuilt on every call. In normal
' mode only enabled conditions are joined after a leading "if ". With allConditionsWanted every
' supported condition is listed one per line with "New" placeholder links. Option Compare Text
' makes the string comparisons here case-insensitive, including the EntryID and importance checks.
Option Compare Text

Imports ElnetoShared
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Drawing

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule
#Region "Building RTF"
#Region "Conditions as RTF"
    ''' <summary>
    ''' Returns True once every condition has been visited, and False when any runtime error occurs.
    ''' Plain phrases are written through SelectedText, so they land at the box's current selection.
    ''' Each link step first moves that selection to the end of the text, so later phrases follow
    ''' the link. In normal mode disabled conditions are skipped. With allConditionsWanted the value
    ''' of each condition is ignored and a placeholder link is written instead.
    ''' </summary>
    Public Function ConditionsAsRTF(ByVal rtfExRuleAsText As RichTextBoxEx.RichTextBoxEx, Optional ByVal allConditionsWanted As Boolean = False) As Boolean
        ' Any runtime error anywhere below, including one from an Outlook property read, jumps to
        ' the handler at the end. That handler reports the error and returns the False set on the
        ' next line.
        On Error GoTo err_ConditionsAsRTF
        ' This default is what the error handler returns, so the function gives True only when it
        ' reaches the explicit Return True.
        ConditionsAsRTF = False

        ' Holds the flattened text of whichever text-list condition is being rendered. It is
        ' reused across cases and serves as both the visible link text and the hyperlink value.
        Dim cDestlist As String = ""

        Dim olRecips As Recipients
        Dim olRecip As Recipient

        Dim olRules As Outlook.RuleConditions
        Dim olRuleCond As Outlook.RuleCondition
        ' True only when the condition handled in the current iteration wrote text. The next
        ' iteration reads it to decide on a separator, and the code after the loop reads it to
        ' decide on a final line break.
        Dim bCondAdded As Boolean
        Dim iCondCount As Integer
        Dim iCond As Integer
        Dim iRecip As Integer
        Dim cCondName As String
        Dim cCondNameList As String
        Dim aText() As String
        Dim rtfCustomLinkInfo As RichTextBoxEx.CustomLinkInfo
        ' Set from the typed condition object in every case that builds a link, before it is read.
        ' A value left over from an earlier iteration is therefore never used in a hyperlink.
        Dim condType As Outlook.OlRuleConditionType
        Dim cImportance As String

        ' Outlook collections are 1-based, so the loop below runs from 1 to Count. With zero
        ' conditions the loop body never runs and only the optional "if " can be written.
        olRules = m_olRule.Conditions
        iCondCount = olRules.Count
        bCondAdded = False

        ' Cleared and recreated on every call, so the collection lists only the condition types
        ' rendered in this pass, in the order they were written.
        m_allowableConditions = Nothing
        m_allowableConditions = New Collection(Of OlRuleConditionType)                            'Initialize the collection class

        ' In all-conditions mode the list starts directly with the first phrase. In normal mode
        ' "if " is written only when EnabledConditionsList reports at least one entry.
        If Not allConditionsWanted Then
            If EnabledConditionsList(Nothing).Count > 0 Then rtfExRuleAsText.SelectedText = "if "
        End If

        ' Conditions are visited in the order Outlook holds them, and each one produces at most
        ' one clause.
        For iCond = 1 To iCondCount
            olRuleCond = olRules.Item(iCond)
            ' In normal mode disabled conditions are skipped entirely. In all-conditions mode
            ' every condition enters the Select Case, though several cases still decline to write
            ' anything in that mode.
            If olRuleCond.Enabled Or allConditionsWanted Then
                ' The separator depends on the flag left by the previous iteration. Two enabled
                ' conditions in normal mode read as "if the message has an attachment and", then a
                ' line break, then "the subject contains ...". In all-conditions mode only a line
                ' break separates entries.
                If bCondAdded Then
                    If Not allConditionsWanted Then
                        rtfExRuleAsText.SelectedText = " and " & vbNewLine
                    Else
                        rtfExRuleAsText.SelectedText = vbNewLine
                    End If
                End If

                ' Cleared before dispatch so that the flag reflects only whether this condition
                ' produced text.
                bCondAdded = False
                Select Case olRuleCond.ConditionType
                    Case OlRuleConditionType.olConditionAccount
                        ' The typed AccountRuleCondition comes from the RuleConditions property
                        ' rather than from olRuleCond, because only the typed object exposes the
                        ' Account value. Its own Enabled flag is checked again before writing.
                        Dim olAccRuleCond As AccountRuleCondition = olRules.Account
                        condType = olAccRuleCond.ConditionType

                        If olAccRuleCond.Enabled Or allConditionsWanted Then

                            m_allowableConditions.Add(OlRuleConditionType.olConditionAccount)

                            rtfExRuleAsText.SelectedText = "the account is "

                            ' A placeholder link reading "account" is used when no account is set,
                            ' or in all-conditions mode, where the current value is deliberately
                            ' not shown.
                            If olAccRuleCond.Account Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "account"
                                ' For example, the result is
                                ' "Condition::Account::olConditionAccount::New", since ToString on
                                ' the enum yields its member name.
                                rtfCustomLinkInfo.Hyperlink = "Condition::Account::" & condType.ToString & "::New"

                                ' Position records where the link starts. The Select call has
                                ' length TextLength minus Position, which is zero, so it only
                                ' places the caret at the end. With 42 characters of text this is
                                ' Select(42, 0), and the link is inserted right after the phrase
                                ' just written.
                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)

                            Else
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = olAccRuleCond.Account.DisplayName
                                ' The account's DisplayName is both the visible text and the final
                                ' hyperlink segment, for example
                                ' "Condition::Account::olConditionAccount::" followed by that
                                ' name.
                                rtfCustomLinkInfo.Hyperlink = "Condition::Account::" & condType.ToString & "::" & olAccRuleCond.Account.DisplayName

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If

                            bCondAdded = True
                        End If
                        ' Drops the reference to the typed COM condition object before the next
                        ' iteration.
                        olAccRuleCond = Nothing

                    Case OlRuleConditionType.olConditionAnyCategory

                        ' Flag-only conditions like this one have no value to edit. They write a
                        ' fixed phrase with no link.
                        Dim olRuleCondition As RuleCondition = olRules.AnyCategory
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionAnyCategory)
                            rtfExRuleAsText.SelectedText = "the message has any category"
                            bCondAdded = True
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionBody
                        ' The Body condition holds an array of words or phrases, read into aText
                        ' below.
                        Dim olTextRuleCond As TextRuleCondition = olRules.Body
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionBody)
                            rtfExRuleAsText.SelectedText = "the body contains "
                            aText = olTextRuleCond.Text
                            ' A Nothing array, or all-conditions mode, yields a "text" placeholder
                            ' link with the "New" suffix.
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "text"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                ' FetchTextFromList turns the array into one string. That same
                                ' string is shown as the link text and placed after the last "::"
                                ' of the hyperlink, so whatever handles the link gets the text the
                                ' user saw.
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionBodyOrSubject
                        ' Rendered like the Body condition, with the same "Text" link kind. Only
                        ' the phrase and the condType segment of the hyperlink differ.
                        Dim olTextRuleCond As TextRuleCondition = olRules.BodyOrSubject
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionBodyOrSubject)
                            rtfExRuleAsText.SelectedText = "the body or subject contains "
                            aText = olTextRuleCond.Text
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "text"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionCategory
                        ' Categories come from the CategoryRuleCondition's Categories array. The
                        ' link kind is "Categories", and the placeholder word is "categories".
                        Dim olTextRuleCond As CategoryRuleCondition = olRules.Category
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionCategory)
                            rtfExRuleAsText.SelectedText = "the message has these categories: "
                            aText = olTextRuleCond.Categories
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "categories"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Categories::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Categories::" & condType.ToString & "::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionCc
                        ' The CC condition is a flag: a fixed phrase, no link.
                        Dim olRuleCondition As RuleCondition = olRules.CC
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionCc)
                            rtfExRuleAsText.SelectedText = "the message has my name in the CC field"
                            bCondAdded = True
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionDateRange
                        ' Date range has no link and is written only in normal mode. In
                        ' all-conditions mode it is neither shown nor added to
                        ' m_allowableConditions, and the same holds for the flagged,
                        ' other-machine, property, sensitivity and size-range cases below.
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionDateRange)

                            rtfExRuleAsText.SelectedText = "the message was received in a specified time period"
                            bCondAdded = True

                        End If
                    Case OlRuleConditionType.olConditionFlaggedForAction
                        ' Shown only in normal mode, as a fixed phrase with no link.
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionFlaggedForAction)
                            rtfExRuleAsText.SelectedText = "the message is flagged for the specified action"
                            bCondAdded = True

                        End If

                    Case OlRuleConditionType.olConditionFormName
                        ' Form names are read from the FormNameRuleCondition and rendered with the
                        ' "Form" link kind, in the same way as the text conditions.
                        Dim olTextRuleCond As FormNameRuleCondition = olRules.FormName
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionFormName)
                            rtfExRuleAsText.SelectedText = "the message uses the form "
                            aText = olTextRuleCond.FormName
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "form"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Form::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Form::" & condType.ToString & "::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionFrom
                        Dim olToRuleCond As ToOrFromRuleCondition = olRules.From
                        condType = olToRuleCond.ConditionType
                        ' strRecipName gathers display names for the visible text, and
                        ' strRecipEntry gathers identifiers for the hyperlink. Both are declared
                        ' inside the case, so they start empty for this condition.
                        Dim strRecipName As String = ""
                        Dim strRecipEntry As String = ""
                        If olToRuleCond.Enabled Or allConditionsWanted Then         ' Checks to see if the condition is active... if it's not, there's no sense in showing it
                            'Taking care of the condition 
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionFrom)
                                cCondName = ""
                                olRecips = olToRuleCond.Recipients
                                rtfExRuleAsText.SelectedText = "the sender is "
                                ' When Recipients is Nothing both strings stay empty, which leads
                                ' to the placeholder link below.
                                If Not olRecips Is Nothing Then
                                    For iRecip = 1 To olRecips.Count
                                        ' Names are joined with " or " and identifiers with "::".
                                        ' Two recipients give the text "first or second" and a
                                        ' hyperlink ending "::firstId::secondId".
                                        If iRecip > 1 Then
                                            strRecipName = strRecipName + " or "
                                            strRecipEntry = strRecipEntry + "::"
                                        End If
                                        olRecip = olRecips(iRecip)
                                        strRecipName = strRecipName + olRecip.Name
                                        ' A recipient with an empty EntryID is identified by its
                                        ' Name instead, so the hyperlink always has one segment
                                        ' per recipient.
                                        If olRecip.EntryID = "" Then
                                            strRecipEntry = strRecipEntry + olRecip.Name
                                        Else
                                            strRecipEntry = strRecipEntry + olRecip.EntryID
                                        End If
                                    Next
                                End If
                                ' An empty name string means no recipients were found. Then, as in
                                ' all-conditions mode, the generic "sender" placeholder link is
                                ' written.
                                If strRecipName = "" Or allConditionsWanted Then
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = "sender"
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Recipient::" & condType.ToString & "::New"

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                Else
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = strRecipName
                                    ' The hyperlink carries the "::"-joined identifiers rather
                                    ' than the names, so it can hold more segments than the four
                                    ' of a single-value link.
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Recipient::" & condType.ToString & "::" & strRecipEntry

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)

                                End If


                                bCondAdded = True
                            End If
                        End If
                        olToRuleCond = Nothing

                    Case OlRuleConditionType.olConditionFromAnyRSSFeed
                        Dim olRuleCondition As RuleCondition = olRules.FromAnyRSSFeed
                        ' A flag condition limited to receive rules. It writes a fixed phrase with
                        ' no link.
                        If olRuleCondition.Enabled Or allConditionsWanted Then         ' Checks to see if the condition is active... if it's not, there's no sense in showing it
                            'Taking care of the condition 
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionFromAnyRSSFeed)
                                rtfExRuleAsText.SelectedText = "the message is from any RSS feed"
                                bCondAdded = True
                            End If
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionFromRssFeed
                        Dim olRSSRuleCond As FromRssFeedRuleCondition = olRules.FromRssFeed
                        ' This case uses And Not rather than Or. It is written only in normal mode
                        ' and only when enabled, so in all-conditions mode it never appears.
                        If olRSSRuleCond.Enabled And Not allConditionsWanted Then         ' Checks to see if the condition is active... if it's not, there's no sense in showing it
                            'Taking care of the condition 
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionFromRssFeed)
                                ' The feed names are written as plain text inside the phrase, not
                                ' as a link, so this value cannot be clicked.
                                rtfExRuleAsText.SelectedText = "the message is from these RSS feeds: " & FetchTextFromList(olRSSRuleCond.FromRssFeed, False)
                                bCondAdded = True
                            End If
                        End If
                        olRSSRuleCond = Nothing

                    Case OlRuleConditionType.olConditionHasAttachment
                        Dim olRuleCondition As RuleCondition = olRules.HasAttachment
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionHasAttachment)
                            rtfExRuleAsText.SelectedText = "the message has an attachment"
                            bCondAdded = True
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionImportance
                        Dim olTextRuleCond As ImportanceRuleCondition = olRules.Importance
                        ' condType is captured before the Enabled test, so the hyperlink below can
                        ' name olConditionImportance.
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionImportance)
                            ' Maps the importance enum to a word. Low, Normal and High get names,
                            ' and any other value leaves "None", which selects the placeholder
                            ' link below.
                            cImportance = "None"
                            If olTextRuleCond.Importance = OlImportance.olImportanceLow Then
                                cImportance = "Low"
                            ElseIf olTextRuleCond.Importance = OlImportance.olImportanceNormal Then
                                cImportance = "Normal"
                            ElseIf olTextRuleCond.Importance = OlImportance.olImportanceHigh Then
                                cImportance = "High"
                            End If
                            rtfExRuleAsText.SelectedText = "the message has "
                            ' The string comparison with "None" is case-insensitive under Option
                            ' Compare Text. The placeholder is also forced in all-conditions mode.
                            If cImportance = "None" Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "importance"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Importance::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cImportance
                                ' The visible text is the short word, but the hyperlink carries
                                ' the enum's member name. High importance shows "High" and links
                                ' with a final segment of "olImportanceHigh".
                                rtfCustomLinkInfo.Hyperlink = "Condition::Importance::" & condType.ToString & "::" & olTextRuleCond.Importance.ToString

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            ' Written after the link in both branches, so the clause reads, for
                            ' example, "the message has High level of importance".
                            rtfExRuleAsText.SelectedText = " level of importance"
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionLocalMachineOnly
                        ' The olConditionLocalMachineOnly type is read through the OnLocalMachine
                        ' property and rendered as a fixed phrase.
                        Dim olRuleCondition As RuleCondition = olRules.OnLocalMachine
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionLocalMachineOnly)
                            rtfExRuleAsText.SelectedText = "the rule can only run on this machine"
                            bCondAdded = True
                        End If
                        olRuleCondition = Nothing
                    Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                        Dim olRuleCondition As RuleCondition = olRules.MeetingInviteOrUpdate
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionMeetingInviteOrUpdate)
                            rtfExRuleAsText.SelectedText = "the message is a meeting item or update"
                            bCondAdded = True
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionMessageHeader
                        Dim olTextRuleCond As TextRuleCondition = olRules.MessageHeader
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            ' The message-header condition is rendered only for receive rules.
                            ' Otherwise it follows the same text-list pattern as Body and Subject.
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionMessageHeader)
                                rtfExRuleAsText.SelectedText = "the message header contains "
                                aText = olTextRuleCond.Text
                                If aText Is Nothing Or allConditionsWanted Then
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = "text"
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::New"

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                Else
                                    cDestlist = FetchTextFromList(aText, False)
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = cDestlist
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::" & cDestlist

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                End If
                                bCondAdded = True
                            End If
                        End If
                        olTextRuleCond = Nothing


                    Case OlRuleConditionType.olConditionNotTo
                        Dim olRuleCondition As RuleCondition = olRules.NotTo
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            ' NotTo, OnlyToMe, ToMe and ToOrCc are all flag conditions shown only
                            ' for receive rules.
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionNotTo)
                                rtfExRuleAsText.SelectedText = "the message does not have my name in the To field"
                                bCondAdded = True
                            End If
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionOnlyToMe
                        Dim olRuleCondition As RuleCondition = olRules.OnlyToMe
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionOnlyToMe)
                                rtfExRuleAsText.SelectedText = "the message is only to me"
                                bCondAdded = True
                            End If
                        End If
                        olRuleCondition = Nothing
                    Case OlRuleConditionType.olConditionOOF
                        ' Written only in normal mode and only for receive rules, as a fixed
                        ' phrase.
                        If Not allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionOOF)

                                rtfExRuleAsText.SelectedText = "the message is an out of office message"

                                bCondAdded = True
                            End If
                        End If
                    Case OlRuleConditionType.olConditionOtherMachine
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionOtherMachine)

                            rtfExRuleAsText.SelectedText = "this rule can only run on a specific machine that is not this one"

                            bCondAdded = True

                        End If
                    Case OlRuleConditionType.olConditionProperty
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionProperty)
                            rtfExRuleAsText.SelectedText = "the document property is exactly, contains, or does not contain specified properties"
                            bCondAdded = True

                        End If


                    Case OlRuleConditionType.olConditionRecipientAddress
                        ' The recipient-address condition holds an array of address fragments. Its
                        ' hyperlink appends "(Recipient)" to the condType segment, for example
                        ' "Condition::Text::olConditionRecipientAddress(Recipient)::New".
                        Dim olAddrRuleCondition As AddressRuleCondition = olRules.RecipientAddress
                        condType = olAddrRuleCondition.ConditionType
                        If olAddrRuleCondition.Enabled Or allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionRecipientAddress)
                            rtfExRuleAsText.SelectedText = "the recipient address contains "
                            aText = olAddrRuleCondition.Address
                            ' A Nothing address array, or all-conditions mode, gives the "text"
                            ' placeholder link.
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "text"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "(Recipient)::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "(Recipient)::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olAddrRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionSenderAddress
                        ' The sender-address condition is rendered only for receive rules. It
                        ' appends "(Sender)" to the condType segment of its hyperlink instead of
                        ' "(Recipient)".
                        Dim olAddrRuleCondition As AddressRuleCondition = olRules.SenderAddress
                        condType = olAddrRuleCondition.ConditionType
                        If olAddrRuleCondition.Enabled Or allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionSenderAddress)
                                rtfExRuleAsText.SelectedText = "the sender address contains "
                                aText = olAddrRuleCondition.Address
                                If aText Is Nothing Or allConditionsWanted Then
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = "text"
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "(Sender)::New"

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                Else

                                    cDestlist = FetchTextFromList(aText, False)
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = cDestlist
                                    rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "(Sender)::" & cDestlist

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                End If
                                bCondAdded = True
                            End If
                        End If
                        olAddrRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionSenderInAddressBook
                        Dim olSenderInAddressListRuleCondition As SenderInAddressListRuleCondition = olRules.SenderInAddressList
                        condType = olSenderInAddressListRuleCondition.ConditionType
                        If olSenderInAddressListRuleCondition.Enabled Or allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionSenderInAddressBook)
                                rtfExRuleAsText.SelectedText = "the sender is in the address list specified by "
                                ' The address list is held as Object and handed to
                                ' FetchAddressListNamesFromList. That call produces the single
                                ' string used as both link text and hyperlink value.
                                Dim addList As Object
                                Dim strNames As String
                                addList = olSenderInAddressListRuleCondition.AddressList
                                ' With no address list set, or in all-conditions mode, the
                                ' "address list" placeholder link is written.
                                If addList Is Nothing Or allConditionsWanted Then
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = "address list"
                                    rtfCustomLinkInfo.Hyperlink = "Condition::AddressList::" & condType.ToString & "::New"

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                Else
                                    strNames = FetchAddressListNamesFromList(addList)
                                    rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                    rtfCustomLinkInfo.Text = strNames
                                    rtfCustomLinkInfo.Hyperlink = "Condition::AddressList::" & condType.ToString & "::" & strNames

                                    rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                    rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                                End If
                                bCondAdded = True
                            End If
                        End If
                        olSenderInAddressListRuleCondition = Nothing


                    Case OlRuleConditionType.olConditionSensitivity
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionSensitivity)

                            rtfExRuleAsText.SelectedText = "the message is marked with the specified level of sensitivity"

                            bCondAdded = True
                        End If

                    Case OlRuleConditionType.olConditionSentTo
                        ' Unlike the sender condition, sent-to has no rule-type check, so it is
                        ' rendered for any rule type.
                        Dim olToRuleCond As ToOrFromRuleCondition = olRules.SentTo
                        condType = olToRuleCond.ConditionType
                        If olToRuleCond.Enabled Or allConditionsWanted Then         ' Checks to see if the condition is active... if it's not, there's no sense in showing it
                            'Taking care of the condition 
                            m_allowableConditions.Add(OlRuleConditionType.olConditionSentTo)
                            cDestlist = ""
                            cCondName = ""
                            cCondNameList = ""
                            olRecips = olToRuleCond.Recipients
                            rtfExRuleAsText.SelectedText = "the sent to recipients (To or CC) are: "
                            ' OrElse is required here. It stops Count from being read when
                            ' Recipients is Nothing, and an empty collection also falls through to
                            ' the "recipients" placeholder.
                            If olRecips Is Nothing OrElse olRecips.Count = 0 OrElse allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "recipients"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Recipient::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)

                            Else
                                ' Builds the text and hyperlink as the sender case does: names
                                ' joined by " or ", with EntryID or else Name joined by "::".
                                For iRecip = 1 To olRecips.Count
                                    If iRecip > 1 Then
                                        cCondName = cCondName + " or "
                                        cCondNameList = cCondNameList + "::"
                                    End If
                                    olRecip = olRecips(iRecip)
                                    cCondName = cCondName + olRecip.Name
                                    If olRecip.EntryID = "" Then
                                        cCondNameList = cCondNameList + olRecip.Name
                                    Else
                                        cCondNameList = cCondNameList + olRecip.EntryID
                                    End If
                                Next
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cCondName
                                rtfCustomLinkInfo.Hyperlink = "Condition::Recipient::" & condType.ToString & "::" & cCondNameList

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)

                            End If


                            bCondAdded = True
                        End If
                        olToRuleCond = Nothing

                    Case OlRuleConditionType.olConditionSizeRange
                        If Not allConditionsWanted Then
                            m_allowableConditions.Add(OlRuleConditionType.olConditionSizeRange)
                            rtfExRuleAsText.SelectedText = "the message has a certain size"
                            bCondAdded = True
                        End If

                    Case OlRuleConditionType.olConditionSubject
                        ' The Subject condition follows the Body pattern. Its phrase is written
                        ' before the type is recorded, but the two steps do not depend on each
                        ' other.
                        Dim olTextRuleCond As TextRuleCondition = olRules.Subject
                        condType = olTextRuleCond.ConditionType
                        If olTextRuleCond.Enabled Or allConditionsWanted Then
                            rtfExRuleAsText.SelectedText = "the subject contains "
                            m_allowableConditions.Add(OlRuleConditionType.olConditionSubject)
                            aText = olTextRuleCond.Text
                            If aText Is Nothing Or allConditionsWanted Then
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = "text"
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::New"

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            Else
                                cDestlist = FetchTextFromList(aText, False)
                                rtfCustomLinkInfo = New RichTextBoxEx.CustomLinkInfo
                                rtfCustomLinkInfo.Text = cDestlist
                                rtfCustomLinkInfo.Hyperlink = "Condition::Text::" & condType.ToString & "::" & cDestlist

                                rtfCustomLinkInfo.Position = rtfExRuleAsText.TextLength
                                rtfExRuleAsText.rtb.Select(rtfCustomLinkInfo.Position, rtfExRuleAsText.TextLength - rtfCustomLinkInfo.Position)
                                rtfExRuleAsText.AddCustomLink(rtfCustomLinkInfo)
                            End If
                            bCondAdded = True
                        End If
                        olTextRuleCond = Nothing

                    Case OlRuleConditionType.olConditionTo
                        ' The olConditionTo type is read through the ToMe property.
                        Dim olRuleCondition As RuleCondition = olRules.ToMe
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionTo)
                                rtfExRuleAsText.SelectedText = "the message is sent to me"
                                bCondAdded = True
                            End If
                        End If
                        olRuleCondition = Nothing

                    Case OlRuleConditionType.olConditionToOrCc
                        Dim olRuleCondition As RuleCondition = olRules.ToOrCc
                        If olRuleCondition.Enabled Or allConditionsWanted Then
                            If m_olRule.RuleType = OlRuleType.olRuleReceive Then
                                m_allowableConditions.Add(OlRuleConditionType.olConditionToOrCc)
                                rtfExRuleAsText.SelectedText = "the message has my name in the To or CC field"
                                bCondAdded = True
                            End If
                        End If
                        olRuleCondition = Nothing

                    ' An unknown condition is written as fixed text in normal mode only. It is
                    ' never added to m_allowableConditions.
                    Case OlRuleConditionType.olConditionUnknown
                        If Not allConditionsWanted Then

                            rtfExRuleAsText.SelectedText = "unrecognized condition"
                            bCondAdded = True
                        End If
                End Select
            End If
        Next  ' iCond

        ' Ends the block with a line break only when the last visited condition wrote text.
        If bCondAdded Then
            rtfExRuleAsText.SelectedText = vbNewLine
        End If

        ' Returns before the handler label, so the error message is shown only when an error
        ' actually jumped there.
        Return True

err_ConditionsAsRTF:
        ' The message includes Err.Description from the failing call. The last argument names the
        ' method so the source of the message can be identified.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ConditionsAsRTF")
        ' Returns the False set at the start. Any text already written before the error stays in
        ' the box.
        Return ConditionsAsRTF
    End Function
#End Region
#End Region

End Class
End Namespace
