' Wraps an Outlook rule so it can be passed anywhere an Outlook Rule is expected while also
' running its own validity checks. Every Outlook Rule member forwards to the wrapped rule in
' m_olRule, so reads and writes go straight to the live object. Invalid runs three checks in a
' fixed order (conditions, actions, then an enable/disable probe) and stops at the first failure.
' It records which stage failed in m_invalidACE and why in m_invalidDescription, so InvalidACE and
' InvalidDescription are only meaningful after Invalid has run. Option Compare Text makes every
' string comparison here case-insensitive, including the category-name match in InvalidActions.
Option Compare Text

Imports PowerRulesManager.PowerRulesManagerShared
Imports System.Collections.ObjectModel
Imports ElnetoShared

Namespace PowerRulesManagerShared
    <Serializable()> _
    Partial Public Class CPowerRule
        Implements Microsoft.Office.Interop.Outlook.Rule

        ''' <summary>
        ''' The wrapped Outlook rule that every interface member delegates to; it is set once by the
        ''' constructor and never replaced.
        ''' </summary>
        Private m_olRule As Microsoft.Office.Interop.Outlook.Rule
        ''' <summary>
        ''' Text of the most recent failure; each failing check overwrites it, so when several items
        ''' fail, the last one checked wins. Only the constructor resets it to an empty string.
        ''' </summary>
        Private m_invalidDescription As String
        ''' <summary>
        ''' Zero means no failure. Invalid resets it to 0 on every call, and also sets it to 1 for
        ''' the no-conditions warning.
        ''' </summary>
        Private m_invalidACE As Integer ' Condition, action or exception (error) holder (1, 2 or 3 respectively)
        Private m_folderShortName As String
        Private m_folderLongName As String
        ''' <summary>
        ''' The starting value comes from the registry setting read in the constructor; the
        ''' UseFolderShortNames property can override it afterwards.
        ''' </summary>
        Private m_useFolderShortNames As Boolean
        ''' <summary>
        ''' The constructor creates this list empty; whatever entries it holds are joined by
        ''' ContactNames.
        ''' </summary>
        Private m_contactsList As System.Collections.Specialized.StringCollection
        Private m_allowableConditions As Collection(Of Microsoft.Office.Interop.Outlook.OlRuleConditionType)
        Private m_allowableActions As Collection(Of Microsoft.Office.Interop.Outlook.OlRuleActionType)
        Private m_allowableExceptions As Collection(Of Microsoft.Office.Interop.Outlook.OlRuleConditionType)
        Private m_ruleACEList As Collection(Of String)
        Private m_olInboxFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Private m_storeId As String

        ''' <summary>
        ''' Captures the rule to wrap and the folder-name display preference, and starts with no
        ''' failure recorded.
        ''' </summary>
        Sub New(ByVal olRule As Microsoft.Office.Interop.Outlook.Rule)
            Dim iDisplayFullFolderPaths As Integer

            ' GetSetting reads the per-user Visual Basic settings area under the app title,
            ' section PowerRulesManager, and returns "0" when the value is absent. CInt throws if
            ' the stored text is not numeric. Any nonzero number, such as "1", selects full folder
            ' paths.
            iDisplayFullFolderPaths = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "DisplayFullFolderPaths", "0"))

            If iDisplayFullFolderPaths = 0 Then
                ' Use short folder names (e.g. 'China\Shanghai', instead of 'Inbox\China\Shanghai')
                m_useFolderShortNames = True
            Else
                m_useFolderShortNames = False
            End If

            m_olRule = olRule
            m_contactsList = New System.Collections.Specialized.StringCollection
            m_invalidDescription = ""
            m_invalidACE = 0
        End Sub

        ''' <summary>
        ''' This and the other Outlook Rule members below forward directly to m_olRule, so they
        ''' return and change the live rule with no cached copy.
        ''' </summary>
        ReadOnly Property Actions() As Microsoft.Office.Interop.Outlook.RuleActions Implements Microsoft.Office.Interop.Outlook._Rule.Actions
            Get
                Return m_olRule.Actions
            End Get
        End Property

        ReadOnly Property Application() As Microsoft.Office.Interop.Outlook.Application Implements Microsoft.Office.Interop.Outlook._Rule.Application
            Get
                Return m_olRule.Application
            End Get
        End Property

        ReadOnly Property [Class]() As Microsoft.Office.Interop.Outlook.OlObjectClass Implements Microsoft.Office.Interop.Outlook._Rule.Class
            Get
                Return m_olRule.Class
            End Get
        End Property

        ReadOnly Property Conditions() As Microsoft.Office.Interop.Outlook.RuleConditions Implements Microsoft.Office.Interop.Outlook._Rule.Conditions
            Get
                Return m_olRule.Conditions
            End Get
        End Property

        ''' <summary>
        ''' Setting this changes the wrapped rule itself; InvalidExceptions depends on toggling it.
        ''' </summary>
        Property Enabled() As Boolean Implements Microsoft.Office.Interop.Outlook._Rule.Enabled
            Get
                Return m_olRule.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_olRule.Enabled = value
            End Set
        End Property

        ReadOnly Property Exceptions() As Microsoft.Office.Interop.Outlook.RuleConditions Implements Microsoft.Office.Interop.Outlook._Rule.Exceptions
            Get
                Return m_olRule.Exceptions
            End Get
        End Property

        ''' <summary>
        ''' Forwards to the wrapped rule's Execute. Any error is reported in message boxes and is
        ''' not rethrown, so callers cannot detect the failure from the call.
        ''' </summary>
        Sub Execute(Optional ByVal ShowProgress As Object = Nothing, Optional ByVal Folder As Object = Nothing, Optional ByVal IncludeSubfolders As Object = Nothing, Optional ByVal RuleExecuteOption As Object = Nothing) Implements Microsoft.Office.Interop.Outlook._Rule.Execute
            On Error GoTo ErrorHandler

            m_olRule.Execute(ShowProgress, Folder, IncludeSubfolders, RuleExecuteOption)

            Exit Sub

ErrorHandler:
            ' The first box shows the raw error text; the second names the rule, and the folder
            ' too when one was passed.
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.Execute")
            ' Folder is typed as Object, so Folder.Name is resolved late at run time and needs an
            ' object that has a Name member.
            If Folder Is Nothing Then
                CYSUtil.YSUtil_MsgBox("Error occurred while running rule '" & m_olRule.Name & "'", vbOK, "PowerRulesManager.CPowerRule.Execute")
            Else
                CYSUtil.YSUtil_MsgBox("Error occurred while running rule '" & m_olRule.Name & "' on folder '" & Folder.Name & "'", vbOK, "PowerRulesManager.CPowerRule.Execute")
            End If
        End Sub

        ''' <summary>
        ''' Writes go straight to the wrapped rule's position in Outlook's rule order.
        ''' </summary>
        Property ExecutionOrder() As Integer Implements Microsoft.Office.Interop.Outlook._Rule.ExecutionOrder
            Get
                Return m_olRule.ExecutionOrder
            End Get
            Set(ByVal value As Integer)
                m_olRule.ExecutionOrder = value
            End Set
        End Property

        ReadOnly Property IsLocalRule() As Boolean Implements Microsoft.Office.Interop.Outlook._Rule.IsLocalRule
            Get
                Return m_olRule.IsLocalRule
            End Get
        End Property

        Property Name() As String Implements Microsoft.Office.Interop.Outlook._Rule.Name
            Get
                Return m_olRule.Name
            End Get
            Set(ByVal value As String)
                m_olRule.Name = value
            End Set
        End Property

        ReadOnly Property Parent() As Object Implements Microsoft.Office.Interop.Outlook._Rule.Parent
            Get
                Return m_olRule.Parent
            End Get
        End Property

        ReadOnly Property RuleType() As Microsoft.Office.Interop.Outlook.OlRuleType Implements Microsoft.Office.Interop.Outlook._Rule.RuleType
            Get
                Return m_olRule.RuleType
            End Get
        End Property

        ReadOnly Property Session() As Microsoft.Office.Interop.Outlook.NameSpace Implements Microsoft.Office.Interop.Outlook._Rule.Session
            Get
                Return m_olRule.Session
            End Get
        End Property

        ReadOnly Property FolderShortName() As String
            Get
                Return m_folderShortName
            End Get
        End Property

        ReadOnly Property FolderLongName() As String
            Get
                Return m_folderLongName
            End Get
        End Property

        ''' <summary>
        ''' Changes only this wrapper's display preference; it does not write back to the registry
        ''' setting read in the constructor.
        ''' </summary>
        Property UseFolderShortNames() As Boolean
            Get
                Return m_useFolderShortNames
            End Get
            Set(ByVal value As Boolean)
                m_useFolderShortNames = value
            End Set
        End Property

        ''' <summary>
        ''' Joins the contact entries in list order with "; " between them. For example, entries
        ''' "Ann" and "Bob" give "Ann; Bob", and an empty list gives "".
        ''' </summary>
        ReadOnly Property ContactNames() As String
            Get
                Dim sTemp As String
                Dim sResult As String
                Dim i As Integer

                sResult = ""
                For i = 0 To m_contactsList.Count - 1
                    If i > 0 Then
                        sResult &= "; "
                    End If
                    sTemp = m_contactsList(i)
                    sResult &= sTemp
                Next i

                Return sResult
            End Get
        End Property

        Public Function InvalidACE() As Integer
            Return m_invalidACE
        End Function

        Public Function InvalidDescription() As String
            Return m_invalidDescription
        End Function

        ''' <summary>
        ''' Returns True when any stage fails and sets m_invalidACE to the failing stage: 1 for
        ''' conditions, 2 for actions, 3 for the enable probe.
        ''' </summary>
        Public Function Invalid() As Boolean
            Dim sConditionsText As String

            ' Check to make sure the rule is valid
            m_invalidACE = 0

            ' Each later stage runs only if the earlier one passed. A rule with a bad condition
            ' therefore never has its actions checked, and m_invalidDescription keeps the
            ' condition's message.
            Invalid = InvalidConditions()
            If Not Invalid Then
                Invalid = InvalidActions()
                If Not Invalid Then
                    Invalid = InvalidExceptions()

                    If Invalid = True Then
                        m_invalidACE = 3
                    End If
                Else
                    m_invalidACE = 2
                End If
            Else
                m_invalidACE = 1
            End If

            ' Only do this check if the rule passed everything else
            If m_invalidACE = 0 Then
                ' Runs only for rules that passed all three stages. An empty conditions text is
                ' reported as stage 1 with a warning message, because such a rule would match
                ' every message.
                sConditionsText = ConditionsAsText()
                If sConditionsText = "" Then
                    m_invalidACE = 1
                    Invalid = True
                    m_invalidDescription = "Warning: This rule has no conditions, so it will apply to ALL emails. Is this what you intended?"
                End If
            End If
        End Function

        ''' <summary>
        ''' This stage does not read the rule's Exceptions collection. It probes the rule by turning
        ''' it off and on so Outlook reloads it, and treats an error during that probe as a failure.
        ''' </summary>
        Private Function InvalidExceptions() As Boolean
            On Error GoTo ErrorHandler

            Dim iLineNumber As Integer
            Dim bIsEnabled As Boolean

            ' These values are progress markers, not source positions; the error handler reports
            ' the last one reached.
            iLineNumber = 2

            ' The message is set before the outcome is known and stays even when the probe passes.
            ' That is why InvalidDescription should only be read when InvalidACE is nonzero.
            m_invalidDescription = "Rule does not have all options set. Edit this rule to set the options."
            InvalidExceptions = False
            ' Saved so the rule can be returned to its original enabled state once the probe
            ' finishes.
            bIsEnabled = m_olRule.Enabled

            Err.Clear()
            iLineNumber = 4

            ' For a rule that starts enabled, the sequence is off, on, then restored to on. For a
            ' rule that starts disabled, it is set on, then restored to off. Either way the rule
            ' is re-enabled exactly once.
            If m_olRule.Enabled = True Then
                iLineNumber = 6
                ' This disable/enable code will flush out errors related to the rule actions and conditions (e.g. group watch, delete, assign to category, etc.) when the rule is reloaded by Outlook after being disabled/reenabled
                m_olRule.Enabled = False
            End If

            iLineNumber = 8
            ' After being reenabled, some rules (those which have some sort of configuration problems) throw an error that is handled below
            m_olRule.Enabled = True
            If Err.Number <> 0 Then
                InvalidExceptions = True
            End If

            iLineNumber = 10
            ' Restores the state saved at the start, so a passing probe leaves the rule's Enabled
            ' value as it was.
            m_olRule.Enabled = bIsEnabled
            Err.Clear()

            Exit Function

