' Shows one tip per opening of the form and lets the user opt out of tips. On load it reads the
' saved tip index, shows that line of a tips text file in the program folder, and saves the next
' index. OK saves the opt-out choice and closes the form.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil
Imports C1.Win.C1Input

Public Class frmTips
    Inherits System.Windows.Forms.Form
    Private Const m_section As String = "PowerRulesManager"

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A checked box saves False to ShowTipsWanted, which turns tips off; an unchecked box
        ' saves nothing.
        If chkShowTipsWanted.Checked Then
            SaveSetting(YSUtil_GetAppTitle, m_section, "ShowTipsWanted", CStr(False))
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmTips_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        YSUtil_SetTheme(Me)

        Dim fileName As String = My.Application.Info.DirectoryPath & "\PowerRulesManager-Tips.txt"
        Dim intLastIndex As Integer = GetSetting(YSUtil_GetAppTitle, m_section, "TipsCurrentIndex", CStr(1))
        Dim def As String = "You can rename rules to easily group them.  Grouping them makes it easy to enable/disable them all at once, or to select them all at once."

        ' If the file is missing, the built-in tip is shown and the saved index stays the same.
        If (My.Computer.FileSystem.FileExists(fileName)) Then
            Dim fileReader As IO.StreamReader
            fileReader = New IO.StreamReader(fileName)
            Dim j As Integer
            For j = 1 To intLastIndex
                def = fileReader.ReadLine
                If fileReader.EndOfStream Then
                    j = 1 : Exit For
                End If
            Next j
            intLastIndex = j
            SaveSetting(YSUtil_GetAppTitle, m_section, "TipsCurrentIndex", CStr(intLastIndex))
            lblTip.Text = def
            fileReader.Close()
            fileReader.Dispose()
            fileReader = Nothing
        End If

        Exit Sub
ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.frmTips.Load")
    End Sub

End Class
