' Rebuilds the actions of an Outlook rule from an XML node that has one child element per action.
' It sets Enabled flags, target folders, categories, alert text, sound files and recipient lists
' on the rule passed in. Each child is matched by element name: recognized kinds are applied to
' olRule.Actions, kinds the code cannot recreate clear the allActionsRestored flag, and unknown
' names are only logged. Recipient actions share one pattern: clear the existing list, add each
' stored recipient by name, then fall back to its stored entry ID and finally to a Redemption
' one-off entry built from name, type and address. Option Compare Text makes every string
' comparison here case-insensitive, including the element-name tests, the "True" flag checks and
' the SMTP match.
Option Compare Text

Imports System.Xml
Imports Microsoft.Office.Interop
Imports Redemption

Namespace PowerRulesManagerShared

    Partial Public Class CPowerRule
        Implements Outlook.Rule

        ''' <summary>
        ''' Returns True only when the loop finishes with no unsupported action hit; returns False
        ''' after an unsupported action or after an error. On the normal path the ByRef flag holds
        ''' the same value. When the error handler runs, the flag keeps whatever it held, so callers
        ''' should rely on the return value. Changes are made directly on olRule, so actions applied
        ''' before a stop or an error stay on it.
        ''' </summary>
        Public Function RestoreActionsFromNode(ByVal olRule As Outlook.Rule, ByVal actionNode As XmlNode, ByRef allActionsRestored As Boolean) As Boolean
            'This routine is called when a rule's actions should be applied from a preference

            On Error GoTo ProcError

            ' Preset so that a jump to ProcError, which exits without assigning, makes the
            ' function return False.
            RestoreActionsFromNode = False

            Dim actionChildNode As XmlNode
            Dim actionParamNode As XmlNode
            Dim nodeCount As Integer
            Dim folderList As XmlNodeList
            Dim markNodeList As XmlNodeList
            Dim alertNodeList As XmlNodeList
            Dim smartPlayNodeList As XmlNodeList
            Dim recipientNodeList As XmlNodeList
            Dim actionData As String
            Dim folderPath As String
            Dim i As Integer
            Dim folder As Outlook.Folder
            Dim markInterval As Outlook.OlMarkInterval
            Dim markFlag As String
            Dim markAlert As String
            Dim smartPlay As String
            Dim recipientNode As XmlNode
            Dim recipientCount As Integer
            Dim recipientName As String
            Dim recipientAddress As String
            Dim recipientAddressType As String
            Dim recipientEntryID As String
            Dim recip As Outlook.Recipient
            Dim v As Boolean
            Dim recipDisplayName As String
            Dim recipSmtpAddress As String
            Dim recipAddressType As String
            Dim recipAddress As String
            Dim addressEntry As Outlook.AddressEntry
            Dim recipients As Outlook.Recipients
            Dim rdoSession As RDOSession
            Dim recipientEntryIDHex As String
            Dim olNmspc As Outlook.NameSpace
            Dim pos As Integer
            Dim itemCount As Integer
            Dim stopCount As Integer
            Dim categories() As String

            ' The namespace comes from the class's own m_olRule rather than from the olRule
            ' parameter. It serves folder lookup, address-entry lookup and the Redemption session
            ' below.
            olNmspc = m_olRule.Session

            ' Caches the default Inbox in the shared field only while it is still empty, so later
            ' calls reuse the same folder object.
            If m_olInboxFolder Is Nothing Then
                m_olInboxFolder = olNmspc.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            End If

            'Try to recreate the rule.
            'Parse the actions out of the rule node
            rdoSession = CreateObject("SSOutlook.SSRDOSession")
            ' Assigning Outlook's MAPI object ties the Redemption session to the same logon.
            ' One-off entry IDs it builds can then be turned back into address entries by
            ' olNmspc.GetAddressEntryFromID.
            rdoSession.MAPIOBJECT = olNmspc.MAPIOBJECT
            ' Starts optimistic, and branches that cannot recreate an action clear it. Most of
            ' them also leave the loop, but an "Unknown" move folder does not.
            allActionsRestored = True
            ' Children are visited in document order by 0-based index. A node with no children
            ' skips the loop and returns True.
            nodeCount = actionNode.ChildNodes.Count
            For i = 0 To nodeCount - 1
                actionChildNode = actionNode.ChildNodes(i)
                If actionChildNode.Name = "ActionAssignToCategory" Then
                    ' The first attribute of every action element is its enabled state. Only the
                    ' text "True", in any case, switches the action on. Any other value leaves
                    ' Enabled as it already was on the rule rather than turning it off.
                    actionData = actionChildNode.Attributes(0).InnerText
                    If actionData = "True" Then
                        olRule.Actions.AssignToCategory.Enabled = True
                    End If
                    ' Each child element holds one XML-encoded category name. Two children give
                    ' ReDim categories(1), a two-slot array. No children give ReDim
                    ' categories(-1), an empty array, which is what gets assigned.
                    folderList = actionChildNode.ChildNodes
                    ReDim categories(folderList.Count - 1)
                    For pos = 0 To folderList.Count - 1
                        categories(pos) = XMLDecode(folderList.Item(pos).InnerText)
                    Next
                    olRule.Actions.AssignToCategory.Categories = categories
                ElseIf actionChildNode.Name = "ActionCCMessage" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.CC.Enabled = True
                    End If
                    ' Existing recipients are removed from the highest index down to 1 so each
                    ' Remove hits an index that still exists. With three recipients the loop
                    ' removes 3, 2, then 1. Going upward, removing 1 and then 2 would leave one
                    ' item and index 3 would no longer exist.
                    recipients = olRule.Actions.CC.Recipients
                    itemCount = recipients.Count
                    For stopCount = itemCount To 1 Step -1
                        recipients.Remove(stopCount)
                    Next stopCount

                    recipientNodeList = actionChildNode.ChildNodes
                    recipientCount = recipientNodeList.Count
                    ' The loop counter is 1-based like Outlook collections while XmlNodeList is
                    ' 0-based, hence the minus one when fetching the node.
                    For stopCount = 1 To recipientCount
                        recipientNode = recipientNodeList.Item(stopCount - 1)
                        recipientName = XMLDecode(recipientNode.InnerText)

                        ' Attributes are read by position: 0 is the stored address later compared
                        ' with the SMTP address, 1 is the address type, and an optional 2 is the
                        ' entry ID. A missing attribute 0 or 1 raises an error that ends the whole
                        ' method through ProcError.
                        recipientAddress = XMLDecode(recipientNode.Attributes.Item(0).InnerText)
                        recipientAddressType = XMLDecode(recipientNode.Attributes.Item(1).InnerText)
                        recipientEntryID = ""
                        ' The entry ID is used as stored, without XML decoding. An empty value
                        ' skips the entry-ID attempt.
                        If recipientNode.Attributes.Count >= 3 Then recipientEntryID = recipientNode.Attributes.Item(2).InnerText
                        ' First attempt: add the recipient by display name and let Outlook resolve
                        ' it against the address books. The recipient type is set to olTo here, as
                        ' in every recipient branch.
                        recip = olRule.Actions.CC.Recipients.Add(recipientName)
                        recip.Type = Outlook.OlMailRecipientType.olTo
                        v = recip.Resolve
                        If Not v Then
                            If Not recipientEntryID = "" Then
                                ' Second attempt, made only when an entry ID is stored. Errors
                                ' from an ID that cannot be found are suppressed and cleared, then
                                ' the normal handler is restored. A failed call leaves
                                ' addressEntry untouched, so the Is Nothing test depends on
                                ' addressEntry having been set to Nothing at the end of the
                                ' previous pass.
                                On Error Resume Next
                                addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryID)
                                Err.Clear()
                                On Error GoTo ProcError
                                If Not addressEntry Is Nothing Then
                                    recip.AddressEntry = addressEntry
                                Else
                                    ' A failed lookup is only logged. The one-off fallback below
                                    ' still runs if the recipient remains unresolved.
                                    GlobalShared.WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & recipientName & " with address " & recipientAddress)
                                End If

                                ' Assigning an address entry can already leave the recipient
                                ' resolved, in which case no further Resolve call is made.
                                If recip.Resolved = False Then
                                    v = recip.Resolve
                                Else
                                    v = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If
                        ' Last attempt: build a one-off entry ID from the stored name, type and
                        ' address, so the recipient is kept even when it is in no address book.
                        ' Errors here are not suppressed and end the method via ProcError.
                        If Not v Then
                            recipientEntryIDHex = rdoSession.CreateOneOffEntryID(recipientName, recipientAddressType, recipientAddress)
                            addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryIDHex)
                            recip.AddressEntry = addressEntry
                            recip.Type = Outlook.OlMailRecipientType.olTo
                        End If

                        ' Verification pass: v is reset and recomputed from the recipient's final
                        ' state, then the resolved SMTP address is compared with the stored one.
                        v = False
                        If Not recip Is Nothing Then
                            If recip.Resolved = False Then
                                v = recip.Resolve
                            Else
                                v = True
                            End If

                            If v Then
                                ' The four strings are blanked first so that any of them
                                ' GetRecipientInformation leaves unset does not carry the previous
                                ' recipient's value.
                                recipDisplayName = ""
                                recipSmtpAddress = ""
                                recipAddressType = ""
                                recipAddress = ""
                                GetRecipientInformation(recip, recipSmtpAddress, recipDisplayName, recipAddressType, recipAddress)
                                ' Under Option Compare Text the match ignores case, so addresses
                                ' differing only in letter case count as equal. A mismatch is only
                                ' logged and clears v. The recipient stays in the list and
                                ' allActionsRestored is not changed.
                                If recipSmtpAddress <> recipientAddress Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & recipSmtpAddress & "' and '" & recipientAddress & "'")
                                    v = False
                                End If
                            End If
                        End If
                        ' Dropping both references per recipient is what lets the next pass's
                        ' entry-ID check start from Nothing.
                        addressEntry = Nothing
                        recip = Nothing
                    Next stopCount
                ElseIf actionChildNode.Name = "ActionClearCategories" Then
                    ' A flag-only action: no children are read, and a value other than "True"
                    ' leaves the action as it was.
                    actionData = actionChildNode.Attributes(0).InnerText
                    If actionData = "True" Then
                        olRule.Actions.ClearCategories.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionCopyToFolder" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.CopyToFolder.Enabled = True
                    End If

                    ' The first child holds the XML-encoded folder path, which FetchFolder turns
                    ' into a folder in the current session. Unlike the move branch, there is no
                    ' "Unknown" check here, so the path is looked up whatever it contains.
                    folderList = actionChildNode.ChildNodes
                    folderPath = XMLDecode(folderList.Item(0).InnerText)
                    folder = FetchFolder(olNmspc, folderPath)
                    olRule.Actions.CopyToFolder.Folder = folder
                ElseIf actionChildNode.Name = "ActionCustomAction" Then
                    ' Action kinds this method does not recreate clear the flag and leave the
                    ' loop. Any action elements after this one are not applied, while those
                    ' already applied stay set on olRule.
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionDefer" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionDelete" Then
                    actionData = actionChildNode.Attributes(0).InnerText
                    If actionData = "True" Then
                        olRule.Actions.Delete.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionDeletePermanently" Then
                    actionData = actionChildNode.Attributes(0).InnerText
                    If actionData = "True" Then
                        olRule.Actions.DeletePermanently.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionDesktopAlert" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.DesktopAlert.Enabled = True
                    End If

                ElseIf actionChildNode.Name = "ActionFlagClear" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionFlagColor" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionFlagForActionInDays" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionForward" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.Forward.Enabled = True
                    End If
                    ' Forward recipients go through the same clear, add, entry-ID and one-off
                    ' sequence as the CC branch.
                    recipients = olRule.Actions.Forward.Recipients
                    itemCount = recipients.Count
                    For stopCount = itemCount To 1 Step -1
                        recipients.Remove(stopCount)
                    Next stopCount

                    recipientNodeList = actionChildNode.ChildNodes
                    recipientCount = recipientNodeList.Count
                    For stopCount = 1 To recipientCount
                        recipientNode = recipientNodeList.Item(stopCount - 1)
                        recipientName = XMLDecode(recipientNode.InnerText)

                        recipientAddress = XMLDecode(recipientNode.Attributes.Item(0).InnerText)
                        recipientAddressType = XMLDecode(recipientNode.Attributes.Item(1).InnerText)
                        recipientEntryID = ""
                        If recipientNode.Attributes.Count >= 3 Then recipientEntryID = recipientNode.Attributes.Item(2).InnerText
                        recip = olRule.Actions.Forward.Recipients.Add(recipientName)
                        recip.Type = Outlook.OlMailRecipientType.olTo
                        v = recip.Resolve
                        If Not v Then
                            If Not recipientEntryID = "" Then
                                On Error Resume Next
                                addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryID)
                                Err.Clear()
                                On Error GoTo ProcError
                                If Not addressEntry Is Nothing Then
                                    recip.AddressEntry = addressEntry
                                Else
                                    GlobalShared.WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & recipientName & " with address " & recipientAddress)
                                End If

                                If recip.Resolved = False Then
                                    v = recip.Resolve
                                Else
                                    v = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If
                        If Not v Then
                            recipientEntryIDHex = rdoSession.CreateOneOffEntryID(recipientName, recipientAddressType, recipientAddress)
                            addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryIDHex)
                            recip.AddressEntry = addressEntry
                            recip.Type = Outlook.OlMailRecipientType.olTo
                        End If

                        v = False
                        If Not recip Is Nothing Then
                            If recip.Resolved = False Then
                                v = recip.Resolve
                            Else
                                v = True
                            End If

                            If v Then
                                recipDisplayName = ""
                                recipSmtpAddress = ""
                                recipAddressType = ""
                                recipAddress = ""
                                GetRecipientInformation(recip, recipSmtpAddress, recipDisplayName, recipAddressType, recipAddress)
                                If recipSmtpAddress <> recipientAddress Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & recipSmtpAddress & "' and '" & recipientAddress & "'")
                                    v = False
                                End If
                            End If
                        End If
                        addressEntry = Nothing
                        recip = Nothing
                    Next stopCount
                ElseIf actionChildNode.Name = "ActionForwardAsAttachment" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.ForwardAsAttachment.Enabled = True
                    End If
                    ' ForwardAsAttachment recipients use the identical three-step resolution,
                    ' including the olTo type and the log-only SMTP check.
                    recipients = olRule.Actions.ForwardAsAttachment.Recipients
                    itemCount = recipients.Count
                    For stopCount = itemCount To 1 Step -1
                        recipients.Remove(stopCount)
                    Next stopCount

                    recipientNodeList = actionChildNode.ChildNodes
                    recipientCount = recipientNodeList.Count
                    For stopCount = 1 To recipientCount
                        recipientNode = recipientNodeList.Item(stopCount - 1)
                        recipientName = XMLDecode(recipientNode.InnerText)

                        recipientAddress = XMLDecode(recipientNode.Attributes.Item(0).InnerText)
                        recipientAddressType = XMLDecode(recipientNode.Attributes.Item(1).InnerText)
                        recipientEntryID = ""
                        If recipientNode.Attributes.Count >= 3 Then recipientEntryID = recipientNode.Attributes.Item(2).InnerText
                        recip = olRule.Actions.ForwardAsAttachment.Recipients.Add(recipientName)
                        recip.Type = Outlook.OlMailRecipientType.olTo
                        v = recip.Resolve
                        If Not v Then
                            If Not recipientEntryID = "" Then
                                On Error Resume Next
                                addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryID)
                                Err.Clear()
                                On Error GoTo ProcError
                                If Not addressEntry Is Nothing Then
                                    recip.AddressEntry = addressEntry
                                Else
                                    GlobalShared.WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & recipientName & " with address " & recipientAddress)
                                End If

                                If recip.Resolved = False Then
                                    v = recip.Resolve
                                Else
                                    v = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If
                        If Not v Then
                            recipientEntryIDHex = rdoSession.CreateOneOffEntryID(recipientName, recipientAddressType, recipientAddress)
                            addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryIDHex)
                            recip.AddressEntry = addressEntry
                            recip.Type = Outlook.OlMailRecipientType.olTo
                        End If

                        v = False
                        If Not recip Is Nothing Then
                            If recip.Resolved = False Then
                                v = recip.Resolve
                            Else
                                v = True
                            End If

                            If v Then
                                recipDisplayName = ""
                                recipSmtpAddress = ""
                                recipAddressType = ""
                                recipAddress = ""
                                GetRecipientInformation(recip, recipSmtpAddress, recipDisplayName, recipAddressType, recipAddress)
                                If recipSmtpAddress <> recipientAddress Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & recipSmtpAddress & "' and '" & recipientAddress & "'")
                                    v = False
                                End If
                            End If
                        End If
                        addressEntry = Nothing
                        recip = Nothing
                    Next stopCount
                ElseIf actionChildNode.Name = "ActionImportance" Then
                    ' Importance is handled like printing, scripts, templates and the other kinds
                    ' not recreated: it clears the flag and stops the loop.
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionMarkAsTask" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.MarkAsTask.Enabled = True
                    End If
                    markNodeList = actionChildNode.ChildNodes
                    ' The first child gives the mark interval, converted by FetchMarkInterval, and
                    ' the second child is the FlagTo text. Unlike the other text read in this
                    ' method, neither value is passed through XMLDecode, so both are used exactly
                    ' as stored.
                    markInterval = FetchMarkInterval(olNmspc, markNodeList.Item(0).InnerText)
                    olRule.Actions.MarkAsTask.MarkInterval = markInterval
                    markFlag = markNodeList.Item(1).InnerText
                    olRule.Actions.MarkAsTask.FlagTo = markFlag
                ElseIf actionChildNode.Name = "ActionMarkRead" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionMoveToFolder" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.MoveToFolder.Enabled = True
                    End If

                    folderList = actionChildNode.ChildNodes
                    folderPath = XMLDecode(folderList.Item(0).InnerText)
                    ' The text "Unknown", in any case under Option Compare Text, marks a folder
                    ' that could not be recorded. The folder is left unset and the flag cleared,
                    ' but the loop goes on with the next action instead of exiting.
                    If folderPath = "Unknown" Then
                        allActionsRestored = False
                    Else

                        folder = FetchFolder(olNmspc, folderPath)
                        olRule.Actions.MoveToFolder.Folder = folder
                    End If
                ElseIf actionChildNode.Name = "ActionNewItemAlert" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.NewItemAlert.Enabled = True
                    End If
                    alertNodeList = actionChildNode.ChildNodes
                    ' The first child carries the XML-encoded text for the new-item alert.
                    markAlert = XMLDecode(alertNodeList.Item(0).InnerText)
                    olRule.Actions.NewItemAlert.Text = markAlert
                ElseIf actionChildNode.Name = "ActionPlaySound" Then
                    ' Written by ActionsAsXML with the sound file as its first child.
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.PlaySound.Enabled = True
                    End If
                    ' The decoded path is applied without checking that the file exists.
                    olRule.Actions.PlaySound.FilePath = XMLDecode(actionChildNode.ChildNodes.Item(0).InnerText)
                ElseIf actionChildNode.Name = "ActionNotifyDelivery" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.NotifyDelivery.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionNotifyRead" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.NotifyRead.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionPlaysound" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.PlaySound.Enabled = True
                    End If
                    smartPlayNodeList = actionChildNode.ChildNodes
                    smartPlay = XMLDecode(smartPlayNodeList.Item(0).InnerText)
                    If My.Computer.FileSystem.FileExists(smartPlay) Then
                        olRule.Actions.PlaySound.FilePath = smartPlay
                    Else
                        allActionsRestored = False
                    End If
                ElseIf actionChildNode.Name = "ActionPrint" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionRedirect" Then
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.Redirect.Enabled = True
                    End If
                    ' Redirect recipients use the same sequence. A failure in any step other than
                    ' the entry-ID lookup ends the whole method through ProcError.
                    recipients = olRule.Actions.Redirect.Recipients
                    itemCount = recipients.Count
                    For stopCount = itemCount To 1 Step -1
                        recipients.Remove(stopCount)
                    Next stopCount

                    recipientNodeList = actionChildNode.ChildNodes
                    recipientCount = recipientNodeList.Count
                    For stopCount = 1 To recipientCount
                        recipientNode = recipientNodeList.Item(stopCount - 1)
                        recipientName = XMLDecode(recipientNode.InnerText)

                        recipientAddress = XMLDecode(recipientNode.Attributes.Item(0).InnerText)
                        recipientAddressType = XMLDecode(recipientNode.Attributes.Item(1).InnerText)
                        recipientEntryID = ""
                        If recipientNode.Attributes.Count >= 3 Then recipientEntryID = recipientNode.Attributes.Item(2).InnerText
                        recip = olRule.Actions.Redirect.Recipients.Add(recipientName)
                        recip.Type = Outlook.OlMailRecipientType.olTo
                        v = recip.Resolve
                        If Not v Then
                            If Not recipientEntryID = "" Then
                                On Error Resume Next
                                addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryID)
                                Err.Clear()
                                On Error GoTo ProcError
                                If Not addressEntry Is Nothing Then
                                    recip.AddressEntry = addressEntry
                                Else
                                    GlobalShared.WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & recipientName & " with address " & recipientAddress)
                                End If

                                If recip.Resolved = False Then
                                    v = recip.Resolve
                                Else
                                    v = True
                                End If
                                addressEntry = Nothing
                            End If
                        End If
                        If Not v Then
                            recipientEntryIDHex = rdoSession.CreateOneOffEntryID(recipientName, recipientAddressType, recipientAddress)
                            addressEntry = olNmspc.GetAddressEntryFromID(recipientEntryIDHex)
                            recip.AddressEntry = addressEntry
                            recip.Type = Outlook.OlMailRecipientType.olTo
                        End If

                        v = False
                        If Not recip Is Nothing Then
                            If recip.Resolved = False Then
                                v = recip.Resolve
                            Else
                                v = True
                            End If

                            If v Then
                                recipDisplayName = ""
                                recipSmtpAddress = ""
                                recipAddressType = ""
                                recipAddress = ""
                                GetRecipientInformation(recip, recipSmtpAddress, recipDisplayName, recipAddressType, recipAddress)
                                If recipSmtpAddress <> recipientAddress Then
                                    GlobalShared.WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & recipSmtpAddress & "' and '" & recipientAddress & "'")
                                    v = False
                                End If
                            End If
                        End If
                        addressEntry = Nothing
                        recip = Nothing
                    Next stopCount
                ElseIf actionChildNode.Name = "ActionRunScript" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionSensitivity" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionServerReply" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionStartApplication" Then
                    allActionsRestored = False
                    Exit For
                ElseIf actionChildNode.Name = "ActionStop" Then
                    ' The stop action takes only the enabled flag, like the other flag-only kinds.
                    actionData = actionChildNode.Attributes(0).InnerText

                    If actionData = "True" Then
                        olRule.Actions.Stop.Enabled = True
                    End If
                ElseIf actionChildNode.Name = "ActionTemplate" Then
                    allActionsRestored = False
                    Exit For
                Else
                    ' Unknown element names are logged and skipped. They do not clear
                    ' allActionsRestored, and processing continues with the next child.
                    GlobalShared.WriteToLog("RestoreActionsFromNode", "Unrecognized Action: " & actionChildNode.Name)
                End If
            Next i
            ' The Redemption session and namespace references are released on the normal exit. The
            ' error path returns without clearing them.
            rdoSession = Nothing
            olNmspc = Nothing
            ' On this path the return value and the ByRef flag always agree.
            RestoreActionsFromNode = allActionsRestored
            Exit Function
ProcError:
            ' Errors are reported to the user in a message box instead of being rethrown. The
            ' function then returns the False preset at the start, and any changes already made to
            ' olRule remain.
            ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreActionsFromNode")
            Exit Function
        End Function
    End Class

End Namespace
