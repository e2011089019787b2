' Stand-in for Redemption (namespace Redemption), outside code that can't be had here: RDOMail and
' its recipients and attachments, each a view over the Outlook stand-in's MailItem, Recipient and
' Attachment, so a change made through either side shows on both.
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Friend Module PropTags
        ''' <summary>A Fields key as a schema name: prop tags given as numbers become
        ''' "http://schemas.microsoft.com/mapi/proptag/0xHHHHHHHH".</summary>
        Friend Function SchemaName(propTag As Object) As String
            If TypeOf propTag Is String Then Return CStr(propTag)
            Return "http://schemas.microsoft.com/mapi/proptag/0x" & Hex(CInt(propTag)).PadLeft(8, "0"c)
        End Function

        Friend Function GetField(props As Dictionary(Of String, Object), propTag As Object) As Object
            Dim value As Object = Nothing
            props.TryGetValue(SchemaName(propTag), value)
            Return value
        End Function
    End Module

    Public Class RDOMail
        Private ReadOnly m_session As RDOSession
        Friend ReadOnly Mail As Outlook.MailItem

        Friend Sub New(session As RDOSession, mail As Outlook.MailItem)
            m_session = session
            Me.Mail = mail
        End Sub

        Public ReadOnly Property Session As RDOSession
            Get
                Return m_session
            End Get
        End Property

        Public Property Subject As String
            Get
                Return Mail.Subject
            End Get
            Set(value As String)
                Mail.Subject = value
            End Set
        End Property

        Public Property Body As String
            Get
                Return Mail.Body
            End Get
            Set(value As String)
                Mail.Body = value
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Return Mail.HTMLBody
            End Get
            Set(value As String)
                Mail.HTMLBody = value
            End Set
        End Property

        Public Property RTFBody As String
            Get
                Return Mail.RtfText
            End Get
            Set(value As String)
                Mail.RtfText = value
            End Set
        End Property

        ''' <summary>An OlBodyFormat value.</summary>
        Public Property BodyFormat As Integer
            Get
                Return Mail.BodyFormat
            End Get
            Set(value As Integer)
                Mail.BodyFormat = CType(value, Outlook.OlBodyFormat)
            End Set
        End Property

        Public Property MessageClass As String
            Get
                Return Mail.MessageClass
            End Get
            Set(value As String)
                Mail.MessageClass = value
            End Set
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return Mail.EntryID
            End Get
        End Property

        Public ReadOnly Property Recipients As RDORecipients
            Get
                Return New RDORecipients(m_session, Mail.Recipients)
            End Get
        End Property

        Public ReadOnly Property Attachments As RDOAttachments
            Get
                Return New RDOAttachments(Mail.Attachments)
            End Get
        End Property

        Public ReadOnly Property Sender As RDOAddressEntry
            Get
                Return RDOAddressEntry.Wrap(m_session, Mail.Sender)
            End Get
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return Mail.SenderName
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return Mail.SenderEmailAddress
            End Get
        End Property

        Public ReadOnly Property SenderEntryID As String
            Get
                Return If(Mail.Sender Is Nothing, "", Mail.Sender.ID)
            End Get
        End Property

        ''' <summary>The entry named by the MailItem's SentOnBehalfOfName; Nothing when none is set.</summary>
        Public ReadOnly Property SentOnBehalfOf As RDOAddressEntry
            Get
                Return RDOAddressEntry.Wrap(m_session, OnBehalfOfEntry())
            End Get
        End Property

        Private Function OnBehalfOfEntry() As Outlook.AddressEntry
            If Mail.SentOnBehalfOfName = "" Then Return Nothing
            Dim r As Outlook.Recipient = Mail.Session.CreateRecipient(Mail.SentOnBehalfOfName)
            Return r.AddressEntry
        End Function

        Public ReadOnly Property SentOnBehalfOfName As String
            Get
                Dim e As Outlook.AddressEntry = OnBehalfOfEntry()
                Return If(e Is Nothing, "", e.Name)
            End Get
        End Property

        Public ReadOnly Property SentOnBehalfOfEmailAddress As String
            Get
                Dim e As Outlook.AddressEntry = OnBehalfOfEntry()
                Return If(e Is Nothing, "", e.Address)
            End Get
        End Property

        Public ReadOnly Property SentOnBehalfOfEntryID As String
            Get
                Dim e As Outlook.AddressEntry = OnBehalfOfEntry()
                Return If(e Is Nothing, "", e.ID)
            End Get
        End Property

        ''' <summary>The MailItem's SendUsingAccount.</summary>
        Public ReadOnly Property Account As RDOAccount
            Get
                Return RDOAccount.Wrap(m_session, Mail.SendUsingAccount)
            End Get
        End Property

        ''' <summary>A MAPI property by schema name or prop tag; Nothing when the item lacks it.</summary>
        Public Property Fields(PropTag As Object) As Object
            Get
                Return GetField(Mail.Props, PropTag)
            End Get
            Set(value As Object)
                Mail.Props(SchemaName(PropTag)) = value
            End Set
        End Property

        Public Sub Save()
            Mail.Save()
        End Sub
    End Class

    ''' <summary>A signed or encrypted item; GetDecryptedMessage gives the message inside it.</summary>
    Public Class RDOEncryptedMessage
        Inherits RDOMail

        Friend Sub New(session As RDOSession, mail As Outlook.MailItem)
            MyBase.New(session, mail)
        End Sub

        Public Function GetDecryptedMessage() As RDOMail
            ' Gives a new view over the same MailItem, so the decrypted message has the same body,
            ' attachments and properties as the encrypted item, PR_SECURITY_FLAGS included, and
            ' edits to it change that item. Redemption gives a separate message built from the
            ' decrypted content.
            Return New RDOMail(Session, Mail)
        End Function
    End Class

    Public Class RDORecipients
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_recipients As Outlook.Recipients

        Friend Sub New(session As RDOSession, recipients As Outlook.Recipients)
            m_session = session
            m_recipients = recipients
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_recipients.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDORecipient
            Get
                Return New RDORecipient(m_session, m_recipients(Index))
            End Get
        End Property

        Public Function Add(Name As String) As RDORecipient
            Return New RDORecipient(m_session, m_recipients.Add(Name))
        End Function

        Public Sub Remove(Index As Integer)
            m_recipients.Remove(Index)
        End Sub
    End Class

    Public Class RDORecipient
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_recipient As Outlook.Recipient

        Friend Sub New(session As RDOSession, recipient As Outlook.Recipient)
            m_session = session
            m_recipient = recipient
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_recipient.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                ' The same SMTP address as SMTPAddress in this stub. In Redemption an EX
                ' recipient's Address is its Exchange address, and only SMTPAddress gives SMTP.
                Return m_recipient.Address
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Return m_recipient.Address
            End Get
        End Property

        ''' <summary>An rdoMailRecipientType value.</summary>
        Public Property Type As Integer
            Get
                Return m_recipient.Type
            End Get
            Set(value As Integer)
                m_recipient.Type = value
            End Set
        End Property

        ''' <summary>Nothing while the recipient is unresolved.</summary>
        Public ReadOnly Property AddressEntry As RDOAddressEntry
            Get
                Return RDOAddressEntry.Wrap(m_session, m_recipient.AddressEntry)
            End Get
        End Property

        Public Sub Delete()
            m_recipient.Delete()
        End Sub
    End Class

    Public Class RDOAttachments
        Private ReadOnly m_attachments As Outlook.Attachments

        Friend Sub New(attachments As Outlook.Attachments)
            m_attachments = attachments
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_attachments.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAttachment
            Get
                Return New RDOAttachment(m_attachments(Index))
            End Get
        End Property
    End Class

    Public Class RDOAttachment
        Private ReadOnly m_attachment As Outlook.Attachment

        Friend Sub New(attachment As Outlook.Attachment)
            m_attachment = attachment
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return m_attachment.FileName
            End Get
        End Property

        Public Property DisplayName As String
            Get
                Return m_attachment.DisplayName
            End Get
            Set(value As String)
                m_attachment.DisplayName = value
            End Set
        End Property

        ''' <summary>An OlAttachmentType value.</summary>
        Public ReadOnly Property Type As Integer
            Get
                Return m_attachment.Type
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return m_attachment.Size
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return m_attachment.Index
            End Get
        End Property

        ''' <summary>PR_ATTACHMENT_HIDDEN: hidden attachments are not shown to the user.</summary>
        Public Property Hidden As Boolean
            Get
                Dim value As Object = GetField(m_attachment.Props, Outlook.Attachment.PR_ATTACHMENT_HIDDEN)
                Return value IsNot Nothing AndAlso CBool(value)
            End Get
            Set(value As Boolean)
                m_attachment.Props(Outlook.Attachment.PR_ATTACHMENT_HIDDEN) = value
            End Set
        End Property

        ''' <summary>A MAPI property by schema name or prop tag; Nothing when the attachment lacks it.</summary>
        Public Property Fields(PropTag As Object) As Object
            Get
                Return GetField(m_attachment.Props, PropTag)
            End Get
            Set(value As Object)
                m_attachment.Props(SchemaName(PropTag)) = value
            End Set
        End Property

        ''' <summary>Writes the attachment's bytes to the file.</summary>
        Public Sub SaveAsFile(Path As String)
            m_attachment.SaveAsFile(Path)
        End Sub

        Public Sub Delete()
            m_attachment.Delete()
        End Sub
    End Class

End Namespace
