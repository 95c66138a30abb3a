Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

''' <summary>
''' Modeless yes/no question shown after a validation. Yes raises FixChosen(True), No or closing the
''' window raises FixChosen(False); either way the form closes, which disposes it.
''' </summary>
Public Class frmFixWanted

    Public Event FixChosen(ByVal FixWanted As Boolean)
    Private m_answered As Boolean

    Public WriteOnly Property ViolationDescription() As String
        Set(ByVal value As String)
            lblViolationDescription.Text = value
        End Set
    End Property

    Private Sub frmFixWanted_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        Answer(True)
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Answer(False)
    End Sub

    ''' <summary>
    ''' Closes first, so the question is gone (and cannot be answered twice) while the fix runs.
    ''' </summary>
    Private Sub Answer(ByVal fixWanted As Boolean)
        m_answered = True
        Me.Close()
        RaiseEvent FixChosen(fixWanted)
    End Sub

    Private Sub frmFixWanted_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Not m_answered Then
            m_answered = True
            RaiseEvent FixChosen(False)
        End If
    End Sub

End Class
