Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

''' <summary>
''' Edits a list of words or phrases. OK gives RuleText (never Nothing, at least one entry);
''' Cancel leaves it as it was given. Empty words are refused.
''' </summary>
Public Class frmInputText

    Public Property RuleText() As String()
        Get
            Dim words(lstWords.Items.Count - 1) As String
            For i As Integer = 0 To lstWords.Items.Count - 1
                words(i) = CStr(lstWords.Items(i))
            Next i
            Return words
        End Get
        Set(ByVal value As String())
            lstWords.Items.Clear()
            If value IsNot Nothing Then
                For Each word As String In value
                    If word IsNot Nothing AndAlso word.Trim <> "" Then lstWords.Items.Add(word)
                Next
            End If
        End Set
    End Property

    Private Sub frmInputText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        AddWord()
        txtWord.Focus()
    End Sub

    ''' <summary>Moves the typed word into the list; an empty word is refused.</summary>
    Private Function AddWord() As Boolean
        Dim word As String = txtWord.Text.Trim
        If word = "" Then Return False
        If Not lstWords.Items.Contains(word) Then lstWords.Items.Add(word)
        txtWord.Text = ""
        Return True
    End Function

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        If lstWords.SelectedIndex >= 0 Then lstWords.Items.RemoveAt(lstWords.SelectedIndex)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A word typed but not added yet counts too.
        AddWord()
        If lstWords.Items.Count = 0 Then
            MsgBox("Enter at least one word or phrase.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
