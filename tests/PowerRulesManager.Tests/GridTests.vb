Imports System.IO
Imports System.Reflection
Imports ElnetoShared
Imports PowerRulesManager
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>What the grid tests share: reopening without a fresh start, header and cell clicks, settings.</summary>
Friend Module GridTestSteps

    ''' <summary>Opens the grid again as the user would the next time, keeping rules and settings.</summary>
    Friend Function Reopen() As frmGridRules
        ' explorer starts as Nothing and is passed to StartModule, then to PressButton to press
        ' the module's button, so StartModule has to fill it in first.
        Dim explorer As Host.ExplorerWindow = Nothing
        ' Unlike the tests that begin with Fresh, nothing is reset here, so this open reads
        ' whatever the previous open wrote to the settings and the rules.
        StartModule(explorer)
        ' While a grid is still open, the button gives back that same grid, so callers close the
        ' previous grid before reopening.
        Return PressButton(explorer)
    End Function

    ''' <summary>A left click on the header of grid column col.</summary>
    Friend Sub ClickHeader(grid As frmGridRules, col As Integer)
        ' grdRules is not itself the DataGridView: the view that takes the clicks is its one
        ' DataGridView child, and Single throws if there is none or more than one.
        Dim view As DataGridView = grid.grdRules.Controls.OfType(Of DataGridView)().Single()
        ' Columns are counted from 1 here, as in Column(grid, 3) and Cols(3), but DataGridView
        ' counts from 0, hence col - 1; row -1 is the header row. ClickHeader(grid, 3) therefore
        ' clicks header index 2, at a point 5, 5 inside it.
        Dim args As New DataGridViewCellMouseEventArgs(col - 1, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' OnColumnHeaderMouseClick is protected, so it is reached through reflection; it raises
        ' ColumnHeaderMouseClick as a real click would, and the sort tests expect the rows to be
        ' reordered after it.
        GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {args})
    End Sub

    ''' <summary>A left click in the middle of the grid's cell, as a user clicks it.</summary>
    Friend Sub ClickCell(grid As frmGridRules, row As Integer, col As Integer)
        Dim view As DataGridView = grid.grdRules.Controls.OfType(Of DataGridView)().Single()
        ' With cutOverflow False, the rectangle covers the whole cell even when part of it is
        ' scrolled away; for a cell that is not on screen the rectangle is empty, and the click
        ' would land at 0, 0.
        Dim cell As Rectangle = view.GetCellDisplayRectangle(col - 1, row - 1, False)
        ' Integer division finds the centre: a cell at X 100 that is 60 wide is clicked at X 130.
        Dim at As New MouseEventArgs(MouseButtons.Left, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)
        ' Down, up, then click, in the order Windows raises them, so a handler on any of the three
        ' sees a complete click.
        For Each handler As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            GetType(DataGridView).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {at})
        Next
    End Sub

    Friend Function Setting(key As String) As String
        ' Reads under the same application title and Section the module uses; a key that was never
        ' written comes back as the empty string, which some asserts compare against.
        Return GetSetting(CYSUtil.YSUtil_GetAppTitle(), Section, key, "")
    End Function

    Friend Sub SetSetting(key As String, value As String)
        ' Writes where Setting reads, so a test can prime a value before Reopen makes the module
        ' read it.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), Section, key, value)
    End Sub

    Friend Function TodaysBackup() As String
        ' This is the backup each open is expected to write: the app data folder, then the day as
        ' yyyy-MM-dd. Deleting the file makes the next open behave as the first one of a new day,
        ' as the sort test does.
        Return CYSUtil.YSUtil_GetAppDataFolder(False) & "Rules Backup - " & Today.ToString("yyyy-MM-dd") & ".xml"
    End Function

End Module

''' <summary>The tips window at open.</summary>
Public Class TipsTests

    <Fact> Public Sub TipsWindowShowsTheNextTipEachOpenUntilTurnedOff()
        ' Fresh starts from nothing; every later open in this test goes through Reopen, so the tip
        ' position and the setting carry over between opens.
        Fresh()
        ' The tips shipped beside the module (the tests run it without a shadow copy), one a line.
        Dim shipped() As String = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(frmTips).Assembly.Location), "PowerRulesManager-Tips.txt"))
        ' Tips are wanted at the start, so each open shows the tips window.
        SetSetting("ShowTipsWanted", "True")
        Dim seen As New List(Of String)
        ' After the last tip the first comes again; the last open turns the tips off.
        For open As Integer = 0 To shipped.Length
            Dim grid As frmGridRules = Reopen()
            ' The open itself shows the tips window, and Single requires exactly one of them.
            Dim tips As frmTips = Application.OpenForms.OfType(Of frmTips)().Single()
            Assert.True(tips.Visible)
            seen.Add(tips.lblTip.Text)
            ' The box is left False on every open but the last; set True on the last open, it
            ' leaves ShowTipsWanted at False, as asserted below.
            tips.chkShowTipsWanted.Checked = (open = shipped.Length)
            tips.cmdOK.PerformClick()
            ' The grid is closed on each pass, since the button hands back a grid that is still
            ' open instead of opening a new one.
            grid.Close()
        Next
        ' The tip shown moves on by one per open and wraps to the first after the last, so the
        ' remembered position survives each close.
        Assert.Equal(shipped.Concat({shipped(0)}), seen)
        Assert.Equal("False", Setting("ShowTipsWanted"))
        Dim last As frmGridRules = Reopen()
        ' With the setting at False, the open shows no tips window at all.
        Assert.Empty(Application.OpenForms.OfType(Of frmTips)())
        last.Close()
    End Sub

