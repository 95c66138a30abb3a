' Adds search, replace, export and validation to the rule grid form. Find Next walks per-column
' searchable text through FindInGrid and FindRow to reach the next matching cell. Print and Save
' write the grid's rows out as delimited text. The two validations sort the grid, compare
' neighbouring rows and collect CRuleViolator entries in m_ruleViolators. The duplicate-rule check
' also sets m_ruleViolatorsType and shows frmFixWanted, whose FixChosen event later applies the
' matching fix to m_olRules and saves. Option Compare Text makes the `=` comparisons and untyped
' InStr calls here ignore case.
Option Compare Text

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoShared.CYSUtil
Imports PowerRulesManager.PowerRulesManagerShared
Imports PowerRulesManager.PowerRulesManagerShared.GlobalShared

Partial Public Class frmGridRules
    Inherits System.Windows.Forms.Form


#Region "Constants"
#End Region

#Region "Member Variables"

#End Region

#Region "Controls"
#End Region

#Region "Sanitizing Rules"
    ''' <summary>
    ''' Searches columns 0 to 11, except 2, 4 and 5, and returns the best cell as a CCoordinate, or
    ''' Nothing when there is no match. A hit in the start row to the right of colStart beats any
    ''' later row. Among later rows the lowest row wins. Example with rowStart 5 and colStart 3:
    ''' column 0 finds row 9, giving (9,0). Column 1 finds row 7, giving (7,1). Column 6 finds row
    ''' 5, giving (5,6). Column 8 also finds row 5 but is ignored, so the result is (5,6).
    ''' </summary>
    Private Function FindInGrid(searchFor As String, rowStart As Integer, colStart As Integer, caseSensitive As Boolean, _
    fullMatch As Boolean, wrap As Boolean) As CCoordinate
        On Error GoTo ErrHandler

        'This function will search the entire grid for any matches
        'Columns searched will be up to the 11th column to accommodate "From" and "Not From" searches
        'Each found value (only the topmost row is returned for the column) is then compared up against other found values
        'The lowest found value is then deemed the best match

        'Declare local variables
        Dim rowFound As Integer
        Dim allGood As Boolean
        Dim currentCol As Integer
        Dim errorLine As Integer
        Dim currentBestMatch As CCoordinate

        'Initialize local variables
        errorLine = 2
        FindInGrid = Nothing
        SetStatusText("Status: Searching")
        ' Starting the best row at Rows.Count lets any found row below that count replace it.
        ' allGood records whether any replacement happened.
        currentBestMatch = New CCoordinate
        currentBestMatch.Row = grdRules.Rows.Count
        currentBestMatch.Col = -1
        allGood = False
        currentCol = 0

        Do
            errorLine = 4
            If currentCol = 2 Or currentCol = 5 Or currentCol = 4 Then 'Ignore the PlText and the Subject values. (#text and display name) 
                'Do nothing
            Else
                ' Columns right of the start column are searched from the start row itself. The
                ' start column and those left of it are searched from the next row, so the cell
                ' under the cursor and cells before it in that row are not found again.
                If currentCol > colStart Then
                    rowFound = FindRow(searchFor, rowStart, currentCol, caseSensitive, fullMatch, wrap)
                Else
                    rowFound = FindRow(searchFor, rowStart + 1, currentCol, caseSensitive, fullMatch, wrap)
                End If

                If rowFound > 0 Then
                    ' Only the first (leftmost) match right of the start cell in the start row is
                    ' taken; a later column of that row does not replace it.
                    If rowFound = rowStart And currentCol > colStart And currentBestMatch.Row <> rowStart Then
                        'Then we need to take the first match
                        errorLine = 6
                        currentBestMatch.Row = rowFound
                        currentBestMatch.Col = currentCol
                        allGood = True
                    ElseIf rowFound > rowStart Then
                        errorLine = 8
                        ' The strict comparison means a tie on the same row keeps the column found
                        ' first, which is the leftmost.
                        If rowFound < currentBestMatch.Row Then
                            currentBestMatch.Row = rowFound
                            currentBestMatch.Col = currentCol
                            allGood = True
                        End If
                    End If
                End If
            End If
            currentCol += 1
        Loop While currentCol <= 11

        'Clean up/closedown
        If allGood = True Then
            ' When no column produced a match, the Nothing assigned at the start is returned, and
            ' the caller reports no more matches.
            FindInGrid = currentBestMatch
        End If

        SetStatusText("Status: Ready")
        Exit Function

' On an error the message shows the last errorLine step reached, Nothing is returned, and the
' status text stays at "Searching".
ErrHandler:
        YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.FindRow")
    End Function

    ''' <summary>
    ''' Finds the first row at or after rowStart whose text in column col contains searchFor, and
    ''' returns that row's number, or 0. Each column's text in m_searchableText holds every row's
    ''' text, each preceded by its row number enclosed in m_rowDelimiter. The row number is read
    ''' back from the delimiters just before the match.
    ''' </summary>
    Private Function FindRow(searchFor As String, rowStart As Integer, col As Integer, _
    caseSensitive As Boolean, fullMatch As Boolean, wrap As Boolean) As Integer
        On Error GoTo ErrHandler

        Dim textToSearch As String
        Dim searchString As String
        Dim primaryPosition As Integer
        Dim firstRowDelimiterPosition As Integer
        Dim secondRowDelimiterPosition As Integer
        Dim rowString As String
        Dim rowLen As Integer
        Dim rowFound As Integer
        Dim errorLine As Integer

        errorLine = 2
        rowFound = Nothing
        textToSearch = m_searchableText(col)
        ' A column with no searchable text yields 0, which FindInGrid treats as no match.
        If textToSearch = "" Then
            Exit Function
        End If

        ' For rows past the first, the text is cut just after the start of that row's number
        ' marker, so earlier rows cannot match. If the marker is absent, InStr gives 0 and the
        ' whole text is kept.
        If rowStart <> 1 Then
            searchString = m_rowDelimiter & rowStart & m_rowDelimiter
            secondRowDelimiterPosition = InStr(textToSearch, searchString)
            textToSearch = textToSearch.Substring(secondRowDelimiterPosition)
        End If

        errorLine = 4

        ' Binary compare makes the search case-sensitive. The untyped InStr follows Option Compare
        ' Text and ignores case.
        If caseSensitive Then
            primaryPosition = InStr(textToSearch, searchFor, CompareMethod.Binary)
        Else
            primaryPosition = InStr(textToSearch, searchFor)
        End If

        If primaryPosition > 0 Then
            errorLine = 6
            ' Steps back from the match to the delimiter closing the row number, then to the one
            ' opening it, and takes the text between them.
            firstRowDelimiterPosition = InStrRev(textToSearch, m_rowDelimiter, primaryPosition)
            secondRowDelimiterPosition = InStrRev(textToSearch, m_rowDelimiter, firstRowDelimiterPosition - 1)
            secondRowDelimiterPosition += 1
            rowLen = firstRowDelimiterPosition - Len(m_rowDelimiter) + 1 - secondRowDelimiterPosition
            rowString = textToSearch.Substring(secondRowDelimiterPosition, rowLen)
            ' A non-numeric slice leaves rowFound at 0, so a match that can't be tied to a row
            ' number counts as no match.
            If IsNumeric(rowString) Then
                rowFound = rowString
            End If
        End If

        Return rowFound

ErrHandler:
        YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.FindRow")
    End Function

    ''' <summary>
    ''' Moves the grid cursor to the next cell after the current one that contains the Find box
    ''' text, or reports that no more matches exist.
    ''' </summary>
    Private Sub RibbonButtonFindNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonFindNext.Click
        On Error GoTo ErrHandler

        Dim searchFor As String
        Dim result As CCoordinate
        Dim caseSensitive As Boolean
        Dim fullMatch As Boolean
        Dim wrap As Boolean
        Dim rowStart As Integer
        Dim colStart As Integer
        Dim reachedEnd As Boolean

        searchFor = RibbonTextBoxFind.Text
        If searchFor = "" Then Exit Sub
        rowStart = grdRules.Row
        colStart = grdRules.Col

        WriteToLog("FindNext", "Was starting at " & rowStart & ", " & colStart)
        reachedEnd = False
        ' Advancing one column keeps the current cell from matching again. Past column 11 the
        ' search continues at column 0 of the next row.
        colStart += 1
        If colStart > 11 Then
            colStart = 0
            rowStart += 1
            If rowStart > grdRules.Rows.Count Then reachedEnd = True
        End If

        If reachedEnd = True Then
            MsgBox("No more matches were found.", MsgBoxStyle.OkOnly, "Power Rules Manager")
        Else
            WriteToLog("FindNext", "Now starting at " & rowStart & ", " & colStart)
            ' Find Next always searches without regard to case and for partial text.
            caseSensitive = False
            fullMatch = False
            wrap = False
            result = FindInGrid(searchFor, rowStart, colStart, caseSensitive, fullMatch, wrap)
            If result Is Nothing Then
                MsgBox("No more matches were found.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Else
                ' Moves the cursor and a one-cell selection onto the match, so the next click
                ' continues from there.
                grdRules.Row = result.Row
                grdRules.Col = result.Col
                grdRules.Select(result.Row, result.Col, result.Row, result.Col, True)
                searchFor = grdRules(result.Row, result.Col)
                grdRules.FindRow(searchFor, result.Row, result.Col, caseSensitive, fullMatch, wrap)
            End If
        End If

        Exit Sub
ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonFindNext")
    End Sub

    ''' <summary>
    ''' Shows the replace dialog modally, handing it the Outlook application, the rules and the
    ''' grid. If it closes with OK, all rules are saved. DialogResult.OK and MsgBoxResult.Ok share
    ''' the value 1, so the comparison holds.
    ''' </summary>
    Private Sub RibbonButtonReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonReplace.Click
        Dim frmReplace As frmReplace
        Dim vbResult As MsgBoxResult

        frmReplace = New frmReplace
        frmReplace.olApp = m_olApp
        frmReplace.Rules = m_olRules
        frmReplace.Grid = grdRules

        vbResult = frmReplace.ShowDialog()
        frmReplace = Nothing
        WriteToLog("RibbonButtonReplace", "vbResult: " & vbResult)
        If vbResult = MsgBoxResult.Ok Then
            WriteToLog("RibbonButtonReplace", "Saving all rules")
            RibbonButtonSaveAll_Click(Me, New System.EventArgs)
        End If

    End Sub
