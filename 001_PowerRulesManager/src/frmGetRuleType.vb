Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared.CYSUtil

''' <summary>
''' Asks whether the new rule acts on received or on sent messages. OK gives RuleTypeWanted,
''' Cancel aborts adding the rule.
''' </summary>
Public Class frmGetRuleType

    Public ReadOnly Property RuleTypeWanted() As Outlook.OlRuleType
        Get
            If optSend.Checked Then
                Return OlRuleType.olRuleSend
            Else
                Return OlRuleType.olRuleReceive
            End If
        End Get
    End Property

    Private Sub frmGetRuleType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

End Class
