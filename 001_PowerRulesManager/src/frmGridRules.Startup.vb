Option Explicit On

Imports System.Collections.ObjectModel
Imports C1.Win.C1FlexGrid
Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#Region "Member Vars"

    'array of outlook properties whose values need to be searched when searches being run by user; let's have 12 elements just in case there's an I/O addition
    Private m_searchableText(11) As String


    'v8.2
    'change to a collection of multiple violators


    '0 based subscript into the array that holds the current recordset's display field names paired with respective
    'index to the array holding an entire record's values
    Private m_currentSortColumn As Integer = -2
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Public Properties"
    'v8.2
    'this form will be handling more than one active mailbox, but not loading all that are available, only just one or 2...
    Public Property olApp() As Outlook.Application
        Get
            Return m_olApp
        End Get
        Set(ByVal value As Outlook.Application)
            m_olApp = value
        End Set
    End Property

#End Region

#Region "Event Raisers"


#End Region

#Region "ToolBars and Menu Items"
    Private Sub RibbonButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonButtonClose.Click
        'going to let a FormClosing Event handle all occurrences of a close action

        Me.Close()


    End Sub

#End Region

#End Region

#Region "Terminating"

    Private Sub frmMainWindow_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Because of Resume Next, a step that fails here is skipped and the next one still runs,
        ' so the window size is still saved and the tips form still closed.
        On Error Resume Next 'in case user stupidly shuts down by closing Outlook while this form is still open!!!

        'v7.14, the close action has global handling here so a close action will call this code as well
        If RibbonButtonSaveAll.Enabled = True Then
            ' The Save All button's enabled state is the only unsaved-changes signal, so the
            ' prompt appears only while that button is enabled.
            Select Case MsgBox("There are unsaved rules. Do you want to save them before exiting?", _
                    MsgBoxStyle.YesNoCancel, "Power Rules Manager")
                Case MsgBoxResult.Cancel
                    ' Cancelling keeps the window open, so the steps below, which let go of the
                    ' rules and the tips window, must not run.
                    eventArgs.Cancel = True
                    Exit Sub
                Case MsgBoxResult.Yes
                    ' The flag is raised only around the save call. Under Resume Next it is
                    ' cleared even if the save fails.
                    m_closingForm = True
                    RibbonButtonSaveAll_Click(Me, New System.EventArgs)
                    m_closingForm = False
                Case MsgBoxResult.No
            End Select
        End If
        ' These settings are written on every close, whichever button was chosen.
        SaveGridColumnWidthsAndSort()

        'v7.21
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "frmGridRules.Height", CStr(Me.Height))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "frmGridRules.Width", CStr(Me.Width))

        If Not m_myFrmTips Is Nothing Then
            If m_myFrmTips.Visible Then
                m_myFrmTips.Close()
            End If
            m_myFrmTips.Dispose()
            m_myFrmTips = Nothing
        End If

        m_olApp = Nothing
        m_olRules = Nothing
        m_frmDisplayStores = Nothing
        m_myFrmFixWanted = Nothing
        m_myFrmTips = Nothing  'v7.16, forgot to unload this form, the only loaded one not unloaded!

    End Sub
#End Region

#Region "Startup"
    Private Sub frmGridRules_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo procError

        'v7.3, load the tooltips
        CYSUtil.YSUtil_SetTheme(Me)


        m_selectInvalidRules = False

        m_inSelChange = False

        m_closingForm = False


        m_ruleViolators = New Collection(Of CRuleViolator)
        ' The stored text is converted to Boolean. The default of True shows tips when nothing has
        ' been stored yet.
        If GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "ShowTipsWanted", CStr(True)) Then
            m_myFrmTips = New frmTips
            m_myFrmTips.TopMost = True
            m_myFrmTips.Show()
            ' Lets the tips window paint before the store and rule loading below.
            Application.DoEvents()
        End If

        PrepareStores()

        'now load the rules from the 1st store
        Dim myStore As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "StoreName", "No Mailbox")
        ' True means the load left changes that must be saved. Enabling Save All makes closing
        ' prompt for them.
        If LoadRulesForStore(myStore, True) Then
            'v7.7, hide the file load message
            'mayserronload is True a wanted was in MOVEPATH or setting the needrunrules property failed
            RibbonButtonSaveAll.Enabled = True
            SetStatusText("Status: Error save needed")
        Else
            RibbonButtonSaveAll.Enabled = False
        End If


        ' Fills the space between the ribbon and the status bar before the sizer is enabled and
        ' the saved size is applied.
        grdRules.Top = C1Ribbon1.Bottom
        grdRules.Height = statusBar1.Top - grdRules.Top
        grdRules.Left = C1Ribbon1.Left
        grdRules.Width = C1Ribbon1.Width

        C1SizerLight1.Enabled = True

        Dim height As Integer = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "frmGridRules.Height", "0"))
        Dim width As Integer = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "frmGridRules.Width", "0"))
        ' A stored value of 0 means no size is saved, so the size is restored only when both
        ' values are present.
        If height <> 0 And width <> 0 Then
            Me.Height = height
            Me.Width = width
        End If

        'v8.2, at initial load if a rules backup for this date is not present, create 1 silently (no msg)
        'create a backup file for all rules if not passed this day
        Dim backupFileName As String = CYSUtil.YSUtil_GetAppDataFolder(False) & "Rules Backup - " & Today.ToString("yyyy-MM-dd") & ".xml"
        Dim includeVST As Boolean = True
        Dim backups As String
        If Not My.Computer.FileSystem.FileExists(backupFileName) Then
            'Create backup files if not passed today
            ' The backup sorts the grid by Order; the sort the user chose is put back after it.
            CaptureGridSort()
            backups = BackupRulesToXML(includeVST)
            If backups IsNot Nothing Then WriteToXMLFile(backupFileName, backups, False)
            ApplyGridSort()
        End If

        Exit Sub


' Any failure above ends the load here, so the later steps, such as the daily backup, are skipped.
procError:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmGridRules.Load")

    End Sub

    ''' <summary>
    ''' Lays grdRules out between the ribbon and the status bar, as Load does. Nothing is done
    ''' while minimized, where the height would go negative.
    ''' </summary>
    Private Sub frmGridRules_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        grdRules.Top = C1Ribbon1.Bottom
        grdRules.Height = statusBar1.Top - grdRules.Top
        grdRules.Left = C1Ribbon1.Left
        grdRules.Width = C1Ribbon1.Width
    End Sub

    ''' <summary>
    ''' The registry setting is read once per form and cached. A missing value counts as "True".
    ''' When it is false, every resize request is cancelled.
    ''' </summary>
    Private Sub C1SizerLight1_ResizingControl(ByVal sender As Object, ByVal e As C1.Win.C1Sizer.C1SizerLightEventArgs) Handles C1SizerLight1.ResizingControl
        If m_resizingControlEnabledInitialized = False Then
            m_resizingControlEnabled = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", PowerRulesManagerShared.GlobalShared.m_prefResizingControlEnabled, "True"))
            m_resizingControlEnabledInitialized = True
        End If
        e.Cancel = Not m_resizingControlEnabled
    End Sub

#End Region

End Class
