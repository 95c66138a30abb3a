' Registers this add-in with the host engine, puts a button on each Outlook Explorer and opens the
' rules grid window when that button is pressed. YSStartup must run first, because it stores the
' engine that YSExplorerOpen, YSButtonAction and WriteToLog call through. YSButtonAction creates
' one frmGridRules, keeps it in m_frmGridRules and reuses it on later clicks. YSShutdown releases
' the MAPI helper, writes a stop entry to the log and drops the engine. Most inspector, menu,
' hotkey and item hooks have empty bodies and return 0.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports PowerRulesManager.PowerRulesManagerShared
Imports HookLibrary
Imports ElnetoInterfaceEngine
Imports ElnetoShared.CYSUtil

<System.Runtime.InteropServices.ProgId("CPowerRulesManager_NET.CPowerRulesManager")> Public Class CPowerRulesManager
 Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' Numeric add-in id: Key returns it as the text "48", and YSStartup writes the same text to
    ''' the settings store.
    ''' </summary>
    Private Const m_addInId As Integer = 48
    Private Const m_section As String = "PowerRulesManager"
    Private Const m_friendlyName As String = "Power Rules Manager"

    ''' <summary>
    ''' The one grid window shared by all button clicks; it is rebuilt when found disposed.
    ''' </summary>
    Private m_frmGridRules As frmGridRules

    ''' <summary>
    ''' Drops the engine reference, the same step YSShutdown takes.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
     m_engine = Nothing
    End Sub

    ''' <summary>
    ''' Assigned in YSStartup. Until then it is Nothing, so the Explorer and button hooks depend on
    ''' Startup having run.
    ''' </summary>
    Private m_engine As ElnetoInterfaceEngine.IEngineAPI
    Private ReadOnly Property IModuleAPI_Key() As String Implements ElnetoInterfaceEngine.IModuleAPI.Key
        Get
            Return CStr(m_addInId)
        End Get
    End Property
    Private ReadOnly Property IModuleAPI_RegistryName() As String Implements ElnetoInterfaceEngine.IModuleAPI.RegistryName
        Get
            Return m_section
        End Get
    End Property
    Private ReadOnly Property IModuleAPI_FriendlyName() As String Implements ElnetoInterfaceEngine.IModuleAPI.FriendlyName
        Get
            Return m_friendlyName
        End Get
    End Property
    Private ReadOnly Property IModuleAPI_User() As String Implements ElnetoInterfaceEngine.IModuleAPI.User
        Get
            ' The user name comes from the shared volume-license helper, not from the Outlook
            ' profile.
            Return Global.ElnetoShared.CYSUtil.YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property
    Private ReadOnly Property IModuleAPI_Version() As String Implements ElnetoInterfaceEngine.IModuleAPI.Version
        Get
            ' Reports the assembly version of this add-in.
            Return My.Application.Info.Version.ToString
        End Get
    End Property
    ''' <summary>
    ''' Only the first engine passed in is kept, so a repeated startup never replaces it. Any error
    ''' is shown in a message box and cleared, and the function returns 0 either way.
    ''' </summary>
    Private Function IModuleAPI_YSStartup(ByRef Engine As Object) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSStartup
        On Error GoTo PROC_ERR
        If m_engine Is Nothing Then
            m_engine = Engine
        End If

        ' SaveSetting stores AddInId = "48" under the application title and the PowerRulesManager
        ' section of the per-user settings area.
        SaveSetting(Global.ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), m_section, "AddInId", CStr(m_addInId))
PROC_EXIT:
        Exit Function
PROC_ERR:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, 0, "PowerRulesManager.Startup")
        Err.Clear()
    End Function
    Private Function IModuleAPI_YSShutdown() As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSShutdown
        On Error GoTo PROC_ERR

        ' The helper is created by ProgID before Cleanup is called. If either step raises an
        ' error, control jumps to PROC_ERR and the log entry and engine release below do not run.
        Dim r As Redemption.MAPIUtils = CreateObject("SSOutlook.SSMAPIUtils")
        r.Cleanup()
        r = Nothing

        Dim oLog As New ElnetoShared.CLog
        oLog.SaveMessage(m_section, "Shutdown", "PowerRulesManager is stopping", False)
        oLog = Nothing

        m_engine = Nothing

PROC_EXIT:
        Exit Function
PROC_ERR:
        Dim msg As String = "Error ocurred during shutdown.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "PowerRulesManager.YSShutdown")
    End Function
    Private Sub EnsureDefaultSettings()
        On Error GoTo PROC_ERR

        Exit Sub
PROC_ERR:
        Dim iCurrentLine As Integer
        Dim msg As String = "Error occurred at line " & iCurrentLine & ".  Reason:" & Err.Description
        YSUtil_MsgBox(msg, 0, "PowerRulesManager.EnsureDefaultSettings")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Any message gets the reply "noerror", whatever its text.
    ''' </summary>
    Private Function IModuleAPI_YSSendMessage(ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IModuleAPI.YSSendMessage
        On Error GoTo PROC_ERR

PROC_EXIT:
        Return "noerror"
PROC_ERR:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "PowerRulesManager.SendMessage")
    End Function
    Private Function IModuleAPI_YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen
        EnsureDefaultSettings()

        ' Adds one button per opened Explorer, showing the friendly name. YSButtonAction never
        ' checks buttonId, so any button action the engine routes here opens the grid.
        m_engine.YSAddButtonExplorer(Me, 1, 1084, m_friendlyName, True, explorer, "", "")
    End Function
    ''' <summary>
    ''' These hooks have no body and return the Integer default 0.
    ''' </summary>
    Private Function IModuleAPI_YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose
    End Function
    Private Function IModuleAPI_YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate
    End Function
    Private Function IModuleAPI_YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate
    End Function
    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
    End Function
    Private Function IModuleAPI_YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen
    End Function
    Private Function IModuleAPI_YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose
    End Function
    Private Function IModuleAPI_YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate
    End Function
    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate
    End Function
    ''' <summary>
    ''' There are three cases. With no form yet, one is built, given the Outlook application and
    ''' shown. If the form exists but is hidden, it is shown again. If it is already visible, it is
    ''' repainted and brought to the front.
    ''' </summary>
    Private Function IModuleAPI_YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSButtonAction
        On Error GoTo PROC_ERR
        Dim oApp As Outlook.Application = m_engine.olApp
        If m_frmGridRules Is Nothing Then
            m_frmGridRules = New frmGridRules()
            If m_frmGridRules.IsDisposed Then
                m_frmGridRules = Nothing
                m_frmGridRules = New frmGridRules()
            End If
            ' The form gets the engine's Outlook Application before it is shown.
            m_frmGridRules.olApp = oApp
            m_frmGridRules.Show()
        Else
            ' Closing a form opened with Show disposes it while the field still holds it, so a
            ' closed window is replaced by a fresh one.
            If m_frmGridRules.IsDisposed Then
                m_frmGridRules = Nothing
                m_frmGridRules = New frmGridRules()
                m_frmGridRules.olApp = oApp
            End If
            If Not m_frmGridRules.Visible Then
                m_frmGridRules.Show()
            Else
                m_frmGridRules.Refresh()
                m_frmGridRules.Activate()
            End If
        End If

PROC_EXIT:
        Exit Function
PROC_ERR:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "PowerRulesManager.YSButtonAction")
    End Function
    Private Function IModuleAPI_YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSMenuAction
    End Function
    Private Function IModuleAPI_YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSHotkeyAction
    End Function
    Private Function IModuleAPI_YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSItemEvent
    End Function
    ''' <summary>
    ''' Routes the entry through the engine, tagged with this module instance.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
       m_engine.WriteToLog(Me, functionName, msg)
    End Sub
End Class
