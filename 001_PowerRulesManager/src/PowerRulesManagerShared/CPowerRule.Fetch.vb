' Part of CPowerRule that turns stored text back into Outlook objects and writes a readable rule
' description. FetchFolder splits a backslash path, checks for the named store and walks each
' segment down from a starting folder, creating any folder it cannot find. FetchImportance and
' FetchMarkInterval map enum names to values, and FetchMarkIntervalText maps a mark interval back
' to display text. RTFText writes the rule's sentence into a RichTextBoxEx and rebuilds
' m_ruleACEList from the allowable conditions, actions and exceptions. Errors are shown in a
' message box through CYSUtil rather than thrown.
#Region " Option Statements "

Option Compare Text
Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop.Outlook
Imports RichTextBoxEx
Imports ElnetoShared

#End Region

Namespace PowerRulesManagerShared

	Partial Public Class CPowerRule
		Implements Rule

#Region " Private services "

		''' <summary>
		''' Resolves or creates the folder for a path. It returns Nothing when the store is missing
		''' and creation is off, or after an error. For example, "\Mailbox\Inbox\Projects" splits
		''' into {"Mailbox","Inbox","Projects"}; when the store is found, the walk starts at index 1
		''' under the store root.
		''' </summary>
		Private Function FetchFolder(ByVal olNamespace As [NameSpace], ByVal folderName As String) As Folder

			' String.Split needs a String array of separators, so the array first holds "\" and is
			' then reused for the parts.
			Dim pathParts() As String = {"\"}

			On Error GoTo PROC_ERR

			' BLST records the last step reached so the error message can report it.
			Dim BLST As Integer = 2

			FetchFolder = Nothing
			Dim folderObj As MAPIFolder = Nothing
			Dim skipBecauseInbox As Boolean = False
			Dim startFolder As Integer = 0

			BLST = 4
			GlobalShared.WriteToLog("FetchFolder", "Path: " & folderName)
			' RemoveEmptyEntries drops the empty entry from the leading backslash. An empty path
			' leaves no parts, so pathParts(0) below raises an error and control goes to PROC_ERR.
			pathParts = folderName.Split(pathParts, StringSplitOptions.RemoveEmptyEntries)

			Dim subFolders As Folders = olNamespace.Folders
			Dim partName As String

			BLST = 6

			Dim findTheFolder As Boolean = False

			'Use a string name for the store...GUIDs are too difficult to parse correctly...
			Dim storeName As String = String.Empty
			storeName = pathParts(0)
			' A "/" inside a segment is stored as "%2F", and each segment is decoded before use.
			storeName = storeName.Replace("%2F", "/")

			Dim storeFound As Boolean
			GlobalShared.WriteToLog("FetchFolder", "Looking for store: " & storeName)

			BLST = 8
			storeFound = StoreIsPresent(olNamespace, storeName)
			If storeFound Then
				BLST = 10
				GlobalShared.WriteToLog("FetchFolder", "Store found")
				' The store is opened by m_storeId, not by the name that was just checked.
				Dim thisRuleStore As Store = olNamespace.GetStoreFromID(m_storeId)
				subFolders = Nothing
				folderObj = thisRuleStore.GetRootFolder()
				subFolders = folderObj.Folders
				GlobalShared.WriteToLog("FetchFolder", "Store found, starting in folder: " & folderObj.FolderPath)
				folderObj = Nothing
				' Index 0 names the store, which is already resolved as the root.
				startFolder = 1
			Else
				BLST = 12
				GlobalShared.WriteToLog("FetchFolder", "Store not found")
				Dim bCreate As Boolean
				' The setting is read with a default of False. When it is off, the function exits
				' without walking the path.
				bCreate = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "PowerRulesManager", "CreateRootFoldersWanted", CStr(False)))
				If bCreate Then
					findTheFolder = True
					GlobalShared.WriteToLog("FetchFolder", "findTheFolder: " & CStr(findTheFolder))
				Else
					GlobalShared.WriteToLog("FetchFolder", "Note: User elected to not create unresolved folder paths...exiting")
					Exit Function
				End If
			End If

			' Unless an Inbox or All Public Folders segment resets the start, a missing store
			' leaves startFolder at 0. The walk then begins in the namespace's top-level Folders,
			' with the store name as its first segment.
			If findTheFolder Then

				BLST = 14
				' Contains is case-sensitive, but the = test on each part ignores case because of
				' Option Compare Text.
				If folderName.Contains("\Inbox") Then
					BLST = 16
					For idx As Integer = 0 To pathParts.Length - 1
						partName = pathParts(idx)
						partName = partName.Replace("%2F", "/")
						If partName = "Inbox" Then

							' The walk resumes after the Inbox segment, relative to
							' m_olInboxFolder's children.
							startFolder = idx + 1
							subFolders = Nothing
							subFolders = m_olInboxFolder.Folders
							GlobalShared.WriteToLog("FetchFolder", "Starting from Inbox")
							Exit For
						End If
					Next
				ElseIf folderName.Contains("\All Public Folders") Then
					BLST = 18
					For idx As Integer = 0 To pathParts.Length - 1
						partName = pathParts(idx)
						partName = partName.Replace("%2F", "/")
						If partName = "All Public Folders" Then
							startFolder = idx + 1
							folderObj = olNamespace.GetDefaultFolder(OlDefaultFolders.olPublicFoldersAllPublicFolders)
							subFolders = Nothing
							subFolders = folderObj.Folders
							folderObj = Nothing
							Exit For
						End If
					Next
				Else

				End If
			End If

			BLST = 20
			GlobalShared.WriteToLog("FetchFolder", "Rolling through subfolders " & CStr(startFolder) & " to " & CStr(pathParts.Length))

			For idx As Integer = startFolder To pathParts.Length - 1
				BLST = 22
				folderObj = Nothing

				partName = pathParts(idx)
				partName = partName.Replace("%2F", "/")
				GlobalShared.WriteToLog("FetchFolder", "Checking for subfolder part " & CStr(idx) & " '" & partName & "'")

				' Item raises an error when the name is absent, and Resume Next turns that into a
				' Nothing folderObj.
				On Error Resume Next
				folderObj = subFolders.Item(partName)
				Err.Clear()
				On Error GoTo PROC_ERR

				If folderObj Is Nothing Then
					BLST = 26
					'ERROR when deleting a folder, then creating a folder of the same name
					'I think it kinda ends up adding a subfolder to the deleted subfolder

					folderObj = subFolders.Add(partName, System.Reflection.Missing.Value)
					' If Add under the current parent gives nothing, the segment is looked up and
					' then added directly under the Inbox.
					If folderObj Is Nothing Then
						On Error Resume Next
						folderObj = m_olInboxFolder.Folders.Item(partName)
						Err.Clear()
						On Error GoTo PROC_ERR
						If folderObj Is Nothing Then
							folderObj = m_olInboxFolder.Folders.Add(partName, System.Reflection.Missing.Value)
							If folderObj Is Nothing Then
							Else
								GlobalShared.WriteToLog("FetchFolder", "Successfully added " & folderObj.FolderPath & " to the Inbox")
							End If
						Else
							GlobalShared.WriteToLog("FetchFolder", "Found " & folderObj.FolderPath & " under the Inbox")
						End If
					Else
						GlobalShared.WriteToLog("FetchFolder", "Successfully added " & folderObj.FolderPath)
					End If
				End If

				' When every attempt gives Nothing, reading Folders raises an error, which is
				' reported as step 28.
				BLST = 28
				subFolders = Nothing
				subFolders = folderObj.Folders
			Next

			subFolders = Nothing
			' If the path names only the store, the loop never runs and folderObj is still Nothing
			' from above, so "\Mailbox" returns Nothing.
			FetchFolder = CType(folderObj, Folder)
			Exit Function

