' Stand-in for Redemption's SafeInspector (ProgId "SSOutlook.SSSafeInspector"), outside code that
' can't be had here. Its ribbon lists the buttons of the Outlook stand-in's Application.RibbonButtons
' (those add-ins put on every mail window); executing one records its name in the inspector's
' ExecutedButtons.
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    ''' <summary>
    ''' Builds a SafeInspector's ribbon controls afresh from the inspector's application button
    ''' captions on every Controls read.
    ''' </summary>
    <ComVisible(True), ProgId("SSOutlook.SSSafeInspector")>
    Public Class SafeInspector
        Private m_inspector As Outlook.Inspector

        ''' <summary>The Outlook inspector this works on.</summary>
        Public Property Item As Object
            Get
                Return m_inspector
            End Get
            Set(value As Object)
                m_inspector = TryCast(value, Outlook.Inspector)
            End Set
        End Property

        Public ReadOnly Property Ribbon As SafeRibbon
            Get
                If m_inspector Is Nothing Then Throw New COMException("No inspector: set Item first.")
                Return New SafeRibbon(m_inspector)
            End Get
        End Property
    End Class

    Public Class SafeRibbon
        Private ReadOnly m_inspector As Outlook.Inspector

        Friend Sub New(inspector As Outlook.Inspector)
            m_inspector = inspector
        End Sub

        Public ReadOnly Property Controls As SafeRibbonControls
            Get
                Dim list As New List(Of SafeRibbonControl)
                ' Lists only these captions, while Redemption also lists the window's built-in
                ' controls.
                For Each name As String In m_inspector.Application.RibbonButtons
                    list.Add(New SafeRibbonControl(m_inspector, name))
                Next
                Return New SafeRibbonControls(list)
            End Get
        End Property
    End Class

    Public Class SafeRibbonControls
        Private ReadOnly m_list As List(Of SafeRibbonControl)

        Friend Sub New(list As List(Of SafeRibbonControl))
            m_list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As SafeRibbonControl
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > m_list.Count Then Throw New COMException("Array index out of bounds.")
                Return m_list(i - 1)
            End Get
        End Property
    End Class

    Public Class SafeRibbonControl
        Private ReadOnly m_inspector As Outlook.Inspector
        Private ReadOnly m_name As String

        Friend Sub New(inspector As Outlook.Inspector, name As String)
            m_inspector = inspector
            m_name = name
        End Sub

        ''' <summary>The button's caption.</summary>
        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return ""
            End Get
        End Property

        Public Sub Execute()
            ' Only records the caption here, while Redemption runs the control's action.
            m_inspector.ExecutedButtons.Add(m_name)
        End Sub
    End Class

End Namespace
