' Rebuilds the exception conditions of an Outlook rule from a saved XML node. Each child element
' is matched by name to one exception on the rule, which is enabled from the element's first
' attribute and filled from the element's child text, mostly after it passes through XMLDecode.
' The From and SentTo branches clear the rule's existing recipients and add each saved recipient.
' Each recipient goes through a fixed chain of attempts: resolve by name, then a stored entry ID,
' then a one-off address created through a Redemption session that shares Outlook's MAPI logon. An
' exception kind that is not yet supported stops the loop and clears the success flag; an unknown
' name is only logged. Option Compare Text makes every string comparison here case-insensitive,
' including the element names, the "True" flag and the SMTP check.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System.Collections.Generic

Imports Redemption

Imports System.Xml

Imports ElnetoShared

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ''' <summary>
    ''' Applies every child of exceptionNode to olRule.Exceptions. The return value and
    ''' allExceptionsRestored carry the same result on a normal exit: True unless an unsupported
    ''' exception kind was met. The Outlook session is taken from the member m_olRule, not from
    ''' olRule, so m_olRule must be set before the call. Helpers used along the way are
    ''' FetchAccount, FetchImportance, FetchAddressList, XMLDecode and GetRecipientInformation.
    ''' </summary>
    Public Function RestoreExceptionsFromNode(ByVal olRule As Outlook.Rule, exceptionNode As XmlNode, ByRef allExceptionsRestored As Boolean) As Boolean
        ' Any error not trapped locally jumps to ErrorHandler, which shows a message box and
        ' leaves with the function's default result of False.
        On Error GoTo ErrorHandler

        Dim olSession As Outlook.NameSpace
        Dim rdoSession As Redemption.RDOSession

        ' This session serves the account, address-list and address-entry lookups in all branches,
        ' and it supplies the MAPI object handed to Redemption below.
        olSession = CType(m_olRule, Outlook.Rule).Session
        ' The Redemption session is used only to build one-off entry IDs for recipients that
        ' cannot be resolved in the From and SentTo branches.
        rdoSession = CreateObject("SSOutlook.SSRDOSession")

        ' Passing Outlook's MAPIOBJECT logs Redemption on to the same profile, so entry IDs it
        ' creates can be opened by olSession.GetAddressEntryFromID.
        rdoSession.MAPIOBJECT = olSession.MAPIOBJECT

        ' Only the branches for unsupported kinds set this to False, so a node containing only
        ' supported or unrecognized exceptions keeps it True.
        allExceptionsRestored = True ' assume all exceptions will be restored

        ' When the node is Nothing, the rule is left untouched and the function returns True.
        If Not exceptionNode Is Nothing Then
            Dim cExceptions As Integer = exceptionNode.ChildNodes.Count

            ' Exit For in an unsupported branch ends this loop, so later siblings are never
            ' applied. For example, children Subject, SizeRange, ToMe restore Subject, stop at
            ' SizeRange, and leave ToMe unset.
            For iExceptions = 0 To cExceptions - 1
                Dim exceptionConditionNode As XmlNode = exceptionNode.ChildNodes(iExceptions)

                ' Name comparisons are case-insensitive under Option Compare Text, so
                ' "exceptionaccount" would also match this branch.
                If exceptionConditionNode.Name = "ExceptionAccount" Then
                    Dim conditionEnabled As String
                    Dim xmlChildNodes As XmlNodeList
                    Dim account As String
                    Dim olAccount As Outlook.Account

                    ' Attribute 0 is the enabled flag. Any text equal to "True" in any case
                    ' enables the exception. Any other value leaves Enabled as it was, since no
                    ' branch sets it to False.
                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.Account.Enabled = True
                    End If

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    ' Only the first child is read, and it holds the account name. An element with
                    ' no children makes Item(0) Nothing and sends control to ErrorHandler.
                    account = XMLDecode(xmlChildNodes.Item(0).InnerText)

                    ' FetchAccount returns Nothing when no session account matches the name, which
                    ' selects the fallback below.
                    olAccount = FetchAccount(olSession, account)

                    If Not olAccount Is Nothing Then
                        olRule.Exceptions.Account.Account = olAccount
                    Else
                        ' Somewhat arbitrarily use the first account from the users account collection.
                        olAccount = olSession.Accounts.Item(1)
                        olRule.Exceptions.Account.Account = olAccount
                    End If

                    olAccount = Nothing

                ElseIf exceptionConditionNode.Name = "ExceptionAnyCategory" Then
                    Dim conditionEnabled As String

                    ' This is a flag-only exception, so the element's children are not read.
                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.AnyCategory.Enabled = True
                    End If

                ElseIf exceptionConditionNode.Name = "ExceptionBodyContains" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.Body.Enabled = True
                    End If

                    ' Each child element holds one search string. Together they replace the rule's
                    ' whole list of body words.
                    Expressions = exceptionConditionNode.ChildNodes

                    cExpressions = Expressions.Count
                    ' With zero children the bound is -1, which makes an empty array; the loop
                    ' then does not run and the rule receives an empty list. Three children give
                    ' indices 0 to 2.
                    Dim aMessageText(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aMessageText(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    ' Assigning the array replaces any words already on the rule rather than
                    ' appending to them.
                    olRule.Exceptions.Body.Text = aMessageText
                ElseIf exceptionConditionNode.Name = "ExceptionBodyOrSubjectContains" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.BodyOrSubject.Enabled = True
                    End If

                    Expressions = exceptionConditionNode.ChildNodes

                    cExpressions = Expressions.Count
                    ' This uses the same sizing as the body branch; an element with no children
                    ' yields an empty array.
                    Dim aMessageText(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aMessageText(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    olRule.Exceptions.BodyOrSubject.Text = aMessageText
                ElseIf exceptionConditionNode.Name = "ExceptionCategories" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.Category.Enabled = True
                    End If

                    Expressions = exceptionConditionNode.ChildNodes

                    cExpressions = Expressions.Count
                    ' Each child holds one category name, decoded before it is stored.
                    Dim aCategories(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aCategories(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    olRule.Exceptions.Category.Categories = aCategories
                ElseIf exceptionConditionNode.Name = "ExceptionCC" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' Only the flag is restored; this condition carries no further data.
                        olRule.Exceptions.CC.Enabled = True
                    End If
                ElseIf exceptionConditionNode.Name = "ExceptionDateRange" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionFlaggedForAction" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionFormName" Then
                    Dim conditionEnabled As String
                    Dim xmlChildNodes As XmlNodeList
                    Dim cFormClassNames As Integer
                    Dim aFormClassNames() As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' Enabling is separate from the data, so a disabled FormName exception
                        ' still has its names written below.
                        olRule.Exceptions.FormName.Enabled = True
                    End If

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    cFormClassNames = xmlChildNodes.Count
                    ' ReDim to Count - 1 gives an empty array for zero children. For two children
                    ' it gives slots 0 and 1.
                    ReDim aFormClassNames(cFormClassNames - 1)

                    For i = 0 To (cFormClassNames - 1)
                        aFormClassNames(i) = XMLDecode(xmlChildNodes.Item(i).InnerText)
                    Next

                    ' The decoded form class names replace the rule's current list.
                    olRule.Exceptions.FormName.FormName = aFormClassNames
                ElseIf exceptionConditionNode.Name = "ExceptionFrom" Then
                    Dim conditionEnabled As String
                    Dim olRecipients As Outlook.Recipients
                    Dim cRecipients As Integer
                    Dim xmlChildNodes As XmlNodeList
                    Dim xmlRecipientNode As XmlNode
                    Dim recipientName, recipientSmtpAddress, recipientType, recipientEntryId As String
                    Dim olRecipient As Outlook.Recipient
                    Dim resolved As Boolean
                    Dim oneOffEntryId As String
                    Dim olAddressEntry As Outlook.AddressEntry

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' The flag is set before recipients are rebuilt. A later failure inside
                        ' the loop therefore leaves the exception enabled, with only part of its
                        ' list restored.
                        olRule.Exceptions.From.Enabled = True
                    End If

                    ' Existing recipients are cleared first so the saved list replaces them;
                    ' restoring into a rule that already has senders would otherwise duplicate
                    ' them.
                    olRecipients = olRule.Exceptions.From.Recipients
                    cRecipients = olRecipients.Count

                    ' Removal runs backwards because Remove shifts later items down. With 3
                    ' recipients it removes 3, 2, 1, whereas a forward loop would skip every other
                    ' item and then hit an index past the end.
                    For i = cRecipients To 1 Step -1
                        olRecipients.Remove(i)
                    Next

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    ' The loop counts from 1 while XmlNodeList is 0-based, hence the i - 1 below.
                    For i = 1 To xmlChildNodes.Count
                        xmlRecipientNode = xmlChildNodes(i - 1)
                        recipientName = XMLDecode(xmlRecipientNode.InnerText)
                        ' Recipient attributes are read by position, not by name: 0 is the SMTP
                        ' address, 1 the address type, and 2 an optional entry ID. The saved XML
                        ' must keep that order.
                        recipientSmtpAddress = XMLDecode(xmlRecipientNode.Attributes.Item(0).InnerText)
                        recipientType = XMLDecode(xmlRecipientNode.Attributes.Item(1).InnerText)
                        recipientEntryId = ""

                        ' An entry ID is present only when the element has a third attribute; an
                        ' empty string means none is available.
                        If xmlRecipientNode.Attributes.Count >= 3 Then
                            recipientEntryId = xmlRecipientNode.Attributes.Item(2).InnerText
                        End If

                        ' The recipient is added under its display name first, and the name alone
                        ' may be enough to resolve it.
                        olRecipient = olRule.Exceptions.From.Recipients.Add(recipientName)
                        olRecipient.Type = Outlook.OlMailRecipientType.olOriginator
                        ' The first attempt resolves the display name against the address books.
                        resolved = olRecipient.Resolve

                        If Not resolved Then
                            ' If a recipient cannot be resolved try the entry id if we have one.
                            If Not recipientEntryId = "" Then
                                ' With Exchange we don't know the Recipient.Name so lets check the alias against the 
                                ' entry ID for this recipient. It should resolve if it exists in the local address book.
                                On Error Resume Next
                                ' Errors are suppressed only around this lookup, so a stale or
                                ' foreign entry ID yields no address entry instead of reaching
                                ' ErrorHandler. Normal handling is switched back on right after.
                                olAddressEntry = olSession.GetAddressEntryFromID(recipientEntryId)
                                Err.Clear()
                                On Error GoTo ErrorHandler

                                ' VB.NET (v2005) raised a page fault if I tried to assign the Recipient.AddressEntry to
                                ' a non-initialized addressEntry instance, as we expect.  This workaround solved this 
                                ' problem.
                                If Not (olAddressEntry Is Nothing) Then
                                    ' Resolve failed, but try to just assign the right AddressEntry.
                                    olRecipient.AddressEntry = olAddressEntry
                                Else
                                    ' Log that this address couldn't be resolve
                                    GlobalShared.WriteToLog("RestoreExceptionsFromNode", "Warning: Failed to resolve " + recipientName + " with address " + recipientSmtpAddress)
                                End If

                                ' The recipient may now be resolved through the assigned entry; if
                                ' not, one more Resolve is tried.
                                If Not (olRecipient.Resolved) Then
                                    resolved = olRecipient.Resolve
                                Else
                                    resolved = True
                                End If
                                ' Release the memory taken by the AddressEntry
                                olAddressEntry = Nothing
                            End If
                        End If

                        ' The last resort builds a one-off entry from name, address type and SMTP
                        ' address. This needs no address book, so a recipient known only by
                        ' address can still be stored.
                        If Not resolved Then
                            oneOffEntryId = rdoSession.CreateOneOffEntryID(recipientName, recipientType, recipientSmtpAddress)
                            olAddressEntry = olSession.GetAddressEntryFromID(oneOffEntryId)
                            olRecipient.AddressEntry = olAddressEntry
                            ' The originator type is applied again after the address entry is
                            ' replaced, so the sender role is kept on the new entry.
                            olRecipient.Type = Outlook.OlMailRecipientType.olOriginator
                        End If
                        ' Verify that we have a valid / resolvable recipient before trying to add him to the rule.
                        resolved = False

                        ' A final pass decides resolved from the recipient's current state,
                        ' whichever of the three attempts succeeded.
                        If Not olRecipient Is Nothing Then
                            If Not (olRecipient.Resolved) Then
                                resolved = olRecipient.Resolve
                            Else
                                resolved = True
                            End If

                            If resolved = True Then
                                ' Make sure that the recipient we fetched from the rule is in fact the right
                                ' recipient and that we don't have a problem with the EmailID.
                                Dim oNameType As String = ""
                                Dim sRecpName As String = ""
                                Dim sRecipSMTP As String = ""
                                Dim sRecipientID As String = ""

                                ' GetRecipientInformation fills the four strings ByRef; only the
                                ' SMTP value is checked here.
                                GetRecipientInformation(olRecipient, sRecipSMTP, sRecpName, sRecipientID, oNameType)

                                ' This compares the resolved SMTP address with the saved one,
                                ' ignoring case under Option Compare Text. A mismatch only writes
                                ' a log line; the recipient stays in the rule's collection. These
                                ' log lines are labelled RestoreConditionsFromNode.
                                If Not (sRecipSMTP = recipientSmtpAddress) Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" + sRecipSMTP + "' and '" + recipientSmtpAddress + "'")
                                    resolved = False
                                End If

                            End If
                        End If

                        ' Clearing both references each pass matters for the suppressed lookup
                        ' above. If GetAddressEntryFromID raises, olAddressEntry keeps its old
                        ' value, so it must start each recipient as Nothing for the Is Nothing
                        ' test to hold.
                        olAddressEntry = Nothing
                        olRecipient = Nothing

                    Next

                ElseIf exceptionConditionNode.Name = "ExceptionFromAnyRSSFeed" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' The flag alone covers every RSS feed, so no child data is read.
                        olRule.Exceptions.FromAnyRSSFeed.Enabled = True
                    End If

                ElseIf exceptionConditionNode.Name = "ExceptionFromRSSFeed" Then
                    Dim conditionEnabled As String
                    Dim xmlChildNodes As XmlNodeList
                    Dim aURLs() As String
                    Dim cURLs As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.FromRssFeed.Enabled = True
                    End If

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    ' Each child is one feed URL; with no children, the ReDim to -1 gives an empty
                    ' list.
                    cURLs = xmlChildNodes.Count
                    ReDim aURLs(cURLs - 1)

                    For i = 0 To (cURLs - 1)
                        aURLs(i) = XMLDecode(xmlChildNodes.Item(i).InnerText)
                    Next

                    ' The decoded URLs replace the rule's current feed list.
                    olRule.Exceptions.FromRssFeed.FromRssFeed = aURLs
                ElseIf exceptionConditionNode.Name = "ExceptionHasAttachment" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' This is a flag-only exception.
                        olRule.Exceptions.HasAttachment.Enabled = True
                    End If
                ElseIf exceptionConditionNode.Name = "ExceptionImportance" Then
                    Dim conditionEnabled As String
                    Dim xmlChildNodes As XmlNodeList
                    Dim importanceString As String
                    Dim importance As Outlook.OlImportance

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.Importance.Enabled = True
                    End If

                    xmlChildNodes = exceptionConditionNode.ChildNodes
                    ' The importance is stored as text in the first child; FetchImportance turns
                    ' it into an OlImportance value.
                    importanceString = xmlChildNodes.Item(0).InnerText
                    importance = FetchImportance(olSession, importanceString)

                    olRule.Exceptions.Importance.Importance = importance
                ElseIf exceptionConditionNode.Name = "ExceptionLocalMachineOnly" Then
                    ' Only applicable to server rules which we do not canonize.
                ElseIf exceptionConditionNode.Name = "ExceptionMeetingInviteOrUpdate" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText
                    ' This single-line If behaves like the block form used in the other branches.
                    If conditionEnabled = "True" Then olRule.Exceptions.MeetingInviteOrUpdate.Enabled = True
                ElseIf exceptionConditionNode.Name = "ExceptionMessageHeader" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.MessageHeader.Enabled = True
                    End If

                    ' Each child is one header search string, decoded the same way as the body and
                    ' subject lists.
                    Expressions = exceptionConditionNode.ChildNodes

                    cExpressions = Expressions.Count
                    Dim aMessageText(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aMessageText(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    olRule.Exceptions.MessageHeader.Text = aMessageText
                ElseIf exceptionConditionNode.Name = "ExceptionNotTo" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' This is a flag-only exception.
                        olRule.Exceptions.NotTo.Enabled = True
                    End If

                ElseIf exceptionConditionNode.Name = "ExceptionOnlyToMe" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' This is a flag-only exception.
                        olRule.Exceptions.OnlyToMe.Enabled = True
                    End If

                ElseIf exceptionConditionNode.Name = "ExceptionOutOfOffice" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    ' As with the other unsupported kinds, the loop ends here and any later
                    ' siblings are skipped.
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionOtherMachine" Then
                    ' Not yet implemented.
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionProperty" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionRecipientAddress" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.RecipientAddress.Enabled = True
                    End If

                    Expressions = exceptionConditionNode.ChildNodes
                    cExpressions = Expressions.Count
                    ' Each child is one address fragment; the sizing and empty-array behaviour
                    ' match the other text lists.
                    Dim aExpressions(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aExpressions(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    olRule.Exceptions.RecipientAddress.Address = aExpressions
                ElseIf exceptionConditionNode.Name = "ExceptionSenderAddress" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.SenderAddress.Enabled = True
                    End If

                    Expressions = exceptionConditionNode.ChildNodes
                    cExpressions = Expressions.Count
                    ' Each child is one sender address string, written as a complete replacement
                    ' list.
                    Dim aExpressions(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aExpressions(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    olRule.Exceptions.SenderAddress.Address = aExpressions
                ElseIf exceptionConditionNode.Name = "ExceptionSenderInAddressBook" Then
                    Dim conditionEnabled As String
                    Dim xmlChildNodes As XmlNodeList
                    Dim addressListName As String
                    Dim AddressLists() As Outlook.AddressList
                    Dim olAddressList As Outlook.AddressList
                    Dim addressListCount As Integer
                    Dim c As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' The flag is set before the list lookups, so a failed lookup below still
                        ' leaves the exception enabled.
                        olRule.Exceptions.SenderInAddressList.Enabled = True
                    End If

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    addressListCount = xmlChildNodes.Count
                    ' There is one slot per saved address-list name.
                    ReDim AddressLists(addressListCount - 1)

                    For c = 0 To (addressListCount - 1)
                        addressListName = XMLDecode(xmlChildNodes.Item(c).InnerText)
                        ' FetchAddressList finds a session address list by its decoded name; what
                        ' it returns for an unknown name decides what lands in the array.
                        olAddressList = FetchAddressList(olSession, addressListName)
                        AddressLists(c) = olAddressList
                    Next

                    ' The rule property holds a single list, so only the first fetched list is
                    ' assigned. An element with no children leaves no index 0, and the error goes
                    ' to ErrorHandler.
                    olRule.Exceptions.SenderInAddressList.AddressList = AddressLists(0)

                ElseIf exceptionConditionNode.Name = "ExceptionSensitivity" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionSentTo" Then
                    Dim conditionEnabled As String
                    Dim olRecipients As Outlook.Recipients
                    Dim cRecipients As Integer
                    Dim xmlChildNodes As XmlNodeList
                    Dim xmlRecipientNode As XmlNode
                    Dim recipientName, recipientSmtpAddress, recipientType, recipientEntryId As String
                    Dim olRecipient As Outlook.Recipient
                    Dim resolved As Boolean
                    Dim oneOffEntryId As String
                    Dim olAddressEntry As Outlook.AddressEntry

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.SentTo.Enabled = True
                    End If

                    ' This branch follows the From branch step for step, except that recipients
                    ' are typed olTo. The existing recipients are cleared first.
                    olRecipients = olRule.Exceptions.SentTo.Recipients
                    cRecipients = olRecipients.Count

                    ' Removal runs backwards here too, so 1-based indices stay valid while items
                    ' are removed.
                    For i = cRecipients To 1 Step -1
                        olRecipients.Remove(i)
                    Next

                    xmlChildNodes = exceptionConditionNode.ChildNodes

                    For i = 1 To xmlChildNodes.Count
                        xmlRecipientNode = xmlChildNodes(i - 1)
                        recipientName = XMLDecode(xmlRecipientNode.InnerText)
                        recipientSmtpAddress = XMLDecode(xmlRecipientNode.Attributes.Item(0).InnerText)
                        recipientType = XMLDecode(xmlRecipientNode.Attributes.Item(1).InnerText)
                        recipientEntryId = ""

                        If xmlRecipientNode.Attributes.Count >= 3 Then
                            recipientEntryId = xmlRecipientNode.Attributes.Item(2).InnerText
                        End If

                        olRecipient = olRule.Exceptions.SentTo.Recipients.Add(recipientName)
                        ' The To type marks these as addressees rather than senders and is
                        ' reapplied after any entry swap below.
                        olRecipient.Type = Outlook.OlMailRecipientType.olTo
                        resolved = olRecipient.Resolve

                        If Not resolved Then
                            ' If a recipient cannot be resolved try the entry id if we have one.
                            If Not recipientEntryId = "" Then
                                ' With Exchange we don't know the Recipient.Name so lets check the alias against the 
                                ' entry ID for this recipient. It should resolve if it exists in the local address book.
                                On Error Resume Next
                                ' A failing entry-ID lookup is swallowed here as in the From
                                ' branch, leaving olAddressEntry as Nothing.
                                olAddressEntry = olSession.GetAddressEntryFromID(recipientEntryId)
                                Err.Clear()
                                On Error GoTo ErrorHandler

                                ' VB.NET (v2005) raised a page fault if I tried to assign the Recipient.AddressEntry to
                                ' a non-initialized addressEntry instance, as we expect.  This workaround solved this 
                                ' problem.
                                If Not (olAddressEntry Is Nothing) Then
                                    ' Resolve failed, but try to just assign the right AddressEntry.
                                    olRecipient.AddressEntry = olAddressEntry
                                Else
                                    ' Log that this address couldn't be resolve
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: Failed to resolve " + recipientName + " with address " + recipientSmtpAddress)
                                End If

                                If Not (olRecipient.Resolved) Then
                                    resolved = olRecipient.Resolve
                                Else
                                    resolved = True
                                End If
                                ' Release the memory taken by the AddressEntry
                                olAddressEntry = Nothing
                            End If
                        End If


                        If Not resolved Then
                            ' The one-off entry is built from the saved name, type and SMTP
                            ' address when neither the name nor the entry ID resolved.
                            oneOffEntryId = rdoSession.CreateOneOffEntryID(recipientName, recipientType, recipientSmtpAddress)
                            olAddressEntry = olSession.GetAddressEntryFromID(oneOffEntryId)
                            olRecipient.AddressEntry = olAddressEntry
                            olRecipient.Type = Outlook.OlMailRecipientType.olTo
                        End If

                        ' Verify that we have a valid / resolvable recipient before trying to add him to the rule.
                        resolved = False

                        If Not olRecipient Is Nothing Then
                            If Not (olRecipient.Resolved) Then
                                resolved = olRecipient.Resolve
                            Else
                                resolved = True
                            End If

                            If resolved = True Then
                                ' Make sure that the recipient we fetched from the rule is in fact the right
                                ' recipient and that we don't have a problem with the EmailID.
                                Dim oNameType As String = ""
                                Dim sRecpName As String = ""
                                Dim sRecipSMTP As String = ""
                                Dim sRecipientID As String = ""

                                ' The resolved address is read back so it can be checked against
                                ' the saved SMTP value.
                                GetRecipientInformation(olRecipient, sRecipSMTP, sRecpName, sRecipientID, oNameType)

                                ' A mismatch is only logged and does not remove the recipient.
                                If Not (sRecipSMTP = recipientSmtpAddress) Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" + sRecipSMTP + "' and '" + recipientSmtpAddress + "'")
                                    resolved = False
                                End If

                            End If
                        End If

                        ' The references are reset so the next recipient's suppressed lookup
                        ' starts from Nothing.
                        olAddressEntry = Nothing
                        olRecipient = Nothing

                    Next

                ElseIf exceptionConditionNode.Name = "ExceptionSizeRange" Then
                    ' not yet implemented
                    allExceptionsRestored = False
                    Exit For
                ElseIf exceptionConditionNode.Name = "ExceptionSubject" Then
                    Dim conditionEnabled As String
                    Dim Expressions As XmlNodeList
                    Dim cExpressions As Integer

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        olRule.Exceptions.Subject.Enabled = True
                    End If

                    Expressions = exceptionConditionNode.ChildNodes

                    cExpressions = Expressions.Count
                    ' Each child is one subject phrase; zero children give an empty array.
                    Dim aSubjects(cExpressions - 1) As String
                    For i = 0 To (cExpressions - 1)
                        aSubjects(i) = XMLDecode(Expressions.Item(i).InnerText)
                    Next

                    ' The decoded phrases replace the rule's subject list.
                    olRule.Exceptions.Subject.Text = aSubjects
                ElseIf exceptionConditionNode.Name = "ExceptionToMe" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' This is a flag-only exception.
                        olRule.Exceptions.ToMe.Enabled = True
                    End If

                ElseIf exceptionConditionNode.Name = "ExceptionToOrCC" Then
                    Dim conditionEnabled As String

                    conditionEnabled = exceptionConditionNode.Attributes(0).InnerText

                    If conditionEnabled = "True" Then
                        ' This is a flag-only exception.
                        olRule.Exceptions.ToOrCc.Enabled = True
                    End If

                Else
                    ' Unknown names are logged and skipped without clearing allExceptionsRestored.
                    ' This includes non-element children such as XML comments, whose Name is
                    ' "#comment".
                    GlobalShared.WriteToLog("RestoreExceptionsFromNode", "Unrecognized Exception: " & exceptionConditionNode.Name)

                End If
            Next

        End If

        ' The references are dropped before the result is returned.
        rdoSession = Nothing
        olSession = Nothing
        ' The function's result mirrors the ByRef flag on a normal exit.
        RestoreExceptionsFromNode = allExceptionsRestored
        Exit Function

ErrorHandler:
        ' The message box reports the error text under this method's path. The function result
        ' stays False because it was never assigned, while the ByRef flag keeps its last value,
        ' which may still be True.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, vbOK, "PowerRulesManager.CPowerRule.RestoreExceptionsFromNode")
        Exit Function

    End Function

End Class
