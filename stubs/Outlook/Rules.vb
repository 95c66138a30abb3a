' Stands in for Outlook's rules: a store's Rules, each Rule with its conditions, actions and exceptions.
' A rule is kept as XML (Rule.ToXml / Rule.FromXml) when saved, exported or copied out of the store.
Imports System.Xml.Linq
Imports OL = Microsoft.Office.Interop.Outlook

Namespace OutlookStandIn

    ''' <summary>A store's rules, in execution order (ExecutionOrder = 1-based index). Save validates and commits them.</summary>
    Public Class Rules
        Inherits NamedList(Of Rule, OL.Rule)
        Implements OL.Rules

        Friend ReadOnly Store As Store

        Friend Sub New(store As Store, data As IEnumerable(Of XElement))
            MyBase.New(New List(Of Rule), Function(r) r.Name, "rule")
            Me.Store = store
            For Each e As XElement In data
                List.Add(Rule.FromXml(Me, e))
            Next
        End Sub

        ''' <summary>Appends a new, enabled rule with nothing set.</summary>
        Public Function Create(Name As String, RuleType As OL.OlRuleType) As OL.Rule Implements OL.Rules.Create
            Dim r As New Rule(Me, Name, RuleType)
            List.Add(r)
            Return r
        End Function

        Public Sub Remove(Index As Object) Implements OL.Rules.Remove
            Dim r As Rule = CType(Item(Index), Rule)
            r.Removed()
            List.Remove(r)
        End Sub

        ''' <summary>Raises E_FAIL, saving nothing, when a rule lacks a value one of its parts needs.</summary>
        Public Sub Save(Optional ShowProgress As Object = Nothing) Implements OL.Rules.Save
            For Each r As Rule In List
                Dim missing As String = r.MissingValue()
                If missing <> "" Then Throw Fail("The rule '" & r.Name & "' cannot be saved: " & missing & ".")
            Next
            Store.SaveRuleData(List.Select(Function(r) r.ToXml()).ToList())
        End Sub

        Friend Sub MoveTo(r As Rule, order As Integer)
            List.Remove(r)
            List.Insert(Math.Max(0, Math.Min(List.Count, order - 1)), r)
        End Sub
    End Class

    Public Class Rule
        Implements OL.Rule

        Private ReadOnly m_owner As Rules
        Private ReadOnly m_type As OL.OlRuleType
        Private ReadOnly m_conditions As RuleConditions
        Private ReadOnly m_exceptions As RuleConditions
        Private ReadOnly m_actions As RuleActions
        Private m_name As String
        Private m_enabled As Boolean = True
        Private m_order As Integer

        Friend Sub New(owner As Rules, name As String, type As OL.OlRuleType)
            m_owner = owner
            m_name = name
            m_type = type
            m_conditions = New RuleConditions(owner.Store.Session)
            m_exceptions = New RuleConditions(owner.Store.Session)
            m_actions = New RuleActions(owner.Store.Session)
        End Sub

        Public ReadOnly Property Actions As OL.RuleActions Implements OL._Rule.Actions
            Get
                Return m_actions
            End Get
        End Property

        Public ReadOnly Property Application As OL.Application Implements OL._Rule.Application
            Get
                Return m_owner.Store.Session.App
            End Get
        End Property

        Public ReadOnly Property [Class] As OL.OlObjectClass Implements OL._Rule.Class
            Get
                Return OL.OlObjectClass.olRule
            End Get
        End Property

        Public ReadOnly Property Conditions As OL.RuleConditions Implements OL._Rule.Conditions
            Get
                Return m_conditions
            End Get
        End Property

        ''' <summary>Turning on a rule that lacks a needed value raises E_FAIL and leaves it as it was.</summary>
        Public Property Enabled As Boolean Implements OL._Rule.Enabled
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                If value Then
                    Dim missing As String = MissingValue()
                    If missing <> "" Then Throw Fail("The rule '" & m_name & "' cannot be enabled: " & missing & ".")
                End If
                m_enabled = value
            End Set
        End Property

        Public ReadOnly Property Exceptions As OL.RuleConditions Implements OL._Rule.Exceptions
            Get
                Return m_exceptions
            End Get
        End Property

        ''' <summary>No mail is processed: the request is written to the run log.</summary>
        Public Sub Execute(Optional ShowProgress As Object = Nothing, Optional Folder As Object = Nothing, Optional IncludeSubfolders As Object = Nothing, Optional RuleExecuteOption As Object = Nothing) Implements OL._Rule.Execute
            ' ShowProgress is ignored here, whereas Outlook's Rule.Execute shows a progress dialog
            ' while the rule runs when ShowProgress is True.
            Dim target As OL.MAPIFolder = TryCast(Folder, OL.MAPIFolder)
            If target Is Nothing Then target = m_owner.Store.Session.GetDefaultFolder(OL.OlDefaultFolders.olFolderInbox)
            Dim subfolders As Boolean = IncludeSubfolders IsNot Nothing AndAlso Not TypeOf IncludeSubfolders Is Reflection.Missing AndAlso CBool(IncludeSubfolders)
            Dim opt As OL.OlRuleExecuteOption = OL.OlRuleExecuteOption.olRuleExecuteAllMessages
            If RuleExecuteOption IsNot Nothing AndAlso Not TypeOf RuleExecuteOption Is Reflection.Missing Then opt = CType(CInt(RuleExecuteOption), OL.OlRuleExecuteOption)
            Log("Execute rule '" & m_name & "' on folder '" & target.FolderPath & "', include subfolders: " & subfolders & ", option: " & opt.ToString())
        End Sub

        Public Property ExecutionOrder As Integer Implements OL._Rule.ExecutionOrder
            Get
                Dim i As Integer = m_owner.List.IndexOf(Me)
                Return If(i < 0, m_order, i + 1)
            End Get
            Set(value As Integer)
                If m_owner.List.Contains(Me) Then m_owner.MoveTo(Me, value) Else m_order = value
            End Set
        End Property

        ''' <summary>A rule of a data file, or one that uses a part only the client can do.</summary>
        Public ReadOnly Property IsLocalRule As Boolean Implements OL._Rule.IsLocalRule
            Get
                If m_owner.Store.IsDataFileStore OrElse m_conditions.OnLocalMachine.Enabled Then Return True
                Dim clientOnly() As OL.OlRuleActionType = {OL.OlRuleActionType.olRuleActionPlaySound, OL.OlRuleActionType.olRuleActionNewItemAlert,
                    OL.OlRuleActionType.olRuleActionDesktopAlert, OL.OlRuleActionType.olRuleActionMarkAsTask, OL.OlRuleActionType.olRuleActionAssignToCategory,
                    OL.OlRuleActionType.olRuleActionClearCategories}
                If m_actions.Items.Any(Function(a) a.Enabled AndAlso clientOnly.Contains(a.ActionType)) Then Return True
                For Each a As MoveOrCopyRuleAction In {m_actions.MoveToFolder, m_actions.CopyToFolder}
                    If a.Enabled AndAlso a.Folder IsNot Nothing AndAlso a.Folder.StoreID <> m_owner.Store.StoreID Then Return True
                Next
                Return False
            End Get
        End Property

        Public Property Name As String Implements OL._Rule.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
            End Set
        End Property

        Public ReadOnly Property Parent As Object Implements OL._Rule.Parent
            Get
                Return m_owner
            End Get
        End Property

        Public ReadOnly Property RuleType As OL.OlRuleType Implements OL._Rule.RuleType
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property Session As OL.NameSpace Implements OL._Rule.Session
            Get
                Return m_owner.Store.Session
            End Get
        End Property

        Friend Sub Removed()
            m_order = ExecutionOrder
        End Sub

        ''' <summary>What the first enabled condition, action or exception lacks, or "".</summary>
        Friend Function MissingValue() As String
            For Each part As RulePart In m_conditions.Items.Cast(Of RulePart)().Concat(m_actions.Items).Concat(m_exceptions.Items)
                If part.Enabled Then
                    Dim missing As String = part.Missing()
                    If missing <> "" Then Return missing
                End If
            Next
            Return ""
        End Function

        Friend Function ToXml() As XElement
            Return New XElement("rule", New XAttribute("name", m_name), New XAttribute("type", m_type.ToString()), New XAttribute("enabled", m_enabled),
                New XElement("conditions", m_conditions.Items.Select(Function(c) c.ToXml()).Where(Function(e) e IsNot Nothing)),
                New XElement("actions", m_actions.Items.Select(Function(a) a.ToXml()).Where(Function(e) e IsNot Nothing)),
                New XElement("exceptions", m_exceptions.Items.Select(Function(c) c.ToXml()).Where(Function(e) e IsNot Nothing)))
        End Function

        Friend Shared Function FromXml(owner As Rules, e As XElement) As Rule
            Dim r As New Rule(owner, e.@name, CType([Enum].Parse(GetType(OL.OlRuleType), e.@type), OL.OlRuleType))
            r.m_enabled = CBool(e.@enabled)
            r.m_conditions.ReadXml(e.<conditions>.FirstOrDefault())
            r.m_actions.ReadXml(e.<actions>.FirstOrDefault())
            r.m_exceptions.ReadXml(e.<exceptions>.FirstOrDefault())
            Return r
        End Function
    End Class

    ''' <summary>What conditions and actions share: an on/off flag, the values they hold, and how they are saved.
    ''' Many hold a list of words (saved under the element name given) or people; the others override Missing/WriteValues/ReadValues.</summary>
    Public MustInherit Class RulePart
        Friend ReadOnly Session As [NameSpace]
        ''' <summary>The people of a part that holds people (set by its constructor), else Nothing.</summary>
        Protected People As Recipients
        Private ReadOnly m_wordsName As String
        Private ReadOnly m_wordsMissing As String
        Private m_words As String()
        Private m_enabled As Boolean

        Friend Sub New(session As [NameSpace], wordsName As String, wordsMissing As String)
            Me.Session = session
            m_wordsName = wordsName
            m_wordsMissing = wordsMissing
        End Sub

        Friend MustOverride ReadOnly Property TypeName As String

        ''' <summary>Public so that late-bound code (x.Enabled = True) reaches it.</summary>
        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                m_enabled = value
            End Set
        End Property

        ''' <summary>The list of words, set as String(), String or any list and read back as a String() copy.</summary>
        Protected Property Words As Object
            Get
                Return If(m_words Is Nothing, Nothing, m_words.Clone())
            End Get
            Set(value As Object)
                m_words = ToStrings(value)
            End Set
        End Property

        ''' <summary>What this part lacks when enabled, or "".</summary>
        Friend Overridable Function Missing() As String
            If m_wordsName IsNot Nothing AndAlso Not HasText(m_words) Then Return m_wordsMissing
            Return If(People IsNot Nothing AndAlso People.Count = 0, "no people for " & TypeName, "")
        End Function

        Friend Overridable Sub WriteValues(e As XElement)
            If m_words IsNot Nothing Then e.Add(New XElement(m_wordsName, m_words.Select(Function(s) New XElement("v", s))))
            If People IsNot Nothing Then e.Add(People.List.Select(Function(r) r.ToXml()))
        End Sub

        Friend Overridable Sub ReadValues(e As XElement)
            Dim list As XElement = If(m_wordsName Is Nothing, Nothing, e.Element(m_wordsName))
            If list IsNot Nothing Then m_words = list.<v>.Select(Function(v) v.Value).ToArray()
            If People IsNot Nothing Then People.List.AddRange(e.<recipient>.Select(Function(r) Recipient.FromXml(Session, r)))
        End Sub

        ''' <summary>Nothing for a part that is off and holds nothing.</summary>
        Friend Function ToXml() As XElement
            Dim e As New XElement("part", New XAttribute("type", TypeName), New XAttribute("enabled", m_enabled))
            WriteValues(e)
            Return If(m_enabled OrElse e.HasElements, e, Nothing)
        End Function

        Friend Sub ReadXml(e As XElement)
            m_enabled = CBool(e.@enabled)
            ReadValues(e)
        End Sub
    End Class

    Public Class RuleConditions
        Implements OL.RuleConditions, IEnumerable

        Friend ReadOnly Items As New List(Of RuleCondition)

        ''' <summary>One condition object for every condition type, enabled or not.</summary>
        Friend Sub New(session As [NameSpace])
            For Each t As OL.OlRuleConditionType In [Enum].GetValues(GetType(OL.OlRuleConditionType))
                Items.Add(RuleCondition.Make(session, t))
            Next
            Items.RemoveAt(0)
            Account = Find(OL.OlRuleConditionType.olConditionAccount)
            AnyCategory = Find(OL.OlRuleConditionType.olConditionAnyCategory)
            Body = Find(OL.OlRuleConditionType.olConditionBody)
            BodyOrSubject = Find(OL.OlRuleConditionType.olConditionBodyOrSubject)
            Category = Find(OL.OlRuleConditionType.olConditionCategory)
            CC = Find(OL.OlRuleConditionType.olConditionCc)
            FormName = Find(OL.OlRuleConditionType.olConditionFormName)
            From = Find(OL.OlRuleConditionType.olConditionFrom)
            FromAnyRSSFeed = Find(OL.OlRuleConditionType.olConditionFromAnyRssFeed)
            FromRssFeed = Find(OL.OlRuleConditionType.olConditionFromRssFeed)
            HasAttachment = Find(OL.OlRuleConditionType.olConditionHasAttachment)
            Importance = Find(OL.OlRuleConditionType.olConditionImportance)
            MeetingInviteOrUpdate = Find(OL.OlRuleConditionType.olConditionMeetingInviteOrUpdate)
            MessageHeader = Find(OL.OlRuleConditionType.olConditionMessageHeader)
            NotTo = Find(OL.OlRuleConditionType.olConditionNotTo)
            OnLocalMachine = Find(OL.OlRuleConditionType.olConditionLocalMachineOnly)
            OnlyToMe = Find(OL.OlRuleConditionType.olConditionOnlyToMe)
            OnOtherMachine = Find(OL.OlRuleConditionType.olConditionOtherMachine)
            RecipientAddress = Find(OL.OlRuleConditionType.olConditionRecipientAddress)
            SenderAddress = Find(OL.OlRuleConditionType.olConditionSenderAddress)
            SenderInAddressList = Find(OL.OlRuleConditionType.olConditionSenderInAddressBook)
            SentTo = Find(OL.OlRuleConditionType.olConditionSentTo)
            Subject = Find(OL.OlRuleConditionType.olConditionSubject)
            ToMe = Find(OL.OlRuleConditionType.olConditionTo)
            ToOrCc = Find(OL.OlRuleConditionType.olConditionToOrCc)
        End Sub

        Private Function Find(t As OL.OlRuleConditionType) As RuleCondition
            Return Items.First(Function(c) c.ConditionType = t)
        End Function

        Friend Sub ReadXml(e As XElement)
            If e Is Nothing Then Return
            For Each p As XElement In e.<part>
                Find(CType([Enum].Parse(GetType(OL.OlRuleConditionType), p.@type), OL.OlRuleConditionType)).ReadXml(p)
            Next
        End Sub

        Public ReadOnly Property Count As Integer Implements OL.RuleConditions.Count
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As OL.RuleCondition Implements OL.RuleConditions.Item
            Get
                Return ItemOf(Items, Index, Function(c) c.TypeName, "condition")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

        ''' <summary>The conditions by kind, set in New.</summary>
        Public ReadOnly Property Account As OL.AccountRuleCondition Implements OL.RuleConditions.Account
        Public ReadOnly Property AnyCategory As OL.RuleCondition Implements OL.RuleConditions.AnyCategory
        Public ReadOnly Property Body As OL.TextRuleCondition Implements OL.RuleConditions.Body
        Public ReadOnly Property BodyOrSubject As OL.TextRuleCondition Implements OL.RuleConditions.BodyOrSubject
        Public ReadOnly Property Category As OL.CategoryRuleCondition Implements OL.RuleConditions.Category
        Public ReadOnly Property CC As OL.RuleCondition Implements OL.RuleConditions.CC
        Public ReadOnly Property FormName As OL.FormNameRuleCondition Implements OL.RuleConditions.FormName
        Public ReadOnly Property From As OL.ToOrFromRuleCondition Implements OL.RuleConditions.From
        Public ReadOnly Property FromAnyRSSFeed As OL.RuleCondition Implements OL.RuleConditions.FromAnyRSSFeed
        Public ReadOnly Property FromRssFeed As OL.FromRssFeedRuleCondition Implements OL.RuleConditions.FromRssFeed
        Public ReadOnly Property HasAttachment As OL.RuleCondition Implements OL.RuleConditions.HasAttachment
        Public ReadOnly Property Importance As OL.ImportanceRuleCondition Implements OL.RuleConditions.Importance
        Public ReadOnly Property MeetingInviteOrUpdate As OL.RuleCondition Implements OL.RuleConditions.MeetingInviteOrUpdate
        Public ReadOnly Property MessageHeader As OL.TextRuleCondition Implements OL.RuleConditions.MessageHeader
        Public ReadOnly Property NotTo As OL.RuleCondition Implements OL.RuleConditions.NotTo
        Public ReadOnly Property OnLocalMachine As OL.RuleCondition Implements OL.RuleConditions.OnLocalMachine
        Public ReadOnly Property OnlyToMe As OL.RuleCondition Implements OL.RuleConditions.OnlyToMe
        Public ReadOnly Property OnOtherMachine As OL.RuleCondition Implements OL.RuleConditions.OnOtherMachine
        Public ReadOnly Property RecipientAddress As OL.AddressRuleCondition Implements OL.RuleConditions.RecipientAddress
        Public ReadOnly Property SenderAddress As OL.AddressRuleCondition Implements OL.RuleConditions.SenderAddress
        Public ReadOnly Property SenderInAddressList As OL.SenderInAddressListRuleCondition Implements OL.RuleConditions.SenderInAddressList
        Public ReadOnly Property SentTo As OL.ToOrFromRuleCondition Implements OL.RuleConditions.SentTo
        Public ReadOnly Property Subject As OL.TextRuleCondition Implements OL.RuleConditions.Subject
        Public ReadOnly Property ToMe As OL.RuleCondition Implements OL.RuleConditions.ToMe
        Public ReadOnly Property ToOrCc As OL.RuleCondition Implements OL.RuleConditions.ToOrCc
    End Class

    ''' <summary>A condition that is only on or off; the base of the conditions that hold a value.</summary>
    Public Class RuleCondition
        Inherits RulePart
        Implements OL.RuleCondition

        Private ReadOnly m_type As OL.OlRuleConditionType

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType, Optional wordsName As String = Nothing, Optional wordsMissing As String = Nothing)
            MyBase.New(session, wordsName, wordsMissing)
            m_type = type
        End Sub

        Friend Shared Function Make(session As [NameSpace], t As OL.OlRuleConditionType) As RuleCondition
            Select Case t
                Case OL.OlRuleConditionType.olConditionSubject, OL.OlRuleConditionType.olConditionBody,
                     OL.OlRuleConditionType.olConditionBodyOrSubject, OL.OlRuleConditionType.olConditionMessageHeader
                    Return New TextRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionRecipientAddress, OL.OlRuleConditionType.olConditionSenderAddress
                    Return New AddressRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionFrom, OL.OlRuleConditionType.olConditionSentTo
                    Return New ToOrFromRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionCategory
                    Return New CategoryRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionFormName
                    Return New FormNameRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionFromRssFeed
                    Return New FromRssFeedRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionImportance
                    Return New ImportanceRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionAccount
                    Return New AccountRuleCondition(session, t)
                Case OL.OlRuleConditionType.olConditionSenderInAddressBook
                    Return New SenderInAddressListRuleCondition(session, t)
                Case Else
                    Return New RuleCondition(session, t)
            End Select
        End Function

        Friend Overrides ReadOnly Property TypeName As String
            Get
                Return m_type.ToString()
            End Get
        End Property

        Public ReadOnly Property ConditionType As OL.OlRuleConditionType Implements OL.RuleCondition.ConditionType
            Get
                Return m_type
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.RuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>Subject, body, body-or-subject and message header words.</summary>
    Public Class TextRuleCondition
        Inherits RuleCondition
        Implements OL.TextRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type, "text", "no text for " & type.ToString())
        End Sub

        Public Property Text As Object Implements OL.TextRuleCondition.Text
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    ''' <summary>Sender and recipient address words.</summary>
    Public Class AddressRuleCondition
        Inherits RuleCondition
        Implements OL.AddressRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type, "address", "no address for " & type.ToString())
        End Sub

        Public Property Address As Object Implements OL.AddressRuleCondition.Address
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    Public Class CategoryRuleCondition
        Inherits RuleCondition
        Implements OL.CategoryRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type, "categories", "no category")
        End Sub

        Public Property Categories As Object Implements OL.CategoryRuleCondition.Categories
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    Public Class FormNameRuleCondition
        Inherits RuleCondition
        Implements OL.FormNameRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type, "formName", "no form name")
        End Sub

        Public Property FormName As Object Implements OL.FormNameRuleCondition.FormName
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    Public Class FromRssFeedRuleCondition
        Inherits RuleCondition
        Implements OL.FromRssFeedRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type, "feeds", "no RSS feed")
        End Sub

        Public Property FromRssFeed As Object Implements OL.FromRssFeedRuleCondition.FromRssFeed
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    Public Class ImportanceRuleCondition
        Inherits RuleCondition
        Implements OL.ImportanceRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
            Importance = OL.OlImportance.olImportanceNormal
        End Sub

        Public Property Importance As OL.OlImportance Implements OL.ImportanceRuleCondition.Importance

        Friend Overrides Sub WriteValues(e As XElement)
            If Importance <> OL.OlImportance.olImportanceNormal Then e.Add(New XElement("importance", Importance.ToString()))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            If e.<importance>.Any() Then Importance = CType([Enum].Parse(GetType(OL.OlImportance), e.<importance>.Value), OL.OlImportance)
        End Sub
    End Class

    Public Class AccountRuleCondition
        Inherits RuleCondition
        Implements OL.AccountRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property Account As OL.Account Implements OL.AccountRuleCondition.Account

        Friend Overrides Function Missing() As String
            Return If(Account Is Nothing, "no account", "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            If Account IsNot Nothing Then e.Add(New XElement("account", Account.DisplayName))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            Dim name As String = e.<account>.Value
            If name IsNot Nothing Then Account = Session.AccountList.FirstOrDefault(Function(a) String.Equals(a.DisplayName, name, StringComparison.OrdinalIgnoreCase))
        End Sub
    End Class

    Public Class SenderInAddressListRuleCondition
        Inherits RuleCondition
        Implements OL.SenderInAddressListRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property AddressList As OL.AddressList Implements OL.SenderInAddressListRuleCondition.AddressList

        Friend Overrides Function Missing() As String
            Return If(AddressList Is Nothing, "no address list", "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            If AddressList IsNot Nothing Then e.Add(New XElement("addressList", AddressList.Name))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            Dim name As String = e.<addressList>.Value
            If name IsNot Nothing Then AddressList = Session.AddressListList.FirstOrDefault(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
        End Sub
    End Class

    ''' <summary>From and sent-to people.</summary>
    Public Class ToOrFromRuleCondition
        Inherits RuleCondition
        Implements OL.ToOrFromRuleCondition

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
            People = New Recipients(session)
        End Sub

        Public ReadOnly Property Recipients As OL.Recipients Implements OL.ToOrFromRuleCondition.Recipients
            Get
                Return People
            End Get
        End Property
    End Class

    Public Class RuleActions
        Implements OL.RuleActions, IEnumerable

        Friend ReadOnly Items As New List(Of RuleAction)

        ''' <summary>One action object for every action type, enabled or not.</summary>
        Friend Sub New(session As [NameSpace])
            For Each t As OL.OlRuleActionType In [Enum].GetValues(GetType(OL.OlRuleActionType))
                Items.Add(RuleAction.Make(session, t))
            Next
            Items.RemoveAt(0)
            AssignToCategory = Find(OL.OlRuleActionType.olRuleActionAssignToCategory)
            CC = Find(OL.OlRuleActionType.olRuleActionCcMessage)
            ClearCategories = Find(OL.OlRuleActionType.olRuleActionClearCategories)
            CopyToFolder = Find(OL.OlRuleActionType.olRuleActionCopyToFolder)
            Delete = Find(OL.OlRuleActionType.olRuleActionDelete)
            DeletePermanently = Find(OL.OlRuleActionType.olRuleActionDeletePermanently)
            DesktopAlert = Find(OL.OlRuleActionType.olRuleActionDesktopAlert)
            Forward = Find(OL.OlRuleActionType.olRuleActionForward)
            ForwardAsAttachment = Find(OL.OlRuleActionType.olRuleActionForwardAsAttachment)
            MarkAsTask = Find(OL.OlRuleActionType.olRuleActionMarkAsTask)
            MoveToFolder = Find(OL.OlRuleActionType.olRuleActionMoveToFolder)
            NewItemAlert = Find(OL.OlRuleActionType.olRuleActionNewItemAlert)
            NotifyDelivery = Find(OL.OlRuleActionType.olRuleActionNotifyDelivery)
            NotifyRead = Find(OL.OlRuleActionType.olRuleActionNotifyRead)
            PlaySound = Find(OL.OlRuleActionType.olRuleActionPlaySound)
            Redirect = Find(OL.OlRuleActionType.olRuleActionRedirect)
            [Stop] = Find(OL.OlRuleActionType.olRuleActionStop)
        End Sub

        Private Function Find(t As OL.OlRuleActionType) As RuleAction
            Return Items.First(Function(a) a.ActionType = t)
        End Function

        Friend Sub ReadXml(e As XElement)
            If e Is Nothing Then Return
            For Each p As XElement In e.<part>
                Find(CType([Enum].Parse(GetType(OL.OlRuleActionType), p.@type), OL.OlRuleActionType)).ReadXml(p)
            Next
        End Sub

        Public ReadOnly Property Count As Integer Implements OL.RuleActions.Count
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As OL.RuleAction Implements OL.RuleActions.Item
            Get
                Return ItemOf(Items, Index, Function(a) a.TypeName, "action")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

        ''' <summary>The actions by kind, set in New.</summary>
        Public ReadOnly Property AssignToCategory As OL.AssignToCategoryRuleAction Implements OL.RuleActions.AssignToCategory
        Public ReadOnly Property CC As OL.SendRuleAction Implements OL.RuleActions.CC
        Public ReadOnly Property ClearCategories As OL.RuleAction Implements OL.RuleActions.ClearCategories
        Public ReadOnly Property CopyToFolder As OL.MoveOrCopyRuleAction Implements OL.RuleActions.CopyToFolder
        Public ReadOnly Property Delete As OL.RuleAction Implements OL.RuleActions.Delete
        Public ReadOnly Property DeletePermanently As OL.RuleAction Implements OL.RuleActions.DeletePermanently
        Public ReadOnly Property DesktopAlert As OL.RuleAction Implements OL.RuleActions.DesktopAlert
        Public ReadOnly Property Forward As OL.SendRuleAction Implements OL.RuleActions.Forward
        Public ReadOnly Property ForwardAsAttachment As OL.SendRuleAction Implements OL.RuleActions.ForwardAsAttachment
        Public ReadOnly Property MarkAsTask As OL.MarkAsTaskRuleAction Implements OL.RuleActions.MarkAsTask
        Public ReadOnly Property MoveToFolder As OL.MoveOrCopyRuleAction Implements OL.RuleActions.MoveToFolder
        Public ReadOnly Property NewItemAlert As OL.NewItemAlertRuleAction Implements OL.RuleActions.NewItemAlert
        Public ReadOnly Property NotifyDelivery As OL.RuleAction Implements OL.RuleActions.NotifyDelivery
        Public ReadOnly Property NotifyRead As OL.RuleAction Implements OL.RuleActions.NotifyRead
        Public ReadOnly Property PlaySound As OL.PlaySoundRuleAction Implements OL.RuleActions.PlaySound
        Public ReadOnly Property Redirect As OL.SendRuleAction Implements OL.RuleActions.Redirect
        Public ReadOnly Property [Stop] As OL.RuleAction Implements OL.RuleActions.[Stop]
    End Class

    ''' <summary>An action that is only on or off; the base of the actions that hold a value.</summary>
    Public Class RuleAction
        Inherits RulePart
        Implements OL.RuleAction

        Private ReadOnly m_type As OL.OlRuleActionType

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType, Optional wordsName As String = Nothing, Optional wordsMissing As String = Nothing)
            MyBase.New(session, wordsName, wordsMissing)
            m_type = type
        End Sub

        Friend Shared Function Make(session As [NameSpace], t As OL.OlRuleActionType) As RuleAction
            Select Case t
                Case OL.OlRuleActionType.olRuleActionMoveToFolder, OL.OlRuleActionType.olRuleActionCopyToFolder
                    Return New MoveOrCopyRuleAction(session, t)
                Case OL.OlRuleActionType.olRuleActionForward, OL.OlRuleActionType.olRuleActionForwardAsAttachment,
                     OL.OlRuleActionType.olRuleActionRedirect, OL.OlRuleActionType.olRuleActionCcMessage
                    Return New SendRuleAction(session, t)
                Case OL.OlRuleActionType.olRuleActionAssignToCategory
                    Return New AssignToCategoryRuleAction(session, t)
                Case OL.OlRuleActionType.olRuleActionMarkAsTask
                    Return New MarkAsTaskRuleAction(session, t)
                Case OL.OlRuleActionType.olRuleActionNewItemAlert
                    Return New NewItemAlertRuleAction(session, t)
                Case OL.OlRuleActionType.olRuleActionPlaySound
                    Return New PlaySoundRuleAction(session, t)
                Case Else
                    Return New RuleAction(session, t)
            End Select
        End Function

        Friend Overrides ReadOnly Property TypeName As String
            Get
                Return m_type.ToString()
            End Get
        End Property

        Public ReadOnly Property ActionType As OL.OlRuleActionType Implements OL.RuleAction.ActionType
            Get
                Return m_type
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.RuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>Forward, forward as attachment, redirect and CC: the people to send to.</summary>
    Public Class SendRuleAction
        Inherits RuleAction
        Implements OL.SendRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
            People = New Recipients(session)
        End Sub

        Public ReadOnly Property Recipients As OL.Recipients Implements OL.SendRuleAction.Recipients
            Get
                Return People
            End Get
        End Property
    End Class

    ''' <summary>Move or copy to a folder, saved as its store and the folder names below the store's root.</summary>
    Public Class MoveOrCopyRuleAction
        Inherits RuleAction
        Implements OL.MoveOrCopyRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
        End Sub

        Public Property Folder As OL.Folder Implements OL.MoveOrCopyRuleAction.Folder

        Friend Overrides Function Missing() As String
            Return If(Folder Is Nothing, "no folder for " & TypeName, "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            Dim f As Folder = TryCast(Folder, Folder)
            If f IsNot Nothing Then e.Add(New XElement("folder", New XAttribute("store", f.StoreID), f.PathNames().Select(Function(n) New XElement("name", n))))
        End Sub

        ''' <summary>Finds the folder again, creating any part of its path that is gone.</summary>
        Friend Overrides Sub ReadValues(e As XElement)
            Dim saved As XElement = e.<folder>.FirstOrDefault()
            If saved Is Nothing Then Return
            Dim st As Store = Session.StoreList.FirstOrDefault(Function(s) s.StoreID = saved.@store)
            If st Is Nothing Then Return
            Dim f As Folder = st.Root
            For Each n As XElement In saved.<name>
                Dim children As Folders = CType(f.Folders, Folders)
                f = children.List.FirstOrDefault(Function(c) String.Equals(c.Name, n.Value, StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then f = CType(children.Add(n.Value), Folder)
            Next
            Folder = f
        End Sub
    End Class

    Public Class AssignToCategoryRuleAction
        Inherits RuleAction
        Implements OL.AssignToCategoryRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type, "categories", "no category to assign")
        End Sub

        Public Property Categories As Object Implements OL.AssignToCategoryRuleAction.Categories
            Get
                Return Words
            End Get
            Set(value As Object)
                Words = value
            End Set
        End Property
    End Class

    Public Class MarkAsTaskRuleAction
        Inherits RuleAction
        Implements OL.MarkAsTaskRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
            FlagTo = "Follow up"
            MarkInterval = OL.OlMarkInterval.olMarkToday
        End Sub

        Public Property FlagTo As String Implements OL.MarkAsTaskRuleAction.FlagTo
        Public Property MarkInterval As OL.OlMarkInterval Implements OL.MarkAsTaskRuleAction.MarkInterval

        Friend Overrides Sub WriteValues(e As XElement)
            If FlagTo <> "Follow up" OrElse MarkInterval <> OL.OlMarkInterval.olMarkToday Then e.Add(New XElement("flagTo", FlagTo), New XElement("markInterval", CInt(MarkInterval)))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            If e.<flagTo>.Any() Then FlagTo = e.<flagTo>.Value
            If e.<markInterval>.Any() Then MarkInterval = CType(CInt(e.<markInterval>.Value), OL.OlMarkInterval)
        End Sub
    End Class

    Public Class NewItemAlertRuleAction
        Inherits RuleAction
        Implements OL.NewItemAlertRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
        End Sub

        Public Property Text As String Implements OL.NewItemAlertRuleAction.Text

        Friend Overrides Function Missing() As String
            Return If(String.IsNullOrEmpty(Text), "no alert text", "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            If Text IsNot Nothing Then e.Add(New XElement("text", Text))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            Text = e.<text>.Value
        End Sub
    End Class

    Public Class PlaySoundRuleAction
        Inherits RuleAction
        Implements OL.PlaySoundRuleAction

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
        End Sub

        Public Property FilePath As String Implements OL.PlaySoundRuleAction.FilePath

        Friend Overrides Function Missing() As String
            Return If(String.IsNullOrEmpty(FilePath), "no sound file", "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            If FilePath IsNot Nothing Then e.Add(New XElement("filePath", FilePath))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            FilePath = e.<filePath>.Value
        End Sub
    End Class

End Namespace
