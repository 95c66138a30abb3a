Imports System.IO
Imports PowerRulesManager
Imports Xunit

''' <summary>Backup to XML (+ RWZ), restore from XML or RWZ; FailedRules.xml.</summary>
Public Class BackupRestoreTests

    ''' <summary>
    ''' Answers the file dialog with file (typed into its name box, then Save/Open), the restore
    ''' choice with choice, and every message box with OK, recording what each said.
    ''' </summary>
    Private Shared Function Answering(file As String, choice As String, said As List(Of String)) As Answerer
        ' The lambda gets each form f the Answerer passes it and records Answerer.Said(f) before
        ' acting on it, so every form that reaches it leaves an entry in said, which later asserts
        ' search and use as failure text.
        Return New Answerer(
            Sub(f)
                said.Add(Answerer.Said(f))
                ' The restore-type dialog is answered by clicking choice and then returns at once,
                ' so it is never also treated as a file dialog or a message box.
                If TypeOf f Is frmRestoreTypeWanted Then
                    Answerer.Click(f, choice)
                    Return
                End If
                ' A file dialog is recognised by its name box: a combo box called
                ' fileNameComboBox, or else any editable combo with DropDown style.
                Dim box As ComboBox = Answerer.AllControls(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.Name = "fileNameComboBox" OrElse c.DropDownStyle = ComboBoxStyle.DropDown)
                ' Ampersands are stripped before matching, so accelerator captions such as "&Save"
                ' and "&Open" both match; Save answers the backup dialog and Open answers the
                ' restore dialog.
                Dim go As Button = Answerer.AllControls(f).OfType(Of Button).FirstOrDefault(Function(b) {"Save", "Open"}.Contains(b.Text.Replace("&", "")))
                ' A form needs both the box and the button to count as a file dialog; a message
                ' box has neither, so it falls through to OK.
                If box IsNot Nothing AndAlso go IsNot Nothing Then
                    ' Putting the full path in the name box and clicking the button makes the
                    ' dialog return that path as the user's choice.
                    box.Text = file
                    go.PerformClick()
                Else
                    Answerer.Click(f, "OK")
                End If
            End Sub)
    End Function

    ''' <summary>
    ''' Each call creates a new empty directory under the temp path, named with a GUID in "N" format
    ''' (32 hex digits, no dashes), so one test never sees another's backups or FailedRules.xml.
    ''' </summary>
    Private Shared Function Folder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "t3-backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' A backup writes the XML and the RWZ where the user chose; restoring the XML
    ' with Replace puts the rules back (once each), with Add adds them after the existing ones.
    <Fact> Public Sub BackupThenRestoreReplacingOrAdding()
        ' The grid opens on Alpha and Beta, which are the names the later asserts expect after
        ' each restore.
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta")
        Dim dir As String = Folder()
        Dim xml As String = Path.Combine(dir, "MyRules.xml")
        Dim said As New List(Of String)
        ' A backup shows no restore-type dialog, so the choice is left empty.
        Using Answering(xml, "", said)
            grid.RibbonButtonBackup.PerformClick()
        End Using
        ' If the XML is missing, the failure message shows everything the dialogs said, joined
        ' with " | ".
        Assert.True(File.Exists(xml), String.Join(" | ", said))
        Dim written As String = File.ReadAllText(xml)
        Assert.Contains("<Name>Alpha</Name>", written)
        Assert.Contains("<Name>Beta</Name>", written)
        ' The RWZ is named after the chosen XML file: its base name plus "-ClientRulesOnly.rwz",
        ' in the same folder, so MyRules.xml gives MyRules-ClientRulesOnly.rwz.
        Assert.True(File.Exists(Path.Combine(dir, "MyRules-ClientRulesOnly.rwz")))
        ' Comparing with dir shows that SaveAsMRUPath holds the chosen folder, not the full file
        ' path.
        Assert.Equal(dir, GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), Section, "SaveAsMRUPath", ""))

        ' Gamma is added after the backup, so it is not in the XML, and Replace must drop it; the
        ' refresh reloads the grid before the restore.
        Seed("Gamma")
        grid.RibbonButtonRefresh.PerformClick()
        ' said is cleared so the assert below can only match the restore's messages, not the
        ' backup's.
        said.Clear()
        Using Answering(xml, "Replace existing rules", said)
            grid.RibbonButtonRestore.PerformClick()
        End Using
        ' Replace reports 2, one for each backed-up rule, and the saved list then holds each name
        ' exactly once, in backup order.
        Assert.Contains(said, Function(s) s.Contains("There were 2 rules successfully restored."))
        Assert.Equal({"Alpha", "Beta"}, SavedNames())
        ' The move-to-folder action is restored as a folder object, which is checked here by its
        ' name.
        Assert.Equal("Receipts", SavedRules().Item("Alpha").Actions.MoveToFolder.Folder.Name)

        Using Answering(xml, "Add to existing rules", said)
            grid.RibbonButtonRestore.PerformClick()
        End Using
        ' Add keeps the two existing rules and appends the two restored ones, so duplicate names
        ' are kept and the count becomes four.
        Assert.Equal({"Alpha", "Beta", "Alpha", "Beta"}, SavedNames())

        ' Cancel changes nothing.
        Using Answering(xml, "Cancel", said)
            ' Cancel on the restore-type dialog must leave the four rules from the Add untouched.
            grid.RibbonButtonRestore.PerformClick()
        End Using
        Assert.Equal(4, SavedRules().Count)
        grid.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one rule in the backup layout: an enabled receive rule with a subject condition equal
    ''' to name and a move-to-folder action with folderPath. Both values sit in CDATA, so they are
    ''' written exactly as given.
    ''' </summary>
    Private Shared Function RuleXml(name As String, folderPath As String) As String
        Return "<Rule><Enabled>True</Enabled><ExecutionOrder>1</ExecutionOrder><Name>" & name & "</Name><IsLocalRule>False</IsLocalRule>" &
               "<RuleType>olRuleReceive</RuleType><Conditions><ConditionSubject Enabled=""True""><ConditionSubjectData0><![CDATA[" & name &
               "]]></ConditionSubjectData0></ConditionSubject></Conditions><Actions><ActionMoveToFolder Enabled=""True""><ActionMoveToFolderData><![CDATA[" &
               folderPath & "]]></ActionMoveToFolderData></ActionMoveToFolder></Actions><Exceptions></Exceptions></Rule>"
    End Function

    ' A rule that cannot be restored goes to FailedRules.xml in the last used folder and
    ' the others are restored; a file that is not a rules backup is refused and, even with
    ' Replace chosen, the existing rules stay.
    <Fact> Public Sub FailedRulesAreWrittenAndOtherFilesRefused()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta")
        Dim dir As String = Folder()
        Dim xml As String = Path.Combine(dir, "Mixed.xml")
        ' The two rules differ only in name and folder path, so the path "Unknown" is what makes
        ' Lost the rule that is skipped while Kept is restored.
        File.WriteAllText(xml, "<?xml version=""1.0""?><Rules><FileVersion>4.0</FileVersion>" &
                          RuleXml("Kept", "\\Mailbox - Pat Example\Inbox\Receipts") &
                          RuleXml("Lost", "Unknown") & "</Rules>")
        Dim said As New List(Of String)
        ' Add is chosen so Alpha and Beta stay, and Kept is the only rule appended.
        Using Answering(xml, "Add to existing rules", said)
            grid.RibbonButtonRestore.PerformClick()
        End Using
        Assert.Contains(said, Function(s) s.Contains("There were 1 rules successfully restored.") AndAlso s.Contains("and 1 rules that were skipped."))
        Assert.Equal({"Alpha", "Beta", "Kept"}, SavedNames())
        ' FailedRules.xml is written to dir, the folder of the file just restored, and holds only
        ' the skipped rule.
        Dim failed As String = File.ReadAllText(Path.Combine(dir, "FailedRules.xml"))
        Assert.Contains("<Name>Lost</Name>", failed)
        Assert.DoesNotContain("<Name>Kept</Name>", failed)

        ' The file contains no XML at all, so it cannot be read as a rules backup.
        Dim notRules As String = Path.Combine(dir, "Notes.xml")
        File.WriteAllText(notRules, "just some notes, not rules")
        said.Clear()
        Using Answering(notRules, "Add to existing rules", said)
            grid.RibbonButtonRestore.PerformClick()
        End Using
        ' The refusal message is shown, and the asserted names show that no rule was added or
        ' removed.
        Assert.Contains(said, Function(s) s.Contains("Could not read the rules from this file."))
        Assert.Equal({"Alpha", "Beta", "Kept"}, SavedNames())
        grid.Dispose()
    End Sub

    ' Restoring the RWZ of a backup with Replace puts back the client rules.
    <Fact> Public Sub RestoresFromRwz()
        Dim grid As frmGridRules = OpenGrid("Alpha", "Beta")
        Dim dir As String = Folder()
        Dim said As New List(Of String)
        ' Backing up R.xml also writes R-ClientRulesOnly.rwz beside it, and that file is what gets
        ' restored below.
        Using Answering(Path.Combine(dir, "R.xml"), "", said)
            grid.RibbonButtonBackup.PerformClick()
        End Using
        Assert.True(File.Exists(Path.Combine(dir, "R-ClientRulesOnly.rwz")))
        ' Gamma exists only after the backup, so restoring the RWZ with Replace must remove it.
        Seed("Gamma")
        Using Answering(Path.Combine(dir, "R-ClientRulesOnly.rwz"), "Replace existing rules", said)
            grid.RibbonButtonRestore.PerformClick()
        End Using
        Assert.Equal({"Alpha", "Beta"}, SavedNames())
        ' No refresh is clicked here, yet grid cells (1, 3) and (2, 3) already show the restored
        ' names.
        Assert.Equal({"Alpha", "Beta"}, {CStr(grid.grdRules(1, 3)), CStr(grid.grdRules(2, 3))})
        grid.Dispose()
    End Sub

