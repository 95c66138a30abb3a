' Wraps one Outlook rule so that the rule members it implements pass straight through to the
' wrapped rule, and adds a folder-name display mode, a joined contacts list and validity checks.
' The constructor reads a stored setting to choose between short and full folder names. Invalid
' runs InvalidConditions, then InvalidActions, then InvalidExceptions, and stops at the first one
' that reports a problem. It records which stage failed in m_invalidACE and the reason in
' m_invalidDescription, so InvalidACE and InvalidDescription only mean something after Invalid has
' run. Option Compare Text makes every "=" on strings here ignore case, which matters for the
' category-name match.
Option Compare Text

Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoShared.CYSUtil

<Serializable()> _
  Partial Public Class CPowerRule
  Implements Outlook.Rule

  'Microsoft.Office.Interop.Outlook.Rule implementation class.  This is needed for proper serialization and for changing the perception of the rules Conditions,
  'Exceptions, Actions, etc. so that they are arrays (under the Outlook type library, they are returned as classes/interfaces instead of arrays, which makes things
  'extremely difficult to work with in our case.

  Private m_olRule As Outlook.Rule

  ''' <summary>
  ''' Each check writes its own text here, and the last writer wins. It is set even when a check
  ''' passes, so it should be read only when Invalid returns True.
  ''' </summary>
  Private m_invalidDescription As String
  ''' <summary>
  ''' Invalid sets this back to 0 on every call before it runs the checks.
  ''' </summary>
  Private m_invalidACE As Integer       '0=OK, 1 = Condition bad, 2 = Action bad, 3 = Exception bad

  Private m_folderShortName As String                             'These properties are meaningul ONLY when extracting
  Private m_folderLongName As String                              'info from the rules wizard...NOTHING else
  ''' <summary>
  ''' Starts from the stored DisplayFullFolderPaths setting in the constructor. Callers can change
  ''' it later through UseFolderShortNames.
  ''' </summary>
  Private m_useFolderShortNames As Boolean

  ''' <summary>
  ''' Zero-based list that ContactNames joins into one display string.
  ''' </summary>
  Private m_contactsList As Specialized.StringCollection

  Private m_allowableConditions As Collection
  Private m_allowableActions As Collection
  Private m_allowableExceptions As Collection
  Private m_ruleACEList As Collection
  Private m_olInboxFolder As MAPIFolder
  Private m_storeNamesList As Collection

  #Region "Object Programming Interface"

