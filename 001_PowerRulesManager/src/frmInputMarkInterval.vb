Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared.CYSUtil

''' <summary>
''' Chooses when the flag is due, starting from RuleMarkInterval (Next Week when it is none of the
''' listed values). OK gives the choice in RuleMarkInterval.
''' </summary>
Public Class frmInputMarkInterval

    ''' <summary>The interval of each line of cboItems, in the same order.</summary>
    Private ReadOnly m_intervals() As OlMarkInterval = {OlMarkInterval.olMarkToday, OlMarkInterval.olMarkTomorrow,
        OlMarkInterval.olMarkThisWeek, OlMarkInterval.olMarkNextWeek, OlMarkInterval.olMarkNoDate, OlMarkInterval.olMarkComplete}

    Public Property RuleMarkInterval() As OlMarkInterval
        Get
            Return m_intervals(cboItems.SelectedIndex)
        End Get
        Set(ByVal value As OlMarkInterval)
            Dim index As Integer = Array.IndexOf(m_intervals, value)
            If index < 0 Then index = Array.IndexOf(m_intervals, OlMarkInterval.olMarkNextWeek)
            cboItems.SelectedIndex = index
        End Set
    End Property

    Private Sub frmInputMarkInterval_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
        If cboItems.SelectedIndex < 0 Then RuleMarkInterval = OlMarkInterval.olMarkNextWeek
    End Sub

End Class
