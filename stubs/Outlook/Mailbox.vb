' Stands in for Outlook: the mailbox behind the object model (application, session, stores, folders, accounts,
' address book, categories), read from mailbox.xml (embedded). Rules are in Rules.vb.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq
Imports OL = Microsoft.Office.Interop.Outlook

Namespace OutlookStandIn

    Friend Module StandIn
        Public Const E_FAIL As Integer = &H80004005
        Public Const MAPI_E_NOT_FOUND As Integer = &H8004010F
        Public Const MAPI_E_NO_SUPPORT As Integer = &H80040102
        ''' <summary>Prefix of a one-off entry ID (the MAPI one-off provider's UID); the rest is the hex of name, type and address.</summary>
        Public Const OneOffPrefix As String = "00000000812B1FA4BEA310199D6E00DD010F5402"

        Function Fail(message As String, Optional hr As Integer = E_FAIL) As COMException
            Return New COMException(message, hr)
        End Function

        ''' <summary>The folder under the user's application data folder where saved rules and the run log go.</summary>
        Function DataFolder() As String
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OutlookStandIn")
            Directory.CreateDirectory(folder)
            Return folder
        End Function

        Sub Log(line As String)
            Trace.WriteLine("Outlook stand-in: " & line)
            File.AppendAllText(Path.Combine(DataFolder(), "execute.log"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & line & Environment.NewLine)
        End Sub

        Function MakeID(text As String) As String
            Using md5 As MD5 = MD5.Create()
                Return "00000000" & BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(text.ToLowerInvariant()))).Replace("-", "")
            End Using
        End Function

        Function ToHex(text As String) As String
            Return BitConverter.ToString(Encoding.UTF8.GetBytes(text)).Replace("-", "")
        End Function

        Function FromHex(hex As String) As String
            Dim bytes(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
            Next
            Return Encoding.UTF8.GetString(bytes)
        End Function

        ''' <summary>A value given as String(), String or any list, as a String() (Nothing stays Nothing).</summary>
        Function ToStrings(value As Object) As String()
            If value Is Nothing Then Return Nothing
            If TypeOf value Is String Then Return New String() {CStr(value)}
            If TypeOf value Is IEnumerable Then
                Dim list As New List(Of String)
                For Each o As Object In CType(value, IEnumerable)
                    list.Add(If(o Is Nothing, "", o.ToString()))
                Next
                Return list.ToArray()
            End If
            Return New String() {value.ToString()}
        End Function

        Function HasText(values As String()) As Boolean
            Return values IsNot Nothing AndAlso values.Any(Function(s) Not String.IsNullOrEmpty(s))
        End Function

        ''' <summary>1-based lookup by number, or by name when the index is a String.</summary>
        Function ItemOf(Of T)(list As IList(Of T), index As Object, nameOfItem As Func(Of T, String), what As String) As T
            If TypeOf index Is String Then
                For Each x As T In list
                    If String.Equals(nameOfItem(x), CStr(index), StringComparison.OrdinalIgnoreCase) Then Return x
                Next
                Throw Fail("The " & what & " '" & CStr(index) & "' could not be found.", MAPI_E_NOT_FOUND)
            End If
            Dim i As Integer = CInt(index)
            If i < 1 OrElse i > list.Count Then Throw Fail("Array index out of bounds.", MAPI_E_NOT_FOUND)
            Return list(i - 1)
        End Function
    End Module

    ''' <summary>A list whose items are found by 1-based number or by name: what the stand-in's lists share.</summary>
    Public MustInherit Class NamedList(Of T As TI, TI)
        Implements OL._List(Of TI), IEnumerable

        Friend ReadOnly List As List(Of T)
        Private ReadOnly m_name As Func(Of T, String)
        Private ReadOnly m_what As String

        Friend Sub New(list As List(Of T), name As Func(Of T, String), what As String)
            Me.List = list
            m_name = name
            m_what = what
        End Sub

        Public ReadOnly Property Count As Integer Implements OL._List(Of TI).Count
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>A missing name or number raises MAPI_E_NOT_FOUND.</summary>
        Default Public ReadOnly Property Item(Index As Object) As TI Implements OL._List(Of TI).Item
            Get
                Return ItemOf(List, Index, m_name, m_what)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Application
        Implements OL.Application

        Private ReadOnly m_session As [NameSpace]

        Public Sub New()
            m_session = New [NameSpace](Me)
        End Sub

        ''' <summary>
        ''' Type is ignored, so any value gives the session; Outlook supports only the "MAPI" name
        ''' space type.
        ''' </summary>
        Public Function GetNamespace(Type As String) As OL.NameSpace Implements OL.Application.GetNamespace
            Return m_session
        End Function

        Public ReadOnly Property Session As OL.NameSpace Implements OL.Application.Session
            Get
                Return m_session
            End Get
        End Property
    End Class

    ''' <summary>The session: the mailbox description's stores, folders, accounts, address book and categories.</summary>
    Public Class [NameSpace]
        Implements OL.NameSpace

        Friend ReadOnly App As Application
        Friend ReadOnly StoreList As New List(Of Store)
        Friend ReadOnly AccountList As New List(Of Account)
        Friend ReadOnly AddressListList As New List(Of AddressList)
        Friend ReadOnly CategoryList As New List(Of Category)
        Private ReadOnly m_currentUser As Recipient
        Private ReadOnly m_connectionMode As OL.OlExchangeConnectionMode
        Private ReadOnly m_topFolders As Folders

        Friend Sub New(app As Application)
            Me.App = app
            Dim doc As XDocument
            Using s As Stream = GetType([NameSpace]).Assembly.GetManifestResourceStream("OutlookStandIn.mailbox.xml")
                doc = XDocument.Load(s)
            End Using
            Dim root As XElement = doc.Root
            m_connectionMode = CType(CInt(root.@connectionMode), OL.OlExchangeConnectionMode)
            For Each e As XElement In root.<accounts>.<account>
                AccountList.Add(New Account(e.@name))
            Next
            For Each e As XElement In root.<categories>.<category>
                CategoryList.Add(New Category(e.@name))
            Next
            For Each e As XElement In root.<addressLists>.<addressList>
                Dim list As New AddressList(e.@name)
                For Each entry As XElement In e.<entry>
                    list.Entries.Add(New AddressEntry(MakeID("entry|" & list.Name & "|" & entry.@address), entry.@name, entry.@type, entry.@address, entry.@smtp))
                Next
                AddressListList.Add(list)
            Next
            Dim user As XElement = root.<currentUser>.First()
            m_currentUser = New Recipient(Me, user.@name)
            m_currentUser.AddressEntry = AddressEntry.OneOff(user.@name, "SMTP", user.@address)
            m_topFolders = New Folders(Nothing)
            For Each e As XElement In root.<stores>.<store>
                Dim st As New Store(Me, e)
                StoreList.Add(st)
                m_topFolders.List.Add(st.Root)
            Next
        End Sub

        Public ReadOnly Property Accounts As OL.Accounts Implements OL.NameSpace.Accounts
            Get
                Return New Accounts(AccountList)
            End Get
        End Property

        Public ReadOnly Property AddressLists As OL.AddressLists Implements OL.NameSpace.AddressLists
            Get
                Return New AddressLists(AddressListList)
            End Get
        End Property

        Public ReadOnly Property Categories As OL.Categories Implements OL.NameSpace.Categories
            Get
                Return New Categories(CategoryList)
            End Get
        End Property

        Public ReadOnly Property CurrentUser As OL.Recipient Implements OL.NameSpace.CurrentUser
            Get
                Return m_currentUser
            End Get
        End Property

        Public ReadOnly Property DefaultStore As OL.Store Implements OL.NameSpace.DefaultStore
            Get
                Return StoreList.First(Function(s) s.IsDefault)
            End Get
        End Property

        Public ReadOnly Property ExchangeConnectionMode As OL.OlExchangeConnectionMode Implements OL.NameSpace.ExchangeConnectionMode
            Get
                Return m_connectionMode
            End Get
        End Property

        ''' <summary>The top-level folders: each store's root.</summary>
        Public ReadOnly Property Folders As OL.Folders Implements OL.NameSpace.Folders
            Get
                Return m_topFolders
            End Get
        End Property

        ''' <summary>This session itself: RDOSession.MAPIOBJECT takes it to work on the same mailbox.</summary>
        Public ReadOnly Property MAPIOBJECT As Object Implements OL.NameSpace.MAPIOBJECT
            Get
                ' Outlook gives the underlying MAPI session object here, not the NameSpace itself.
                Return Me
            End Get
        End Property

        Public ReadOnly Property Stores As OL.Stores Implements OL.NameSpace.Stores
            Get
                Return New Stores(StoreList)
            End Get
        End Property

        ''' <summary>An address book entry by its ID, or the entry a one-off ID describes.</summary>
        Public Function GetAddressEntryFromID(ID As String) As OL.AddressEntry Implements OL.NameSpace.GetAddressEntryFromID
            Dim found As AddressEntry = FindEntry(ID)
            If found Is Nothing Then Throw Fail("The address entry could not be found.", MAPI_E_NOT_FOUND)
            Return found
        End Function

        Friend Function FindEntry(id As String) As AddressEntry
            If String.IsNullOrEmpty(id) Then Return Nothing
            For Each list As AddressList In AddressListList
                For Each entry As AddressEntry In list.Entries
                    If String.Equals(entry.ID, id, StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
            Next
            Return AddressEntry.FromOneOffID(id)
        End Function

        ''' <summary>The entry whose name, address or SMTP address is the given text.</summary>
        Friend Function FindEntryByName(text As String) As AddressEntry
            For Each list As AddressList In AddressListList
                For Each entry As AddressEntry In list.Entries
                    If String.Equals(entry.Name, text, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(entry.Address, text, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(entry.Smtp, text, StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
            Next
            Return Nothing
        End Function

        Public Function GetDefaultFolder(FolderType As OL.OlDefaultFolders) As OL.MAPIFolder Implements OL.NameSpace.GetDefaultFolder
            Dim stores As IEnumerable(Of Store) = If(FolderType = OL.OlDefaultFolders.olPublicFoldersAllPublicFolders, StoreList, {CType(DefaultStore, Store)})
            For Each st As Store In stores
                Dim found As Folder = st.Root.Find(Function(f) f.DefaultType = FolderType)
                If found IsNot Nothing Then Return found
            Next
            Throw Fail("The default folder " & FolderType.ToString() & " could not be found.", MAPI_E_NOT_FOUND)
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As OL.MAPIFolder Implements OL.NameSpace.GetFolderFromID
            For Each st As Store In StoreList
                If EntryIDStore Is Nothing OrElse TypeOf EntryIDStore Is Reflection.Missing OrElse String.Equals(st.StoreID, CStr(EntryIDStore), StringComparison.OrdinalIgnoreCase) Then
                    Dim found As Folder = st.Root.Find(Function(f) String.Equals(f.EntryID, EntryIDFolder, StringComparison.OrdinalIgnoreCase))
                    If found IsNot Nothing Then Return found
                End If
            Next
            Throw Fail("The folder could not be found.", MAPI_E_NOT_FOUND)
        End Function

        Public Function GetSelectNamesDialog() As OL.SelectNamesDialog Implements OL.NameSpace.GetSelectNamesDialog
            Return New SelectNamesDialog(Me)
        End Function

        Public Function GetStoreFromID(ID As String) As OL.Store Implements OL.NameSpace.GetStoreFromID
            Dim found As Store = StoreList.FirstOrDefault(Function(s) String.Equals(s.StoreID, ID, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw Fail("The store could not be found.", MAPI_E_NOT_FOUND)
            Return found
        End Function

        Public Function PickFolder() As OL.MAPIFolder Implements OL.NameSpace.PickFolder
            Return FolderPicker.Pick(Me, "Select Folder", False, Nothing, Nothing)
        End Function
    End Class

    Public Class Stores
        Inherits NamedList(Of Store, OL.Store)
        Implements OL.Stores

        Friend Sub New(list As List(Of Store))
            MyBase.New(list, Function(x) x.DisplayName, "store")
        End Sub
    End Class

    ''' <summary>A store; the committed rules of a store with rules live in a file under the application data folder.</summary>
    Public Class Store
        Implements OL.Store

        Friend ReadOnly Session As [NameSpace]
        Friend ReadOnly Root As Folder
        Friend ReadOnly IsDefault As Boolean
        Friend ReadOnly HasRules As Boolean
        Private ReadOnly m_name As String
        Private ReadOnly m_id As String
        Private ReadOnly m_filePath As String
        Private ReadOnly m_dataFile As Boolean
        Private ReadOnly m_exchangeType As OL.OlExchangeStoreType

        Friend Sub New(session As [NameSpace], e As XElement)
            Me.Session = session
            m_name = e.@name
            m_id = MakeID("store|" & m_name)
            m_filePath = If(e.@filePath, "")
            m_dataFile = e.@dataFile = "true"
            IsDefault = e.@default = "true"
            HasRules = e.@rules = "true"
            m_exchangeType = CType([Enum].Parse(GetType(OL.OlExchangeStoreType), e.@exchangeStoreType), OL.OlExchangeStoreType)
            Root = New Folder(Me, Nothing, m_name)
            Root.AddChildren(e)
        End Sub

        Public ReadOnly Property DisplayName As String Implements OL.Store.DisplayName
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property ExchangeStoreType As OL.OlExchangeStoreType Implements OL.Store.ExchangeStoreType
            Get
                Return m_exchangeType
            End Get
        End Property

        Public ReadOnly Property FilePath As String Implements OL.Store.FilePath
            Get
                Return m_filePath
            End Get
        End Property

        Public ReadOnly Property IsDataFileStore As Boolean Implements OL.Store.IsDataFileStore
            Get
                Return m_dataFile
            End Get
        End Property

        Public ReadOnly Property StoreID As String Implements OL.Store.StoreID
            Get
                Return m_id
            End Get
        End Property

        Public Function GetRootFolder() As OL.MAPIFolder Implements OL.Store.GetRootFolder
            Return Root
        End Function

        ''' <summary>A fresh copy of the store's saved rules: edits are live on it and Rules.Save commits them.</summary>
        Public Function GetRules() As OL.Rules Implements OL.Store.GetRules
            If Not HasRules Then Throw Fail("The store '" & m_name & "' does not support rules.", MAPI_E_NO_SUPPORT)
            Return New Rules(Me, LoadRuleData())
        End Function

        Private ReadOnly Property RulesFile As String
            Get
                Return Path.Combine(DataFolder(), "rules-" & m_id & ".xml")
            End Get
        End Property

        Friend Function LoadRuleData() As List(Of XElement)
            If Not File.Exists(RulesFile) Then Return New List(Of XElement)
            Return XDocument.Load(RulesFile).Root.<rule>.ToList()
        End Function

        Friend Sub SaveRuleData(rules As IEnumerable(Of XElement))
            Call New XDocument(New XElement("rules", New XAttribute("store", m_name), rules)).Save(RulesFile)
        End Sub
    End Class

    Public Class Folders
        Inherits NamedList(Of Folder, OL.MAPIFolder)
        Implements OL.Folders

        Private ReadOnly m_owner As Folder

        ''' <summary>The folders below owner; below Nothing, the stores' roots.</summary>
        Friend Sub New(owner As Folder)
            MyBase.New(New List(Of Folder), Function(f) f.Name, "folder")
            m_owner = owner
        End Sub

        ''' <summary>
        ''' Type is ignored, so the new folder takes no item type from it; in Outlook it sets the
        ''' kind of items the new folder holds.
        ''' </summary>
        Public Function Add(Name As String, Optional Type As Object = Nothing) As OL.MAPIFolder Implements OL.Folders.Add
            If m_owner Is Nothing Then Throw Fail("A store cannot be added here.")
            If List.Any(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw Fail("A folder named '" & Name & "' already exists.")
            Dim folder As New Folder(m_owner.Store, m_owner, Name)
            List.Add(folder)
            Return folder
        End Function
    End Class

    Public Class Folder
        Implements OL.Folder

        Friend ReadOnly Store As Store
        Friend ReadOnly Parent As Folder
        Friend DefaultType As OL.OlDefaultFolders
        Private ReadOnly m_children As Folders
        Private ReadOnly m_id As String
        Private m_name As String

        Friend Sub New(store As Store, parent As Folder, name As String)
            Me.Store = store
            Me.Parent = parent
            m_name = name
            m_children = New Folders(Me)
            m_id = MakeID("folder|" & store.StoreID & "|" & String.Join("\", PathNames()))
        End Sub

        Friend Sub AddChildren(e As XElement)
            For Each child As XElement In e.<folder>
                Dim f As New Folder(Store, Me, child.@name)
                If child.@default IsNot Nothing Then f.DefaultType = CType([Enum].Parse(GetType(OL.OlDefaultFolders), child.@default), OL.OlDefaultFolders)
                m_children.List.Add(f)
                f.AddChildren(child)
            Next
        End Sub

        ''' <summary>The names from below the store's root down to this folder.</summary>
        Friend Function PathNames() As List(Of String)
            Dim names As List(Of String) = If(Parent Is Nothing, New List(Of String), Parent.PathNames())
            If Parent IsNot Nothing Then names.Add(m_name)
            Return names
        End Function

        Friend Function Find(test As Func(Of Folder, Boolean)) As Folder
            If test(Me) Then Return Me
            For Each child As Folder In m_children.List
                Dim found As Folder = child.Find(test)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Public ReadOnly Property EntryID As String Implements OL.MAPIFolder.EntryID
            Get
                Return m_id
            End Get
        End Property

        ''' <summary>\\Store\Inbox\Sub, with "/" in a name written as %2F.</summary>
        Public ReadOnly Property FolderPath As String Implements OL.MAPIFolder.FolderPath
            Get
                Dim own As String = m_name.Replace("/", "%2F")
                Return If(Parent Is Nothing, "\\" & own, Parent.FolderPath & "\" & own)
            End Get
        End Property

        Public ReadOnly Property Folders As OL.Folders Implements OL.MAPIFolder.Folders
            Get
                Return m_children
            End Get
        End Property

        Public Property Name As String Implements OL.MAPIFolder.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
            End Set
        End Property

        Public ReadOnly Property StoreID As String Implements OL.MAPIFolder.StoreID
            Get
                Return Store.StoreID
            End Get
        End Property
    End Class

    Public Class Accounts
        Inherits NamedList(Of Account, OL.Account)
        Implements OL.Accounts

        Friend Sub New(list As List(Of Account))
            MyBase.New(list, Function(x) x.DisplayName, "account")
        End Sub
    End Class

    Public Class Account
        Implements OL.Account

        Private ReadOnly m_name As String

        Friend Sub New(name As String)
            m_name = name
        End Sub

        Public ReadOnly Property DisplayName As String Implements OL.Account.DisplayName
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Class AddressLists
        Inherits NamedList(Of AddressList, OL.AddressList)
        Implements OL.AddressLists

        Friend Sub New(list As List(Of AddressList))
            MyBase.New(list, Function(x) x.Name, "address list")
        End Sub
    End Class

    Public Class AddressList
        Implements OL.AddressList

        Friend ReadOnly Entries As New List(Of AddressEntry)
        Private ReadOnly m_name As String

        Friend Sub New(name As String)
            m_name = name
        End Sub

        Public ReadOnly Property Name As String Implements OL.AddressList.Name
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Class AddressEntry
        Implements OL.AddressEntry, OL.ExchangeUser

        Private ReadOnly m_id As String
        Private m_address As String
        Private m_type As String

        Friend Sub New(id As String, name As String, type As String, address As String, smtp As String)
            m_id = id
            Me.Name = name
            m_type = type
            m_address = address
            Me.Smtp = If(smtp, address)
        End Sub

        ''' <summary>An entry outside the address book, whose ID carries its name, type and address.</summary>
        Friend Shared Function OneOff(name As String, type As String, address As String) As AddressEntry
            Dim id As String = OneOffPrefix & ToHex(name & vbNullChar & type & vbNullChar & address)
            Return New AddressEntry(id, name, type, address, If(type = "SMTP", address, Nothing))
        End Function

        Friend Shared Function FromOneOffID(id As String) As AddressEntry
            If Not id.StartsWith(OneOffPrefix, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim parts() As String
            Try
                parts = FromHex(id.Substring(OneOffPrefix.Length)).Split(ControlChars.NullChar)
            Catch ex As FormatException
                Return Nothing
            End Try
            If parts.Length <> 3 Then Return Nothing
            Return OneOff(parts(0), parts(1), parts(2))
        End Function

        Public ReadOnly Property Name As String
        Friend ReadOnly Property Smtp As String

        Public Property Address As String Implements OL.AddressEntry.Address
            Get
                Return m_address
            End Get
            Set(value As String)
                m_address = value
            End Set
        End Property

        ''' <summary>
        ''' Every type other than "EX" reports an SMTP entry; Outlook also reports other kinds, such
        ''' as distribution lists and contacts.
        ''' </summary>
        Public ReadOnly Property AddressEntryUserType As OL.OlAddressEntryUserType Implements OL.AddressEntry.AddressEntryUserType
            Get
                Return If(m_type = "EX", OL.OlAddressEntryUserType.olExchangeUserAddressEntry, OL.OlAddressEntryUserType.olSmtpAddressEntry)
            End Get
        End Property

        Public ReadOnly Property ID As String Implements OL.AddressEntry.ID
            Get
                Return m_id
            End Get
        End Property

        Public Property [Type] As String Implements OL.AddressEntry.Type
            Get
                Return m_type
            End Get
            Set(value As String)
                m_type = value
            End Set
        End Property

        Public Function GetExchangeUser() As OL.ExchangeUser Implements OL.AddressEntry.GetExchangeUser
            Return If(m_type = "EX", Me, Nothing)
        End Function

        Public ReadOnly Property PrimarySmtpAddress As String Implements OL.ExchangeUser.PrimarySmtpAddress
            Get
                Return Smtp
            End Get
        End Property
    End Class

    Public Class Categories
        Inherits NamedList(Of Category, OL.Category)
        Implements OL.Categories

        Friend Sub New(list As List(Of Category))
            MyBase.New(list, Function(x) x.Name, "category")
        End Sub
    End Class

    Public Class Category
        Implements OL.Category

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String Implements OL.Category.Name
    End Class

    Public Class Recipients
        Inherits NamedList(Of Recipient, OL.Recipient)
        Implements OL.Recipients

        Private ReadOnly m_session As [NameSpace]

        Friend Sub New(session As [NameSpace])
            MyBase.New(New List(Of Recipient), Function(r) r.Name, "recipient")
            m_session = session
        End Sub

        Public Function Add(Name As String) As OL.Recipient Implements OL.Recipients.Add
            Dim r As New Recipient(m_session, Name)
            List.Add(r)
            Return r
        End Function

        Public Sub Remove(Index As Integer) Implements OL.Recipients.Remove
            List.Remove(CType(Item(Index), Recipient))
        End Sub

        Public Function ResolveAll() As Boolean Implements OL.Recipients.ResolveAll
            Dim all As Boolean = True
            For Each r As Recipient In List
                If Not r.Resolve() Then all = False
            Next
            Return all
        End Function
    End Class

    Public Class Recipient
        Implements OL.Recipient, OL.PropertyAccessor

        Private Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Private ReadOnly m_session As [NameSpace]
        Private m_name As String
        Private m_entry As AddressEntry

        Friend Sub New(session As [NameSpace], name As String)
            m_session = session
            m_name = If(name, "")
            Me.Type = OL.OlMailRecipientType.olTo
        End Sub

        Public ReadOnly Property Address As String Implements OL.Recipient.Address
            Get
                Return If(m_entry Is Nothing, "", m_entry.Address)
            End Get
        End Property

        Public Property AddressEntry As OL.AddressEntry Implements OL.Recipient.AddressEntry
            Get
                Return m_entry
            End Get
            Set(value As OL.AddressEntry)
                m_entry = CType(value, AddressEntry)
                If m_entry IsNot Nothing AndAlso m_name = "" Then m_name = m_entry.Name
            End Set
        End Property

        Public ReadOnly Property EntryID As String Implements OL.Recipient.EntryID
            Get
                Return If(m_entry Is Nothing, "", m_entry.ID)
            End Get
        End Property

        Public ReadOnly Property Name As String Implements OL.Recipient.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As OL.PropertyAccessor Implements OL.Recipient.PropertyAccessor
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Resolved As Boolean Implements OL.Recipient.Resolved
            Get
                Return m_entry IsNot Nothing
            End Get
        End Property

        Public Property [Type] As Integer Implements OL.Recipient.Type

        ''' <summary>Matches the name against the address book; an e-mail address that is not there becomes a one-off SMTP entry.</summary>
        Public Function Resolve() As Boolean Implements OL.Recipient.Resolve
            If m_entry IsNot Nothing Then Return True
            ' The first entry in the address book whose name, address or SMTP address matches is
            ' taken, so a name shared by several entries still resolves; Outlook leaves an
            ' ambiguous name unresolved.
            m_entry = m_session.FindEntryByName(m_name)
            If m_entry Is Nothing AndAlso m_name.Contains("@") AndAlso Not m_name.Contains(" ") Then m_entry = OutlookStandIn.AddressEntry.OneOff(m_name, "SMTP", m_name)
            If m_entry IsNot Nothing Then m_name = m_entry.Name
            Return m_entry IsNot Nothing
        End Function

        Public Function GetProperty(SchemaName As String) As Object Implements OL.PropertyAccessor.GetProperty
            If m_entry IsNot Nothing AndAlso String.Equals(SchemaName, PR_SMTP_ADDRESS, StringComparison.OrdinalIgnoreCase) AndAlso Not String.IsNullOrEmpty(m_entry.Smtp) Then Return m_entry.Smtp
            ' Only PR_SMTP_ADDRESS of a resolved recipient with an SMTP address is answered, and
            ' every other schema name fails with MAPI_E_NOT_FOUND; Outlook's PropertyAccessor
            ' reads any property the recipient has.
            Throw Fail("The property " & SchemaName & " could not be found.", MAPI_E_NOT_FOUND)
        End Function

        Friend Function ToXml() As XElement
            Dim e As New XElement("recipient", New XAttribute("name", m_name), New XAttribute("type", Me.Type))
            If m_entry IsNot Nothing Then
                e.Add(New XElement("entry", New XAttribute("id", m_entry.ID), New XAttribute("name", m_entry.Name),
                                   New XAttribute("type", m_entry.Type), New XAttribute("address", m_entry.Address), New XAttribute("smtp", If(m_entry.Smtp, ""))))
            End If
            Return e
        End Function

        Friend Shared Function FromXml(session As [NameSpace], e As XElement) As Recipient
            Dim r As New Recipient(session, e.@name)
            r.Type = CInt(e.@type)
            Dim entry As XElement = e.<entry>.FirstOrDefault()
            If entry IsNot Nothing Then
                r.m_entry = session.FindEntry(entry.@id)
                If r.m_entry Is Nothing Then r.m_entry = New OutlookStandIn.AddressEntry(entry.@id, entry.@name, entry.@type, entry.@address, If(entry.@smtp = "", Nothing, entry.@smtp))
            End If
            Return r
        End Function
    End Class

    ''' <summary>The address book picker: edits the Recipients it is given in place.</summary>
    Public Class SelectNamesDialog
        Implements OL.SelectNamesDialog

        Private ReadOnly m_session As [NameSpace]

        Friend Sub New(session As [NameSpace])
            m_session = session
            Caption = "Select Names"
            ToLabel = "To ->"
        End Sub

        Public Property AllowMultipleSelection As Boolean = True Implements OL.SelectNamesDialog.AllowMultipleSelection
        Public Property Caption As String Implements OL.SelectNamesDialog.Caption
        ''' <summary>
        ''' This value is only stored: NamesPicker always shows one list and one typed box, whereas
        ''' Outlook shows a To, Cc and Bcc box according to this setting.
        ''' </summary>
        Public Property NumberOfRecipientSelectors As OL.OlRecipientSelectors Implements OL.SelectNamesDialog.NumberOfRecipientSelectors
        Public Property Recipients As OL.Recipients Implements OL.SelectNamesDialog.Recipients
        Public Property ToLabel As String Implements OL.SelectNamesDialog.ToLabel

        Public Function Display() As Boolean Implements OL.SelectNamesDialog.Display
            If Recipients Is Nothing Then Recipients = New Recipients(m_session)
            Return NamesPicker.Pick(m_session, Caption, ToLabel, CType(Recipients, Recipients), AllowMultipleSelection)
        End Function

        ''' <summary>
        ''' The empty body ignores the mode; in Outlook it sets the dialog's caption, labels and
        ''' recipient boxes for the chosen use.
        ''' </summary>
        Public Sub SetDefaultDisplayMode(defaultMode As OL.OlDefaultSelectNamesDisplayMode) Implements OL.SelectNamesDialog.SetDefaultDisplayMode
        End Sub
    End Class

End Namespace
