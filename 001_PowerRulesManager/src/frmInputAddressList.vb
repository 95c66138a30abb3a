Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>Picks one address list from AddressLists. OK gives the choice in RuleAddressList.</summary>
Public Class frmInputAddressList
    Inherits frmInputOne

    ''' <summary>
    ''' Set through AddressLists and read only by Items(), which needs it assigned before it runs,
    ''' or m_list.Count fails on Nothing.
    ''' </summary>
    Private m_list As Outlook.AddressLists

    Public Sub New()
        Me.Name = "frmInputAddressList"
        Me.Text = "Address List"
        lblPrompt.Text = "Choose an address list:"
    End Sub

    Public WriteOnly Property AddressLists() As Outlook.AddressLists
        Set(ByVal value As Outlook.AddressLists)
            m_list = value
        End Set
    End Property

    ''' <summary>
    ''' Get and set go straight to the inherited m_chosen field, so no separate copy of the choice
    ''' is kept in this class.
    ''' </summary>
    Public Property RuleAddressList() As Outlook.AddressList
        Get
            Return m_chosen
        End Get
        Set(ByVal value As Outlook.AddressList)
            m_chosen = value
        End Set
    End Property

    ''' <summary>
    ''' Range takes m_list.Count immediately while Item(i) runs lazily per element; with Count 2 the
    ''' indices are 1 and 2, matching Outlook's 1-based Item.
    ''' </summary>
    Protected Overrides Function Items() As IEnumerable(Of Object)
        ' Outlook collections are 1-based.
        Return Enumerable.Range(1, m_list.Count).Select(Function(i) CObj(m_list.Item(i)))
    End Function

    ''' <summary>
    ''' Returns the AddressList's Name; an object of any other type makes the cast throw.
    ''' </summary>
    Protected Overrides Function ItemName(ByVal item As Object) As String
        Return CType(item, Outlook.AddressList).Name
    End Function

    Protected Overrides ReadOnly Property ItemKind() As String
        Get
            Return "frmInputAddressList0"
        End Get
    End Property

End Class
