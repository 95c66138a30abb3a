' Replaces the ComponentOne command toolbar (namespace C1.Win.C1Command): a C1ToolBar is a ToolStrip
' with one button per C1CommandLink; clicking the button raises the Click of the link's C1Command.
Imports System.ComponentModel
Imports C1StandIn

Namespace C1.Win.C1Command

    <Flags>
    Public Enum ButtonLookFlags
        Text = 1
        Image = 2
    End Enum

    Public Enum VisualStyle
        Office2010Blue
    End Enum

    Public Class ClickEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A command that toolbar buttons invoke.</summary>
    Public Class C1Command
        Inherits Component

        Public Event Click As EventHandler(Of ClickEventArgs)

        Public Property Name As String
        Public Property Text As String
        Public Property Image As Image
        Public Property ShortcutText As String

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New ClickEventArgs())
        End Sub
    End Class

    Public Class C1CommandHolder
        Inherits Component
        Implements ISupportInitialize

        Public Property Owner As Control
        Public ReadOnly Property Commands As New List(Of C1Command)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Puts a command on a toolbar; its own Text, if set, replaces the command's.</summary>
    Public Class C1CommandLink
        Inherits Component

        Private m_command As C1Command
        Private m_text As String
        Private m_toolTipText As String
        Private m_sortOrder As Integer
        Private m_buttonLook As ButtonLookFlags = ButtonLookFlags.Text Or ButtonLookFlags.Image
        Friend ToolBar As C1ToolBar

        Public Property Command As C1Command
            Get
                Return m_command
            End Get
            Set(value As C1Command)
                m_command = value
                ToolBar?.ShowLinks()
            End Set
        End Property

        Public Property Text As String
            Get
                Return m_text
            End Get
            Set(value As String)
                m_text = value
                ToolBar?.ShowLinks()
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return m_toolTipText
            End Get
            Set(value As String)
                m_toolTipText = value
                ToolBar?.ShowLinks()
            End Set
        End Property

        Public Property SortOrder As Integer
            Get
                Return m_sortOrder
            End Get
            Set(value As Integer)
                m_sortOrder = value
                ToolBar?.ShowLinks()
            End Set
        End Property

        Public Property ButtonLook As ButtonLookFlags
            Get
                Return m_buttonLook
            End Get
            Set(value As ButtonLookFlags)
                m_buttonLook = value
                ToolBar?.ShowLinks()
            End Set
        End Property
    End Class

    ''' <summary>A ToolStrip kept where the designer puts it, with one button per command link in SortOrder.</summary>
    Public Class C1ToolBar
        Inherits ToolStrip

        Private ReadOnly m_links As New ChangeList(Of C1CommandLink)

        Public Sub New()
            MyBase.New()
            Dock = DockStyle.None
            AutoSize = False
            GripStyle = ToolStripGripStyle.Hidden
            m_links.Changed = AddressOf ShowLinks
        End Sub

        Public Property CommandHolder As C1CommandHolder
        ''' <summary>
        ''' VisualStyle and VisualStyleBase are only stored here and the buttons keep the plain
        ''' ToolStrip look, whereas the ComponentOne toolbar draws itself in the chosen style.
        ''' </summary>
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public ReadOnly Property CommandLinks As ChangeList(Of C1CommandLink)
            Get
                Return m_links
            End Get
        End Property

        Friend Sub ShowLinks()
            Items.Clear()
            For Each link As C1CommandLink In m_links.OrderBy(Function(l) l.SortOrder)
                link.ToolBar = Me
                Dim command As C1Command = link.Command
                Dim button As New ToolStripButton()
                If command IsNot Nothing Then
                    button.Text = If(link.Text, command.Text)
                    button.Image = command.Image
                    AddHandler button.Click, Sub(s, e) command.RaiseClick()
                End If
                Select Case link.ButtonLook And (ButtonLookFlags.Text Or ButtonLookFlags.Image)
                    Case ButtonLookFlags.Text
                        button.DisplayStyle = ToolStripItemDisplayStyle.Text
                    Case ButtonLookFlags.Image
                        button.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Case Else
                        button.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                End Select
                button.ToolTipText = link.ToolTipText
                Items.Add(button)
            Next
        End Sub
    End Class

End Namespace
