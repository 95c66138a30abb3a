Imports System.Reflection
Imports PowerRulesManager
Imports PowerRulesManager.PowerRulesManagerShared
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>Adding and editing a rule in frmRuleEdit, and the CPowerRule parts they rest on.</summary>
Public Class RuleEditTests

#Region " Driving frmRuleEdit as a user does "

    ''' <summary>Texts of the message boxes answered by Said.</summary>
    Private m_said As String = ""

    ''' <summary>Answers a message box with OK (or Yes), keeping its text in m_said.</summary>
    Private Sub Said(f As Form)
        ' Each text goes on its own line. m_said is an instance field, and xUnit creates a new
        ' instance for each test, so it starts empty every time.
        m_said &= Answerer.Said(f) & vbLf
        ' The & accelerator marks are removed before comparing, so a button shown as &Yes still
        ' matches.
        Dim b As Button = Answerer.AllControls(f).OfType(Of Button)().FirstOrDefault(Function(x) {"OK", "Yes"}.Contains(x.Text.Replace("&", "")))
        ' A box with neither an OK nor a Yes button is closed instead, so answering never holds up
        ' the test.
        If b IsNot Nothing Then b.PerformClick() Else f.Close()
    End Sub

    ''' <summary>The rule editor the grid has just shown.</summary>
    Private Shared Function Editor() As frmRuleEdit
        ' DoEvents lets the form the grid has just shown finish opening; Last takes the editor
        ' opened most recently.
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of frmRuleEdit)().Last()
    End Function

    ''' <summary>Opens the editor on a new rule, answering the rule type dialog with Ok.</summary>
    Private Shared Function AddRule(grid As frmGridRules) As frmRuleEdit
        ' The rule type dialog is answered with Ok; Editor runs while the Answerer is still in
        ' force, and the Using disposes it on return.
        Using a As New Answerer(Sub(f) Answerer.Click(f, "Ok"))
            grid.RibbonButtonAdd.PerformClick()
            Return Editor()
        End Using
    End Function

    ''' <summary>Presses the editor's toolbar button with the given text (a C1Command link).</summary>
    Private Shared Sub Command(f As frmRuleEdit, text As String)
        ' Toolbar items are matched by their exact text, and Single fails if the command is
        ' missing or appears twice; DoEvents lets the command's window work finish.
        f.C1ToolBar1.Items.Cast(Of ToolStripItem)().Single(Function(b) b.Text = text).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Presses an Insert command and ticks the picker's lines that start with the given words.</summary>
    Private Shared Sub Insert(f As frmRuleEdit, what As String, ParamArray lines() As String)
        Using a As New Answerer(Sub(d) Pick(d, lines))
            ' what completes the command's text, as in Insert Condition or Insert Action.
            Command(f, "Insert " & what)
        End Using
    End Sub

    Private Shared Sub Pick(f As Form, lines() As String)
        Dim clb As CheckedListBox = Answerer.AllControls(f).OfType(Of CheckedListBox)().Single()
        For Each l As String In lines
            ' Items are matched by the start of their text, and the first match is taken; for
            ' example, the subject contains picks the subject condition.
            Dim i As Integer = clb.Items.Cast(Of Object)().ToList().FindIndex(Function(x) x.ToString().StartsWith(l))
            ' A line that is not found cancels the picker instead of confirming it with only some
            ' of the lines ticked.
            If i < 0 Then Answerer.Click(f, "Cancel") : Return
            clb.SetItemChecked(i, True)
        Next
        Answerer.Click(f, "Ok")
    End Sub

    Private Shared Function Links(f As frmRuleEdit) As List(Of RichTextBoxEx.CustomLinkInfo)
        ' m_links is the description box's private list of links, read through Field; each entry
        ' holds a Hyperlink target and a character Position.
        Return Field(Of List(Of RichTextBoxEx.CustomLinkInfo))(f.rtfExRuleAsText, "m_links")
    End Function

    ''' <summary>Clicks with the mouse on the description's link whose target contains target.</summary>
    Private Shared Sub ClickLink(f As frmRuleEdit, target As String)
        ' The click lands one character past the start of the first link whose target contains
        ' target, so it falls inside the link; for example, olConditionSubject::New matches a
        ' subject condition that has no words yet.
        ClickAt(f, Links(f).First(Function(l) l.Hyperlink.Contains(target)).Position + 1)
    End Sub

    ''' <summary>A left click on the given character of the description (caret moves there, then MouseUp).</summary>
    Private Shared Sub ClickAt(f As frmRuleEdit, index As Integer)
        Dim box As RichTextBoxEx.RichTextBoxEx = f.rtfExRuleAsText
        ' Moving the caret first puts the selection where a real click would; the character's
        ' position then gives the mouse point.
        box.rtb.Select(index, 0)
        box.rtb.ScrollToCaret()
        Dim p As Point = box.rtb.GetPositionFromCharIndex(index)
        ' The point is moved 1 right and 2 down so that it falls inside the character rather than
        ' on its edge.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, p.X + 1, p.Y + 2, 0)
        ' OnMouseUp is protected, so it is raised through reflection on the inner rich text box,
        ' where the description reacts to clicks.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box.rtb, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Puts the caret on the description's line that contains text and presses Delete Selected Line.</summary>
    Private Shared Sub DeleteLine(f As frmRuleEdit, text As String)
        ' IndexOf finds the first occurrence, so the text given should appear only once in the
        ' description.
        ClickAt(f, f.rtfExRuleAsText.Text.IndexOf(text))
        Command(f, "Delete Selected Line")
    End Sub

    ''' <summary>Types the words into frmInputText and clicks Ok.</summary>
    Private Shared Sub TypeWords(f As Form, ParamArray words() As String)
        ' The dialog has to be frmInputText; any other form fails the cast.
        Dim d As frmInputText = CType(f, frmInputText)
        For Each w As String In words
            d.txtWord.Text = w
            ' Each word is added to the list in turn, and OK then confirms them all.
            d.cmdAdd.PerformClick()
        Next
        d.cmdOK.PerformClick()
    End Sub

    ''' <summary>Clicks the link to target and enters the words in frmInputText.</summary>
    Private Shared Sub EnterWords(f As frmRuleEdit, target As String, ParamArray words() As String)
        Using a As New Answerer(Sub(d) TypeWords(d, words))
            ClickLink(f, target)
        End Using
    End Sub

    ''' <summary>Chooses the folder with the given path below the mailbox in the folder picker.</summary>
    Private Shared Sub PickFolder(f As Form, ParamArray path() As String)
        Dim tree As TreeView = Answerer.AllControls(f).OfType(Of TreeView)().Single()
        ' The walk starts at the mailbox's top node and goes down by exact node text, for example
        ' Inbox and then Receipts.
        Dim node As TreeNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Mailbox)
        For Each p As String In path
            node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = p)
        Next
        ' Selecting the node makes the choice, and OK confirms it.
        tree.SelectedNode = node
        Answerer.Click(f, "OK")
    End Sub

    ''' <summary>Selects the named rule's row and presses Edit.</summary>
    Private Shared Function EditRule(grid As frmGridRules, name As String) As frmRuleEdit
        ' Setting Row selects the rule that the Edit button acts on.
        grid.grdRules.Row = RowOf(grid, name)
        grid.RibbonButtonEdit.PerformClick()
        Return Editor()
    End Function

    Private Shared Function RuleNamed(grid As frmGridRules, name As String) As Outlook.Rule
        ' m_olRules is the grid's private collection of rules, holding edits not yet saved. Item
        ' counts from 1, so the range starts at 1; SingleOrDefault returns Nothing when no rule
        ' has the name and fails if two do.
        Dim rules As Outlook.Rules = Field(Of Outlook.Rules)(grid, "m_olRules")
        Return Enumerable.Range(1, rules.Count).Select(Function(i) rules.Item(i)).SingleOrDefault(Function(r) r.Name = name)
    End Function

#End Region

#Region " Add rule "

    <Fact> Public Sub AddRuleThroughPickersAndLinks()
        Dim grid As frmGridRules = OpenGrid("Alpha")
        Dim ed As frmRuleEdit = AddRule(grid)
        ' The Ok answer to the type dialog gives a rule that runs when a message is received.
        Assert.StartsWith("When a message is received", ed.rtfExRuleAsText.Text)
        ' Each insert adds its element with the placeholder New instead of a value.
        Insert(ed, "Condition", "the subject contains")
        Insert(ed, "Action", "move the message to")
        ' OK is refused while a value is still "New".
        Using a As New Answerer(AddressOf Said)
            ed.cmdOK.PerformClick()
        End Using
        Assert.Contains("must still be specified", m_said)
        Assert.True(ed.Visible)
        ' The subject link still points at New, and entering invoice replaces the placeholder.
        EnterWords(ed, "olConditionSubject::New", "invoice")
        Using a As New Answerer(Sub(f) PickFolder(f, "Inbox", "Receipts"))
            ClickLink(ed, "olRuleActionMoveToFolder::New")
        End Using
        ' The description is compared without carriage returns or surrounding white space, with
        ' each element on its own line.
        Assert.Equal("When a message is received, " & vbLf & "if the subject contains 'invoice'" & vbLf & "then move the message to Receipts",
                     ed.rtfExRuleAsText.Text.Replace(vbCr, "").Trim())
        ed.txtName.Text = "Invoices"
        ed.cmdOK.PerformClick()
        Application.DoEvents()
        Assert.False(ed.Visible)
        ' RowOf above 0 means a data row exists, since row 0 is the header.
        Assert.True(RowOf(grid, "Invoices") > 0)
        grid.RibbonButtonSaveAll.PerformClick()
        Dim saved As Outlook.Rule = SavedRules().Item("Invoices")
        Assert.Equal({"invoice"}, saved.Conditions.Subject.Text)
        Assert.Equal("Receipts", saved.Actions.MoveToFolder.Folder.Name)
        ' ExecutionOrder 2 puts the new rule after Alpha.
        Assert.Equal(2, saved.ExecutionOrder)
        grid.Close()
    End Sub

    ''' <summary>Cancel on a new rule removes the rule it created, not a user's rule that has the same name.</summary>
    <Fact> Public Sub AddRuleCancelledLeavesTheRulesAsTheyWere()
        Dim grid As frmGridRules = OpenGrid("Rule 2")
        ' Cancelling the rule type creates nothing.
        Using a = Answerer.Clicking("Cancel")
            ' Cancel is clicked on the rule type dialog, and DoEvents gives any editor the chance
            ' to appear before the check.
            grid.RibbonButtonAdd.PerformClick()
            Application.DoEvents()
        End Using
        Assert.DoesNotContain(Application.OpenForms.OfType(Of frmRuleEdit)(), Function(f) f.Visible)
        ' The new rule is named "Rule 2" too (one rule + 1); Cancel must remove it, not the user's rule.
        Dim ed As frmRuleEdit = AddRule(grid)
        Assert.Equal("Rule 2", ed.txtName.Text)
        ed.cmdCancel.PerformClick()
        ' These are the grid's rules in memory, read before any save.
        Dim rules As Outlook.Rules = Field(Of Outlook.Rules)(grid, "m_olRules")
        Assert.Equal(1, rules.Count)
        ' The seeded rule's subject holds its own name, which tells the user's Rule 2 apart from
        ' the new rule, which had no condition.
        Assert.Equal({"Rule 2"}, rules.Item(1).Conditions.Subject.Text)
        ' Save All stays disabled because adding a rule and then cancelling leaves nothing
        ' unsaved.
        Assert.False(grid.RibbonButtonSaveAll.Enabled)
        grid.Close()
    End Sub

    ''' <summary>Harmless mistakes the editor checks: no action, an empty word, an empty name.</summary>
    <Fact> Public Sub EditorRefusesIncompleteInput()
        Dim grid As frmGridRules = OpenGrid("Alpha")
        Dim ed As frmRuleEdit = AddRule(grid)
        ' The rule has a condition but no action, so OK must be refused.
        Insert(ed, "Condition", "the message has an attachment")
        Using a As New Answerer(AddressOf Said)
            ed.cmdOK.PerformClick()
        End Using
        Assert.Contains("needs at least one action", m_said)
        ' Cancel drops the new rule before the existing one is edited.
        ed.cmdCancel.PerformClick()
        ed = EditRule(grid, "Alpha")
        ' OK on frmInputText with no word: refused with a message, then the user cancels; nothing changes.
        Using a As New Answerer(Sub(f)
                                    If TypeOf f Is frmInputText Then
                                        CType(f, frmInputText).lstWords.Items.Clear()
                                        ' BeginInvoke posts the clicks to run once the dialog is
                                        ' up and processing messages. OK with the word list
                                        ' emptied is refused, and since the dialog then stays
                                        ' visible, it is cancelled.
                                        f.BeginInvoke(Sub()
                                                          CType(f, frmInputText).cmdOK.PerformClick()
                                                          If f.Visible Then Answerer.Click(f, "Cancel")
                                                      End Sub)
                                    Else
                                        Said(f)
                                    End If
                                End Sub)
            ClickLink(ed, "olConditionSubject::")
        End Using
        Assert.Contains("Enter at least one word", m_said)
        ' The rule keeps its subject word.
        Assert.Equal({"Alpha"}, RuleNamed(grid, "Alpha").Conditions.Subject.Text)
        ' Nothing changed, so the editor's OK button stays disabled.
        Assert.False(ed.cmdOK.Enabled)
        ' An empty name is not written: the rule keeps its name.
        ed.txtName.Text = ""
        ed.cmdOK.PerformClick()
        Application.DoEvents()
        grid.RibbonButtonSaveAll.PerformClick()
        ' The saved rule keeps the name Alpha.
        Assert.Equal("Alpha", SavedRules().Item(1).Name)
        grid.Close()
    End Sub

#End Region

#Region " Edit rule "

    <Fact> Public Sub EditRuleChangesValuesAndInsertsException()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta")
        grid.grdRules.Row = RowOf(grid, "Beta")
        ' OnDoubleClick is protected, so it is raised through reflection on the grid; it opens the
        ' editor on the selected row, as Edit does.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid.grdRules, {EventArgs.Empty})
        Dim ed As frmRuleEdit = Editor()
        Assert.Equal("Beta", ed.txtName.Text)
        ' This is the link of an existing subject condition; a word entered there is added to the
        ' words already held, as the saved Beta, gamma shows.
        EnterWords(ed, "olConditionSubject::", "gamma")
        Insert(ed, "Exception", "subject contains")
        ' The inserted exception's link carries the Exception prefix and the New placeholder.
        EnterWords(ed, "Exception::Text::olConditionSubject::New", "draft")
        Assert.Contains("except if subject contains 'draft'", ed.rtfExRuleAsText.Text)
        ed.cmdOK.PerformClick()
        Application.DoEvents()
        grid.RibbonButtonSaveAll.PerformClick()
        Dim saved As Outlook.Rule = SavedRules().Item("Beta")
        Assert.Equal({"Beta", "gamma"}, saved.Conditions.Subject.Text)
        Assert.True(saved.Exceptions.Subject.Enabled)
        Assert.Equal({"draft"}, saved.Exceptions.Subject.Text)
        ' Alpha was not edited and keeps its subject.
        Assert.Equal({"Alpha"}, SavedRules().Item("Alpha").Conditions.Subject.Text)
        grid.Close()
    End Sub

    <Fact> Public Sub EditRuleCancelRestoresIt()
        Dim grid As frmGridRules = OpenGrid("Alpha")
        ' XMLText takes a snapshot of the rule before editing, so the state after Cancel can be
        ' checked against it.
        Dim before As String = New CPowerRule(RuleNamed(grid, "Alpha")).XMLText()
        Dim ed As frmRuleEdit = EditRule(grid, "Alpha")
        EnterWords(ed, "olConditionSubject::", "changed")
        ' A delete action is inserted, then the move action's line is removed, so the edit both
        ' adds and removes parts.
        Insert(ed, "Action", "delete the message")
        DeleteLine(ed, "move the message")
        Assert.DoesNotContain("move the message", ed.rtfExRuleAsText.Text)
        Assert.Contains("delete the message", ed.rtfExRuleAsText.Text)
        ed.cmdCancel.PerformClick()
        Dim rule As Outlook.Rule = RuleNamed(grid, "Alpha")
        ' Cancel puts the rule back as it was: the XML matches, and each changed part is restored.
        Assert.Equal(before, New CPowerRule(rule).XMLText())
        Assert.Equal({"Alpha"}, rule.Conditions.Subject.Text)
        Assert.True(rule.Actions.MoveToFolder.Enabled)
        Assert.False(rule.Actions.Delete.Enabled)
        ' Nothing is left unsaved after the cancelled edit.
        Assert.False(grid.RibbonButtonSaveAll.Enabled)
        grid.Close()
    End Sub

#End Region

#Region " CPowerRule: rendering and line numbers "

    ''' <summary>A rule with two conditions, two actions and two exceptions, as Outlook would hold it.</summary>
    Private Shared Function FullRule() As Outlook.Rule
        ' Seed gives the rule a subject condition holding its name and a move to Receipts, as the
        ' description below shows; the other parts are added here.
        Seed("Full")
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        ' The rule is read from the mailbox store's saved rules and changed directly.
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        Dim r As Outlook.Rule = rules.Item("Full")
        r.Conditions.Importance.Importance = Outlook.OlImportance.olImportanceHigh
        r.Conditions.Importance.Enabled = True
        r.Actions.Delete.Enabled = True
        r.Exceptions.Body.Text = {"urgent"}
        r.Exceptions.Body.Enabled = True
        r.Exceptions.HasAttachment.Enabled = True
        ' Save commits the added parts, so the module sees them when it loads.
        rules.Save()
        Return r
    End Function

    <Fact> Public Sub RuleDescriptionLinksEachValueToItsElement()
        Fresh()
        Dim r As Outlook.Rule = FullRule()
        Dim pr As New CPowerRule(r)
        Using box As New RichTextBoxEx.RichTextBoxEx
            ' RTFText fills the box with the description and its links, and returns True here.
            Assert.True(pr.RTFText(box))
            Dim targets As List(Of String) = Field(Of List(Of RichTextBoxEx.CustomLinkInfo))(box, "m_links").Select(Function(l) l.Hyperlink).ToList()
            ' Only values get links: the subject word, the importance level, the folder path and
            ' the body word. Delete and HasAttachment carry no value, so they have no link.
            Assert.Equal({"Condition::Text::olConditionSubject::'Full'",
                          "Condition::Importance::olConditionImportance::olImportanceHigh",
                          "Action::Folder::olRuleActionMoveToFolder::" & r.Actions.MoveToFolder.Folder.FolderPath,
                          "Exception::Text::olConditionBody::'urgent'"}, targets)
            ' There is one line per element: the rule type, the conditions joined by and, then the
            ' actions, then the exceptions.
            Assert.Equal("When a message is received, |if the subject contains 'Full' and |the message has High level of importance|" &
                         "then move the message to Receipts|and delete the message|except if body contains 'urgent'|and message has an attachment",
                         box.Text.Replace(vbCr, "").TrimEnd(ControlChars.Lf).Replace(vbLf, "|"))
        End Using
    End Sub

    <Fact> Public Sub DeleteLineTurnsOffTheElementOnThatLine()
        Fresh()
        ' The rule is saved before the module starts, so the grid loads it when it opens.
        FullRule()
        Dim explorer As Host.ExplorerWindow = Nothing
        StartModule(explorer)
        Dim grid As frmGridRules = PressButton(explorer)
        Dim ed As frmRuleEdit = EditRule(grid, "Full")
        ' Each call removes the element on the line that holds the text: the attachment exception,
        ' then the delete action, then the importance condition.
        DeleteLine(ed, "has an attachment")
        DeleteLine(ed, "delete the message")
        DeleteLine(ed, "importance")
        ' The first line (the rule type) holds nothing to delete.
        Using a As New Answerer(AddressOf Said)
            ' Deleting the rule type line shows no message and changes nothing.
            DeleteLine(ed, "When a message")
        End Using
        Assert.Equal("", m_said)
        Assert.Equal("When a message is received, |if the subject contains 'Full'|then move the message to Receipts|except if body contains 'urgent'",
                     ed.rtfExRuleAsText.Text.Replace(vbCr, "").TrimEnd(ControlChars.Lf).Replace(vbLf, "|"))
        ed.cmdOK.PerformClick()
        Application.DoEvents()
        grid.RibbonButtonSaveAll.PerformClick()
        Dim r As Outlook.Rule = SavedRules().Item("Full")
        ' In the saved rule, the deleted elements are disabled and the others stay enabled.
        Assert.True(r.Conditions.Subject.Enabled)
        Assert.False(r.Conditions.Importance.Enabled)
        Assert.True(r.Actions.MoveToFolder.Enabled)
        Assert.False(r.Actions.Delete.Enabled)
        Assert.True(r.Exceptions.Body.Enabled)
        Assert.False(r.Exceptions.HasAttachment.Enabled)
        grid.Close()
    End Sub

#End Region

End Class