#Region "Properties"

  ''' <summary>
  ''' Every rule member that the class forwards goes to olRule, which is kept as given. The settings
  ''' lookup happens once per instance, so a changed setting only affects wrappers created
  ''' afterwards.
  ''' </summary>
  Public Sub New(ByVal olRule As Outlook.Rule)
    Dim ansF As Integer, flagsFromSetting As String

    ' Falls back to "0" when nothing is stored, so by default short folder names are used.
    flagsFromSetting = GetSetting(YSUtil_GetAppTitle, "PowerRulesManager", "DisplayFullFolderPaths", "0")
    ansF = CInt(flagsFromSetting)

    ' Any nonzero number selects full paths. For example, "1" gives m_useFolderShortNames = False
    ' and "0" gives True.
    If ansF <> 0 Then
      'Use full folder path names
      m_useFolderShortNames = False
    Else
      m_useFolderShortNames = True
    End If

    m_olRule = olRule
    m_contactsList = New Specialized.StringCollection
    m_invalidDescription = ""
    m_invalidACE = 0
  End Sub

  ''' <summary>
  ''' Returns the live Outlook collection from the wrapped rule, so changes made through it act on
  ''' the real rule.
  ''' </summary>
  Public ReadOnly Property Actions() As RuleActions Implements Outlook._Rule.Actions
    Get
      Actions = m_olRule.Actions
    End Get
  End Property

  Public ReadOnly Property Application() As Outlook.Application Implements Outlook._Rule.Application
    Get
      Application = m_olRule.Application
    End Get
  End Property

  Public ReadOnly Property [Class]() As OlObjectClass Implements Outlook._Rule.[Class]
    Get
      [Class] = m_olRule.Class
    End Get
  End Property

  Public ReadOnly Property Conditions() As RuleConditions Implements Outlook._Rule.Conditions
    Get
      Conditions = m_olRule.Conditions
    End Get
  End Property

  Public Property Enabled() As Boolean Implements Outlook._Rule.Enabled
    Get
      Enabled = m_olRule.Enabled
    End Get
    Set(ByVal value As Boolean)
      m_olRule.Enabled = value
    End Set
  End Property

  Public ReadOnly Property Exceptions() As RuleConditions Implements Outlook._Rule.Exceptions
    Get
      Exceptions = m_olRule.Exceptions
    End Get
  End Property

  ''' <summary>
  ''' Forwards all four optional arguments unchanged, so Outlook's own defaults apply when they are
  ''' Nothing.
  ''' </summary>
  Public Sub Execute(Optional ByVal ShowProgress As Object = Nothing, Optional ByVal Folder As Object = Nothing, Optional ByVal IncludeSubfolders As Object = Nothing, Optional ByVal RuleExecuteOption As Object = Nothing) Implements Outlook._Rule.Execute
    On Error GoTo ErrHandler
    m_olRule.Execute(ShowProgress, Folder, IncludeSubfolders, RuleExecuteOption)
    Exit Sub

' Shows the general error first, then a second message naming the rule. The folder's name is added
' only when a folder was passed, and it is read late-bound from the Object argument.
ErrHandler:
    YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.Execute")
    If Folder Is Nothing Then
      YSUtil_MsgBox("Error occurred while running rule '" & m_olRule.Name & "'", vbOK, "PowerRulesManager.CPowerRule.Execute")
    Else
      YSUtil_MsgBox("Error occurred while running rule '" & m_olRule.Name & "' on folder '" & Folder.Name & "'", vbOK, "PowerRulesManager.CPowerRule.Execute")
    End If
  End Sub

  Public Property ExecutionOrder() As Integer Implements Outlook._Rule.ExecutionOrder
    Get
      ExecutionOrder = m_olRule.ExecutionOrder
    End Get
    Set(ByVal value As Integer)
      ' Writes straight through to the wrapped rule. No reordering of the other rules happens in
      ' this class.
      m_olRule.ExecutionOrder = value
    End Set
  End Property

  Public ReadOnly Property IsLocalRule() As Boolean Implements Outlook._Rule.IsLocalRule
    Get
      IsLocalRule = m_olRule.IsLocalRule
    End Get
  End Property

  Public Property Name() As String Implements Outlook._Rule.Name
    Get
      Name = m_olRule.Name
    End Get
    Set(ByVal value As String)
      m_olRule.Name = value
    End Set
  End Property

  Public ReadOnly Property Parent() As Object Implements Outlook._Rule.Parent
    Get
      Parent = m_olRule.Parent
    End Get
  End Property

  Public ReadOnly Property RuleType() As OlRuleType Implements Outlook._Rule.RuleType
    Get
      RuleType = m_olRule.RuleType
    End Get
  End Property

  Public ReadOnly Property Session() As Outlook.NameSpace Implements Outlook._Rule.Session
    Get
      Session = m_olRule.Session
    End Get
  End Property

  Public ReadOnly Property FolderShortName() As String
    Get
      FolderShortName = m_folderShortName
    End Get
  End Property

  Public ReadOnly Property FolderLongName() As String
    Get
      FolderLongName = m_folderLongName
    End Get
  End Property

  Public Property UseFolderShortNames() As Boolean
    Get
      UseFolderShortNames = m_useFolderShortNames
    End Get
    Set(ByVal value As Boolean)
      m_useFolderShortNames = value
    End Set
  End Property

  ''' <summary>
  ''' Builds a "; "-separated string. For example, entries A and B give "A; B", and an empty list
  ''' gives "".
  ''' </summary>
  Public ReadOnly Property ContactNames() As String
    Get
      Dim sz As String, i As Integer
      Dim numberOfItems As Integer

      sz = ""
      numberOfItems = m_contactsList.Count
      For i = 1 To numberOfItems
        If (i > 1) Then
          sz = sz & "; "
        End If
        ' The loop counts from 1, but StringCollection is zero-based, hence i - 1.
        sz = sz & m_contactsList(i - 1)
      Next
      ContactNames = sz
    End Get
  End Property


#End Region

  ''' <summary>
  ''' Returns the code left by the most recent call to Invalid: 0 if that call ran no check or found
  ''' nothing, otherwise the stage that failed.
  ''' </summary>
  Public Function InvalidACE() As Integer
    InvalidACE = m_invalidACE
  End Function

  Public Function InvalidDescription() As String
    InvalidDescription = m_invalidDescription
  End Function

  ''' <summary>
  ''' Checks run in a fixed order (conditions, actions, exceptions), and a later check runs only
  ''' when the earlier ones returned False. So at most one stage code is recorded, and it belongs to
  ''' the first failing stage.
  ''' </summary>
  Public Function Invalid() As Boolean
    Dim c As Boolean
    Dim adj As String

    m_invalidACE = 0  'Init
    c = Me.InvalidConditions
    If (c = False) Then
      c = Me.InvalidActions
      If (c = False) Then
        c = Me.InvalidExceptions
        If (c = True) Then
          'Exception
          m_invalidACE = 3
        End If
      Else
        m_invalidACE = 2
      End If
    Else
      m_invalidACE = 1
    End If

    ' Runs only when all three checks passed. A rule whose condition text is empty is then flagged
    ' as a condition problem (code 1), and Invalid returns True with a warning rather than an
    ' error.
    If (m_invalidACE = 0) Then
      adj = Me.ConditionsAsText
      If (adj = "") Then
        m_invalidACE = 1
        c = True
        m_invalidDescription = "Warning: This rule has no conditions, so it will apply to ALL emails. Is this what you intended?"
      End If
    End If

    Invalid = c
  End Function

