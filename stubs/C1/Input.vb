' Replaces the ComponentOne button (namespace C1.Win.C1Input) with a WinForms Button, so it can be
' a form's AcceptButton or CancelButton.
Imports System.ComponentModel

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