End Class

''' <summary>The mailbox box, loading a store's rules, the daily backup.</summary>
Public Class MailboxTests

    <Fact> Public Sub BoxListsStoresWithRulesAndChoosingOneLoadsItsRules()
        Fresh()
        ' The rule is built directly through the Outlook object model in the Personal Folders
        ' store, outside the grid, so the test can check what the grid loads from a second store.
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim pst As Outlook.Rules = ns.Stores.Item("Personal Folders").GetRules()
        Dim r As Outlook.Rule = pst.Create("Family mail", Outlook.OlRuleType.olRuleReceive)
        r.Conditions.Subject.Text = {"family"}
        r.Conditions.Subject.Enabled = True
        ' The target folder, Family under Inbox in Personal Folders, has to exist already.
        r.Actions.MoveToFolder.Folder = ns.Folders.Item("Personal Folders").Folders.Item("Inbox").Folders.Item("Family")
        r.Actions.MoveToFolder.Enabled = True
        ' Rules.Save commits the new rule, and the grid opened afterwards reads the saved rules.
        pst.Save()
        Seed("Bills")
        Dim grid As frmGridRules = Reopen()
        ' The box lists the mailbox store first and Personal Folders second, compared by the text
        ' of each ribbon item.
        Assert.Equal({"Mailbox - Pat Example", "Personal Folders"}, grid.RibbonCBOMailbox.Items.Cast(Of Object).Select(Function(i) CType(i, C1StandIn.RibbonItemBase).Text))
        ' The first open shows only Bills, so the store loaded by default is the one Seed wrote
        ' to, not Personal Folders.
        Assert.Equal({"Bills"}, Column(grid, 3))
        ' The open writes today's backup, which holds each rule's name as a Name element.
        Assert.Contains("<Name>Bills</Name>", File.ReadAllText(TodaysBackup()))

        ' Setting the text is enough to switch stores: the grid reloads with the other store's
        ' rules and saves the choice as StoreName.
        grid.RibbonCBOMailbox.Text = "Personal Folders"
        Assert.Equal({"Family mail"}, Column(grid, 3))
        Assert.Equal("Personal Folders", Setting("StoreName"))
        ' The loading window shown while rules load must be gone once loading ends.
        Assert.Empty(Application.OpenForms.OfType(Of frmLoadingRules)())
        grid.Close()
    End Sub

End Class

''' <summary>Sorting, the folder and contact views, remembered widths and size.</summary>
Public Class GridViewTests

    <Fact> Public Sub HeaderSortIsRememberedAndReappliedAtTheNextOpen()
        ' The rules are seeded out of order, so both sort directions change the order of the rows.
        Dim grid As frmGridRules = OpenGrid("Beta", "Gamma", "Alpha")
        ' The first click on a column sorts ascending, and the second click on the same column
        ' sorts descending.
        ClickHeader(grid, 3)
        Assert.Equal({"Alpha", "Beta", "Gamma"}, Column(grid, 3))
        ClickHeader(grid, 3)
        Assert.Equal({"Gamma", "Beta", "Alpha"}, Column(grid, 3))
        ' The sort is saved as the column number and as the C1FlexGrid SortFlags value, written as
        ' an integer string.
        Assert.Equal("3", Setting("SortColumn"))
        Assert.Equal(CStr(CInt(C1.Win.C1FlexGrid.SortFlags.Descending)), Setting("SortFlags"))
        grid.Close()
        ' The same day, and the next day, when the open writes that day's backup first.
        For Each nextDay As Boolean In {False, True}
            If nextDay Then File.Delete(TodaysBackup())
            grid = Reopen()
            ' SequenceEqual is used with a message that names the pass that failed.
            Assert.True({"Gamma", "Beta", "Alpha"}.SequenceEqual(Column(grid, 3)), "sort lost, next day: " & nextDay)
            grid.Close()
        Next
    End Sub

    <Fact> Public Sub ViewByFoldersAndByContactsShowTheirColumnsAndKeepThemOnReload()
        Dim grid As frmGridRules = OpenGrid("Bills")
        ' Columns follow the CSV header, with 0 as the row header: 9 and 10 are the short and long
        ' folder names, 11 is the contact. All of them start hidden.
        Assert.False(grid.grdRules.Cols(9).Visible)
        Assert.False(grid.grdRules.Cols(11).Visible)
        ' One toggle shows the two folder columns; the other shows the contact column.
        grid.RibbonToggleButtonViewByFolders.PerformClick()
        grid.RibbonToggleButtonViewByContacts.PerformClick()
        Assert.True(grid.grdRules.Cols(9).Visible And grid.grdRules.Cols(10).Visible And grid.grdRules.Cols(11).Visible)
        ' Receipts is the short folder name of the Bills rule's move action.
        Assert.Equal("Receipts", Column(grid, 9).Single())
        ' Refresh reloads the rules but must keep the views as they were.
        grid.RibbonButtonRefresh.PerformClick()
        Assert.True(grid.grdRules.Cols(9).Visible And grid.grdRules.Cols(10).Visible And grid.grdRules.Cols(11).Visible)
        grid.RibbonToggleButtonViewByFolders.PerformClick()
        ' The two views work independently: turning the folder view off hides columns 9 and 10
        ' only.
        Assert.False(grid.grdRules.Cols(9).Visible Or grid.grdRules.Cols(10).Visible)
        Assert.True(grid.grdRules.Cols(11).Visible)
        grid.Close()
    End Sub

    <Fact> Public Sub ColumnWidthsAndWindowSizeAreRememberedAtTheNextOpen()
        Dim grid As frmGridRules = OpenGrid("Bills")
        ' The widths and the size are set in code, as a drag by the user would leave them.
        grid.grdRules.Cols(3).Width = 321
        grid.grdRules.Cols(6).Width = 123
        grid.Size = New Size(900, 640)
        grid.Close()
        ' These are read after Close: widths are saved under ColumnWidth plus the column number,
        ' and the size under the form name with Width and Height.
        Assert.Equal({"321", "123", "900", "640"}, {Setting("ColumnWidth3"), Setting("ColumnWidth6"), Setting("frmGridRules.Width"), Setting("frmGridRules.Height")})
        grid = Reopen()
        Assert.Equal(New Size(900, 640), grid.Size)
        ' Reopen restores both the window size and each saved column width.
        Assert.Equal({321, 123}, {grid.grdRules.Cols(3).Width, grid.grdRules.Cols(6).Width})
        grid.Close()
    End Sub

