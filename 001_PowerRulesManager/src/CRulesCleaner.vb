' Finds the Outlook store whose rules are to be cleaned, checks each rule, backs up the invalid
' ones to a dated XML file and removes them. DeleteInvalidRules drives the flow. It calls
' GetStore, which fills the shared m_olStore and m_olRules fields, then wraps each rule in
' CPowerRule to test it. It writes backups through WriteToXMLFile before removing anything.
' GetStores separately lists stores whose rules can be read, but it leaves m_olRules set to
' Nothing, so it must not run between GetStore and the deletion.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports ElnetoShared



Public Class CRulesCleaner
    ''' <summary>
    ''' Rules collection of the store chosen by GetStore; DeleteInvalidRules reads it, removes from
    ''' it and saves it.
    ''' </summary>
    Private m_olRules As Outlook.Rules
    Private m_olStore As Outlook.Store

    Public Property olRules As Outlook.Rules
        Get
            Return m_olRules
        End Get
        Set(ByVal value As Outlook.Rules)
            m_olRules = value
        End Set
    End Property

    Public Property olStore As Outlook.Store
        Get
            Return m_olStore
        End Get
        Set(ByVal value As Outlook.Store)
            m_olStore = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True once m_olStore and m_olRules are both set. The default store is tried first; if
    ''' reading it or its rules raises an error, control jumps to L0 and the user picks a store
    ''' instead.
    ''' </summary>
    Public Function GetStore(ByVal olNamespace As Outlook.NameSpace) As Boolean
        On Error GoTo L0
        Dim WhereAt As Integer = 2

        GetStore = False
        m_olRules = Nothing

        WhereAt = 4
        m_olStore = olNamespace.DefaultStore

        WhereAt = 6
        m_olRules = m_olStore.GetRules
        GetStore = True
        WhereAt = 8

        Exit Function
L0:
        Dim olRedDialog As Redemption.RDOSelectFoldersDialog
        Dim olRedFolder As Redemption.RDOFolder
        Dim olRedSession As Redemption.RDOSession
        Dim olRedStore As Redemption.RDOStore
        Dim bRc As Boolean
        Dim msgBoxRc As System.Windows.Forms.DialogResult

        ' Repeats until the user cancels the dialog, declines to retry, or picks a store whose
        ' rules can be read.
        Do
            Err.Clear()
            On Error GoTo L3
            WhereAt = 10

            ' Creates an RDO session by ProgID and attaches it to Outlook's existing MAPI session,
            ' so the dialog lists the same stores.
            olRedSession = CreateObject("SSOutlook.SSRDOSession", "")
            olRedSession.MAPIOBJECT = olNamespace.MAPIOBJECT
            olRedDialog = olRedSession.GetSelectFoldersDialog

            With olRedDialog
                .AllowMultipleSelection = False
                .AllowSizing = True
                .Caption = "Choose the set of rules to modify"
                .ShowNewButton = False
                .ShowPublicFolders = False
                .ShowStoresOnly = True
            End With

            bRc = olRedDialog.Display

            If bRc = True Then
                olRedFolder = olRedDialog.SelectedFolder
                olRedStore = olRedFolder.Store

                WriteToLog("GetStore", "Selected: " & olRedFolder.Name & " in " & olRedStore.Name)
                ' The chosen RDO store is mapped back to an Outlook store through its entry ID,
                ' because the rest of the class works with the Outlook object model.
                m_olStore = olNamespace.GetStoreFromID(olRedStore.EntryID)

                ' Errors are ignored here so that a store without rules support is detected
                ' through Err.Number instead of jumping to L3.
                On Error Resume Next
                m_olRules = m_olStore.GetRules()
                If Err.Number <> 0 Then
                    msgBoxRc = MsgBox("This store does not support rules.  Would you like to choose another?", MsgBoxStyle.YesNo, "Power Rules Manager")
                    If msgBoxRc = DialogResult.Yes Then
                        olRedDialog = Nothing
                        olRedSession = Nothing
                    Else
                        Exit Do
                    End If
                Else
                    GetStore = True
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        ' Reached on cancel or refusal with GetStore still False; m_olRules stays Nothing, which
        ' makes DeleteInvalidRules stop.
        Err.Clear()
        olRedDialog = Nothing
        olRedSession = Nothing

        Exit Function
' Unexpected errors during selection end here and the function returns False.
L3:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CRulesCleaner.GetStore")
    End Function

    ''' <summary>
    ''' Returns the display names of the stores whose GetRules call succeeds; the collection is
    ''' empty when none succeed.
    ''' </summary>
    Public Function GetStores(ByVal olNamespace As Outlook.NameSpace) As Collection

        Dim olStore As Outlook.Store
        Dim olStores As Outlook.Stores
        Dim X As Integer
        Dim exclusions As Collection
        exclusions = New Collection

        On Error Resume Next

        olStores = olNamespace.Stores
        For X = 1 To olStores.Count
            olStore = olStores(X)
            If olStore IsNot Nothing Then
                ' Assigns through the olRules property, so this overwrites the shared m_olRules
                ' field.
                olRules = FetchRulesFromStore(olStore)
                If olRules IsNot Nothing Then
                    exclusions.Add(olStore.DisplayName)
                End If
                olRules = Nothing
            End If
            olStore = Nothing
        Next
        GetStores = exclusions
    End Function

    ''' <summary>
    ''' Returns Nothing instead of raising when the store has no rules, because the return value is
    ''' never assigned when GetRules fails.
    ''' </summary>
    Private Function FetchRulesFromStore(ByVal olStore As Outlook.Store) As Outlook.Rules

        On Error Resume Next
        FetchRulesFromStore = olStore.GetRules
        Err.Clear()
    End Function

    Public Sub DeleteInvalidRules(ByVal olNamespace As Outlook.NameSpace)
        On Error GoTo L0
        Dim rules2delete As Collection
        Dim bRc As Boolean
        Dim bFirstDeleted As Boolean
        Dim bBackupOk As Boolean = True
        Dim deleteRuleFilename As String
        Dim i As Integer
        Dim WhereAt As Integer

        rules2delete = New Collection
        deleteRuleFilename = "Deleted Rules - "
        Dim LogDate As Date = Date.Today

        ' The backup path is the application data folder plus a name stamped with today's date in
        ' yyyy-MM-dd form, so every run on one day uses the same file.
        deleteRuleFilename = CYSUtil.YSUtil_GetAppDataFolder(False) & deleteRuleFilename & LogDate.ToString("yyyy-MM-dd") & ".xml"

        WhereAt = 2
        bRc = GetStore(olNamespace)
        If m_olStore Is Nothing Then Exit Sub
        If m_olRules Is Nothing Then Exit Sub

        Dim ofrmLoadingRules As New frmLoadingRules
        ofrmLoadingRules.ProgressBar1.Minimum = 1
        ofrmLoadingRules.ProgressBar1.Maximum = m_olRules.Count

        ofrmLoadingRules.Show()
        WhereAt = 4
        For i = 1 To m_olRules.Count
            ofrmLoadingRules.lblLoadingRules.Text = "Rule " & i & " of " & m_olRules.Count
            ofrmLoadingRules.ProgressBar1.Value = i
            ofrmLoadingRules.Refresh()

            WhereAt = 6
            Dim ruleCur As Outlook.Rule = m_olRules.Item(i)
            WhereAt = 8
            Dim powerRule As New CPowerRule(ruleCur)
            WhereAt = 10
            If powerRule.Invalid Then
                If Not bFirstDeleted Then
                    ' This first write does not append, so it creates the file or replaces an
                    ' earlier backup from the same day; later writes append.
                    bBackupOk = bBackupOk And WriteToXMLFile(deleteRuleFilename, "<?xml version=""1.0"" encoding=""utf-8""?>")
                    bBackupOk = bBackupOk And WriteToXMLFile(deleteRuleFilename, "<DeletedRules>", True)
                    bFirstDeleted = True
                End If
                WriteToLog("DeleteInvalidRules", "Deleting rule " & i & ": " & powerRule.Name & "; Reason: " & powerRule.InvalidDescription)
                bBackupOk = bBackupOk And WriteToXMLFile(deleteRuleFilename, powerRule.XMLText, True)
                ' Only the 1-based index is queued; removing during the scan would shift the
                ' positions the loop is still walking.
                rules2delete.Add(i)
            End If
            powerRule = Nothing
            ruleCur = Nothing
        Next
        If bFirstDeleted Then bBackupOk = bBackupOk And WriteToXMLFile(deleteRuleFilename, "</DeletedRules>", True)
        ' Rules are removed only when their backup was written in full.
        If Not bBackupOk Then rules2delete.Clear()
        WhereAt = 12
        ' Reused to record whether anything was actually removed, which decides whether the rules
        ' are saved.
        bFirstDeleted = False
        ' Removes from the highest index down: with 2 and 5 queued, removing 5 first leaves rule 2
        ' in place, while removing 2 first would move the old rule 5 to position 4.
        For i = rules2delete.Count To 1 Step -1
            Dim ruleIndex As Integer = rules2delete.Item(i)
            m_olRules.Remove(ruleIndex)
            bFirstDeleted = True
        Next

        ofrmLoadingRules.Close()
        ofrmLoadingRules = Nothing

        WhereAt = 14
        ' Removals reach the store only when Save is called; the argument asks Outlook to show its
        ' progress.
        If bFirstDeleted = True Then m_olRules.Save(True)

        Exit Sub
' Closes the progress form if the error came after it was created, then reports the error.
L0:
        If ofrmLoadingRules IsNot Nothing Then
            ofrmLoadingRules.Close()
            ofrmLoadingRules = Nothing
        End If

        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.DeleteInvalidRules")
    End Sub

    ''' <summary>
    ''' Returns True only when the text was written, flushed and closed; on error it shows a warning
    ''' and returns False, which DeleteInvalidRules uses to cancel deletion.
    ''' </summary>
    Private Function WriteToXMLFile(ByRef fullPathName As String, ByRef xmlContent As String, Optional ByVal append As Boolean = False) As Boolean
        Dim sw As System.IO.StreamWriter

        On Error GoTo L0

        WriteToXMLFile = False
        ' With append False the file is created or overwritten; with True the text goes to its
        ' end.
        sw = My.Computer.FileSystem.OpenTextFileWriter(fullPathName, append)
        sw.Write(xmlContent)
        sw.Flush()
        sw.Close()

        WriteToXMLFile = True

        Exit Function
L0:
        MsgBox("Warning: Could not write to file '" & fullPathName & "'.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.WriteToXMLFile")
        Err.Clear()
    End Function

End Class
