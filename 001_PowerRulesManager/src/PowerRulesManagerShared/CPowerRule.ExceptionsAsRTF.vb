Option Compare Text

Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports System.Collections.ObjectModel
Imports RichTextBoxEx

Namespace PowerRulesManagerShared
   Partial Public Class CPowerRule
      Implements Microsoft.Office.Interop.Outlook.Rule

#Region "Public Functions"

#Region "Print"

      ''' <summary>
      ''' Writes the rule's exceptions into the box as text with clickable links and rebuilds the
      ''' list of allowable exception types. It returns True on success, including when nothing was
      ''' written, and False after an error has been shown. Labels go in through SelectedText at the
      ''' current selection, while links are placed at the end of the text, so the caller should
      ''' leave the selection at the end of the box. With allExceptionsWanted set, every offerable
      ''' type is listed with a "New" placeholder link instead of its stored value.
      ''' </summary>
      Public Function ExceptionsAsRTF(ByVal rtfExRuleAsText As RichTextBoxEx.RichTextBoxEx,
                                      Optional ByVal allExceptionsWanted As Boolean = False) As Boolean
         ' Any run-time error jumps to eh. Text already written to the box stays there.
         On Error GoTo eh


         ' Only the error path returns this variable. The normal path returns True directly, so
         ' assigning bOK anywhere above would not change a successful result.
         Dim bOK As Boolean = False
         Dim sTempString As String = ""

         ' bAppend carries state from one iteration of the rendering loop to the next. True means
         ' the previous written entry produced text, so the next written entry must begin with a
         ' separator. Entries that are skipped because they are disabled leave it as it was, so a
         ' disabled exception between two enabled ones does not add an extra joiner.
         Dim bAppend As Boolean
         ' iNumReum is read once from Count and bounds both passes. When it is zero, neither loop
         ' body runs. In normal mode the box is then untouched. In all-exceptions mode nothing is
         ' written either, because the prefix is skipped there, so the only effect is an empty
         ' allowable list.
         Dim iNumReum As Integer
         ' iLoop1 indexes the exceptions collection in both passes. iLoop2 indexes the recipients
         ' of a From or SentTo exception inside the second pass, so the two counters must stay
         ' separate or the outer loop would lose its place.
         Dim iLoop1 As Integer, iLoop2 As Integer
         ' olRecips and olRecip are shared by the From and SentTo cases. Each case reassigns
         ' olRecips from its own condition before reading it, so no recipient list from an earlier
         ' entry is reused.
         Dim olRecips As Microsoft.Office.Interop.Outlook.Recipients
         Dim olRecip As Microsoft.Office.Interop.Outlook.Recipient
         Dim sItem As String
         ' asWords receives the string array of whichever list-valued condition is being rendered:
         ' words, categories, form names or address fragments. A Nothing array is what selects the
         ' placeholder link in those cases.
         Dim asWords() As String
         ' sText holds the joined result of FetchTextFromList. It is reused as both the visible
         ' link text and the final segment of the link target.
         Dim sText As String

         ' Each loop entry supplies only the condition type. The typed condition is then fetched
         ' from this collection through its named property, such as Account or Body.
         Dim m_ExceptionConditions As RuleConditions = m_olRule.Exceptions

         ' The second pass relies on this starting value. The first written entry then follows the
         ' prefix directly, or starts the output in all-exceptions mode, without a leading
         ' separator.
         bAppend = False

         ' This list is rebuilt on every call, so it holds only the condition types written by the
         ' most recent rendering. A caller must render first before reading it.
         m_allowableExceptions = Nothing
         ' The list gets one entry for each case that writes text, in the order the exceptions are
         ' rendered, so its contents match what appears in the box. Every case except Subject adds
         ' its type before writing its label.
         m_allowableExceptions = New Collections.ObjectModel.Collection(Of OlRuleConditionType)

         ' CInt converts the collection's Count for use as a loop bound. The value is not read
         ' again, so both passes assume the exceptions collection keeps the same size while
         ' rendering.
         iNumReum = CInt(m_ExceptionConditions.Count)

         ' olRuleCondition is the untyped view of the current entry and is used only for Enabled
         ' and ConditionType. The condition that carries a value is read afterwards from the
         ' matching typed property of the collection.
         Dim olRuleCondition As RuleCondition
         ' Each typed variable below is assigned in one case only, from the collection property of
         ' the same kind. Variables typed as plain RuleCondition belong to conditions that carry
         ' nothing beyond Enabled, and these always render as fixed text without a link.
         Dim olAccountRuleCondition As AccountRuleCondition
         ' This variable holds the AnyCategory condition in the one case that uses it.
         Dim olAppRuleCondition As RuleCondition
         Dim olBodyRuleCondition As TextRuleCondition
         Dim olBodyOrSubjectRuleCondition As TextRuleCondition
         Dim olCategoryRuleCondition As CategoryRuleCondition
         Dim olCCRuleCondition As RuleCondition
         Dim olFormNameRuleCondition As FormNameRuleCondition
         ' ToOrFromRuleCondition exposes a Recipients collection. The From and SentTo cases both
         ' build their visible text and link value from it.
         Dim olFromORuleCondition As ToOrFromRuleCondition
         Dim olFromAnyRSSFeedRuleCondition As RuleCondition
         Dim olFromRSSFeedRuleCondition As FromRssFeedRuleCondition
         Dim olHasAttachmentsRuleCondition As RuleCondition
         Dim olImportanceRuleCondition As ImportanceRuleCondition
         Dim olMeetingRequestRuleCondition As RuleCondition
         Dim olMsgHdrSubstringRuleCondition As TextRuleCondition
         Dim olNotToMeRuleCondition As RuleCondition
         Dim olOnlyToMeRuleCondition As RuleCondition
         Dim olOnLocalMachineRuleCondition As RuleCondition
         ' Both address variables expose Address as a string array that is joined like the text
         ' conditions. The two cases differ in the suffix appended to the link's condition-type
         ' segment.
         Dim olRecipientAddressRuleCondition As AddressRuleCondition
         Dim olSenderAddressRuleCondition As AddressRuleCondition
         ' Its AddressList property is read into an Object variable and cast only once it has been
         ' found present.
         Dim olSenderInAddressListCondition As SenderInAddressListRuleCondition
         Dim olSentToMeRuleCondition As ToOrFromRuleCondition
         Dim olSubjectRuleCondition As TextRuleCondition
         Dim olToMeRuleCondition As RuleCondition
         Dim olToOrCcRuleCondition As RuleCondition

         ' Only the first pass sets this flag. The second pass never changes it, and it decides
         ' only whether the second pass runs in normal mode.
         Dim bFoundOneEnabled As Boolean
         ' sRecips collects recipient display names joined by " or " for the visible link text,
         ' for example "A or B" for two recipients.
         Dim sRecips As String
         ' sExcLinkObjects collects one identifier per recipient, joined by "::", and forms the
         ' value part of a recipient link target. The From and SentTo cases both clear it and
         ' sRecips before building, so values never carry over between entries.
         Dim sExcLinkObjects As String
         ' Holds the ConditionType read back from the typed condition. Its ToString name, such as
         ' olConditionBody, forms the third segment of every link target. Only cases that build
         ' links assign it, and each does so before using it.
         Dim olConditionNameConditionType As OlRuleConditionType
         ' Display word for the importance level. It stays "None" unless the stored level is one
         ' of the three values tested below.
         Dim siImportanceText As String
         bFoundOneEnabled = False
         ' This first pass only decides whether any exception is enabled, so that "except if " is
         ' not written for a rule whose exceptions are all disabled.
         If iNumReum > 0 Then
            ' The loop stops at the first enabled entry. For three exceptions where only the
            ' second is enabled, it reads items 1 and 2 and exits with bFoundOneEnabled True,
            ' without reading item 3.
            For iLoop1 = 1 To iNumReum
               ' Outlook collections are indexed from 1, so the loops run from 1 to Count.
               olRuleCondition = m_ExceptionConditions.Item(iLoop1)
               If olRuleCondition.Enabled Then
                  bFoundOneEnabled = True
                  Exit For
               End If
               ' Reached only for a disabled entry. The enabled entry that triggers Exit For stays
               ' referenced until the second pass reassigns the variable.
               olRuleCondition = Nothing
            Next iLoop1
         End If
         ' When there is no enabled exception and allExceptionsWanted is not set, the box is left
         ' unchanged and the function still returns True.
         If bFoundOneEnabled Or allExceptionsWanted Then
            ' In normal mode the output begins with the prefix at the current selection, so the
            ' exceptions continue from wherever the caller left the selection.
            If allExceptionsWanted = False Then
               ' In all-exceptions mode the prefix is left out, and entries are separated by bare
               ' line breaks instead of "and ".
               rtfExRuleAsText.SelectedText = "except if "
            End If
            ' The second pass starts again at item 1, whatever item the first pass stopped at. In
            ' all-exceptions mode it still lists only the types that occur as entries of this
            ' collection, in collection order.
            For iLoop1 = 1 To iNumReum

               ' The entry is read again from the collection. The reference left by the first pass
               ' is not reused.
               olRuleCondition = m_ExceptionConditions.Item(iLoop1)

               ' A case below is reached only when this entry is enabled or allExceptionsWanted is
               ' set.
               If olRuleCondition.Enabled Or allExceptionsWanted Then
                  ' Separators are written before an entry, never after one, so the text never
                  ' ends with a dangling "and ". For example, three enabled exceptions A, B and C
                  ' give "except if A", a line break, "and B", a line break, "and C".
                  If bAppend Then
                     ' All-exceptions mode lists one offerable type per line, so only a line break
                     ' separates entries there.
                     If allExceptionsWanted = True Then
                        rtfExRuleAsText.SelectedText = vbCrLf
                     Else
                        rtfExRuleAsText.SelectedText = vbCrLf & "and "
                     End If
                  End If
                  ' Any separator for this entry has already been written, so the flag is cleared
                  ' here. Each case sets it again only when it actually writes text, so an entry
                  ' that produces nothing is not followed by a joiner.
                  bAppend = False
                  ' Only types with a case below are rendered. A type with no matching case writes
                  ' nothing and leaves bAppend False, so the entry after it gets no separator of
                  ' its own.
                  Select Case olRuleCondition.ConditionType
                     Case OlRuleConditionType.olConditionAccount
                        ' The typed condition comes from the collection property of the same kind
                        ' rather than from a cast of olRuleCondition. Its own Enabled is tested
                        ' again below, together with the mode flag.
                        olAccountRuleCondition = m_ExceptionConditions.Account
                        ' Read from the typed condition, this is olConditionAccount here. Its name
                        ' becomes the third segment of the account link.
                        olConditionNameConditionType = olAccountRuleCondition.ConditionType
                        If olAccountRuleCondition.Enabled Or allExceptionsWanted Then
                           ' The type is added before any text is written. If building the link
                           ' fails, the type is still recorded when the error handler takes over.
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionAccount)
                           rtfExRuleAsText.SelectedText = "account name is "
                           ' In all-exceptions mode the stored value is ignored, and a "New"
                           ' placeholder link is shown in its place.
                           If olAccountRuleCondition.Account Is Nothing Or allExceptionsWanted Then
                              ' Each link is a fresh CustomLinkInfo: Text is what the box shows,
                              ' Hyperlink holds the target string, and Position is the insertion
                              ' point at the end of the text. It is then handed to AddCustomLink
                              ' together with the empty end-of-text selection.
                              Dim dCustomLinks As New CustomLinkInfo
                              ' "account" is the visible placeholder word that the user clicks.
                              ' Its target ends in New, not in an account name.
                              dCustomLinks.Text = "account"
                              ' The link target has the form Exception::<kind>::<condition type
                              ' name>::<value>, for example
                              ' Exception::Account::olConditionAccount::New. Here "New" stands for
                              ' an empty placeholder the user can fill in.
                              dCustomLinks.Hyperlink = "Exception::Account::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              ' Position equals TextLength, so this selects zero characters at the
                              ' very end of the text, and the link is added directly after the
                              ' label written above.
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              ' Each branch declares its own dCustomLinks, and block scope lets
                              ' both branches use the same name without clashing.
                              Dim dCustomLinks As New CustomLinkInfo
                              ' A stored account is identified by its DisplayName in both the link
                              ' text and the link value, giving for example
                              ' Exception::Account::olConditionAccount::<display name>.
                              dCustomLinks.Text = olAccountRuleCondition.Account.DisplayName
                              dCustomLinks.Hyperlink = "Exception::Account::" & olConditionNameConditionType.ToString & "::" & olAccountRuleCondition.Account.DisplayName
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           ' This is set in both the placeholder branch and the value branch,
                           ' because each writes the label and a link.
                           bAppend = True
                        End If
                        olAccountRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionAnyCategory
                        ' AnyCategory carries no value, so only fixed text is written, and no link
                        ' or condition-type name is needed.
                        olAppRuleCondition = m_ExceptionConditions.AnyCategory
                        If olAppRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionAnyCategory)
                           rtfExRuleAsText.SelectedText = "the message has any category"
                           bAppend = True
                        End If
                        olCategoryRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionBody
                        ' Body, BodyOrSubject, MessageHeader and Subject share this pattern: first
                        ' the label, then a Text-kind link whose value is the joined word list, or
                        ' New.
                        olBodyRuleCondition = m_ExceptionConditions.Body
                        olConditionNameConditionType = olBodyRuleCondition.ConditionType
                        If olBodyRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionBody)
                           rtfExRuleAsText.SelectedText = "body contains "
                           ' Text is a string array. Nothing here means no words are stored, which
                           ' leads to the placeholder below.
                           asWords = olBodyRuleCondition.Text
                           ' The placeholder is used when the condition has no words or when
                           ' listing all exceptions. Otherwise FetchTextFromList joins the words,
                           ' and the result serves as both the link text and the link's value
                           ' segment.
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "text"
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              ' The joined string is computed once and reused for both the link
                              ' text and the target, so the visible words and the value segment
                              ' always match.
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olBodyRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionBodyOrSubject
                        ' Same flow as Body, differing only in the label. The link kind stays
                        ' Text, and the condition-type segment tells the two apart.
                        olBodyOrSubjectRuleCondition = m_ExceptionConditions.BodyOrSubject
                        olConditionNameConditionType = olBodyOrSubjectRuleCondition.ConditionType
                        If olBodyOrSubjectRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionBodyOrSubject)
                           rtfExRuleAsText.SelectedText = "body or subject contains "
                           asWords = olBodyOrSubjectRuleCondition.Text
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "text"
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olBodyOrSubjectRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionCategory
                        ' Category has the same shape as Body, but it reads Categories and uses
                        ' the Categories link kind.
                        olCategoryRuleCondition = m_ExceptionConditions.Category
                        olConditionNameConditionType = olCategoryRuleCondition.ConditionType
                        If olCategoryRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionCategory)
                           rtfExRuleAsText.SelectedText = "has these categories: "
                           ' Categories is a string array of category names. It is joined by
                           ' FetchTextFromList in the same way as word lists.
                           asWords = olCategoryRuleCondition.Categories
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "categories"
                              dCustomLinks.Hyperlink = "Exception::Categories::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              dCustomLinks.Hyperlink = "Exception::Categories::" & olConditionNameConditionType.ToString & "::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olCategoryRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionCc
                        olCCRuleCondition = m_ExceptionConditions.CC
                        ' CC has no value to edit, so it renders as fixed text without a link.
                        If olCCRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionCc)
                           rtfExRuleAsText.SelectedText = "has my name in the CC field"
                           bAppend = True
                        End If
                        olCCRuleCondition = Nothing

                     ' The inner test drops this type in all-exceptions mode, so it is neither
                     ' offered nor recorded as allowable. Flagged, out-of-office, other-machine,
                     ' property, sensitivity, size, RSS-feed and unknown conditions follow the
                     ' same rule.
                     Case OlRuleConditionType.olConditionDateRange
                        ' In normal mode the outer test already guarantees that this entry is
                        ' enabled, so no typed condition is fetched. The text is fixed and no link
                        ' is made.
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionDateRange)
                           rtfExRuleAsText.SelectedText = "message was received in a specified time period"
                           bAppend = True
                        End If

                     Case OlRuleConditionType.olConditionFlaggedForAction
                        ' Same rule as the date range: listed only in normal mode, as fixed text.
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionFlaggedForAction)
                           rtfExRuleAsText.SelectedText = "message is flagged for the specified action"
                           bAppend = True
                        End If

                     Case OlRuleConditionType.olConditionFormName
                        ' FormName returns a string array of form names. They are joined into one
                        ' link like the text conditions, using the Form link kind.
                        olFormNameRuleCondition = m_ExceptionConditions.FormName
                        olConditionNameConditionType = olFormNameRuleCondition.ConditionType
                        If olFormNameRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionFormName)
                           rtfExRuleAsText.SelectedText = "message uses the form "
                           ' Nothing here means no form is stored, which gives the "form"
                           ' placeholder.
                           asWords = olFormNameRuleCondition.FormName
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "form"
                              dCustomLinks.Hyperlink = "Exception::Form::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              dCustomLinks.Hyperlink = "Exception::Form::" & olConditionNameConditionType.ToString & "::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olFormNameRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionFrom
                        ' The From condition is fetched and its type name read before the enabled
                        ' and rule-type tests, so these reads happen even when the entry ends up
                        ' writing nothing.
                        olFromORuleCondition = m_ExceptionConditions.From
                        olConditionNameConditionType = olFromORuleCondition.ConditionType
                        sRecips = ""
                        sExcLinkObjects = ""
                        If olFromORuleCondition.Enabled Or allExceptionsWanted Then
                           ' This condition is handled only for receive rules. For any other rule
                           ' type nothing is written, and the type is not recorded as allowable.
                           ' The same test recurs for RSS-feed, message header, not-to,
                           ' only-to-me, out-of-office, sender address, sender-in-list, to and
                           ' to-or-cc conditions.
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionFrom)
                              sItem = ""
                              ' Recipients is read only after the rule-type test has passed, and
                              ' it may be Nothing.
                              olRecips = olFromORuleCondition.Recipients
                              rtfExRuleAsText.SelectedText = "sender is "
                              ' When Recipients is Nothing, only the label is written and bAppend
                              ' stays False.
                              If Not olRecips Is Nothing Then
                                 ' Names and identifiers are built in one pass, so they stay in
                                 ' the same order. Separators go in only before the second and
                                 ' later recipients.
                                 For iLoop2 = 1 To olRecips.Count
                                    If iLoop2 > 1 Then
                                       sRecips = sRecips & " or "
                                       sExcLinkObjects = sExcLinkObjects & "::"
                                    End If
                                    olRecip = olRecips.Item(iLoop2)
                                    ' For example, recipient A with entry ID X1 and recipient B
                                    ' with an empty entry ID give sRecips "A or B" and
                                    ' sExcLinkObjects "X1::B".
                                    sRecips = sRecips & olRecip.Name
                                    ' A recipient without an entry ID is identified by its display
                                    ' name instead.
                                    If olRecip.EntryID = "" Then
                                       sExcLinkObjects = sExcLinkObjects & olRecip.Name
                                    Else
                                       sExcLinkObjects = sExcLinkObjects & olRecip.EntryID
                                    End If
                                 Next iLoop2
                                 ' Zero recipients leave sRecips empty, which gives the
                                 ' placeholder link.
                                 If sRecips = "" Or allExceptionsWanted Then
                                    ' In all-exceptions mode this placeholder replaces the built
                                    ' list even when recipients exist, so the link value is New.
                                    Dim dCustomLinks As New CustomLinkInfo
                                    dCustomLinks.Text = "sender"
                                    dCustomLinks.Hyperlink = "Exception::Recipient::" & olConditionNameConditionType.ToString & "::" & "New"
                                    dCustomLinks.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                    rtfExRuleAsText.AddCustomLink(dCustomLinks)
                                 Else
                                    Dim dCustomLinks As New CustomLinkInfo
                                    dCustomLinks.Text = sRecips
                                    ' sExcLinkObjects joins one identifier per recipient with
                                    ' "::". Two senders therefore give five segments, for example
                                    ' Exception::Recipient::olConditionFrom::<id1>::<id2>, so
                                    ' everything after the third segment is the recipient list.
                                    dCustomLinks.Hyperlink = "Exception::Recipient::" & olConditionNameConditionType.ToString & "::" & sExcLinkObjects
                                    dCustomLinks.Position = rtfExRuleAsText.TextLength
                                    rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                    rtfExRuleAsText.AddCustomLink(dCustomLinks)
                                 End If
                                 bAppend = True
                              End If
                           End If
                        End If
                        olFromORuleCondition = Nothing

                     Case OlRuleConditionType.olConditionFromAnyRssFeed
                        ' A fixed-text condition, but like From it is rendered only for receive
                        ' rules.
                        olFromAnyRSSFeedRuleCondition = m_ExceptionConditions.FromAnyRSSFeed
                        If olFromAnyRSSFeedRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionFromAnyRssFeed)
                              rtfExRuleAsText.SelectedText = "message is from any RSS feed"
                              bAppend = True
                           End If
                        End If
                        olFromAnyRSSFeedRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionFromRssFeed
                        olFromRSSFeedRuleCondition = m_ExceptionConditions.FromRssFeed
                        If olFromRSSFeedRuleCondition.Enabled And allExceptionsWanted = False Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionFromRssFeed)
                              ' The feed names go in as plain text through SelectedText, not as a
                              ' link, so this entry has nothing to click.
                              rtfExRuleAsText.SelectedText = "message is from these RSS feeds: " & FetchTextFromList(olFromRSSFeedRuleCondition.FromRssFeed, False)
                              bAppend = True
                           End If
                        End If
                        olFromRSSFeedRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionHasAttachment
                        ' A fixed-text condition without a link.
                        olHasAttachmentsRuleCondition = m_ExceptionConditions.HasAttachment
                        If olHasAttachmentsRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionHasAttachment)
                           rtfExRuleAsText.SelectedText = "message has an attachment"
                           bAppend = True
                        End If
                        olHasAttachmentsRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionImportance
                        ' The level is first mapped to a display word. The link value later uses
                        ' the enum name instead.
                        olImportanceRuleCondition = m_ExceptionConditions.Importance
                        olConditionNameConditionType = olImportanceRuleCondition.ConditionType
                        If olImportanceRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionImportance)
                           ' "None" marks an importance other than Low, Normal or High, and it
                           ' leads to the placeholder link. Option Compare Text makes the later
                           ' comparison case-insensitive.
                           siImportanceText = "None"
                           ' For example, olImportanceHigh maps to "High" and gives link text High
                           ' with target
                           ' Exception::Importance::olConditionImportance::olImportanceHigh.
                           If olImportanceRuleCondition.Importance = OlImportance.olImportanceLow Then
                              siImportanceText = "Low"
                           ElseIf olImportanceRuleCondition.Importance = OlImportance.olImportanceNormal Then
                              siImportanceText = "Normal"
                           ElseIf olImportanceRuleCondition.Importance = OlImportance.olImportanceHigh Then
                              siImportanceText = "High"
                           End If
                           rtfExRuleAsText.SelectedText = "the message has "
                           ' All-exceptions mode uses the placeholder even when a known level is
                           ' stored.
                           If siImportanceText = "None" Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "importance"
                              dCustomLinks.Hyperlink = "Exception::Importance::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = siImportanceText
                              ' The value segment is the enum name, for example olImportanceHigh,
                              ' not the display word.
                              dCustomLinks.Hyperlink = "Exception::Importance::" & olConditionNameConditionType.ToString & "::" & olImportanceRuleCondition.Importance.ToString
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           ' This is written after the link so the sentence reads, for example,
                           ' "the message has High level of importance".
                           rtfExRuleAsText.SelectedText = " level of importance"
                           bAppend = True
                        End If
                        olImportanceRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionLocalMachineOnly
                        ' Local-machine-only carries no value and renders as fixed text.
                        olOnLocalMachineRuleCondition = m_ExceptionConditions.OnLocalMachine
                        If olOnLocalMachineRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionLocalMachineOnly)
                           rtfExRuleAsText.SelectedText = "rule can only run on this machine"
                           bAppend = True
                        End If
                        olOnLocalMachineRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                        ' Meeting invites and updates carry no value, so this renders as fixed
                        ' text without a link.
                        olMeetingRequestRuleCondition = m_ExceptionConditions.MeetingInviteOrUpdate
                        If olMeetingRequestRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionMeetingInviteOrUpdate)
                           rtfExRuleAsText.SelectedText = "message is a meeting item or update"
                           bAppend = True
                        End If
                        olMeetingRequestRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionMessageHeader
                        ' Message header follows the Body pattern, but like From it is rendered
                        ' only for receive rules.
                        olMsgHdrSubstringRuleCondition = m_ExceptionConditions.MessageHeader
                        olConditionNameConditionType = olMsgHdrSubstringRuleCondition.ConditionType
                        If olMsgHdrSubstringRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionMessageHeader)
                              rtfExRuleAsText.SelectedText = "message header contains "
                              asWords = olMsgHdrSubstringRuleCondition.Text
                              If asWords Is Nothing Or allExceptionsWanted Then
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = "text"
                                 dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & "New"
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              Else
                                 sText = FetchTextFromList(asWords, False)
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = sText
                                 dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & sText
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              End If
                              bAppend = True
                           End If
                        End If
                        olMsgHdrSubstringRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionNotTo
                        ' A fixed-text condition that is rendered only for receive rules.
                        olNotToMeRuleCondition = m_ExceptionConditions.NotTo
                        If olNotToMeRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionNotTo)
                              rtfExRuleAsText.SelectedText = "message does not have my name in the To field"
                              bAppend = True
                           End If
                        End If
                        olNotToMeRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionOnlyToMe
                        ' A fixed-text condition that is rendered only for receive rules.
                        olOnlyToMeRuleCondition = m_ExceptionConditions.OnlyToMe
                        If olOnlyToMeRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionOnlyToMe)
                              rtfExRuleAsText.SelectedText = "message is only to me"
                              bAppend = True
                           End If
                        End If
                        olOnlyToMeRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionOOF
                        ' Out-of-office is listed only in normal mode and only for receive rules.
                        ' Both tests must pass before anything is written or recorded.
                        If allExceptionsWanted = False Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionOOF)
                              rtfExRuleAsText.SelectedText = "message is an out of office message"
                              bAppend = True
                           End If
                        End If

                     ' Listed only in normal mode, as fixed text without a link.
                     Case OlRuleConditionType.olConditionOtherMachine
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionOtherMachine)
                           rtfExRuleAsText.SelectedText = "this rule can only run on a specific machine that is not this one"
                           bAppend = True
                        End If
                     ' Listed only in normal mode, as fixed text without a link.
                     Case OlRuleConditionType.olConditionProperty
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionProperty)
                           rtfExRuleAsText.SelectedText = "document property is exactly, contains, or does not contain specified properties"
                           bAppend = True
                        End If

                     Case OlRuleConditionType.olConditionRecipientAddress
                        ' Address is a string array of address fragments, joined like the text
                        ' conditions. Unlike SenderAddress, this case has no rule-type test.
                        olRecipientAddressRuleCondition = m_ExceptionConditions.RecipientAddress
                        olConditionNameConditionType = olRecipientAddressRuleCondition.ConditionType
                        If olRecipientAddressRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionRecipientAddress)
                           rtfExRuleAsText.SelectedText = "recipient address contains "
                           asWords = olRecipientAddressRuleCondition.Address
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "text"
                              ' The suffix becomes part of the condition-type segment, giving
                              ' Exception::Text::olConditionRecipientAddress(Recipient)::New.
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "(Recipient)::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              ' The same suffix is kept on the value link, so the placeholder and
                              ' filled links for recipient addresses share one condition-type
                              ' segment.
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "(Recipient)::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olRecipientAddressRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionSenderAddress
                        ' Sender address is limited to receive rules. The (Sender) suffix keeps
                        ' its links apart from recipient-address links, which share the Text kind.
                        olSenderAddressRuleCondition = m_ExceptionConditions.SenderAddress
                        olConditionNameConditionType = olSenderAddressRuleCondition.ConditionType
                        If olSenderAddressRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSenderAddress)
                              rtfExRuleAsText.SelectedText = "sender address contains "
                              asWords = olSenderAddressRuleCondition.Address
                              If asWords Is Nothing Or allExceptionsWanted Then
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = "text"
                                 ' The suffix becomes part of the condition-type segment, giving
                                 ' Exception::Text::olConditionSenderAddress(Sender)::New.
                                 dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "(Sender)::" & "New"
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              Else
                                 sText = FetchTextFromList(asWords, False)
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = sText
                                 dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "(Sender)::" & sText
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              End If
                              bAppend = True
                           End If
                        End If
                        olSenderAddressRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionSenderInAddressBook
                        olSenderInAddressListCondition = m_ExceptionConditions.SenderInAddressList
                        olConditionNameConditionType = olSenderInAddressListCondition.ConditionType
                        If olSenderInAddressListCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSenderInAddressBook)
                              rtfExRuleAsText.SelectedText = "sender is in the address list specified by "
                              ' AddressList is taken as Object so it can be tested for Nothing
                              ' before the cast.
                              Dim objAddressLists As Object = olSenderInAddressListCondition.AddressList
                              ' The address list is cast to AddressList only after this Nothing
                              ' check.
                              If objAddressLists Is Nothing Or allExceptionsWanted Then
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = "address list"
                                 dCustomLinks.Hyperlink = "Exception::AddressList::" & olConditionNameConditionType.ToString & "::" & "New"
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              Else
                                 ' The returned names serve as both the link text and the link's
                                 ' value segment.
                                 sText = FetchAddressListNamesFromList(CType(objAddressLists, Microsoft.Office.Interop.Outlook.AddressList))
                                 ' The target has the form
                                 ' Exception::AddressList::olConditionSenderInAddressBook::<names>,
                                 ' using the same string as the visible text.
                                 Dim dCustomLinks As New CustomLinkInfo
                                 dCustomLinks.Text = sText
                                 dCustomLinks.Hyperlink = "Exception::AddressList::" & olConditionNameConditionType.ToString & "::" & sText
                                 dCustomLinks.Position = rtfExRuleAsText.TextLength
                                 rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                                 rtfExRuleAsText.AddCustomLink(dCustomLinks)
                              End If
                              bAppend = True
                           End If
                        End If
                        olSenderInAddressListCondition = Nothing

                     Case OlRuleConditionType.olConditionSensitivity
                        ' Listed only in normal mode, as fixed text without a link.
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSensitivity)
                           rtfExRuleAsText.SelectedText = "message is marked with the specified level of sensitivity"
                           bAppend = True
                        End If

                     Case OlRuleConditionType.olConditionSentTo
                        ' SentTo has no rule-type test, so unlike From it is rendered for every
                        ' rule type. Its type is recorded before the recipient list is read.
                        olSentToMeRuleCondition = m_ExceptionConditions.SentTo
                        olConditionNameConditionType = olSentToMeRuleCondition.ConditionType
                        If olSentToMeRuleCondition.Enabled Or allExceptionsWanted Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSentTo)
                           sItem = ""
                           sRecips = ""
                           sExcLinkObjects = ""
                           olRecips = olSentToMeRuleCondition.Recipients
                           rtfExRuleAsText.SelectedText = "sent to recipients (To or CC): "
                           ' OrElse stops before Count is read from a Nothing collection.
                           If olRecips Is Nothing OrElse olRecips.Count = 0 OrElse allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "recipients"
                              dCustomLinks.Hyperlink = "Exception::Recipient::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              ' Same construction as in the From case: names joined by " or ",
                              ' identifiers joined by "::", and the entry ID preferred over the
                              ' name.
                              For iLoop2 = 1 To olRecips.Count
                                 If iLoop2 > 1 Then
                                    sRecips = sRecips & " or "
                                    sExcLinkObjects = sExcLinkObjects & "::"
                                 End If
                                 olRecip = olRecips.Item(iLoop2)
                                 sRecips = sRecips & olRecip.Name
                                 If olRecip.EntryID = "" Then
                                    sExcLinkObjects = sExcLinkObjects & olRecip.Name
                                 Else
                                    sExcLinkObjects = sExcLinkObjects & olRecip.EntryID
                                 End If
                              Next iLoop2
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sRecips
                              dCustomLinks.Hyperlink = "Exception::Recipient::" & olConditionNameConditionType.ToString & "::" & sExcLinkObjects
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           ' Set in both branches, so an empty or missing recipient list still
                           ' counts as written text, because the label and placeholder link were
                           ' added.
                           bAppend = True
                        End If
                        olSentToMeRuleCondition = Nothing

                     ' Listed only in normal mode, as fixed text without a link.
                     Case OlRuleConditionType.olConditionSizeRange
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSizeRange)
                           rtfExRuleAsText.SelectedText = "message has a certain size"
                           bAppend = True
                        End If

                     Case OlRuleConditionType.olConditionSubject
                        ' Subject follows the Body pattern. Here the label is written before the
                        ' type is recorded, which matters only if an error occurs between the two
                        ' steps.
                        olSubjectRuleCondition = m_ExceptionConditions.Subject
                        olConditionNameConditionType = olSubjectRuleCondition.ConditionType
                        If olSubjectRuleCondition.Enabled Or allExceptionsWanted Then
                           rtfExRuleAsText.SelectedText = "subject contains "
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionSubject)
                           asWords = olSubjectRuleCondition.Text
                           If asWords Is Nothing Or allExceptionsWanted Then
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = "text"
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & "New"
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           Else
                              sText = FetchTextFromList(asWords, False)
                              Dim dCustomLinks As New CustomLinkInfo
                              dCustomLinks.Text = sText
                              dCustomLinks.Hyperlink = "Exception::Text::" & olConditionNameConditionType.ToString & "::" & sText
                              dCustomLinks.Position = rtfExRuleAsText.TextLength
                              rtfExRuleAsText.rtb.Select(dCustomLinks.Position, rtfExRuleAsText.TextLength - dCustomLinks.Position)
                              rtfExRuleAsText.AddCustomLink(dCustomLinks)
                           End If
                           bAppend = True
                        End If
                        olSubjectRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionTo
                        ' A fixed-text condition that is rendered only for receive rules.
                        olToMeRuleCondition = m_ExceptionConditions.ToMe
                        If olToMeRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionTo)
                              rtfExRuleAsText.SelectedText = "message is sent to me"
                              bAppend = True
                           End If
                        End If
                        olToMeRuleCondition = Nothing

                     Case OlRuleConditionType.olConditionToOrCc
                        ' A fixed-text condition that is rendered only for receive rules.
                        olToOrCcRuleCondition = m_ExceptionConditions.ToOrCc
                        If olToOrCcRuleCondition.Enabled Or allExceptionsWanted Then
                           If m_olRule.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then
                              Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionToOrCc)
                              rtfExRuleAsText.SelectedText = "message has my name in the To or CC field"
                              bAppend = True
                           End If
                        End If
                        olToOrCcRuleCondition = Nothing

                     ' Unknown condition types are listed in normal mode only, as fixed text.
                     Case OlRuleConditionType.olConditionUnknown
                        If allExceptionsWanted = False Then
                           Me.m_allowableExceptions.Add(OlRuleConditionType.olConditionUnknown)
                           rtfExRuleAsText.SelectedText = "unrecognized rule"
                           bAppend = True
                        End If
                  End Select
               End If
            Next iLoop1
         End If
         ' Returning here skips the handler, so eh runs only after an error.
         Return True
' Execution reaches this label only through On Error GoTo, with Err describing the failure. Any
' types appended to m_allowableExceptions before the failure stay in the list, so after a False
' result it may not match a complete rendering.
eh:
         ' The error description is shown to the user in a message box before the function
         ' returns.
         ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ExceptionsAsRTF")
         ' bOK is never set to True, so an error always yields False.
         Return bOK
      End Function
#End Region

#End Region

   End Class
End Namespace
