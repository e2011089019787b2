' Stand-in for ComponentOne's C1Input controls (outside code that can't be had here): C1Button and
' C1TextBox are the standard WinForms Button and TextBox with the designer properties the forms set.
Namespace C1.Win.C1Input

    Public Enum VisualStyle
        System = 0
        Office2007Blue = 1
    End Enum

    Public Class C1Button
        Inherits System.Windows.Forms.Button
        Implements System.ComponentModel.ISupportInitialize

        Private m_visualStyle As VisualStyle = VisualStyle.System
        Private m_visualStyleBaseStyle As VisualStyle = VisualStyle.System

        ''' <summary>
        ''' Office2007Blue paints the button light blue; System gives back the standard look.
        ''' </summary>
        Public Property VisualStyle() As VisualStyle
            Get
                Return m_visualStyle
            End Get
            Set(ByVal value As VisualStyle)
                m_visualStyle = value
                If value = C1Input.VisualStyle.Office2007Blue Then
                    Me.BackColor = Color.FromArgb(213, 228, 242)
                Else
                    Me.UseVisualStyleBackColor = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The style the designer names as the base; the look itself follows VisualStyle.
        ''' </summary>
        Public Property VisualStyleBaseStyle() As VisualStyle
            Get
                Return m_visualStyleBaseStyle
            End Get
            Set(ByVal value As VisualStyle)
                m_visualStyleBaseStyle = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class C1TextBox
        Inherits System.Windows.Forms.TextBox
        Implements System.ComponentModel.ISupportInitialize

        Private m_visualStyle As VisualStyle = VisualStyle.System
        Private m_visualStyleBaseStyle As VisualStyle = VisualStyle.System
        Private m_textDetached As Boolean

        Public Property VisualStyle() As VisualStyle
            Get
                Return m_visualStyle
            End Get
            Set(ByVal value As VisualStyle)
                m_visualStyle = value
            End Set
        End Property

        Public Property VisualStyleBaseStyle() As VisualStyle
            Get
                Return m_visualStyleBaseStyle
            End Get
            Set(ByVal value As VisualStyle)
                m_visualStyleBaseStyle = value
            End Set
        End Property

        ''' <summary>
        ''' True: Text is shown as given, with no value binding or formatting (the only way this
        ''' stand-in works).
        ''' </summary>
        Public Property TextDetached() As Boolean
            Get
                Return m_textDetached
            End Get
            Set(ByVal value As Boolean)
                m_textDetached = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
