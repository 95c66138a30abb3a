' Builds the rules grid for the mailbox store chosen in the ribbon combo and keeps that choice,
' the sort and the column widths in the application's saved settings. LoadRulesForStore finds the
' store by display name, puts its rules in m_olRules and, when asked, calls InitializeGrid and
' FillGrid. FillGrid copies each rule into a new DataTable, binds it to grdRules, and then
' restores the saved sort and the searchable column text. The m_fillingGrid flag is raised during
' a fill so the combo's TextChanged handler and the AfterSort handler do not reload or save
' settings part way through. Option Compare Text makes every "=" on strings here case-insensitive,
' including the store-name match.
Option Compare Text
Option Strict Off
Option Explicit On
Imports i00SpellCheck
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1SuperTooltip
Imports Microsoft.Office.Interop
Imports ElnetoShared
Imports System.Collections.ObjectModel

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True when a rule could not be read or when an error stopped the load, and False when
    ''' every rule loaded. LoadRulesForStore uses a True result to call SetExecutionOrder. The
    ''' iError values record the last step reached and appear in the handler's message as the
    ''' failing "line".
    ''' </summary>
    Private Function FillGrid() As Boolean
        Dim myOutlookStoreName As String
        Dim myUserName As String
        Dim myFrmLoadingRules As frmLoadingRules = Nothing
        Dim myRule As Outlook.Rule
        Dim myRuleCt As Integer
        Dim myPowerRule As PowerRulesManagerShared.CPowerRule
        Dim myRow As DataRow
        Dim rulesHaveProblem As Boolean = False
        Dim iError As Integer = 2

        On Error GoTo ErrorHandler

        Me.grdRules.Redraw = False

        ' This is raised before RibbonCBOMailbox.Text is set below. The TextChanged handler sees
        ' the flag and does not start a second load while this one is running.
        m_fillingGrid = True

        ' With no rules collection loaded, the grid and its table are left untouched, and the
        ' result is False.
        If m_olRules Is Nothing Then
            m_fillingGrid = False
            Me.grdRules.Redraw = True
            Return rulesHaveProblem
        End If

        If Not m_RulesTable Is Nothing Then
            m_RulesTable = Nothing
        End If

        ' Each fill binds a new, empty table. Its column order is the order the grid's m_col
        ' column indices address once it is bound.
        m_RulesTable = New DataTable

        With m_RulesTable
            .Columns.Add("Order", GetType(System.Int32))
            .Columns.Add("Enabled", GetType(System.Boolean))
            .Columns.Add("Name", GetType(System.String))
            .Columns.Add("Runs On", GetType(System.String))
            .Columns.Add("Rule Applies When", GetType(System.String))
            .Columns.Add("Conditions", GetType(System.String))
            .Columns.Add("Actions", GetType(System.String))
            .Columns.Add("Exceptions", GetType(System.String))
            .Columns.Add("Short Folder Names", GetType(System.String))
            .Columns.Add("Long Folder Names", GetType(System.String))
            .Columns.Add("Contact", GetType(System.String))
        End With

        iError = 4

        myOutlookStoreName = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "StoreName", "No Mailbox")
        ' For the local "Personal Folders" store, the combo shows the saved user address and not
        ' the store name. The comparison ignores case under Option Compare Text.
        If myOutlookStoreName = "Personal Folders" Then
            myUserName = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "CurrentUserAddress", "Personal Folders")
            RibbonCBOMailbox.Text = myUserName
        Else
            RibbonCBOMailbox.Text = myOutlookStoreName
        End If
        Me.lblStatus.Text = "Status: Loading"

        myFrmLoadingRules = New frmLoadingRules
        myFrmLoadingRules.ProgressBar1.Minimum = 1
        myFrmLoadingRules.ProgressBar1.Maximum = m_olRules.Count
        myFrmLoadingRules.Show()

        iError = 6

        ' Rules are read by their 1-based position in the Outlook collection. When the collection
        ' is empty the loop does not run and the grid binds an empty table.
        For myRuleCt = 1 To m_olRules.Count
            Me.lblRuleCount.Text = "Rule Count: " & CStr(myRuleCt)

            myFrmLoadingRules.lblLoadingRules.Text = "Rule " & myRuleCt & " of " & m_olRules.Count
            myFrmLoadingRules.ProgressBar1.Value = myRuleCt
            myFrmLoadingRules.Refresh()

            ' An error from fetching a rule is ignored here, so myRule stays Nothing. The loop
            ' then sends that rule to the problem branch and does not jump to ErrorHandler.
            On Error Resume Next
            iError = 8
            myRule = m_olRules.Item(myRuleCt)
            Err.Clear()
            On Error GoTo ErrorHandler
            If Not myRule Is Nothing Then
                myRow = m_RulesTable.NewRow
                iError = m_colLongFolderNames
                ' CPowerRule wraps the Outlook rule and supplies the text versions of its
                ' conditions, actions, exceptions, folders and contacts that fill the row.
                myPowerRule = New PowerRulesManagerShared.CPowerRule(myRule)
                With myPowerRule
                    iError = 12
                    myRow("Order") = .ExecutionOrder

                    iError = 14
                    myRow("Enabled") = .Enabled
                    iError = 16
                    myRow("Name") = .Name
                    iError = 18
                    PowerRulesManagerShared.GlobalShared.WriteToLog("LoadRules", "Rule " & myRuleCt & ": " & myRule.Name & ":: IsLocal:" & myRule.IsLocalRule & " IsEnabled:" & myRule.Enabled)

                    iError = 20
                    ' Local rules are shown as running on the client and all others as running on
                    ' the server.
                    If .IsLocalRule = True Then
                        myRow("Runs On") = "Client"
                    Else
                        myRow("Runs On") = "Server"
                    End If

                    iError = 22
                    ' Only receive rules get "Message is received". Every other rule type is shown
                    ' as sent.
                    If .RuleType = Outlook.OlRuleType.olRuleReceive Then
                        myRow("Rule Applies When") = "Message is received"
                    Else
                        myRow("Rule Applies When") = "Message is sent"
                    End If
                    iError = 24
                    myRow("Conditions") = .ConditionsAsText
                    iError = 26
                    myRow("Actions") = .ActionsAsText
                    iError = 28
                    myRow("Short Folder Names") = .FolderShortName
                    iError = 30
                    myRow("Long Folder Names") = .FolderLongName
                    iError = 32
                    myRow("Exceptions") = .ExceptionsAsText
                    iError = 34
                    myRow("Contact") = .ContactNames
                    PowerRulesManagerShared.GlobalShared.WriteToLog("LoadRules", "Rule " & myRuleCt & ": " & .Name & ":: " & .ConditionsAsText & " :: " & .ActionsAsText)
                    iError = 36
                    Dim mystring As System.Text.StringBuilder = Nothing
                    myPowerRule = Nothing
                End With
                iError = 38
                m_RulesTable.Rows.Add(myRow)
                ' Pumping messages keeps the form and the progress window responsive during a long
                ' load.
                Application.DoEvents()
            Else
                rulesHaveProblem = True
                PowerRulesManagerShared.GlobalShared.WriteToLog("LoadRules", "Rule Load Error on " & myRuleCt)
            End If
            ' Clearing the reference here means a failed fetch on the next pass leaves Nothing and
            ' not the previous rule. Without it a broken rule would be taken as a copy of the one
            ' before it.
            myRule = Nothing
        Next
        ' Each position that still gives no rule is removed from the collection, and the rules are
        ' saved after each removal. The loop runs from the last position to the first, so a
        ' removal shifts only positions already checked. For example, with 5 rules and position 2
        ' broken, positions 5, 4 and 3 are checked first, then 2 is removed and 1 is checked.
        If rulesHaveProblem Then
            'try to see if this fixes the rule
            On Error Resume Next
            For myRuleCt = m_olRules.Count To 1 Step -1
                iError = 40
                myRule = Nothing
                myRule = m_olRules.Item(myRuleCt)
                Err.Clear()
                If myRule Is Nothing Then
                    iError = 42
                    m_olRules.Remove(myRuleCt)
                    SaveRules(False)
                End If
                Err.Clear()
            Next
            On Error GoTo ErrorHandler
        End If

        iError = 44
        With Me.grdRules
            ' Clearing the sort definition before binding drops any sort left from the previous
            ' table. The saved sort is applied again below through ApplyGridSort.
            .SortDefinition = String.Empty
            .DataSource = m_RulesTable
            .AutoSizeRows()
            .Refresh()
        End With

        iError = 46
        ' Enabled is the only column left editable. Every other column shows derived text.
        Me.grdRules.Cols(m_colOrder).AllowEditing = False
        Me.grdRules.Cols(m_colEnabled).AllowEditing = True
        Me.grdRules.Cols(m_colName).AllowEditing = False
        Me.grdRules.Cols(m_colRunsLocally).AllowEditing = False
        Me.grdRules.Cols(m_colRuleType).AllowEditing = False
        Me.grdRules.Cols(m_colConditions).AllowEditing = False
        Me.grdRules.Cols(m_colActions).AllowEditing = False
        Me.grdRules.Cols(m_colExceptions).AllowEditing = False
        Me.grdRules.Cols(m_colShortFolderNames).AllowEditing = False
        Me.grdRules.Cols(m_colLongFolderNames).AllowEditing = False
        Me.grdRules.Cols(m_colShortFolderNames).AllowEditing = False
        Me.grdRules.Cols(m_colLongFolderNames).AllowEditing = False
        Me.grdRules.Cols(m_colContactNames).AllowEditing = False
        iError = 48
        If m_ContactNamesVisible = True Then
            Me.grdRules.Cols(m_colContactNames).Visible = True
        Else
            Me.grdRules.Cols(m_colContactNames).Visible = False
        End If
        iError = 50
        If m_FolderNamesVisible = True Then
            Me.grdRules.Cols(m_colShortFolderNames).Visible = True
            Me.grdRules.Cols(m_colLongFolderNames).Visible = True
        Else
            Me.grdRules.Cols(m_colShortFolderNames).Visible = False
            Me.grdRules.Cols(m_colLongFolderNames).Visible = False
        End If
        iError = 52
        ' Each width is read from a setting named "ColumnWidth" followed by the column index, with
        ' the number shown as the default when no value is saved. The text that GetSetting returns
        ' is converted to an integer implicitly because Option Strict is Off.
        Me.grdRules.Cols(m_colOrder).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colOrder, 40)
        Me.grdRules.Cols(m_colEnabled).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colEnabled, 50)
        Me.grdRules.Cols(m_colName).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colName, 200)
        Me.grdRules.Cols(m_colRunsLocally).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colRunsLocally, 50)
        Me.grdRules.Cols(m_colRuleType).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colRuleType, 110)
        Me.grdRules.Cols(m_colConditions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colConditions, 250)
        Me.grdRules.Cols(m_colActions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colActions, 250)
        Me.grdRules.Cols(m_colExceptions).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colExceptions, 100)
        Me.grdRules.Cols(m_colShortFolderNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colShortFolderNames, 100)
        Me.grdRules.Cols(m_colLongFolderNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colLongFolderNames, 100)
        Me.grdRules.Cols(m_colContactNames).Width = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "ColumnWidth" & m_colContactNames, 100)

        iError = 54

        iError = 56
        myFrmLoadingRules.Close()
        myFrmLoadingRules = Nothing

        iError = 58
        ' The saved sort is skipped after a partial load, because LoadRulesForStore will call
        ' SetExecutionOrder on a True result.
        If Not rulesHaveProblem Then ApplyGridSort()

        iError = 60
        ' The searchable text array has positions 0 through 11. This matches the column range 0 to
        ' 11 that ApplyGridSort accepts.
        ReDim Preserve m_searchableText(11)
        SetEntireColumnText()

        iError = 62

        ' The count is read again here because the repair pass above may have removed rules.
        Me.lblRuleCount.Text = "Rule Count: " & m_olRules.Count
        Me.lblStatus.Text = "Status: Ready"

        m_fillingGrid = False
        Me.grdRules.Redraw = True

        UpdateSingleRowCommandButtons()

        Return rulesHaveProblem

