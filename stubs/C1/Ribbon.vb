' Replaces the ComponentOne Ribbon (namespace C1.Win.Ribbon) with WinForms controls: the ribbon is
' a TabControl whose tab pages hold one ToolStrip per group (captioned with the group's text); the
' status bar is a StatusStrip. Buttons, toggle buttons, text boxes, combo boxes and
' labels each show as ToolStrip items and raise the ribbon's events from them.
Imports System.ComponentModel
Imports C1StandIn

Namespace C1.Win.Ribbon

    Public Enum SupportedGroupSizing
        LargeImageOnly
    End Enum

    Public Class RibbonButton
        Inherits RibbonItemBase

        Public Event Click As EventHandler

        ''' <summary>
        ''' Stored but never read: the button always shows image and text, whereas the ComponentOne
        ''' ribbon uses this setting to limit the sizes the button may take in its group.
        ''' </summary>
        Public Property SupportedGroupSizing As SupportedGroupSizing

        ''' <summary>Raises Click as a click on the button would.</summary>
        Public Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Dim button As New ToolStripButton() With {.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText}
            AddHandler button.Click, Sub(s, e) PerformClick()
            Return {button}
        End Function
    End Class

    ''' <summary>A button that stays pressed; Pressed already holds the new state when Click fires.</summary>
    Public Class RibbonToggleButton
        Inherits RibbonItemBase

        Private m_pressed As Boolean

        Public Event Click As EventHandler

        ''' <summary>
        ''' Stored but never read, as for RibbonButton: the ComponentOne ribbon uses it to limit the
        ''' button's sizes in its group.
        ''' </summary>
        Public Property SupportedGroupSizing As SupportedGroupSizing

        Public Property Pressed As Boolean
            Get
                Return m_pressed
            End Get
            Set(value As Boolean)
                m_pressed = value
                ApplyState()
            End Set
        End Property

        ''' <summary>Toggles Pressed and raises Click, as a click on the button would.</summary>
        Public Sub PerformClick()
            If Not Enabled Then Return
            Pressed = Not m_pressed
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Dim button As New ToolStripButton() With {.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText}
            AddHandler button.Click, Sub(s, e) PerformClick()
            Return {button}
        End Function

        Protected Overrides Sub ShowContent(items As ToolStripItem(), image As Image)
            MyBase.ShowContent(items, image)
            DirectCast(items(0), ToolStripButton).Checked = m_pressed
        End Sub
    End Class

    ''' <summary>A labelled text box: Enter raises ChangeCommitted, Esc raises ChangeCanceled.</summary>
    Public Class RibbonTextBox
        Inherits RibbonItemBase

        Private ReadOnly m_box As New EntryBox()
        Private ReadOnly m_host As New FixedWidthHost(m_box)
        Private m_label As String

        Public Event ChangeCommitted As EventHandler
        Public Event ChangeCanceled As EventHandler

        Public Sub New()
            AddHandler m_box.KeyDown, AddressOf Box_KeyDown
        End Sub

        Public Overrides Property Text As String
            Get
                Return m_box.Text
            End Get
            Set(value As String)
                m_box.Text = value
            End Set
        End Property

        Public Property Label As String
            Get
                Return m_label
            End Get
            Set(value As String)
                m_label = value
                ApplyState()
            End Set
        End Property

        Public Property TextAreaWidth As Integer
            Get
                Return m_host.FixedWidth
            End Get
            Set(value As Integer)
                m_host.FixedWidth = value
                m_box.Width = value
            End Set
        End Property

        Private Sub Box_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
            ElseIf e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                RaiseEvent ChangeCanceled(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Return {New ToolStripLabel(), m_host}
        End Function

        Protected Overrides Sub ShowContent(items As ToolStripItem(), image As Image)
            items(0).Text = m_label
            If image IsNot Nothing Then items(0).Image = image
        End Sub
    End Class

    ''' <summary>A labelled, editable combo box; TextChanged fires for typing, choosing and setting Text from code.</summary>
    Public Class RibbonComboBox
        Inherits RibbonItemBase

        Private ReadOnly m_combo As New ToolStripComboBox()
        Private ReadOnly m_items As New RibbonItemList()
        Private m_text As String = ""
        Private m_label As String
        Private m_settingText As Boolean

        Public Event TextChanged As EventHandler

        Public Sub New()
            m_items.Changed = AddressOf ShowList
            AddHandler m_combo.TextChanged, Sub(s, e) CheckText()
            AddHandler m_combo.SelectedIndexChanged, Sub(s, e) CheckText()
        End Sub

        Public ReadOnly Property Items As RibbonItemList
            Get
                Return m_items
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return m_text
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If String.Equals(value, m_text) Then Return
                m_text = value
                m_settingText = True
                m_combo.Text = value
                m_settingText = False
                RaiseEvent TextChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Label As String
            Get
                Return m_label
            End Get
            Set(value As String)
                m_label = value
                ApplyState()
            End Set
        End Property

        Public Property TextAreaWidth As Integer
            Get
                Return m_combo.Width
            End Get
            Set(value As Integer)
                m_combo.Width = value
            End Set
        End Property

        Private Sub CheckText()
            If m_settingText OrElse String.Equals(m_combo.Text, m_text) Then Return
            m_text = m_combo.Text
            RaiseEvent TextChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ShowList()
            m_settingText = True
            m_combo.Items.Clear()
            For Each item As RibbonItemBase In m_items
                m_combo.Items.Add(item.Text)
            Next
            m_combo.Text = m_text
            m_settingText = False
        End Sub

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Return {New ToolStripLabel(), m_combo}
        End Function

        Protected Overrides Sub ShowContent(items As ToolStripItem(), image As Image)
            items(0).Text = m_label
            If image IsNot Nothing Then items(0).Image = image
        End Sub
    End Class

    Public Class RibbonLabel
        Inherits RibbonItemBase

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Return {New ToolStripStatusLabel()}
        End Function
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItemBase

        Protected Overrides Function CreateToolItems() As ToolStripItem()
            Return {New ToolStripSeparator()}
        End Function
    End Class

    ''' <summary>A group of items on a tab: a ToolStrip starting with the group's caption.</summary>
    Public Class RibbonGroup
        Inherits Component

        Private ReadOnly m_items As New RibbonItemList()
        Private ReadOnly m_caption As New ToolStripLabel() With {.ForeColor = SystemColors.GrayText}
        Friend ReadOnly Strip As New ToolStrip() With {
            .Dock = DockStyle.None,
            .GripStyle = ToolStripGripStyle.Hidden,
            .Margin = New Padding(2)}

        Public Sub New()
            m_items.Changed = AddressOf ShowItems
            ShowItems()
        End Sub

        Public Property Name As String
        Public Property LauncherToolTip As String
        Public ReadOnly Property IconSet As New ChangeList(Of C1.Framework.C1Icon)

        Public Property Text As String
            Get
                Return m_caption.Text
            End Get
            Set(value As String)
                m_caption.Text = value
            End Set
        End Property

        Public ReadOnly Property Items As RibbonItemList
            Get
                Return m_items
            End Get
        End Property

        Private Sub ShowItems()
            Strip.Items.Clear()
            Strip.Items.Add(m_caption)
            For Each item As RibbonItemBase In m_items
                Strip.Items.AddRange(item.ToolItems)
            Next
        End Sub
    End Class

    ''' <summary>A ribbon tab: a TabPage whose groups flow left to right, wrapping when the tab is too narrow.</summary>
    Public Class RibbonTab
        Inherits Component

        Private ReadOnly m_groups As New ChangeList(Of RibbonGroup)
        Private m_visible As Boolean = True
        Friend Ribbon As C1Ribbon
        Friend ReadOnly Page As New TabPage()
        Private ReadOnly m_panel As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoScroll = True}

        Public Sub New()
            Page.Controls.Add(m_panel)
            m_groups.Changed = Sub()
                                   m_panel.Controls.Clear()
                                   For Each g As RibbonGroup In m_groups
                                       m_panel.Controls.Add(g.Strip)
                                   Next
                               End Sub
        End Sub

        Public Property Name As String

        Public Property Text As String
            Get
                Return Page.Text
            End Get
            Set(value As String)
                Page.Text = value
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return Page.ToolTipText
            End Get
            Set(value As String)
                Page.ToolTipText = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                Ribbon?.ShowTabs()
            End Set
        End Property

        Public ReadOnly Property Groups As ChangeList(Of RibbonGroup)
            Get
                Return m_groups
            End Get
        End Property
    End Class

    ' Parts of the ribbon frame the forms only name; the stand-in shows nothing for them.
    Public Class RibbonApplicationMenu
        Inherits Component

        Public Property Name As String
        Public ReadOnly Property IconSet As New ChangeList(Of C1.Framework.C1Icon)
    End Class

    Public Class RibbonBottomToolBar
        Inherits Component

        Public Property Name As String
    End Class

    Public Class RibbonConfigToolBar
        Inherits Component

        Public Property Name As String
    End Class

    Public Class RibbonQat
        Inherits Component

        Public Property Name As String
    End Class

    Public Class RibbonTopToolBar
        Inherits Component

        Public Property Name As String
    End Class

    ''' <summary>The ribbon: docked at the top, one tab page per visible RibbonTab.</summary>
    Public Class C1Ribbon
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly m_tabControl As New TabControl() With {.Dock = DockStyle.Fill}
        Private ReadOnly m_tabs As New ChangeList(Of RibbonTab)

        Public Sub New()
            Dock = DockStyle.Top
            Controls.Add(m_tabControl)
            m_tabs.Changed = Sub()
                                 For Each t As RibbonTab In m_tabs
                                     t.Ribbon = Me
                                 Next
                                 ShowTabs()
                             End Sub
        End Sub

        Public ReadOnly Property Tabs As ChangeList(Of RibbonTab)
            Get
                Return m_tabs
            End Get
        End Property

        Public Property ApplicationMenuHolder As RibbonApplicationMenu
        Public Property BottomToolBarHolder As RibbonBottomToolBar
        Public Property ConfigToolBarHolder As RibbonConfigToolBar
        Public Property QatHolder As RibbonQat
        Public Property TopToolBarHolder As RibbonTopToolBar

        Friend Sub ShowTabs()
            m_tabControl.TabPages.Clear()
            For Each t As RibbonTab In m_tabs
                If t.Visible Then m_tabControl.TabPages.Add(t.Page)
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The status bar: a StatusStrip (docked at the bottom) showing its left pane items.</summary>
    Public Class C1StatusBar
        Inherits StatusStrip
        Implements ISupportInitialize

        Private ReadOnly m_leftPaneItems As New RibbonItemList()

        Public Sub New()
            ' Items are removed one by one: after Mono's Items.Clear a re-added combo box shows empty.
            m_leftPaneItems.Changed = Sub()
                                          For i As Integer = Items.Count - 1 To 0 Step -1
                                              Items.RemoveAt(i)
                                          Next
                                          For Each item As RibbonItemBase In m_leftPaneItems
                                              Items.AddRange(item.ToolItems)
                                          Next
                                      End Sub
        End Sub

        Public ReadOnly Property LeftPaneItems As RibbonItemList
            Get
                Return m_leftPaneItems
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