End Class

''' <summary>CPowerRule's XML backup and restore of each kind of condition, action and exception.</summary>
Public Class RuleXmlRoundTripTests

    ''' <summary>A rule of a fresh mailbox set up by fill, written as XML and restored into a new rule; both returned.</summary>
    Private Shared Sub RoundTrip(fill As Action(Of Microsoft.Office.Interop.Outlook.Rule, Microsoft.Office.Interop.Outlook.NameSpace),
                                 ByRef original As PowerRulesManagerShared.CPowerRule, ByRef restored As PowerRulesManagerShared.CPowerRule)
        ' Fresh() runs first so each round trip starts from the same mailbox state.
        Fresh()
        Dim ns As Microsoft.Office.Interop.Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Microsoft.Office.Interop.Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        ' fill sets what is under test on rule r and can use ns to look up folders, as the actions
        ' test does.
        Dim r As Microsoft.Office.Interop.Outlook.Rule = rules.Create("Many", Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive)
        fill(r, ns)
        ' original wraps r only after fill has run, so its XMLText includes everything fill set.
        original = New PowerRulesManagerShared.CPowerRule(r)
        ' copy is a second, blank receive rule in the same collection, so every restored field can
        ' only come from the XML.
        Dim copy As Microsoft.Office.Interop.Outlook.Rule = rules.Create("Copy", Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive)
        restored = New PowerRulesManagerShared.CPowerRule(copy)
        ' When RestoreFromXML returns False, LogText() supplies the failure message.
        Assert.True(restored.RestoreFromXML(original.XMLText), LogText())
        rules.Save()
    End Sub

    <Fact> Public Sub ConditionsSurviveBackupAndRestore()
        Dim original As PowerRulesManagerShared.CPowerRule = Nothing, restored As PowerRulesManagerShared.CPowerRule = Nothing
        RoundTrip(Sub(r, ns)
                      With r.Conditions
                          ' Subject takes two strings, so restoring it must keep a whole list and
                          ' not just its first element.
                          .Subject.Text = {"invoice", "bill"} : .Subject.Enabled = True
                          .Body.Text = {"urgent"} : .Body.Enabled = True
                          .MessageHeader.Text = {"X-Tag"} : .MessageHeader.Enabled = True
                          .CC.Enabled = True
                          .HasAttachment.Enabled = True
                          .FromRssFeed.FromRssFeed = {"Feed A", "Feed B"} : .FromRssFeed.Enabled = True
                          .Category.Categories = {"Red Category"} : .Category.Enabled = True
                          .Importance.Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh : .Importance.Enabled = True
                          .SenderAddress.Address = {"boss@example.com"} : .SenderAddress.Enabled = True
                          .FormName.FormName = {"IPM.Note.Expense"} : .FormName.Enabled = True
                      End With
                  End Sub, original, restored)
        Dim xml As String = original.ConditionsAsXML()
        ' "System.String[]" is what ToString of a String() yields, so its absence shows that array
        ' conditions were written element by element.
        Assert.DoesNotContain("System.String[]", xml)
        Assert.Contains("Feed A", xml)
        ' Equal XML checks every condition at once; the asserts below also check CC, an unset
        ' condition staying off, feed order and Importance directly on the objects.
        Assert.Equal(xml, restored.ConditionsAsXML())
        With restored.Conditions
            Assert.True(.CC.Enabled)
            Assert.False(.MeetingInviteOrUpdate.Enabled)
            Assert.Equal({"Feed A", "Feed B"}, CType(.FromRssFeed.FromRssFeed, String()))
            Assert.Equal(Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh, .Importance.Importance)
        End With
    End Sub

    <Fact> Public Sub ActionsSurviveBackupAndRestore()
        Dim original As PowerRulesManagerShared.CPowerRule = Nothing, restored As PowerRulesManagerShared.CPowerRule = Nothing
        RoundTrip(Sub(r, ns)
                      r.Conditions.Subject.Text = {"x"} : r.Conditions.Subject.Enabled = True
                      With r.Actions
                          ' The CopyToFolder target is found through ns under the mailbox's Inbox,
                          ' and the assert below expects the XML to contain "Newsletters".
                          .CopyToFolder.Folder = ns.Folders.Item(Mailbox).Folders.Item("Inbox").Folders.Item("Newsletters") : .CopyToFolder.Enabled = True
                          .AssignToCategory.Categories = {"Blue Category", "Green Category"} : .AssignToCategory.Enabled = True
                          ' MarkAsTask holds both a text and an interval enum, so both must
                          ' survive the restore.
                          .MarkAsTask.FlagTo = "Follow up" : .MarkAsTask.MarkInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkTomorrow : .MarkAsTask.Enabled = True
                          .PlaySound.FilePath = "C:\ding.wav" : .PlaySound.Enabled = True
                          .DesktopAlert.Enabled = True
                          .Stop.Enabled = True
                      End With
                  End Sub, original, restored)
        Dim xml As String = original.ActionsAsXML()
        Assert.Contains("Newsletters", xml)
        Assert.Contains("Green Category", xml)
        Assert.Contains("ding.wav", xml)
        ' Equal ActionsAsXML covers every action set above, including Stop and DesktopAlert, which
        ' have no data besides Enabled.
        Assert.Equal(xml, restored.ActionsAsXML())
    End Sub

    <Fact> Public Sub ExceptionsSurviveBackupAndRestore()
        Dim original As PowerRulesManagerShared.CPowerRule = Nothing, restored As PowerRulesManagerShared.CPowerRule = Nothing
        RoundTrip(Sub(r, ns)
                      ' A subject condition and a Stop action are set as well, so the rule has a
                      ' condition and an action besides its exceptions.
                      r.Conditions.Subject.Text = {"x"} : r.Conditions.Subject.Enabled = True
                      r.Actions.Stop.Enabled = True
                      With r.Exceptions
                          .Category.Categories = {"Yellow Category"} : .Category.Enabled = True
                          .FormName.FormName = {"IPM.Note.Expense"} : .FormName.Enabled = True
                          .CC.Enabled = True
                          .FromRssFeed.FromRssFeed = {"Feed C"} : .FromRssFeed.Enabled = True
                          .BodyOrSubject.Text = {"newsletter"} : .BodyOrSubject.Enabled = True
                      End With
                  End Sub, original, restored)
        Dim xml As String = original.ExceptionsAsXML()
        Assert.Contains("Yellow Category", xml)
        Assert.Contains("IPM.Note.Expense", xml)
        ' Category, form name and feed exceptions are arrays, so this check catches any that was
        ' written as a type name.
        Assert.DoesNotContain("System.String[]", xml)
        Assert.Equal(xml, restored.ExceptionsAsXML())
        Assert.True(restored.Exceptions.CC.Enabled)
        ' MeetingInviteOrUpdate was never enabled, so it must stay off after the restore.
        Assert.False(restored.Exceptions.MeetingInviteOrUpdate.Enabled)
    End Sub

End Class
