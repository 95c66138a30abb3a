Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop
Imports PowerRulesManager.PowerRulesManagerShared
Imports ElnetoShared.CYSUtil

''' <summary>
''' Lists the conditions, actions or exceptions (as the derived form says) the rule may have and
''' does not have yet, one line each in the words of the rule description, and turns the ticked
''' ones on directly in ExistingRule. Returns OK when any was ticked, otherwise Cancel.
''' </summary>
Public MustInherit Class frmGetACE

    Private m_existingRule As Outlook.Rule
    ''' <summary>
    ''' A wrapper of its own over ExistingRule, so listing every allowable entry leaves the
    ''' caller's CPowerRule and its description lists as they were.
    ''' </summary>
    Protected m_powerRule As CPowerRule
    ''' <summary>For each listed line, its index in the rule's allowable entries.</summary>
    Private m_allowableIndex As New List(Of Integer)

    Public WriteOnly Property ExistingRule() As Outlook.Rule
        Set(ByVal value As Outlook.Rule)
            m_existingRule = value
        End Set
    End Property

    ''' <summary>Writes every allowable entry into box, which also fills the rule's allowable list.</summary>
    Protected MustOverride Sub WriteAll(ByVal box As RichTextBoxEx.RichTextBoxEx)
    ''' <summary>The types of the entries the rule has on.</summary>
    Protected MustOverride Function EnabledList(ByVal rule As Outlook.Rule) As Collection(Of Object)
    ''' <summary>The type of the allowable entry at index.</summary>
    Protected MustOverride Function AllowableByIndex(ByVal index As Integer) As Object
    ''' <summary>Turns on the entry of the given type.</summary>
    Protected MustOverride Sub Enable(ByVal entryType As Object)

    Private Sub frmGetACE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        m_powerRule = New CPowerRule(m_existingRule)

        ' Writing every entry into a box fills the rule's allowable list, one line per entry.
        Dim box As New RichTextBoxEx.RichTextBoxEx
        WriteAll(box)
        Dim lines() As String = box.Text.Replace(vbCr, "").Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
        box.Dispose()

        Dim enabled As Collection(Of Object) = EnabledList(m_existingRule)
        Dim count As Integer = 0
        ' 0 (the Unknown type) is never an allowable entry; it is what comes back when the list
        ' was not built.
        Do While Allowable(count) <> 0
            count = count + 1
        Loop

        Dim entryType As Object
        For i As Integer = 0 To count - 1
            entryType = AllowableByIndex(i)
            If enabled Is Nothing OrElse Not enabled.Contains(entryType) Then
                m_allowableIndex.Add(i)
                ' The description's own words when they line up with the list, else the type name.
                If lines.Length = count Then
                    clbItems.Items.Add(lines(i).Trim)
                Else
                    clbItems.Items.Add(entryType.ToString)
                End If
            End If
        Next i

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager." & Me.Name & ".Load")
    End Sub

    ''' <summary>The allowable entry at index, or 0 past the end of the list.</summary>
    Private Function Allowable(ByVal index As Integer) As Object
        Try
            Return AllowableByIndex(index)
        Catch ex As ArgumentOutOfRangeException
            Return 0
        End Try
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrHandler

        If clbItems.CheckedIndices.Count = 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            For Each i As Integer In clbItems.CheckedIndices
                Enable(AllowableByIndex(m_allowableIndex(i)))
            Next
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.Close()
        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager." & Me.Name & ".cmdOK")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
