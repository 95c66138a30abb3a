' Restores a wrapped Outlook rule from an XML string. The first Rule element's children are read
' by position: the first three set the enabled flag, execution order and decoded name, and the
' next two are only logged. The sixth, seventh and eighth children go to the condition, action and
' exception restore helpers. Any runtime error jumps to a handler that shows a message and returns
' False.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports ElnetoShared

Partial Public Class CPowerRule
    Implements Outlook.Rule

    Public Function RestoreFromXML(ByVal ruleAsXML As String) As Boolean
        Dim ActionParametersReset, BodyBuilt, ExceptionsBodyBuilt As Boolean
        On Error GoTo ErrHandler

        Dim ruleList As XmlNodeList
        Dim ruleNode As XmlNode
        Dim node As XmlNode
        Dim actionNode As XmlNode
        Dim conditionNode As XmlNode
        Dim exceptionNode As XmlNode
        Dim actionsOK, conditionsOK, exceptionsOK As Boolean
        Const HEADER_PATTERN As String = "<?xml version=""1.0""?>" & vbCrLf

        ' The result starts True and each stage can only set it to False, so later stages still
        ' run after an earlier one fails.
        RestoreFromXML = True

        Dim xRule As String = HEADER_PATTERN
        xRule = xRule & ruleAsXML

        Dim xRead As New XmlDocument
        ' With no resolver, external resources named in the input are not fetched while loading.
        xRead.XmlResolver = Nothing
        xRead.LoadXml(ruleAsXML)

        ruleList = xRead.GetElementsByTagName("Rule")
        ' If there is no Rule element, ruleNode is Nothing and the next member access raises an
        ' error that ends in the handler.
        ruleNode = ruleList.Item(0)

        GlobalShared.WriteToLog("RestoreFromXML", "Working on XML: " & vbCrLf & ruleAsXML)

        node = ruleNode.ChildNodes(0)
        GlobalShared.WriteToLog("ReadFromXML", node.Name & ": " & node.InnerText)
        ' The text is converted implicitly, for example "True" becomes True; text that cannot
        ' convert raises an error that goes to the handler.
        m_olRule.Enabled = node.InnerText
        node = Nothing

        node = ruleNode.ChildNodes(1)
        GlobalShared.WriteToLog("ReadFromXML", node.Name & ": " & node.InnerText)
        m_olRule.ExecutionOrder = node.InnerText
        node = Nothing

        node = ruleNode.ChildNodes(2)
        GlobalShared.WriteToLog("ReadFromXML", node.Name & ": " & node.InnerText)
        m_olRule.Name = XMLDecode(node.InnerText)
        node = Nothing

        node = ruleNode.ChildNodes(3)   'DO NOT NEED TO UPDATE GLOBAL RULE COUNTER
        GlobalShared.WriteToLog("ReadFromXML", node.Name & ": " & node.InnerText)
        node = Nothing

        node = ruleNode.ChildNodes(4)
        GlobalShared.WriteToLog("ReadFromXML", node.Name & ": " & node.InnerText)
        node = Nothing

        'Load Conditions
        conditionNode = ruleNode.ChildNodes(5)
        conditionsOK = RestoreConditionsFromNode(m_olRule, conditionNode, BodyBuilt)
        ' Either a False return or a BodyBuilt flag left False marks the whole restore as failed.
        If Not conditionsOK Or Not BodyBuilt Then RestoreFromXML = False
        conditionNode = Nothing

        'Load Actions
        actionNode = ruleNode.ChildNodes(6)
        actionsOK = RestoreActionsFromNode(m_olRule, actionNode, ActionParametersReset)
        If Not actionsOK Or Not ActionParametersReset Then RestoreFromXML = False
        actionNode = Nothing

        'Load Exceptions
        exceptionNode = ruleNode.ChildNodes(7)
        exceptionsOK = RestoreExceptionsFromNode(m_olRule, exceptionNode, ExceptionsBodyBuilt)
        If Not exceptionsOK Or Not ExceptionsBodyBuilt Then RestoreFromXML = False
        exceptionNode = Nothing

        Exit Function

ErrHandler:
        RestoreFromXML = False
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreFromXML")
    End Function

End Class
