Option Compare Text

Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.XPath
Imports Outlook = Microsoft.Office.Interop.Outlook


Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule

#Region "Exception"
    ''' <summary>
    ''' Copies the child elements of exceptionNode onto olRule.Exceptions and returns whether every
    ''' one was applied; the same flag also comes back through allExceptionsRestored. A Nothing node
    ''' restores nothing and returns True. Any unhandled runtime error jumps to ErrHandler, shows a
    ''' message box and leaves the return value at its default of False.
    ''' </summary>
    Public Function RestoreExceptionsFromNode(ByVal olRule As Outlook.Rule, ByVal exceptionNode As Xml.XmlNode, ByRef allExceptionsRestored As Boolean) As Boolean
        On Error GoTo ErrHandler

        Dim objExceptionChildNode As Xml.XmlNode
        Dim objExceptionChildNodes As Xml.XmlNodeList
        Dim strValue As String
        Dim itemCount As Integer
        Dim resolved As Boolean
        Dim strCurrentItemIndex As Integer

        Dim objNameSpace As Outlook.NameSpace

        ' The namespace comes from the class field m_olRule, not from the olRule parameter. It is
        ' used for account, address entry and address list lookups throughout the method.
        objNameSpace = m_olRule.Session
        ' A Redemption RDO session is created by ProgID and attached to the same MAPI session
        ' through MAPIOBJECT. It is needed only for CreateOneOffEntryID when a recipient cannot be
        ' resolved any other way.
        Dim rdoSession2 As Redemption.RDOSession = CType(CreateObject("SSOutlook.SSRDOSession"), Redemption.RDOSession)
        rdoSession2.MAPIOBJECT = objNameSpace.MAPIOBJECT

        ' The flag starts optimistic. Only the unsupported branches clear it, and each of them
        ' also ends the loop, so exceptions already applied stay on the rule but later siblings
        ' are skipped.
        allExceptionsRestored = True

        If exceptionNode IsNot Nothing Then
            ' Child order matters: if an unsupported exception is third of five, only the first
            ' two are applied.
            itemCount = exceptionNode.ChildNodes.Count
            For strCurrentItemIndex = 0 To itemCount - 1
                objExceptionChildNode = exceptionNode.ChildNodes(strCurrentItemIndex)
                If objExceptionChildNode.Name = "ExceptionAccount" Then
                    'restore account
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    ' Attribute 0 of every exception element holds the enabled flag. Only "True"
                    ' changes the rule; any other value leaves Enabled as it already was rather
                    ' than clearing it.
                    If strValue = "True" Then
                        olRule.Exceptions.Account.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes

                    ' The first child element holds the saved account name, XML-decoded before
                    ' lookup.
                    Dim strAccountName As String = XMLDecode(objExceptionChildNodes.Item(0).InnerText)

                    Dim objOlAccount As Outlook.Account = FetchAccount(objNameSpace, strAccountName)
                    If objOlAccount IsNot Nothing Then
                        olRule.Exceptions.Account.Account = objOlAccount
                    Else
                        ' If no account with the saved name exists in this profile, the first
                        ' account is used instead. Outlook's Accounts collection is 1-based, so
                        ' index 1 is the first entry.
                        objOlAccount = objNameSpace.Accounts(1)
                        olRule.Exceptions.Account.Account = objOlAccount
                    End If
                    objOlAccount = Nothing
                ElseIf objExceptionChildNode.Name = "ExceptionAnyCategory" Then
                    'restore AnyCategory
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.AnyCategory.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionBodyContains" Then
                    'restore BodyContains
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.Body.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    ' The array is sized to the child count, so three keywords give indices 0 to
                    ' 2. With no children the upper bound is -1, which gives an empty array and
                    ' clears the text list.
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentStopWordItemIndex As Integer
                    For currentStopWordItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentStopWordItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentStopWordItemIndex).InnerText)
                    Next
                    ' The whole array replaces the condition's text list in one assignment rather
                    ' than appending to it.
                    olRule.Exceptions.Body.Text = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionBodyOrSubjectContains" Then
                    'restore BodyOrSubjectContains
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.BodyOrSubject.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentStopWordItemIndex As Integer
                    For currentStopWordItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentStopWordItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentStopWordItemIndex).InnerText)
                    Next
                    olRule.Exceptions.BodyOrSubject.Text = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionCategories" Then
                    'restore Categories
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.Category.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentCategoryItemIndex As Integer
                    For currentCategoryItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentCategoryItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentCategoryItemIndex).InnerText)
                    Next
                    ' Category names are restored exactly as stored after decoding; nothing checks
                    ' them against the categories defined in this profile.
                    olRule.Exceptions.Category.Categories = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionCC" Then
                    'restore CC
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.CC.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionDateRange" Then
                    'restore DateRange
                    'not sure sasl minimum required for this
                    allExceptionsRestored = False
                    Exit For

                ElseIf objExceptionChildNode.Name = "ExceptionFlaggedForAction" Then
                    'not sure sasl minimum required for this
                    allExceptionsRestored = False
                    Exit For

                ElseIf objExceptionChildNode.Name = "ExceptionFormName" Then
                    'restore form name
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.FormName.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentItemIndex As Integer
                    For currentItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentItemIndex).InnerText)
                    Next
                    ' Form names are restored as a string array in the same way as the text lists
                    ' above.
                    olRule.Exceptions.FormName.FormName = astrNodeValue

                ElseIf objExceptionChildNode.Name = "ExceptionFrom" Then
                    'restore from
                    strValue = objExceptionChildNode.Attributes(0).InnerText

                    If strValue = "True" Then
                        olRule.Exceptions.From.Enabled = True
                    End If

                    ' Any recipients already on the From exception are cleared first, so the
                    ' restore replaces the list instead of merging into it.
                    Dim objRecipients As Outlook.Recipients = olRule.Exceptions.From.Recipients
                    Dim nRecipCount As Integer = objRecipients.Count
                    Dim nIndex As Integer

                    ' Removal runs from the last index down to 1 because each Remove shifts later
                    ' items left. With three recipients the code removes 3, then 2, then 1;
                    ' removing 1 first would skip items and finally run past the end.
                    For nIndex = nRecipCount To 1 Step -1
                        objRecipients.Remove(nIndex)
                    Next

                    Dim recipientNodes As Xml.XmlNodeList = objExceptionChildNode.ChildNodes
                    Dim nodeCount As Integer = recipientNodes.Count
                    Dim x As Integer
                    Dim objRecipientNode As Xml.XmlNode
                    Dim strName As String
                    Dim strAddress As String
                    Dim strType As String
                    Dim strEntryID As String
                    Dim objOutlookRecipient As Outlook.Recipient
                    Dim objOutlookAddressEntry As Outlook.AddressEntry
                    Dim strOneOffEntryID As String

                    ' Each child element is one sender. Its inner text is the display name,
                    ' attribute 0 is the address, attribute 1 is the address type, and an optional
                    ' attribute 2 is an entry ID that is not XML-decoded.
                    For x = 1 To nodeCount
                        objRecipientNode = recipientNodes(x - 1)

                        strName = XMLDecode(objRecipientNode.InnerText)
                        strAddress = XMLDecode(objRecipientNode.Attributes.Item(0).InnerText)
                        strType = XMLDecode(objRecipientNode.Attributes.Item(1).InnerText)
                        strEntryID = ""
                        If objRecipientNode.Attributes.Count >= 3 Then
                            strEntryID = objRecipientNode.Attributes.Item(2).InnerText
                        End If

                        ' The recipient is added by display name first; the fallbacks below only
                        ' run when name resolution fails.
                        objOutlookRecipient = olRule.Exceptions.From.Recipients.Add(strName)
                        objOutlookRecipient.Type = Outlook.OlMailRecipientType.olOriginator
                        ' Step one of the resolution chain is a plain name lookup against the
                        ' address books.
                        resolved = objOutlookRecipient.Resolve

                        If Not resolved Then
                            If strEntryID <> "" Then
                                ' A stale or foreign entry ID makes GetAddressEntryFromID raise an
                                ' error instead of returning Nothing. Errors are therefore
                                ' suppressed just for this call, cleared, and the normal handler
                                ' is restored. On failure the variable keeps its earlier value,
                                ' which is Nothing because of the reset at the end of each pass.
                                On Error Resume Next
                                objOutlookAddressEntry = objNameSpace.GetAddressEntryFromID(strEntryID)
                                Err.Clear()
                                On Error GoTo ErrHandler
                                If objOutlookAddressEntry IsNot Nothing Then
                                    objOutlookRecipient.AddressEntry = objOutlookAddressEntry
                                Else
                                    WriteToLog("RestoreExceptionsFromNode", "Warning: Failed to resolve " & strName & " with address " & strAddress)
                                End If
                                ' Assigning an AddressEntry may already mark the recipient as
                                ' resolved. Resolve is only called again when it did not.
                                If Not objOutlookRecipient.Resolved Then
                                    resolved = objOutlookRecipient.Resolve()
                                Else
                                    resolved = True
                                End If
                                objOutlookAddressEntry = Nothing
                            End If
                        End If

                        If Not resolved Then
                            ' Last resort: a one-off entry ID is built from the stored name, type
                            ' and address. This lets the sender be matched even when no address
                            ' book holds it.
                            strOneOffEntryID = rdoSession2.CreateOneOffEntryID(strName, strType, strAddress)
                            objOutlookAddressEntry = objNameSpace.GetAddressEntryFromID(strOneOffEntryID)
                            objOutlookRecipient.AddressEntry = objOutlookAddressEntry
                            ' The type is set again after the AddressEntry is replaced, so the
                            ' recipient stays an originator.
                            objOutlookRecipient.Type = Outlook.OlMailRecipientType.olOriginator
                        End If


                        ' Resolution is checked again from scratch on whichever recipient the
                        ' earlier steps produced.
                        resolved = False
                        If Not objOutlookRecipient Is Nothing Then
                            If Not objOutlookRecipient.Resolved Then
                                resolved = objOutlookRecipient.Resolve()
                            Else
                                resolved = True
                            End If
                            If resolved Then
                                Dim tempName As String = ""
                                Dim tempSMTPAddress As String = ""
                                Dim tempEntryID As String = ""
                                Dim tempAddressType As String = ""
                                GetRecipientInformation(objOutlookRecipient, tempSMTPAddress, tempName, tempEntryID, tempAddressType)
                                ' The SMTP address reported for the resolved recipient is compared
                                ' with the saved address, case-insensitively under Option Compare
                                ' Text. A mismatch is only logged: the recipient stays on the rule
                                ' and the method's return value is unaffected.
                                If tempSMTPAddress <> strAddress Then
                                    WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & tempSMTPAddress & "' and '" & strAddress & "'")
                                    resolved = False
                                End If
                            End If
                        End If
                        ' Both references are reset at the end of each pass. This keeps the
                        ' Nothing check on the entry-ID path from seeing a previous sender's
                        ' address entry.
                        objOutlookAddressEntry = Nothing
                        objOutlookRecipient = Nothing
                    Next x
                ElseIf objExceptionChildNode.Name = "ExceptionFromAnyRSSFeed" Then
                    'restore from RSS feed
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.FromAnyRSSFeed.Enabled = True
                    End If

                ElseIf objExceptionChildNode.Name = "ExceptionFromRSSFeed" Then
                    'restore from RSS feed
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.FromRssFeed.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentItemIndex As Integer
                    For currentItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentItemIndex).InnerText)
                    Next
                    ' Feed names are restored as a decoded string array, like the text lists.
                    olRule.Exceptions.FromRssFeed.FromRssFeed = astrNodeValue

                ElseIf objExceptionChildNode.Name = "ExceptionHasAttachment" Then
                    'restore has attachment
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.HasAttachment.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionImportance" Then
                    'restore importance
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.Importance.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    ' The importance child is read without XML decoding and converted by
                    ' FetchImportance into an OlImportance value.
                    Dim strNodeValue As String = objExceptionChildNodes.Item(0).InnerText

                    Dim objOlImportance As Outlook.OlImportance = FetchImportance(objNameSpace, strNodeValue)
                    olRule.Exceptions.Importance.Importance = objOlImportance
                ElseIf objExceptionChildNode.Name = "ExceptionLocalMachineOnly" Then
                    'restore OnLocalMachine
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.OnLocalMachine.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionMeetingInviteOrUpdate" Then
                    'restore MeetingInviteOrUpdate
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.MeetingInviteOrUpdate.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionMessageHeader" Then
                    'restore MessageHeader
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.MessageHeader.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentStopWordItemIndex As Integer
                    For currentStopWordItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentStopWordItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentStopWordItemIndex).InnerText)
                    Next
                    olRule.Exceptions.MessageHeader.Text = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionNotTo" Then
                    'restore Not To Me
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.NotTo.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionOnlyToMe" Then
                    'restore OnlyToMe
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.OnlyToMe.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionOutOfOffice" Then
                    'restore OOO
                    'not sure sasl minimum required for this
                    allExceptionsRestored = False
                    Exit For

                ElseIf objExceptionChildNode.Name = "ExceptionOtherMachine" Then
                    'restore OtherMachineOnly
                    'not sure sasl minimum required for this
                    allExceptionsRestored = False
                    Exit For

                ElseIf objExceptionChildNode.Name = "ExceptionProperty" Then
                    'restore Property
                    allExceptionsRestored = False
                    Exit For


                ElseIf objExceptionChildNode.Name = "ExceptionRecipientAddress" Then
                    'restore RecipientAddress
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.RecipientAddress.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentItemIndex As Integer
                    For currentItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentItemIndex).InnerText)
                    Next
                    ' Recipient address strings are restored as plain text, with no address book
                    ' resolution, unlike the From and SentTo recipient lists.
                    olRule.Exceptions.RecipientAddress.Address = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionSenderAddress" Then
                    'restore SenderAddress
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.SenderAddress.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentItemIndex As Integer
                    For currentItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentItemIndex).InnerText)
                    Next
                    ' Sender address strings are restored as a decoded text array, like recipient
                    ' addresses.
                    olRule.Exceptions.SenderAddress.Address = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionSenderInAddressBook" Then
                    'restore SenderInAddressList
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.SenderInAddressList.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim strNodeValue As String
                    Dim objOlAddressList As Outlook.AddressList

                    ' Every saved list name is looked up through FetchAddressList and collected.
                    ' The rule condition takes a single AddressList, however, so only element 0 is
                    ' assigned below.
                    Dim objOlAddressLists(objExceptionChildNodes.Count - 1) As Outlook.AddressList
                    Dim currentItemIndex As Integer
                    For currentItemIndex = 0 To objExceptionChildNodes.Count - 1
                        strNodeValue = XMLDecode(objExceptionChildNodes.Item(currentItemIndex).InnerText)
                        objOlAddressList = FetchAddressList(objNameSpace, strNodeValue)
                        objOlAddressLists(currentItemIndex) = objOlAddressList
                    Next

                    olRule.Exceptions.SenderInAddressList.AddressList = objOlAddressLists(0)
                ElseIf objExceptionChildNode.Name = "ExceptionSensitivity" Then
                    'resote sensitivity
                    allExceptionsRestored = False
                    Exit For
                ElseIf objExceptionChildNode.Name = "ExceptionSentTo" Then
                    'restore ExceptionSentTo
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.SentTo.Enabled = True
                    End If
                    ' This mirrors the From branch, but the recipients are added as To recipients.
                    ' The existing list is again cleared from the highest index down.
                    Dim objRecipients As Outlook.Recipients = olRule.Exceptions.SentTo.Recipients
                    Dim nRecipCount As Integer = objRecipients.Count
                    Dim nIndex As Integer
                    For nIndex = nRecipCount To 1 Step -1
                        objRecipients.Remove(nIndex)
                    Next
                    Dim recipientNodes As Xml.XmlNodeList = objExceptionChildNode.ChildNodes
                    Dim nodeCount As Integer = recipientNodes.Count
                    Dim x As Integer
                    Dim objRecipientNode As Xml.XmlNode
                    Dim strName As String
                    Dim strAddress As String
                    Dim strType As String
                    Dim strEntryID As String
                    Dim objOutlookRecipient As Outlook.Recipient
                    Dim objOutlookAddressEntry As Outlook.AddressEntry
                    Dim strOneOffEntryID As String
                    ' Each child element is one recipient, in the same name, address, type and
                    ' optional entry-ID layout as the From senders.
                    For x = 1 To nodeCount
                        objRecipientNode = recipientNodes(x - 1)
                        strName = XMLDecode(objRecipientNode.InnerText)
                        strAddress = XMLDecode(objRecipientNode.Attributes.Item(0).InnerText)
                        strType = XMLDecode(objRecipientNode.Attributes.Item(1).InnerText)
                        strEntryID = ""
                        If objRecipientNode.Attributes.Count >= 3 Then
                            strEntryID = objRecipientNode.Attributes.Item(2).InnerText
                        End If
                        objOutlookRecipient = olRule.Exceptions.SentTo.Recipients.Add(strName)
                        objOutlookRecipient.Type = Outlook.OlMailRecipientType.olTo
                        ' The resolution chain is the same as for From: name first, then the saved
                        ' entry ID, then a Redemption one-off entry.
                        resolved = objOutlookRecipient.Resolve
                        If Not resolved Then
                            If strEntryID <> "" Then
                                ' Errors are suppressed only around the entry ID lookup, because
                                ' an unusable ID raises rather than returning Nothing.
                                On Error Resume Next
                                objOutlookAddressEntry = objNameSpace.GetAddressEntryFromID(strEntryID)
                                Err.Clear()
                                On Error GoTo ErrHandler
                                If objOutlookAddressEntry IsNot Nothing Then
                                    objOutlookRecipient.AddressEntry = objOutlookAddressEntry
                                Else
                                    WriteToLog("RestoreConditionsFromNode", "Warning: Failed to resolve " & strName & " with address " & strAddress)
                                End If
                                If Not objOutlookRecipient.Resolved Then
                                    resolved = objOutlookRecipient.Resolve()
                                Else
                                    resolved = True
                                End If
                                objOutlookAddressEntry = Nothing
                            End If
                        End If
                        If Not resolved Then
                            ' The one-off entry ID is built from the stored name, type and
                            ' address, and the type is set back to To after the entry is assigned.
                            strOneOffEntryID = rdoSession2.CreateOneOffEntryID(strName, strType, strAddress)
                            objOutlookAddressEntry = objNameSpace.GetAddressEntryFromID(strOneOffEntryID)
                            objOutlookRecipient.AddressEntry = objOutlookAddressEntry
                            objOutlookRecipient.Type = Outlook.OlMailRecipientType.olTo
                        End If
                        resolved = False
                        If Not objOutlookRecipient Is Nothing Then
                            If Not objOutlookRecipient.Resolved Then
                                resolved = objOutlookRecipient.Resolve()
                            Else
                                resolved = True
                            End If
                            If resolved Then
                                Dim tempName As String = ""
                                Dim tempSMTPAddress As String = ""
                                Dim tempEntryID As String = ""
                                Dim tempAddressType As String = ""
                                GetRecipientInformation(objOutlookRecipient, tempSMTPAddress, tempName, tempEntryID, tempAddressType)
                                ' A mismatch between the resolved SMTP address and the saved one
                                ' is logged but does not remove the recipient.
                                If tempSMTPAddress <> strAddress Then
                                    WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & tempSMTPAddress & "' and '" & strAddress & "'")
                                    resolved = False
                                End If
                            End If
                        End If
                        objOutlookAddressEntry = Nothing
                        objOutlookRecipient = Nothing
                    Next x
                ElseIf objExceptionChildNode.Name = "ExceptionSizeRange" Then
                    ' Size range exceptions are not rebuilt; the restore is flagged as partial and
                    ' the walk ends.
                    allExceptionsRestored = False
                    Exit For
                ElseIf objExceptionChildNode.Name = "ExceptionSubject" Then
                    'restore SubjectContains
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.Subject.Enabled = True
                    End If

                    objExceptionChildNodes = objExceptionChildNode.ChildNodes
                    Dim astrNodeValue(objExceptionChildNodes.Count - 1) As String
                    Dim currentStopWordItemIndex As Integer
                    For currentStopWordItemIndex = 0 To objExceptionChildNodes.Count - 1
                        astrNodeValue(currentStopWordItemIndex) = XMLDecode(objExceptionChildNodes.Item(currentStopWordItemIndex).InnerText)
                    Next
                    ' Subject keywords replace the condition's whole text list, as in the other
                    ' text branches.
                    olRule.Exceptions.Subject.Text = astrNodeValue
                ElseIf objExceptionChildNode.Name = "ExceptionToMe" Then
                    'restore ToMe
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.ToMe.Enabled = True
                    End If
                ElseIf objExceptionChildNode.Name = "ExceptionToOrCC" Then
                    'restore ToOrCC
                    strValue = objExceptionChildNode.Attributes(0).InnerText
                    If strValue = "True" Then
                        olRule.Exceptions.ToOrCc.Enabled = True
                    End If
                Else
                    ' Unknown element names are only logged. Unlike the unsupported kinds, they do
                    ' not clear the flag, and the loop goes on to the next sibling.
                    WriteToLog("RestoreExceptionsFromNode", "Unrecognized Exception: " & objExceptionChildNode.Name)
                End If
            Next
        End If

        ' The COM references to the Redemption session and the namespace are released before
        ' returning.
        rdoSession2 = Nothing
        objNameSpace = Nothing
        ' The return value mirrors the ByRef flag on the normal path.
        RestoreExceptionsFromNode = allExceptionsRestored

        Exit Function
ErrHandler:
        ' After the message box, the function ends without assigning its return value, so the
        ' caller gets False. The ByRef flag may still read True if the error came from a supported
        ' branch.
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreExceptionsFromNode")

    End Function

#End Region 'Rule Set Exceptions

End Class
End Namespace
