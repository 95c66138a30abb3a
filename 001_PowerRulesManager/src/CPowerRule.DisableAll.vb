' Switches off parts of the Outlook rule held in m_olRule, and checks whether a named store is
' open in the session. Three private routines clear every exception, condition and action that
' they list by setting each one's Enabled flag to False. DisableException does the same for one
' exception, chosen by its OlRuleConditionType value. StoreIsPresent fills the shared
' m_storeNamesList cache from the namespace's stores on its first call, then matches each
' requested name against that cache.
Option Compare Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports ElnetoShared.CYSUtil
Imports ElnetoShared.CAppUtil

Partial Public Class CPowerRule
    Implements Rule

#Region "Private Variable"


#End Region

#Region "Outlook Rule Condition"

    ''' <summary>
    ''' Disables all (not IsLocalExists) exceptions in the rule
    ''' </summary>
    ''' <remarks>all rule exceptions are removed from the rule (set .Enabled to false)</remarks>
    Private Sub DisableAllExceptions()

        ' Only the Enabled flag of each exception changes; nothing is removed from
        ' m_olRule.Exceptions.
        m_olRule.Exceptions.Account.Enabled = False
        m_olRule.Exceptions.AnyCategory.Enabled = False
        m_olRule.Exceptions.Body.Enabled = False


        m_olRule.Exceptions.BodyOrSubject.Enabled = False
        m_olRule.Exceptions.Category.Enabled = False
        m_olRule.Exceptions.CC.Enabled = False

        m_olRule.Exceptions.FormName.Enabled = False
        m_olRule.Exceptions.From.Enabled = False
        m_olRule.Exceptions.FromAnyRSSFeed.Enabled = False
        m_olRule.Exceptions.HasAttachment.Enabled = False
        m_olRule.Exceptions.Importance.Enabled = False
        m_olRule.Exceptions.OnLocalMachine.Enabled = False
        m_olRule.Exceptions.MeetingInviteOrUpdate.Enabled = False
        m_olRule.Exceptions.MessageHeader.Enabled = False
        m_olRule.Exceptions.NotTo.Enabled = False
        m_olRule.Exceptions.OnlyToMe.Enabled = False
        m_olRule.Exceptions.OnOtherMachine.Enabled = False
        m_olRule.Exceptions.RecipientAddress.Enabled = False

        m_olRule.Exceptions.SenderAddress.Enabled = False
        m_olRule.Exceptions.SenderInAddressList.Enabled = False
        m_olRule.Exceptions.SentTo.Enabled = False
        m_olRule.Exceptions.Subject.Enabled = False
        m_olRule.Exceptions.ToMe.Enabled = False
        m_olRule.Exceptions.ToOrCc.Enabled = False

    End Sub


    ''' <summary>
    ''' Disables all (not IsLocalExists) conditions in the rule
    ''' </summary>
    ''' <remarks>all rule conditions are removed from the rule (set .Enabled to false)</remarks>
    Private Sub DisableAllConditions()
        ' Same sequence as DisableAllExceptions, applied to m_olRule.Conditions, so the two lists
        ' should be kept in step when either is edited.
        m_olRule.Conditions.Account.Enabled = False
        m_olRule.Conditions.AnyCategory.Enabled = False
        m_olRule.Conditions.Body.Enabled = False


        m_olRule.Conditions.BodyOrSubject.Enabled = False
        m_olRule.Conditions.Category.Enabled = False
        m_olRule.Conditions.CC.Enabled = False

        m_olRule.Conditions.FormName.Enabled = False
        m_olRule.Conditions.From.Enabled = False
        m_olRule.Conditions.FromAnyRSSFeed.Enabled = False
        m_olRule.Conditions.HasAttachment.Enabled = False
        m_olRule.Conditions.Importance.Enabled = False
        m_olRule.Conditions.OnLocalMachine.Enabled = False
        m_olRule.Conditions.MeetingInviteOrUpdate.Enabled = False
        m_olRule.Conditions.MessageHeader.Enabled = False
        m_olRule.Conditions.NotTo.Enabled = False
        m_olRule.Conditions.OnlyToMe.Enabled = False
        m_olRule.Conditions.OnOtherMachine.Enabled = False
        m_olRule.Conditions.RecipientAddress.Enabled = False

        m_olRule.Conditions.SenderAddress.Enabled = False
        m_olRule.Conditions.SenderInAddressList.Enabled = False
        m_olRule.Conditions.SentTo.Enabled = False
        m_olRule.Conditions.Subject.Enabled = False
        m_olRule.Conditions.ToMe.Enabled = False
        m_olRule.Conditions.ToOrCc.Enabled = False
    End Sub


