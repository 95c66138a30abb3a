' Rebuilds the conditions of an Outlook rule from an XML element whose children each describe one
' condition, identified by element name. RestoreConditionsFromNode walks those children in order.
' For each one it enables the matching olRule.Conditions entry when the first attribute reads
' True, then copies in text lists, an account, an importance, an address list or recipient lists.
' XMLDecode and the Fetch helpers turn the stored text back into Outlook values and objects.
' Recipients that Outlook cannot resolve by name are rebuilt from a stored entry ID, or from a
' Redemption one-off entry ID created in the same MAPI session. Option Compare Text makes every
' string comparison here case-insensitive, including element names, the True flag and the final
' address check.
Option Compare Text
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoShared

Partial Public Class CPowerRule
    Implements Outlook.Rule

    ''' <summary>
    ''' Returns True only when every child was applied or knowingly skipped, and writes the same
    ''' value to allConditionsRestored. A condition kind that cannot be restored, or an unknown
    ''' element name, stops the loop at that child, so later children never reach olRule. If an
    ''' error reaches ErrHandler, a message box is shown and the function returns False.
    ''' allConditionsRestored then keeps True from the start of the loop, or the caller's value if
    ''' the error happened while the session was being set up.
    ''' </summary>
    Public Function RestoreConditionsFromNode(ByVal olRule As Outlook.Rule, ByVal conditionNode As Xml.XmlNode, ByRef allConditionsRestored As Boolean) As Boolean
        On Error GoTo ErrHandler

        Dim c As Integer
        Dim String1 As Xml.XmlNode
        Dim Temp As String
        Dim Temp1 As String
        Dim Temp2 As String
        Dim Temp3 As String
        Dim Temp4 As String
        Dim XMLval As String

        Dim CategoriesXMLnodes As Xml.XmlNodeList
        Dim AddressListXMLnodes As Xml.XmlNodeList
        Dim AccountXMLnodes As Xml.XmlNodeList
        Dim RecipientsXMLnodes As Xml.XmlNodeList

        Dim Recipient As Outlook.Recipient
        Dim [NameSpace] As Outlook.NameSpace
        Dim Account As Outlook.Account
        Dim rdoSession As Redemption.RDOSession

        Dim PAB As Outlook.AddressEntry
        Dim RecipEntryID As String
        Dim OneOffEntryID As String

        Dim AddrListEntry As Outlook.AddressList
        Dim AddrLists() As Outlook.AddressList
        Dim RecipientXMLNode As Xml.XmlNode

        Dim RuleRecipients() As String

        Dim Y As Integer
        Dim Importance As Outlook.OlImportance
        Dim ValString As String
        Dim ResolveValue As Boolean

        Dim i As Integer
        Dim RecipCount As Integer
        Dim RecipIndex As Integer
        Dim RecipEmail As String
        Dim RecipName As String
        Dim RecipType As String

        ' ErrorLine is only a marker shown in the error message and is updated only inside the
        ' ConditionFrom branch, so an error elsewhere reports 0 or the last marker set there.
        Dim ErrorLine As Integer

        ' The session is taken from the m_olRule field, not from the olRule argument that receives
        ' the conditions. That session supplies the namespace used to look up accounts, address
        ' entries and address lists.
        [NameSpace] = m_olRule.Session
        ' Assigning MAPIOBJECT points the Redemption session at the same MAPI session as Outlook,
        ' so entry IDs it creates can be opened through [NameSpace].GetAddressEntryFromID further
        ' down.
        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        rdoSession.MAPIOBJECT = [NameSpace].MAPIOBJECT
        c = conditionNode.ChildNodes.Count

        ' Starts as True; each unsupported or unknown condition sets it to False and ends the
        ' loop.
        allConditionsRestored = True

        ' Children are handled strictly in document order. Each branch reads the first attribute
        ' by position as the enabled flag, so an element without attributes raises an error and
        ' goes to ErrHandler.
        For i = 0 To c - 1
            String1 = conditionNode.ChildNodes.Item(i)

            If String1.Name = "ConditionAccount" Then
                XMLval = String1.Attributes.Item(0).InnerText
                ' Enabled is only ever set to True. When the flag holds anything else, the
                ' condition's Enabled state on olRule is left as it was.
                If XMLval = "True" Then
                    With olRule.Conditions.Account
                        .Enabled = True
                    End With
                End If
                AccountXMLnodes = String1.ChildNodes
                ' The first child holds the encoded account name. If the element has no children,
                ' Item(0) returns Nothing and reading InnerText raises an error.
                Temp = XMLDecode(AccountXMLnodes.Item(0).InnerText)
                Account = FetchAccount([NameSpace], Temp)
                If Not Account Is Nothing Then
                    olRule.Conditions.Account.Account = Account
                Else
                    ' When no account matches the stored name, the first account of the profile is
                    ' used instead, since Outlook collections start at index 1.
                    Account = [NameSpace].Accounts.Item(1)
                    olRule.Conditions.Account.Account = Account
                End If
                Account = Nothing
            ElseIf String1.Name = "ConditionAnyCategory" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.AnyCategory
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionBodyContains" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.Body
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ' Each child's decoded text becomes one array entry; two children decoding to
                ' "invoice" and "urgent" give the two-element array {"invoice", "urgent"}. With no
                ' children the bounds are 0 To -1, which yields an empty array, so the condition's
                ' word list is cleared.
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                ' Assigning Text replaces the whole list of words the body is matched against, not
                ' just adds to it.
                olRule.Conditions.Body.Text = RuleRecipients
            ElseIf String1.Name = "ConditionBodyOrSubjectContains" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.BodyOrSubject
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.BodyOrSubject.Text = RuleRecipients
            ElseIf String1.Name = "ConditionCategories" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.Category
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.Category.Categories = RuleRecipients
            ElseIf String1.Name = "ConditionCC" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.CC
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionDateRange" Then
                ' Date range, flagged-for-action, out-of-office, other-machine, property,
                ' sensitivity and size-range conditions are not restored. Meeting one of them
                ' marks the restore incomplete and skips every later child, even supported ones.
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionFlaggedForAction" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionFormName" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.FormName
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.FormName.FormName = RuleRecipients
            ElseIf String1.Name = "ConditionFrom" Then
                ErrorLine = 50

                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.From
                        .Enabled = True
                    End With
                End If
                ErrorLine = 52
                ' Existing recipients are removed from the highest index down, because removing an
                ' item shifts the later ones forward. With three recipients the loop removes 3,
                ' then 2, then 1; counting upward would skip entries or run past the end.
                With olRule.Conditions.From.Recipients
                    RecipCount = .Count()
                    For RecipIndex = RecipCount To 1 Step -1
                        .Remove(RecipIndex)
                    Next
                End With

                ErrorLine = 54

                ' Each child stores a display name as its text, the address in its first
                ' attribute, the address type in its second and, optionally, an entry ID in its
                ' third. Attributes are read by position, so their order in the XML matters.
                RecipientsXMLnodes = String1.ChildNodes
                For RecipIndex = 1 To RecipientsXMLnodes.Count
                    RecipientXMLNode = RecipientsXMLnodes.Item(RecipIndex - 1)
                    RecipName = XMLDecode(RecipientXMLNode.InnerText)
                    RecipEmail = XMLDecode(RecipientXMLNode.Attributes.Item(0).InnerText)
                    RecipType = XMLDecode(RecipientXMLNode.Attributes.Item(1).InnerText)
                    RecipEntryID = ""
                    ' Only a third attribute supplies an entry ID. A child with just an address
                    ' and a type leaves RecipEntryID empty, so a failed name resolve goes straight
                    ' to the one-off entry.
                    If RecipientXMLNode.Attributes.Count >= 3 Then
                        RecipEntryID = RecipientXMLNode.Attributes.Item(2).InnerText
                    End If

                    ErrorLine = 56
                    ' The recipient is first added by display name and typed olTo, and Outlook is
                    ' then asked to resolve that name against the address books.
                    Recipient = olRule.Conditions.From.Recipients.Add(RecipName)
                    Recipient.Type = Outlook.OlMailRecipientType.olTo

                    ErrorLine = 58
                    ' Resolve returns False when the name cannot be matched, and ResolveValue then
                    ' decides which fallback runs.
                    ResolveValue = Recipient.Resolve()

                    If Not ResolveValue Then
                        If RecipEntryID <> "" Then
                            ErrorLine = 60
                            ' The lookup runs under Resume Next so that a stored entry ID that no
                            ' longer opens does not abort the whole restore; the normal handler is
                            ' restored straight after. PAB was cleared at the end of the previous
                            ' pass, so it stays Nothing when the lookup fails.
                            On Error Resume Next
                            PAB = [NameSpace].GetAddressEntryFromID(RecipEntryID)
                            Err.Clear()
                            On Error GoTo ErrHandler
                            If Not PAB Is Nothing Then
                                Recipient.AddressEntry = PAB
                            End If

                            ErrorLine = 62
                            ' Assigning an address entry can already leave the recipient resolved;
                            ' only if it does not is Resolve tried again.
                            If Not Recipient.Resolved Then
                                ResolveValue = Recipient.Resolve()
                            Else
                                ResolveValue = True
                            End If

                            PAB = Nothing
                        End If
                    End If

                    ErrorLine = 64
                    ' As the last fallback, a one-off entry ID is built from the stored name,
                    ' address type and address, then opened through the Outlook namespace and
                    ' attached to the recipient. The condition then carries the stored address
                    ' even when no address book knows it.
                    If Not ResolveValue Then
                        OneOffEntryID = rdoSession.CreateOneOffEntryID(RecipName, RecipType, RecipEmail)
                        ErrorLine = 66
                        PAB = [NameSpace].GetAddressEntryFromID(OneOffEntryID)
                        Recipient.AddressEntry = PAB
                        Recipient.Type = Outlook.OlMailRecipientType.olTo
                    End If

                    ' The recipient is checked once more: it is resolved if needed, and the value
                    ' GetRecipientInformation writes into Temp2 is compared with the stored
                    ' address.
                    ErrorLine = 68
                    ResolveValue = False

                    If Not Recipient Is Nothing Then
                        ErrorLine = 680
                        If Not Recipient.Resolved Then
                            ErrorLine = 682
                            ResolveValue = Recipient.Resolve
                        Else
                            ResolveValue = True
                        End If
                        If ResolveValue Then
                            ErrorLine = 684
                            Temp1 = ""
                            Temp2 = ""
                            Temp3 = ""
                            Temp4 = ""
                            GetRecipientInformation(Recipient, Temp2, Temp1, Temp3, Temp4)

                            ErrorLine = 686
                            ' A mismatch is only logged, and the recipient stays in the condition.
                            ' Under Option Compare Text, addresses that differ only in letter case
                            ' count as equal.
                            If Temp2 <> RecipEmail Then
                                GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & Temp2 & "' and '" & RecipEmail & "'")
                                ResolveValue = False
                            End If

                        End If
                    End If

                    ' Both references are dropped before the next child, so the entry-ID fallback
                    ' starts from Nothing on each pass.
                    PAB = Nothing

                    Recipient = Nothing

                Next RecipIndex

            ElseIf String1.Name = "ConditionFromAnyRSSFeed" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.FromAnyRSSFeed
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionFromRSSFeed" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.FromRssFeed
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.FromRssFeed.FromRssFeed = RuleRecipients
            ElseIf String1.Name = "ConditionHasAttachment" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.HasAttachment
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionImportance" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.Importance
                        .Enabled = True
                    End With
                End If

                AddressListXMLnodes = String1.ChildNodes
                ' Only the first child is used, and its text goes to FetchImportance as stored,
                ' without XMLDecode.
                ValString = AddressListXMLnodes.Item(0).InnerText
                Importance = FetchImportance([NameSpace], ValString)

                olRule.Conditions.Importance.Importance = Importance
            ElseIf String1.Name = "ConditionLocalMachineOnly" Then
            ElseIf String1.Name = "ConditionMeetingInviteOrUpdate" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.MeetingInviteOrUpdate
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionMessageHeader" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.MessageHeader
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.MessageHeader.Text = RuleRecipients
            ElseIf String1.Name = "ConditionNotTo" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.NotTo
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionOnlyToMe" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.OnlyToMe
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionOutOfOffice" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionOtherMachine" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionProperty" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionRecipientAddress" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.RecipientAddress
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.RecipientAddress.Address = RuleRecipients
            ElseIf String1.Name = "ConditionSenderAddress" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.SenderAddress
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.SenderAddress.Address = RuleRecipients
            ElseIf String1.Name = "ConditionSenderInAddressBook" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.SenderInAddressList
                        .Enabled = True
                    End With
                End If
                AddressListXMLnodes = String1.ChildNodes
                ' Every child is looked up with FetchAddressList, but only the first list found is
                ' assigned, because the condition holds a single address list. With no children
                ' the array is empty, and reading element 0 raises an error that goes to
                ' ErrHandler.
                ReDim AddrLists(0 To AddressListXMLnodes.Count - 1)
                For Y = 0 To AddressListXMLnodes.Count - 1
                    ValString = XMLDecode(AddressListXMLnodes.Item(Y).InnerText)
                    AddrListEntry = FetchAddressList([NameSpace], ValString)

                    AddrLists(Y) = AddrListEntry
                Next
                olRule.Conditions.SenderInAddressList.AddressList = AddrLists(0)
            ElseIf String1.Name = "ConditionSensitivity" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionSentTo" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.SentTo
                        .Enabled = True
                    End With
                End If
                ' Sent-to recipients go through the same rebuild as the From branch. The list is
                ' cleared from the top index down, then each child is added by name and resolved,
                ' falling back to the stored entry ID, then to a one-off entry, and finally the
                ' addresses are compared.
                With olRule.Conditions.SentTo.Recipients
                    RecipCount = .Count()
                    For RecipIndex = RecipCount To 1 Step -1
                        .Remove(RecipIndex)
                    Next
                End With

                RecipientsXMLnodes = String1.ChildNodes
                For RecipIndex = 1 To RecipientsXMLnodes.Count
                    RecipientXMLNode = RecipientsXMLnodes.Item(RecipIndex - 1)
                    RecipName = XMLDecode(RecipientXMLNode.InnerText)
                    RecipEmail = XMLDecode(RecipientXMLNode.Attributes.Item(0).InnerText)
                    RecipType = XMLDecode(RecipientXMLNode.Attributes.Item(1).InnerText)
                    RecipEntryID = ""
                    If RecipientXMLNode.Attributes.Count >= 3 Then
                        RecipEntryID = RecipientXMLNode.Attributes.Item(2).InnerText
                    End If

                    Recipient = olRule.Conditions.SentTo.Recipients.Add(RecipName)
                    Recipient.Type = Outlook.OlMailRecipientType.olTo

                    ResolveValue = Recipient.Resolve()

                    If ResolveValue = False Then
                        If RecipEntryID <> "" Then
                            On Error Resume Next
                            PAB = [NameSpace].GetAddressEntryFromID(RecipEntryID)
                            Err.Clear()
                            On Error GoTo ErrHandler
                            If Not PAB Is Nothing Then
                                Recipient.AddressEntry = PAB
                            Else
                                ' Unlike the From branch, a stored entry ID that cannot be opened
                                ' is logged here before the one-off fallback is tried.
                                GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: Failed to resolve " & RecipName & " with address " & RecipEmail)
                            End If

                            If Not Recipient.Resolved Then
                                ResolveValue = Recipient.Resolve()
                            Else
                                ResolveValue = True
                            End If

                            PAB = Nothing
                        End If
                    End If

                    If ResolveValue = False Then
                        OneOffEntryID = rdoSession.CreateOneOffEntryID(RecipName, RecipType, RecipEmail)
                        PAB = [NameSpace].GetAddressEntryFromID(OneOffEntryID)
                        Recipient.AddressEntry = PAB
                        Recipient.Type = Outlook.OlMailRecipientType.olTo
                    End If

                    ResolveValue = False

                    If Not Recipient Is Nothing Then
                        If Not Recipient.Resolved Then
                            ResolveValue = Recipient.Resolve
                        Else
                            ResolveValue = True
                        End If
                        If ResolveValue Then
                            Temp1 = ""
                            Temp2 = ""
                            Temp3 = ""
                            Temp4 = ""
                            GetRecipientInformation(Recipient, Temp2, Temp1, Temp3, Temp4)
                            If Temp2 <> RecipEmail Then
                                GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & Temp2 & "' and '" & RecipEmail & "'")
                                ResolveValue = False
                            End If

                        End If
                    End If

                    PAB = Nothing
                    Recipient = Nothing

                Next RecipIndex
            ElseIf String1.Name = "ConditionSizeRange" Then
                allConditionsRestored = False
                Exit For
            ElseIf String1.Name = "ConditionSubject" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.Subject
                        .Enabled = True
                    End With
                End If
                CategoriesXMLnodes = String1.ChildNodes
                ReDim RuleRecipients(0 To CategoriesXMLnodes.Count - 1)
                For Y = 0 To CategoriesXMLnodes.Count - 1
                    RuleRecipients(Y) = XMLDecode(CategoriesXMLnodes.Item(Y).InnerText)
                Next
                olRule.Conditions.Subject.Text = RuleRecipients
            ElseIf String1.Name = "ConditionToMe" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.ToMe
                        .Enabled = True
                    End With
                End If
            ElseIf String1.Name = "ConditionToOrCC" Then
                XMLval = String1.Attributes.Item(0).InnerText
                If XMLval = "True" Then
                    With olRule.Conditions.ToOrCc
                        .Enabled = True
                    End With
                End If
            Else
                ' Any other element name is logged and ends the loop like an unsupported
                ' condition. ConditionLocalMachineOnly, by contrast, matches an empty branch and
                ' is skipped without changing the result.
                GlobalShared.WriteToLog("RestoreConditionsFromNode", "Unrecognized condition: " & String1.Name)
                allConditionsRestored = False
                Exit For
            End If
        Next i

        ' Reached only when no error occurred; the return value mirrors the ByRef flag.
        RestoreConditionsFromNode = allConditionsRestored
        rdoSession = Nothing
        [NameSpace] = Nothing
        Exit Function

ErrHandler:
        ' On any error the user sees a message box with the marker and the error description, and
        ' the function ends returning its default of False.
        Call CYSUtil.YSUtil_MsgBox("Error occurred at line " & ErrorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreConditionsFromNode")

    End Function

End Class
