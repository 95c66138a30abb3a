Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil

''' <summary>
''' Picks one account from Accounts. OK gives the choice in CurrentAccount; OK with nothing
''' chosen is refused.
''' </summary>
Public Class frmInputAccount

    Private m_accounts As Outlook.Accounts
    Private m_currentAccount As Outlook.Account
    ''' <summary>The account shown on each line of lstItems.</summary>
    Private m_listed As New List(Of Outlook.Account)

    Public WriteOnly Property Accounts() As Outlook.Accounts
        Set(ByVal value As Outlook.Accounts)
            m_accounts = value
        End Set
    End Property

    Public Property CurrentAccount() As Outlook.Account
        Get
            Return m_currentAccount
        End Get
        Set(ByVal value As Outlook.Account)
            m_currentAccount = value
        End Set
    End Property

    Private Sub frmInputAccount_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        Dim acct As Outlook.Account
        ' Outlook collections are 1-based.
        For i As Integer = 1 To m_accounts.Count
            acct = m_accounts.Item(i)
            m_listed.Add(acct)
            lstItems.Items.Add(acct.DisplayName)
            If m_currentAccount IsNot Nothing AndAlso acct.DisplayName = m_currentAccount.DisplayName Then
                lstItems.SelectedIndex = lstItems.Items.Count - 1
            End If
        Next i

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmInputAccount.Load")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If lstItems.SelectedIndex < 0 Then
            MsgBox("Choose an account first.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        m_currentAccount = m_listed(lstItems.SelectedIndex)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedIndex >= 0 Then cmdOK.PerformClick()
    End Sub

End Class