#End Region

#Region "Outlook Rule Action"
    ''' <summary>
    ''' Disables all actions in the rule
    ''' </summary>
    ''' <remarks>all rule actions are removed from the rule (set .Enabled to false)</remarks>
    Private Sub DisableAllActions()

        ' Stop is in the list too, so after this routine the rule no longer halts processing of
        ' later rules until Stop is enabled again.
        m_olRule.Actions.AssignToCategory.Enabled = False
        m_olRule.Actions.CC.Enabled = False
        m_olRule.Actions.ClearCategories.Enabled = False

        m_olRule.Actions.CopyToFolder.Enabled = False
        m_olRule.Actions.Delete.Enabled = False
        m_olRule.Actions.DeletePermanently.Enabled = False
        m_olRule.Actions.DesktopAlert.Enabled = False
        m_olRule.Actions.Forward.Enabled = False
        m_olRule.Actions.ForwardAsAttachment.Enabled = False
        m_olRule.Actions.MarkAsTask.Enabled = False
        m_olRule.Actions.MoveToFolder.Enabled = False
        m_olRule.Actions.NewItemAlert.Enabled = False
        m_olRule.Actions.NotifyDelivery.Enabled = False
        m_olRule.Actions.NotifyRead.Enabled = False
        m_olRule.Actions.PlaySound.Enabled = False
        m_olRule.Actions.Redirect.Enabled = False
        m_olRule.Actions.Stop.Enabled = False

    End Sub
