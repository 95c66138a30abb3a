' Converts between Outlook importance and flag-interval enums and their text forms, and renders a
' rule as readable rich text. Option Compare Text makes every string comparison here
' case-insensitive. RTFText writes a header line, then calls the condition, action and exception
' writers in that order on the same box. It then rebuilds m_ruleACEList from the
' allowable-condition, action and exception collections that the rest of the class keeps. The
' parsing helpers and RTFText return their preset default when an error reaches the handler, after
' showing a message box.
Option Compare Text

Imports RichTextBoxLinks
Imports ElnetoShared.CYSUtil

Partial Public Class CPowerRule
	Implements Microsoft.Office.Interop.Outlook.Rule

	''' <summary>
	''' FetchImportance
	''' </summary>
	''' <param name="olNamespace">Outlook namespace name</param>
	''' <param name="importanceName">importance text string</param>
	Private Function FetchImportance( _
							ByVal olNamespace As Microsoft.Office.Interop.Outlook.NameSpace, _
							ByVal importanceName As String) As Microsoft.Office.Interop.Outlook.OlImportance

		On Error GoTo ErrorHandler

		' Preset so an error, which jumps past the Returns to the handler and then falls out,
		' still yields Normal.
		FetchImportance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal

		' Enum ToString gives the member name, so the input must be e.g. "olImportanceLow" (any
		' case); anything else, including empty, gives Normal.
		If importanceName = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceLow.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlImportance.olImportanceLow
		ElseIf importanceName = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh
		Else
			Return Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal
		End If

ErrorHandler:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchImportance")
	End Function

	''' <summary>
	''' FetchMarkInterval
	''' </summary>
	''' <param name="olNamespace">Outlook namespace name</param>
	''' <param name="markIntervalName">mark interval text string</param>
	Private Function FetchMarkInterval(
						ByVal olNamespace As Microsoft.Office.Interop.Outlook.NameSpace,
						ByVal markIntervalName As String) As Microsoft.Office.Interop.Outlook.OlMarkInterval

		On Error GoTo ErrorHandler

		' Default returned if the handler runs; unmatched names also map to next week.
		FetchMarkInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNextWeek

		' Matches member names such as "olMarkToday", not display texts like "Today".
		If markIntervalName = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNoDate.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNoDate
		ElseIf markIntervalName = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkThisWeek.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkThisWeek
		ElseIf markIntervalName = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkToday.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkToday
		ElseIf markIntervalName = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkTomorrow.ToString Then
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkTomorrow
		ElseIf markIntervalName = "complete" Or markIntervalName = "Complete" Then
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkComplete
		Else
			Return Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNextWeek
		End If

ErrorHandler:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.FetchMarkInterval")
	End Function

	''' <summary>
	''' FetchMarkIntervalText
	''' </summary>
	''' <param name="markInterval"></param>
	''' <remarks>Fetch Outlook mark interval text</remarks>
	Private Function FetchMarkIntervalText(
					ByVal markInterval As Microsoft.Office.Interop.Outlook.OlMarkInterval) _
					As String

		' Values matching no branch keep this "Next week" text.
		Dim markIntervalText As String = "Next week"

		If markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNextWeek Then
			markIntervalText = "Next week"
		ElseIf markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkNoDate Then
			markIntervalText = "No date"
		ElseIf markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkThisWeek Then
			markIntervalText = "This week"
		ElseIf markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkToday Then
			markIntervalText = "Today"
		ElseIf markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkTomorrow Then
			markIntervalText = "Tomorrow"
		ElseIf markInterval = 9 _
		 Or markInterval = Microsoft.Office.Interop.Outlook.OlMarkInterval.olMarkComplete Then
			markIntervalText = "Complete"
		End If

		Return markIntervalText

	End Function

	''' <summary>
	''' RTFText
	''' </summary>
	''' <param name="rtfExRuleAsText"></param>
	Public Function RTFText(rtfExRuleAsText As RichTextBoxEx) As Boolean

		On Error GoTo ErrorHandler

		Dim f As Integer
		' Stays False if an error sends control to the handler, which then falls out of the
		' function.
		RTFText = False
		Dim oConditionType As Microsoft.Office.Interop.Outlook.OlRuleConditionType
		Dim eActionType As Microsoft.Office.Interop.Outlook.OlRuleActionType
		Dim xExceptionType As Microsoft.Office.Interop.Outlook.OlRuleConditionType

		Dim markText As String

		' Any rule type other than receive gets the sent wording.
		If Me.RuleType = Microsoft.Office.Interop.Outlook.OlRuleType.olRuleReceive Then

			markText = "When a message is received, " & vbCrLf

		Else 'olRuleSend

			markText = "When a message is sent, " & vbCrLf

		End If

		' Assigning SelectedText inserts at the caret, so each writer below appends after the
		' previous one; reordering the calls reorders the printed text.
		rtfExRuleAsText.SelectedText = markText

		ConditionsAsRTF(rtfExRuleAsText, False)

		ActionsAsRTF(rtfExRuleAsText, False)

		ExceptionsAsRTF(rtfExRuleAsText, False)

'--------------------------------------------------------------------------------------------------------
		m_ruleACEList = Nothing
		' Recreated on each call so repeated renders do not accumulate entries.
		m_ruleACEList = New Collection

		' Entry 1 is the rule type's member name, e.g. "olRuleReceive".
		m_ruleACEList.Add(RuleType.ToString)

		' Collections are 1-based; an empty collection skips the loop. CStr of an enum gives its
		' numeric value, so entries read "Condition::" followed by a number, not a name.
		For f = 1 To m_allowableConditions.Count
			oConditionType = CType(m_allowableConditions.Item(f), Microsoft.Office.Interop.Outlook.OlRuleConditionType)
			m_ruleACEList.Add("Condition::" & CStr(oConditionType))
		Next

		For f = 1 To m_allowableActions.Count
			eActionType = CType(m_allowableActions.Item(f), Microsoft.Office.Interop.Outlook.OlRuleActionType)
			m_ruleACEList.Add("Action::" & CStr(eActionType))
		Next

		For f = 1 To m_allowableExceptions.Count
			xExceptionType = CType(m_allowableExceptions.Item(f), Microsoft.Office.Interop.Outlook.OlRuleConditionType)
			m_ruleACEList.Add("Exception::" & CStr(xExceptionType))
		Next

		' Exits before the handler, so the message box appears only on error.
		Return True

ErrorHandler:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RTFText")
	End Function

End Class
