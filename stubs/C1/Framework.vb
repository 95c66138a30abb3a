' Replaces the ComponentOne icon classes (namespace C1.Framework): an icon is an image of a given size.
Namespace C1.Framework

    Public Class C1Icon
        Public ReadOnly Property Size As Size

        Protected Sub New(size As Size)
            Me.Size = size
        End Sub
    End Class

    Public Class C1BitmapIcon
        Inherits C1Icon

        Public ReadOnly Property Image As Image

        Public Sub New(key As String, size As Size, color As Color, image As Image)
            MyBase.New(size)
            Me.Image = image
        End Sub
    End Class

End Namespace
