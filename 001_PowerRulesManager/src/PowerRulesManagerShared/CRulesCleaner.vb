' Finds an Outlook store whose rules can be read, backs up the invalid rules to an XML file, then
' deletes them. GetStore fills m_olStore and m_olRules, trying the default store first and falling
' back to a store picker. DeleteInvalidRules calls GetStore and checks each rule through
' CPowerRule. Each invalid rule is appended to a file named by today's date in the application
' data folder, and only rules written there successfully are removed and the set saved. GetStores
' uses the olRules property as scratch space and leaves it Nothing, so call it before GetStore,
' not between GetStore and using the rules.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System.Collections.ObjectModel
Imports System.IO
Imports ElnetoShared.CYSUtil

Namespace PowerRulesManagerShared
Public Class CRulesCleaner
    Public Property olRules() As Microsoft.Office.Interop.Outlook.Rules
        Get
            Return m_olRules
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Rules)
            m_olRules = value
        End Set
    End Property
    Private m_olRules As Microsoft.Office.Interop.Outlook.Rules
    Public Property olStore() As Microsoft.Office.Interop.Outlook.Store
        Get
            Return m_olStore
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Store)
            m_olStore = value
        End Set
    End Property
    Private m_olStore As Microsoft.Office.Interop.Outlook.Store
    ''' <summary>
    ''' Returns True only once m_olRules holds a rules set. If the user cancels, m_olRules stays
    ''' Nothing, and m_olStore may still hold the default store.
    ''' </summary>
    Public Function GetStore(ByVal olNamespace As Outlook.NameSpace) As Boolean
        On Error GoTo PROC_ERR
        Dim iCurrentLine As Integer = 2
        GetStore = False

        ' Cleared first so a failed lookup never leaves rules from an earlier store.
        m_olRules = Nothing
        iCurrentLine = 4
        m_olStore = olNamespace.DefaultStore
        iCurrentLine = 6
        m_olRules = m_olStore.GetRules

        GetStore = True
        iCurrentLine = 8

PROC_EXIT:
        Exit Function
PROC_ERR:
        Dim Sess As Redemption.RDOSession
        Dim DoSettings As Redemption.RDOSelectFoldersDialog
        Dim RetVal As Boolean
        ' Resume leaves the error-handler state, so the On Error GoTo PROC_FAIL set at Retry can
        ' take effect for errors in the picker code.
        Resume Retry

Retry:
        Err.Clear()
        On Error GoTo PROC_FAIL

        iCurrentLine = 10
        Sess = CreateObject("SSOutlook.SSRDOSession")
        ' The Redemption session shares the Outlook namespace's MAPI session, so the picker lists
        ' the same stores.
        Sess.MAPIOBJECT = olNamespace.MAPIOBJECT
        DoSettings = Sess.GetSelectFoldersDialog()
        DoSettings.AllowMultipleSelection = False
        DoSettings.AllowSizing = True
        DoSettings.Caption = "Choose the set of rules to modify"
        DoSettings.ShowNewButton = False
        DoSettings.ShowPublicFolders = False
        ' Single selection of whole stores only; public folders are hidden.
        DoSettings.ShowStoresOnly = True
        RetVal = DoSettings.Display

        If RetVal Then
            Dim targetFolder As Redemption.RDOFolder
            Dim targetStore As Redemption.RDOStore
            targetFolder = DoSettings.SelectedFolder
            targetStore = targetFolder.Store
            GlobalShared.WriteToLog("GetStore", "Selected: " & targetFolder.Name & " in " & targetStore.Name)
            ' The Redemption store's EntryID maps back to the matching Outlook Store object.
            m_olStore = olNamespace.GetStoreFromID(targetStore.EntryID)
            ' Resume Next here lets Err.Number show whether this store can return rules.
            On Error Resume Next
            m_olRules = m_olStore.GetRules
            If Err.Number <> 0 Then
                Dim r As DialogResult
                r = MsgBox("This store does not support rules.  Would you like to choose another?", MsgBoxStyle.YesNo, "Power Rules Manager")
                ' Yes loops back to Retry to show the picker again. No leaves m_olRules as Nothing
                ' and GetStore as False.
                If r = DialogResult.Yes Then
                    DoSettings = Nothing
                    Sess = Nothing
                    GoTo Retry
                Else
                    GoTo RESUME_NEXT
                End If
            Else
                GetStore = True
                GoTo RESUME_NEXT
            End If
        Else
            GoTo RESUME_NEXT
        End If
