' Backs up and restores the Outlook rules shown in the form's grid. A restore starts at the ribbon
' button, picks a file through LoadFromFile and asks whether to clear existing rules first. It
' then either hands an .rwz file to RestoreRulesFromRWZ or parses an XML backup in ReadFromXML,
' which rebuilds each rule in m_olRules, writes rules it could not rebuild to FailedRules.xml and
' then saves. The form-level m_olRules collection is used by every rule lookup, delete and restore
' here, and it is replaced when a store is picked in m_frmDisplayStores_StoreSelected. Both file
' dialogs and the failed-rules file share one registry value for the last-used folder. Option
' Compare Text makes every string comparison in the file case-insensitive, including extension,
' element name and rule name matches.
Option Compare Text

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Text
Imports ElnetoShared
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form

    'constants
    'commonly-used objects


    'used to scroll the edited row back into view



    Public Function SaveAsXML(ByRef savePath As String) As String
        ' SaveAsXML only chooses a path and writes nothing. It returns the full chosen path, or an
        ' empty string when the dialog is cancelled or an error is raised, so callers must test
        ' for "" before writing.
        On Error GoTo EH
        Dim sPathName As String = ""
        Dim sFolderPath As String
        Dim sFileName As String
        Dim sMRUPath As String
        Dim dlgResult As System.Windows.Forms.DialogResult

        ' The folder last used by either file dialog takes precedence over the folder of savePath,
        ' and this key is shared with LoadFromFile.
        sMRUPath = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", "")

        ' savePath is split so that its folder seeds the dialog only when no folder has been
        ' remembered, while its file name is always offered as the default name.
        sFolderPath = Path.GetDirectoryName(savePath)
        sFileName = Path.GetFileName(savePath)

        With SaveFileDialog1
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .CheckPathExists = True
            .DefaultExt = "xml"
            .FileName = sFileName
            .Filter = "All Files (*.xml)|*.xml"
            .Title = "Choose where to save the backup file"
            If sMRUPath <> "" Then
                .InitialDirectory = sMRUPath
            Else
                .InitialDirectory = sFolderPath
            End If
            dlgResult = .ShowDialog()
            ' Only an OK result stores the new folder, so cancelling leaves the returned path
            ' empty and the remembered folder unchanged.
            If dlgResult = Windows.Forms.DialogResult.OK Then
                sPathName = .FileName
                sMRUPath = Path.GetDirectoryName(.FileName)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", sMRUPath)
            End If
        End With

        ' Returning here skips the error block below; without it, a successful run would fall into
        ' EH and show the error box.
        Return sPathName
EH:
        SaveAsXML = ""
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "PowerRulesManager.SaveAs")
    End Function

    ''' <summary>
    ''' The restore runs as file choice, then the restore-type prompt, then the loader picked by
    ''' extension. An empty path or a Cancel ends the handler before any rule is touched.
    ''' </summary>
    Private Sub RibbonButtonRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonButtonRestore.Click
        On Error GoTo EH
        Dim sFileName As String
        Dim sr As StreamReader
        Dim sXML As String
        Dim bOk As Boolean
        Dim restoreTypeFrm As frmRestoreTypeWanted
        Dim restoreChoice As MsgBoxResult
        Dim sFileType As String
        Dim bDeleteFirst As Boolean

        ' The suggested path is the user's default folder with "Rules" appended, and its last
        ' segment becomes the default file name in the dialog.
        sFileName = LoadFromFile(CYSUtil.YSUtil_GetUserDefaultFolder(False) & "Rules")
        If sFileName = "" Then Exit Sub

        restoreTypeFrm = New frmRestoreTypeWanted
        ' ShowDialog returns a DialogResult that is held here as a MsgBoxResult. The Cancel and
        ' Yes members have the same numeric values in both enums, so the comparisons below work.
        ' Yes means existing restorable rules are removed before restoring.
        restoreChoice = restoreTypeFrm.ShowDialog()
        restoreTypeFrm.Dispose()
        If restoreChoice = MsgBoxResult.Cancel Then Exit Sub
        bDeleteFirst = (restoreChoice = MsgBoxResult.Yes)

        sFileType = Path.GetExtension(sFileName)
        ' Under Option Compare Text ".RWZ" also takes this branch, and any other extension, not
        ' only .xml, is read as XML.
        If sFileType = ".rwz" Then
            bOk = RestoreRulesFromRWZ(sFileName, bDeleteFirst)
            ' After an RWZ import the grid is reloaded for the mailbox named in the ribbon combo
            ' box. The XML path does not reload here because ReadFromXML ends by calling SaveRules
            ' and the Save All handler itself.
            If bOk Then LoadRulesForStore(RibbonCBOMailbox.Text, True)
        Else
            'we're working with an xml file
            If bDeleteFirst Then DeleteAllRules(True)

            ' Deletion, when chosen, has already happened by this point, so a file that later
            ' fails to parse still leaves the restorable rules removed.
            sr = New StreamReader(sFileName)
            sXML = sr.ReadToEnd
            sr.Close()

            bOk = ReadFromXML(sXML)
            ' ReadFromXML shows its own summary on success. This message appears only when it
            ' returns False, which happens when its error handler runs.
            If bOk = False Then MsgBox("Could not read the rules from this file.", , "Power Rules Manager")
            sr.Dispose()
            sr = Nothing
        End If
        Exit Sub
