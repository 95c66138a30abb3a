Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop

''' <summary>Lists the actions the rule may have and does not have yet, and turns the ticked ones on.</summary>
Public Class frmGetActions
    Inherits frmGetACE

    ''' <summary>
    ''' Me.Name is set here because the base form puts it in the titles of its Load and OK error
    ''' messages.
    ''' </summary>
    Public Sub New()
        Me.Name = "frmGetActions"
        Me.Text = "Insert Actions"
        lblPrompt.Text = "Which action(s) do you want to check?"
    End Sub

    Protected Overrides Sub WriteAll(ByVal box As RichTextBoxEx.RichTextBoxEx)
        ' Filling the box also builds the wrapper's allowable actions list that AllowableByIndex
        ' reads, so the base Load calls this before counting entries.
        m_powerRule.ActionsAsRTF(box, True)
    End Sub

    Protected Overrides Function EnabledList(ByVal rule As Outlook.Rule) As Collection(Of Object)
        Return m_powerRule.EnabledActionsList()
    End Function

    Protected Overrides Function AllowableByIndex(ByVal index As Integer) As Object
        ' Past the end of the list this must raise ArgumentOutOfRangeException, which the base
        ' form turns into 0 to stop counting.
        Return m_powerRule.GetAllowableActionByIndex(index)
    End Function

    Protected Overrides Sub Enable(ByVal entryType As Object)
        m_powerRule.EnableAction(entryType)
    End Sub

End Class
