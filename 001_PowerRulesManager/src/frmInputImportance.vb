Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared.CYSUtil

''' <summary>
''' Chooses low, normal or high importance, starting from RuleImportance. OK gives the choice in
''' RuleImportance.
''' </summary>
Public Class frmInputImportance

    Public Property RuleImportance() As OlImportance
        Get
            ' Low is tested before high, and normal is the fallback when neither is checked.
            If optLow.Checked Then
                Return OlImportance.olImportanceLow
            ElseIf optHigh.Checked Then
                Return OlImportance.olImportanceHigh
            Else
                Return OlImportance.olImportanceNormal
            End If
        End Get
        Set(ByVal value As OlImportance)
            ' A value other than low or high, such as olImportanceNormal, leaves both unchecked
            ' here.
            optLow.Checked = (value = OlImportance.olImportanceLow)
            optHigh.Checked = (value = OlImportance.olImportanceHigh)
            ' Derived from the two buttons above, so exactly one of the three ends up checked for
            ' any value.
            optNormal.Checked = Not (optLow.Checked Or optHigh.Checked)
        End Set
    End Property

    Private Sub frmInputImportance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

End Class
