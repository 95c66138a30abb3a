#Region " Tab "

''' <summary>
''' Both positions are read-only and set only in the constructor, so every handler of one event sees
''' the same pair.
''' </summary>
Public Class TabEventArgs
    Inherits EventArgs
    Private ReadOnly _posN As Integer, _posO As Integer
    ''' <summary>
    ''' Returns the new position of the tab or margin.
    ''' </summary>
    ''' <value>an integer specifing the new position</value>
    ''' <returns>an integer</returns>
    Public ReadOnly Property NewPosition() As Integer
        Get
            Return _posN
        End Get
    End Property

    ''' <summary>
    ''' Returns the old position of the margin or tab
    ''' </summary>
    ''' <value>Old Position</value>
    ''' <returns>an integer</returns>
    Public ReadOnly Property OldPosition() As Integer
        Get
            Return _posO
        End Get
    End Property

    ''' <summary>Creates new instance with given arguments.</summary>
    ''' <param name="NewPosition">New position of the ruler tab</param>
    ''' <param name="OldPosition">Old position of the ruler tab</param>
    Sub New(ByVal NewPosition As Integer, ByVal OldPosition As Integer)
        ' Arguments come new first, then old. Both are Integer, so swapping them at a call site
        ' still compiles.
        _posN = NewPosition
        _posO = OldPosition
    End Sub
End Class

#End Region


#Region " MarginOrIndent "

''' <summary>
''' Carries only which marker changed, with no position values.
''' </summary>
Public Class MarginOrIndentEventArgs
    Inherits EventArgs
    Private ReadOnly _MarkerType As TextRuler.MarkerType
    Public ReadOnly Property MarkerType As TextRuler.MarkerType
        Get
            Return _MarkerType
        End Get
    End Property

    ''' <summary>Creates new instance with given arguments.</summary>
    ''' <param name="MarkerType">Type of the changed ruler marker</param>
    Public Sub New(MarkerType As TextRuler.MarkerType)
        _MarkerType = MarkerType
    End Sub
End Class

#End Region

    
