' Lets the user choose Outlook folders, keeps that choice in the application's saved settings, and
' runs rules from a rules grid against each chosen folder. On load the folder list is restored
' from settings, or set to the Inbox if none were saved. The folder buttons replace the list
' through a folder picker. cmdRun_Click walks the folders and calls ExecuteRuleOnFolder for each
' one, and the Exit button writes the list back. m_keepGoing is shared by the run loops and the
' Cancel button, and it is read only after DoEvents lets the Cancel click run. Option Compare Text
' makes string comparisons here, such as the run-on choice, case-insensitive.
Option Compare Text

Imports Microsoft.Office.Interop.Outlook
Imports C1.Win.C1FlexGrid

Public Class frmExecuteRules

    Private m_olApp As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Rule collection indexed by the integer stored in the grid's order column, not by grid row
    ''' number.
    ''' </summary>
    Private m_olRules As Microsoft.Office.Interop.Outlook.Rules

    Private m_grdRules As C1FlexGrid
    Private m_rule As Microsoft.Office.Interop.Outlook.Rule
    Private m_caller As frmGridRules
    ''' <summary>
    ''' When True, every data row of the grid is run; when False, only the selected row is.
    ''' </summary>
    Private m_executeAll As Boolean

    ''' <summary>
    ''' Cancellation flag: cmdRun_Click sets it True at the start of a run, and cmdCancel_Click sets
    ''' it False.
    ''' </summary>
    Private m_keepGoing As Boolean
    ''' <summary>
    ''' Chosen folders keyed by "EntryId:StoreId". Load builds it, the picker buttons pass it to the
    ''' picker, and the run and save code read it.
    ''' </summary>
    Private m_synchronizeFolderList As Generic.Dictionary(Of String, ElnetoShared.CFolder)

    ''' <summary>
    ''' Grid column holding each rule's index into m_olRules; row 0 is treated as the header
    ''' everywhere.
    ''' </summary>
    Private Const m_colOrder As Integer = 1

#Region "PROPERTIES"

    Public Property caller() As frmGridRules
        Get
            caller = m_caller
        End Get
        Set(ByVal Value As frmGridRules)
            m_caller = Value
        End Set
    End Property


    Public Property olApp() As Microsoft.Office.Interop.Outlook.Application
        Get
            Return m_olApp
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Application)
            m_olApp = value
        End Set
    End Property

    Public Property olRules() As Microsoft.Office.Interop.Outlook.Rules
        Get
            Return m_olRules
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Rules)
            m_olRules = value
        End Set
    End Property

    Public Property grdRules() As C1FlexGrid
        Get
            Return m_grdRules
        End Get
        Set(ByVal value As C1FlexGrid)
            m_grdRules = value
        End Set
    End Property

    Public Property ExecuteAll() As Boolean
        Get
            Return m_executeAll
        End Get
        Set(ByVal value As Boolean)
            m_executeAll = value
        End Set
    End Property

#End Region

#Region "RUN ON FOLDERS"

    Private Sub cmdSingleFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSingleFolder.Click
        On Error GoTo PROC_ERR

        Dim app As Microsoft.Office.Interop.Outlook.Application = m_olApp
        Dim prompt As String
        Dim extMAPI As New ElnetoShared.CExtendedMAPIProperties
        prompt = "Select the folder to run the rules on:"
        ' The only difference from the multi-folder handler is the False flag. The list box is
        ' rebuilt only when the picker reports that it finished.
        Dim finished As Boolean = extMAPI.PickOutlookFolders(app, False, m_synchronizeFolderList, prompt, "")
        If finished Then LoadFolderList()
        extMAPI = Nothing
        app = Nothing

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' On any error the handler shows a message and exits, and the list box is left as it was.
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, CType(0, MsgBoxResult), "PowerRulesManager.ChooseSingleFolder")
        Err.Clear()
        GoTo PROC_EXIT
    End Sub

    Private Sub cmdMultiFolders_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMultiFolder.Click
        On Error GoTo PROC_ERR

        Dim app As Microsoft.Office.Interop.Outlook.Application = m_olApp
        Dim prompt As String
        Dim extMAPI As New ElnetoShared.CExtendedMAPIProperties
        prompt = "Select the folders to run the rules in:"
        Dim finished As Boolean = extMAPI.PickOutlookFolders(app, True, m_synchronizeFolderList, prompt, "")
        If finished Then LoadFolderList()
        extMAPI = Nothing
        app = Nothing

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, CType(0, MsgBoxResult), "PowerRulesManager.ChooseMultiFolder")
        Err.Clear()
        GoTo PROC_EXIT
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Load the chosen folders into the list
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub LoadFolderList()
        ' Rebuilds the list box from the dictionary values in enumeration order, the same order
        ' cmdRun_Click processes them.
        lstFolderName.ColumnHeaders = False
        lstFolderName.ExtendRightColumn = True
        lstFolderName.ClearItems()

        For Each folder As ElnetoShared.CFolder In m_synchronizeFolderList.Values
            lstFolderName.AddItem(folder.Name)
        Next

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save the chosen folder list
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub SaveFolderList()
        ' counter starts at 0, so the keys run from suffix 0 to Count-1, matching the 0-based read
        ' loop in Load. For example, 2 folders store count 2 plus keys ending 0 and 1. Keys from
        ' an older, longer list stay in settings but are ignored because Load reads only Count
        ' entries.
        Dim counter As Integer
        SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderCount", m_synchronizeFolderList.Count)
        For Each folder As ElnetoShared.CFolder In m_synchronizeFolderList.Values
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderName" & counter, folder.Name)
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderEntryId" & counter, folder.EntryId)
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderStoreId" & counter, folder.StoreId)
            counter += 1
        Next

    End Sub
#End Region

    Private Sub cmdRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRun.Click
        On Error GoTo PROC_ERR

        Dim ctr As Integer
        Dim folderDescription As String
        Dim folderEntryId As String
        Dim folderStoreId As String
        Dim myFolder As Microsoft.Office.Interop.Outlook.Folder
        Dim numFolders As Integer

        ' Reset so that a Cancel from an earlier run does not stop this one.
        m_keepGoing = True

        'Get all the folders we need to search
        If m_synchronizeFolderList Is Nothing Then
            MsgBox("No Outlook folders have been chosen.  Please exit and select at least one.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        numFolders = m_synchronizeFolderList.Count
        If numFolders = 0 Then
            MsgBox("No Outlook folders have been chosen.  Please exit and select at least one.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        ' The maximum is at least 2, so a single folder still gives a valid range. With 3 folders
        ' the bar steps 1, 2, 3. With 1 folder it shows 1 of 2 and then jumps to Maximum at the
        ' end.
        ProgressBar1.Minimum = 1
        If numFolders <= 1 Then
            ProgressBar1.Maximum = 2
        Else
            ProgressBar1.Maximum = numFolders
        End If
        lblProgress.Text = "Progress: Running"
        cmdCancel.Enabled = True

        Dim nSpace As Microsoft.Office.Interop.Outlook.NameSpace
        nSpace = m_olApp.GetNamespace("MAPI")

        For Each folder As KeyValuePair(Of String, ElnetoShared.CFolder) In m_synchronizeFolderList
            folderDescription = folder.Value.Name
            folderEntryId = folder.Value.EntryId
            folderStoreId = folder.Value.StoreId

            myFolder = Nothing
            ' Resume Next makes a failed GetFolderFromID leave myFolder as Nothing instead of
            ' jumping to PROC_ERR. The store-qualified lookup is then tried only if a StoreId was
            ' saved.
            On Error Resume Next
            myFolder = CType(nSpace.GetFolderFromID(folderEntryId), Microsoft.Office.Interop.Outlook.Folder)

            If myFolder Is Nothing Then
                'Try to get folder from the store
                If folderStoreId <> "" Then myFolder = CType(nSpace.GetFolderFromID(folderEntryId, folderStoreId), Microsoft.Office.Interop.Outlook.Folder)

                If myFolder Is Nothing Then
                    PowerRulesManagerShared.GlobalShared.WriteToLog("ProcessNow", "Could not find folder " & folderDescription & ".  Skipping it...")
                End If
            End If

            ' did we find a folder this time...?
            Err.Clear()
            ' Lookups are done, so errors again go to PROC_ERR and end the whole run.
            On Error GoTo PROC_ERR
            If Not (myFolder Is Nothing) Then
                ' ctr counts skipped folders too, so "Folder n of m" reflects the folder's
                ' position in the list rather than how many folders were found.
                ProgressBar1.Value = ctr + 1
                lblFolderName.Text = "Folder " & ctr + 1 & " of " & numFolders & ": " & myFolder.Name

                ' Repainting and pumping messages lets a Cancel click set m_keepGoing before the
                ' next folder starts.
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()

                If Not m_keepGoing Then Exit For

                ExecuteRuleOnFolder(myFolder)
            End If

            ctr += 1
        Next

        ' After a cancel both bars go back to Minimum; otherwise both are set to Maximum even if
        ' some folders were skipped.
        If Not m_keepGoing Then
            ProgressBar1.Value = ProgressBar1.Minimum
            ProgressBar2.Value = ProgressBar2.Minimum
            lblProgress.Text = "Progress: Cancelled"
            cmdCancel.Enabled = False
        Else
            ProgressBar1.Value = ProgressBar1.Maximum
            ProgressBar2.Value = ProgressBar2.Maximum
            lblProgress.Text = "Progress: Done"
            cmdCancel.Enabled = False

        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "PowerRulesManager.cmdRun")
        Err.Clear()
        GoTo PROC_EXIT
    End Sub

    ''' <summary>
    ''' Returns True after running; on an error it shows a message and returns the default False,
    ''' which cmdRun_Click does not check. It reads the folder, the grid selection, ExecuteAll and
    ''' the run-on combo, and runs each chosen rule on the folder and its subfolders.
    ''' </summary>
    Private Function ExecuteRuleOnFolder(ByVal myFolder As Microsoft.Office.Interop.Outlook.Folder) As Boolean
        On Error GoTo PROC_ERR

        Dim blnApplyToSubFolders As Boolean = True
        Dim myRule As Microsoft.Office.Interop.Outlook.Rule
        Dim cPwrRules As PowerRulesManagerShared.CPowerRule
        Dim ruleId As Integer
        Dim i As Integer
        Dim maxNumRules As Integer
        Dim row As C1.Win.C1FlexGrid.Row
        Dim blnShowProgress As Boolean = False

        If m_executeAll Then
            ' Subtracting one leaves out the header row. For example, a grid with 5 rows holds 4
            ' rules, so maxNumRules is 4 and the bar runs from 1 to 4.
            maxNumRules = grdRules.Rows.Count - 1
        Else
            maxNumRules = 0
        End If
        ProgressBar2.Minimum = 1
        If maxNumRules <= 1 Then
            ProgressBar2.Maximum = 2
        Else
            ProgressBar2.Maximum = maxNumRules
        End If

        Dim flags As Microsoft.Office.Interop.Outlook.OlRuleExecuteOption

        ' All Messages is the fallback when the combo text matches none of the three entries.
        flags = OlRuleExecuteOption.olRuleExecuteAllMessages

        If cboRunRulesOn.Text = "All Messages" Then
            flags = OlRuleExecuteOption.olRuleExecuteAllMessages

        ElseIf cboRunRulesOn.Text = "Unread Messages" Then
            flags = OlRuleExecuteOption.olRuleExecuteUnreadMessages

        ElseIf cboRunRulesOn.Text = "Read Messages" Then
            flags = OlRuleExecuteOption.olRuleExecuteReadMessages

        End If

        ' When ExecuteAll is off and no data row is selected, the Else loop below visits the rows
        ' but runs nothing.
        If (grdRules.RowSel > 0) And Not m_executeAll Then

            ' As in the execute-all path, the rule index comes from the order column of the
            ' selected row, not from the row number, so a re-sorted grid runs the row's own rule.
            myRule = m_olRules(CType(grdRules(grdRules.RowSel, m_colOrder), Integer))
            cPwrRules = New PowerRulesManagerShared.CPowerRule(myRule)
            ' Disabled rules are neither logged nor executed, but the grid still counts them in
            ' the progress.
            If cPwrRules.Enabled Then
                PowerRulesManagerShared.GlobalShared.WriteToLog("ExecuteRuleOnFolder", "Executing rule " & cPwrRules.Name & "; " & cPwrRules.ConditionsAsText & " Then " & cPwrRules.ActionsAsText & cPwrRules.ExceptionsAsText)
                cPwrRules.Execute(blnShowProgress, myFolder, blnApplyToSubFolders, flags)
            End If
            ' Only one rule ran, so the rule bar is simply reset.
            ProgressBar2.Value = ProgressBar2.Minimum
        Else
            Dim numDone As Integer = 0

            For i = 1 To (m_grdRules.Rows.Count - 1)
                row = m_grdRules.Rows(i)
                If m_executeAll Then
                    ' The rule index comes from the order column, so sorting the grid changes run
                    ' order but not which rule each row runs.
                    ruleId = CType(m_grdRules(i, m_colOrder), Integer)

                    myRule = m_olRules(ruleId)
                    numDone += 1
                    ProgressBar2.Value = numDone
                    lblRuleName.Text = "Rule " & numDone & " of " & maxNumRules & ": " & myRule.Name

                    Me.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                    ' Cancel is checked before each rule, so the rule already running finishes
                    ' first.
                    If Not m_keepGoing Then
                        ProgressBar2.Value = ProgressBar2.Minimum
                        Exit For
                    Else
                        cPwrRules = New PowerRulesManagerShared.CPowerRule(myRule)
                        If cPwrRules.Enabled Then
                            PowerRulesManagerShared.GlobalShared.WriteToLog("ExecuteRuleOnFolder", "Executing rule " & cPwrRules.Name & "; " & cPwrRules.ConditionsAsText & " Then " & cPwrRules.ActionsAsText & cPwrRules.ExceptionsAsText)
                            cPwrRules.Execute(blnShowProgress, myFolder, blnApplyToSubFolders, flags)
                        End If
                        ' References are released on each pass so the loop does not keep every
                        ' rule object alive.
                        cPwrRules = Nothing
                        myRule = Nothing
                    End If
                End If
                row = Nothing
            Next
        End If

        Return True

