Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>Picks one account from Accounts. OK gives the choice in CurrentAccount.</summary>
Public Class frmInputAccount
    Inherits frmInputOne

    ''' <summary>
    ''' Source collection for the list, Nothing until Accounts is set; Items() reads its Count, so
    ''' it must be assigned before Items() is called.
    ''' </summary>
    Private m_list As Outlook.Accounts

    Public Sub New()
        Me.Name = "frmInputAccount"
        Me.Text = "Account"
        lblPrompt.Text = "Choose an account:"
    End Sub

    Public WriteOnly Property Accounts() As Outlook.Accounts
        Set(ByVal value As Outlook.Accounts)
            m_list = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the inherited m_chosen field directly, so the value here is the one the
    ''' base form holds.
    ''' </summary>
    Public Property CurrentAccount() As Outlook.Account
        Get
            Return m_chosen
        End Get
        Set(ByVal value As Outlook.Account)
            m_chosen = value
        End Set
    End Property

    ''' <summary>
    ''' m_list.Count is read at once, but each Item(i) is fetched only as the sequence is
    ''' enumerated; Count 3 yields Item(1), Item(2), Item(3), and Count 0 yields an empty sequence.
    ''' </summary>
    Protected Overrides Function Items() As IEnumerable(Of Object)
        ' Outlook collections are 1-based.
        Return Enumerable.Range(1, m_list.Count).Select(Function(i) CObj(m_list.Item(i)))
    End Function

    ''' <summary>
    ''' The cast throws for any object that is not an Account, so only items from Items() belong
    ''' here.
    ''' </summary>
    Protected Overrides Function ItemName(ByVal item As Object) As String
        Return CType(item, Outlook.Account).DisplayName
    End Function

    Protected Overrides ReadOnly Property ItemKind() As String
        Get
            Return "frmInputAccount0"
        End Get
    End Property

End Class