#End Region

  ''' <summary>
  ''' Does not inspect the rule's exception list. Instead it probes whether the rule can be switched
  ''' on and back, treating a failure as unset options. The ordered step1 values are reported if an
  ''' error interrupts the probe.
  ''' </summary>
  Private Function InvalidExceptions() As Boolean
    Dim c As Boolean
    Dim step1 As Integer

    On Error GoTo ErrHandler

    step1 = 2
    ' Set before the probe so the message is already in place if the probe fails. It is left in
    ' place when the probe succeeds.
    m_invalidDescription = "Rule does not have all options set. Edit this rule to set the options."
    InvalidExceptions = False

    'NOTE: If you poke YOUR OWN custom form applescripts inside outlook, then when you come
    'back from that form, ANY call to outlook will generate an error until you fix it with an
    'SendKeys immediate action back into outlook.  QUIRKS OF LIFE!
    c = m_olRule.Enabled

    Err.Clear()
    step1 = 4
    ' Turns the rule off first so that the next line always writes True as a change, whatever the
    ' starting state was.
    If (m_olRule.Enabled = True) Then
      step1 = 6
      m_olRule.Enabled = False
    End If

    'Force an access
    step1 = 8
    ' With On Error GoTo active, a failing write here jumps to ErrHandler with step1 = 8 rather
    ' than reaching the Err.Number test.
    m_olRule.Enabled = True
    If (Err.Number <> 0) Then
      InvalidExceptions = True
    End If

    'Press on...
    step1 = 10
    ' Puts back the Enabled value saved at the start, so a successful probe leaves the rule as it
    ' found it.
    m_olRule.Enabled = c

    Err.Clear()

    Exit Function

' An error after step 6 and before step 10 skips the restore, leaving whatever Enabled value was
' last written.
ErrHandler:
    YSUtil_MsgBox("Error occurred at line " & CStr(step1) & ".  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.Invalid")
    Err.Clear()
    InvalidExceptions = True
    Exit Function
  End Function


  ''' <summary>
  ''' Returns False for an empty condition list, because the loop never runs. Only enabled
  ''' conditions of four types are checked, and any other condition type passes. Once True, the
  ''' result stays True while later failures overwrite the description.
  ''' </summary>
  Private Function InvalidConditions() As Boolean
    'Conditions (Condition Exists () if ...)
    Dim acct As AccountRuleCondition
    Dim rcond As RuleCondition
    Dim conds As RuleConditions
    Dim fromCond As ToOrFromRuleCondition
    Dim recips As Recipients
    Dim addrInListCond As SenderInAddressListRuleCondition
    Dim sentToCond As ToOrFromRuleCondition

    On Error GoTo ErrHandler

    InvalidConditions = False

    Dim szCount As String
    Dim Ctr As Integer

    szCount = ""
    conds = m_olRule.Conditions
    ' The count is kept as text, and the For loop converts it back. A count of 0 gives 1 To "0",
    ' so the loop body never runs.
    szCount = conds.Count.ToString
    For Ctr = 1 To szCount
      rcond = conds.Item(Ctr)
      If rcond.Enabled Then
        If rcond.ConditionType = Outlook.OlRuleConditionType.olConditionAccount Then
          ' The item only says which kind of condition it is. The details are read through the
          ' matching typed property on the collection.
          acct = conds.Account
          If acct.Enabled Then
            If acct.Account Is Nothing Then
              InvalidConditions = True
              m_invalidDescription = "Account not specified"
            End If
          End If
          acct = Nothing
        ElseIf rcond.ConditionType = Outlook.OlRuleConditionType.olConditionFrom Then
          fromCond = conds.From
          If fromCond.Enabled Then
            recips = fromCond.Recipients
            If recips Is Nothing Then
              InvalidConditions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              ' A sender list fails when the recipients object is missing or when even one address
              ' fails to resolve.
              If recips.ResolveAll = False Then
                InvalidConditions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          fromCond = Nothing
        ElseIf rcond.ConditionType = Outlook.OlRuleConditionType.olConditionSenderInAddressBook Then
          addrInListCond = conds.SenderInAddressList
          If addrInListCond.Enabled Then
            If addrInListCond.AddressList Is Nothing Then
              InvalidConditions = True
              m_invalidDescription = "Address list not specified"
            End If
          End If
          addrInListCond = Nothing
        ElseIf rcond.ConditionType = Outlook.OlRuleConditionType.olConditionSentTo Then
          sentToCond = conds.SentTo
          If sentToCond.Enabled Then
            recips = sentToCond.Recipients
            If recips Is Nothing Then
              InvalidConditions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              If recips.ResolveAll = False Then
                InvalidConditions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          sentToCond = Nothing
        End If
      End If
    Next

    Exit Function

