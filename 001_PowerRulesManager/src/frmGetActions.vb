Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports PowerRulesManager.PowerRulesManagerShared
Imports ElnetoShared.CYSUtil

''' <summary>
''' Lists the actions the rule may have and does not have yet, one line each in the words of the
''' rule description, and turns the ticked ones on directly in ExistingRule. Returns OK when any
''' was ticked, otherwise Cancel.
''' </summary>
Public Class frmGetActions

    Private m_existingRule As Outlook.Rule
    ''' <summary>
    ''' A wrapper of its own over ExistingRule, so listing every allowable action leaves the
    ''' caller's CPowerRule and its description lists as they were.
    ''' </summary>
    Private m_powerRule As CPowerRule
    ''' <summary>For each listed line, its index in the rule's allowable actions.</summary>
    Private m_allowableIndex As New List(Of Integer)

    Public WriteOnly Property ExistingRule() As Outlook.Rule
        Set(ByVal value As Outlook.Rule)
            m_existingRule = value
        End Set
    End Property

    Private Sub frmGetActions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        m_powerRule = New CPowerRule(m_existingRule)

        ' Writing every action into a box fills the rule's allowable list, one line per entry.
        Dim box As New RichTextBoxEx.RichTextBoxEx
        m_powerRule.ActionsAsRTF(box, True)
        Dim lines() As String = box.Text.Replace(vbCr, "").Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
        box.Dispose()

        Dim enabledList As Collection(Of Object) = m_powerRule.EnabledActionsList()
        Dim count As Integer = 0
        ' 0 (olRuleActionUnknown) is never an allowable entry; it is what comes back when the list
        ' was not built.
        Do While AllowableAction(count) <> 0
            count = count + 1
        Loop

        Dim actType As OlRuleActionType
        For i As Integer = 0 To count - 1
            actType = m_powerRule.GetAllowableActionByIndex(i)
            If enabledList Is Nothing OrElse Not enabledList.Contains(actType) Then
                m_allowableIndex.Add(i)
                ' The description's own words when they line up with the list, else the type name.
                If lines.Length = count Then
                    clbItems.Items.Add(lines(i).Trim)
                Else
                    clbItems.Items.Add(actType.ToString)
                End If
            End If
        Next i

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmGetActions.Load")
    End Sub

    ''' <summary>The allowable action at index, or 0 past the end of the list.</summary>
    Private Function AllowableAction(ByVal index As Integer) As OlRuleActionType
        Try
            Return m_powerRule.GetAllowableActionByIndex(index)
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
                m_powerRule.EnableAction(m_powerRule.GetAllowableActionByIndex(m_allowableIndex(i)))
            Next
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.Close()
        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmGetActions.cmdOK")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
