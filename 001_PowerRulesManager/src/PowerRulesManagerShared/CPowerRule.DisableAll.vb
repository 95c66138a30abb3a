' Turns off parts of the Outlook rule wrapped in m_olRule and finds a mail store by name.
' DisableException switches off one exception chosen by its condition type. The three private
' helpers clear every condition, action or exception that the wrapper handles, by setting each
' object's Enabled flag to False. StoreIsPresent scans the profile's stores and, on a match,
' writes the store's ID into the shared field m_storeId for later use by the class.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared

Namespace PowerRulesManagerShared
    Partial Public Class CPowerRule
        Implements Microsoft.Office.Interop.Outlook.Rule

        'Private Member variables

        Public Function DisableException(ByVal exceptionToDisable _
                                As OlRuleConditionType) As Boolean

            ' Each condition type maps to the exception object of the same kind, and only that
            ' object's Enabled flag changes; the rule's other exceptions, conditions and actions
            ' are left as they were.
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

                Case OlRuleConditionType.olConditionCC
                    m_olRule.Exceptions.CC.Enabled = False

                ' The date range, flagged, out-of-office, property, sensitivity and size types
                ' have empty branches, so passing them is a silent no-op rather than an error.
                Case OlRuleConditionType.olConditionDateRange
                    '  This can't be disabled

                Case OlRuleConditionType.olConditionFlaggedForAction
                    '  This can't be disabled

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
                    ' The local-machine type maps to the OnLocalMachine exception, and the
                    ' other-machine type (below) maps to OnOtherMachine.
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
                    '  This can't be disabled

                Case OlRuleConditionType.olConditionOtherMachine
                    m_olRule.Exceptions.OnOtherMachine.Enabled = False

                Case OlRuleConditionType.olConditionProperty
                    '  This can't be disabled

                Case OlRuleConditionType.olConditionRecipientAddress
                    m_olRule.Exceptions.RecipientAddress.Enabled = False

                Case OlRuleConditionType.olConditionSenderAddress
                    m_olRule.Exceptions.SenderAddress.Enabled = False

                Case OlRuleConditionType.olConditionSenderInAddressBook
                    ' The address-book condition type pairs with the SenderInAddressList exception
                    ' object.
                    m_olRule.Exceptions.SenderInAddressList.Enabled = False

                Case OlRuleConditionType.olConditionSensitivity
                    '  This can't be disabled

                Case OlRuleConditionType.olConditionSentTo
                    m_olRule.Exceptions.SentTo.Enabled = False

                Case OlRuleConditionType.olConditionSizeRange
                    ' This can't be disabled

                Case OlRuleConditionType.olConditionSubject
                    m_olRule.Exceptions.Subject.Enabled = False

                Case OlRuleConditionType.olConditionTo
                    ' The plain To type maps to the ToMe exception, not to a recipient list.
                    m_olRule.Exceptions.ToMe.Enabled = False

                Case OlRuleConditionType.olConditionToOrCc
                    m_olRule.Exceptions.ToOrCc.Enabled = False

                ' Unknown, and any value not listed above, matches no working branch and leaves
                ' the rule unchanged.
                Case OlRuleConditionType.olConditionUnknown

            End Select

        End Function 'DisableException

        ''' <summary>
        ''' Clears the same 24 condition kinds that DisableException can reach on the exception
        ''' side, so the kinds it cannot disable stay untouched here as well.
        ''' </summary>
        Private Sub DisableAllConditions()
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
            ' OnLocalMachine is cleared together with OnOtherMachine further down, so neither
            ' machine restriction survives.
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

        End Sub 'DisableAllConditions

        ''' <summary>
        ''' No error handler here, so if one assignment throws, the actions after it keep their
        ''' state and the error goes to the caller.
        ''' </summary>
        Private Sub DisableAllActions()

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
            ' Stop is cleared too, so the rule no longer ends processing of the rules after it.
            m_olRule.Actions.Stop.Enabled = False

        End Sub 'DisableAllActions

        ''' <summary>
        ''' Uses the same list and order as DisableAllConditions, applied to the rule's exceptions
        ''' instead.
        ''' </summary>
        Private Sub DisableAllExceptions()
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
        End Sub 'DisableAllExceptions

        ''' <summary>
        ''' Returns True only when some store's display name equals storeName, ignoring case and any
        ''' double backslashes. As a side effect, it records that store's ID.
        ''' </summary>
        Private Function StoreIsPresent(ByVal olNamespace As [NameSpace], ByVal storeName As String) As Boolean
            ' Any runtime error, for example from a Nothing storeName, jumps to ErrorHandler, and
            ' the function returns whatever value it held at that point.
            On Error GoTo ErrorHandler

            ' Set explicitly so that a miss or an early error yields False.
            StoreIsPresent = False

            Dim oStores As Stores
            Dim oStore As Store
            Dim iCnt As Integer
            Dim StoreDisplayName As String
            Dim StoreNameToFind As String

            StoreNameToFind = storeName

            ' Replace removes every double backslash, not just the leading one. For example,
            ' \\Mailbox\\Archive becomes MailboxArchive. The display names get the same treatment,
            ' so the two sides stay comparable.
            If StoreNameToFind.StartsWith("\\") Then
                StoreNameToFind = StoreNameToFind.Replace("\\", "")
            End If

            'Get the folder list of the current profile
            oStores = olNamespace.Stores

            ' The Stores collection is indexed from 1 to Count. An empty profile skips the loop
            ' and returns False.
            For iCnt = 1 To oStores.Count
                oStore = oStores(iCnt)

                StoreDisplayName = oStore.DisplayName

                If StoreDisplayName.StartsWith("\\") Then
                    StoreDisplayName = StoreDisplayName.Replace("\\", "")
                End If

                ' The comparison ignores case under the current culture, so a store shown as
                ' ARCHIVE matches the name Archive.
                If StoreDisplayName.Equals(StoreNameToFind, StringComparison.CurrentCultureIgnoreCase) Then
                    StoreIsPresent = True
                    ' m_storeId is written only on a match, so a failed search keeps whatever ID
                    ' an earlier call stored.
                    m_storeId = oStore.StoreID
                    oStore = Nothing
                    ' Stopping at the first match means that if two stores share a normalized
                    ' name, the one with the lower index wins.
                    Exit For
                End If

                ' The store reference is dropped on each pass so that no reference is kept past
                ' its iteration.
                oStore = Nothing
            Next 'iCnt

            oStores = Nothing

            ' Leaves before the handler so a normal run shows no message.
            Exit Function

ErrorHandler:
            ' Reports the error text with the method name as the title and ends the function
            ' without rethrowing.
            YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0, _
                                "PowerRulesManager.StoreIsPresent")

        End Function 'StoreIsPresent
    End Class
End Namespace
'=========================================================================
