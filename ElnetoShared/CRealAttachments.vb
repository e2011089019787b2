Namespace ElnetoShared

    ''' <summary>
    ''' The attachments of a mail that its user sees: Count reads the mail's attachments and keeps
    ''' those that are not hidden (inline pictures and other attachments the mail keeps for itself
    ''' are hidden); Item then gives them in order, 0-based. RDOSession and olApp are the session
    ''' and Outlook that the mail belongs to.
    ''' </summary>
    Public Class CRealAttachments

        Private m_RDOSession As Redemption.RDOSession
        Private m_olApp As Microsoft.Office.Interop.Outlook.Application
        Private m_attachments As New List(Of Redemption.RDOAttachment)

        Public Property RDOSession() As Redemption.RDOSession
            Get
                Return m_RDOSession
            End Get
            Set(ByVal Value As Redemption.RDOSession)
                m_RDOSession = Value
            End Set
        End Property

        Public Property olApp() As Microsoft.Office.Interop.Outlook.Application
            Get
                Return m_olApp
            End Get
            Set(ByVal Value As Microsoft.Office.Interop.Outlook.Application)
                m_olApp = Value
            End Set
        End Property

        ''' <summary>Gathers the mail's visible attachments and returns how many there are.</summary>
        Public Function Count(ByVal theMail As Redemption.RDOMail) As Integer
            m_attachments.Clear()
            Dim allAttachments As Redemption.RDOAttachments = theMail.Attachments
            ' RDO collections are 1-based.
            For i As Integer = 1 To allAttachments.Count
                Dim theAttachment As Redemption.RDOAttachment = allAttachments.Item(i)
                If theAttachment IsNot Nothing AndAlso Not theAttachment.Hidden Then
                    m_attachments.Add(theAttachment)
                End If
            Next
            Return m_attachments.Count
        End Function

        ''' <summary>The visible attachment at index (0 to Count - 1) from the last Count.</summary>
        Public Function Item(ByVal index As Integer) As Redemption.RDOAttachment
            Return m_attachments(index)
        End Function

    End Class

End Namespace