EH:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonRestore")
    End Sub

    ''' <summary>
    ''' Walks m_olRules from the highest index down. With onlyRestorableRules each Outlook rule is
    ''' wrapped in CPowerRule and removed only when IsRuleRestorable is true; otherwise every rule
    ''' is removed.
    ''' </summary>
    Private Function DeleteAllRules(ByVal onlyRestorableRules As Boolean) As Boolean
        On Error GoTo EH
        Dim i As Integer
        Dim N As Integer
        Dim olRule As Microsoft.Office.Interop.Outlook.Rule
        Dim rule As PowerRulesManagerShared.CPowerRule
        ' stage records the last step reached and is shown in the error message. A report of 4, 6,
        ' 8, 10 or 12 points to the fetch, the wrap, the restorable test or one of the two Remove
        ' calls, and 2 means the failure came before the loop.
        Dim stage As Integer = 2
        ' Example: with 5 rules of which only 2 and 4 are restorable, removing 4 leaves indexes 1
        ' to 3 unchanged. Removing 2 then leaves the original rules 1, 3 and 5 at indexes 1, 2 and
        ' 3, so no index visited later ever shifts.
        N = m_olRules.Count
        'note delete in reverse order since the rule numbers
        'will adjust on the fly; don't delete zero rule
        For i = N To 1 Step -1
            If onlyRestorableRules Then
                'not sure if delete selective rules will somehow
                'delete the display rules; take precautions
                'to not delete them.
                stage = 4
                olRule = m_olRules.Item(i)
                stage = 6
                ' The CPowerRule wrapper is built only to ask IsRuleRestorable, and it is released
                ' at the end of each pass together with the Outlook rule reference.
                rule = New PowerRulesManagerShared.CPowerRule(olRule)
                stage = 8
                If rule.IsRuleRestorable Then
                    stage = 10
                    m_olRules.Remove(i)
                End If
                rule = Nothing
                olRule = Nothing
            Else
                stage = 12
                m_olRules.Remove(i)
            End If

        Next

        Exit Function
EH:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & stage & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.DeleteAllRules")
    End Function

    ''' <summary>
    ''' Works like SaveAsXML but with an open dialog: it returns the chosen path, or "" when
    ''' cancelled or on error. It reads and writes the same remembered-folder key, so after a
    ''' restore the next backup dialog opens in the folder the backup came from.
    ''' </summary>
    Public Function LoadFromFile(ByVal suggestedPath As String) As String
        On Error GoTo EH
        Dim sPathName As String = ""
        Dim sFolderPath As String
        Dim sFileName As String
        Dim sMRUPath As String
        Dim dlgResult As System.Windows.Forms.DialogResult

        sMRUPath = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", "")

        sFolderPath = Path.GetDirectoryName(suggestedPath)
        sFileName = Path.GetFileName(suggestedPath)

        With OpenFileDialog1
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .CheckPathExists = True
            .DefaultExt = "xml"
            .FileName = sFileName
            ' The first filter entry, which lists both backup formats, is selected by default.
            ' DefaultExt with AddExtension only matters when the user types a name without an
            ' extension.
            .Filter = "Rules Backup Files (*.xml;*.rwz)|*.xml;*.rwz|XML Files (*.xml)|*.xml|RWZ Files (*.rwz)|*.rwz"
            .Title = "Choose the backup rules file to restore"
            If sMRUPath <> "" Then
                .InitialDirectory = sMRUPath
            Else
                .InitialDirectory = sFolderPath
            End If
            dlgResult = .ShowDialog()
            If dlgResult = Windows.Forms.DialogResult.OK Then
                sPathName = .FileName
                sMRUPath = Path.GetDirectoryName(.FileName)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", sMRUPath)
            End If
        End With

        Return sPathName
