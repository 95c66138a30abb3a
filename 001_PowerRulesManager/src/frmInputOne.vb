Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

''' <summary>
''' Picks one item from a list (the derived form says which, and how each is named). OK gives the
''' choice; OK with nothing chosen is refused.
''' </summary>
Public MustInherit Class frmInputOne

    ''' <summary>The item chosen; before the dialog shows, the current one, which starts selected.</summary>
    Protected m_chosen As Object
    ''' <summary>The item shown on each line of lstItems.</summary>
    Private m_listed As New List(Of Object)

    ''' <summary>The items on offer.</summary>
    Protected MustOverride Function Items() As IEnumerable(Of Object)
    ''' <summary>The name an item is listed under.</summary>
    Protected MustOverride Function ItemName(ByVal item As Object) As String
    ''' <summary>What the refusal asks to choose, e.g. "an account".</summary>
    Protected MustOverride ReadOnly Property ItemKind() As String

    Private Sub frmInputOne_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        For Each item As Object In Items()
            m_listed.Add(item)
            lstItems.Items.Add(ItemName(item))
            If m_chosen IsNot Nothing AndAlso ItemName(item) = ItemName(m_chosen) Then
                lstItems.SelectedIndex = lstItems.Items.Count - 1
            End If
        Next

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager." & Me.Name & ".Load")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If lstItems.SelectedIndex < 0 Then
            MsgBox("Choose " & ItemKind & " first.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        m_chosen = m_listed(lstItems.SelectedIndex)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedIndex >= 0 Then cmdOK.PerformClick()
    End Sub

End Class
