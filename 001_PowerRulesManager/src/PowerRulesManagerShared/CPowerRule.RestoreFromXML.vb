Imports System.Xml
Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil

Namespace PowerRulesManagerShared
Partial Public Class CPowerRule
    Implements Outlook.Rule

    ' This method restores a rule from XML
    Public Function RestoreFromXML( _
            ByVal ruleAsXML As String) As Boolean
        '--------------------------------
        ' Arguments:  ruleAsXML - The XML of the rule to restore.

        ' Local variables
        Dim h_NoError As Boolean
        Dim a_NoError As Boolean
        Dim e_NoError As Boolean
        ' Any runtime error below, including a missing Rule element or fewer than eight child
        ' nodes, jumps to L0 and shows a message box.
        On Error GoTo L0
        ' Starts as success; each of the three restore steps below can only clear it, never set it
        ' back.
        RestoreFromXML = True
        Dim ruleNodes As System.Xml.XmlNodeList
        Dim ruleNode As System.Xml.XmlNode
        Dim ruleDoc As System.Xml.XmlDocument
        Dim htmlXML As String
        Dim firstChildNode As System.Xml.XmlNode
        Dim h_RestoreOK As Boolean
        Dim a_RestoreOK As Boolean
        Dim e_RestoreOK As Boolean

        '-------------------
        ' Build the XML with a header.
        htmlXML = "<?xml version=""1.0""?>" & vbCrLf
        htmlXML = htmlXML + ruleAsXML

        ' Load the rule's XML into an XML document
        ruleDoc = New System.Xml.XmlDocument()
        ruleDoc.LoadXml(ruleAsXML)

        ' Find the XML node for the current rule (there should only be one of them)
        ruleNodes = ruleDoc.GetElementsByTagName("Rule")
        ' Only the first Rule element is used; any others are ignored.
        ruleNode = ruleNodes.Item(0)

        '-------------------
        ' Read each child node and store its value in the rule.
        WriteToLog("RestoreFromXML", "Working on XML: " & vbCrLf & ruleAsXML)
        ' Child nodes are read by position, not by name, so the saved XML must keep this order:
        ' enabled, execution order, name, two logged-only nodes, conditions, actions, exceptions.
        firstChildNode = ruleNode.ChildNodes(0)
        WriteToLog("ReadFromXML", firstChildNode.Name & ": " & firstChildNode.InnerText)
        ' Text that is neither a Boolean word nor a number makes CBool raise an error.
        m_olRule.Enabled = CBool(firstChildNode.InnerText)
        firstChildNode = Nothing

        '-------------------
        firstChildNode = ruleNode.ChildNodes(1)
        WriteToLog("ReadFromXML", firstChildNode.Name & ": " & firstChildNode.InnerText)
        m_olRule.ExecutionOrder = CInt(firstChildNode.InnerText)
        firstChildNode = Nothing

        '-------------------
        firstChildNode = ruleNode.ChildNodes(2)
        WriteToLog("ReadFromXML", firstChildNode.Name & ": " & firstChildNode.InnerText)
        m_olRule.Name = XMLDecode(firstChildNode.InnerText)
        firstChildNode = Nothing

        '-------------------
        firstChildNode = ruleNode.ChildNodes(3)
        ' Child nodes 3 and 4 are only logged; nothing from them is stored in the rule.
        WriteToLog("ReadFromXML", firstChildNode.Name & ": " & firstChildNode.InnerText)
        firstChildNode = Nothing

        '-------------------
        firstChildNode = ruleNode.ChildNodes(4)
        WriteToLog("ReadFromXML", firstChildNode.Name & ": " & firstChildNode.InnerText)
        firstChildNode = Nothing

        '-------------------
        ' Restore the conditions. The XML lists only the enabled ones, so the others are turned off first.
        DisableAllConditions()
        firstChildNode = ruleNode.ChildNodes(5)
        h_RestoreOK = RestoreConditionsFromNode(m_olRule, firstChildNode, h_NoError)
        ' Set the result
        If Not h_RestoreOK Or Not h_NoError Then
            RestoreFromXML = False
        End If
        firstChildNode = Nothing

        '-------------------
        ' Restore the actions. The XML lists only the enabled ones, so the others are turned off first.
        DisableAllActions()
        firstChildNode = ruleNode.ChildNodes(6)
        a_RestoreOK = RestoreActionsFromNode(m_olRule, firstChildNode, a_NoError)
        ' Set the result
        If Not a_RestoreOK Or Not a_NoError Then
            RestoreFromXML = False
        End If
        firstChildNode = Nothing

        '-------------------
        ' Restore the exceptions. The XML lists only the enabled ones, so the others are turned off first.
        DisableAllExceptions()
        firstChildNode = ruleNode.ChildNodes(7)
        e_RestoreOK = RestoreExceptionsFromNode(m_olRule, firstChildNode, e_NoError)
        ' Set the result
        If Not e_RestoreOK Or Not e_NoError Then
            RestoreFromXML = False
        End If
        firstChildNode = Nothing

        ' Keeps a successful run from falling through into the error handler.
        Exit Function

L0:
        RestoreFromXML = False
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "PowerRulesManager.CPowerRule.RestoreFromXML")

    End Function

End Class
End Namespace
