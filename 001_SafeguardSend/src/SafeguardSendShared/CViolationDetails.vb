' Holds what one rule check found wrong with an outgoing message: offending domains, distribution
' lists, matched from, subject and body text, attachments, a recipient count, the button the user
' picked and two reply-threshold counts. The constructor creates every collection empty, so code
' that fills a report can call Add on the properties straight away without null checks. The
' read-only collection properties hand out the live collection, so entries are added in place and
' the reference stays fixed. The from, subject and body collections also have setters, so a caller
' can swap in another collection or Nothing.
Imports System.Collections.ObjectModel

Namespace SafeguardSendShared
Public Class CViolationDetails


    Private Declare Sub RtlMoveMemory Lib "Kernel32.dll" (ByRef Destination As Object, _
                                                 ByRef Source As Object, _
                                                 ByVal Length As Int32)

    ' specific violated domains
    Private m_havingDomainsInViolation As Collection(Of String)
    Private m_notHavingDomainsInViolation As Collection(Of String)
    ''' <summary>
    ''' The three domain collections have no setters and are assigned only in the constructor, so
    ''' they are filled through their properties and never replaced.
    ''' </summary>
    Private m_sendingToOffendingDomains As Collection(Of String)

    ' # of recipients in violation
    Private m_numberOfRecipients As Integer

    ' distribution lists in violation
    Private m_sendingToDistributionListsInViolation As Collection(Of String)
    ' from
    Private m_fromAddressText As Collection(Of String)

    ' subject
    Private m_subjectText As Collection(Of String)

    ' body
    Private m_bodyText As Collection(Of String)

    ' attachments in violation
    Private m_attachmentsInViolation As Collection(Of String)

    ' button(s) clicked
    Private m_userSelectedButton As String

    ' number of replies condition thresholds
    Private m_numberOfRepliesLowThresholdViolationCount As Integer
    ''' <summary>
    ''' Both counts are set to 0 in the constructor. NumberOfRecipients and UserSelectedButton are
    ''' not, so they keep the Integer default 0 and Nothing until assigned.
    ''' </summary>
    Private m_numberOfRepliesHighThresholdViolationCount As Integer

    ''' <summary>
    ''' Allocates every collection field. A field left out here would stay Nothing, its property
    ''' would return Nothing, and a caller's Add would throw.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' create collections
        m_attachmentsInViolation = New Collection(Of String)
        m_sendingToDistributionListsInViolation = New Collection(Of String)
        m_sendingToOffendingDomains = New Collection(Of String)
        m_notHavingDomainsInViolation = New Collection(Of String)
        m_havingDomainsInViolation = New Collection(Of String)
        m_subjectText = New Collection(Of String)
        m_bodyText = New Collection(Of String)
        m_fromAddressText = New Collection(Of String)
        m_numberOfRepliesLowThresholdViolationCount = 0
        m_numberOfRepliesHighThresholdViolationCount = 0

    End Sub

    ''' <summary>
    ''' Returns the field itself, not a copy, so items a caller adds are seen by every later reader
    ''' of the same object.
    ''' </summary>
    Public ReadOnly Property HavingDomainsInViolation() As Collection(Of String)
        Get

            HavingDomainsInViolation = m_havingDomainsInViolation

        End Get
    End Property


    Public ReadOnly Property NotHavingDomainsInViolation() As Collection(Of String)
        Get

            NotHavingDomainsInViolation = m_notHavingDomainsInViolation

        End Get
    End Property


    Public ReadOnly Property SendingToOffendingDomains() As Collection(Of String)
        Get

            SendingToOffendingDomains = m_sendingToOffendingDomains

        End Get
    End Property


    Public ReadOnly Property SendingToDistributionListsInViolation() As Collection(Of String)
        Get

            SendingToDistributionListsInViolation = m_sendingToDistributionListsInViolation

        End Get
    End Property


    ''' <summary>
    ''' The setter replaces the stored collection outright. After it runs, items added through the
    ''' old reference no longer reach this object, and a Nothing value leaves later readers with
    ''' Nothing.
    ''' </summary>
    Public Property FromAddressText() As Collection(Of String)
        Get

            FromAddressText = m_fromAddressText

        End Get

        Set(ByVal Value As Collection(Of String))

            m_fromAddressText = Value

        End Set
    End Property


    Public Property SubjectText() As Collection(Of String)
        Get

            SubjectText = m_subjectText

        End Get

        Set(ByVal Value As Collection(Of String))

            m_subjectText = Value

        End Set
    End Property

    Public Property BodyText() As Collection(Of String)
        Get

            BodyText = m_bodyText

        End Get

        Set(ByVal Value As Collection(Of String))

            m_bodyText = Value

        End Set
    End Property


    Public ReadOnly Property AttachmentsInViolation() As Collection(Of String)
        Get

            AttachmentsInViolation = m_attachmentsInViolation

        End Get
    End Property


    ''' <summary>
    ''' Set by the caller. Nothing here checks it against the domain or list collections, so it may
    ''' differ from their sizes.
    ''' </summary>
    Public Property NumberOfRecipients() As Integer
        Get

            NumberOfRecipients = m_numberOfRecipients

        End Get
        Set(ByVal Value As Integer)

            m_numberOfRecipients = Value

        End Set
    End Property

    Public Property UserSelectedButton() As String
        Get

            UserSelectedButton = m_userSelectedButton

        End Get
        Set(ByVal Value As String)

            m_userSelectedButton = Value

        End Set
    End Property

    ''' <summary>
    ''' A plain counter with no range check; negative values are stored as given.
    ''' </summary>
    Public Property NumberOfRepliesLowThresholdViolationCount() As Integer
        Get

            NumberOfRepliesLowThresholdViolationCount = m_numberOfRepliesLowThresholdViolationCount

        End Get
        Set(ByVal Value As Integer)

            m_numberOfRepliesLowThresholdViolationCount = Value

        End Set
    End Property


    Public Property NumberOfRepliesHighThresholdViolationCount() As Integer
        Get

            NumberOfRepliesHighThresholdViolationCount = m_numberOfRepliesHighThresholdViolationCount

        End Get
        Set(ByVal Value As Integer)

            m_numberOfRepliesHighThresholdViolationCount = Value

        End Set
    End Property

End Class ' CViolationDetails
End Namespace
