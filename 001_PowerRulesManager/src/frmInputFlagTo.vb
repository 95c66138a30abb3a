Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

''' <summary>
''' Chooses or types the flag text. OK gives it in RuleFlagTo; an empty text is refused.
''' </summary>
Public Class frmInputFlagTo

    Public Property RuleFlagTo() As String
        Get
            Return cboItems.Text.Trim
        End Get
        Set(ByVal value As String)
            cboItems.Text = value
        End Set
    End Property

    Private Sub frmInputFlagTo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If cboItems.Text.Trim = "" Then
            MsgBox("Choose or type what the flag is for.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
