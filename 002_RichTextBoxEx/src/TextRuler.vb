''' <summary>
''' The ruler strip shown above the text when ShowRuler is on. The control keeps the chosen units
''' (UnitsForRuler); MarginOrIndentEventArgs names the marker that changed.
''' </summary>
Public Class TextRuler
    Inherits Control

    Public Enum UnitType
        Inches = 0
        Centimeters = 1
        Pixels = 2
    End Enum

    Public Enum MarkerType
        LeftMargin = 0
        RightMargin = 1
        LeftIndent = 2
        RightIndent = 3
        FirstLineIndent = 4
    End Enum
End Class