PROC_ERR:
			CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(BLST) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchFolder")
		End Function

		''' <summary>
		''' Under Option Compare Text the match ignores case, so "OLIMPORTANCEHIGH" gives High. Any
		''' other text, including empty, gives Normal.
		''' </summary>
		Private Function FetchImportance(ByVal olNamespace As [NameSpace], ByVal importanceName As String) As OlImportance

			On Error GoTo PROC_ERR

			FetchImportance = OlImportance.olImportanceNormal

			' ToString yields the member name, e.g. "olImportanceLow".
			If importanceName = OlImportance.olImportanceLow.ToString Then
				Return OlImportance.olImportanceLow
			ElseIf importanceName = OlImportance.olImportanceHigh.ToString Then
				Return OlImportance.olImportanceHigh
			Else
				Return OlImportance.olImportanceNormal
			End If

PROC_ERR:
			CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchImportance")
		End Function

		Private Function FetchMarkInterval(ByVal olNamespace As [NameSpace], ByVal markIntervalName As String) As OlMarkInterval

			On Error GoTo PROC_ERR

			FetchMarkInterval = OlMarkInterval.olMarkNextWeek

			If markIntervalName = OlMarkInterval.olMarkNoDate.ToString Then
				Return OlMarkInterval.olMarkNoDate
			ElseIf markIntervalName = OlMarkInterval.olMarkThisWeek.ToString Then
				Return OlMarkInterval.olMarkThisWeek
			ElseIf markIntervalName = OlMarkInterval.olMarkToday.ToString Then
				Return OlMarkInterval.olMarkToday
			ElseIf markIntervalName = OlMarkInterval.olMarkTomorrow.ToString Then
				Return OlMarkInterval.olMarkTomorrow
			ElseIf markIntervalName = "complete" Or markIntervalName = "Complete" Then
				Return OlMarkInterval.olMarkComplete
			Else
				Return OlMarkInterval.olMarkNextWeek
			End If

