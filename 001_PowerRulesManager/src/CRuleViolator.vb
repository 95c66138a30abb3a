''' <summary>
''' Plain data holder: a grid row and column, a description and another rule number.
''' </summary>
Public Class CRuleViolator
        Public Property Row As Integer
        Public Property Col As Integer
        Public Property Description As String
        Public Property OtherRule As Integer
    End Class
