' Rebuilds the actions of an Outlook rule from a saved XML node. Each child element of the node is
' matched by name, and its values are written onto the given rule's Actions. Recipient lists for
' CC, forward, forward-as-attachment and redirect actions are rebuilt through a chain of
' fallbacks: resolve by display name, then a stored entry ID, then a one-off entry ID built
' through a Redemption session that shares Outlook's MAPI session. Action types the code cannot
' rebuild make it stop and report that the rule was only partly restored. Option Compare Text
' makes every string comparison here case-insensitive, including element names, "True" flags and
' address checks.
Option Compare Text
Option Explicit On
Option Strict On

Imports Microsoft.Office.Interop
Imports ElnetoShared


Partial Public Class CPowerRule
   Implements Outlook.Rule


   ''' <summary>
   ''' Applies every supported child of actionNode to olRule. The return value and
   ''' allActionsRestored are both True only when the loop finishes without meeting an unsupported
   ''' action, an "Unknown" move folder or a missing sound file. Actions applied before a stop stay
   ''' on olRule.
   ''' </summary>
   Public Function RestoreActionsFromNode(ByVal olRule As Outlook.Rule, ByVal actionNode As System.Xml.XmlNode, ByRef allActionsRestored As Boolean) As Boolean
      ' Any untrapped error jumps to PROC_ERR. The return value then stays False, but
      ' allActionsRestored may still be True, so callers should rely on the return value.
      On Error GoTo PROC_ERR

      Dim actionXml As System.Xml.XmlNode = Nothing
      Dim index As Integer = 0
      Dim iPropCt As Integer = 0
      Dim strPropValue As String = Nothing
      Dim strFolderLabel As String = Nothing
      Dim xnlFolderPath As System.Xml.XmlNodeList = Nothing
      Dim strFileName As String = Nothing
      Dim xnlActionValues As System.Xml.XmlNodeList = Nothing
      Dim nmsMain As Outlook.NameSpace = Nothing
      Dim fldDestination As Outlook.Folder = Nothing
      Dim olInterval As Outlook.OlMarkInterval
      Dim strMarkInterval As String = Nothing
      Dim strFlagTo As String = Nothing
      Dim rdoSession As Redemption.RDOSession
      Dim strNewItemAlert As String = Nothing
      Dim xnlTextValue As System.Xml.XmlNodeList = Nothing
      Dim recRecipient As Outlook.Recipient = Nothing
      Dim adeAddressEntry As Outlook.AddressEntry = Nothing
      Dim recRecipients As Outlook.Recipients = Nothing
      Dim iRecipientCount As Integer = Nothing
      Dim strFriendlyName As String = Nothing
      Dim strEntryId As String = Nothing
      Dim smtp_address As String = Nothing
      Dim strRecipientName As String = Nothing
      Dim strAddressType As String = Nothing
      Dim strDefaultAddressType As String = Nothing
      Dim strRecipientEMailAddress As String = Nothing
      Dim iIndex As Integer = Nothing
      Dim xnRecipientNode As System.Xml.XmlNode = Nothing
      Dim bResolved As Boolean = False
      Dim strEmailAddress As String = Nothing

      ' The default result is False, so the error path returns False without setting it again.
      RestoreActionsFromNode = False
      ' The namespace comes from this instance's own wrapped rule, not from the olRule argument.
      ' Every address-entry lookup below uses it.
      nmsMain = m_olRule.Session
      ' The Inbox is looked up only when the field has not already been set, so an earlier lookup
      ' is reused.
      If m_olInboxFolder Is Nothing Then
         m_olInboxFolder = nmsMain.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
      End If

      ' Create a Redemption rdoSession object
      rdoSession = CType(CreateObject("SSOutlook.SSRDOSession"), Redemption.RDOSession)
      ' The Redemption session is handed Outlook's MAPI session. One-off entry IDs it builds are
      ' then valid for nmsMain.GetAddressEntryFromID later on.
      rdoSession.MAPIOBJECT = nmsMain.MAPIOBJECT

      ' Starts optimistic. Only the branches that cannot fully restore an action clear this flag.
      allActionsRestored = True

      ' Children are handled in document order. The first unsupported element ends the loop, so
      ' any elements after it are never applied.
      For index = 0 To actionNode.ChildNodes.Count - 1
         actionXml = actionNode.ChildNodes(index)
         If (actionXml.Name = "ActionAssignToCategory") Then
            ' The first attribute carries the enabled state. Only "True" (any case) changes
            ' anything, and the action is never disabled here, so an action already enabled on the
            ' rule stays enabled.
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.AssignToCategory.Enabled = True
            End If
            xnlActionValues = actionXml.ChildNodes
            ' The array has one slot per child. With no children, Dim x(-1) gives an empty array,
            ' which clears the categories. For example, three category nodes fill indices 0 to 2.
            Dim strCategories(xnlActionValues.Count - 1) As String
            For iPropCt = 0 To xnlActionValues.Count - 1
               strCategories(iPropCt) = XMLDecode(xnlActionValues.Item(iPropCt).InnerText)
            Next
            ' The whole array is assigned in one call. Outlook's Categories property takes the
            ' complete set, not single additions.
            olRule.Actions.AssignToCategory.Categories = strCategories

         ElseIf (actionXml.Name = "ActionCCMessage") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.CC.Enabled = True
            End If

            ' Existing CC recipients are cleared first, so the saved list replaces the current one
            ' rather than adding to it.
            recRecipients = olRule.Actions.CC.Recipients
            iRecipientCount = recRecipients.Count
            ' Removal counts down because Recipients is 1-based and shifts on Remove. With 3
            ' recipients it removes 3, 2, 1, and every index stays valid.
            For iIndex = iRecipientCount To 1 Step -1
               recRecipients.Remove(iIndex)
            Next
            xnlTextValue = actionXml.ChildNodes

            ' The loop index is 1-based, but XmlNodeList is 0-based, hence iIndex - 1.
            For iIndex = 1 To xnlTextValue.Count
               xnRecipientNode = xnlTextValue(iIndex - 1)
               ' Node layout: the inner text is the display name, attribute 0 the address,
               ' attribute 1 the address type, and an optional attribute 2 a raw entry ID that is
               ' not XML-decoded.
               strFriendlyName = XMLDecode(xnRecipientNode.InnerText)
               strRecipientEMailAddress = XMLDecode(xnRecipientNode.Attributes.Item(0).InnerText)
               strDefaultAddressType = XMLDecode(xnRecipientNode.Attributes.Item(1).InnerText)
               strEntryId = ""
               If (xnRecipientNode.Attributes.Count >= 3) Then
                  strEntryId = xnRecipientNode.Attributes.Item(2).InnerText
               End If

               ' The recipient is added by display name first. Resolve succeeds only if Outlook's
               ' address books know that name.
               recRecipient = olRule.Actions.CC.Recipients.Add(strFriendlyName)
               recRecipient.Type = Outlook.OlMailRecipientType.olTo
               bResolved = recRecipient.Resolve()
               If Not bResolved Then

                  '  try getting the OutlookEntryID!
                  ' Otherwise does not resolve
                  ' Contact must be in the Outlook's default Contacts folder for
                  ' the GetAddressEntryFromID() method to work correctly.
                  If strEntryId <> "" Then
                     ' A bad or stale entry ID would raise an error. The lookup alone runs under
                     ' Resume Next, and the main handler is restored right after it.
                     On Error Resume Next
                     adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                     Call Err.Clear()
                     On Error GoTo PROC_ERR
                     ' A failed lookup leaves the variable unassigned. The check works only
                     ' because adeAddressEntry is reset to Nothing at the end of each attempt and
                     ' each iteration.
                     If Not (adeAddressEntry Is Nothing) Then
                        recRecipient.AddressEntry = adeAddressEntry
                     Else
                        Call WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & strFriendlyName & " with address " & strRecipientEMailAddress)
                     End If
                     ' Assigning an AddressEntry can resolve the recipient by itself, so Resolve
                     ' is called only if it has not.
                     If Not recRecipient.Resolved Then
                        bResolved = recRecipient.Resolve()
                     Else
                        bResolved = True
                     End If
                     adeAddressEntry = Nothing
                  End If
               End If

               If Not bResolved Then
                  ' Last fallback: a one-off entry ID built from the saved name, type and address,
                  ' which needs no address-book match. Errors here are not trapped locally and go
                  ' to PROC_ERR.
                  strEntryId = rdoSession.CreateOneOffEntryID(strFriendlyName, strDefaultAddressType, strRecipientEMailAddress)
                  adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                  recRecipient.AddressEntry = adeAddressEntry
                  recRecipient.Type = Outlook.OlMailRecipientType.olTo
               End If

               ' Final check. The resolved recipient's SMTP address is compared with the saved
               ' one. A mismatch is only logged; the recipient stays in the list.
               bResolved = False
               If Not (recRecipient Is Nothing) Then
                  If Not recRecipient.Resolved Then
                     bResolved = recRecipient.Resolve()
                  Else
                     bResolved = True
                  End If
                  If bResolved Then
                     strRecipientName = ""
                     smtp_address = ""
                     strAddressType = ""
                     strEmailAddress = ""
                     GetRecipientInformation(recRecipient, smtp_address, strRecipientName, strAddressType, strEmailAddress)
                     ' Under Option Compare Text, addresses that differ only in case count as
                     ' equal and raise no warning.
                     If Not smtp_address = strRecipientEMailAddress Then
                        Call WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & smtp_address & "' and '" & strRecipientEMailAddress & "'")
                        bResolved = False
                     End If
                  End If
               End If

               ' Clears the references so the next recipient's Is Nothing check starts from
               ' Nothing.
               adeAddressEntry = Nothing
               recRecipient = Nothing
            Next


         ElseIf (actionXml.Name = "ActionClearCategories") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.ClearCategories.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionCopyToFolder") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.CopyToFolder.Enabled = True
            End If
            xnlFolderPath = actionXml.ChildNodes
            ' The first child holds the destination folder path. FetchFolder turns it into a
            ' folder object in this session.
            strFolderLabel = XMLDecode(xnlFolderPath.Item(0).InnerText)
            fldDestination = FetchFolder(nmsMain, strFolderLabel)
            olRule.Actions.CopyToFolder.Folder = fldDestination
         ElseIf (actionXml.Name = "ActionCustomAction") Then
            ' Custom actions cannot be rebuilt here. Processing stops, leaving the rule partly
            ' restored.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionDefer") Then
            ' Same treatment as custom actions: flag failure and skip every later child.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionDelete") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               ' Only the enabled state is restored. This action has no further values in the
               ' node.
               olRule.Actions.Delete.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionDeletePermanently") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.DeletePermanently.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionDesktopAlert") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               ' Only the enabled state is restored for desktop alerts.
               olRule.Actions.DesktopAlert.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionFlagClear") Then
            ' Flag-related actions are not rebuilt. Processing stops at the first one.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionFlagColor") Then
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionFlagForActionInDays") Then
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionForward") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.Forward.Enabled = True
            End If

            ' Same rebuild as the CC branch, applied to the forward recipients: clear existing
            ' ones, then add each saved recipient.
            recRecipients = olRule.Actions.Forward.Recipients
            iRecipientCount = recRecipients.Count
            For iIndex = iRecipientCount To 1 Step -1
               recRecipients.Remove(iIndex)
            Next
            xnlTextValue = actionXml.ChildNodes

            ' Each child is one recipient, with the same attribute layout as in the CC branch.
            For iIndex = 1 To xnlTextValue.Count
               xnRecipientNode = xnlTextValue(iIndex - 1)
               strFriendlyName = XMLDecode(xnRecipientNode.InnerText)
               strRecipientEMailAddress = XMLDecode(xnRecipientNode.Attributes.Item(0).InnerText)
               strDefaultAddressType = XMLDecode(xnRecipientNode.Attributes.Item(1).InnerText)
               strEntryId = ""
               If (xnRecipientNode.Attributes.Count >= 3) Then
                  strEntryId = xnRecipientNode.Attributes.Item(2).InnerText
               End If

               recRecipient = olRule.Actions.Forward.Recipients.Add(strFriendlyName)
               recRecipient.Type = Outlook.OlMailRecipientType.olTo
               ' Resolve by name first. The entry-ID and one-off fallbacks follow only if this
               ' fails.
               bResolved = recRecipient.Resolve()
               If Not bResolved Then

                  '  try getting the OutlookEntryID!
                  ' Otherwise does not resolve
                  ' Contact must be in the Outlook's default Contacts folder for
                  ' the GetAddressEntryFromID() method to work correctly.
                  If strEntryId <> "" Then
                     ' The stored entry-ID lookup is shielded so a stale ID falls through to the
                     ' one-off entry ID instead of aborting the restore.
                     On Error Resume Next
                     adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                     Call Err.Clear()
                     On Error GoTo PROC_ERR
                     If Not (adeAddressEntry Is Nothing) Then
                        recRecipient.AddressEntry = adeAddressEntry
                     Else
                        Call WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & strFriendlyName & " with address " & strRecipientEMailAddress)
                     End If
                     If Not recRecipient.Resolved Then
                        bResolved = recRecipient.Resolve()
                     Else
                        bResolved = True
                     End If
                     adeAddressEntry = Nothing
                  End If
               End If

               If Not bResolved Then
                  ' The one-off entry ID guarantees an address entry even when neither the name
                  ' nor the stored ID resolves.
                  strEntryId = rdoSession.CreateOneOffEntryID(strFriendlyName, strDefaultAddressType, strRecipientEMailAddress)
                  adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                  recRecipient.AddressEntry = adeAddressEntry
                  recRecipient.Type = Outlook.OlMailRecipientType.olTo
               End If

               bResolved = False
               If Not (recRecipient Is Nothing) Then
                  If Not recRecipient.Resolved Then
                     bResolved = recRecipient.Resolve()
                  Else
                     bResolved = True
                  End If
                  If bResolved Then
                     strRecipientName = ""
                     smtp_address = ""
                     strAddressType = ""
                     strEmailAddress = ""
                     GetRecipientInformation(recRecipient, smtp_address, strRecipientName, strAddressType, strEmailAddress)
                     ' The mismatch is logged only. The forward recipient is kept as added.
                     If Not smtp_address = strRecipientEMailAddress Then
                        Call WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & smtp_address & "' and '" & strRecipientEMailAddress & "'")
                        bResolved = False
                     End If
                  End If
               End If

               adeAddressEntry = Nothing
               recRecipient = Nothing
            Next


         ElseIf (actionXml.Name = "ActionForwardAsAttachment") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.ForwardAsAttachment.Enabled = True
            End If

            ' Forward-as-attachment recipients are rebuilt with the same clear-then-add sequence.
            recRecipients = olRule.Actions.ForwardAsAttachment.Recipients
            iRecipientCount = recRecipients.Count
            ' Counting down keeps the 1-based indices valid while removing.
            For iIndex = iRecipientCount To 1 Step -1
               recRecipients.Remove(iIndex)
            Next
            xnlTextValue = actionXml.ChildNodes

            For iIndex = 1 To xnlTextValue.Count
               xnRecipientNode = xnlTextValue(iIndex - 1)
               strFriendlyName = XMLDecode(xnRecipientNode.InnerText)
               strRecipientEMailAddress = XMLDecode(xnRecipientNode.Attributes.Item(0).InnerText)
               strDefaultAddressType = XMLDecode(xnRecipientNode.Attributes.Item(1).InnerText)
               strEntryId = ""
               If (xnRecipientNode.Attributes.Count >= 3) Then
                  strEntryId = xnRecipientNode.Attributes.Item(2).InnerText
               End If

               recRecipient = olRule.Actions.ForwardAsAttachment.Recipients.Add(strFriendlyName)
               recRecipient.Type = Outlook.OlMailRecipientType.olTo
               ' Same three-stage resolution as the other recipient branches.
               bResolved = recRecipient.Resolve()
               If Not bResolved Then

                  '  try getting the OutlookEntryID!
                  ' Otherwise does not resolve
                  ' Contact must be in the Outlook's default Contacts folder for
                  ' the GetAddressEntryFromID() method to work correctly.
                  If strEntryId <> "" Then
                     ' Only the entry-ID lookup is allowed to fail silently.
                     On Error Resume Next
                     adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                     Call Err.Clear()
                     On Error GoTo PROC_ERR
                     If Not (adeAddressEntry Is Nothing) Then
                        recRecipient.AddressEntry = adeAddressEntry
                     Else
                        Call WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & strFriendlyName & " with address " & strRecipientEMailAddress)
                     End If
                     If Not recRecipient.Resolved Then
                        bResolved = recRecipient.Resolve()
                     Else
                        bResolved = True
                     End If
                     adeAddressEntry = Nothing
                  End If
               End If

               If Not bResolved Then
                  ' Fallback one-off entry ID from the saved name, type and address.
                  strEntryId = rdoSession.CreateOneOffEntryID(strFriendlyName, strDefaultAddressType, strRecipientEMailAddress)
                  adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                  recRecipient.AddressEntry = adeAddressEntry
                  recRecipient.Type = Outlook.OlMailRecipientType.olTo
               End If

               bResolved = False
               If Not (recRecipient Is Nothing) Then
                  If Not recRecipient.Resolved Then
                     bResolved = recRecipient.Resolve()
                  Else
                     bResolved = True
                  End If
                  If bResolved Then
                     strRecipientName = ""
                     smtp_address = ""
                     strAddressType = ""
                     strEmailAddress = ""
                     GetRecipientInformation(recRecipient, smtp_address, strRecipientName, strAddressType, strEmailAddress)
                     ' The SMTP check is reported, not enforced.
                     If Not smtp_address = strRecipientEMailAddress Then
                        Call WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & smtp_address & "' and '" & strRecipientEMailAddress & "'")
                        bResolved = False
                     End If
                  End If
               End If

               adeAddressEntry = Nothing
               recRecipient = Nothing
            Next
         ElseIf (actionXml.Name = "ActionImportance") Then
            ' Importance actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionMarkAsTask") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.MarkAsTask.Enabled = True
            End If
            xnlActionValues = actionXml.ChildNodes
            ' Child 0 is the interval text, converted by FetchMarkInterval. Child 1 is the flag
            ' text, used without XML decoding.
            strMarkInterval = xnlActionValues.Item(0).InnerText
            olInterval = FetchMarkInterval(nmsMain, strMarkInterval)
            olRule.Actions.MarkAsTask.MarkInterval = olInterval
            strFlagTo = xnlActionValues.Item(1).InnerText
            olRule.Actions.MarkAsTask.FlagTo = strFlagTo
         ElseIf (actionXml.Name = "ActionMarkRead") Then
            ' Mark-as-read is not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionMoveToFolder") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.MoveToFolder.Enabled = True
            End If
            xnlFolderPath = actionXml.ChildNodes
            strFolderLabel = XMLDecode(xnlFolderPath.Item(0).InnerText)
            ' "Unknown" (any case) stands for a folder that could not be identified. It marks the
            ' restore incomplete but, unlike unsupported types, does not stop the loop, so later
            ' actions are still applied.
            If strFolderLabel = "Unknown" Then
               allActionsRestored = False
            Else
               fldDestination = FetchFolder(nmsMain, strFolderLabel)
               olRule.Actions.MoveToFolder.Folder = fldDestination
            End If

         ElseIf (actionXml.Name = "ActionNewItemAlert") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.NewItemAlert.Enabled = True
            End If
            xnlTextValue = actionXml.ChildNodes
            ' The first child holds the alert text, XML-decoded before it is assigned.
            strNewItemAlert = XMLDecode(xnlTextValue.Item(0).InnerText)
            olRule.Actions.NewItemAlert.Text = strNewItemAlert
         ElseIf (actionXml.Name = "ActionNotifyDelivery") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               ' Only the enabled state is restored for delivery notification.
               olRule.Actions.NotifyDelivery.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionNotifyRead") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               ' Only the enabled state is restored for read notification.
               olRule.Actions.NotifyRead.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionPlaysound") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.PlaySound.Enabled = True
            End If
            xnlActionValues = actionXml.ChildNodes
            ' The first child holds the sound file path.
            strFileName = XMLDecode(xnlActionValues.Item(0).InnerText)
            ' The path must exist on this machine. If it does not, the file path is left unset and
            ' the restore is marked incomplete, but the loop continues.
            If My.Computer.FileSystem.FileExists(strFileName) Then
               olRule.Actions.PlaySound.FilePath = strFileName
            Else
               allActionsRestored = False
            End If
         ElseIf (actionXml.Name = "ActionPrint") Then
            ' Print actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionRedirect") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               olRule.Actions.Redirect.Enabled = True
            End If

            ' Redirect recipients are rebuilt with the same clear-then-add sequence as CC and
            ' forward.
            recRecipients = olRule.Actions.Redirect.Recipients
            iRecipientCount = recRecipients.Count
            For iIndex = iRecipientCount To 1 Step -1
               recRecipients.Remove(iIndex)
            Next
            xnlTextValue = actionXml.ChildNodes

            ' One recipient per child node, read 0-based through iIndex - 1.
            For iIndex = 1 To xnlTextValue.Count
               xnRecipientNode = xnlTextValue(iIndex - 1)
               strFriendlyName = XMLDecode(xnRecipientNode.InnerText)
               strRecipientEMailAddress = XMLDecode(xnRecipientNode.Attributes.Item(0).InnerText)
               strDefaultAddressType = XMLDecode(xnRecipientNode.Attributes.Item(1).InnerText)
               strEntryId = ""
               If (xnRecipientNode.Attributes.Count >= 3) Then
                  strEntryId = xnRecipientNode.Attributes.Item(2).InnerText
               End If

               recRecipient = olRule.Actions.Redirect.Recipients.Add(strFriendlyName)
               recRecipient.Type = Outlook.OlMailRecipientType.olTo
               ' Resolve by name first, then stored entry ID, then one-off entry ID.
               bResolved = recRecipient.Resolve()
               If Not bResolved Then

                  '  try getting the OutlookEntryID!
                  ' Otherwise does not resolve
                  ' Contact must be in the Outlook's default Contacts folder for
                  ' the GetAddressEntryFromID() method to work correctly.
                  If strEntryId <> "" Then
                     ' Only the entry-ID lookup runs with errors suppressed.
                     On Error Resume Next
                     adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                     Call Err.Clear()
                     On Error GoTo PROC_ERR
                     If Not (adeAddressEntry Is Nothing) Then
                        recRecipient.AddressEntry = adeAddressEntry
                     Else
                        Call WriteToLog("RestoreActionsFromNode", "Warning: Failed to resolve " & strFriendlyName & " with address " & strRecipientEMailAddress)
                     End If
                     If Not recRecipient.Resolved Then
                        bResolved = recRecipient.Resolve()
                     Else
                        bResolved = True
                     End If
                     adeAddressEntry = Nothing
                  End If
               End If

               If Not bResolved Then
                  ' Fallback address entry built from the saved values, so an unresolvable name
                  ' still gets an address.
                  strEntryId = rdoSession.CreateOneOffEntryID(strFriendlyName, strDefaultAddressType, strRecipientEMailAddress)
                  adeAddressEntry = nmsMain.GetAddressEntryFromID(strEntryId)
                  recRecipient.AddressEntry = adeAddressEntry
                  recRecipient.Type = Outlook.OlMailRecipientType.olTo
               End If

               bResolved = False
               If Not (recRecipient Is Nothing) Then
                  If Not recRecipient.Resolved Then
                     bResolved = recRecipient.Resolve()
                  Else
                     bResolved = True
                  End If
                  If bResolved Then
                     strRecipientName = ""
                     smtp_address = ""
                     strAddressType = ""
                     strEmailAddress = ""
                     GetRecipientInformation(recRecipient, smtp_address, strRecipientName, strAddressType, strEmailAddress)
                     ' The SMTP comparison is case-insensitive and only logs on mismatch.
                     If Not smtp_address = strRecipientEMailAddress Then
                        Call WriteToLog("RestoreConditionsFromNode", "Warning: SMTP recipient mismatch on '" & smtp_address & "' and '" & strRecipientEMailAddress & "'")
                        bResolved = False
                     End If
                  End If
               End If

               adeAddressEntry = Nothing
               recRecipient = Nothing
            Next
         ElseIf (actionXml.Name = "ActionRunScript") Then
            ' Script actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionSensitivity") Then
            ' Sensitivity actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionServerReply") Then
            ' Server-reply actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionStartApplication") Then
            ' Start-application actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         ElseIf (actionXml.Name = "ActionStop") Then
            strPropValue = actionXml.Attributes.Item(0).InnerText
            If strPropValue = "True" Then
               ' Only the enabled state is restored for the stop-processing action.
               olRule.Actions.Stop.Enabled = True
            End If
         ElseIf (actionXml.Name = "ActionTemplate") Then
            ' Template actions are not rebuilt. Processing stops here.
            allActionsRestored = False
            Exit For
         Else
            ' Unknown element names are logged and skipped. They do not clear allActionsRestored.
            Call WriteToLog("RestoreActionsFromNode", "Unrecognized Action: " & actionXml.Name)
         End If
      Next

      ' Releases the session references once the loop ends, whether it finished or stopped early.
      rdoSession = Nothing
      nmsMain = Nothing

      ' Returns the same value left in the ByRef flag.
      RestoreActionsFromNode = allActionsRestored
      ' Exit Function keeps a normal run from falling into the error handler below.
      Exit Function

' On any untrapped error, the handler shows a message with the error text and returns False.
' Actions already applied to olRule are not undone.
PROC_ERR:
      Call CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,
                  MsgBoxResult.Ok,
                  "PowerRulesManager.CPowerRule.RestoreActionsFromNode")
   End Function


End Class
