Namespace ElnetoTimers

    ''' <summary>
    ''' A timer for code that runs on Outlook's UI thread: TimerTick is raised on that thread every
    ''' Interval milliseconds while the thread handles messages, between StartTimer and StopTimer.
    ''' CallerFriendlyName and CallerSection name the caller in the log lines written when the
    ''' timer starts and stops.
    ''' </summary>
    Public Class COutlookTimer

        Public Event TimerTick()

        Private WithEvents m_timer As New System.Windows.Forms.Timer
        Private m_callerFriendlyName As String = ""
        Private m_callerSection As String = ""

        Public Property Interval() As Integer
            Get
                Return m_timer.Interval
            End Get
            Set(ByVal Value As Integer)
                m_timer.Interval = Value
            End Set
        End Property

        Public Property CallerFriendlyName() As String
            Get
                Return m_callerFriendlyName
            End Get
            Set(ByVal Value As String)
                m_callerFriendlyName = Value
            End Set
        End Property

        Public Property CallerSection() As String
            Get
                Return m_callerSection
            End Get
            Set(ByVal Value As String)
                m_callerSection = Value
            End Set
        End Property

        Public Sub StartTimer()
            Dim logger As New ElnetoShared.CLog
            logger.SaveMessage(m_callerSection, "COutlookTimer.StartTimer", m_callerFriendlyName & ": every " & m_timer.Interval & " ms", False)
            m_timer.Start()
        End Sub

        Public Sub StopTimer()
            m_timer.Stop()
            Dim logger As New ElnetoShared.CLog
            logger.SaveMessage(m_callerSection, "COutlookTimer.StopTimer", m_callerFriendlyName & ": stopped", False)
        End Sub

        Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            RaiseEvent TimerTick()
        End Sub

    End Class

End Namespace
