' Stands in for Redemption's interfaces (namespace Redemption). The classes behind them, including the ones
' CreateObject("SSOutlook.SSRDOSession") and CreateObject("SSOutlook.SSMAPIUtils") make, are in RedemptionClasses.vb.

Namespace Redemption

    Public Interface RDOSession
        Property MAPIOBJECT As Object
        Function CreateOneOffEntryID(Name As String, AddressType As String, Address As String) As String
        Function GetRDOObjectFromOutlookObject(OutlookObject As Object) As Object
        Function GetSelectFoldersDialog() As RDOSelectFoldersDialog
        Function GetStoreFromID(StoreID As String) As RDOStore
        Function PickFolder(Optional DefaultFolder As Object = Nothing, Optional Caption As Object = Nothing, Optional ParentWindow As Object = Nothing) As RDOFolder
    End Interface

    Public Interface MAPIUtils
        Sub Cleanup()
    End Interface

    Public Interface RDOStore
        ReadOnly Property EntryID As String
        ReadOnly Property Name As String
    End Interface

    Public Interface RDOStore2
        Inherits RDOStore
        ReadOnly Property ClientRules As RDOClientRules
    End Interface

    Public Interface RDOClientRules
        Sub Export(Path As String)
        Sub Import(Path As String, ReplaceExisting As Boolean)
    End Interface

    Public Interface RDOFolder
        ReadOnly Property EntryID As String
        ReadOnly Property Name As String
        ReadOnly Property Store As RDOStore
        ReadOnly Property StoreID As String
    End Interface

    Public Interface RDOSelectFoldersDialog
        Property AllowMultipleSelection As Boolean
        Property AllowSizing As Boolean
        Property Caption As String
        Property ShowNewButton As Boolean
        Property ShowPublicFolders As Boolean
        Property ShowStoresOnly As Boolean
        ReadOnly Property SelectedFolder As RDOFolder
        Function Display() As Boolean
    End Interface

End Namespace
