' Declares the designer-side half of a Windows Forms window that shows Outlook rules in a
' C1FlexGrid. The grid's column layout is fixed by integer index constants from 0 to 11, and the
' kind of rule check being reported is chosen by one of five type codes held in
' m_ruleViolatorsType. The class also holds the Outlook Application and Rules objects, the Boolean
' flags and saved row and scroll values that the form's event handlers share, and a Reload event
' for listeners outside the form.
#Region "Imports"

Imports System.Data
Imports System.IO
Imports ElnetoShared
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid.Util
Imports PowerRulesManager.frmDisplayStores
Imports C1.Win.C1Input
Imports System.Windows.Forms.ComboBox
Imports System.IO.Path
Imports Microsoft.Office.Interop.Outlook
Imports System.Collections.ObjectModel
Imports SpellChecker.SpellingDictionary
Imports System.ComponentModel
Imports PowerRulesManager.frmDisplayStores.CachedStoreInfo
Imports System.Runtime.InteropServices
Imports C1.Util.Win

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

#Region "Controls"

    ''' <summary>
    ''' Container for designer-created components; it is released in Dispose only when disposing is
    ''' True and the container was actually created.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RibbonTab3 As C1.Win.Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RibbonCBOMailbox As C1.Win.Ribbon.RibbonComboBox
    Friend WithEvents RibbonButtonRefresh As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonBottomToolBar1 As C1.Win.Ribbon.RibbonBottomToolBar
    Friend WithEvents RibbonTopToolBar1 As C1.Win.Ribbon.RibbonTopToolBar
    Friend WithEvents grdRules As C1.Win.C1FlexGrid.C1FlexGrid

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Form is always disposed, even if disposing the
        ' components container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region "ShellExecute"

    '''The ShellExecute function performs an operation on a specified file.

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
                                            (ByVal hwnd As Integer,
                                             ByVal lpOperation As String,
                                             ByVal lpFile As String,
                                             ByVal lpParameters As String,
                                             ByVal lpDirectory As String,
                                             ByVal nShowCmd As Integer) _
                                            As Integer

#End Region

#Region "Public const values"


#End Region

#Region "Public interface engine properties"

#End Region


#Region "Constants"

    ''' <summary>
    ''' Grid column indexes, which must match the order in which the grid's columns are laid out.
    ''' Index 0 has no named column here, but it still falls inside the range m_colFirst to
    ''' m_colLast.
    ''' </summary>
    Private Const m_colOrder As Integer = 1
    Private Const m_colEnabled As Integer = 2
    Private Const m_colName As Integer = 3
    Private Const m_colRunsLocally As Integer = 4
    Private Const m_colRuleType As Integer = 5
    Private Const m_colConditions As Integer = 6
    Private Const m_colActions As Integer = 7
    Private Const m_colExceptions As Integer = 8
    Private Const m_colShortFolderNames As Integer = 9
    Private Const m_colLongFolderNames As Integer = 10
    Private Const m_colContactNames As Integer = 11

    Private Const m_colFirst As Integer = 0
    ''' <summary>
    ''' Together with m_colFirst this gives 12 columns (0 through 11), so the last column is the
    ''' contact-names column.
    ''' </summary>
    Private Const m_colLast As Integer = 11

    ''' <summary>
    ''' Codes for the kind of rule check whose violators are listed; the values 0 through 4 are
    ''' stored in m_ruleViolatorsType.
    ''' </summary>
    Private Const m_ruleViolatorsTypeDuplicateRuleNames As Integer = 0
    Private Const m_ruleViolatorsTypeDuplicateRules As Integer = 1
    Private Const m_ruleViolatorsTypeStopProcessingMoreRules As Integer = 2
    Private Const m_ruleViolatorsTypeValidateFoldersAndContactsRules As Integer = 3
    Private Const m_ruleViolatorsTypeConsolidateRules As Integer = 4

#End Region

#Region "Structures"


#End Region

#Region "Member Vars"

    Private m_ruleViolatorsType As Integer
    Private m_selectInvalidRules As Boolean
    Private Const m_rowDelimiter As String = "::"
    ''' <summary>
    ''' Outlook COM interop objects: the application instance and its rules collection.
    ''' </summary>
    Private m_olApp As Microsoft.Office.Interop.Outlook.Application
    Private m_olRules As Microsoft.Office.Interop.Outlook.Rules
    Private m_oldEnabledState As Boolean
    Private m_oldExecutionOrder As Integer
    Private m_oldName As String
    Private m_inAfterEditingEvent As Boolean
    Private m_scrollToRow As Integer
    ''' <summary>
    ''' Typed collection of CRuleViolator entries, shared by the form's members.
    ''' </summary>
    Private m_ruleViolators As Collection(Of CRuleViolator)
    Private m_fillingGrid As Boolean
    Private m_closingForm As Boolean
    Private WithEvents m_frmDisplayStores As frmDisplayStores
    Private m_inSelChange As Boolean
    Private m_allowDoubleClickEdit As Boolean
    Private WithEvents m_myFrmFixWanted As frmFixWanted
    Private m_myFrmTips As frmTips
    Dim m_lastRow As Integer
    Dim m_scrollDirection As Windows.Forms.ScrollEventType
    Private m_resizingControlEnabledInitialized As Boolean
    Private m_resizingControlEnabled As Boolean
    Private m_ContactNamesVisible As Boolean
    Private m_FolderNamesVisible As Boolean

    ' Used to change the grid data
    Private m_RulesTable As DataTable

    ''' <summary>
    ''' Sort-column sentinels are negative so they can never equal a real column index, which runs
    ''' from 0 to 11.
    ''' </summary>
    Private Const m_sortColumnUnknown As Integer = -2
    Private Const m_sortColumnNone As Integer = -1
    Private m_currentSortFlags As SortFlags

#End Region

#Region "Public events"

    ''' <summary>
    ''' The delegate has the same shape as the standard EventHandler (sender plus EventArgs), so
    ''' handlers written for that signature fit the Reload event.
    ''' </summary>
    Public Delegate Sub ReloadEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Reload As ReloadEventHandler

#End Region

End Class