ErrorHandler:
        ' The handler restores Redraw and returns True, the same result as a partial load.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & iError & ".  Reason: " & Err.Description, vbOKOnly, "PowerRulesManager.FillGrid")
        Me.grdRules.Redraw = True
        If Not myFrmLoadingRules Is Nothing Then myFrmLoadingRules.Close()
        myFrmLoadingRules = Nothing
        m_fillingGrid = False
        Return True
    End Function

    ''' <summary>
    ''' Changing the mailbox text reloads the rules and redraws the grid for that store. FillGrid
    ''' also sets this text, and m_fillingGrid keeps that change from starting a reload.
    ''' </summary>
    Private Sub RibbonCBOMailbox_TextChanged(sender As Object, e As EventArgs) Handles RibbonCBOMailbox.TextChanged

        Dim myStoreName As String

        On Error GoTo ErrorHandler

        If Not m_fillingGrid Then
            myStoreName = Me.RibbonCBOMailbox.Text
            LoadRulesForStore(myStoreName, True)
            Exit Sub
        End If

        Exit Sub

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CBOMailbox")
    End Sub

    ''' <summary>
    ''' Returns FillGrid's result, so True means the grid was filled but some rules had problems. It
    ''' returns False when no store has the wanted display name, when no grid refresh was asked for,
    ''' or when an error occurred. When no store matches, m_olRules keeps its previous rules.
    ''' </summary>
    Private Function LoadRulesForStore(ByVal myWantedStoreName As String, Optional ByVal refreshGridWanted As Boolean = False) As Boolean
        'Loads m_olrules with the rules of a store
        Dim myOLStores As Outlook.Stores
        Dim myStore As Outlook.Store
        Dim myRules As Outlook.Rules
        Dim myStoreIndex As Integer
        Dim myOutlookNameSpace As Outlook.NameSpace
        Dim alreadyLoadedRules As Boolean = False
        Dim allOK As Boolean

        On Error GoTo ErrorHandler

        myOutlookNameSpace = m_olApp.GetNamespace("MAPI")
        myOLStores = myOutlookNameSpace.Stores
        For myStoreIndex = 1 To myOLStores.Count
            myStore = myOLStores.Item(myStoreIndex)
            ' The match ignores case under Option Compare Text. When several stores share a
            ' display name, the first one whose rules can be read is used.
            If myStore.DisplayName = myWantedStoreName Then
                On Error Resume Next
                Err.Clear()
                ' If GetRules fails on this store, the code falls back to the store chosen by
                ' CRulesCleaner.GetStore. It saves that store's name and the current user's
                ' address, then reads its rules. Errors stay suppressed through this fallback, so
                ' myRules can still be Nothing afterwards.
                myRules = myStore.GetRules
                If Err.Number <> 0 Then
                    Err.Clear()
                    Dim myRuleCleaner As PowerRulesManagerShared.CRulesCleaner
                    myRuleCleaner = New PowerRulesManagerShared.CRulesCleaner
                    allOK = myRuleCleaner.GetStore(myOutlookNameSpace)
                    myStore = myRuleCleaner.olStore
                    Dim myStoreName As String = myStore.DisplayName
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "StoreName", myStoreName)
                    Dim myUserName As String
                    myUserName = myOutlookNameSpace.CurrentUser.Address
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "CurrentUserAddress", myUserName)
                    myRules = myStore.GetRules
                    myRuleCleaner = Nothing
                End If
                On Error GoTo ErrorHandler
                ' When no rules could be read, the loop moves on to the next store and leaves
                ' m_olRules unchanged.
                If Not myRules Is Nothing Then
                    m_olRules = Nothing
                    m_olRules = myRules
                    ' The name of the store the rules came from is saved, so it is restored at the next start.
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "StoreName", myStore.DisplayName)
                    If refreshGridWanted = True Then
                        InitializeGrid()
                        alreadyLoadedRules = FillGrid()
                        If alreadyLoadedRules Then
                            SetExecutionOrder()
                        End If
                    End If
                    Exit For
                End If
            End If

            myStore = Nothing
        Next
        myOLStores = Nothing
        myOutlookNameSpace = Nothing
        Return alreadyLoadedRules

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.LoadRulesForStore")
        CYSUtil.YSUtil_MsgBox("More Information: WantedStoreName=>" & myWantedStoreName, MsgBoxResult.Ok, "PowerRulesManager.LoadRulesForStore")
        MsgBox("Could not load the rules for " & myWantedStoreName & ".  Try selecting another mailbox from the dropdown below.", , "Power Rules Manager")
        Return False
    End Function


    ''' <summary>
    ''' Fills the mailbox combo with the store names that CRulesCleaner.GetStores returns. When no
    ''' store name has been saved yet, it first saves the name of the store picked by
    ''' CRulesCleaner.GetStore, along with the current user's address.
    ''' </summary>
    Private Sub PrepareStores()
        Dim myOutlookNameSpace As Outlook.NameSpace
        Dim myOutlookStore As Outlook.Store
        Dim myOutlookStoreName As String
        Dim myRuleCleaner As PowerRulesManagerShared.CRulesCleaner
        Dim allOK As Boolean
        Dim colMailboxes As Collection(Of String)
        Dim myWantedMailbox As String
        Dim iError As Integer = 2

        On Error GoTo ErrorHandler

        myOutlookNameSpace = m_olApp.GetNamespace("MAPI")
        myRuleCleaner = New PowerRulesManagerShared.CRulesCleaner

        myOutlookStoreName = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "StoreName", "No Mailbox")
        ' "No Mailbox" is the default GetSetting returns when the StoreName setting is missing, so
        ' it marks a first run.
        If myOutlookStoreName = "No Mailbox" Then
            'load the text box with the first store found
            iError = 3
            allOK = myRuleCleaner.GetStore(myOutlookNameSpace)
            myOutlookStore = myRuleCleaner.olStore
            myOutlookStoreName = myOutlookStore.DisplayName
            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "StoreName", myOutlookStoreName)
            Dim myUserName As String
            myUserName = myOutlookNameSpace.CurrentUser.Address
            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "CurrentUserAddress", myUserName)
        End If
        iError = 4
        RibbonCBOMailbox.Items.Clear()
        colMailboxes = myRuleCleaner.GetStores(myOutlookNameSpace)
        PowerRulesManagerShared.GlobalShared.WriteToLog("frmGridRules.PrepareStores", "Loading " & colMailboxes.Count & " stores that support rules")

        Dim myIndex As Integer
        ' The returned collection is indexed from 0, unlike the Outlook collections above, which
        ' start at 1.
        For myIndex = 0 To colMailboxes.Count - 1
            myWantedMailbox = colMailboxes.Item(myIndex)
            RibbonCBOMailbox.Items.Add(myWantedMailbox)
        Next

        myOutlookStore = Nothing
        myRuleCleaner = Nothing
        myOutlookNameSpace = Nothing

        Exit Sub

ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & iError & ". Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.PrepareStores")
    End Sub


    Private Sub grdRules_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles grdRules.DoubleClick
        RibbonButtonEdit_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Error display in the grid is turned off before each sort.
    ''' </summary>
    Private Sub grdRules_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles grdRules.BeforeSort
        Me.grdRules.ShowErrors = False
    End Sub

    ''' <summary>
    ''' After a sort, the searchable column text is rebuilt from the new row order. The column and
    ''' direction are kept in settings only for sorts done outside a fill, so the sort that
    ''' ApplyGridSort applies during FillGrid is not saved again. When no sort column is set,
    ''' m_currentSortColumn becomes -1, which means no sort.
    ''' </summary>
    Private Sub grdRules_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles grdRules.AfterSort
        SetEntireColumnText()
        If Not m_fillingGrid Then
            If Not Me.grdRules.SortColumn Is Nothing Then
                m_currentSortColumn = Me.grdRules.SortColumn.Index
                m_currentSortFlags = Me.grdRules.SortColumn.Sort
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "SortColumn", m_currentSortColumn)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "SortFlags", m_currentSortFlags)
            Else
                m_currentSortColumn = -1
            End If
        End If
    End Sub


    ''' <summary>
    ''' When the grid has data rows beyond its fixed header rows, this records the current sort
    ''' column and direction. A missing sort or a SortFlags.None sort is recorded as -1.
    ''' </summary>
    Private Sub CaptureGridSort()

        'this is depreciated.  Keep it for spotty records
        If Me.grdRules.Rows.Count > Me.grdRules.Rows.Fixed Then
            If Not Me.grdRules.SortColumn Is Nothing Then
                If Me.grdRules.SortColumn.Sort <> SortFlags.None Then
                    m_currentSortColumn = Me.grdRules.SortColumn.Index
                    m_currentSortFlags = Me.grdRules.SortColumn.Sort
                Else
                    m_currentSortColumn = -1
                End If
            Else
                m_currentSortColumn = -1
            End If
        End If
    End Sub

    ''' <summary>
    ''' m_currentSortColumn holds -2 to mean "use the saved setting", -1 to mean no sort, and
    ''' otherwise a column index. When no SortColumn setting exists, the default of 12 falls outside
    ''' the range 0 to 11, so no sort is applied.
    ''' </summary>
    Private Sub ApplyGridSort()
        Dim sortcol As Integer
        Dim sortflag As C1.Win.C1FlexGrid.SortFlags
        If m_currentSortColumn = -2 Then
            sortcol = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "SortColumn", 12)
            ' The saved sort flags come back as setting text and are converted to SortFlags
            ' implicitly because Option Strict is Off.
            sortflag = GetSetting(CYSUtil.YSUtil_GetAppTitle, "PowerRulesManager", "SortFlags", SortFlags.Ascending)
        ElseIf m_currentSortColumn = -1 Then
            Exit Sub
        Else
            sortcol = m_currentSortColumn
            sortflag = m_currentSortFlags
        End If
        If sortcol >= 0 AndAlso sortcol <= 11 Then
            ' A column that does not allow sorting is left unsorted even when it was saved as the
            ' sort column.
            If Me.grdRules.Cols(sortcol).AllowSorting Then
                PowerRulesManagerShared.GlobalShared.WriteToLog("FillGrid", "Setting " & sortflag.ToString & " sort on column " & sortcol)
                Me.grdRules.Sort(sortflag, sortcol)
            End If
        End If
    End Sub

#Region " Windows Form Designer generated code "


#End Region
End Class
