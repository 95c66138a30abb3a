''' <summary>
''' One grid cell, by row and column. FindInGrid returns one for a hit and Nothing for none.
''' </summary>
Public Class CCoordinate
    Public Property Row As Integer
    Public Property Col As Integer
End Class