EH:
        LoadFromFile = ""
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "PowerRulesManager.LoadFromFile")
    End Function

    ''' <summary>
    ''' A bare ampersand is not allowed in XML text and would make LoadXml reject the document. This
    ''' step strips one inside smtpAddress values before parsing.
    ''' </summary>
    Private Function PreProcessXML(ByVal xmlString As String) As String
        On Error GoTo EH
        Dim resultString As String
        Dim pattern As String
        Dim replacement As String

        resultString = xmlString
        pattern = "(\ssmtpAddress=.*)(&)(.*@)"
        replacement = "$1$3"

        resultString = System.Text.RegularExpressions.Regex.Replace(xmlString, pattern, replacement)
        Return resultString
EH:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.PreProcessXML")
        ' When the regex fails, the input is passed on unchanged, so parsing still goes ahead with
        ' the original text.
        Return xmlString
    End Function

    ''' <summary>
    ''' Returns True only when the whole pass, the summary and the save all finish. Any raised error
    ''' jumps to EH, reports the marker and leaves the result False. Each child of the first Rules
    ''' element is one rule, except a FileVersion element, and rule fields are read by position, not
    ''' by element name.
    ''' </summary>
    Private Function ReadFromXML(ByVal xmlString As String) As Boolean
        On Error GoTo EH
        Dim bOk As Boolean = False
        Dim xmlDoc As System.Xml.XmlDocument
        Dim xmlNode As System.Xml.XmlNode
        Dim xmlNodeList As System.Xml.XmlNodeList
        Dim sFileVersion As String
        Dim nodeList As System.Xml.XmlNodeList
        Dim nodeItem As System.Xml.XmlNode
        Dim nI As Integer
        Dim N As Integer
        Dim olRule As Microsoft.Office.Interop.Outlook.Rule
        Dim bEnabled As Boolean
        Dim sRuleName As String
        Dim sRuleType As String
        Dim bExecutionOrder As Integer
        Dim bStopProcessing As Boolean
        Dim bFailed As Boolean
        Dim bConditionsWereRestored As Boolean
        Dim bActionsWereRestored As Boolean
        Dim bExceptionsWereRestored As Boolean
        Dim rule As PowerRulesManagerShared.CPowerRule
        Dim sFailedRuleNames As String
        Dim sFailedRulesCount As Integer
        Dim s_RulesPath As String
        Dim r_RulesPath As String
        Dim sPathName As String
        Dim xmlContent As String
        Dim successCount As Integer
        Dim sLastActionFromCode As String
        Dim rulesWarning As String
        Dim olSession As Microsoft.Office.Interop.Outlook.NameSpace

        ' sLastActionFromCode holds an even marker that is updated before each step and reported
        ' as the "line" in the error message. For example, 24 means the failure came while
        ' creating, enabling or ordering the Outlook rule.
        sLastActionFromCode = CStr(2)

        xmlString = PreProcessXML(xmlString)

        sLastActionFromCode = CStr(4)

        sFailedRuleNames = ""
        sFailedRulesCount = 0
        successCount = 0

        'Try to load the xmlString
        xmlDoc = New System.Xml.XmlDocument
        ' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or entities that
        ' the file refers to.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(xmlString)

        sLastActionFromCode = CStr(6)

        'set all the rules first
        SetStatusText("Status: Restoring Rules")
        ' Only the first Rules element is used. If the document has none, Item(0) returns Nothing
        ' and reading its ChildNodes raises an error that ends the restore through EH.
        xmlNodeList = xmlDoc.GetElementsByTagName("Rules")
        xmlNode = xmlNodeList.Item(0)
        nodeList = xmlNode.ChildNodes
        xmlNode = Nothing
        xmlNodeList = Nothing

        sLastActionFromCode = CStr(8)

        'cycle through the rules
        N = nodeList.Count
        ' The loop counts from 1 for the progress display but reads the zero-based node list with
        ' nI - 1.
        For nI = 1 To N
            sLastActionFromCode = CStr(10)

            ' The label shows the store's current rule count, which grows as rules are created.
            ' DoEvents on every tenth node (10, 20, 30...) lets the window repaint and respond
            ' during long restores.
            lblRuleCount.Text = "Rule Count: " & m_olRules.Count
            Me.Refresh()
            If nI Mod 10 = 0 Then Application.DoEvents()

            sLastActionFromCode = CStr(12)

            nodeItem = nodeList.Item(nI - 1)

            Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Node.nodename: " & nodeItem.Name)
            ' The FileVersion element carries no rule; its text is only read.
            If nodeItem.Name = "FileVersion" Then
                sFileVersion = nodeItem.ChildNodes.Item(0).InnerText
            ElseIf Not nodeItem.ChildNodes Is Nothing Then
                sLastActionFromCode = CStr(14)

                Dim itemNode As System.Xml.XmlNode

                itemNode = nodeItem.ChildNodes.Item(0)
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", itemNode.Name & nI & ": " & itemNode.InnerText)
                ' CBool accepts "True", "False" and numeric text. Any other text raises an error
                ' into EH and stops the entire restore, not just this rule.
                bEnabled = CBool(itemNode.InnerText)
                itemNode = Nothing

                sLastActionFromCode = CStr(16)

                itemNode = nodeItem.ChildNodes.Item(1)
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", itemNode.Name & nI & ": " & itemNode.InnerText)
                bExecutionOrder = CInt(itemNode.InnerText)
                itemNode = Nothing

                sLastActionFromCode = CStr(18)

                itemNode = nodeItem.ChildNodes.Item(2)
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", itemNode.Name & nI & ": " & itemNode.InnerText)
                sRuleName = itemNode.InnerText
                If sRuleName.Length > 100 Then
                    sRuleName = sRuleName.Substring(0, 100)
                    Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Rule name shortened")
                End If

                itemNode = Nothing
                sLastActionFromCode = CStr(20)

                itemNode = nodeItem.ChildNodes.Item(3)
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", itemNode.Name & nI & ": " & itemNode.InnerText)
                bStopProcessing = CBool(itemNode.InnerText)
                itemNode = Nothing

                sLastActionFromCode = CStr(22)

                itemNode = nodeItem.ChildNodes.Item(4)
                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", itemNode.Name & nI & ": " & itemNode.InnerText)
                sRuleType = itemNode.InnerText
                itemNode = Nothing

                sLastActionFromCode = CStr(24)

                olRule = Nothing
                ' Only the two type names shown create a rule. Any other value is logged and the
                ' node is skipped without counting as failed or succeeded, so it appears neither
                ' in the summary nor in FailedRules.xml.
                If sRuleType = "olRuleReceive" Then
                    olRule = m_olRules.Create(sRuleName, Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive)
                ElseIf sRuleType = "olRuleSend" Then
                    olRule = m_olRules.Create(sRuleName, Microsoft.Office.Interop.Outlook.OlRuleType.olRuleSend)
                Else
                    Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Error occurred.  Invalid RuleType '" & sRuleType & "' found")
                End If

                If Not olRule Is Nothing Then
                    bFailed = False
                    olRule.Enabled = bEnabled

                    'client said it was no longer important to make sure the execution order was exactly as stored in the file earlier.
                    'as long as the sequence is correct
                    On Error Resume Next
                    ' Each new rule is placed at the end. With 3 rules already in the store,
                    ' Create makes a 4th and its order is set to 4, so rules follow their sequence
                    ' in the file.
                    olRule.ExecutionOrder = m_olRules.Count
                    If Err.Number <> 0 Then
                        bFailed = True
                        Err.Clear()
                    End If
                    ' Trapping returns to EH right away, so only this one assignment is tolerated;
                    ' its failure marks the rule failed instead of ending the restore.
                    On Error GoTo EH

                    If bFailed Then
                        Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Warning: Rule failed to be restored. Attempted execution order: " & m_olRules.Count)
                    End If

                    ' The stages are chained. Actions are restored only if conditions succeeded,
                    ' and exceptions only if both earlier stages succeeded. bFailed is the
                    ' single failure flag for all of them.
                    If bFailed = False Then
                        'Restore the Conditions Subnode
                        sLastActionFromCode = CStr(26)

                        ' The CPowerRule wrapper restores conditions, actions and exceptions onto
                        ' the same olRule. For each stage, either a False return or a False third
                        ' argument after the call marks the rule failed.
                        rule = New PowerRulesManagerShared.CPowerRule(olRule)
                        sLastActionFromCode = CStr(28)

                        itemNode = nodeItem.ChildNodes.Item(5)
                        bOk = rule.RestoreConditionsFromNode(olRule, itemNode, bConditionsWereRestored)
                        If bOk = False Or bConditionsWereRestored = False Then
                            bFailed = True
                            Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Warning: Rule failed to be restored because of conditions.")
                        End If
                        itemNode = Nothing
                        sLastActionFromCode = CStr(30)

                        'Check if Conditions Subnode failed to be restored. If so, Actions node is not injected
                        If bFailed = False Then
                            itemNode = nodeItem.ChildNodes.Item(6)
                            bOk = rule.RestoreActionsFromNode(olRule, itemNode, bActionsWereRestored)
                            If bOk = False Or bActionsWereRestored = False Then
                                bFailed = True
                                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Warning: Rule failed to be restored because of actions.")
                            End If
                            itemNode = Nothing
                        End If

                        'Restore the Exceptions Subnode
                        sLastActionFromCode = CStr(32)

                        'Check if either Conditions or Actions node failed to be restored. If so, Exceptions node is not injected
                        If bFailed = False Then
                            itemNode = nodeItem.ChildNodes.Item(7)
                            bOk = rule.RestoreExceptionsFromNode(olRule, itemNode, bExceptionsWereRestored)
                            If bOk = False Or bExceptionsWereRestored = False Then
                                bFailed = True
                                Call PowerRulesManagerShared.GlobalShared.WriteToLog("ReadFromXML", "Warning: Rule failed to be restored because of exceptions.")
                            End If
                            itemNode = Nothing
                        End If
                    End If

                    'if a rule failed to be restored, add it to the list to be written to a file for future manual recovery
                    sLastActionFromCode = CStr(34)

                    ' The failed rule's source XML is kept, with line breaks inserted between
                    ' adjacent tags, so it can be written out for manual recovery.
                    If bFailed Then
                        If sFailedRuleNames = "" Then
                            sFailedRuleNames = Normalize(nodeItem.OuterXml)
                        Else
                            sFailedRuleNames = sFailedRuleNames & Chr(13) & Chr(10) & Normalize(nodeItem.OuterXml)
                        End If
                        ' Removes the rule just created for this node, found by its execution
                        ' order, so a failed rule does not stay half built in the store.
                        m_olRules.Remove(olRule.ExecutionOrder)
                        sFailedRulesCount = sFailedRulesCount + 1
                    Else
                        successCount = successCount + 1
                    End If
                    rule = Nothing
                    olRule = Nothing
                End If

            End If

        Next

        sLastActionFromCode = CStr(40)

        'now write out the failed rules
        sPathName = ""
        ' The failed-rules file goes to the remembered dialog folder, or to the user's default
        ' folder if none is set. It is wrapped in a Rules root with a FileVersion element, the
        ' same layout this method reads, so it can itself be chosen later as a restore file.
        If sFailedRulesCount > 0 Then
            s_RulesPath = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", CYSUtil.YSUtil_GetUserDefaultFolder(False))
            r_RulesPath = "FailedRules.xml"
            sPathName = Path.Combine(s_RulesPath, r_RulesPath)
            xmlContent = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>" & vbCrLf
            xmlContent = xmlContent & "<Rules>" & vbCrLf
            xmlContent = xmlContent & "<FileVersion>4.0</FileVersion>" & vbCrLf
            xmlContent = xmlContent & sFailedRuleNames & vbCrLf & "</Rules>"
            bOk = WriteToXMLFile(sPathName, xmlContent, False)
        End If

        sLastActionFromCode = CStr(42)

        ' Example: 12 rule nodes with 2 failures gives "There were 10 rules successfully
        ' restored." followed by the skipped count and the FailedRules.xml path.
        rulesWarning = "There were " & successCount & " rules successfully restored." 'initial MsgBox string to be displayed
        If sFailedRulesCount > 0 Then
            rulesWarning = rulesWarning & vbCrLf & "and " & sFailedRulesCount & " rules that were skipped." & vbCrLf & "These were written to " & sPathName 'if there are skipped rules, append this to MsgBox text
        End If

        sLastActionFromCode = CStr(44)

        'if required, add warning to user re: extra time required to add rules
        olSession = m_olApp.GetNamespace("MAPI")
        ' ExchangeConnectionMode 0 is olNoExchange, so the server-update note is added only when
        ' the session is connected to Exchange in some mode.
        If olSession.ExchangeConnectionMode <> 0 Then rulesWarning = rulesWarning & vbCrLf & "The server will now be updated.  This may take a few minutes."
        olSession = Nothing

        sLastActionFromCode = CStr(44)

        'show message and save the rules
        MsgBox(rulesWarning, , "Restore Rules")

        sLastActionFromCode = CStr(46)

        ' Rules are saved only after the user closes the summary box. SaveRules and the Save All
        ' handler run even when every rule failed.
        SaveRules(True)
        RibbonButtonSaveAll_Click(Me, New System.EventArgs)
        ReadFromXML = True
        Exit Function