#End Region

    ''' <summary>
    ''' Disables the specified exception in the rule
    ''' </summary>
    ''' <param name="exceptionToDisable">OlRuleConditionType enumeration specified which rule condition
    ''' should be disabled</param>
    ''' <returns>returns a Boolean value (always False)</returns>
    ''' <remarks>the row specified is set to Enabled = false</remarks>
    Public Function DisableException(ByVal exceptionToDisable As OlRuleConditionType) As Boolean

        ' Maps each OlRuleConditionType to the matching exception property. No value is ever
        ' assigned to the function name, so it returns the Boolean default False in every case.
        Select Case exceptionToDisable
            Case OlRuleConditionType.olConditionAccount
                m_olRule.Exceptions.Account.Enabled = False

            Case OlRuleConditionType.olConditionAnyCategory
                m_olRule.Exceptions.AnyCategory.Enabled = False
            Case OlRuleConditionType.olConditionBody
                m_olRule.Exceptions.Body.Enabled = False
            Case OlRuleConditionType.olConditionBodyOrSubject
                m_olRule.Exceptions.BodyOrSubject.Enabled = False
            Case OlRuleConditionType.olConditionCategory
                m_olRule.Exceptions.Category.Enabled = False
            Case OlRuleConditionType.olConditionCc
                m_olRule.Exceptions.CC.Enabled = False
            ' DateRange and Flag have empty bodies, as do OOF, Property, Sensitivity, SizeRange
            ' and Unknown below, so those values leave the rule unchanged; a VB Case never falls
            ' into the next Case.
            Case OlRuleConditionType.olConditionDateRange
            Case OlRuleConditionType.olConditionFlag
            Case OlRuleConditionType.olConditionFormName
                m_olRule.Exceptions.FormName.Enabled = False
            Case OlRuleConditionType.olConditionFrom
                m_olRule.Exceptions.From.Enabled = False
            Case OlRuleConditionType.olConditionFromAnyRssFeed
                m_olRule.Exceptions.FromAnyRSSFeed.Enabled = False
            Case OlRuleConditionType.olConditionHasAttachment
                m_olRule.Exceptions.HasAttachment.Enabled = False
            Case OlRuleConditionType.olConditionImportance
                m_olRule.Exceptions.Importance.Enabled = False
            Case OlRuleConditionType.olConditionLocalMachineOnly
                m_olRule.Exceptions.OnLocalMachine.Enabled = False
            Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                m_olRule.Exceptions.MeetingInviteOrUpdate.Enabled = False
            Case OlRuleConditionType.olConditionMessageHeader
                m_olRule.Exceptions.MessageHeader.Enabled = False

            Case OlRuleConditionType.olConditionNotTo
                m_olRule.Exceptions.NotTo.Enabled = False
            Case OlRuleConditionType.olConditionOnlyToMe
                m_olRule.Exceptions.OnlyToMe.Enabled = False
            Case OlRuleConditionType.olConditionOOF
            Case OlRuleConditionType.olConditionOtherMachine
                m_olRule.Exceptions.OnOtherMachine.Enabled = False
            Case OlRuleConditionType.olConditionProperty
            Case OlRuleConditionType.olConditionRecipientAddress
                m_olRule.Exceptions.RecipientAddress.Enabled = False
            Case OlRuleConditionType.olConditionSenderAddress
                m_olRule.Exceptions.SenderAddress.Enabled = False
            ' olConditionSenderInAddressBook is paired with the SenderInAddressList property.
            Case OlRuleConditionType.olConditionSenderInAddressBook
                m_olRule.Exceptions.SenderInAddressList.Enabled = False
            Case OlRuleConditionType.olConditionSensitivity
            Case OlRuleConditionType.olConditionSentTo
                m_olRule.Exceptions.SentTo.Enabled = False
            Case OlRuleConditionType.olConditionSizeRange
            Case OlRuleConditionType.olConditionSubject
                m_olRule.Exceptions.Subject.Enabled = False
            ' olConditionTo is paired with the ToMe property.
            Case OlRuleConditionType.olConditionTo
                m_olRule.Exceptions.ToMe.Enabled = False
            Case OlRuleConditionType.olConditionToOrCc
                m_olRule.Exceptions.ToOrCc.Enabled = False
            Case OlRuleConditionType.olConditionUnknown

        End Select

    End Function

    ''' <summary>
    ''' Test to see if Store Name specific is present on the machine
    ''' </summary>
    ''' <param name="olNamespace">Outlook Namespace Object</param>
    ''' <param name="storeName">Display Name of the Store Name property</param>
    ''' <returns>returns true if present false otherwise</returns>
    ''' <remarks></remarks>
    Private Function StoreIsPresent(ByVal olNamespace As [NameSpace], ByVal storeName As String) As Boolean
        ' Any failure, including a Nothing storeName reaching StartsWith, jumps to ErrHandler,
        ' which shows a message and ends the function.
        On Error GoTo ErrHandler
        Dim currStoreDisplayName As String
        Dim currStore As Store
        Dim tmpStoreDisplayName As String
        Dim olStores As Stores

        ' Gives the result a known value before any work, so every exit that does not return True
        ' yields False.
        StoreIsPresent = False
        Dim idx As Integer
        'populate the list of stores if not already performed
        If m_storeNamesList Is Nothing Then
            ' The cache is built only on the first call. On later calls the olNamespace argument
            ' is not read, and stores added or removed after that call are not seen.
            m_storeNamesList = New Collection
            olStores = olNamespace.Stores
            ' Stores and Collection are both 1-based, so idx runs from 1 to Count inclusive.
            For idx = 1 To olStores.Count
                currStore = olStores.Item(idx)
                currStoreDisplayName = currStore.DisplayName

                If currStoreDisplayName.StartsWith("\\") Then
                    ' Replace removes every "\\" pair, not only the leading one. For example,
                    ' "\\srv\box" becomes "srv\box" and "\\a\\b" becomes "ab".
                    currStoreDisplayName = currStoreDisplayName.Replace("\\", "")
                End If

                m_storeNamesList.Add(currStoreDisplayName)

                ' Drops the local reference to this store object before the next pass.
                currStore = Nothing
            Next idx

            ' The collection reference is dropped once the names are copied; only the strings in
            ' m_storeNamesList are kept.
            olStores = Nothing
        End If

        ' Works on a copy so that storeName itself is not altered by the normalization below.
        tmpStoreDisplayName = storeName

        If tmpStoreDisplayName.StartsWith("\\") Then
            ' Uses the same normalization as the cached names, so "\\Mailbox" and "Mailbox"
            ' compare as equal.
            tmpStoreDisplayName = tmpStoreDisplayName.Replace("\\", "")
        End If

        For idx = 1 To m_storeNamesList.Count
            ' Cache entries are stored as Object in the Collection, so each one is converted back
            ' with CStr.
            currStoreDisplayName = CStr(m_storeNamesList.Item(idx))
            ' Matching ignores case under the current culture, so "mailbox" matches a cached
            ' "Mailbox". The first hit returns True at once.
            If currStoreDisplayName.Equals(tmpStoreDisplayName, StringComparison.CurrentCultureIgnoreCase) Then Return True

        Next idx

        ' Reached when no cached name matches, so the function returns the False set at the start.
        ' It also keeps the normal path from running into ErrHandler.
        Exit Function

ErrHandler:
        ' Err.Description supplies the text of the caught error. After the message box closes, the
        ' function ends with StoreIsPresent still False.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "PowerRulesManager.StoreIsPresent")
    End Function

End Class
