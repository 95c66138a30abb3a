' Stands in for Outlook's object model (Microsoft.Office.Interop.Outlook): the interfaces and enumerations
' the module uses, with the real names and values. The classes behind them are in OutlookStandIn (Mailbox.vb, Rules.vb).

Namespace Microsoft.Office.Interop.Outlook

    Public Interface Application
        Function GetNamespace(Type As String) As [NameSpace]
        ReadOnly Property Session As [NameSpace]
    End Interface

    Public Interface Explorer
    End Interface

    Public Interface Inspector
    End Interface

    ''' <summary>Only imported by the module (a class, since VB cannot import an interface).</summary>
    Public NotInheritable Class ItemProperties
        Private Sub New()
        End Sub
    End Class

    Public Interface [NameSpace]
        ReadOnly Property Accounts As Accounts
        ReadOnly Property AddressLists As AddressLists
        ReadOnly Property Categories As Categories
        ReadOnly Property CurrentUser As Recipient
        ReadOnly Property DefaultStore As Store
        ReadOnly Property ExchangeConnectionMode As OlExchangeConnectionMode
        ReadOnly Property Folders As Folders
        ReadOnly Property MAPIOBJECT As Object
        ReadOnly Property Stores As Stores
        Function GetAddressEntryFromID(ID As String) As AddressEntry
        Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
        Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
        Function GetSelectNamesDialog() As SelectNamesDialog
        Function GetStoreFromID(ID As String) As Store
        Function PickFolder() As MAPIFolder
    End Interface

    ''' <summary>Not an Outlook interface: what its lists share (Count, Item by 1-based number or by name), so that one stand-in class serves them.</summary>
    Public Interface _List(Of T)
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As T
    End Interface

    Public Interface Stores
        Inherits _List(Of Store), IEnumerable
    End Interface

    Public Interface Store
        ReadOnly Property DisplayName As String
        ReadOnly Property ExchangeStoreType As OlExchangeStoreType
        ReadOnly Property FilePath As String
        ReadOnly Property IsDataFileStore As Boolean
        ReadOnly Property StoreID As String
        Function GetRootFolder() As MAPIFolder
        Function GetRules() As Rules
    End Interface

    Public Interface MAPIFolder
        ReadOnly Property EntryID As String
        ReadOnly Property FolderPath As String
        ReadOnly Property Folders As Folders
        Property Name As String
        ReadOnly Property StoreID As String
    End Interface

    Public Interface Folder
        Inherits MAPIFolder
    End Interface

    Public Interface Folders
        Inherits _List(Of MAPIFolder), IEnumerable
        Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
    End Interface

    ''' <summary>
    ''' Outlook's Accounts can be walked with For Each, but this stub declares no IEnumerable, so
    ''' code built against it reaches accounts only through Count and Item.
    ''' </summary>
    Public Interface Accounts
        Inherits _List(Of Account)
    End Interface

    Public Interface Account
        ReadOnly Property DisplayName As String
    End Interface

    ''' <summary>
    ''' Outlook's AddressLists supports For Each; this stub declares no enumerator, so For Each over
    ''' it will not compile here.
    ''' </summary>
    Public Interface AddressLists
        Inherits _List(Of AddressList)
    End Interface

    Public Interface AddressList
        ReadOnly Property Name As String
    End Interface

    Public Interface AddressEntry
        Property Address As String
        ReadOnly Property AddressEntryUserType As OlAddressEntryUserType
        ReadOnly Property ID As String
        Property [Type] As String
        Function GetExchangeUser() As ExchangeUser
    End Interface

    Public Interface ExchangeUser
        ReadOnly Property PrimarySmtpAddress As String
    End Interface

    ''' <summary>
    ''' Outlook's Categories supports For Each; this stub offers only Count and Item.
    ''' </summary>
    Public Interface Categories
        Inherits _List(Of Category)
    End Interface

    Public Interface Category
        Property Name As String
    End Interface

    ''' <summary>
    ''' Outlook's Recipients can be enumerated with For Each; this stub declares no enumerator, so
    ''' recipients are reached only by Count and Item.
    ''' </summary>
    Public Interface Recipients
        Inherits _List(Of Recipient)
        Function Add(Name As String) As Recipient
        Sub Remove(Index As Integer)
        Function ResolveAll() As Boolean
    End Interface

    Public Interface Recipient
        ReadOnly Property Address As String
        Property AddressEntry As AddressEntry
        ReadOnly Property EntryID As String
        ReadOnly Property Name As String
        ReadOnly Property PropertyAccessor As PropertyAccessor
        ReadOnly Property Resolved As Boolean
        Property [Type] As Integer
        Function Resolve() As Boolean
    End Interface

    Public Interface PropertyAccessor
        Function GetProperty(SchemaName As String) As Object
    End Interface

    Public Interface SelectNamesDialog
        Property AllowMultipleSelection As Boolean
        Property Caption As String
        Property NumberOfRecipientSelectors As OlRecipientSelectors
        Property Recipients As Recipients
        Property ToLabel As String
        Function Display() As Boolean
        Sub SetDefaultDisplayMode(defaultMode As OlDefaultSelectNamesDisplayMode)
    End Interface

    ''' <summary>
    ''' Outlook's Rules supports For Each; this stub declares no enumerator, so rules are reached by
    ''' Count and Item.
    ''' </summary>
    Public Interface Rules
        Inherits _List(Of Rule)
        Function Create(Name As String, RuleType As OlRuleType) As Rule
        Sub Remove(Index As Object)
        Sub Save(Optional ShowProgress As Object = Nothing)
    End Interface

    ''' <summary>Exactly the 13 members CPowerRule implements.</summary>
    Public Interface _Rule
        ReadOnly Property Application As Application
        ReadOnly Property [Class] As OlObjectClass
        ReadOnly Property Session As [NameSpace]
        ReadOnly Property Parent As Object
        Property Name As String
        Property ExecutionOrder As Integer
        ReadOnly Property RuleType As OlRuleType
        Property Enabled As Boolean
        Sub Execute(Optional ShowProgress As Object = Nothing, Optional Folder As Object = Nothing, Optional IncludeSubfolders As Object = Nothing, Optional RuleExecuteOption As Object = Nothing)
        ReadOnly Property Actions As RuleActions
        ReadOnly Property Conditions As RuleConditions
        ReadOnly Property Exceptions As RuleConditions
        ReadOnly Property IsLocalRule As Boolean
    End Interface

    Public Interface Rule
        Inherits _Rule
    End Interface

    ''' <summary>
    ''' Outlook's RuleConditions collection can be enumerated; this stub gives only Count and the
    ''' integer Item.
    ''' </summary>
    Public Interface RuleConditions
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Integer) As RuleCondition
        ReadOnly Property Account As AccountRuleCondition
        ReadOnly Property AnyCategory As RuleCondition
        ReadOnly Property Body As TextRuleCondition
        ReadOnly Property BodyOrSubject As TextRuleCondition
        ReadOnly Property Category As CategoryRuleCondition
        ReadOnly Property CC As RuleCondition
        ReadOnly Property FormName As FormNameRuleCondition
        ReadOnly Property From As ToOrFromRuleCondition
        ReadOnly Property FromAnyRSSFeed As RuleCondition
        ReadOnly Property FromRssFeed As FromRssFeedRuleCondition
        ReadOnly Property HasAttachment As RuleCondition
        ReadOnly Property Importance As ImportanceRuleCondition
        ReadOnly Property MeetingInviteOrUpdate As RuleCondition
        ReadOnly Property MessageHeader As TextRuleCondition
        ReadOnly Property NotTo As RuleCondition
        ReadOnly Property OnLocalMachine As RuleCondition
        ReadOnly Property OnlyToMe As RuleCondition
        ReadOnly Property OnOtherMachine As RuleCondition
        ReadOnly Property RecipientAddress As AddressRuleCondition
        ReadOnly Property SenderAddress As AddressRuleCondition
        ReadOnly Property SenderInAddressList As SenderInAddressListRuleCondition
        ReadOnly Property SentTo As ToOrFromRuleCondition
        ReadOnly Property Subject As TextRuleCondition
        ReadOnly Property ToMe As RuleCondition
        ReadOnly Property ToOrCc As RuleCondition
    End Interface

    ''' <summary>What every condition has; the per-kind interfaces below add their value.</summary>
    Public Interface RuleCondition
        ReadOnly Property ConditionType As OlRuleConditionType
        Property Enabled As Boolean
    End Interface

    Public Interface TextRuleCondition
        Inherits RuleCondition
        Property Text As Object
    End Interface

    Public Interface AddressRuleCondition
        Inherits RuleCondition
        Property Address As Object
    End Interface

    Public Interface CategoryRuleCondition
        Inherits RuleCondition
        Property Categories As Object
    End Interface

    Public Interface FormNameRuleCondition
        Inherits RuleCondition
        Property FormName As Object
    End Interface

    Public Interface FromRssFeedRuleCondition
        Inherits RuleCondition
        Property FromRssFeed As Object
    End Interface

    Public Interface ImportanceRuleCondition
        Inherits RuleCondition
        Property Importance As OlImportance
    End Interface

    Public Interface AccountRuleCondition
        Inherits RuleCondition
        Property Account As Account
    End Interface

    Public Interface SenderInAddressListRuleCondition
        Inherits RuleCondition
        Property AddressList As AddressList
    End Interface

    Public Interface ToOrFromRuleCondition
        Inherits RuleCondition
        ReadOnly Property Recipients As Recipients
    End Interface

    ''' <summary>
    ''' Outlook's RuleActions collection can be enumerated; this stub gives only Count and the
    ''' integer Item.
    ''' </summary>
    Public Interface RuleActions
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Integer) As RuleAction
        ReadOnly Property AssignToCategory As AssignToCategoryRuleAction
        ReadOnly Property CC As SendRuleAction
        ReadOnly Property ClearCategories As RuleAction
        ReadOnly Property CopyToFolder As MoveOrCopyRuleAction
        ReadOnly Property Delete As RuleAction
        ReadOnly Property DeletePermanently As RuleAction
        ReadOnly Property DesktopAlert As RuleAction
        ReadOnly Property Forward As SendRuleAction
        ReadOnly Property ForwardAsAttachment As SendRuleAction
        ReadOnly Property MarkAsTask As MarkAsTaskRuleAction
        ReadOnly Property MoveToFolder As MoveOrCopyRuleAction
        ReadOnly Property NewItemAlert As NewItemAlertRuleAction
        ReadOnly Property NotifyDelivery As RuleAction
        ReadOnly Property NotifyRead As RuleAction
        ReadOnly Property PlaySound As PlaySoundRuleAction
        ReadOnly Property Redirect As SendRuleAction
        ReadOnly Property [Stop] As RuleAction
    End Interface

    ''' <summary>What every action has; the per-kind interfaces below add their value.</summary>
    Public Interface RuleAction
        ReadOnly Property ActionType As OlRuleActionType
        Property Enabled As Boolean
    End Interface

    Public Interface SendRuleAction
        Inherits RuleAction
        ReadOnly Property Recipients As Recipients
    End Interface

    Public Interface MoveOrCopyRuleAction
        Inherits RuleAction
        Property Folder As Folder
    End Interface

    Public Interface AssignToCategoryRuleAction
        Inherits RuleAction
        Property Categories As Object
    End Interface

    Public Interface MarkAsTaskRuleAction
        Inherits RuleAction
        Property FlagTo As String
        Property MarkInterval As OlMarkInterval
    End Interface

    Public Interface NewItemAlertRuleAction
        Inherits RuleAction
        Property Text As String
    End Interface

    Public Interface PlaySoundRuleAction
        Inherits RuleAction
        Property FilePath As String
    End Interface

    Public Enum OlAddressEntryUserType
        olExchangeUserAddressEntry = 0
        olSmtpAddressEntry = 30
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderDrafts = 16
        olPublicFoldersAllPublicFolders = 18
        olFolderJunk = 23
    End Enum

    Public Enum OlDefaultSelectNamesDisplayMode
        olDefaultMail = 1
    End Enum

    Public Enum OlExchangeConnectionMode
        olNoExchange = 0
        olCachedConnectedFull = 700
        olOnline = 800
    End Enum

    Public Enum OlExchangeStoreType
        olPrimaryExchangeMailbox = 0
        olExchangeMailbox = 1
        olExchangePublicFolder = 2
        olNotExchange = 3
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum OlMarkInterval
        olMarkToday = 0
        olMarkTomorrow = 1
        olMarkThisWeek = 2
        olMarkNextWeek = 3
        olMarkNoDate = 4
        olMarkComplete = 5
    End Enum

    Public Enum OlObjectClass
        olRule = 115
    End Enum

    Public Enum OlRecipientSelectors
        olShowNone = 0
        olShowTo = 1
    End Enum

    Public Enum OlRuleActionType
        olRuleActionUnknown = 0
        olRuleActionMoveToFolder = 1
        olRuleActionAssignToCategory = 2
        olRuleActionDelete = 3
        olRuleActionDeletePermanently = 4
        olRuleActionCopyToFolder = 5
        olRuleActionForward = 6
        olRuleActionForwardAsAttachment = 7
        olRuleActionRedirect = 8
        olRuleActionServerReply = 9
        olRuleActionTemplate = 10
        olRuleActionFlagForActionInDays = 11
        olRuleActionFlagColor = 12
        olRuleActionFlagClear = 13
        olRuleActionImportance = 14
        olRuleActionSensitivity = 15
        olRuleActionPrint = 16
        olRuleActionPlaySound = 17
        olRuleActionStartApplication = 18
        olRuleActionMarkRead = 19
        olRuleActionRunScript = 20
        olRuleActionStop = 21
        olRuleActionCustomAction = 22
        olRuleActionNewItemAlert = 23
        olRuleActionDesktopAlert = 24
        olRuleActionNotifyRead = 25
        olRuleActionNotifyDelivery = 26
        olRuleActionCcMessage = 27
        olRuleActionDefer = 28
        olRuleActionClearCategories = 30
        olRuleActionMarkAsTask = 41
    End Enum

    Public Enum OlRuleConditionType
        olConditionUnknown = 0
        olConditionFrom = 1
        olConditionSubject = 2
        olConditionAccount = 3
        olConditionOnlyToMe = 4
        olConditionTo = 5
        olConditionImportance = 6
        olConditionSensitivity = 7
        olConditionFlaggedForAction = 8
        olConditionCc = 9
        olConditionToOrCc = 10
        olConditionNotTo = 11
        olConditionSentTo = 12
        olConditionBody = 13
        olConditionBodyOrSubject = 14
        olConditionMessageHeader = 15
        olConditionRecipientAddress = 16
        olConditionSenderAddress = 17
        olConditionCategory = 18
        olConditionOOF = 19
        olConditionHasAttachment = 20
        olConditionSizeRange = 21
        olConditionDateRange = 22
        olConditionFormName = 23
        olConditionProperty = 24
        olConditionSenderInAddressBook = 25
        olConditionMeetingInviteOrUpdate = 26
        olConditionLocalMachineOnly = 27
        olConditionOtherMachine = 28
        olConditionAnyCategory = 29
        olConditionFromRssFeed = 30
        olConditionFromAnyRssFeed = 31
    End Enum

    Public Enum OlRuleExecuteOption
        olRuleExecuteAllMessages = 0
        olRuleExecuteReadMessages = 1
        olRuleExecuteUnreadMessages = 2
    End Enum

    Public Enum OlRuleType
        olRuleReceive = 0
        olRuleSend = 1
    End Enum

End Namespace