EH:
        Dim sMsg As String
        sMsg = "Error occurred at line " & sLastActionFromCode & ".  Reason: " & Err.Description
        ' The same text is shown through both MsgBox and CYSUtil_MsgBox. The function's result
        ' stays False, so the caller adds its own "Could not read" message.
        MsgBox(sMsg, MsgBoxStyle.OkCancel, "PowerRulesManager.ReadFromXML")
        CYSUtil.YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, "PowerRulesManager.ReadFromXML")
        Exit Function
    End Function

    ''' <summary>
    ''' Example: "&lt;Rule&gt;&lt;Name&gt;" becomes "&lt;Rule&gt;", a line break, then
    ''' "&lt;Name&gt;". Any text between two tags, including whitespace, prevents the insertion at
    ''' that spot.
    ''' </summary>
    Private Function Normalize(ByVal inputXML As String) As String
        Dim resultString As String
        resultString = inputXML
        Return resultString.Replace("><", ">" & vbCrLf & "<")
    End Function

    ''' <summary>
    ''' Runs its steps only when the edit form asks to save. Because the grid is rebuilt from
    ''' scratch, the edited row is brought back into view afterwards from m_scrollToRow.
    ''' </summary>
    Private Sub m_ruleEditForm_RuleFinished(ByVal SaveWanted As Boolean)
        If SaveWanted = False Then Exit Sub
        SaveRules(True)
        InitializeGrid()
        Dim bOk As Boolean = FillGrid()
        If bOk Then SetExecutionOrder()
        ScrollEditedRowIntoView()
    End Sub

    ''' <summary>
    ''' The field is shifted by 2 and clamped to the last grid row in place, so each call changes
    ''' m_scrollToRow itself. locus adds up to 0, 2, 10 or 12 and shows in the error message whether
    ''' the clamp and the ShowCell call were reached.
    ''' </summary>
    Private Sub ScrollEditedRowIntoView()
        On Error GoTo EH
        Dim locus As Integer
        m_scrollToRow += 2
        locus = 0
        ' Example: with 8 grid rows and m_scrollToRow at 7, the field becomes 9 and is clamped to
        ' 7. Since 7 is above 2, row 7 is scrolled into view at column 1.
        If m_scrollToRow >= grdRules.Rows.Count Then
            locus += 10
            m_scrollToRow = grdRules.Rows.Count - 1
        End If
        If m_scrollToRow > 2 Then
            locus += 2
            grdRules.ShowCell(m_scrollToRow, 1)
        End If
        Exit Sub
