' Stand-in for the i00SpellCheck library's settings object, which frmRuleEdit's designer hands to the
' RichTextBoxEx control. Only the members the designer sets.
Namespace i00SpellCheck
    Public Class SpellCheckSettings
        Public Property AllowF7 As Boolean
        Public Property IgnoreWordsInUpperCase As Boolean
    End Class
End Namespace
