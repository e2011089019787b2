' Holds a rule's id together with its conditions and actions. The constructor fills both
' collections with new empty instances, so they are not Nothing until a setter replaces them.
Namespace SafeguardSendShared
Public Class CRule
    ''' <summary>
    ''' Stays 0 until RuleId is assigned.
    ''' </summary>
    Private m_ruleId As Integer
    Private m_conditions As CConditions
    Private m_actions As CActions

    Public Property RuleId() As Integer
        Get
            Return m_ruleId
        End Get
        Set(value As Integer)
            m_ruleId = value
        End Set
    End Property

    Public Property Conditions() As CConditions
        Get
            Return m_conditions
        End Get
        Set(value As CConditions)
            m_conditions = value
        End Set
    End Property

    Public Property Actions() As CActions
        Get
            Return m_actions
        End Get
        Set(value As CActions)
            m_actions = value
        End Set
    End Property

    Public Sub New()
        m_conditions = New CConditions
        m_actions = New CActions
    End Sub

End Class
End Namespace
