' Rebuilds the conditions of an Outlook rule from a saved XML element, where each child element
' describes one condition, and sets the matching property on the rule's Conditions object.
' Text-list conditions are decoded with XMLDecode into string arrays. The From and SentTo
' conditions rebuild their recipient lists through a chain of resolution attempts, the last of
' which is a one-off entry ID built by a Redemption session that shares the Outlook MAPI session.
' Conditions the code does not rebuild, and unknown element names, stop the walk and make the
' result False. Option Compare Text makes every string comparison here ignore case, including
' element names, the "True" flag and the SMTP address check.
Option Compare Text

Imports System.Xml.XPath
Imports Exception = System.Exception
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports HookLibrary
Imports System.Data.Common
Imports ElnetoShared
Imports PowerRulesManager.PowerRulesManagerShared
Imports System.Text.RegularExpressions
Imports RulesManagerDb

Namespace PowerRulesManagerShared

    Partial Public Class CPowerRule
        Implements Outlook.Rule

        ''' <summary>
        ''' Returns the same value it leaves in allConditionsRestored, which is True only if every
        ''' child element was handled. Conditions are written to olRule, but the session used for
        ''' accounts, address lists and entry lookups comes from this object's m_olRule. If an error
        ''' is raised, the function returns False because its return value is only assigned after
        ''' the loop, while allConditionsRestored may still read True.
        ''' </summary>
        Public Function RestoreConditionsFromNode(ByVal olRule As Outlook.Rule, _
          ByVal conditionNode As Xml.XmlNode, ByRef allConditionsRestored As Boolean) As Boolean
            ' Any error raised here jumps to ErrHandler, which abandons the remaining conditions.
            ' Only the GAL entry lookups switch to Resume Next, and only briefly.
            On Error GoTo ErrHandler
            Dim conditionCount As Integer
            Dim condIndex As Integer
            Dim childNode As Xml.XmlNode
            Dim conditionValue As String
            Dim rootNodeList As Xml.XmlNodeList

            Dim accountName As String
            Dim acct As Outlook.Account
            Dim outlookNamespace As Outlook.NameSpace = Me.m_olRule.Session
            Dim listIndex As Integer
            Dim importanceName As String
            Dim importance As Outlook.OlImportance
            Dim itemIndex As Integer
            Dim addressList As Outlook.AddressList
            Dim addressListName As String
            Dim exchUserGAL As String
            Dim createdEntryID As String
            Dim addressEntry As Outlook.AddressEntry
            Dim recipient As Outlook.Recipient
            Dim rrNodeIndex As Integer
            Dim rrNode As Xml.XmlNode
            Dim rrNodeList As Xml.XmlNodeList
            Dim rrDisplayName As String
            Dim rrSMTPAddress As String
            Dim rrEntryType As String
            Dim mbrRecipientList As Outlook.Recipients
            Dim existingRecipientCount As Integer
            ' lineNumber is a progress marker shown in the error message. Only the From branch
            ' updates it, so an error in another branch reports 0 or the last From marker reached.
            Dim lineNumber As Integer
            Dim bFoundAddress As Boolean
            Dim RDO_MAPI_User As String
            Dim RDO_MAPI_Addr As String
            Dim RDO_MAPI_SearchKey As String
            Dim RDO_MAPI_User_LDAP_DN As String
            ' The Redemption session is created by ProgID and is used only to build one-off entry
            ' IDs for recipients that cannot be resolved any other way.
            Dim RDOSession As Redemption.RDOSession = CreateObject("SSOutlook.SSRDOSession")


            ' Handing over the namespace's MAPIOBJECT makes the Redemption session work on the
            ' same logged-on MAPI session, so the entry IDs it creates can be opened with
            ' outlookNamespace.GetAddressEntryFromID.
            RDOSession.MAPIOBJECT = outlookNamespace.MAPIOBJECT

            conditionCount = conditionNode.ChildNodes.Count
            ' Starts as True and is cleared by any unsupported or unknown element. Each such case
            ' also leaves the loop, so the elements after it are not restored.
            allConditionsRestored = True

            ' Children are read by position. In each child, the first attribute is the enabled
            ' flag and the child nodes, where the condition has any, hold its values.
            For condIndex = 0 To conditionCount - 1
                childNode = conditionNode.ChildNodes(condIndex)

                If childNode.Name = "ConditionAccount" Then
                    ' Only a value equal to "True", in any case under Option Compare Text, enables
                    ' the condition. Any other value leaves Enabled as it already was, because
                    ' nothing here sets it to False.
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.Account.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    ' The first child holds the saved account name. If that child is missing,
                    ' Item(0) returns Nothing, and reading its InnerText raises an error that goes
                    ' to ErrHandler.
                    accountName = XMLDecode(rootNodeList.Item(0).InnerText)
                    acct = FetchAccount(outlookNamespace, accountName)
                    If Not acct Is Nothing Then
                        olRule.Conditions.Account.Account = acct
                    Else
                        ' When the saved account is not found in this session, the session's first
                        ' account is used instead, since Outlook collections start at 1.
                        acct = outlookNamespace.Accounts(1)
                        olRule.Conditions.Account.Account = acct
                    End If
                    acct = Nothing

                ElseIf childNode.Name = "ConditionAnyCategory" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.AnyCategory.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionBodyContains" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.Body.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    ' With zero child nodes this declares textList(-1), which is an empty array,
                    ' so the condition receives an empty text list instead of failing. The other
                    ' text-list conditions below follow the same pattern.
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    ' The whole decoded array is assigned in one step, in the same order as the
                    ' child nodes.
                    olRule.Conditions.Body.Text = textList

                ElseIf childNode.Name = "ConditionBodyOrSubjectContains" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.BodyOrSubject.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.BodyOrSubject.Text = textList

                ElseIf childNode.Name = "ConditionCategories" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.Category.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.Category.Categories = textList

                ElseIf childNode.Name = "ConditionCC" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.CC.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionDateRange" Then
                    ' Date ranges are not rebuilt here. The flag goes False and the loop ends, so
                    ' any condition elements after this one are skipped as well.
                    allConditionsRestored = False
                    Exit For

                ElseIf childNode.Name = "ConditionFlaggedForAction" Then
                    allConditionsRestored = False
                    Exit For

                ElseIf childNode.Name = "ConditionFormName" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.FormName.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.FormName.FormName = textList

                ElseIf childNode.Name = "ConditionFrom" Then
                    lineNumber = 50
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.From.Enabled = True
                    End If

                    lineNumber = 52
                    ' Existing recipients are removed from the highest index down to 1. Removing
                    ' an item shifts the later ones down, so with 3 recipients the order 3, 2, 1
                    ' keeps every index valid, while counting upward would skip items or run past
                    ' Count.
                    mbrRecipientList = olRule.Conditions.From.Recipients
                    existingRecipientCount = mbrRecipientList.Count
                    For listIndex = existingRecipientCount To 1 Step -1
                        mbrRecipientList.Remove(listIndex)
                    Next

                    lineNumber = 54

                    rrNodeList = childNode.ChildNodes
                    ' Each child is one saved recipient: InnerText is the display name, attribute
                    ' 0 the SMTP address, attribute 1 the address type, and an optional attribute
                    ' 2 an address book entry ID. Attributes are read by position, so their order
                    ' in the XML matters.
                    For rrNodeIndex = 1 To rrNodeList.Count
                        rrNode = rrNodeList.Item(rrNodeIndex - 1)
                        rrDisplayName = XMLDecode(rrNode.InnerText)
                        rrSMTPAddress = XMLDecode(rrNode.Attributes.Item(0).InnerText)
                        rrEntryType = XMLDecode(rrNode.Attributes.Item(1).InnerText)
                        ' Cleared for each recipient so that an entry ID from the previous node is
                        ' not reused when this node has only two attributes. The entry ID is taken
                        ' as is, without XMLDecode.
                        exchUserGAL = ""
                        If rrNode.Attributes.Count >= 3 Then
                            exchUserGAL = rrNode.Attributes.Item(2).InnerText
                        End If

                        lineNumber = 56
                        ' First attempt: the recipient is added by display name and Outlook
                        ' resolves it against the session's address books.
                        recipient = olRule.Conditions.From.Recipients.Add(rrDisplayName)
                        recipient.Type = Outlook.OlMailRecipientType.olTo
                        lineNumber = 58
                        bFoundAddress = recipient.Resolve()

                        If bFoundAddress = False Then
                            'this account couldn't resolve the address. There could be a bogus LegacyExchangeDN saved, or it
                            'could be that the email was hidden. Check for existence of gal ID. If it was there, this user was hidden.
                            If exchUserGAL <> "" Then
                                lineNumber = 60
                                ' A failing GetAddressEntryFromID would otherwise jump to
                                ' ErrHandler. Under Resume Next the assignment is skipped and
                                ' addressEntry keeps its previous value, which is Nothing because
                                ' it is reset after each use.
                                On Error Resume Next
                                addressEntry = outlookNamespace.GetAddressEntryFromID(exchUserGAL)
                                Err.Clear()
                                On Error GoTo ErrHandler
                                If Not addressEntry Is Nothing Then
                                    recipient.AddressEntry = addressEntry
                                Else
                                    'do nothing -- second chance to resolve will fail.
                                End If
                                lineNumber = 62
                                ' Attaching the AddressEntry may already mark the recipient as
                                ' resolved. If it does not, a second Resolve is tried.
                                If recipient.Resolved = False Then
                                    bFoundAddress = recipient.Resolve()
                                Else
                                    bFoundAddress = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If
                        lineNumber = 64
                        If bFoundAddress = False Then
                            ' Last resort: a one-off entry ID is built from the saved display
                            ' name, address type and SMTP address, then opened as an AddressEntry
                            ' and attached. The recipient then carries the saved address even when
                            ' no address book knows it.
                            createdEntryID = RDOSession.CreateOneOffEntryID(rrDisplayName, rrEntryType, rrSMTPAddress)

                            lineNumber = 66
                            addressEntry = outlookNamespace.GetAddressEntryFromID(createdEntryID)
                            recipient.AddressEntry = addressEntry
                            recipient.Type = Outlook.OlMailRecipientType.olTo

                        End If

                        lineNumber = 68

                        'check to see if the addressbook agrees
                        bFoundAddress = False
                        ' The final check recomputes bFoundAddress from scratch, whichever of the
                        ' paths above was taken.
                        If Not recipient Is Nothing Then
                            lineNumber = 680
                            If recipient.Resolved = False Then
                                lineNumber = 682
                                bFoundAddress = recipient.Resolve()
                            Else
                                bFoundAddress = True
                            End If
                            'Ensure the email is associated with this user.
                            If bFoundAddress Then
                                lineNumber = 684
                                RDO_MAPI_User = ""
                                RDO_MAPI_Addr = ""
                                RDO_MAPI_SearchKey = ""
                                RDO_MAPI_User_LDAP_DN = ""
                                ' GetRecipientInformation fills its ByRef arguments. All four are
                                ' cleared first so that values from the previous recipient cannot
                                ' carry over into this comparison.
                                GetRecipientInformation(recipient, RDO_MAPI_Addr, RDO_MAPI_User, RDO_MAPI_SearchKey, RDO_MAPI_User_LDAP_DN)
                                lineNumber = 686
                                If RDO_MAPI_Addr <> rrSMTPAddress Then
                                    'the entryids match, but the address does not match what we previously had delivery on.
                                    'trigger "didn't resolve"
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" + RDO_MAPI_Addr + "' and '" + rrSMTPAddress + "'")
                                    bFoundAddress = False
                                End If
                            End If
                        End If

                        ' Clearing both references releases this recipient's COM objects. It also
                        ' ensures addressEntry is Nothing when the next recipient's GAL lookup
                        ' runs under Resume Next.
                        addressEntry = Nothing
                        recipient = Nothing
                    Next

                ElseIf childNode.Name = "ConditionFromAnyRSSFeed" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.FromAnyRSSFeed.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionFromRSSFeed" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.FromRssFeed.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    ' The decoded feed names are assigned as one array, and an empty array results
                    ' when there are no child nodes.
                    olRule.Conditions.FromRssFeed.FromRssFeed = textList

                ElseIf childNode.Name = "ConditionHasAttachment" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.HasAttachment.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionImportance" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.Importance.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    'convert the first translated value
                    importanceName = rootNodeList.Item(0).InnerText
                    importance = FetchImportance(outlookNamespace, importanceName)
                    olRule.Conditions.Importance.Importance = importance

                ElseIf childNode.Name = "ConditionLocalMachineOnly" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.OnLocalMachine.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionMeetingInviteOrUpdate" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.MeetingInviteOrUpdate.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionMessageHeader" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.MessageHeader.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.MessageHeader.Text = textList

                ElseIf childNode.Name = "ConditionNotTo" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.NotTo.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionOnlyToMe" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.OnlyToMe.Enabled = True
                    End If

                ElseIf childNode.Name = "ConditionOutOfOffice" Then
                    allConditionsRestored = False
                    Exit For
                ElseIf childNode.Name = "ConditionOtherMachine" Then
                    allConditionsRestored = False
                    Exit For
                ElseIf childNode.Name = "ConditionProperty" Then

                    allConditionsRestored = False
                    Exit For

                ElseIf childNode.Name = "ConditionRecipientAddress" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.RecipientAddress.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.RecipientAddress.Address = textList

                ElseIf childNode.Name = "ConditionSenderAddress" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.SenderAddress.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    olRule.Conditions.SenderAddress.Address = textList

                ElseIf childNode.Name = "ConditionSenderInAddressBook" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.SenderInAddressList.Enabled = True
                    End If
                    'In Outlook 2000, only one list is allowed. The control box has an array
                    'for this list
                    rootNodeList = childNode.ChildNodes
                    ' Every listed address list is looked up by name, but only the first one is
                    ' assigned to the condition. With no child nodes the array is empty, and
                    ' reading AddressListArray(0) raises an error that goes to ErrHandler.
                    Dim AddressListArray(rootNodeList.Count - 1) As Outlook.AddressList
                    For itemIndex = 0 To rootNodeList.Count - 1
                        addressListName = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                        addressList = FetchAddressList(outlookNamespace, addressListName)
                        AddressListArray(itemIndex) = addressList
                    Next
                    olRule.Conditions.SenderInAddressList.AddressList = AddressListArray(0)
                ElseIf childNode.Name = "ConditionSensitivity" Then
                    allConditionsRestored = False
                    Exit For
                ElseIf childNode.Name = "ConditionSentTo" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.SentTo.Enabled = True
                    End If

                    ' SentTo recipients are rebuilt with the same steps as From: clear the list in
                    ' reverse, resolve by name, fall back to the GAL entry ID, then to a one-off
                    ' entry ID, and finally compare SMTP addresses.
                    mbrRecipientList = olRule.Conditions.SentTo.Recipients
                    existingRecipientCount = mbrRecipientList.Count
                    For listIndex = existingRecipientCount To 1 Step -1
                        mbrRecipientList.Remove(listIndex)
                    Next
                    rrNodeList = childNode.ChildNodes
                    For rrNodeIndex = 1 To rrNodeList.Count
                        rrNode = rrNodeList.Item(rrNodeIndex - 1)
                        rrDisplayName = XMLDecode(rrNode.InnerText)
                        rrSMTPAddress = XMLDecode(rrNode.Attributes.Item(0).InnerText)
                        rrEntryType = XMLDecode(rrNode.Attributes.Item(1).InnerText)
                        exchUserGAL = ""
                        If rrNode.Attributes.Count >= 3 Then
                            exchUserGAL = rrNode.Attributes.Item(2).InnerText
                        End If
                        recipient = olRule.Conditions.SentTo.Recipients.Add(rrDisplayName)
                        recipient.Type = Outlook.OlMailRecipientType.olTo
                        bFoundAddress = recipient.Resolve()

                        If bFoundAddress = False Then
                            'this account couldn't resolve the address. There could be a bogus LegacyExchangeDN saved, or it
                            'could be that the email was hidden. Check for existence of gal ID. If it was there, this user was hidden.
                            If exchUserGAL <> "" Then
                                On Error Resume Next
                                addressEntry = outlookNamespace.GetAddressEntryFromID(exchUserGAL)
                                Err.Clear()
                                On Error GoTo ErrHandler
                                If Not addressEntry Is Nothing Then
                                    recipient.AddressEntry = addressEntry
                                Else
                                    ' Unlike the From branch, this branch logs when the GAL entry
                                    ' ID cannot be opened, before the second Resolve attempt.
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: Failed to resolve " & rrDisplayName & " with address " & rrSMTPAddress)
                                End If
                                If recipient.Resolved = False Then
                                    bFoundAddress = recipient.Resolve()
                                Else
                                    bFoundAddress = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If

                        If bFoundAddress = False Then
                            ' Same one-off entry fallback as in From, which uses the saved display
                            ' name, address type and SMTP address.
                            createdEntryID = RDOSession.CreateOneOffEntryID(rrDisplayName, rrEntryType, rrSMTPAddress)

                            addressEntry = outlookNamespace.GetAddressEntryFromID(createdEntryID)
                            recipient.AddressEntry = addressEntry
                            recipient.Type = Outlook.OlMailRecipientType.olTo

                        End If

                        bFoundAddress = False
                        If Not recipient Is Nothing Then
                            If recipient.Resolved = False Then
                                bFoundAddress = recipient.Resolve()
                            Else
                                bFoundAddress = True
                            End If
                            'Ensure the email is associated with this user.
                            If bFoundAddress Then
                                RDO_MAPI_User = ""
                                RDO_MAPI_Addr = ""
                                RDO_MAPI_SearchKey = ""
                                RDO_MAPI_User_LDAP_DN = ""
                                GetRecipientInformation(recipient, RDO_MAPI_Addr, RDO_MAPI_User, RDO_MAPI_SearchKey, RDO_MAPI_User_LDAP_DN)
                                ' The comparison ignores case under Option Compare Text. A
                                ' mismatch is logged, and the recipient remains on the SentTo
                                ' list.
                                If RDO_MAPI_Addr <> rrSMTPAddress Then
                                    'the entryids match, but the address does not match what we previously had delivery on.
                                    'trigger "didn't resolve"
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" + RDO_MAPI_Addr + "' and '" + rrSMTPAddress + "'")
                                    bFoundAddress = False
                                End If
                            End If
                        End If

                        addressEntry = Nothing
                        recipient = Nothing
                    Next

                ElseIf childNode.Name = "ConditionSizeRange" Then
                    allConditionsRestored = False
                    Exit For
                ElseIf childNode.Name = "ConditionSubject" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.Subject.Enabled = True
                    End If
                    rootNodeList = childNode.ChildNodes
                    Dim textList(rootNodeList.Count - 1) As String
                    For itemIndex = 0 To rootNodeList.Count - 1
                        textList(itemIndex) = XMLDecode(rootNodeList.Item(itemIndex).InnerText)
                    Next
                    ' The subject words are assigned as one decoded array, in the order of the
                    ' child nodes.
                    olRule.Conditions.Subject.Text = textList
                ElseIf childNode.Name = "ConditionToMe" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.ToMe.Enabled = True
                    End If
                ElseIf childNode.Name = "ConditionToOrCC" Then
                    conditionValue = childNode.Attributes(0).InnerText
                    If conditionValue = "True" Then
                        olRule.Conditions.ToOrCc.Enabled = True
                    End If
                Else
                    ' Unknown element names are logged and then stop the walk, in the same way as
                    ' the unsupported conditions above.
                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Unrecognized condition: " & childNode.Name)
                    allConditionsRestored = False
                    Exit For
                End If
            Next
            ' Assigning the function name sets the return value. This line is reached only when no
            ' error was raised during the loop.
            RestoreConditionsFromNode = allConditionsRestored
            RDOSession = Nothing
            outlookNamespace = Nothing
            Exit Function
ErrHandler:
            ' After the message box the function ends with its default return value of False. The
            ' rule may still hold the conditions that were set before the error.
            CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreConditionsFromNode")
        End Function
    End Class
End Namespace
