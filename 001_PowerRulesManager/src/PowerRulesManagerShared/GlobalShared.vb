' Shared section name and display constants, plus a WriteToLog helper that saves each message to a
' new log object under this module's section.
Option Strict Off
Option Explicit On

Namespace PowerRulesManagerShared
Public Module GlobalShared
 Public Const m_section As String = "PowerRulesManager"
 Public Const m_friendlyName As String = "Power Rules Manager"
 Public Const m_prefResizingControlEnabled As String = "ResizingControlEnabled"

 Public Sub WriteToLog(ByVal title As String, ByVal msg As String) 
       Dim oLog As New ElnetoShared.CLog
       oLog.SaveMessage(m_section, title, msg)
       oLog = Nothing
 End Sub
End Module
End Namespace