ErrHandler:
    ' The error is shown and the conditions are reported as invalid.
    InvalidConditions = True
    ' The raw error text replaces any description set earlier in the loop.
    m_invalidDescription = Err.Description
    YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.InvalidConditions")
    Exit Function
  End Function


  ''' <summary>
  ''' Follows the same pattern as InvalidConditions over the rule's actions. Only enabled actions of
  ''' six types are checked: category, CC, copy, forward, forward-as-attachment, move and redirect
  ''' share three kinds of test (category names, recipients, target folder). An empty action list
  ''' returns False.
  ''' </summary>
  Private Function InvalidActions() As Boolean
    'Actions
    Dim i As Integer
    Dim ra As RuleAction
    Dim acts As RuleActions
    Dim ns As Outlook.NameSpace
    Dim cats As Categories
    Dim cat As Category
    Dim ret As Integer
    Dim description As String
    Dim found As Boolean

    Dim asstocat As AssignToCategoryRuleAction
    Dim CC As SendRuleAction
    Dim recips As Recipients
    Dim copyToFolder As MoveOrCopyRuleAction
    Dim folder As MAPIFolder
    Dim forward As SendRuleAction
    Dim forwardAsAttachment As SendRuleAction
    Dim moveToFolder As MoveOrCopyRuleAction
    Dim redirect As SendRuleAction
    Dim szCount As String
    Dim Ctr As Integer

    On Error GoTo ErrHandler

    InvalidActions = False

    szCount = ""
    acts = m_olRule.Actions
    szCount = acts.Count.ToString
    ' As in InvalidConditions, the count is held as text and converted by the For loop.
    For Ctr = 1 To szCount
      ra = acts.Item(Ctr)
      If ra.Enabled Then
        If ra.ActionType = Outlook.OlRuleActionType.olRuleActionAssignToCategory Then
          asstocat = acts.AssignToCategory
          If asstocat.Enabled Then
            Dim arr() As String
            arr = asstocat.Categories
            ' The joined category text is used only inside the warning message below.
            description = Me.FetchTextFromList(arr, False)
            ns = m_olRule.Session
            cats = ns.Categories

            found = True
            For Each catName As String In arr
              ' Each assigned category must match an existing category name exactly, ignoring
              ' case. One missing name fails the whole action.
              ret = 0
              For i = 1 To cats.Count
                cat = cats.Item(i)
                ' For example, assigned categories Red and Blue against a store holding only
                ' "red": Red matches because of Option Compare Text, Blue finds nothing, so found
                ' becomes False.
                If (catName = cat.Name) Then
                  ret = 1
                  Exit For
                End If
              Next
              If (ret = 0) Then
                found = False
                Exit For
              End If
            Next

            ' The message calls this a warning, but the function still returns True, so Invalid
            ' records code 2 for it.
            If (found = False) Then
              'Category not present
              InvalidActions = True
              m_invalidDescription = "There is no '" & description & "' category. This is a warning only, not an error."
            End If
          End If
          asstocat = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionCcMessage Then
          CC = acts.CC
          If CC.Enabled Then
            recips = CC.Recipients
            If recips Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              If recips.ResolveAll = False Then
                InvalidActions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          CC = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionCopyToFolder Then
          copyToFolder = acts.CopyToFolder
          If copyToFolder.Enabled Then
            ' A move or copy action with no target folder is reported as "Invalid folder". The
            ' folder itself is not opened or checked beyond being present.
            folder = copyToFolder.Folder
            If folder Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Invalid folder"
            End If
            folder = Nothing
          End If
          copyToFolder = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionForward Then
          forward = acts.Forward
          If forward.Enabled Then
            recips = forward.Recipients
            If recips Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              If recips.ResolveAll = False Then
                InvalidActions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          forward = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionForwardAsAttachment Then
          forwardAsAttachment = acts.ForwardAsAttachment
          If forwardAsAttachment.Enabled Then
            recips = forwardAsAttachment.Recipients
            If recips Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              If recips.ResolveAll = False Then
                InvalidActions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          forwardAsAttachment = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionMoveToFolder Then
          moveToFolder = acts.MoveToFolder
          If moveToFolder.Enabled Then
            folder = moveToFolder.Folder
            If folder Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Invalid folder"
            End If
            folder = Nothing
          End If
          moveToFolder = Nothing
        ElseIf ra.ActionType = Outlook.OlRuleActionType.olRuleActionRedirect Then
          redirect = acts.Redirect
          If redirect.Enabled Then
            recips = redirect.Recipients
            If recips Is Nothing Then
              InvalidActions = True
              m_invalidDescription = "Could not resolve the recipients"
            Else
              ' The same resolve test as CC and forward: any unresolved address makes the whole
              ' action invalid.
              If recips.ResolveAll = False Then
                InvalidActions = True
                m_invalidDescription = "Could not resolve the recipients"
              End If
            End If
          End If
          redirect = Nothing
        End If
      End If
    Next

    Exit Function

ErrHandler:
    ' As in InvalidConditions, the error is shown and the actions are reported as invalid.
    InvalidActions = True
    ' As in InvalidConditions, the error text replaces any description set before the failure.
    m_invalidDescription = Err.Description
    YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOK, "PowerRulesManager.CPowerRule.InvalidActions")
    Exit Function
  End Function

End Class