PROC_EXIT:
        Exit Function

PROC_ERR:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, CType(0, MsgBoxResult), "PowerRulesManager.ExecuteRuleOnFolder")
        Err.Clear()
        GoTo PROC_EXIT
    End Function


    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' The folder list is saved here, before the form closes.
        SaveFolderList()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets up the run-on choices and restores the folder list. m_olApp must already be set because
    ''' the Inbox default needs it.
    ''' </summary>
    Private Sub frmExecuteRules_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim pfSyncFolder As ElnetoShared.CFolder
        Dim numSyncFolders As Integer
        'Skin
        ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)

        Dim syncNameSpace As Microsoft.Office.Interop.Outlook.NameSpace
        Dim syncFolder As Microsoft.Office.Interop.Outlook.MAPIFolder


        cmdCancel.Enabled = False
        Me.cboRunRulesOn.Items.Add("All Messages")
        Me.cboRunRulesOn.Items.Add("Unread Messages")
        Me.cboRunRulesOn.Items.Add("Read Messages")
        Me.cboRunRulesOn.Text = "All Messages"

        'Load the selected folder list
        lstFolderName.ColumnHeaders = False
        lstFolderName.ExtendRightColumn = True
        lstFolderName.ClearItems()

        m_synchronizeFolderList = New Generic.Dictionary(Of String, ElnetoShared.CFolder)

        ' GetSetting returns 0 when no count was ever saved, which takes the Inbox-default branch.
        numSyncFolders = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderCount", 0)
        If numSyncFolders = 0 Then
            'Create default folder
            syncNameSpace = m_olApp.GetNamespace("MAPI")
            syncFolder = syncNameSpace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
            pfSyncFolder = New ElnetoShared.CFolder
            pfSyncFolder.Name = syncFolder.Name
            pfSyncFolder.EntryId = syncFolder.EntryID
            pfSyncFolder.StoreId = syncFolder.StoreID
            ' The key pairs EntryId with StoreId so that the same entry ID in different stores
            ' stays separate. Dictionary.Add throws if two saved entries produce the same key.
            m_synchronizeFolderList.Add(pfSyncFolder.EntryId & ":" & pfSyncFolder.StoreId, pfSyncFolder)
            lstFolderName.AddItem(pfSyncFolder.Name)
            pfSyncFolder = Nothing
            syncFolder = Nothing
            syncNameSpace = Nothing
        Else
            For i = 0 To numSyncFolders - 1
                pfSyncFolder = New ElnetoShared.CFolder
                pfSyncFolder.Name = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderName" & i, "")
                pfSyncFolder.EntryId = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderEntryId" & i, "")
                pfSyncFolder.StoreId = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ProcessNowFolderStoreId" & i, "")
                m_synchronizeFolderList.Add(pfSyncFolder.EntryId & ":" & pfSyncFolder.StoreId, pfSyncFolder)
                lstFolderName.AddItem(pfSyncFolder.Name)
                pfSyncFolder = Nothing
            Next
        End If
        ' GrowOnly with AutoSize lets the form enlarge to fit its controls but never shrink below
        ' its designed size.
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
        Me.AutoSize = True
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Takes effect at the next m_keepGoing check after DoEvents, in either the folder loop or
        ' the rule loop.
        m_keepGoing = False
    End Sub
End Class
