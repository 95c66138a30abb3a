' Part of the replacement for the ComponentOne controls: helper types the stand-in controls share.
' They live in namespace C1StandIn, which no project file imports, so they shadow no other name.
Imports System.Collections.ObjectModel

Namespace C1StandIn

    ''' <summary>
    ''' A list that tells its owner when it changes (the item collections of the stand-in controls).
    ''' </summary>
    Public Class ChangeList(Of T)
        Inherits Collection(Of T)

        Friend Changed As Action

        Public Sub AddRange(newItems As IEnumerable(Of T))
            For Each item As T In newItems
                Items.Add(item)
            Next
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
    End Class

    ''' <summary>
    ''' The items of a ribbon group, status bar or combo box; Add(text) adds a button with that text.
    ''' </summary>
    Public Class RibbonItemList
        Inherits ChangeList(Of RibbonItemBase)

        Public Overloads Function Add(text As String) As C1.Win.Ribbon.RibbonButton
            Dim button As New C1.Win.Ribbon.RibbonButton()
            button.Text = text
            Add(button)
            Return button
        End Function
    End Class

    ''' <summary>
    ''' Common part of the ribbon items: each item shows itself as one or more ToolStrip items.
    ''' The item keeps its own Enabled and Visible, so reading them gives what was set even when
    ''' the strip is hidden or disabled.
    ''' </summary>
    Public MustInherit Class RibbonItemBase
        Inherits System.ComponentModel.Component

        Private m_name As String
        Private m_text As String
        Private m_toolTip As String
        Private m_enabled As Boolean = True
        Private m_visible As Boolean = True
        Private m_toolItems As ToolStripItem()
        Private ReadOnly m_iconSet As New ChangeList(Of C1.Framework.C1Icon)

        Protected Sub New()
            m_iconSet.Changed = AddressOf ApplyState
        End Sub

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
                ApplyState()
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return m_text
            End Get
            Set(value As String)
                m_text = value
                ApplyState()
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return m_toolTip
            End Get
            Set(value As String)
                m_toolTip = value
                ApplyState()
            End Set
        End Property

        Public Property Description As String

        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                m_enabled = value
                ApplyState()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                ApplyState()
            End Set
        End Property

        Public ReadOnly Property IconSet As ChangeList(Of C1.Framework.C1Icon)
            Get
                Return m_iconSet
            End Get
        End Property

        ''' <summary>The ToolStrip items that show this item, made on first use.</summary>
        Friend ReadOnly Property ToolItems As ToolStripItem()
            Get
                If m_toolItems Is Nothing Then
                    m_toolItems = CreateToolItems()
                    ApplyState()
                End If
                Return m_toolItems
            End Get
        End Property

        Protected MustOverride Function CreateToolItems() As ToolStripItem()

        Protected Overridable Sub ApplyState()
            If m_toolItems Is Nothing Then Return
            For Each item As ToolStripItem In m_toolItems
                item.Enabled = m_enabled
                item.Visible = m_visible
                item.ToolTipText = m_toolTip
            Next
            m_toolItems(m_toolItems.Length - 1).Name = m_name
            Dim best As C1.Framework.C1BitmapIcon = Nothing
            For Each icon As C1.Framework.C1BitmapIcon In m_iconSet.OfType(Of C1.Framework.C1BitmapIcon)()
                If best Is Nothing OrElse icon.Size.Width > best.Size.Width Then best = icon
            Next
            ShowContent(m_toolItems, If(best Is Nothing, Nothing, best.Image))
        End Sub

        ''' <summary>Shows text and image; by default on the last (main) ToolStrip item.</summary>
        Protected Overridable Sub ShowContent(items As ToolStripItem(), image As Image)
            Dim main As ToolStripItem = items(items.Length - 1)
            main.Text = m_text
            If image IsNot Nothing Then main.Image = image
        End Sub
    End Class

    ''' <summary>A text box that lets Enter and Esc reach its KeyDown event.</summary>
    Friend Class EntryBox
        Inherits TextBox

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            If keyData = Keys.Enter OrElse keyData = Keys.Escape Then Return True
            Return MyBase.IsInputKey(keyData)
        End Function
    End Class

    ''' <summary>Hosts a control in a ToolStrip at a set width (Mono's strip otherwise sizes a text box to nothing).</summary>
    Friend Class FixedWidthHost
        Inherits ToolStripControlHost

        Friend FixedWidth As Integer = 100

        Friend Sub New(control As Control)
            MyBase.New(control)
        End Sub

        Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
            Return New Size(FixedWidth, Control.PreferredSize.Height)
        End Function
    End Class

End Namespace