EH:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & locus & ".  Reason: " & Err.Description, Nothing, "TEO.frmGrdRules.ScrollEditedRowIntoView")
        CYSUtil.YSUtil_MsgBox("More information: " & _
               "Grid Rows=>" & grdRules.Rows.Count & _
               "; row to scroll to: " & m_scrollToRow, _
               Nothing, _
               "TEO.frmGrdRules.ScrollEditedRowIntoView")
    End Sub

    Private Sub RibbonButtonSetExecutionOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonButtonSetExecutionOrder.Click
        SetExecutionOrder()
    End Sub

    ''' <summary>
    ''' A linear search that returns the first rule whose name matches, case-insensitively under
    ''' Option Compare Text, or Nothing when nothing matches or the collection is empty.
    ''' </summary>
    Private Function FetchRuleByName(ByVal currentName As String) As Microsoft.Office.Interop.Outlook.Rule
        Dim olNewRule As Microsoft.Office.Interop.Outlook.Rule
        Dim olRule As Microsoft.Office.Interop.Outlook.Rule
        Dim N As Integer
        Dim i As Integer

        FetchRuleByName = Nothing
        olNewRule = Nothing
        N = m_olRules.Count
        For i = 1 To N
            olRule = m_olRules.Item(i)
            If olRule.Name = currentName Then
                olNewRule = olRule
                Exit For
            End If
            olRule = Nothing
        Next
        FetchRuleByName = olNewRule

    End Function
    ''' <summary>
    ''' Finds the first rule with the given name and sets its order. If reading or setting throws,
    ''' the exception is swallowed and the search goes on, so a later rule with the same name may be
    ''' changed instead.
    ''' </summary>
    Private Sub SetExecutionOrderRuleByName(ByVal currentName As String, ByVal ExecutionOrder As Integer)
        Dim olRule As Microsoft.Office.Interop.Outlook.Rule
        Dim N As Integer
        Dim i As Integer

        N = m_olRules.Count
        For i = 1 To N
            Try
                olRule = m_olRules.Item(i)
                If olRule.Name = currentName Then
                    m_olRules(i).ExecutionOrder = ExecutionOrder
                    Exit For
                End If
            Catch ex As Exception
                'if order number was invalid then drop through
            End Try

            olRule = Nothing
        Next

    End Sub
    ''' <summary>
    ''' Uses the same lookup as SetExecutionOrderRuleByName but sets Enabled. An error on any one
    ''' rule is ignored and the search continues.
    ''' </summary>
    Private Sub SetEnableRuleByName(ByVal currentName As String, ByVal Enable As Boolean)
        Dim olRule As Microsoft.Office.Interop.Outlook.Rule
        Dim N As Integer
        Dim i As Integer

        N = m_olRules.Count
        For i = 1 To N
            Try
                olRule = m_olRules.Item(i)
                If olRule.Name = currentName Then
                    m_olRules(i).Enabled = Enable
                    Exit For
                End If
            Catch ex As Exception
            End Try

            olRule = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Returns True only when the network is up, the store is not a public folder store, GetRules
    ''' raises no error and returns an object. Every other case logs its reason and returns False.
    ''' </summary>
    Private Function RulesAvailableInStore(ByVal olStore As Microsoft.Office.Interop.Outlook.Store) As Boolean
        ' Trap error (like if this is the GAL). Be sure to clear the error flag else
        ' next error will cascade.
        On Error Resume Next
        Dim bAns As Boolean = False
        Dim olRules As Microsoft.Office.Interop.Outlook.Rules
        Err.Clear()

        ' The network test runs first, so with no network the store is never queried and the
        ' result is False.
        If My.Computer.Network.IsAvailable = False Then
            PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Network not available")
            Exit Function
        End If

        PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Store Name: " & olStore.DisplayName)
        PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "IsDataFileStore: " & olStore.IsDataFileStore.ToString)

        PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "ExchangeStoreType: " & olStore.ExchangeStoreType.ToString)
        PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "FilePath: " & olStore.FilePath)

        If olStore.ExchangeStoreType = Microsoft.Office.Interop.Outlook.OlExchangeStoreType.olExchangePublicFolder Then
            PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Public Folder stores do not support rules")
        Else
            olRules = olStore.GetRules
            If Err.Number <> 0 Then
                PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Rules not available for this store")
                PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Reason: " & Err.Description)
            Else
                If Not olRules Is Nothing Then
                    PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Rules Count: " & olRules.Count)
                    bAns = True
                Else
                    PowerRulesManagerShared.GlobalShared.WriteToLog("RulesAvailableInStore", "Rules not found")
                End If
            End If
        End If

        Return bAns
    End Function

    ''' <summary>
    ''' Compares every store's display name with the chosen name, case-insensitively. The loop does
    ''' not stop at a match, so if two stores share a name, the last one's rules end up in
    ''' m_olRules. An empty name does nothing.
    ''' </summary>
    Private Sub m_frmDisplayStores_StoreSelected(ByVal storeName As String) _
            Handles m_frmDisplayStores.StoreSelected
        If storeName = "" Then Exit Sub

        Dim olSession As Microsoft.Office.Interop.Outlook.NameSpace
        Dim olStores As Microsoft.Office.Interop.Outlook.Stores
        Dim olStore As Microsoft.Office.Interop.Outlook.Store
        Dim N As Integer
        Dim i As Integer
        Dim bOk As Boolean

        olSession = m_olApp.GetNamespace("MAPI")
        olStores = olSession.Stores
        N = olStores.Count
        For i = 1 To N
            olStore = olStores.Item(i)
            If olStore.DisplayName = storeName Then
                lblStatus.Text = "Obtaining Rules"
                Me.Refresh()
                ' m_olRules is replaced before the grid is rebuilt, so the rule helpers in this
                ' file, which all read m_olRules, act on the newly chosen store.
                m_olRules = Nothing
                m_olRules = olStore.GetRules
                ' For a store named "Personal Folders" the label shows the current user's address;
                ' any other store shows its display name.
                If storeName = "Personal Folders" Then
                    lblMailbox.Text = "Mailbox: " & olSession.CurrentUser.Address
                Else
                    lblMailbox.Text = olStore.DisplayName
                End If

                'fill and sort the grid
                Call InitializeGrid()
                bOk = FillGrid()
                If bOk Then SetExecutionOrder()
            End If
            olStore = Nothing
        Next
        olStores = Nothing
        olSession = Nothing

    End Sub

    'this could be error prone if the help file directory
    'is ever changed.  Alternatively, an INI file could be used
    Private Sub RibbonButtonHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonButtonHelp.Click
        Dim sPathName As String

        ' The help file is expected in a Help folder inside the application's own directory.
        sPathName = My.Application.Info.DirectoryPath & "\Help\Power Rules Manager.pdf"
        ShowHelpFile(sPathName)

    End Sub
    ''' <summary>
    ''' ShellExecute returns a value above 32 on success; 32 or less is an error code and leads to
    ''' the fallback message. If the call itself raises, EH1 reports the path and reason, clears the
    ''' error and resumes at EH, so the fallback message follows as well.
    ''' </summary>
    Private Sub ShowHelpFile(ByRef pathName As String)
        On Error GoTo EH1
        ' The form's window handle and a normal show command are passed, and the file opens in its
        ' default application.
        If ShellExecute(Me.Handle.ToInt32, "OPEN", pathName, "", "", 1) <= 32 Then GoTo EH
        Exit Sub
EH:
        MsgBox("An error occurred trying to display the help file.  Please read the help file on the ElnetoSoftware.com web site.", , "Power Rules Manager")
        Exit Sub
EH1:
        Dim sMsg As String
        sMsg = "Error loading " & pathName & vbCrLf & "Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(sMsg, Nothing, "PowerRulesManager.frmGridEules.ShowHelpFile")
        Err.Clear()
        Resume EH
    End Sub


End Class
