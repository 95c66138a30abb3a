Imports System.IO
Imports System.Reflection
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports PowerRulesManager
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' What the tests share: a fresh mailbox and settings for each test, the module started as the host
''' starts it, and the modal dialogs a step opens answered by the test itself.
''' </summary>
Friend Module TestEnv

    Friend Const Section As String = "PowerRulesManager"
    Friend Const Mailbox As String = "Mailbox - Pat Example"

    ''' <summary>Forgets saved rules, settings, logs and backups, so a test starts from the mailbox description.</summary>
    Friend Sub Fresh()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        For Each folder As String In {Path.Combine(appData, "OutlookStandIn"), CYSUtil.YSUtil_GetAppDataFolder(False), CYSUtil.YSUtil_GetUserDefaultFolder(False)}
            If Directory.Exists(folder) Then
                For Each f As String In Directory.GetFiles(folder)
                    File.Delete(f)
                Next
            End If
        Next
        Try
            DeleteSetting(CYSUtil.YSUtil_GetAppTitle())
        Catch
        End Try
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), Section, "ShowTipsWanted", "False")
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), Section, "StoreName", Mailbox)
    End Sub

    ''' <summary>The log the module and the stand-ins write to (messages shown, shutdown ...).</summary>
    Friend Function LogText() As String
        Return If(File.Exists(CLog.LogFile), File.ReadAllText(CLog.LogFile), "")
    End Function

    ''' <summary>The module started as the host starts it: startup, then an explorer with its button.</summary>
    Friend Function StartModule(ByRef explorer As Host.ExplorerWindow) As IModuleAPI
        Dim engine As New Host.Engine(New OutlookStandIn.Application)
        Dim addIn As IModuleAPI = CType(CreateObject("CPowerRulesManager_NET.CPowerRulesManager"), IModuleAPI)
        addIn.YSStartup(CObj(engine))
        explorer = New Host.ExplorerWindow
        addIn.YSExplorerOpen(explorer)
        Return addIn
    End Function

    ''' <summary>Presses the module's button on the explorer and returns the rules grid it shows.</summary>
    Friend Function PressButton(explorer As Host.ExplorerWindow) As frmGridRules
        explorer.Toolbar.Items(explorer.Toolbar.Items.Count - 1).PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of frmGridRules)().Last()
    End Function

    ''' <summary>A fresh start with the given rules in the mailbox (see Seed) and the grid open on it (no tips).</summary>
    Friend Function OpenGrid(ParamArray ruleNames() As String) As frmGridRules
        Fresh()
        Seed(ruleNames)
        Dim explorer As Host.ExplorerWindow = Nothing
        StartModule(explorer)
        Return PressButton(explorer)
    End Function

    ''' <summary>
    ''' Puts rules into the mailbox as a user would have them in Outlook: each receive rule moves mail whose
    ''' subject has its name to Inbox\Receipts.
    ''' </summary>
    Friend Sub Seed(ParamArray ruleNames() As String)
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Dim rules As Outlook.Rules = ns.Stores.Item(Mailbox).GetRules()
        For Each name As String In ruleNames
            Dim r As Outlook.Rule = rules.Create(name, Outlook.OlRuleType.olRuleReceive)
            r.Conditions.Subject.Text = {name}
            r.Conditions.Subject.Enabled = True
            r.Actions.MoveToFolder.Folder = ns.Folders.Item(Mailbox).Folders.Item("Inbox").Folders.Item("Receipts")
            r.Actions.MoveToFolder.Enabled = True
        Next
        rules.Save()
    End Sub

    ''' <summary>The names of the mailbox's saved rules, in execution order.</summary>
    Friend Function SavedNames() As String()
        Dim rules As Outlook.Rules = SavedRules()
        Return Enumerable.Range(1, rules.Count).Select(Function(i) rules.Item(i).Name).ToArray()
    End Function

    ''' <summary>Answers every dialog by clicking caption and records what each said (see Answerer.Said).</summary>
    Friend Function Answering(caption As String, said As List(Of String)) As Answerer
        Return New Answerer(Sub(f)
                                said.Add(Answerer.Said(f))
                                Answerer.Click(f, caption)
                            End Sub)
    End Function

    ''' <summary>The text of grid column col in the data rows, top to bottom.</summary>
    Friend Function Column(grid As frmGridRules, col As Integer) As String()
        Return Enumerable.Range(1, grid.grdRules.Rows.Count - 1).Select(Function(r) CStr(grid.grdRules(r, col))).ToArray()
    End Function

    ''' <summary>The grid row showing the named rule (column 3), or 0 when none does.</summary>
    Friend Function RowOf(grid As frmGridRules, name As String) As Integer
        Return Array.IndexOf(Column(grid, 3), name) + 1
    End Function

    ''' <summary>A private field of a form (the values its handlers keep).</summary>
    Friend Function Field(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>The rules of the grid's mailbox as Outlook keeps them after a save.</summary>
    Friend Function SavedRules() As Outlook.Rules
        Dim ns As Outlook.NameSpace = New OutlookStandIn.Application().GetNamespace("MAPI")
        Return ns.Stores.Item(Mailbox).GetRules()
    End Function

End Module

''' <summary>
''' Answers each modal dialog (message boxes included) that appears while it is alive, on the UI thread,
''' through the given answer; records each dialog's title and text. Dispose stops it.
''' </summary>
Friend NotInheritable Class Answerer
    Implements IDisposable

    Private WithEvents m_timer As New Timer With {.Interval = 50}
    Private ReadOnly m_answer As Action(Of Form)
    Private ReadOnly m_done As New HashSet(Of Form)
    Private m_failure As Exception
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(answer As Action(Of Form))
        m_answer = answer
        m_timer.Start()
    End Sub

    ''' <summary>Clicks the button whose text (without the accelerator) is caption on every dialog.</summary>
    Public Shared Function Clicking(caption As String) As Answerer
        Return New Answerer(Sub(f) Click(f, caption))
    End Function

    Public Shared Sub Click(f As Form, caption As String)
        Dim b As Button = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = caption)
        Assert.True(b IsNot Nothing, "no button " & caption & " on " & f.Text)
        b.PerformClick()
    End Sub

    ''' <summary>A message box's text (Mono's draws it and keeps it in msgbox_text); for other dialogs, the title and the controls' texts.</summary>
    Public Shared Function Said(f As Form) As String
        Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(text IsNot Nothing, CStr(text.GetValue(f)), f.Text & ": " & String.Join(" ", AllControls(f).Select(Function(c) c.Text)))
    End Function

    Public Shared Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each d As Control In AllControls(c)
                Yield d
            Next
        Next
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso m_done.Add(f) Then
                Seen.Add(Said(f))
                Try
                    m_answer(f)
                Catch ex As Exception
                    ' A failed answer closes the dialog, so the run goes on and Dispose reports it.
                    If m_failure Is Nothing Then m_failure = ex
                    f.Close()
                End Try
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
        If m_failure IsNot Nothing Then Throw New InvalidOperationException("A dialog could not be answered: " & m_failure.Message, m_failure)
    End Sub

End Class
