Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop

''' <summary>Lists the conditions the rule may have and does not have yet, and turns the ticked ones on.</summary>
Public Class frmGetConditions
    Inherits frmGetACE

    ''' <summary>
    ''' The name set here appears in the base form's error message titles, and the prompt asks about
    ''' conditions.
    ''' </summary>
    Public Sub New()
        Me.Name = "frmGetConditions"
        Me.Text = "Insert Conditions"
        lblPrompt.Text = "Which condition(s) do you want to check?"
    End Sub

    Protected Overrides Sub WriteAll(ByVal box As RichTextBoxEx.RichTextBoxEx)
        ' Writing all conditions fills the allowable conditions list in m_powerRule, which
        ' AllowableByIndex depends on, so it must run first in Load.
        m_powerRule.ConditionsAsRTF(box, True)
    End Sub

    Protected Overrides Function EnabledList(ByVal rule As Outlook.Rule) As Collection(Of Object)
        ' The rule argument goes unused; the wrapper was built over the same Outlook rule in Load.
        Return m_powerRule.EnabledConditionsList()
    End Function

    Protected Overrides Function AllowableByIndex(ByVal index As Integer) As Object
        Return m_powerRule.GetAllowableConditionByIndex(index)
    End Function

    Protected Overrides Sub Enable(ByVal entryType As Object)
        ' The ticked type was read from the same wrapper's allowable list, so it is turned on in
        ' the caller's rule.
        m_powerRule.EnableCondition(entryType)
    End Sub

End Class
