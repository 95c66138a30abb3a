' Replaces the ComponentOne list (namespace C1.Win.C1List) with a WinForms ListBox showing one
' column of items added with AddItem.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace C1.Win.C1List

    Public Enum DataModeEnum
        AddItem
    End Enum

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class C1List
        Inherits ListBox
        Implements ISupportInitialize

        ''' <summary>
        ''' AddItemSeparator, Caption and ColumnHeaders are stored but never read, unlike C1List,
        ''' which splits AddItem strings into columns at the separator and can show a caption and
        ''' column headers.
        ''' </summary>
        Public Property AddItemSeparator As Char = ";"c
        Public Property Caption As String
        Public Property ColumnHeaders As Boolean
        Public Property DataMode As DataModeEnum
        Public Property DeadAreaBackColor As Color
        Public Property ExtendRightColumn As Boolean
        Public Property MatchEntryTimeout As Long
        Public Property PropBag As String
        Public Property RowSubDividerColor As Color
        Public Property ShowHeaderCheckBox As Boolean
        Public Property VisualStyle As VisualStyle
        Public ReadOnly Property Images As New List(Of Image)
        Public ReadOnly Property PreviewInfo As New PreviewSettings()
        Public ReadOnly Property PrintInfo As New PrintSettings()

        ''' <summary>Print preview window settings (kept; the stand-in does not print).</summary>
        Public Class PreviewSettings
            Public Property Location As Point
            Public Property Size As Size
            Public Property ZoomFactor As Double
        End Class

        ''' <summary>Print settings (kept; the stand-in does not print).</summary>
        Public Class PrintSettings
            Public Property PageSettings As PageSettings
        End Class

        Public Sub AddItem(item As String)
            Items.Add(item)
        End Sub

        Public Sub ClearItems()
            Items.Clear()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
