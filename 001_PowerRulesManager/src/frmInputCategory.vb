Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil

''' <summary>
''' Ticks one or more of the mailbox's Categories, starting from RuleCategories. OK gives the
''' ticked names in RuleCategories; OK with none ticked is refused.
''' </summary>
Public Class frmInputCategory

    Private m_categories As Outlook.Categories
    ''' <summary>
    ''' Names to tick on load and, after OK, the ticked names; Nothing means none start ticked.
    ''' </summary>
    Private m_ruleCategories() As String

    Public WriteOnly Property Categories() As Outlook.Categories
        Set(ByVal value As Outlook.Categories)
            m_categories = value
        End Set
    End Property

    Public Property RuleCategories() As String()
        Get
            Return m_ruleCategories
        End Get
        Set(ByVal value As String())
            m_ruleCategories = value
        End Set
    End Property

    Private Sub frmInputCategory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        Dim name As String
        ' Outlook collections are 1-based.
        For i As Integer = 1 To m_categories.Count
            name = m_categories.Item(i).Name
            ' Array.IndexOf uses default string equality, which is case-sensitive, so with {"Red"}
            ' only a category named exactly "Red" starts ticked.
            lstItems.Items.Add(name, m_ruleCategories IsNot Nothing AndAlso Array.IndexOf(m_ruleCategories, name) >= 0)
        Next i

        Exit Sub

ErrHandler:
        ' Any Load failure lands here, such as m_categories still being Nothing; after the message
        ' the form opens with whatever items were already added.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmInputCategory.Load")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Returning without setting DialogResult keeps the dialog open and leaves m_ruleCategories
        ' unchanged.
        If lstItems.CheckedItems.Count = 0 Then
            MsgBox("Choose at least one category.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        ' Sized to the ticked count, so 2 ticked gives names(0 To 1), filled in list order.
        Dim names(lstItems.CheckedItems.Count - 1) As String
        For i As Integer = 0 To lstItems.CheckedItems.Count - 1
            names(i) = CStr(lstItems.CheckedItems(i))
        Next i
        ' Only this handler and the setter assign the field, so the caller's array changes only on
        ' a successful OK.
        m_ruleCategories = names
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