RESUME_NEXT:
        Err.Clear()
        DoSettings = Nothing
        Sess = Nothing
        Exit Function

PROC_FAIL:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description

        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "PowerRulesManager.CRulesCleaner.GetStore")
    End Function    'GetStore
    ''' <summary>
    ''' Returns the display names of every store whose GetRules succeeds. Resume Next skips a store
    ''' that raises an error while being read.
    ''' </summary>
    Public Function GetStores(ByVal olNamespace As Outlook.NameSpace) As Collection(Of String)
        On Error Resume Next
        Dim lStores As New Collection(Of String)

        Dim olStores As Outlook.Stores = olNamespace.Stores
        ' Outlook collections are 1-based, so this runs from 1 to Count.
        For i As Integer = 1 To olStores.Count
            Dim olStore As Outlook.Store = olStores.Item(i)
            If olStore IsNot Nothing Then
                GlobalShared.WriteToLog("CRulesCleaner.GetStores", "Checking store " & olStore.DisplayName & " for rules")

                olRules = FetchRulesFromStore(olStore)
                If olRules IsNot Nothing Then
                    GlobalShared.WriteToLog("CRulesCleaner.GetStores", "Store " & olStore.DisplayName & " has " & olRules.Count & " rules")
                    lStores.Add(olStore.DisplayName)
                Else
                    GlobalShared.WriteToLog("CRulesCleaner.GetStores", "Store " & olStore.DisplayName & " does not have any readable rules")
                End If
                olRules = Nothing
            End If
            olStore = Nothing
        Next

        Return lStores
    End Function    'GetStores
    ''' <summary>
    ''' If GetRules raises an error, the result is never assigned and stays Nothing, which GetStores
    ''' treats as a store with no readable rules.
    ''' </summary>
    Private Function FetchRulesFromStore(ByVal olStore As Outlook.Store) As Outlook.Rules
        On Error Resume Next

        FetchRulesFromStore = olStore.GetRules

        Err.Clear()
    End Function    'FetchRulesFromStore
    Public Sub DeleteInvalidRules(ByVal olNamespace As Outlook.NameSpace)
        On Error GoTo PROC_ERR
        Dim iCurrentLine As Integer
        Dim bHadDeletedRules As Boolean = False
        Dim lDeleteMe As New Collection(Of Integer)

        ' The backup file is the app data folder plus "Deleted Rules - " plus today's date as
        ' yyyy-MM-dd plus ".xml". Every run on the same day uses the same name.
        Dim sXMLFilePathName As String = "Deleted Rules - "
        Dim d As Date = Date.Today
        sXMLFilePathName = YSUtil_GetAppDataFolder() & sXMLFilePathName & d.ToString("yyyy-MM-dd") & ".xml"

        Dim bRet As Boolean
        iCurrentLine = 2
        bRet = GetStore(olNamespace)
        ' Nothing is done when no readable rule set was chosen.
        If m_olStore Is Nothing Then Return
        If m_olRules Is Nothing Then Return

        Dim frmLoadingRules As frmLoadingRules = New frmLoadingRules()
        frmLoadingRules.ProgressBar1.Minimum = 1
        frmLoadingRules.ProgressBar1.Maximum = m_olRules.Count
        frmLoadingRules.Show()

        iCurrentLine = 4

        GlobalShared.WriteToLog("DeleteInvalidRules", "Running through " & m_olRules.Count & " rules")
        ' Rule indices are 1-based and match what Rules.Item and Rules.Remove take.
        For i As Integer = 1 To m_olRules.Count
            GlobalShared.WriteToLog("DeleteInvalidRules", "Rule " & i & " of " & m_olRules.Count)

            frmLoadingRules.lblLoadingRules.Text = "Rule " & i & " of " & m_olRules.Count
            frmLoadingRules.ProgressBar1.Value = i
            frmLoadingRules.Refresh()

            iCurrentLine = 6
            Dim olThisRule As Outlook.Rule = m_olRules.Item(i)

            iCurrentLine = 8
            Dim powerRule As CPowerRule = New CPowerRule(olThisRule)

            iCurrentLine = 10
            If powerRule.Invalid Then
                If Not bHadDeletedRules Then
                    ' The header is written without append, so it replaces any file left from an
                    ' earlier run on the same day. Later pieces are appended.
                    WriteToXMLFile(sXMLFilePathName, "<?xml version=""1.0"" encoding=""utf-8""?>")
                    WriteToXMLFile(sXMLFilePathName, "<DeletedRules>", True)
                    bHadDeletedRules = True
                End If

                GlobalShared.WriteToLog("DeleteInvalidRules", "Deleting rule " & i & ": " & powerRule.Name & "; Reason: " & powerRule.InvalidDescription)
                ' A rule is queued for deletion only after its XML reached the file, so every
                ' removed rule has a backup. A rule whose write failed is kept.
                If WriteToXMLFile(sXMLFilePathName, powerRule.XMLText, True) Then
                    lDeleteMe.Add(i)
                End If
            End If

            powerRule = Nothing
            olThisRule = Nothing
        Next

        If bHadDeletedRules Then
            WriteToXMLFile(sXMLFilePathName, "</DeletedRules>", True)
        End If

        iCurrentLine = 12
        Dim bNeedToSave As Boolean = False

        ' lDeleteMe is 0-based and holds rule indices in ascending order, so walking it backwards
        ' removes the highest index first. With indices 2 and 5, rule 5 goes first; removing 2
        ' first would shift the old rule 5 down to 4.
        For i As Integer = lDeleteMe.Count - 1 To 0 Step -1
            Dim idx As Integer = lDeleteMe.Item(i)
            m_olRules.Remove(idx)
            bNeedToSave = True
        Next

        frmLoadingRules.Close()
        frmLoadingRules = Nothing

        iCurrentLine = 14
        If bNeedToSave Then
            ' Nothing is written back to the store unless at least one rule was removed. The True
            ' argument asks Outlook to show save progress.
            m_olRules.Save(True)
        End If