PROC_ERR:
			CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchMarkInterval")
		End Function

		''' <summary>
		''' Gives the display text for an interval. Values not listed fall back to "Next week".
		''' </summary>
		Private Function FetchMarkIntervalText(ByVal markInterval As OlMarkInterval) As String

			Dim retObj As String = "Next week"

			If markInterval = OlMarkInterval.olMarkNextWeek Then
				retObj = "Next week"
			ElseIf markInterval = OlMarkInterval.olMarkNoDate Then
				retObj = "No date"
			ElseIf markInterval = OlMarkInterval.olMarkThisWeek Then
				retObj = "This week"
			ElseIf markInterval = OlMarkInterval.olMarkToday Then
				retObj = "Today"
			ElseIf markInterval = OlMarkInterval.olMarkTomorrow Then
				retObj = "Tomorrow"
			ElseIf markInterval = CType(9, OlMarkInterval) Or markInterval = OlMarkInterval.olMarkComplete Then
				retObj = "Complete"
			End If

			Return retObj
		End Function

#End Region

#Region " shared services "

		''' <summary>
		''' Appends the description at the current selection and returns True. On error it shows a
		''' message box and returns False.
		''' </summary>
		Public Function RTFText(ByVal rtfExRuleAsText As RichTextBoxEx.RichTextBoxEx) As Boolean

			On Error GoTo PROC_ERR

			RTFText = False

			Dim strRuleDescription As String

			If Me.RuleType = OlRuleType.olRuleReceive Then
				strRuleDescription = "When a message is received, " & vbNewLine
			Else
				strRuleDescription = "When a message is sent, " & vbNewLine
			End If

			rtfExRuleAsText.SelectedText = strRuleDescription

			' Conditions, actions and exceptions are written in that order after the opening
			' sentence.
			Me.ConditionsAsRTF(rtfExRuleAsText, False)
			Me.ActionsAsRTF(rtfExRuleAsText, False)
			Me.ExceptionsAsRTF(rtfExRuleAsText, False)
			rtfExRuleAsText.Rtf &= vbNewLine

			' The list is rebuilt on each call. Its first entry is the rule type name, followed by
			' tagged integer codes; a condition with value 3 becomes "Condition::3".
			m_ruleACEList = Nothing
			m_ruleACEList = New Collection(Of String)

			m_ruleACEList.Add(Me.RuleType.ToString)

			Dim olCondition As OlRuleConditionType
			Dim olAction As OlRuleActionType
			Dim olException As OlRuleConditionType

			Dim BCTR As Integer

			For BCTR = 0 To m_allowableConditions.Count - 1

				olCondition = m_allowableConditions(BCTR)
				m_ruleACEList.Add("Condition::" & CStr(CInt(olCondition)))

			Next BCTR

			For BCTR = 0 To m_allowableActions.Count - 1

				olAction = m_allowableActions(BCTR)
				m_ruleACEList.Add("Action::" & CStr(CInt(olAction)))

			Next BCTR

			For BCTR = 0 To m_allowableExceptions.Count - 1

				olException = m_allowableExceptions(BCTR)
				m_ruleACEList.Add("Exception::" & CStr(CInt(olException)))

			Next BCTR

			' Moves the caret to the start so the text is shown from the top.
			rtfExRuleAsText.rtb.Select(0, 0)
			Return True

PROC_ERR:
			CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RTFText")
		End Function

#End Region

	End Class

End Namespace