ErrorHandler:
            ' Any error during the probe lands here. The message shows the last marker reached,
            ' for example 8 when the re-enable step fails, and the stage counts as failed.
            CYSUtil.YSUtil_MsgBox("Error occurred at line " & iLineNumber & ".  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.Invalid")
            Err.Clear()
            Return True
        End Function

        ''' <summary>
        ''' Returns True if any enabled Account, From, Sender-in-address-list or Sent-to condition
        ''' lacks its target or has recipients that do not resolve. Other condition types are not
        ''' examined.
        ''' </summary>
        Private Function InvalidConditions() As Boolean
            On Error GoTo ErrorHandler

            Dim iCondCount As Integer
            Dim i As Integer
            Dim sCondCount As String
            Dim cond As Microsoft.Office.Interop.Outlook.RuleCondition
            Dim accountCond As Microsoft.Office.Interop.Outlook.AccountRuleCondition
            Dim fromCond As Microsoft.Office.Interop.Outlook.ToOrFromRuleCondition
            Dim colRecipients As Microsoft.Office.Interop.Outlook.Recipients
            Dim senderInAddrListCond As Microsoft.Office.Interop.Outlook.SenderInAddressListRuleCondition
            Dim colAddressLists As Object
            Dim sentToCond As Microsoft.Office.Interop.Outlook.ToOrFromRuleCondition
            Dim bResolved As Boolean

            InvalidConditions = False
            sCondCount = ""

            With m_olRule.Conditions
                ' The count goes through a string and back to an integer. A rule with zero
                ' conditions skips the loop, so this check returns False.
                sCondCount = .Count

                ' Loop through the condition names, fetching each condition
                For i = 1 To CInt(sCondCount)
                    ' Outlook rule collections are 1-based, so the loop runs from 1 to Count
                    ' inclusive.
                    cond = .Item(i)
                    If cond.Enabled = True Then
                        If cond.ConditionType = Microsoft.Office.Interop.Outlook.OlRuleConditionType.olConditionAccount Then
                            ' The typed condition is fetched through its named property rather
                            ' than by casting cond, so the check reads that condition's own
                            ' Enabled flag and settings.
                            accountCond = .Account
                            If accountCond.Enabled Then
                                If accountCond.Account Is Nothing Then
                                    InvalidConditions = True
                                    m_invalidDescription = "Account not specified"
                                End If
                            End If
                            accountCond = Nothing
                        ElseIf cond.ConditionType = Microsoft.Office.Interop.Outlook.OlRuleConditionType.olConditionFrom Then
                            fromCond = .From
                            If fromCond.Enabled Then
                                colRecipients = fromCond.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidConditions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    ' ResolveAll tries to resolve every recipient against the
                                    ' address book and returns False if even one cannot be
                                    ' resolved.
                                    bResolved = colRecipients.ResolveAll
                                    If Not bResolved Then
                                        InvalidConditions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            fromCond = Nothing
                        ElseIf cond.ConditionType = Microsoft.Office.Interop.Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
                            senderInAddrListCond = .SenderInAddressList
                            If senderInAddrListCond.Enabled Then
                                ' A sender-in-address-list condition with no address list assigned
                                ' is flagged.
                                colAddressLists = senderInAddrListCond.AddressList
                                If colAddressLists Is Nothing Then
                                    InvalidConditions = True
                                    m_invalidDescription = "Address list not specified"
                                End If
                            End If
                            senderInAddrListCond = Nothing
                        ElseIf cond.ConditionType = Microsoft.Office.Interop.Outlook.OlRuleConditionType.olConditionSentTo Then
                            sentToCond = .SentTo
                            If sentToCond.Enabled Then
                                colRecipients = sentToCond.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidConditions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    bResolved = colRecipients.ResolveAll
                                    If Not bResolved Then
                                        InvalidConditions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            sentToCond = Nothing
                        End If
                    End If
                Next

            End With

            Exit Function

' The handler shows the error and reports the conditions as invalid.
ErrorHandler:
            m_invalidDescription = Err.Description
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.InvalidConditions")
            Return True
        End Function

        ''' <summary>
        ''' Returns True if any enabled action of the checked types has a missing folder,
        ''' unresolvable recipients, or a category that is not defined in the session. The loop
        ''' continues after a failure, so the last failing action supplies the message.
        ''' </summary>
        Private Function InvalidActions() As Boolean
            On Error GoTo ErrorHandler

            Dim iActCount As Integer
            Dim i As Integer
            Dim sActCount As String
            Dim act As Microsoft.Office.Interop.Outlook.RuleAction
            Dim catAct As Microsoft.Office.Interop.Outlook.AssignToCategoryRuleAction
            Dim ccAct As Microsoft.Office.Interop.Outlook.SendRuleAction
            Dim copyAct As Microsoft.Office.Interop.Outlook.MoveOrCopyRuleAction
            Dim forwardAct As Microsoft.Office.Interop.Outlook.SendRuleAction
            Dim forwardAsAttachAct As Microsoft.Office.Interop.Outlook.SendRuleAction
            Dim moveAct As Microsoft.Office.Interop.Outlook.MoveOrCopyRuleAction
            Dim redirectAct As Microsoft.Office.Interop.Outlook.SendRuleAction
            Dim sCategory As String
            Dim sCatName As String
            Dim colRecipients As Microsoft.Office.Interop.Outlook.Recipients
            Dim ccResolved As Boolean
            Dim copyFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
            Dim moveFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
            Dim forwardResolved As Boolean
            Dim forwardAsAttachResolved As Boolean
            Dim redirectResolved As Boolean
            Dim oAction As Microsoft.Office.Interop.Outlook.RuleAction
            Dim oCategories As Microsoft.Office.Interop.Outlook.Categories
            Dim oCategory As Microsoft.Office.Interop.Outlook.Category
            Dim bCategoryFound As Boolean
            Dim k As Integer
            Dim iCat As Integer
            Dim iCount As Integer

            InvalidActions = False
            sActCount = ""

            With m_olRule.Actions
                ' As with the conditions, a rule with zero actions skips the loop and this check
                ' returns False.
                sActCount = .Count

                ' Loop through the action names, fetching each action
                For i = 1 To CInt(sActCount)
                    oAction = .Item(i)
                    If oAction.Enabled = True Then

                        Dim oCurrentCategory As String
                        If oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
                            catAct = .AssignToCategory
                            If catAct.Enabled Then
                                Dim oCategoriesToAssign As String()
                                ' The assigned categories are treated as a string array; the same
                                ' array drives both the warning text and the per-category lookup
                                ' below.
                                oCategoriesToAssign = CType(catAct.Categories, String())
                                ' The combined text from this list appears in the warning message
                                ' if any category is missing.
                                oCurrentCategory = FetchTextFromList(oCategoriesToAssign, False)

                                oCategories = m_olRule.Session.Categories
                                bCategoryFound = True
                                iCount = oCategories.Count

                                ' Each assigned category must be a session category name,
                                ' ignoring case. With no categories defined in the session every
                                ' enabled assign-to-category action is flagged.
                                For Each sCategory In oCategoriesToAssign
                                    ' k stays 0 unless a name matches. For example, with session
                                    ' categories Blue, Green and WORK, assigning "work" matches at
                                    ' position 3, but assigning "Red" leaves k at 0. A single
                                    ' unmatched name flags the whole action.
                                    k = 0
                                    For iCat = 1 To iCount
                                        oCategory = oCategories.Item(iCat)
                                        If sCategory = oCategory.Name Then
                                            k = iCat
                                            Exit For
                                        End If
                                    Next iCat
                                    If k = 0 Then bCategoryFound = False
                                Next

                                If bCategoryFound = False Then
                                    InvalidActions = True
                                    ' This is still reported as an action failure (stage 2), even
                                    ' though the message calls it a warning.
                                    m_invalidDescription = "There is no '" & oCurrentCategory & "' category. This is a warning only, not an error."
                                End If
                            End If
                            catAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCcMessage Then
                            ccAct = .CC
                            If ccAct.Enabled Then
                                colRecipients = ccAct.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    ccResolved = colRecipients.ResolveAll
                                    If Not ccResolved Then
                                        InvalidActions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            ccAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
                            copyAct = .CopyToFolder
                            If copyAct.Enabled Then
                                ' A copy action whose Folder is Nothing is reported as an invalid
                                ' folder.
                                copyFolder = copyAct.Folder
                                If copyFolder Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Invalid folder"
                                End If
                                copyFolder = Nothing
                            End If
                            copyAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForward Then
                            forwardAct = .Forward
                            If forwardAct.Enabled Then
                                colRecipients = forwardAct.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    ' Forward, forward-as-attachment, redirect and CC actions all
                                    ' use the same rule: no Recipients collection, or any
                                    ' recipient that fails to resolve, marks the action invalid.
                                    forwardResolved = colRecipients.ResolveAll
                                    If Not forwardResolved Then
                                        InvalidActions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            forwardAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
                            forwardAsAttachAct = .ForwardAsAttachment
                            If forwardAsAttachAct.Enabled Then
                                colRecipients = forwardAsAttachAct.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    forwardAsAttachResolved = colRecipients.ResolveAll
                                    If Not forwardAsAttachResolved Then
                                        InvalidActions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            forwardAsAttachAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
                            moveAct = .MoveToFolder
                            If moveAct.Enabled Then
                                ' A move action with no target folder is flagged the same way as a
                                ' copy action.
                                moveFolder = moveAct.Folder
                                If moveFolder Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Invalid folder"
                                End If
                                moveFolder = Nothing
                            End If

                            moveAct = Nothing
                        ElseIf oAction.ActionType = Microsoft.Office.Interop.Outlook.OlRuleActionType.olRuleActionRedirect Then
                            redirectAct = .Redirect
                            If redirectAct.Enabled Then
                                colRecipients = redirectAct.Recipients
                                If colRecipients Is Nothing Then
                                    InvalidActions = True
                                    m_invalidDescription = "Could not resolve the recipients"
                                Else
                                    redirectResolved = colRecipients.ResolveAll
                                    If Not redirectResolved Then
                                        InvalidActions = True
                                        m_invalidDescription = "Could not resolve the recipients"
                                    End If
                                End If
                            End If
                            redirectAct = Nothing
                        End If
                    End If
                Next
            End With
            Exit Function

' As in the conditions check, an error reports the actions as invalid.
ErrorHandler:
            ' The error text replaces any message set earlier in the loop, so InvalidDescription
            ' reports the error itself.
            m_invalidDescription = Err.Description
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.InvalidActions")
            Return True
        End Function

    End Class
End Namespace
