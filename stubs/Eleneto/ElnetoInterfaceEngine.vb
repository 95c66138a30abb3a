' Stand-in for the maker's engine interfaces (ElnetoInterfaceEngine): the contract between the engine that
' runs inside Outlook and the modules it loads. Only the types and members CPowerRulesManager uses.
Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' What every module implements. The engine creates the module by its ProgId, calls YSStartup
    ''' with itself, then the explorer, inspector, button, menu, hotkey and item events, and
    ''' YSShutdown at the end.
    ''' </summary>
    Public Interface IModuleAPI
        ReadOnly Property Key() As String
        ReadOnly Property RegistryName() As String
        ReadOnly Property FriendlyName() As String
        ReadOnly Property User() As String
        ReadOnly Property Version() As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object,
                             ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    ''' <summary>
    ''' What the engine offers a module: the host's Outlook, a button on an explorer window (a click
    ''' comes back as the module's YSButtonAction with the same buttonId) and the engine's log.
    ''' </summary>
    Public Interface IEngineAPI
        ReadOnly Property olApp() As Microsoft.Office.Interop.Outlook.Application
        Function YSAddButtonExplorer(ByVal caller As Object, ByVal buttonId As Integer, ByVal faceId As Integer,
                                     ByVal caption As String, ByVal beginGroup As Boolean,
                                     ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer,
                                     ByVal tooltip As String, ByVal tag As String) As Integer
        Sub WriteToLog(ByVal caller As Object, ByVal functionName As String, ByVal msg As String)
    End Interface

    ''' <summary>A hotkey the engine reports to YSHotkeyAction.</summary>
    Public Class KeyStroke
    End Class

    ''' <summary>Which Outlook item event YSItemEvent reports.</summary>
    Public Class EventSelectors
        Public Enum EventSelectorType
            ItemAdd
            ItemChange
            ItemRemove
            ItemSend
        End Enum
    End Class

End Namespace
