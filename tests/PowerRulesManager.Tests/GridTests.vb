Imports System.IO
Imports System.Reflection
Imports ElnetoShared
Imports PowerRulesManager
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>What the grid tests share: reopening without a fresh start, header clicks, column text.</summary>
Friend Module GridTestSteps

    ''' <summary>Opens the grid again as the user would the next time, keeping rules and settings.</summary>
    Friend Function Reopen() As frmGridRules
        Dim explorer As Host.ExplorerWindow = Nothing
        StartModule(explorer)
        Return PressButton(explorer)
    End Function

    ''' <summary>A left click on the header of grid column col.</summary>
    Friend Sub ClickHeader(grid As frmGridRules, col As Integer)
        Dim view As DataGridView = grid.grdRules.Controls.OfType(Of DataGridView)().Single()
        Dim args As New DataGridViewCellMouseEventArgs(col - 1, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {args})
    End Sub

    ''' <summary>The text of grid column col in the data rows, top to bottom.</summary>
    Friend Function Column(grid As frmGridRules, col As Integer) As String()
        Return Enumerable.Range(1, grid.grdRules.Rows.Count - 1).Select(Function(r) CStr(grid.grdRules(r, col))).ToArray()
    End Function

    Friend Function Setting(key As String) As String
        Return GetSetting(CYSUtil.YSUtil_GetAppTitle(), Section, key, "")
    End Function

    Friend Sub SetSetting(key As String, value As String)
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), Section, key, value)
    End Sub

    Friend Function TodaysBackup() As String
        Return CYSUtil.YSUtil_GetAppDataFolder(False) & "Rules Backup - " & Today.ToString("yyyy-MM-dd") & ".xml"
    End Function

End Module

''' <summary>Job 3: the tips window at open.</summary>
Public Class TipsTests

    <Fact> Public Sub TipsWindowShowsTheNextTipEachOpenUntilTurnedOff()
        Fresh()
        ' Where frmTips looks: beside the module (xunit runs a shadow copy of it).
        Dim tipsFile As String = Path.GetDirectoryName(GetType(frmTips).Assembly.Location) & "\PowerRulesManager-Tips.txt"
        File.WriteAllLines(tipsFile, {"Tip one", "Tip two", "Tip three"})
        Try
            SetSetting("ShowTipsWanted", "True")
            Dim seen As New List(Of String)
            For Each turnOff As Boolean In {False, False, False, False, True}
                Dim grid As frmGridRules = Reopen()
                Dim tips As frmTips = Application.OpenForms.OfType(Of frmTips)().Single()
                Assert.True(tips.Visible)
                seen.Add(tips.lblTip.Text)
                tips.chkShowTipsWanted.Checked = turnOff
                tips.cmdOK.PerformClick()
                grid.Close()
            Next
            Assert.Equal({"Tip one", "Tip two", "Tip three", "Tip one", "Tip two"}, seen)
            Assert.Equal("False", Setting("ShowTipsWanted"))
            Dim last As frmGridRules = Reopen()
            Assert.Empty(Application.OpenForms.OfType(Of frmTips)())
            last.Close()
        Finally
            File.Delete(tipsFile)
        End Try
    End Sub

End Class

''' <summary>Job 4: the mailbox box, loading a store's rules, the daily backup.</summary>
Public Class MailboxTests

    <Fact> Public Sub BoxListsStoresWithRulesAndChoosingOneLoadsItsRules()
        Fresh()
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim pst As Outlook.Rules = ns.Stores.Item("Personal Folders").GetRules()
        Dim r As Outlook.Rule = pst.Create("Family mail", Outlook.OlRuleType.olRuleReceive)
        r.Conditions.Subject.Text = {"family"}
        r.Conditions.Subject.Enabled = True
        r.Actions.MoveToFolder.Folder = ns.Folders.Item("Personal Folders").Folders.Item("Inbox").Folders.Item("Family")
        r.Actions.MoveToFolder.Enabled = True
        pst.Save()
        Seed("Bills")
        Dim grid As frmGridRules = Reopen()
        Assert.Equal({"Mailbox - Pat Example", "Personal Folders"}, grid.RibbonCBOMailbox.Items.Cast(Of Object).Select(Function(i) CType(i, C1StandIn.RibbonItemBase).Text))
        Assert.Equal({"Bills"}, Column(grid, 3))
        Assert.Contains("<Name>Bills</Name>", File.ReadAllText(TodaysBackup()))

        grid.RibbonCBOMailbox.Text = "Personal Folders"
        Assert.Equal({"Family mail"}, Column(grid, 3))
        Assert.Equal("Personal Folders", Setting("StoreName"))
        Assert.Empty(Application.OpenForms.OfType(Of frmLoadingRules)())
        grid.Close()
    End Sub

End Class
