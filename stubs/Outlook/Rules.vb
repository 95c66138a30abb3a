' Stands in for Outlook's rules: a store's Rules, each Rule with its conditions, actions and exceptions.
' A rule is kept as XML (Rule.ToXml / Rule.FromXml) when saved, exported or copied out of the store.
Imports System.Xml.Linq
Imports OL = Microsoft.Office.Interop.Outlook

Namespace OutlookStandIn

    ''' <summary>A store's rules, in execution order (ExecutionOrder = 1-based index). Save validates and commits them.</summary>
    Public Class Rules
        Implements OL.Rules, IEnumerable

        Friend ReadOnly Store As Store
        Friend ReadOnly List As New List(Of Rule)

        Friend Sub New(store As Store, data As IEnumerable(Of XElement))
            Me.Store = store
            For Each e As XElement In data
                List.Add(Rule.FromXml(Me, e))
            Next
        End Sub

        Public ReadOnly Property Count As Integer Implements OL.Rules.Count
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As OL.Rule Implements OL.Rules.Item
            Get
                Return ItemOf(List, Index, Function(r) r.Name, "rule")
            End Get
        End Property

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

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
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

    ''' <summary>What conditions and actions share: an on/off flag, the values they hold, and how they are saved.</summary>
    Public MustInherit Class RulePart
        Friend ReadOnly Session As [NameSpace]
        Private m_enabled As Boolean

        Friend Sub New(session As [NameSpace])
            Me.Session = session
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

        ''' <summary>What this part lacks when enabled, or "".</summary>
        Friend Overridable Function Missing() As String
            Return ""
        End Function

        Friend Overridable Sub WriteValues(e As XElement)
        End Sub

        Friend Overridable Sub ReadValues(e As XElement)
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

        Protected Shared Sub WriteStrings(e As XElement, name As String, values As String())
            If values IsNot Nothing Then e.Add(New XElement(name, values.Select(Function(s) New XElement("v", s))))
        End Sub

        Protected Shared Function ReadStrings(e As XElement, name As String) As String()
            Dim list As XElement = e.Element(name)
            Return If(list Is Nothing, Nothing, list.<v>.Select(Function(v) v.Value).ToArray())
        End Function

        Protected Shared Function ReadRecipients(session As [NameSpace], e As XElement) As Recipients
            Dim recips As New Recipients(session)
            For Each r As XElement In e.<recipient>
                recips.List.Add(Recipient.FromXml(session, r))
            Next
            Return recips
        End Function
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

        Public ReadOnly Property Account As OL.AccountRuleCondition Implements OL.RuleConditions.Account
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionAccount), AccountRuleCondition)
            End Get
        End Property

        Public ReadOnly Property AnyCategory As OL.RuleCondition Implements OL.RuleConditions.AnyCategory
            Get
                Return Find(OL.OlRuleConditionType.olConditionAnyCategory)
            End Get
        End Property

        Public ReadOnly Property Body As OL.TextRuleCondition Implements OL.RuleConditions.Body
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionBody), TextRuleCondition)
            End Get
        End Property

        Public ReadOnly Property BodyOrSubject As OL.TextRuleCondition Implements OL.RuleConditions.BodyOrSubject
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionBodyOrSubject), TextRuleCondition)
            End Get
        End Property

        Public ReadOnly Property Category As OL.CategoryRuleCondition Implements OL.RuleConditions.Category
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionCategory), CategoryRuleCondition)
            End Get
        End Property

        Public ReadOnly Property CC As OL.RuleCondition Implements OL.RuleConditions.CC
            Get
                Return Find(OL.OlRuleConditionType.olConditionCc)
            End Get
        End Property

        Public ReadOnly Property FormName As OL.FormNameRuleCondition Implements OL.RuleConditions.FormName
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionFormName), FormNameRuleCondition)
            End Get
        End Property

        Public ReadOnly Property From As OL.ToOrFromRuleCondition Implements OL.RuleConditions.From
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionFrom), ToOrFromRuleCondition)
            End Get
        End Property

        Public ReadOnly Property FromAnyRSSFeed As OL.RuleCondition Implements OL.RuleConditions.FromAnyRSSFeed
            Get
                Return Find(OL.OlRuleConditionType.olConditionFromAnyRssFeed)
            End Get
        End Property

        Public ReadOnly Property FromRssFeed As OL.FromRssFeedRuleCondition Implements OL.RuleConditions.FromRssFeed
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionFromRssFeed), FromRssFeedRuleCondition)
            End Get
        End Property

        Public ReadOnly Property HasAttachment As OL.RuleCondition Implements OL.RuleConditions.HasAttachment
            Get
                Return Find(OL.OlRuleConditionType.olConditionHasAttachment)
            End Get
        End Property

        Public ReadOnly Property Importance As OL.ImportanceRuleCondition Implements OL.RuleConditions.Importance
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionImportance), ImportanceRuleCondition)
            End Get
        End Property

        Public ReadOnly Property MeetingInviteOrUpdate As OL.RuleCondition Implements OL.RuleConditions.MeetingInviteOrUpdate
            Get
                Return Find(OL.OlRuleConditionType.olConditionMeetingInviteOrUpdate)
            End Get
        End Property

        Public ReadOnly Property MessageHeader As OL.TextRuleCondition Implements OL.RuleConditions.MessageHeader
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionMessageHeader), TextRuleCondition)
            End Get
        End Property

        Public ReadOnly Property NotTo As OL.RuleCondition Implements OL.RuleConditions.NotTo
            Get
                Return Find(OL.OlRuleConditionType.olConditionNotTo)
            End Get
        End Property

        Public ReadOnly Property OnLocalMachine As OL.RuleCondition Implements OL.RuleConditions.OnLocalMachine
            Get
                Return Find(OL.OlRuleConditionType.olConditionLocalMachineOnly)
            End Get
        End Property

        Public ReadOnly Property OnlyToMe As OL.RuleCondition Implements OL.RuleConditions.OnlyToMe
            Get
                Return Find(OL.OlRuleConditionType.olConditionOnlyToMe)
            End Get
        End Property

        Public ReadOnly Property OnOtherMachine As OL.RuleCondition Implements OL.RuleConditions.OnOtherMachine
            Get
                Return Find(OL.OlRuleConditionType.olConditionOtherMachine)
            End Get
        End Property

        Public ReadOnly Property RecipientAddress As OL.AddressRuleCondition Implements OL.RuleConditions.RecipientAddress
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionRecipientAddress), AddressRuleCondition)
            End Get
        End Property

        Public ReadOnly Property SenderAddress As OL.AddressRuleCondition Implements OL.RuleConditions.SenderAddress
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionSenderAddress), AddressRuleCondition)
            End Get
        End Property

        Public ReadOnly Property SenderInAddressList As OL.SenderInAddressListRuleCondition Implements OL.RuleConditions.SenderInAddressList
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionSenderInAddressBook), SenderInAddressListRuleCondition)
            End Get
        End Property

        Public ReadOnly Property SentTo As OL.ToOrFromRuleCondition Implements OL.RuleConditions.SentTo
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionSentTo), ToOrFromRuleCondition)
            End Get
        End Property

        Public ReadOnly Property Subject As OL.TextRuleCondition Implements OL.RuleConditions.Subject
            Get
                Return CType(Find(OL.OlRuleConditionType.olConditionSubject), TextRuleCondition)
            End Get
        End Property

        Public ReadOnly Property ToMe As OL.RuleCondition Implements OL.RuleConditions.ToMe
            Get
                Return Find(OL.OlRuleConditionType.olConditionTo)
            End Get
        End Property

        Public ReadOnly Property ToOrCc As OL.RuleCondition Implements OL.RuleConditions.ToOrCc
            Get
                Return Find(OL.OlRuleConditionType.olConditionToOrCc)
            End Get
        End Property
    End Class

    ''' <summary>A condition that is only on or off; the base of the conditions that hold a value.</summary>
    Public Class RuleCondition
        Inherits RulePart
        Implements OL.RuleCondition

        Private ReadOnly m_type As OL.OlRuleConditionType

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session)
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

        Private m_text As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property Text As Object Implements OL.TextRuleCondition.Text
            Get
                Return If(m_text Is Nothing, Nothing, m_text.Clone())
            End Get
            Set(value As Object)
                m_text = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_text), "", "no text for " & TypeName)
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "text", m_text)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_text = ReadStrings(e, "text")
        End Sub

        Private ReadOnly Property TypeOf_ As OL.OlRuleConditionType Implements OL.TextRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.TextRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>Sender and recipient address words.</summary>
    Public Class AddressRuleCondition
        Inherits RuleCondition
        Implements OL.AddressRuleCondition

        Private m_address As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property Address As Object Implements OL.AddressRuleCondition.Address
            Get
                Return If(m_address Is Nothing, Nothing, m_address.Clone())
            End Get
            Set(value As Object)
                m_address = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_address), "", "no address for " & TypeName)
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "address", m_address)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_address = ReadStrings(e, "address")
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.AddressRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.AddressRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    Public Class CategoryRuleCondition
        Inherits RuleCondition
        Implements OL.CategoryRuleCondition

        Private m_categories As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property Categories As Object Implements OL.CategoryRuleCondition.Categories
            Get
                Return If(m_categories Is Nothing, Nothing, m_categories.Clone())
            End Get
            Set(value As Object)
                m_categories = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_categories), "", "no category")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "categories", m_categories)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_categories = ReadStrings(e, "categories")
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.CategoryRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.CategoryRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    Public Class FormNameRuleCondition
        Inherits RuleCondition
        Implements OL.FormNameRuleCondition

        Private m_formName As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property FormName As Object Implements OL.FormNameRuleCondition.FormName
            Get
                Return If(m_formName Is Nothing, Nothing, m_formName.Clone())
            End Get
            Set(value As Object)
                m_formName = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_formName), "", "no form name")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "formName", m_formName)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_formName = ReadStrings(e, "formName")
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.FormNameRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.FormNameRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    Public Class FromRssFeedRuleCondition
        Inherits RuleCondition
        Implements OL.FromRssFeedRuleCondition

        Private m_feeds As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
        End Sub

        Public Property FromRssFeed As Object Implements OL.FromRssFeedRuleCondition.FromRssFeed
            Get
                Return If(m_feeds Is Nothing, Nothing, m_feeds.Clone())
            End Get
            Set(value As Object)
                m_feeds = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_feeds), "", "no RSS feed")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "feeds", m_feeds)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_feeds = ReadStrings(e, "feeds")
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.FromRssFeedRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.FromRssFeedRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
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

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.ImportanceRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.ImportanceRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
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

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.AccountRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.AccountRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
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

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.SenderInAddressListRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.SenderInAddressListRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>From and sent-to people.</summary>
    Public Class ToOrFromRuleCondition
        Inherits RuleCondition
        Implements OL.ToOrFromRuleCondition

        Private m_recipients As Recipients

        Friend Sub New(session As [NameSpace], type As OL.OlRuleConditionType)
            MyBase.New(session, type)
            m_recipients = New Recipients(session)
        End Sub

        Public ReadOnly Property Recipients As OL.Recipients Implements OL.ToOrFromRuleCondition.Recipients
            Get
                Return m_recipients
            End Get
        End Property

        Friend Overrides Function Missing() As String
            Return If(m_recipients.Count = 0, "no people for " & TypeName, "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            e.Add(m_recipients.List.Select(Function(r) r.ToXml()))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_recipients = ReadRecipients(Session, e)
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleConditionType Implements OL.ToOrFromRuleCondition.ConditionType
            Get
                Return ConditionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.ToOrFromRuleCondition.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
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

        Public ReadOnly Property AssignToCategory As OL.AssignToCategoryRuleAction Implements OL.RuleActions.AssignToCategory
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionAssignToCategory), AssignToCategoryRuleAction)
            End Get
        End Property

        Public ReadOnly Property CC As OL.SendRuleAction Implements OL.RuleActions.CC
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionCcMessage), SendRuleAction)
            End Get
        End Property

        Public ReadOnly Property ClearCategories As OL.RuleAction Implements OL.RuleActions.ClearCategories
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionClearCategories), RuleAction)
            End Get
        End Property

        Public ReadOnly Property CopyToFolder As OL.MoveOrCopyRuleAction Implements OL.RuleActions.CopyToFolder
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionCopyToFolder), MoveOrCopyRuleAction)
            End Get
        End Property

        Public ReadOnly Property Delete As OL.RuleAction Implements OL.RuleActions.Delete
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionDelete), RuleAction)
            End Get
        End Property

        Public ReadOnly Property DeletePermanently As OL.RuleAction Implements OL.RuleActions.DeletePermanently
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionDeletePermanently), RuleAction)
            End Get
        End Property

        Public ReadOnly Property DesktopAlert As OL.RuleAction Implements OL.RuleActions.DesktopAlert
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionDesktopAlert), RuleAction)
            End Get
        End Property

        Public ReadOnly Property Forward As OL.SendRuleAction Implements OL.RuleActions.Forward
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionForward), SendRuleAction)
            End Get
        End Property

        Public ReadOnly Property ForwardAsAttachment As OL.SendRuleAction Implements OL.RuleActions.ForwardAsAttachment
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionForwardAsAttachment), SendRuleAction)
            End Get
        End Property

        Public ReadOnly Property MarkAsTask As OL.MarkAsTaskRuleAction Implements OL.RuleActions.MarkAsTask
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionMarkAsTask), MarkAsTaskRuleAction)
            End Get
        End Property

        Public ReadOnly Property MoveToFolder As OL.MoveOrCopyRuleAction Implements OL.RuleActions.MoveToFolder
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionMoveToFolder), MoveOrCopyRuleAction)
            End Get
        End Property

        Public ReadOnly Property NewItemAlert As OL.NewItemAlertRuleAction Implements OL.RuleActions.NewItemAlert
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionNewItemAlert), NewItemAlertRuleAction)
            End Get
        End Property

        Public ReadOnly Property NotifyDelivery As OL.RuleAction Implements OL.RuleActions.NotifyDelivery
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionNotifyDelivery), RuleAction)
            End Get
        End Property

        Public ReadOnly Property NotifyRead As OL.RuleAction Implements OL.RuleActions.NotifyRead
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionNotifyRead), RuleAction)
            End Get
        End Property

        Public ReadOnly Property PlaySound As OL.PlaySoundRuleAction Implements OL.RuleActions.PlaySound
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionPlaySound), PlaySoundRuleAction)
            End Get
        End Property

        Public ReadOnly Property Redirect As OL.SendRuleAction Implements OL.RuleActions.Redirect
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionRedirect), SendRuleAction)
            End Get
        End Property

        Public ReadOnly Property [Stop] As OL.RuleAction Implements OL.RuleActions.[Stop]
            Get
                Return CType(Find(OL.OlRuleActionType.olRuleActionStop), RuleAction)
            End Get
        End Property
    End Class

    ''' <summary>An action that is only on or off; the base of the actions that hold a value.</summary>
    Public Class RuleAction
        Inherits RulePart
        Implements OL.RuleAction

        Private ReadOnly m_type As OL.OlRuleActionType

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session)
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

        Private m_recipients As Recipients

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
            m_recipients = New Recipients(session)
        End Sub

        Public ReadOnly Property Recipients As OL.Recipients Implements OL.SendRuleAction.Recipients
            Get
                Return m_recipients
            End Get
        End Property

        Friend Overrides Function Missing() As String
            Return If(m_recipients.Count = 0, "no people for " & TypeName, "")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            e.Add(m_recipients.List.Select(Function(r) r.ToXml()))
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_recipients = ReadRecipients(Session, e)
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.SendRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.SendRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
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

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.MoveOrCopyRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.MoveOrCopyRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

    Public Class AssignToCategoryRuleAction
        Inherits RuleAction
        Implements OL.AssignToCategoryRuleAction

        Private m_categories As String()

        Friend Sub New(session As [NameSpace], type As OL.OlRuleActionType)
            MyBase.New(session, type)
        End Sub

        Public Property Categories As Object Implements OL.AssignToCategoryRuleAction.Categories
            Get
                Return If(m_categories Is Nothing, Nothing, m_categories.Clone())
            End Get
            Set(value As Object)
                m_categories = ToStrings(value)
            End Set
        End Property

        Friend Overrides Function Missing() As String
            Return If(HasText(m_categories), "", "no category to assign")
        End Function

        Friend Overrides Sub WriteValues(e As XElement)
            WriteStrings(e, "categories", m_categories)
        End Sub

        Friend Overrides Sub ReadValues(e As XElement)
            m_categories = ReadStrings(e, "categories")
        End Sub

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.AssignToCategoryRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.AssignToCategoryRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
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

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.MarkAsTaskRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.MarkAsTaskRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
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

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.NewItemAlertRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.NewItemAlertRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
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

        Private ReadOnly Property KindOf As OL.OlRuleActionType Implements OL.PlaySoundRuleAction.ActionType
            Get
                Return ActionType
            End Get
        End Property

        Private Property OnOff As Boolean Implements OL.PlaySoundRuleAction.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

End Namespace
