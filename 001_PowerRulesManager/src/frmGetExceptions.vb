Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop

''' <summary>Lists the exceptions the rule may have and does not have yet, and turns the ticked ones on.</summary>
Public Class frmGetExceptions
    Inherits frmGetACE

    ''' <summary>
    ''' The name is used in the base form's error titles, and the caption and prompt speak of
    ''' exceptions.
    ''' </summary>
    Public Sub New()
        Me.Name = "frmGetExceptions"
        Me.Text = "Insert Exceptions"
        lblPrompt.Text = "Which exception(s) do you want to check?"
    End Sub

    Protected Overrides Sub WriteAll(ByVal box As RichTextBoxEx.RichTextBoxEx)
        ' Writing the exceptions into the box also builds the allowable exceptions list that the
        ' index lookup reads.
        m_powerRule.ExceptionsAsRTF(box, True)
    End Sub

    Protected Overrides Function EnabledList(ByVal rule As Outlook.Rule) As Collection(Of Object)
        ' Unlike the other two forms, this one passes the rule's own Exceptions collection to the
        ' conditions list routine, so the enabled types come from the exceptions.
        Return m_powerRule.EnabledConditionsList(rule.Exceptions)
    End Function

    Protected Overrides Function AllowableByIndex(ByVal index As Integer) As Object
        Return m_powerRule.GetAllowableExceptionByIndex(index)
    End Function

    Protected Overrides Sub Enable(ByVal entryType As Object)
        ' The type comes from the allowable exceptions list of the wrapper over ExistingRule.
        m_powerRule.EnableException(entryType)
    End Sub

End Class
