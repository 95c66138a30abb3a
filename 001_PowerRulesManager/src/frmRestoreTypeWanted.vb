Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

''' <summary>
''' Restore's modal choice. ShowDialog returns Yes to replace the existing rules, No to add to them
''' and Cancel to stop; the caller compares these with MsgBoxResult, whose values are the same.
''' </summary>
Public Class frmRestoreTypeWanted

    Private Sub frmRestoreTypeWanted_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        YSUtil_SetTheme(Me)
    End Sub

End Class
