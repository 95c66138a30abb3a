Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil

''' <summary>
''' Picks one address list from AddressLists. OK gives the choice in RuleAddressList; OK with
''' nothing chosen is refused.
''' </summary>
Public Class frmInputAddressList

    Private m_addressLists As Outlook.AddressLists
    Private m_ruleAddressList As Outlook.AddressList
    ''' <summary>The address list shown on each line of lstItems.</summary>
    Private m_listed As New List(Of Outlook.AddressList)

    Public WriteOnly Property AddressLists() As Outlook.AddressLists
        Set(ByVal value As Outlook.AddressLists)
            m_addressLists = value
        End Set
    End Property

    Public Property RuleAddressList() As Outlook.AddressList
        Get
            Return m_ruleAddressList
        End Get
        Set(ByVal value As Outlook.AddressList)
            m_ruleAddressList = value
        End Set
    End Property

    Private Sub frmInputAddressList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        Dim al As Outlook.AddressList
        ' Outlook collections are 1-based.
        For i As Integer = 1 To m_addressLists.Count
            al = m_addressLists.Item(i)
            m_listed.Add(al)
            lstItems.Items.Add(al.Name)
            If m_ruleAddressList IsNot Nothing AndAlso al.Name = m_ruleAddressList.Name Then
                lstItems.SelectedIndex = lstItems.Items.Count - 1
            End If
        Next i

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmInputAddressList.Load")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If lstItems.SelectedIndex < 0 Then
            MsgBox("Choose an address list first.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        m_ruleAddressList = m_listed(lstItems.SelectedIndex)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedIndex >= 0 Then cmdOK.PerformClick()
    End Sub

End Class
