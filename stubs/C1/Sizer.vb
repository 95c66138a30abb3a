' Replaces the ComponentOne light sizer (namespace C1.Win.C1Sizer): while Enabled, a form set with
' SetAutoResize(form, True) scales its undocked controls with its client size, raising
' ResizingControl for each control first so a handler can cancel that control's change.
Imports System.ComponentModel

Namespace C1.Win.C1Sizer

    Public Class C1SizerLightEventArgs
        Inherits EventArgs

        Public ReadOnly Property Control As Control
        Public Property Cancel As Boolean

        Friend Sub New(control As Control)
            Me.Control = control
        End Sub
    End Class

    Public Class C1SizerLight
        Inherits Component
        Implements ISupportInitialize

        Private m_form As Form
        Private m_enabled As Boolean = True
        Private m_baseSize As Size
        Private ReadOnly m_baseBounds As New Dictionary(Of Control, Rectangle)

        Public Event ResizingControl As EventHandler(Of C1SizerLightEventArgs)

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        ''' <summary>
        ''' Stored but never read: fonts keep their size here, unlike C1SizerLight, which scales
        ''' control fonts along with the layout when this is True.
        ''' </summary>
        Public Property ResizeFonts As Boolean

        ''' <summary>Setting True takes the form's present layout as the one to scale from.</summary>
        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                If value AndAlso Not m_enabled Then TakeLayout()
                m_enabled = value
            End Set
        End Property

        Public Sub SetAutoResize(form As Form, value As Boolean)
            If m_form IsNot Nothing Then
                RemoveHandler m_form.Load, AddressOf Form_Load
                RemoveHandler m_form.Resize, AddressOf Form_Resize
            End If
            m_form = If(value, form, Nothing)
            m_baseBounds.Clear()
            If m_form IsNot Nothing Then
                AddHandler m_form.Load, AddressOf Form_Load
                AddHandler m_form.Resize, AddressOf Form_Resize
            End If
        End Sub

        Private Sub Form_Load(sender As Object, e As EventArgs)
            TakeLayout()
        End Sub

        ''' <summary>Remembers the client size and the bounds of every undocked control.</summary>
        Private Sub TakeLayout()
            m_baseBounds.Clear()
            If m_form Is Nothing Then Return
            m_baseSize = m_form.ClientSize
            AddControls(m_form)
        End Sub

        Private Sub AddControls(parent As Control)
            For Each c As Control In parent.Controls
                If c.Dock <> DockStyle.None Then Continue For
                m_baseBounds(c) = c.Bounds
                If Not TypeOf c Is TabControl Then AddControls(c)
            Next
        End Sub

        Private Sub Form_Resize(sender As Object, e As EventArgs)
            If Not m_enabled OrElse m_baseBounds.Count = 0 OrElse m_baseSize.Width = 0 OrElse m_baseSize.Height = 0 Then Return
            If m_form.WindowState = FormWindowState.Minimized Then Return
            Dim fx As Double = m_form.ClientSize.Width / m_baseSize.Width
            Dim fy As Double = m_form.ClientSize.Height / m_baseSize.Height
            m_form.SuspendLayout()
            For Each pair As KeyValuePair(Of Control, Rectangle) In m_baseBounds
                Dim args As New C1SizerLightEventArgs(pair.Key)
                RaiseEvent ResizingControl(Me, args)
                If args.Cancel Then Continue For
                Dim b As Rectangle = pair.Value
                pair.Key.SetBounds(CInt(b.X * fx), CInt(b.Y * fy), CInt(b.Width * fx), CInt(b.Height * fy))
            Next
            m_form.ResumeLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
