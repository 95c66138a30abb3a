''' <summary>
''' Holds the section and display names, and logs each message under that section through a new
''' logger per call.
''' </summary>
Module GlobalShared
    Public Const m_section As String = "PowerRulesManager"
    Public Const m_friendlyName As String = "Power Rules Manager"

    Public Sub WriteToLog(ByVal title As String, ByVal msg As String)
        Dim clsLogger As New ElnetoShared.CLog

        clsLogger.SaveMessage(m_section, title, msg, False)
        clsLogger = Nothing
    End Sub
End Module
