' Stand-in for ComponentOne's C1SizerLight (outside code that can't be had here): a component that,
' while Enabled, keeps the controls of the form given to SetAutoResize in proportion when the form
' is resized (and their fonts too when ResizeFonts is set).
Namespace C1.Win.C1Sizer

    Public Class C1SizerLight
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Private m_enabled As Boolean = True
        Private m_resizeFonts As Boolean = True
        Private m_autoResize As Boolean
        Private m_form As Form
        Private m_baseClientSize As Size
        Private m_baseBounds As Dictionary(Of Control, Rectangle)
        Private m_baseFonts As Dictionary(Of Control, Font)

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' Switching on takes the form's present layout as the one to keep in proportion.
        ''' </summary>
        Public Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                m_baseBounds = Nothing
                If value Then TakeBaseLayout()
            End Set
        End Property

        Public Property ResizeFonts() As Boolean
            Get
                Return m_resizeFonts
            End Get
            Set(ByVal value As Boolean)
                m_resizeFonts = value
            End Set
        End Property

        ''' <summary>
        ''' Attaches the sizer to the form. The flag is kept as given; the forms switch the
        ''' sizing itself on and off through Enabled.
        ''' </summary>
        Public Sub SetAutoResize(ByVal form As Form, ByVal value As Boolean)
            m_autoResize = value
            If m_form Is form Then Exit Sub
            m_form = form
            AddHandler form.HandleCreated, AddressOf Form_HandleCreated
            AddHandler form.Resize, AddressOf Form_Resize
        End Sub

        Private Sub Form_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)
            If m_enabled Then TakeBaseLayout()
        End Sub

        Private Sub TakeBaseLayout()
            If m_form Is Nothing OrElse Not m_form.IsHandleCreated Then Exit Sub
            m_baseClientSize = m_form.ClientSize
            m_baseBounds = New Dictionary(Of Control, Rectangle)
            m_baseFonts = New Dictionary(Of Control, Font)
            AddControls(m_form)
        End Sub

        Private Sub AddControls(ByVal parent As Control)
            For Each child As Control In parent.Controls
                m_baseBounds(child) = child.Bounds
                m_baseFonts(child) = child.Font
                AddControls(child)
            Next
        End Sub

        Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs)
            If Not m_enabled OrElse m_baseBounds Is Nothing Then Exit Sub
            If m_baseClientSize.Width <= 0 OrElse m_baseClientSize.Height <= 0 Then Exit Sub
            If m_form.WindowState = FormWindowState.Minimized Then Exit Sub

            Dim ratioX As Single = CSng(m_form.ClientSize.Width / m_baseClientSize.Width)
            Dim ratioY As Single = CSng(m_form.ClientSize.Height / m_baseClientSize.Height)

            m_form.SuspendLayout()
            For Each pair As KeyValuePair(Of Control, Rectangle) In m_baseBounds
                Dim r As Rectangle = pair.Value
                pair.Key.SetBounds(CInt(r.X * ratioX), CInt(r.Y * ratioY), CInt(r.Width * ratioX), CInt(r.Height * ratioY))
                If m_resizeFonts Then
                    Dim f As Font = m_baseFonts(pair.Key)
                    pair.Key.Font = New Font(f.FontFamily, Math.Max(1.0F, f.Size * Math.Min(ratioX, ratioY)), f.Style, f.Unit)
                End If
            Next
            m_form.ResumeLayout()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
