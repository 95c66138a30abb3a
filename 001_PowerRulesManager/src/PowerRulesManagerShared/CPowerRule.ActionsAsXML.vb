' Serializes the actions of the Outlook rule held in m_olRule into an XML string so the rule's
' behaviour can be stored or compared as text. ActionsAsXML walks the rule's Actions collection
' once and keeps only actions that report Enabled. For each one it appends a fixed element chosen
' by ActionType, adding child data elements for categories, recipients, folders, alert text, sound
' file or task flag settings. Recipient details come from GetRecipientInformation and text values
' go through XMLEncode. Any runtime error shows a message box and yields an empty string instead
' of partial XML.
Imports Microsoft.Office.Interop.Outlook



Imports ElnetoInterfaceEngine
Imports ElnetoShared

Imports C1.Win.C1Input


Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
   Implements Rule

   'store the outlook rule object to create the CPowerRule from it


   Public Function ActionsAsXML() As String
      ' Any failure inside the method, including a COM call on a missing or unsupported action
      ' object, jumps to errLabel, so callers receive either the complete document or an empty
      ' string, never a truncated one.
      On Error GoTo errLabel

      Dim sXML As String = ""
      Dim sData As String = ""
      ' Accumulator for the whole result. Every element added below is prefixed with vbCrLf, so
      ' each element sits on its own line, with two spaces of indent for action elements and four
      ' for their data children.
      Dim l_sXMLCollection As String = "<Actions>"

      Dim i As Integer
      Dim j As Integer
      Dim k As Integer
      Dim l_sName As String
      Dim l_sAddress As String
      Dim l_sRecipType As String
      Dim l_sAddrEntryId As String

      ' Inside this block, a leading dot in the nested With statements (.AssignToCategory, .CC,
      ' .Forward and so on) resolves to the typed properties of the rule's Actions collection, not
      ' to l_olAction. ActionType on the loop item only picks the branch, and the details are read
      ' from the collection's matching action object.
      With m_olRule.Actions
         ' The action count is held in the string l_sName and turned back into an Integer on the
         ' next lines. l_sName is then reused as a per-recipient scratch value inside the loop.
         l_sName = .Count
         sData = ""

         Dim l_olAction As RuleAction

         Dim l_cntI As Integer = CInt(l_sName)
         ' Outlook collections are 1-based, so the loop runs from 1 to Count. When a rule has no
         ' actions the loop body never runs and the result is just "<Actions>" and "</Actions>" on
         ' separate lines.
         For i = 1 To l_cntI

            ' The four recipient scratch values are cleared once per action, not once per
            ' recipient. Inside a recipient loop each value shown comes from whatever
            ' GetRecipientInformation leaves in the variable for that recipient.
            l_sName = ""
            l_sAddress = ""
            l_sRecipType = ""
            l_sAddrEntryId = ""

            l_olAction = .Item(i)
            ' Disabled actions produce no element at all, so the output lists only active
            ' behaviour. Element attributes are therefore always Enabled="True".
            If (l_olAction.Enabled) Then

               'here's the main place not covered by .Enabled check
               '    be sure to explicitly check for enabled on each type
               If (l_olAction.ActionType = OlRuleActionType.olRuleActionAssignToCategory) Then   '2
                  With .AssignToCategory
                     If (.Enabled) Then
                        ' If Categories holds no entries, the inner loop is skipped and only the
                        ' opening and closing ActionAssignToCategory tags are written.
                        Dim l_slaCats() As String = .Categories
                        sData = "  <ActionAssignToCategory Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData
                        ' Category elements are numbered from 0 because the array is 0-based. Two
                        ' categories give ActionAssignToCategoryData0 and
                        ' ActionAssignToCategoryData1.
                        For k = 0 To l_slaCats.Length - 1
                           sData = "    <ActionAssignToCategoryData" & k & ">" & "<![CDATA[" & XMLEncode(l_slaCats(k)) & "]]>" & "</ActionAssignToCategoryData" & k & ">"
                           l_sXMLCollection &= vbCrLf & sData
                        Next k
                        sData = "  </ActionAssignToCategory>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionCcMessage) Then     '27
                  With .CC
                     If (.Enabled) Then
                        sData = "  <ActionCCMessage Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        Dim l_olRecips As Recipients
                        Dim l_olRecip As Recipient

                        ' Recipient entries are numbered from 1, following the collection index. A
                        ' CC action to two people yields ActionCCMessageData1 and
                        ' ActionCCMessageData2, each with smtpAddress, recipType and addrEntryId
                        ' attributes.
                        l_olRecips = .Recipients
                        Dim l_cntJ As Integer = l_olRecips.Count
                        For j = 1 To l_cntJ
                           l_olRecip = l_olRecips.Item(j)
                           ' The four variables are passed so that GetRecipientInformation can
                           ' fill them. The element built on the next line reads their values
                           ' after the call: l_sName goes into the smtpAddress attribute, and
                           ' l_sAddress becomes the element text.
                           GetRecipientInformation(l_olRecip, l_sName, l_sAddress, l_sRecipType, l_sAddrEntryId)
                           sData = "    <ActionCCMessageData" & j &
                                   " smtpAddress=""" & XMLEncode(l_sName) & """ recipType=""" & XMLEncode(l_sRecipType) & """ addrEntryId=""" & l_sAddrEntryId & """>" &
                                   XMLEncode(l_sAddress) & "</ActionCCMessageData" & j & ">"
                           l_sXMLCollection &= vbCrLf & sData
                        Next j

                        sData = "  </ActionCCMessage>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionClearCategories) Then     '30
                  With .ClearCategories
                     If (.Enabled) Then
                        sData = "  <ActionClearCategories Enabled=""True""></ActionClearCategories>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionCopyToFolder) Then   '5
                  With .CopyToFolder
                     If (.Enabled) Then
                        sData = "  <ActionCopyToFolder Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        ' A rule whose target folder cannot be resolved still produces a
                        ' well-formed element, with the literal text Unknown in place of a folder
                        ' path.
                        Dim l_olFolder As MAPIFolder = .Folder
                        If (l_olFolder Is Nothing) Then
                           sData = "    <ActionCopyToFolderData>Unknown</ActionCopyToFolderData>"
                        Else
                           sData = "    <ActionCopyToFolderData>" & "<![CDATA[" & XMLEncode(l_olFolder.FolderPath) & "]]>" & "</ActionCopyToFolderData>"
                        End If
                        l_sXMLCollection &= vbCrLf & sData

                        sData = "  </ActionCopyToFolder>"
                        l_sXMLCollection &= vbCrLf & sData
                        ' Drops the local reference to the COM folder object once its path has
                        ' been copied into the string.
                        l_olFolder = Nothing
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionCustomAction) Then     '22
                  ' For this type and the other fixed one-line elements in this chain, the only
                  ' check made is the outer l_olAction.Enabled. No settings of the action are
                  ' written, so the XML records that the action exists but not its parameters.
                  sData = "  <ActionCustomAction Enabled=""True""></ActionCustomAction>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionDefer) Then     '28
                  sData = "  <ActionDefer Enabled=""True""></ActionDefer>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionDelete) Then     '3
                  With .Delete
                     If (.Enabled) Then
                        sData = "  <ActionDelete Enabled=""True""></ActionDelete>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionDeletePermanently) Then     '4
                  With .DeletePermanently
                     If (.Enabled) Then
                        sData = "  <ActionDeletePermanently Enabled=""True""></ActionDeletePermanently>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionDesktopAlert) Then     '24
                  With .DesktopAlert
                     If (.Enabled) Then
                        sData = "  <ActionDesktopAlert Enabled=""True""></ActionDesktopAlert>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionFlagClear) Then     '13
                  sData = "  <ActionFlagClear Enabled=""True""></ActionFlagClear>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionFlagColor) Then     '12
                  sData = "  <ActionFlagColor Enabled=""True""></ActionFlagColor>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionFlagForActionInDays) Then     '11
                  sData = "  <ActionFlagForActionInDays Enabled=""True""></ActionFlagForActionInDays>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionForward) Then     '6
                  ' Forward, ForwardAsAttachment and Redirect use the same recipient layout as the
                  ' CC branch. Only the element names differ, so a reader can parse all four with
                  ' one routine keyed on the name prefix.
                  With .Forward
                     If (.Enabled) Then
                        sData = "  <ActionForward Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        Dim l_olRecips As Recipients
                        Dim l_olRecip As Recipient

                        l_olRecips = .Recipients
                        Dim l_cntJ As Integer = l_olRecips.Count
                        For j = 1 To l_cntJ
                           l_olRecip = l_olRecips.Item(j)
                           GetRecipientInformation(l_olRecip, l_sName, l_sAddress, l_sRecipType, l_sAddrEntryId)
                           sData = "    <ActionForwardData" & j &
                                   " smtpAddress=""" & XMLEncode(l_sName) & """ recipType=""" & XMLEncode(l_sRecipType) & """ addrEntryId=""" & l_sAddrEntryId & """>" &
                                   XMLEncode(l_sAddress) & "</ActionForwardData" & j & ">"
                           l_sXMLCollection &= vbCrLf & sData
                        Next j

                        sData = "  </ActionForward>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionForwardAsAttachment) Then     '7
                  With .ForwardAsAttachment
                     If (.Enabled) Then
                        sData = "  <ActionForwardAsAttachment Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        Dim l_olRecips As Recipients
                        Dim l_olRecip As Recipient

                        l_olRecips = .Recipients
                        Dim l_cntJ As Integer = l_olRecips.Count
                        For j = 1 To l_cntJ
                           l_olRecip = l_olRecips.Item(j)
                           GetRecipientInformation(l_olRecip, l_sName, l_sAddress, l_sRecipType, l_sAddrEntryId)
                           sData = "    <ActionForwardAsAttachmentData" & j &
                                   " smtpAddress=""" & XMLEncode(l_sName) & """ recipType=""" & XMLEncode(l_sRecipType) & """ addrEntryId=""" & l_sAddrEntryId & """>" &
                                   XMLEncode(l_sAddress) & "</ActionForwardAsAttachmentData" & j & ">"
                           l_sXMLCollection &= vbCrLf & sData
                        Next j

                        sData = "  </ActionForwardAsAttachment>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionImportance) Then     '14
                  sData = "  <ActionImportance Enabled=""True""></ActionImportance>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionMarkAsTask) Then     '29
                  With .MarkAsTask
                     If (.Enabled) Then
                        sData = "  <ActionMarkAsTask Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        'mark interval
                        sData = "    <ActionMarkAsTaskMarkIntervalData>" & "<![CDATA[" & XMLEncode(.MarkInterval.ToString) & "]]>" & "</ActionMarkAsTaskMarkIntervalData>"
                        l_sXMLCollection &= vbCrLf & sData
                        'flag to
                        sData = "    <ActionMarkAsTaskFlagToData>" & "<![CDATA[" & XMLEncode(.FlagTo) & "]]>" & "</ActionMarkAsTaskFlagToData>"
                        l_sXMLCollection &= vbCrLf & sData

                        sData = "  </ActionMarkAsTask>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionMarkRead) Then     '19
                  sData = "  <ActionMarkRead Enabled=""True""></ActionMarkRead>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionMoveToFolder) Then     '1
                  With .MoveToFolder
                     If (.Enabled) Then
                        sData = "  <ActionMoveToFolder Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        Dim l_olFolder As MAPIFolder = .Folder
                        If (l_olFolder Is Nothing) Then
                           sData = "    <ActionMoveToFolderData>Unknown</ActionMoveToFolderData>"
                        Else
                           sData = "    <ActionMoveToFolderData>" & "<![CDATA[" & XMLEncode(l_olFolder.FolderPath) & "]]>" & "</ActionMoveToFolderData>"
                        End If
                        l_sXMLCollection &= vbCrLf & sData

                        sData = "  </ActionMoveToFolder>"
                        l_sXMLCollection &= vbCrLf & sData
                        l_olFolder = Nothing
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionNewItemAlert) Then     '23
                  With .NewItemAlert
                     If (.Enabled) Then
                        sData = "  <ActionNewItemAlert Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        ' Holds the alert text that the new-item alert action displays, wrapped in
                        ' CDATA like the other free-text values.
                        sData = "    <ActionNewItemAlertData>" & "<![CDATA[" & XMLEncode(.Text) & "]]>" & "</ActionNewItemAlertData>"
                        l_sXMLCollection &= vbCrLf & sData

                        sData = "  </ActionNewItemAlert>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionNotifyDelivery) Then     '26
                  With .NotifyDelivery
                     If (.Enabled) Then
                        sData = "  <ActionNotifyDelivery Enabled=""True""></ActionNotifyDelivery>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionNotifyRead) Then     '25
                  With .NotifyRead
                     If (.Enabled) Then
                        sData = "  <ActionNotifyRead Enabled=""True""></ActionNotifyRead>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionPlaySound) Then     '17
                  With .PlaySound
                     If (.Enabled) Then
                        sData = "  <ActionPlaySound Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        ' The sound file path is written through XMLEncode but, unlike folder
                        ' paths and category names, it is not wrapped in CDATA.
                        sData = "    <ActionPlaySoundFileNameData>" & XMLEncode(.FilePath) & "</ActionPlaySoundFileNameData>"
                        l_sXMLCollection &= vbCrLf & sData

                        sData = "  </ActionPlaySound>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionPrint) Then     '16
                  sData = "  <ActionPrint Enabled=""True""></ActionPrint>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionRedirect) Then     '8
                  With .Redirect
                     If (.Enabled) Then
                        sData = "  <ActionRedirect Enabled=""True"">"
                        l_sXMLCollection &= vbCrLf & sData

                        Dim l_olRecips As Recipients
                        Dim l_olRecip As Recipient

                        l_olRecips = .Recipients
                        Dim l_cntJ As Integer = l_olRecips.Count
                        For j = 1 To l_cntJ
                           l_olRecip = l_olRecips.Item(j)
                           GetRecipientInformation(l_olRecip, l_sName, l_sAddress, l_sRecipType, l_sAddrEntryId)
                           sData = "    <ActionRedirectData" & j &
                                   " smtpAddress=""" & XMLEncode(l_sName) & """ recipType=""" & XMLEncode(l_sRecipType) & """ addrEntryId=""" & l_sAddrEntryId & """>" &
                                   XMLEncode(l_sAddress) & "</ActionRedirectData" & j & ">"
                           l_sXMLCollection &= vbCrLf & sData
                        Next j

                        sData = "  </ActionRedirect>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionRunScript) Then     '20
                  sData = "  <ActionRunScript Enabled=""True""></ActionRunScript>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionSensitivity) Then     '15
                  sData = "  <ActionSensitivity Enabled=""True""></ActionSensitivity>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionServerReply) Then     '9
                  sData = "  <ActionServerReply Enabled=""True""></ActionServerReply>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionStartApplication) Then     '18
                  sData = "  <ActionStartApplication Enabled=""True""></ActionStartApplication>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionStop) Then     '21
                  With .Stop
                     If (.Enabled) Then
                        sData = "  <ActionStop Enabled=""True""></ActionStop>"
                        l_sXMLCollection &= vbCrLf & sData
                     End If
                  End With
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionTemplate) Then     '10
                  sData = "  <ActionTemplate Enabled=""True""></ActionTemplate>"
                  l_sXMLCollection &= vbCrLf & sData
               ElseIf (l_olAction.ActionType = OlRuleActionType.olRuleActionUnknown) Then     '0
                  'do nothing, don't know what to do
               End If

            End If
         Next i
      End With


      ' The closing tag is followed by a line break. A rule with one enabled Delete action
      ' therefore gives "<Actions>", "  <ActionDelete Enabled="True"></ActionDelete>" and
      ' "</Actions>", each ending in CRLF.
      l_sXMLCollection &= vbCrLf & "</Actions>" & vbCrLf

      ' Returning here keeps the success path from falling through into the error handler below.
      Return l_sXMLCollection

errLabel:
      ' The message box names the method so a user report can be traced to this serializer.
      ' Err.Description carries the COM or runtime error text.
      YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.ActionsAsXML")
      ' An empty string is the failure signal, distinct from the minimal "<Actions>…</Actions>"
      ' result produced by a rule that has no enabled actions.
      Return ""
   End Function


End Class
End Namespace
