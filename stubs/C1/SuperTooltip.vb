' Replaces the ComponentOne super label (namespace C1.Win.C1SuperTooltip) with a WinForms Label.
Namespace C1.Win.C1SuperTooltip

    Public Class C1SuperLabel
        Inherits Label
    End Class

End Namespace