PROC_EXIT:
        Exit Sub
PROC_ERR:
        ' Closes the progress window even when the loop fails partway.
        If frmLoadingRules IsNot Nothing Then
            frmLoadingRules.Close()
            frmLoadingRules = Nothing
        End If

        Dim msg As String = "Error occurred at line " & iCurrentLine & ".  Reason: " & Err.Description
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "PowerRulesManager.DeleteInvalidRules")
    End Sub
    ''' <summary>
    ''' Returns True after the text is written and the file closed. On any error it shows a warning
    ''' and returns False, which stops the caller from deleting that rule.
    ''' </summary>
    Private Function WriteToXMLFile(ByRef fullPathName As String, ByRef xmlContent As String, Optional ByVal append As Boolean = False) As Boolean
        On Error GoTo PROC_ERR
        WriteToXMLFile = False
        Dim sw As System.IO.StreamWriter
        'open, write, close the output xml file
        sw = My.Computer.FileSystem.OpenTextFileWriter(fullPathName, append)
        sw.Write(xmlContent)
        sw.Flush()
        sw.Close()
        Return True

PROC_ERR:
        'this is not a critical error...continue
        MsgBox("Warning: Could not write to file '" & fullPathName & "'.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.WriteToXMLFile")
        Err.Clear()
        Return WriteToXMLFile
    End Function    'WriteToXMLFile
End Class
End Namespace