End Class

''' <summary>Save All, Refresh, and closing with unsaved rules.</summary>
Public Class SaveAllTests

    ''' <summary>Moves the first rule down and sets that as the execution order: unsaved rules.</summary>
    Private Shared Sub MoveFirstRuleDown(grid As frmGridRules)
        ' Row 0 is the header, so Row 1 is the first rule.
        grid.grdRules.Row = 1
        grid.RibbonButtonMoveDown.PerformClick()
        ' Set Execution Order applies the new grid order to the rules without saving them, which
        ' is why Save All becomes enabled.
        grid.RibbonButtonSetExecutionOrder.PerformClick()
        Assert.True(grid.RibbonButtonSaveAll.Enabled)
    End Sub

    <Fact> Public Sub SaveAllSavesTheRulesAndRefreshReloadsThem()
        Dim grid As frmGridRules = OpenGrid("First", "Second")
        MoveFirstRuleDown(grid)
        ' Refresh answered Cancel keeps the unsaved rules.
        Using Answerer.Clicking("Cancel")
            grid.RibbonButtonRefresh.PerformClick()
        End Using
        Assert.True(grid.RibbonButtonSaveAll.Enabled)
        Assert.Equal({"Second", "First"}, Column(grid, 3))
        ' SavedNames reads what is stored, which is still the old order.
        Assert.Equal({"First", "Second"}, SavedNames())
        grid.RibbonButtonSaveAll.PerformClick()
        ' Save All writes the new order and then disables itself until the next change.
        Assert.Equal({"Second", "First"}, SavedNames())
        Assert.False(grid.RibbonButtonSaveAll.Enabled)
        ' Seed adds a rule outside the grid; with nothing unsaved, Refresh reloads without asking,
        ' and the new rule comes last.
        Seed("Third")
        grid.RibbonButtonRefresh.PerformClick()
        Assert.Equal({"Second", "First", "Third"}, Column(grid, 3))
        grid.Close()
    End Sub

    <Fact> Public Sub ClosingWithUnsavedRulesAsksYesSavesNoDropsCancelKeepsThemOpen()
        Dim grid As frmGridRules = OpenGrid("First", "Second")
        MoveFirstRuleDown(grid)
        ' The close prompt is answered with Cancel, and Seen holds the single message shown.
        Using a = Answerer.Clicking("Cancel")
            grid.Close()
            Assert.Equal("There are unsaved rules. Do you want to save them before exiting?", a.Seen.Single())
        End Using
        Assert.True(grid.Visible)
        ' Kept open, the rules can still be saved.
        Using a = Answerer.Clicking("OK")
            grid.RibbonButtonSaveAll.PerformClick()
            Assert.Empty(a.Seen)
        End Using
        Assert.Equal({"Second", "First"}, SavedNames())
        grid.Close()

        ' The stored order is now Second, First; moving the first rule down again gives First,
        ' Second, unsaved.
        grid = Reopen()
        MoveFirstRuleDown(grid)
        ' No closes the form without saving, so the stored order stays Second, First.
        Using Answerer.Clicking("No")
            grid.Close()
        End Using
        Assert.False(grid.Visible)
        Assert.Equal({"Second", "First"}, SavedNames())

        grid = Reopen()
        MoveFirstRuleDown(grid)
        ' Yes saves before closing, so the stored order becomes First, Second.
        Using Answerer.Clicking("Yes")
            grid.Close()
        End Using
        Assert.False(grid.Visible)
        Assert.Equal({"First", "Second"}, SavedNames())
    End Sub

