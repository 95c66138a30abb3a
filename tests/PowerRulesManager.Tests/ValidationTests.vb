Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports ElnetoShared
Imports PowerRulesManager
Imports PowerRulesManager.PowerRulesManagerShared
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The Validate buttons of the rules grid (marks in the cells, the fix question, what a fix
''' saves), then the checks they rest on: CPowerRule.Invalid, AreConditionsIdentical, CRulesCleaner.
''' </summary>
Public Class ValidationTests

    ''' <summary>
    ''' Exact text of the mark the Stop check puts on a rule's actions cell (column 7); two tests
    ''' build their expected marks from it, so a change in wording shows up in both.
    ''' </summary>
    Private Const NoStop As String = "This rule contains a Move action but no Stop Processing More Rules action."

#Region "The Validate buttons"
    ''' <summary>
    ''' Only Bills and bills can pair up: the subject of each rule is "Invoice " plus its name, so
    ''' no two rules share conditions, and the blank name must stay unmarked.
    ''' </summary>
    <Fact> Public Sub RuleNamesMarksRulesSharingAName()
        ' Open seeds and saves the rules, starts the module as the host does, and returns the grid
        ' the module's button shows.
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            For Each name As String In {"Bills", "Travel", "", "bills"}
                                                AddRule(rules, name, "Invoice " & name, f("Receipts"))
                                            Next
                                        End Sub)
        ' This check opens no dialog when it finds a pair, so no Answerer is needed here.
        grid.RibbonButtonValidateRuleNames.PerformClick()
        ' Names are compared ignoring case; the mark sits on the name cell of one of the pair. A
        ' rule without a name is no one's twin.
        Assert.Equal({"4/3: This rule has the same name as the one in row 1"}, Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>
    ''' Rules 1 and 4 share the same subject and folder, rule 2 adds only a CC exception, and rule 3
    ''' differs outright; the fix must drop rule 4 and keep the saved order of the rest.
    ''' </summary>
    <Fact> Public Sub DuplicatesFixRemovesTheLaterCopy()
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Bills", "Invoice", f("Receipts"))
                                            ' AddRule returns the new rule, so its CC exception
                                            ' can be turned on in the same statement; it is
                                            ' enabled with no recipients.
                                            AddRule(rules, "Bills unless CC", "Invoice", f("Receipts")).Exceptions.CC.Enabled = True
                                            AddRule(rules, "Travel", "Trip", f("Receipts"))
                                            AddRule(rules, "Bills again", "Invoice", f("Receipts"))
                                        End Sub)
        ' The rule that differs only in its exception must not keep the two copies apart. Should
        ' they be missed, the "no duplicate rules" box is answered and the marks below fail.
        Using Answerer.Clicking("OK")
            ' The OK answer only matters if no duplicates are found; the fix question itself is
            ' modeless and is left open for the steps below.
            grid.RibbonButtonValidateDuplicates.PerformClick()
        End Using
        ' The mark goes on the Order cell (column 1) of the earlier rule and names the later one
        ' by its order number.
        Assert.Equal({"1/1: This rule is identical to rule 4"}, Marks(grid))
        Assert.Equal("There was 1 duplicate rule that was found.  Would you like to have it removed?", FixQuestion().lblViolationDescription.Text)

        ' Yes saves at once: SavedNames reads the store afresh, not the grid's copy.
        FixQuestion().cmdYes.PerformClick()
        Assert.Equal({"Bills", "Bills unless CC", "Travel"}, SavedNames())
        Assert.Empty(Marks(grid))
        ' After the fix the question form is gone, the marks are cleared and the status line is
        ' back to Ready.
        Assert.Null(FixQuestion())
        Assert.Equal("Status: Ready", grid.lblStatus.Text)
        Shut(grid)
    End Sub

    ''' <summary>
    ''' Both rules move mail, but only News also stops, so only row 1 should be marked.
    ''' </summary>
    <Fact> Public Sub StopProcessingFixAddsTheStepToMovingRules()
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Bills", "Invoice", f("Receipts"))
                                            AddRule(rules, "News", "News", f("Newsletters")).Actions.Stop.Enabled = True
                                        End Sub)
        grid.RibbonButtonValidateStopActions.PerformClick()
        Assert.Equal({"1/7: " & NoStop}, Marks(grid))
        Assert.Equal("There was 1 rule found that lacked a Stop Processing More Rules action.  Would you like to have it fixed?", FixQuestion().lblViolationDescription.Text)

        FixQuestion().cmdYes.PerformClick()
        ' The fix is saved to the store, and the grid's actions text for row 1 is rebuilt with the
        ' stop clause.
        Assert.True(SavedRules().Item(1).Actions.Stop.Enabled)
        Assert.Equal("move the message to folder Receipts and stop processing more rules on this message", grid.grdRules(1, 7))
        Assert.Empty(Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>A sender that no longer resolves (saved) and a folder that went missing (after loading).</summary>
    <Fact> Public Sub FoldersAndContactsMarksBrokenRulesAndClearRemovesTheMarks()
        ' The third rule's From recipient cannot be resolved; it is saved that way, so the check
        ' sees it on loading.
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Bills", "Invoice", f("Receipts"))
                                            AddRule(rules, "Travel", "Trip", f("Receipts"))
                                            AddRule(rules, "Old friend", "Hello", f("Receipts")).Conditions.From.Recipients.Add("Nobody Known")
                                            rules.Item(3).Conditions.From.Enabled = True
                                        End Sub)
        ' Clears the folder only in the grid's own loaded rules (private field m_olRules), so the
        ' saved Travel rule keeps its folder and just the grid's copy looks broken.
        Field(Of Outlook.Rules)(grid, "m_olRules").Item(2).Actions.MoveToFolder.Folder = Nothing
        Dim shown As New List(Of String)
        ' Records each modal box and answers it with OK; the summary must be the only modal dialog
        ' this check shows.
        Using Answering("OK", shown)
            grid.RibbonButtonValidateFoldersAndContacts.PerformClick()
        End Using
        Assert.Equal({"There were 2 invalid rules found."}, shown)
        ' The folder fault is marked on the actions column (7), the recipient fault on the
        ' conditions column (6); Marks sorts by order number, so row 2 comes first.
        Assert.Equal({"2/7: Invalid folder", "3/6: Could not resolve the recipients"}, Marks(grid))

        ' Clear must take away every mark, whichever check set it.
        grid.RibbonButtonValidateClear.PerformClick()
        Assert.Empty(Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>
    ''' Invoices (1) and Orders move to Receipts, News to Newsletters, so only the first and third
    ''' can be merged.
    ''' </summary>
    <Fact> Public Sub ConsolidationFixMergesConditionsOfRulesWithTheSameActions()
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Invoices (1)", "Invoice", f("Receipts"))
                                            AddRule(rules, "News", "News", f("Newsletters"))
                                            AddRule(rules, "Orders", "Order", f("Receipts"))
                                        End Sub)
        grid.RibbonButtonValidateConsolidation.PerformClick()
        Assert.Equal({"1/1: This rule can be consolidated with the one in row 3"}, Marks(grid))
        Assert.Equal("There was 1 rule found that could be consolidated.  Would you like to consolidate it?", FixQuestion().lblViolationDescription.Text)

        FixQuestion().cmdYes.PerformClick()
        ' The merged rule loses its " (1)" and takes the other rule's subject words.
        Assert.Equal({"Invoices", "News"}, SavedNames())
        ' Subject.Text comes back as an Object, hence the cast; the kept rule's word comes first
        ' and the merged rule's word follows it.
        Assert.Equal({"Invoice", "Order"}, CType(SavedRules().Item(1).Conditions.Subject.Text, String()))
        Assert.Empty(Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>No means no fix: the rules stay as saved and the marks stay on.</summary>
    <Fact> Public Sub AnsweringNoChangesNothing()
        ' OpenGrid seeds through Seed, whose rules move mail without stopping, so both rows get
        ' the NoStop mark.
        Dim grid As frmGridRules = OpenGrid("Bills", "Travel")
        grid.RibbonButtonValidateStopActions.PerformClick()
        ' No closes the question without saving anything and leaves the marks in place.
        FixQuestion().cmdNo.PerformClick()
        Assert.Null(FixQuestion())
        Assert.False(SavedRules().Item(1).Actions.Stop.Enabled)
        Assert.Equal({"1/7: " & NoStop, "2/7: " & NoStop}, Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>What each button says when it finds nothing, and that none runs over unsaved changes.</summary>
    <Fact> Public Sub ButtonsSayWhenNothingIsFoundAndRefuseUnsavedChanges()
        ' Every rule has its own name, subject and folder, and each already stops, so no check has
        ' anything to report.
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Bills", "Invoice", f("Receipts")).Actions.Stop.Enabled = True
                                            AddRule(rules, "News", "News", f("Newsletters")).Actions.Stop.Enabled = True
                                        End Sub)
        Dim shown As New List(Of String)
        Using Answering("OK", shown)
            ' The five expected messages follow the button order that PressEveryCheck uses.
            PressEveryCheck(grid)
            Assert.Equal({"There were no rules with duplicate names found.", "There were no duplicate rules found.",
                          "There were no rules found with a Move action and without a Stop Processing More Rules action.",
                          "There were no invalid rules found.", "There were no rules that could be consolidated found."}, shown)
            Assert.Null(FixQuestion())

            ' Moving a row leaves unsaved changes in the grid, so the next check must refuse to
            ' run.
            grid.grdRules.Row = 2
            grid.RibbonButtonMoveUp.PerformClick()
            grid.RibbonButtonValidateStopActions.PerformClick()
            Assert.Equal("You must Save All Rules before performing this action.", shown.Last())
        End Using
        ' The refused check must not add any marks.
        Assert.Empty(Marks(grid))
        Shut(grid)
    End Sub

    ''' <summary>
    ''' Harmless rules the checks must take in their stride: a rule without actions, and one named
    ''' like the grid's Name column header that sorts first.
    ''' </summary>
    <Fact> Public Sub HarmlessRulesPassEveryCheck()
        ' Name is the same as the grid's Name column header, Travel moves to Inbox\Projects\Alpha,
        ' and Watch has a subject condition but no actions.
        Dim grid As frmGridRules = Open(Sub(rules, f)
                                            AddRule(rules, "Name", "Invoice", f("Receipts")).Actions.Stop.Enabled = True
                                            AddRule(rules, "Travel", "Trip", f("Alpha")).Actions.Stop.Enabled = True
                                            Dim r As Outlook.Rule = rules.Create("Watch", Outlook.OlRuleType.olRuleReceive)
                                            r.Conditions.Subject.Text = {"Alert"}
                                            r.Conditions.Subject.Enabled = True
                                        End Sub)
        Dim shown As New List(Of String)
        Using Answering("OK", shown)
            PressEveryCheck(grid)
        End Using
        ' Five messages, one from each check, and none may be an error report.
        Assert.Equal(5, shown.Count)
        Assert.DoesNotContain(shown, Function(s) s.StartsWith("Error occurred"))
        Assert.Empty(Marks(grid))
        Shut(grid)
    End Sub
#End Region

#Region "The checks they rest on"
    ''' <summary>
    ''' Each Check result reads "verdict group description"; for example, a rule with no folder
    ''' gives "True 2 Invalid folder".
    ''' </summary>
    <Fact> Public Sub InvalidNamesWhatARuleLacks()
        Fresh()
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        Dim receipts As Outlook.Folder = Folder(ns, "Receipts")

        ' Passing Nothing leaves the Move action enabled but without a folder.
        Dim noFolder As Outlook.Rule = AddRule(rules, "No folder", "Invoice", Nothing)
        Dim noText As Outlook.Rule = AddRule(rules, "No text", "Invoice", receipts)
        ' The subject condition stays enabled but has no words.
        noText.Conditions.Subject.Text = Nothing
        Dim noConditions As Outlook.Rule = AddRule(rules, "Everything", "Invoice", receipts)
        ' Turning off the only condition leaves a rule that would apply to every mail, which is
        ' reported as group 1.
        noConditions.Conditions.Subject.Enabled = False
        Dim noActions As Outlook.Rule = AddRule(rules, "Watch", "Invoice", receipts)
        ' A rule with no enabled action is not invalid.
        noActions.Actions.MoveToFolder.Enabled = False
        ' "Red" is no category, though "Red Category" is.
        Dim redTag As Outlook.Rule = AddRule(rules, "Tagged", "Invoice", receipts)
        ' One category that exists and one that does not; the second is enough to mark the rule
        ' invalid.
        redTag.Actions.AssignToCategory.Categories = {"Red Category", "Red"}
        redTag.Actions.AssignToCategory.Enabled = True

        ' The check of a rule that cannot be turned on reports it in a message box.
        Using Answerer.Clicking("OK")
            Assert.Equal("True 2 Invalid folder", Check(noFolder))
            Assert.Equal("True 3 Rule does not have all options set. Edit this rule to set the options.", Check(noText))
            Assert.Equal("True 1 Warning: This rule has no conditions, so it will apply to ALL emails. Is this what you intended?", Check(noConditions))
            ' Only "False 0" is compared, since nothing is required of the description of a valid
            ' rule.
            Assert.Equal("False 0", Check(noActions).Substring(0, 7))
            Assert.StartsWith("True 2 There is no", Check(redTag))
            Assert.Equal("False 0", Check(AddRule(rules, "Bills", "Invoice", receipts)).Substring(0, 7))
        End Using
    End Sub

    ''' <summary>
    ''' Conditions count as identical when the same kinds are enabled, whatever their words or the
    ''' rules' folders.
    ''' </summary>
    <Fact> Public Sub ConditionsAreIdenticalWhenTheirKindsMatch()
        Fresh()
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        Dim bills As New CPowerRule(AddRule(rules, "Bills", "Invoice", Folder(ns, "Receipts")))

        ' Bills and Orders both use only a subject condition, with different words and folders,
        ' and still count as identical.
        Assert.True(bills.AreConditionsIdentical(AddRule(rules, "Orders", "Order", Folder(ns, "Beta")).Conditions))
        Dim body As Outlook.Rule = AddRule(rules, "Body", "Invoice", Nothing)
        body.Conditions.Subject.Enabled = False
        body.Conditions.Body.Text = {"Invoice"}
        body.Conditions.Body.Enabled = True
        Assert.False(bills.AreConditionsIdentical(body.Conditions))
        ' More keeps the subject condition from AddRule and adds a body condition, so one extra
        ' kind is enough to break the match.
        Dim more As Outlook.Rule = AddRule(rules, "More", "Invoice", Nothing)
        more.Conditions.Body.Text = {"Invoice"}
        more.Conditions.Body.Enabled = True
        Assert.False(bills.AreConditionsIdentical(more.Conditions))
    End Sub

    ''' <summary>
    ''' Old friend is saved with a From recipient that cannot be resolved, which makes it the only
    ''' invalid rule.
    ''' </summary>
    <Fact> Public Sub CleanerDeletesInvalidRulesAfterBackingThemUp()
        Fresh()
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        AddRule(rules, "Bills", "Invoice", Folder(ns, "Receipts"))
        Dim gone As Outlook.Rule = AddRule(rules, "Old friend", "Hello", Folder(ns, "Receipts"))
        gone.Conditions.From.Recipients.Add("Nobody Known")
        gone.Conditions.From.Enabled = True
        AddRule(rules, "Travel", "Trip", Folder(ns, "Receipts"))
        rules.Save()
        ' The backup sits in the app data folder and is named after today's date.
        Dim backup As String = CYSUtil.YSUtil_GetAppDataFolder() & "Deleted Rules - " & Today.ToString("yyyy-MM-dd") & ".xml"

        ' A backup that cannot be written keeps the rule.
        Directory.CreateDirectory(backup)
        ' Answers the error box the failed backup brings up with OK.
        Using Answerer.Clicking("OK")
            Call New CRulesCleaner().DeleteInvalidRules(New OutlookStandIn.Application().GetNamespace("MAPI"))
        End Using
        Assert.Equal({"Bills", "Old friend", "Travel"}, SavedNames())
        Directory.Delete(backup)

        ' With the path free again, the backup is written before the rule is deleted.
        Call New CRulesCleaner().DeleteInvalidRules(New OutlookStandIn.Application().GetNamespace("MAPI"))
        Assert.Equal({"Bills", "Travel"}, SavedNames())
        ' The backup's root is DeletedRules, with one Rule element (holding a Name element) for
        ' each deleted rule.
        Dim deleted As XElement = XDocument.Load(backup).Root
        Assert.Equal("DeletedRules", deleted.Name.LocalName)
        Assert.Equal({"Old friend"}, deleted.<Rule>.Select(Function(r) r.<Name>.Value))
        ' The log names the rule by its 1-based position and gives the same reason that Invalid
        ' reports.
        Assert.Contains("Deleting rule 2: Old friend; Reason: Could not resolve the recipients", LogText())

        ' Nothing invalid left: nothing is removed and no backup written.
        File.Delete(backup)
        ' A third run finds nothing invalid, so it must neither delete a rule nor create the
        ' backup file.
        Call New CRulesCleaner().DeleteInvalidRules(New OutlookStandIn.Application().GetNamespace("MAPI"))
        Assert.Equal({"Bills", "Travel"}, SavedNames())
        Assert.False(File.Exists(backup))
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>A fresh mailbox whose rules seed makes (f finds a folder under the Inbox), saved, and the grid open on it.</summary>
    Private Shared Function Open(seed As Action(Of Outlook.Rules, Func(Of String, Outlook.Folder))) As frmGridRules
        ' Open clears the earlier test's state first, and saves the seeded rules before the module
        ' loads them.
        Fresh()
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        seed(rules, Function(name) Folder(ns, name))
        rules.Save()
        Dim explorer As Host.ExplorerWindow = Nothing
        StartModule(explorer)
        Return PressButton(explorer)
    End Function

    ''' <summary>
    ''' Alpha and Beta sit under Inbox\Projects; every other name is looked up directly under Inbox.
    ''' </summary>
    Private Shared Function Folder(ns As Outlook.NameSpace, name As String) As Outlook.Folder
        Dim inbox As Outlook.MAPIFolder = ns.Folders.Item(Mailbox).Folders.Item("Inbox")
        If name = "Alpha" OrElse name = "Beta" Then inbox = inbox.Folders.Item("Projects")
        ' Item returns a MAPIFolder; the cast gives the Folder type that AddRule and the rule
        ' actions take.
        Return CType(inbox.Folders.Item(name), Outlook.Folder)
    End Function

    ''' <summary>A receive rule: subject contains subject, move to folder.</summary>
    Private Shared Function AddRule(rules As Outlook.Rules, name As String, subject As String, folder As Outlook.Folder) As Outlook.Rule
        ' The rule is only created here; the caller must call rules.Save for it to reach the
        ' store.
        Dim r As Outlook.Rule = rules.Create(name, Outlook.OlRuleType.olRuleReceive)
        r.Conditions.Subject.Text = {subject}
        r.Conditions.Subject.Enabled = True
        r.Actions.MoveToFolder.Folder = folder
        r.Actions.MoveToFolder.Enabled = True
        Return r
    End Function

    ''' <summary>CPowerRule.Invalid's verdict, group (InvalidACE) and description.</summary>
    Private Shared Function Check(rule As Outlook.Rule) As String
        Dim p As New CPowerRule(rule)
        ' Trim drops the trailing space when there is no description: "False", "0" and "" give
        ' "False 0 ", which is returned as "False 0".
        Return (p.Invalid() & " " & p.InvalidACE() & " " & p.InvalidDescription()).Trim()
    End Function

    ''' <summary>Every error mark the grid shows, as "order/column: text" (the stand-in's error tip text; column 0 is fixed).</summary>
    Private Shared Function Marks(grid As frmGridRules) As String()
        ' Reads the grid's error marks by calling its private CellErrorText method through
        ' reflection.
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid = grid.grdRules
        Dim cellError As MethodInfo = g.GetType().GetMethod("CellErrorText", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim found As New List(Of String)
        For row As Integer = g.Rows.Fixed To g.Rows.Count - 1
            For col As Integer = 1 To g.Cols.Count - 1
                ' CellErrorText takes a zero-based data row and column, so grid row Fixed and
                ' column 1 become (0, 0); fixed column 0 is never read.
                Dim text As String = CStr(cellError.Invoke(g, New Object() {row - g.Rows.Fixed, col - 1}))
                ' Each mark is keyed by the Order cell (column 1), not by the grid position, so
                ' the results still match on a sorted grid.
                If text <> "" Then found.Add(g(row, 1).ToString() & "/" & col & ": " & text)
            Next
        Next
        ' Sorting makes the result independent of scan order, so the tests can compare whole
        ' arrays.
        found.Sort()
        Return found.ToArray()
    End Function

    ''' <summary>Closes the grid, answering No should it ask to save rules left unsaved.</summary>
    Private Shared Sub Shut(grid As frmGridRules)
        ' The No answer is used only if closing asks to save; Dispose rethrows any failure to
        ' answer.
        Using Answerer.Clicking("No")
            grid.Close()
        End Using
    End Sub

    Private Shared Sub PressEveryCheck(grid As frmGridRules)
        ' The order of these buttons sets the order of the messages the tests expect.
        For Each b As C1.Win.Ribbon.RibbonButton In {grid.RibbonButtonValidateRuleNames, grid.RibbonButtonValidateDuplicates, grid.RibbonButtonValidateStopActions,
                                                      grid.RibbonButtonValidateFoldersAndContacts, grid.RibbonButtonValidateConsolidation}
            b.PerformClick()
        Next
    End Sub

    ''' <summary>The open (modeless) question that offers the fix, or Nothing.</summary>
    Private Shared Function FixQuestion() As frmFixWanted
        ' SingleOrDefault returns Nothing when no question is open and throws if two are.
        Return Application.OpenForms.OfType(Of frmFixWanted)().SingleOrDefault()
    End Function
#End Region

End Class
