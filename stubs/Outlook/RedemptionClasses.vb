' Stands in for Redemption: the session (ProgId SSOutlook.SSRDOSession), MAPIUtils (SSOutlook.SSMAPIUtils),
' stores, folders, client rules (RWZ export/import) and the folder picker, over the Outlook stand-in's mailbox.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports OL = Microsoft.Office.Interop.Outlook
Imports RD = Redemption

Namespace OutlookStandIn

    ''' <summary>Works on the Outlook session given through MAPIOBJECT (NameSpace.MAPIOBJECT).</summary>
    <ComVisible(True), ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        Implements RD.RDOSession

        Private m_session As [NameSpace]

        Public Sub New()
        End Sub

        Public Property MAPIOBJECT As Object Implements RD.RDOSession.MAPIOBJECT
            Get
                Return Session
            End Get
            Set(value As Object)
                m_session = TryCast(value, [NameSpace])
                If m_session Is Nothing Then Throw Fail("MAPIOBJECT must be an Outlook session's MAPIOBJECT.")
            End Set
        End Property

        ''' <summary>Without MAPIOBJECT, a session of its own on the same mailbox description (as a logon would).</summary>
        Private ReadOnly Property Session As [NameSpace]
            Get
                If m_session Is Nothing Then m_session = CType(New Application().Session, [NameSpace])
                Return m_session
            End Get
        End Property

        Public Function CreateOneOffEntryID(Name As String, AddressType As String, Address As String) As String Implements RD.RDOSession.CreateOneOffEntryID
            Return AddressEntry.OneOff(Name, AddressType, Address).ID
        End Function

        ''' <summary>
        ''' Only folders and stores are converted here; any other Outlook object, such as a mail
        ''' item or a recipient, raises an error, while Redemption also returns RDO objects for
        ''' those.
        ''' </summary>
        Public Function GetRDOObjectFromOutlookObject(OutlookObject As Object) As Object Implements RD.RDOSession.GetRDOObjectFromOutlookObject
            If TypeOf OutlookObject Is Folder Then Return New RDOFolder(CType(OutlookObject, Folder))
            If TypeOf OutlookObject Is Store Then Return New RDOStore(CType(OutlookObject, Store))
            Throw Fail("The object is not an Outlook folder or store.")
        End Function

        Public Function GetSelectFoldersDialog() As RD.RDOSelectFoldersDialog Implements RD.RDOSession.GetSelectFoldersDialog
            Return New RDOSelectFoldersDialog(Session)
        End Function

        Public Function GetStoreFromID(StoreID As String) As RD.RDOStore Implements RD.RDOSession.GetStoreFromID
            Return New RDOStore(CType(Session.GetStoreFromID(StoreID), Store))
        End Function

        ''' <summary>The folder picker; Nothing when cancelled.</summary>
        Public Function PickFolder(Optional DefaultFolder As Object = Nothing, Optional Caption As Object = Nothing, Optional ParentWindow As Object = Nothing) As RD.RDOFolder Implements RD.RDOSession.PickFolder
            Dim start As RDOFolder = TryCast(DefaultFolder, RDOFolder)
            Dim picked As Folder = FolderPicker.Pick(Session, If(TryCast(Caption, String), "Select Folder"), False,
                                                     If(start Is Nothing, Nothing, start.Folder), TryCast(ParentWindow, IWin32Window))
            Return If(picked Is Nothing, Nothing, New RDOFolder(picked))
        End Function
    End Class

    <ComVisible(True), ProgId("SSOutlook.SSMAPIUtils")>
    Public Class MAPIUtils
        Implements RD.MAPIUtils

        Public Sub New()
        End Sub

        ''' <summary>
        ''' This Cleanup does nothing, whereas Redemption's MAPIUtils.Cleanup releases the MAPI
        ''' session and the MAPI objects it holds.
        ''' </summary>
        Public Sub Cleanup() Implements RD.MAPIUtils.Cleanup
        End Sub
    End Class

    Public Class RDOStore
        Implements RD.RDOStore2

        Friend ReadOnly Store As Store

        Friend Sub New(store As Store)
            Me.Store = store
        End Sub

        Public ReadOnly Property EntryID As String Implements RD.RDOStore.EntryID
            Get
                Return Store.StoreID
            End Get
        End Property

        Public ReadOnly Property Name As String Implements RD.RDOStore.Name
            Get
                Return Store.DisplayName
            End Get
        End Property

        Public ReadOnly Property ClientRules As RD.RDOClientRules Implements RD.RDOStore2.ClientRules
            Get
                Return New RDOClientRules(Store)
            End Get
        End Property
    End Class

    ''' <summary>The store's saved rules written to, or read from, a file ("RWZ" here is the stand-in's own XML).</summary>
    Public Class RDOClientRules
        Implements RD.RDOClientRules

        Private ReadOnly m_store As Store

        Friend Sub New(store As Store)
            m_store = store
        End Sub

        Public Sub Export(Path As String) Implements RD.RDOClientRules.Export
            m_store.GetRules()
            Call New XDocument(New XElement("rwz", New XAttribute("store", m_store.DisplayName), m_store.LoadRuleData())).Save(Path)
        End Sub

        ''' <summary>Adds the file's rules after the store's own, or puts them in their place; saved at once.</summary>
        Public Sub Import(Path As String, ReplaceExisting As Boolean) Implements RD.RDOClientRules.Import
            m_store.GetRules()
            If Not File.Exists(Path) Then Throw Fail("The file '" & Path & "' could not be found.", MAPI_E_NOT_FOUND)
            Dim root As XElement = XDocument.Load(Path).Root
            If root.Name <> "rwz" Then Throw Fail("The file '" & Path & "' is not a rules file.")
            Dim rules As List(Of XElement) = If(ReplaceExisting, New List(Of XElement), m_store.LoadRuleData())
            rules.AddRange(root.<rule>)
            m_store.SaveRuleData(rules)
        End Sub
    End Class

    Public Class RDOFolder
        Implements RD.RDOFolder

        Friend ReadOnly Folder As Folder

        Friend Sub New(folder As Folder)
            Me.Folder = folder
        End Sub

        Public ReadOnly Property EntryID As String Implements RD.RDOFolder.EntryID
            Get
                Return Folder.EntryID
            End Get
        End Property

        Public ReadOnly Property Name As String Implements RD.RDOFolder.Name
            Get
                Return Folder.Name
            End Get
        End Property

        Public ReadOnly Property Store As RD.RDOStore Implements RD.RDOFolder.Store
            Get
                Return New RDOStore(Folder.Store)
            End Get
        End Property

        Public ReadOnly Property StoreID As String Implements RD.RDOFolder.StoreID
            Get
                Return Folder.StoreID
            End Get
        End Property
    End Class

    Public Class RDOSelectFoldersDialog
        Implements RD.RDOSelectFoldersDialog

        Private ReadOnly m_session As [NameSpace]
        Private m_selected As RDOFolder

        Friend Sub New(session As [NameSpace])
            m_session = session
            Caption = "Select Folder"
        End Sub

        Public Property AllowMultipleSelection As Boolean Implements RD.RDOSelectFoldersDialog.AllowMultipleSelection
        Public Property AllowSizing As Boolean Implements RD.RDOSelectFoldersDialog.AllowSizing
        Public Property Caption As String Implements RD.RDOSelectFoldersDialog.Caption
        Public Property ShowNewButton As Boolean Implements RD.RDOSelectFoldersDialog.ShowNewButton
        Public Property ShowPublicFolders As Boolean Implements RD.RDOSelectFoldersDialog.ShowPublicFolders
        Public Property ShowStoresOnly As Boolean Implements RD.RDOSelectFoldersDialog.ShowStoresOnly

        Public ReadOnly Property SelectedFolder As RD.RDOFolder Implements RD.RDOSelectFoldersDialog.SelectedFolder
            Get
                Return m_selected
            End Get
        End Property

        ''' <summary>
        ''' The picker is given only Caption, ShowStoresOnly and ShowPublicFolders, so
        ''' AllowMultipleSelection, AllowSizing and ShowNewButton change nothing here, unlike
        ''' Redemption's dialog, which honours them.
        ''' </summary>
        Public Function Display() As Boolean Implements RD.RDOSelectFoldersDialog.Display
            Dim picked As Folder = FolderPicker.Pick(m_session, Caption, ShowStoresOnly, Nothing, Nothing, ShowPublicFolders)
            m_selected = If(picked Is Nothing, Nothing, New RDOFolder(picked))
            Return picked IsNot Nothing
        End Function
    End Class

End Namespace