End Class

''' <summary>The grid's Enabled check box.</summary>
Public Class EnabledTests

    <Fact> Public Sub UncheckingEnabledDisablesTheRuleAtSaveAllAndCheckingEnablesIt()
        Dim grid As frmGridRules = OpenGrid("Bills", "Travel")
        ' The same cell is clicked on two passes: the first click unchecks Travel, the second
        ' checks it again, and each result is saved.
        For Each enable As Boolean In {False, True}
            ' Column 2 is Enabled; the click goes through the view's mouse handlers as a user's
            ' click would.
            ClickCell(grid, RowOf(grid, "Travel"), 2)
            Assert.True(grid.RibbonButtonSaveAll.Enabled)
            grid.RibbonButtonSaveAll.PerformClick()
            Dim saved As Outlook.Rules = SavedRules()
            ' Only the clicked rule changes, and Bills stays enabled throughout.
            Assert.Equal({True, enable}, {saved.Item("Bills").Enabled, saved.Item("Travel").Enabled})
            ' After Save All, the grid cell shows the state that was saved.
            Assert.Equal(enable, grid.grdRules(RowOf(grid, "Travel"), 2))
        Next
        grid.Close()
    End Sub

End Class

''' <summary>Print, Save As and Help.</summary>
Public Class OutputTests

    ''' <summary>
    ''' These are grid columns 1 to 11; the written files put an extra empty first field in front of
    ''' them for the row header column.
    ''' </summary>
    Private Const Header As String = "Order,Enabled,Name,Runs On,Rule Applies When,Conditions,Actions,Exceptions,Short Folder Names,Long Folder Names,Contact"
    ''' <summary>
    ''' This is the expected row for the seeded Bills rule: order 1, enabled, runs on the server, a
    ''' subject condition and a move to Receipts, with short and long folder names and no contact.
    ''' </summary>
    Private Shared ReadOnly Bills() As String = {"1", "True", "Bills", "Server", "Message is received", "subject contains 'Bills'", "move the message to folder Receipts", "", "Receipts", "\\Mailbox - Pat Example\Inbox\Receipts", ""}

    <Fact> Public Sub PrintWritesTheGridToACsvFile()
        Dim grid As frmGridRules = OpenGrid("Bills")
        ' A new folder under the temp path, so that the one CSV file Print writes can be found
        ' with Single.
        Dim temp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(temp)
        Dim oldTemp As String = Environment.GetEnvironmentVariable("TEMP")
        ' Print writes its file into the folder named by TEMP, so pointing TEMP here catches the
        ' file; Finally restores TEMP and removes the folder even when an assert fails.
        Environment.SetEnvironmentVariable("TEMP", temp)
        Try
            ' Opening the CSV starts no program here (no desktop opener): the error it reports is answered.
            Using Answerer.Clicking("OK")
                grid.RibbonButtonPrint.PerformClick()
            End Using
            Dim csv As String = Directory.GetFiles(temp, "*.csv").Single()
            ' The header line starts with the delimiter, for the empty row header column; the data
            ' line has a space in that position.
            Assert.Equal({"," & Header, " ," & String.Join(",", Bills)}, File.ReadAllLines(csv))
        Finally
            Environment.SetEnvironmentVariable("TEMP", oldTemp)
            Directory.Delete(temp, True)
        End Try
        grid.Close()
    End Sub

    <Fact> Public Sub SaveAsWritesTheGridToTheChosenFileCsvWithCommasTxtWithTabs()
        Dim grid As frmGridRules = OpenGrid("Bills")
        For Each ext As String In {".csv", ".txt"}
            ' The file goes to the user's default folder, which the dialog is then expected to
            ' remember.
            Dim target As String = Path.Combine(CYSUtil.YSUtil_GetUserDefaultFolder(False), "Rules list" & ext)
            Using New Answerer(Sub(f)
                                   ' The editable file name box is found as a ComboBox of exactly
                                   ' that type with the DropDown style; the exact type test leaves
                                   ' out classes derived from ComboBox.
                                   Dim nameBox As ComboBox = Answerer.AllControls(f).OfType(Of ComboBox).Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                                   nameBox.Text = target
                                   Answerer.Click(f, "Save")
                               End Sub)
                grid.RibbonButtonSave.PerformClick()
            End Using
            ' A .csv file is written with commas and a .txt file with tabs, so the expected lines
            ' replace the header's commas with the delimiter.
            Dim d As String = If(ext = ".csv", ",", vbTab)
            Assert.Equal({d & Header.Replace(",", d), " " & d & String.Join(d, Bills)}, File.ReadAllLines(target))
        Next
        ' The folder of the last save is remembered as SaveAsMRUPath; trailing / characters are
        ' trimmed on both sides, so the two compare equal either way.
        Assert.Equal(CYSUtil.YSUtil_GetUserDefaultFolder(False).TrimEnd("/"c), Setting("SaveAsMRUPath").TrimEnd("/"c))
        grid.Close()
    End Sub

    ''' <summary>shell32 is not to be had here: Help reports that it cannot open the PDF and the grid goes on.</summary>
    <Fact> Public Sub HelpReportsThatThePdfCannotBeOpenedAndTheGridGoesOn()
        Dim grid As frmGridRules = OpenGrid("Bills")
        Using a = Answerer.Clicking("OK")
            grid.RibbonButtonHelp.PerformClick()
            ' Two messages come in order: first the load error naming the PDF under Help, then the
            ' general help error.
            Assert.Matches("^Error loading .*Help.Power Rules Manager\.pdf", a.Seen(0))
            Assert.StartsWith("An error occurred trying to display the help file.", a.Seen(1))
        End Using
        ' Seeding and refreshing afterwards shows that the grid still works after the failure.
        Seed("Receipts")
        grid.RibbonButtonRefresh.PerformClick()
        Assert.Equal({"Bills", "Receipts"}, Column(grid, 3))
        grid.Close()
    End Sub

End Class
