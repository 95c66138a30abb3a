Imports System.IO
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports PowerRulesManager
Imports Xunit

''' <summary>Delete, reorder, find/replace and run the rules of the grid.</summary>
Public Class RuleListTests

    Private Shared Sub SelectRows(grid As frmGridRules, ParamArray rows() As Integer)
        grid.grdRules.Row = rows(0)
        For Each r As Integer In rows
            grid.grdRules.Rows(r).Selected = True
        Next
    End Sub

    Private Shared Function ExecuteLog() As String
        Dim f As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OutlookStandIn", "execute.log")
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    ' The selected rules go after a Yes (button or Delete key), none after a No, and a grid
    ' with unsaved changes refuses to delete.
    <Fact> Public Sub DeletesSelectedRulesAfterConfirmation()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta", "Gamma", "Delta")
        SelectRows(grid, RowOf(grid, "Alpha"), RowOf(grid, "Gamma"))
        Dim said As New List(Of String)
        Using Answering("No", said)
            grid.RibbonButtonDelete.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.Contains("delete the 2 selected rules"))
        Assert.Equal({"Alpha", "Beta", "Gamma", "Delta"}, SavedNames())

        Using Answerer.Clicking("Yes")
            grid.RibbonButtonDelete.PerformClick()
        End Using
        Assert.Equal({"Beta", "Delta"}, SavedNames())
        Assert.Equal({"Beta", "Delta"}, Column(grid, 3))

        ' The Delete key on the grid does the same.
        grid.grdRules.Row = RowOf(grid, "Delta")
        Using Answerer.Clicking("Yes")
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid.grdRules, {New KeyEventArgs(Keys.Delete)})
        End Using
        Assert.Equal({"Beta"}, SavedNames())

        ' Unsaved changes first: nothing is deleted.
        grid.RibbonButtonSaveAll.Enabled = True
        grid.grdRules.Row = 1
        said.Clear()
        Using Answering("OK", said)
            grid.RibbonButtonDelete.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.Contains("Save rules before deleting"))
        Assert.Equal({"Beta"}, SavedNames())
        grid.Dispose()
    End Sub

    ' Move up/down change the grid and keep its columns; Set execution order and Save All
    ' store that order.
    <Fact> Public Sub MovedRulesAreSavedInTheGridOrder()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta", "Gamma")
        grid.grdRules.Cols(3).Width = 321
        grid.grdRules.Row = 1
        grid.RibbonButtonMoveDown.PerformClick()
        Assert.Equal({"Beta", "Alpha", "Gamma"}, Column(grid, 3))
        Assert.Equal(2, grid.grdRules.Row)
        Assert.Equal(321, grid.grdRules.Cols(3).Width)
        Assert.False(grid.grdRules.Cols(9).Visible)
        grid.grdRules.Row = 3
        grid.RibbonButtonMoveUp.PerformClick()
        Assert.Equal({"Beta", "Gamma", "Alpha"}, Column(grid, 3))
        ' The first row cannot go up, the last cannot go down.
        grid.grdRules.Row = 1
        grid.RibbonButtonMoveUp.PerformClick()
        grid.grdRules.Row = 3
        grid.RibbonButtonMoveDown.PerformClick()
        Assert.Equal({"Beta", "Gamma", "Alpha"}, Column(grid, 3))
        Assert.True(grid.RibbonButtonSaveAll.Enabled)

        grid.RibbonButtonSetExecutionOrder.PerformClick()
        grid.RibbonButtonSaveAll.PerformClick()
        Assert.Equal({"Beta", "Gamma", "Alpha"}, SavedNames())
        Assert.Equal({"Beta", "Gamma", "Alpha"}, Column(grid, 3))
        Assert.Equal(1, grid.grdRules(1, 1))
        Assert.Equal("321", Setting("ColumnWidth3"))
        grid.Dispose()
    End Sub

    ' Find next walks the matches down the grid, then says there are no more.
    <Fact> Public Sub FindNextGoesFromMatchToMatch()
        Dim grid As frmGridRules = OpenGrid("Invoices", "Travel", "Old invoices")
        grid.RibbonTextBoxFind.Text = "invoice"
        grid.grdRules.Row = 1
        grid.grdRules.Col = 0
        ' Each press goes to the next cell that matches: the name (column 3), then the
        ' conditions (column 6) of the same row, then the next row that matches.
        Dim found As New List(Of String)
        For i As Integer = 1 To 4
            grid.RibbonButtonFindNext.PerformClick()
            found.Add(CStr(grid.grdRules(grid.grdRules.Row, 3)) & "/" & grid.grdRules.Col)
        Next
        Assert.Equal({"Invoices/3", "Invoices/6", "Old invoices/3", "Old invoices/6"}, found)
        Dim said As New List(Of String)
        Using Answering("OK", said)
            grid.RibbonButtonFindNext.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.Contains("No more matches were found."))
        grid.Dispose()
    End Sub

    ' Replace a folder in the selected rules (read by their Order column on a sorted grid),
    ' OK saves them; the others keep theirs.
    <Fact> Public Sub ReplacesTheFolderOfTheSelectedRules()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta", "Gamma")
        grid.grdRules.Sort(SortFlags.Descending, 3)
        grid.grdRules.Row = RowOf(grid, "Alpha")
        Dim said As New List(Of String)
        Dim answer As Action(Of Form) =
            Sub(f)
                If TypeOf f Is frmReplace Then
                    Dim r As frmReplace = CType(f, frmReplace)
                    r.txtSearchFor.Text = "Receipts"
                    r.optLookInSelectedRules.Checked = True
                    f.BeginInvoke(Sub()
                                      ' The stand-in's folder picker returns its first node under Mono
                                      ' whatever is chosen, so the folder is set as Choose Folder would.
                                      Dim target As Object = r.olApp.GetNamespace("MAPI").Folders.Item(Mailbox).Folders.Item("Inbox").Folders.Item("Projects").Folders.Item("Beta")
                                      r.GetType().GetField("m_newFolder", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(r, target)
                                      r.cmdReplace.PerformClick()
                                      r.cmdOk.PerformClick()
                                  End Sub)
                Else
                    said.Add(Answerer.Said(f))
                    Answerer.Click(f, "OK")
                End If
            End Sub
        Using New Answerer(answer)
            grid.RibbonButtonReplace.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.EndsWith("Replaced 1 folder(s) in 1 selected rules"))
        Dim saved = SavedRules()
        Assert.Equal("Beta", saved.Item("Alpha").Actions.MoveToFolder.Folder.Name)
        Assert.Equal("Receipts", saved.Item("Beta").Actions.MoveToFolder.Folder.Name)
        Assert.Equal("Receipts", saved.Item("Gamma").Actions.MoveToFolder.Folder.Name)
        grid.Dispose()
    End Sub

    ' Execute all runs every rule on the chosen folder; Execute selected on a sorted grid
    ' runs the row's own rule; both with subfolders and the chosen option.
    <Fact> Public Sub ExecutesAllOrTheSelectedRuleOnTheFolder()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta", "Gamma")
        Dim said As New List(Of String)
        Dim run As Action(Of Form) =
            Sub(f)
                Dim x As frmExecuteRules = TryCast(f, frmExecuteRules)
                If x Is Nothing Then said.Add(Answerer.Said(f)) : Answerer.Click(f, "OK") : Return
                x.cboRunRulesOn.Text = "Unread Messages"
                x.cmdRun.PerformClick()
                x.cmdExit.PerformClick()
            End Sub
        Using New Answerer(run)
            grid.RibbonButtonExecuteAllRules.PerformClick()
        End Using
        Assert.Empty(said)
        Dim log As String = ExecuteLog()
        For Each name As String In {"Alpha", "Beta", "Gamma"}
            Assert.Contains("Execute rule '" & name & "' on folder '\\Mailbox - Pat Example\Inbox', include subfolders: True, option: olRuleExecuteUnreadMessages", log)
        Next

        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OutlookStandIn", "execute.log"))
        grid.grdRules.Sort(SortFlags.Descending, 3)
        grid.grdRules.Row = 1
        Assert.Equal("Gamma", Column(grid, 3)(0))
        Using New Answerer(run)
            grid.RibbonButtonExecuteSelectedRules.PerformClick()
        End Using
        log = ExecuteLog()
        Assert.Contains("Execute rule 'Gamma'", log)
        Assert.DoesNotContain("Alpha", log)
        Assert.DoesNotContain("Beta", log)

        ' Unsaved changes first: nothing runs.
        grid.RibbonButtonSaveAll.Enabled = True
        said.Clear()
        Using Answering("OK", said)
            grid.RibbonButtonExecuteAllRules.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.Contains("You must Save All Rules"))
        grid.Dispose()
    End Sub

End Class