#End Region

#Region "Print, Save As"
    ''' <summary>
    ''' Writes every grid row, header included, to a temporary .csv file and opens it with the
    ''' program the shell associates with CSV files. Empty cells become a single space, so column
    ''' positions stay aligned.
    ''' </summary>
    Private Sub RibbonButtonPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonPrint.Click
        On Error GoTo ErrHandler

        Dim theRow As String
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim outFilePath As String
        Dim psi As Process
        Dim rowList As List(Of String)

        rowList = New List(Of String)

        'Write out the grid to a CSV file
        For rowIndex = 0 To grdRules.Rows.Count - 1
            theRow = ""
            For colIndex = 0 To grdRules.Cols.Count - 1
                If Not grdRules.Rows(rowIndex)(colIndex) Is Nothing Then
                    theRow = theRow & IIf(colIndex = 0, "", ",") & grdRules.Rows(rowIndex)(colIndex).ToString
                Else
                    theRow = theRow & IIf(colIndex = 0, "", ",") & " "
                End If
            Next colIndex
            rowList.Add(theRow)
        Next rowIndex

        ' The GUID-based temp name has its .tmp extension changed to .csv so the shell picks the
        ' CSV handler.
        outFilePath = YSUtil_GetTempFileNameGUID("TEMP")
        outFilePath = outFilePath.Replace(".tmp", ".csv")
        Using outFile As New System.IO.StreamWriter(outFilePath)
            For rowIndex = 0 To rowList.Count - 1
                outFile.WriteLine(rowList(rowIndex))
            Next rowIndex
        End Using

        psi = New Process
        psi.StartInfo.FileName = outFilePath
        ' UseShellExecute is needed to open a document through its file association rather than
        ' start it as an executable.
        psi.StartInfo.UseShellExecute = True
        psi.StartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(outFilePath)
        psi.Start()

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonPrint")
    End Sub

    ''' <summary>
    ''' Shows the save dialog suggesting savePath's file name and returns the chosen path, or "" on
    ''' cancel or error. The chosen folder is remembered for the next call.
    ''' </summary>
    Public Function SaveAs(ByRef savePath As String) As String
        On Error GoTo ErrHandler

        Dim lastPath As String
        Dim theDirectoryName As String
        Dim theFileName As String
        Dim dlgResult As DialogResult

        SaveAs = ""
        ' The last-used folder is kept in the application's VB registry settings under
        ' "SaveAsMRUPath".
        lastPath = GetSetting(YSUtil_GetAppTitle, "PowerRulesManager", "SaveAsMRUPath", "")
        theDirectoryName = System.IO.Path.GetDirectoryName(savePath)
        theFileName = System.IO.Path.GetFileName(savePath)
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.AutoUpgradeEnabled = True
        SaveFileDialog1.CheckPathExists = True
        SaveFileDialog1.DefaultExt = "txt"
        SaveFileDialog1.FileName = theFileName
        SaveFileDialog1.Filter = "XLS Files (*.xls)|*.xls|TXT Files (*.txt)|*.txt|CSV Files (*.csv)|*.csv"
        SaveFileDialog1.Title = "Choose where to save the file"

        ' A remembered folder takes precedence over the folder of the suggested path.
        If lastPath <> "" Then
            SaveFileDialog1.InitialDirectory = lastPath
        Else
            SaveFileDialog1.InitialDirectory = theDirectoryName
        End If

        dlgResult = SaveFileDialog1.ShowDialog()
        If dlgResult = DialogResult.OK Then
            SaveAs = SaveFileDialog1.FileName
            lastPath = System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName)
            SaveSetting(YSUtil_GetAppTitle(), "PowerRulesManager", "SaveAsMRUPath", lastPath)
        End If

        Exit Function
ErrHandler:
        SaveAs = ""
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "PowerRulesManager.SaveAs")
    End Function

    ''' <summary>
    ''' Save As: the grid's rows go to the chosen file as text, comma-delimited for CSV and
    ''' tab-delimited for TXT and XLS.
    ''' </summary>
    Private Sub RibbonButtonSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonSave.Click
        On Error GoTo ErrHandler

        ' An empty path means the dialog was cancelled or failed, so nothing is written.
        Dim outFilePath As String = SaveAs(YSUtil_GetUserDefaultFolder(False) & "Rules.txt")
        If outFilePath = "" Then Exit Sub
        ' Under Option Compare Text the extension test ignores case, so ".CSV" also gets commas.
        Dim delimiter As String = IIf(System.IO.Path.GetExtension(outFilePath) = ".csv", ",", vbTab)
        ' StreamWriter replaces an existing file of the same name. Empty cells are written as a
        ' space.
        Using outFile As New System.IO.StreamWriter(outFilePath)
            For rowIndex As Integer = 0 To grdRules.Rows.Count - 1
                Dim cells As New List(Of String)
                For colIndex As Integer = 0 To grdRules.Cols.Count - 1
                    cells.Add(If(grdRules(rowIndex, colIndex) Is Nothing, " ", grdRules(rowIndex, colIndex).ToString))
                Next colIndex
                outFile.WriteLine(String.Join(delimiter, cells))
            Next rowIndex
        End Using

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonSave")
    End Sub
#End Region

#Region "Validations"
    ''' <summary>
    ''' Sorts the grid by rule name and flags each rule whose name equals the next row's. The
    ''' violators are shown through the grid's error display, or a message is given when none are
    ''' found.
    ''' </summary>
    Private Sub RibbonButtonValidateRuleNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonButtonValidateRuleNames.Click
        On Error GoTo ErrHandler

        Dim rowIndex As Integer
        Dim currRow As C1.Win.C1FlexGrid.Row
        Dim currName As String
        Dim nextRow As C1.Win.C1FlexGrid.Row
        Dim nextName As String
        Dim violator As CRuleViolator

        ' An enabled Save All button means there are unsaved edits, and the checks below read the
        ' grid, so they run only on saved rules.
        If RibbonButtonSaveAll.Enabled = True Then
            MsgBox("You must Save All Rules before performing this action.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        If Not m_ruleViolators Is Nothing Then
            m_ruleViolators = Nothing
        End If
        m_ruleViolators = New ObjectModel.Collection(Of CRuleViolator)

        ' Sorting on the name column puts equal names in adjacent rows, so comparing neighbours
        ' finds every duplicate.
        grdRules.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 3)

        ' Stops one short of the last row because each row is paired with the next. Three equal
        ' names give two violators. Starts below the fixed header row, whose caption "Name" is no
        ' rule's name.
        For rowIndex = grdRules.Rows.Fixed To grdRules.Rows.Count - 2
            currRow = grdRules.Rows(rowIndex)
            currName = currRow.Item(3)
            nextRow = grdRules.Rows(rowIndex + 1)
            nextName = nextRow.Item(3)

            ' Option Compare Text makes this test ignore case, so "Work" and "work" count as the
            ' same name.
            If currName = nextName Then
                violator = New CRuleViolator
                ' Row takes the value in column 1, not the grid row index.
                violator.Row = currRow.Item(1)
                violator.Col = 3
                violator.Description = "This rule has the same name as the one in row " & nextRow(1)
                m_ruleViolators.Add(violator)
            End If
        Next rowIndex

        If m_ruleViolators.Count > 0 Then
            grdRules.ShowErrors = True
            grdRules.Refresh()
        Else
            MsgBox("There were no rules with duplicate names found.", MsgBoxStyle.OkOnly, "Power Rules Manager")
        End If

        Exit Sub
ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateRuleNames")
    End Sub

    ''' <summary>
    ''' Finds rules that match their sorted neighbour on columns 5 to 8, ignoring case. It records
    ''' each as a violator whose OtherRule is the neighbour, then asks through frmFixWanted whether
    ''' the duplicates should be removed.
    ''' </summary>
    Private Sub RibbonButtonValidateDuplicates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RibbonButtonValidateDuplicates.Click
        On Error GoTo ErrHandler

        Dim rowIndex As Integer
        Dim currRow As C1.Win.C1FlexGrid.Row
        Dim currFrom As String
        Dim currFolder As String
        Dim currFlag As String
        Dim nextRow As C1.Win.C1FlexGrid.Row
        Dim nextFrom As String
        Dim nextFolder As String
        Dim nextFlag As String
        Dim violator As CRuleViolator
        Dim errorLine As Integer
        Dim currEntityType As String
        Dim nextEntityType As String

        If RibbonButtonSaveAll.Enabled = True Then
            MsgBox("You must Save All Rules before performing this action.", MsgBoxStyle.OkOnly, "Power Rules Manager")
            Exit Sub
        End If

        If Not m_ruleViolators Is Nothing Then
            m_ruleViolators = Nothing
        End If
        m_ruleViolators = New ObjectModel.Collection(Of CRuleViolator)

        errorLine = 2
        ' Sorting on columns 5 through 8 places rules with equal values in those columns next to
        ' each other.
        grdRules.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 5, 8)

        ' errorLine marks each read and conversion, so the handler's message tells which step
        ' failed.
        errorLine = 4
        ' Starts at row 1, so row 0 is never compared. Only neighbours after the sort on columns 5
        ' to 8 are checked.
        For rowIndex = 1 To grdRules.Rows.Count - 2
            errorLine = 6
            currRow = grdRules.Rows(rowIndex)
            errorLine = 7
            currFrom = currRow.Item(5)
            currFrom = currFrom.ToLower
            errorLine = 8
            nextRow = grdRules.Rows(rowIndex + 1)
            nextFrom = nextRow.Item(5)
            nextFrom = nextFrom.ToLower

            WriteToLog("ValidateDuplicates", "Compare " & rowIndex & ": " & vbCrLf & currRow(1) & " " & currRow(3) & vbTab & currRow(6) & vbTab & currRow(7) _
            & vbCrLf & nextRow(1) & " " & nextRow(3) & vbTab & nextRow(6) & vbTab & nextRow(7))

            If currFrom = nextFrom Then
                errorLine = 10
                currFolder = currRow.Item(6)
                currFolder = currFolder.ToLower
                errorLine = 12
                nextFolder = nextRow.Item(6)
                nextFolder = nextFolder.ToLower
                If currFolder = nextFolder Then
                    errorLine = 14
                    currFlag = currRow.Item(7)
                    currFlag = currFlag.ToLower
                    errorLine = 16
                    nextFlag = nextRow.Item(7)
                    nextFlag = nextFlag.ToLower
                    If currFlag = nextFlag Then
                        errorLine = 18
                        currEntityType = currRow.Item(8)
                        currEntityType = currEntityType.ToLower
                        errorLine = 20
                        nextEntityType = nextRow.Item(8)
                        nextEntityType = nextEntityType.ToLower
                        If currEntityType = nextEntityType Then
                            errorLine = 22
                            violator = New CRuleViolator
                            violator.Row = currRow.Item(1)
                            violator.Col = 1
                            violator.Description = "This rule is identical to rule " & nextRow(1)
                            ' FixChosen deletes the rule named in OtherRule. With three identical
                            ' rules A, B and C, the pairs (A,B) and (B,C) give OtherRule B and C,
                            ' so both are removed and A is kept.
                            violator.OtherRule = nextRow(1)
                            m_ruleViolators.Add(violator)
                            WriteToLog("ValidateDuplicates", "Rule " & violator.Row & " and rule " & violator.OtherRule & " are identical")
                        End If
                    End If
                End If
            End If
        Next rowIndex

        errorLine = 30
        If m_ruleViolators.Count > 0 Then
            grdRules.ShowErrors = True
            grdRules.Refresh()

            ' The fix form is reused across runs. It is recreated when a previous one has been
            ' closed and disposed.
            If m_myFrmFixWanted Is Nothing Then m_myFrmFixWanted = New frmFixWanted
            If m_myFrmFixWanted.IsDisposed Then
                m_myFrmFixWanted = Nothing
                m_myFrmFixWanted = New frmFixWanted
            End If

            If m_ruleViolators.Count = 1 Then
                m_myFrmFixWanted.ViolationDescription = "There was 1 duplicate rule that was found.  Would you like to have it removed?"
            Else
                m_myFrmFixWanted.ViolationDescription = "There were " & m_ruleViolators.Count & " duplicates that were found.  Would you like to have them removed?"
            End If

            ' The type tells FixChosen which of its fixes to apply once the user answers.
            m_ruleViolatorsType = m_ruleViolatorsTypeDuplicateRules
            ' The form is modeless, so the work continues in m_myFrmFixWanted_FixChosen when it
            ' raises FixChosen.
            m_myFrmFixWanted.Show()
        Else
            MsgBox("There were no duplicate rules found.", MsgBoxStyle.OkOnly, "Power Rules Manager")
        End If

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.RibbonButtonValidateDuplicates")

    End Sub

    ''' <summary>
    ''' Applies the fix chosen for the current m_ruleViolators according to m_ruleViolatorsType:
    ''' delete duplicates, enable stop-processing, or merge conditions. It then clears the
    ''' violators, hides the errors and saves.
    ''' </summary>
    Private Sub m_myFrmFixWanted_FixChosen(ByVal FixWanted As Boolean) Handles m_myFrmFixWanted.FixChosen
        On Error GoTo ErrHandler

        Dim violator As CRuleViolator
        Dim rule As Outlook.Rule
        Dim rule2Delete As Outlook.Rule
        Dim powerRule As CPowerRule
        Dim idex As Integer
        Dim otherRule As Integer
        Dim delRuleSet As SortedSet(Of Integer)
        Dim ruleFound As Boolean
        Dim rulesToOrder() As Integer
        Dim r As Integer
        Dim conditions As Outlook.RuleConditions

        ' Declining leaves m_ruleViolators and the grid's error display as they are.
        If FixWanted = False Then
            Exit Sub
        End If

        If m_ruleViolatorsType = m_ruleViolatorsTypeDuplicateRules Then
            'Need to remove duplicate rules
            delRuleSet = New SortedSet(Of Integer)
            For idex = 0 To m_ruleViolators.Count - 1
                violator = m_ruleViolators(idex)
                otherRule = violator.OtherRule
                'Put all rules to delete into a sorted collection
                delRuleSet.Add(otherRule)
                violator = Nothing
            Next idex

            'Sort it to find/dedup
            ReDim rulesToOrder(m_ruleViolators.Count)
            delRuleSet.CopyTo(rulesToOrder)
            Dim isize As Integer = rulesToOrder.GetLength(0)
            'Now process the deletion from the highest rule index down to the lowest
            'Doing so will keep the rule indexes for deletion accurate

            For idex = isize To 1 Step -1
                otherRule = rulesToOrder(idex - 1)
                ruleFound = False
                'delete the rule
                WriteToLog("DuplicateRuleRemover", "Looking to remove rule " & otherRule)
                ' Scans for the rule whose ExecutionOrder equals the number. If none matches, the
                ' miss is only logged.
                For r = m_olRules.Count To 1 Step -1
                    rule = m_olRules(r)
                    If rule.ExecutionOrder = otherRule Then
                        WriteToLog("DuplicateRuleRemover", "Removing rule " & rule.ExecutionOrder & " (" & rule.Name & ")")
                        m_olRules.Remove(otherRule)
                        ruleFound = True
                        Exit For
                    End If
                    rule = Nothing
                Next r
                If ruleFound = False Then
                    WriteToLog("DuplicateRuleRemover", "*** Could not find rule " & otherRule)
                End If

            Next idex
        ElseIf m_ruleViolatorsType = m_ruleViolatorsTypeStopProcessingMoreRules Then
            'Need to disable any rules with like recipients, but differing names
            For idex = 0 To m_ruleViolators.Count - 1
                violator = m_ruleViolators(idex)
                ' The number from grid column 1 is used directly as the index into m_olRules.
                rule = m_olRules(violator.Row)
                powerRule = New CPowerRule(rule)
                powerRule.EnableAction(Outlook.OlRuleActionType.olRuleActionStop)
                powerRule = Nothing
                rule = Nothing
            Next idex
        ElseIf m_ruleViolatorsType = m_ruleViolatorsTypeConsolidateRules Then
            'Consolidate rules
            For idex = m_ruleViolators.Count - 1 To 0 Step -1
                ' With 4 violators, the first pass has idex 3 and shows "Consolidating rule 1 of
                ' 4".
                SetStatusText("Consolidating rule " & (m_ruleViolators.Count - idex) & " of " & m_ruleViolators.Count)
                violator = m_ruleViolators(idex)
                rule = m_olRules(violator.Row)
                rule2Delete = m_olRules(violator.OtherRule)
                powerRule = New CPowerRule(rule)
                conditions = rule2Delete.Conditions

                ' When the conditions can't be appended, the violator is dropped so the second
                ' loop keeps its other rule.
                If Not powerRule.AppendConditions(conditions) Then
                    'We need to delete this violator from the eventual list
                    'of violators to remove
                    m_ruleViolators.RemoveAt(idex)
                Else
                    FixRuleName(powerRule)
                End If

                powerRule = Nothing
                rule2Delete = Nothing
                rule = Nothing
            Next idex

            ' Other rules are removed only after every merge is done, so every rule2Delete read
            ' above still existed.
            For idex = m_ruleViolators.Count - 1 To 0 Step -1
                violator = m_ruleViolators(idex)
                'Then delete the original rule
                m_olRules.Remove(violator.OtherRule)
            Next idex

        End If

        ' Clearing the violators and saving makes the grid match the modified rules.
        m_ruleViolators = Nothing
        grdRules.ShowErrors = False
        SaveRules(True)
        RibbonButtonSaveAll_Click(Me, New EventArgs)

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.FixChosen")

    End Sub

    ''' <summary>
    ''' Removes the suffixes " (1)" to " (10)" wherever they occur in the rule's name.
    ''' String.Replace compares case-sensitively regardless of Option Compare Text. For example,
    ''' "Boss (2)" becomes "Boss", while "Boss (11)" is left unchanged.
    ''' </summary>
    Private Function FixRuleName(powerRule As CPowerRule) As Boolean
        'This function will remove the " (1)" at the end of rule names
        Dim ruleName As String

        'Ensure that there are no residual values from a duplication operation
        ruleName = powerRule.Name
        ruleName = ruleName.Replace(" (1)", "")
        ruleName = ruleName.Replace(" (2)", "")
        ruleName = ruleName.Replace(" (3)", "")
        ruleName = ruleName.Replace(" (4)", "")
        ruleName = ruleName.Replace(" (5)", "")
        ruleName = ruleName.Replace(" (6)", "")
        ruleName = ruleName.Replace(" (7)", "")
        ruleName = ruleName.Replace(" (8)", "")
        ruleName = ruleName.Replace(" (9)", "")
        ' " (1)" cannot match inside " (10)" because the text after the digit 1 differs, so
        ' running it first doesn't spoil this replacement.
        ruleName = ruleName.Replace(" (10)", "")

        powerRule.Name = ruleName

    End Function

#End Region

End Class
