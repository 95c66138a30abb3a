''' <summary>
''' A custom link: Text is shown in the box at Position and points to Hyperlink. AddCustomLink copies
''' the values, so one instance can be changed and added again.
''' </summary>
Public Class CustomLinkInfo
    Public Property Text As String = ""
    Public Property Hyperlink As String = ""
    Public Property Position As Integer
    ''' <summary>Number of characters the link covers in the box, set when it is added.</summary>
    Friend Property Length As Integer
End Class

''' <summary>
''' Carries the clicked link. Its Hyperlink has a scheme ("file://" when the target had none and
''' InferURLScheme is on).
''' </summary>
Public Class CustomLinkInfoEventArgs
    Inherits EventArgs
    Private ReadOnly _CustomLinkInfo As CustomLinkInfo
    Public ReadOnly Property CustomLinkInfo As CustomLinkInfo
        Get
            Return _CustomLinkInfo
        End Get
    End Property

    Public Sub New(ByVal CustomLinkInfo As CustomLinkInfo)
        _CustomLinkInfo = CustomLinkInfo
    End Sub
End Class
