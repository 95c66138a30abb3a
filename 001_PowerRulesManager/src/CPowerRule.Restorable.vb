' Decides whether the Outlook rule held in m_olRule can be restored, and finds accounts, address
' lists and folders by name within an Outlook namespace. IsRuleRestorable runs three checks in
' turn: the enabled conditions, the enabled actions and the enabled exceptions are each tested
' against a fixed list of supported types, and the first unsupported type rejects the rule.
' FetchFolder walks a backslash-separated folder path from the store name downward and creates any
' folder that is missing. It uses m_olInboxFolder as a base and as a fallback. Most methods catch
' errors with On Error GoTo, show a message box and return whatever result they held so far.
' Option Compare Text makes the = string comparisons here, such as aFolderPath = "Inbox", ignore
' case.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports HookLibrary.HookTools
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine.CSP_Log

Imports PowerRulesManager.GlobalShared
Imports PowerRulesManager.CPowerRuleMgr
Imports ElnetoShared

Partial Public Class CPowerRule
    Implements Outlook.Rule


    ''' <summary>
    ''' Returns True only when all three checks pass. Each check runs in full before the result is
    ''' combined, so an error in any of them shows its own message box even when another check has
    ''' already failed.
    ''' </summary>
    Public Function IsRuleRestorable() As Boolean

        Dim retVal As Boolean = False

        Dim areReadOnlyConditionsRestorable As Boolean

        areReadOnlyConditionsRestorable = AreConditionsRestorable()

        Dim areReadOnlyActionsRestorable As Boolean

        areReadOnlyActionsRestorable = AreActionsRestorable()

        Dim areReadOnlyExceptionsRestorable As Boolean

        areReadOnlyExceptionsRestorable = AreExceptionsRestorable()

        If areReadOnlyConditionsRestorable And areReadOnlyActionsRestorable And areReadOnlyExceptionsRestorable Then
            retVal = True
        End If

        Return retVal

    End Function


    ''' <summary>
    ''' Check the given conditions (either where given or the conditions on the rule associated with this instance)
    ''' to see if all are restorable.
    ''' </summary>
    Private Function AreConditionsRestorable(Optional ByVal theGivenConditions As Outlook.RuleConditions = Nothing) As Boolean

        ' If any COM call fails, control jumps to ErrorHandler, which returns retVal as it stood
        ' at that moment. That value can still be True if the failure happened before an
        ' unsupported condition was reached.
        On Error GoTo ErrorHandler

        ' Starts as True, so an empty collection, or one whose conditions are all disabled, counts
        ' as restorable.
        Dim retVal As Boolean = True

        'Do a current rule first

        Dim aCond As Outlook.RuleCondition

        Dim aConds As Outlook.RuleConditions

        Dim i As Integer

        ' IsRuleRestorable passes no argument, so this branch reads the wrapped rule's own
        ' Conditions. Any other RuleConditions collection can be passed in and is checked the same
        ' way.
        If theGivenConditions Is Nothing Then
            aConds = m_olRule.Conditions
        Else
            aConds = theGivenConditions
        End If

        ' Outlook collections are indexed from 1, and the loop body is skipped when Count is 0.
        For i = 1 To aConds.Count

            aCond = aConds.Item(i)

            ' Disabled conditions are ignored, so an unsupported condition that is switched off
            ' does not block restoring the rule.
            If aCond.Enabled Then

                ' Supported types only set True again. Unsupported types set False and leave the
                ' loop at once, and types not listed here leave retVal unchanged. Example: for
                ' enabled conditions Subject, SizeRange, From, Subject gives True, SizeRange gives
                ' False and exits, From is never read, and the result is False.
                Select Case aCond.ConditionType

                    Case OlRuleConditionType.olConditionAccount
                        retVal = True

                    Case OlRuleConditionType.olConditionAnyCategory
                        retVal = True

                    Case OlRuleConditionType.olConditionBody
                        retVal = True

                    Case OlRuleConditionType.olConditionBodyOrSubject
                        retVal = True

                    Case OlRuleConditionType.olConditionCategory
                        retVal = True

                    Case OlRuleConditionType.olConditionCc
                        retVal = True

                    ' Every rejecting case clears aCond itself, because Exit For skips the
                    ' clearing at the bottom of the loop.
                    Case OlRuleConditionType.olConditionDateRange
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionFlaggedForAction
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionFormName
                        retVal = True

                    Case OlRuleConditionType.olConditionFrom
                        retVal = True

                    Case OlRuleConditionType.olConditionFromAnyRssFeed
                        retVal = True

                    Case OlRuleConditionType.olConditionHasAttachment
                        retVal = True

                    Case OlRuleConditionType.olConditionImportance
                        retVal = True

                    Case OlRuleConditionType.olConditionLocalMachineOnly
                        retVal = True

                    Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                        retVal = True

                    Case OlRuleConditionType.olConditionMessageHeader
                        retVal = True

                    Case OlRuleConditionType.olConditionNotTo
                        retVal = True

                    Case OlRuleConditionType.olConditionOnlyToMe
                        retVal = True

                    Case OlRuleConditionType.olConditionOOF
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionOtherMachine
                        retVal = True

                    Case OlRuleConditionType.olConditionProperty
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionRecipientAddress
                        retVal = True

                    Case OlRuleConditionType.olConditionSenderAddress
                        retVal = True

                    Case OlRuleConditionType.olConditionSenderInAddressBook
                        retVal = True

                    Case OlRuleConditionType.olConditionSensitivity
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionSentTo
                        retVal = True

                    Case OlRuleConditionType.olConditionSizeRange
                        retVal = False
                        aCond = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionSubject
                        retVal = True

                    Case OlRuleConditionType.olConditionTo
                        retVal = True

                    Case OlRuleConditionType.olConditionToOrCc
                        retVal = True

                    Case OlRuleConditionType.olConditionUnknown
                        retVal = False
                        aCond = Nothing
                        Exit For

                End Select

            End If

            ' Drops the reference to this condition before the next item is fetched.
            aCond = Nothing

        Next

        aConds = Nothing

        Return retVal

' Reached only through an error, because the normal path has already returned.
ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreConditionsRestorable")
        Return retVal

    End Function

    ''' <summary>
    ''' Follows the same scheme as AreConditionsRestorable but always reads m_olRule.Actions. Among
    ''' the listed types, custom, defer, flag clear, flag colour, flag for action in days,
    ''' importance, mark read, print, run script, sensitivity, server reply, start application,
    ''' template and unknown actions reject the rule.
    ''' </summary>
    Private Function AreActionsRestorable() As Boolean

        On Error GoTo ErrorHandler

        ' True on start, so a rule with no enabled actions passes this check.
        Dim retVal As Boolean = True

        'Do a current rule first

        Dim anAction As Outlook.RuleAction

        Dim someActions As Outlook.RuleActions = m_olRule.Actions

        Dim i As Integer

        For i = 1 To someActions.Count

            anAction = someActions.Item(i)

            ' As with conditions, disabled actions are skipped whatever their type.
            If anAction.Enabled Then

                ' The first unsupported enabled action sets False and ends the loop; later actions
                ' are not read.
                Select Case anAction.ActionType

                    Case OlRuleActionType.olActionAssignToCategory
                        retVal = True

                    Case OlRuleActionType.olActionCcMessage
                        retVal = True

                    Case OlRuleActionType.olActionClearCategories
                        retVal = True

                    Case OlRuleActionType.olActionCopyToFolder
                        retVal = True

                    Case OlRuleActionType.olActionCustomAction
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionDefer
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionDelete
                        retVal = True

                    Case OlRuleActionType.olActionDeletePermanently
                        retVal = True

                    Case OlRuleActionType.olActionDesktopAlert
                        retVal = True

                    Case OlRuleActionType.olActionFlagClear
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionFlagColor
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionFlagForActionInDays
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionForward
                        retVal = True

                    Case OlRuleActionType.olActionForwardAsAttachment
                        retVal = True

                    Case OlRuleActionType.olActionImportance
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionMarkAsTask
                        retVal = True

                    Case OlRuleActionType.olActionMarkRead
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionMoveToFolder
                        retVal = True

                    Case OlRuleActionType.olActionNewItemAlert
                        retVal = True

                    Case OlRuleActionType.olActionNotifyDelivery
                        retVal = True

                    Case OlRuleActionType.olActionNotifyRead
                        retVal = True

                    Case OlRuleActionType.olActionPlaySound
                        retVal = True

                    Case OlRuleActionType.olActionPrint
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionRedirect
                        retVal = True

                    Case OlRuleActionType.olActionRunScript
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionSensitivity
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionServerReply
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionStartApplication
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionStop
                        retVal = True

                    Case OlRuleActionType.olActionTemplate
                        retVal = False
                        anAction = Nothing
                        Exit For

                    Case OlRuleActionType.olActionUnknown
                        retVal = False
                        anAction = Nothing
                        Exit For

                End Select

            End If

            ' Clears the reference each pass; the Exit For branches clear it themselves.
            anAction = Nothing

        Next

        someActions = Nothing

        Return retVal

' Error path: shows the message and returns retVal, which is True if the failure came before any
' rejecting action.
ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreActionsRestorable")
        Return retVal

    End Function

    ''' <summary>
    ''' Checks m_olRule.Exceptions with the same accepted and rejected condition types as
    ''' AreConditionsRestorable. The two Select blocks must be changed together to keep conditions
    ''' and exceptions consistent.
    ''' </summary>
    Private Function AreExceptionsRestorable() As Boolean

        On Error GoTo ErrorHandler

        Dim retVal As Boolean = True

        'Do a current rule first

        Dim anException As Outlook.RuleCondition

        ' Exceptions are exposed as RuleConditions, so each item is read through ConditionType
        ' just like a condition.
        Dim someExceptions As Outlook.RuleConditions = m_olRule.Exceptions

        Dim i As Integer

        For i = 1 To someExceptions.Count

            anException = someExceptions.Item(i)

            If anException.Enabled Then

                ' A rejected type stops the scan with False; an unlisted type keeps the previous
                ' value.
                Select Case anException.ConditionType

                    Case OlRuleConditionType.olConditionAccount
                        retVal = True

                    Case OlRuleConditionType.olConditionAnyCategory
                        retVal = True

                    Case OlRuleConditionType.olConditionBody
                        retVal = True

                    Case OlRuleConditionType.olConditionBodyOrSubject
                        retVal = True

                    Case OlRuleConditionType.olConditionCategory
                        retVal = True

                    Case OlRuleConditionType.olConditionCc
                        retVal = True

                    Case OlRuleConditionType.olConditionDateRange
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionFlaggedForAction
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionFormName
                        retVal = True

                    Case OlRuleConditionType.olConditionFrom
                        retVal = True

                    Case OlRuleConditionType.olConditionFromAnyRssFeed
                        retVal = True

                    Case OlRuleConditionType.olConditionHasAttachment
                        retVal = True

                    Case OlRuleConditionType.olConditionImportance
                        retVal = True

                    Case OlRuleConditionType.olConditionLocalMachineOnly
                        retVal = True

                    Case OlRuleConditionType.olConditionMeetingInviteOrUpdate
                        retVal = True

                    Case OlRuleConditionType.olConditionMessageHeader
                        retVal = True

                    Case OlRuleConditionType.olConditionNotTo
                        retVal = True

                    Case OlRuleConditionType.olConditionOnlyToMe
                        retVal = True

                    Case OlRuleConditionType.olConditionOOF
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionOtherMachine
                        retVal = True

                    Case OlRuleConditionType.olConditionProperty
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionRecipientAddress
                        retVal = True

                    Case OlRuleConditionType.olConditionSenderAddress
                        retVal = True

                    Case OlRuleConditionType.olConditionSenderInAddressBook
                        retVal = True

                    Case OlRuleConditionType.olConditionSensitivity
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionSentTo
                        retVal = True

                    Case OlRuleConditionType.olConditionSizeRange
                        retVal = False
                        anException = Nothing
                        Exit For

                    Case OlRuleConditionType.olConditionSubject
                        retVal = True

                    Case OlRuleConditionType.olConditionTo
                        retVal = True

                    Case OlRuleConditionType.olConditionToOrCc
                        retVal = True

                    Case OlRuleConditionType.olConditionUnknown
                        retVal = False
                        anException = Nothing
                        Exit For

                End Select

            End If

            ' Releases the current exception reference before moving on.
            anException = Nothing

        Next

        someExceptions = Nothing

        Return retVal

ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.AreExceptionsRestorable")
        Return retVal

    End Function

    ''' <summary>
    ''' Fetch an Outlook Account that has the given 'display name'.  If an Account with that name is not found,
    ''' null is returned.
    ''' </summary>
    Private Function FetchAccount(olNamespace As Outlook.NameSpace,
                                  accountName As String) As Outlook.Account

        ' Any COM error goes to ErrorHandler, which returns Nothing or an account already matched.
        On Error GoTo ErrorHandler

        Dim retVal As Outlook.Account = Nothing

        Dim olAccount As Outlook.Account

        ' Scans the namespace's accounts in index order, from 1 to Count.
        Dim olAccounts As Outlook.Accounts = olNamespace.Accounts

        Dim accountCount As Integer
        Dim sameResult As Integer

        For accountCount = 1 To olAccounts.Count
            olAccount = olAccounts.Item(accountCount)
            ' The True argument makes the comparison ignore case, so "Work" and "WORK" give 0 and
            ' count as a match.
            sameResult = String.Compare(olAccount.DisplayName, accountName, True)
            If sameResult = 0 Then
                ' The first match wins. olAccount is not cleared on this path because Exit For
                ' skips the clearing line, and retVal keeps the reference.
                retVal = olAccount
                Exit For
            End If
            olAccount = Nothing
        Next

        ' When no display name matches, retVal is still Nothing here.
        olAccounts = Nothing

        Return retVal

ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchAccount")
        Return retVal

    End Function

    ''' <summary>
    ''' Fetch an Outlook AddressList that has the given 'name'.  If an AddressList with that name is not found,
    ''' null is returned.
    ''' </summary>
    Private Function FetchAddressList(olNamespace As Outlook.NameSpace,
                                     addressListName As String) As Outlook.AddressList

        ' Errors jump to the handler, which returns Nothing unless a list had already been found.
        On Error GoTo ErrorHandler

        Dim retVal As Outlook.AddressList = Nothing

        Dim olAddressList As Outlook.AddressList

        Dim olAddressLists As Outlook.AddressLists = olNamespace.AddressLists

        Dim addressListCount As Integer
        Dim sameResult As Integer

        For addressListCount = 1 To olAddressLists.Count
            olAddressList = olAddressLists.Item(addressListCount)
            ' Case-insensitive comparison on the AddressList Name. The first list whose name
            ' compares equal is returned.
            sameResult = String.Compare(olAddressList.Name, addressListName, True)
            If sameResult = 0 Then
                retVal = olAddressList
                Exit For
            End If
            olAddressList = Nothing
        Next

        ' Only the collection reference is dropped; a matched list stays held by retVal.
        olAddressLists = Nothing

        Return retVal

ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchAddressList")
        Return retVal

    End Function

    ''' <summary>
    ''' Resolves a path like "\\Store\Inbox\Projects" to a folder. The first segment names the
    ''' store, and each later segment is looked up, or created, under the folder found for the
    ''' segment before it.
    ''' </summary>
    Private Function FetchFolder(olNamespace As Outlook.NameSpace,
                                 folderName As String) As Outlook.Folder

        'Normally accessed via Application.Session.Folders.Item("personal folders")
        'or Application.Session.Folders.Item("personal folders").Folders.Item("inbox")

        Dim folderNames() As String = {"\"}

        ' Covers errors only up to the point where On Error Resume Next takes over further down.
        On Error GoTo ErrorHandler

        Dim retVal As Outlook.Folder = Nothing

        Dim aFolderPath As String

        Dim olAnotherFolder As Outlook.MAPIFolder = Nothing

        Dim isCurrentFolderInInbox As Boolean = False
        Dim justStoreNameWanted As Boolean

        Dim listOfFolders() As String

        Dim aFolders As Outlook.Folders

        Dim entryCount As Integer

        Dim startingFolderPoint As Integer

        Dim findTheFolder As Boolean
        Dim findTheStore As Boolean

        Dim afolderName As String

        ' Logs the requested path before parsing.
        WriteToLog("FetchFolder", "Path: " & folderName)

        ' Splits on "\" and drops empty pieces, so "\\Store\Inbox\Projects" becomes Store, Inbox,
        ' Projects. An input with no non-empty piece leaves the array empty, and reading element 0
        ' then goes to ErrorHandler, which returns Nothing.
        listOfFolders = folderName.Split(folderNames, StringSplitOptions.RemoveEmptyEntries)

        aFolders = olNamespace.Folders
        findTheFolder = False

        'See that the Folder represented by the first element of the string array exists.
        'This method can be called when the user is creating a new PowerRule or modifying
        'an Outlook Rule and wishes to Reference a Folder.  We need to ensure that
        'the user does not specify a folder path that does not exist on the box.  The
        'user could type whatever.  Or they could add a PowerRule, transfer the file to
        'another box, and then delete the referenced folder on the other box (before the
        'Rule is run).

        afolderName = listOfFolders(0)
        'Metadata.cs\GetMoreGenericFolderName (in the IE) will replace a "/" that is
        'present in a Store name with the escape code "%2F" so that such doesn't
        'interfere with parsing of the folder path (at the '\' character).
        'Here we must "reverify" such legacy stores that have a "/" present.
        afolderName = afolderName.Replace(("%2F"), "/")
        ' The "%2F" escape is turned back into "/" before the store name is logged and checked.
        WriteToLog("FetchFolder", "Store folder: " & afolderName)

        'The first element in the String array represents the 'name' of the Store (as fetchable
        'via FetchFolder (a String array and the '\' character).

        findTheStore = StoreIsPresent(olNamespace, afolderName)

        'IF NOT PRESENT:

        'If the User opted in to "AutoCreate Folders" the Store might not be present yet.
        If findTheStore Then
            ' A store that is found lets resolution go ahead without consulting the setting.
            findTheFolder = True
        Else
            ' Reads a per-user saved setting, with False as the default when it is absent. If it
            ' is not set, a missing store means nothing is resolved.
            justStoreNameWanted = GetSetting(YSUtil_GetAppTitle, "PowerRulesManager", "CreateRootFoldersWanted", False)

            If justStoreNameWanted Then
                findTheFolder = True
            Else
                ' findTheFolder stays False, so the method returns Nothing.
                WriteToLog("FetchFolder", "Note: User elected to not create unresolved folder paths...exiting")
            End If
        End If

        ' Logs which branch was taken.
        WriteToLog("FetchFolder", "findTheFolder: " & findTheFolder)

        ' When False, the walk is skipped and olAnotherFolder keeps its initial Nothing, which
        ' becomes the result.
        If findTheFolder Then

            'Use an additional startingFolderPoint value in the For loop
            'to 'jump' over the 'Store' string (that is, we assume that when
            'getting this far, the 'Store' folder DOES exist).
            startingFolderPoint = 0

            ' String.Contains compares ordinally and is not affected by Option Compare Text, so
            ' this test matches case exactly while the segment test below ignores case. With
            ' Store, Inbox, Projects, "Inbox" is at index 1, so startingFolderPoint becomes 2 and
            ' Projects is resolved under m_olInboxFolder rather than under the store.
            If folderName.Contains("\Inbox") Then

                For entryCount = 0 To listOfFolders.Length - 1

                    aFolderPath = listOfFolders(entryCount)

                    aFolderPath = aFolderPath.Replace(("%2F"), "/")

                    ' The segment test uses text comparison, so "inbox" would also match here once
                    ' the Contains test has passed.
                    If aFolderPath = "Inbox" Then
                        startingFolderPoint = entryCount + 1

                        'So as to be able to support local Store Inbox Rules
                        'to be exported as hard Outlook Rules to another
                        'mailbox (and not complain locally)

                        aFolders = Nothing

                        ' From now on, lookups start from the children of m_olInboxFolder and not
                        ' from the store's own tree.
                        aFolders = m_olInboxFolder.Folders

                        Exit For
                    End If

                Next

            ElseIf folderName.Contains("\All Public Folders") Then

                ' Same skipping rule for public folders: the segments up to and including "All
                ' Public Folders" are passed over, and the walk continues from the default
                ' all-public-folders folder.
                For entryCount = 0 To listOfFolders.Length - 1

                    aFolderPath = listOfFolders(entryCount)

                    aFolderPath = aFolderPath.Replace(("%2F"), "/")

                    If aFolderPath = "All Public Folders" Then
                        startingFolderPoint = entryCount + 1

                        olAnotherFolder = olNamespace.GetDefaultFolder(OlDefaultFolders.olPublicFoldersAllPublicFolders)

                        aFolders = Nothing

                        ' Continues from that folder's children; olAnotherFolder is then cleared
                        ' so a path ending here yields Nothing.
                        aFolders = olAnotherFolder.Folders

                        olAnotherFolder = Nothing

                        Exit For

                    End If

                Next

            End If

            ' From here to the end of the method, errors are ignored and the handler is never
            ' reached. A failed lookup simply leaves olAnotherFolder as Nothing. If neither
            ' special branch ran, startingFolderPoint is 0 and the store segment itself is looked
            ' up among the namespace's top-level folders.
            On Error Resume Next

            ' When the path ends at the skipped point, for example Store, Inbox,
            ' startingFolderPoint equals Length. The loop does not run and the result is Nothing.
            For entryCount = startingFolderPoint To listOfFolders.Length - 1

                ' Must be reset each pass: under Resume Next a failed assignment leaves the old
                ' value, which would otherwise look like a found folder.
                olAnotherFolder = Nothing

                aFolderPath = listOfFolders(entryCount)

                'Metadata.cs\GetMoreGenericFolderName (in the IE) will replace a "/" that is
                'present in a folder 'name' with the escape code "%2F" so that such doesn't
                'interfere with parsing of the folder path (at the '\' character).
                'Here we must "reverify" such legacy folders that have a "/" present.
                aFolderPath = aFolderPath.Replace(("%2F"), "/")

                'Try to fetch a folder that would normally be found in
                'the "All Public Folders" root folder.
                'If that fails, look again at the store Inbox folder level
                'just in case that Inbox rule was exported out as a
                'hard Outlook rule (and put in place in the
                'root folder of "All Public Folders").

                'olAnotherFolder stays a NOTHING value if the
                'subject folder is not found at the given Folders doorway.
                olAnotherFolder = aFolders(aFolderPath)

                ' The fallbacks run in a fixed order: find in the current parent, create in the
                ' current parent, find under m_olInboxFolder, then create under m_olInboxFolder.
                ' Missing folders are therefore created even when the store exists, whatever the
                ' saved setting says.
                If olAnotherFolder Is Nothing Then
                    olAnotherFolder = aFolders.Add(aFolderPath)

                    If olAnotherFolder Is Nothing Then
                        olAnotherFolder = m_olInboxFolder.Folders(aFolderPath)

                        ' If all four attempts fail, olAnotherFolder stays Nothing. The Folders
                        ' read below then fails silently and leaves aFolders as Nothing, so later
                        ' segments can only resolve through the m_olInboxFolder fallbacks.
                        If olAnotherFolder Is Nothing Then
                            olAnotherFolder = m_olInboxFolder.Folders.Add(aFolderPath)

                        End If
                    End If
                End If

                aFolders = Nothing

                ' Moves down one level, so the next segment is looked up among this folder's
                ' children.
                aFolders = olAnotherFolder.Folders

            Next

            ' olAnotherFolder still holds the folder for the last segment, and that folder is the
            ' result.
            aFolders = Nothing

        End If

        ' The result is the last segment's folder, or Nothing when the walk was skipped or the
        ' last segment could not be found or created.
        retVal = olAnotherFolder

        Return retVal

' Reached only by errors raised before On Error Resume Next, such as the empty split or the store
' check. It returns Nothing, because retVal has not been set by then.
ErrorHandler:
        Dim sMsgText As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsgText, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchAddressList")
        Return retVal

    End Function

End Class
