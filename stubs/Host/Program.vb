' The start: a small host that plays Outlook and the engine. It creates the Outlook stand-in's
' Application and an engine over it, loads the module by its ProgId, and drives it as the engine
' does: startup, an explorer window with the module's button, shutdown when the window closes.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine

Public Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim engine As New Engine(New OutlookStandIn.Application)
        ' Mono's CreateObject finds the class by its ProgId among the assemblies in the program's folder.
        Dim addIn As IModuleAPI = CType(CreateObject("CPowerRulesManager_NET.CPowerRulesManager"), IModuleAPI)
        addIn.YSStartup(CObj(engine))
        Dim explorer As New ExplorerWindow
        addIn.YSExplorerOpen(explorer)
        AddHandler explorer.FormClosed, Sub()
                                            addIn.YSExplorerClose(explorer)
                                            addIn.YSShutdown()
                                        End Sub
        Application.Run(explorer)
    End Sub

End Module

''' <summary>The engine: gives the module Outlook, puts its buttons on explorers and keeps its log.</summary>
Public Class Engine
    Implements IEngineAPI

    Private ReadOnly m_olApp As Outlook.Application

    Public Sub New(ByVal olApp As Outlook.Application)
        m_olApp = olApp
    End Sub

    Public ReadOnly Property olApp() As Outlook.Application Implements IEngineAPI.olApp
        Get
            Return m_olApp
        End Get
    End Property

    ''' <summary>Adds a toolbar button to the explorer; a click calls the module's YSButtonAction.</summary>
    Public Function YSAddButtonExplorer(ByVal caller As Object, ByVal buttonId As Integer, ByVal faceId As Integer,
                                        ByVal caption As String, ByVal beginGroup As Boolean, ByVal explorer As Outlook.Explorer,
                                        ByVal tooltip As String, ByVal tag As String) As Integer Implements IEngineAPI.YSAddButtonExplorer
        Dim toolbar As ToolStrip = CType(explorer, ExplorerWindow).Toolbar
        If beginGroup AndAlso toolbar.Items.Count > 0 Then toolbar.Items.Add(New ToolStripSeparator)
        Dim button As ToolStripItem = toolbar.Items.Add(caption)
        If tooltip <> "" Then button.ToolTipText = tooltip
        AddHandler button.Click, Sub()
                                     Dim id As Integer = buttonId
                                     Dim cancel As Boolean = False
                                     CType(caller, IModuleAPI).YSButtonAction(id, cancel)
                                 End Sub
        Return 0
    End Function

    Public Sub WriteToLog(ByVal caller As Object, ByVal functionName As String, ByVal msg As String) Implements IEngineAPI.WriteToLog
        Call New ElnetoShared.CLog().SaveMessage(TypeName(caller), functionName, msg)
    End Sub

End Class

''' <summary>Outlook's main window, with the toolbar the engine puts module buttons on.</summary>
Public Class ExplorerWindow
    Inherits Form
    Implements Outlook.Explorer

    Public ReadOnly Toolbar As New ToolStrip

    Public Sub New()
        Text = "Outlook"
        Size = New Size(800, 500)
        Controls.Add(Toolbar)
    End Sub

End Class
