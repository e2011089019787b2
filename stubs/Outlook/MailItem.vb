' Stand-in for Outlook's interop (Microsoft.Office.Interop.Outlook), outside code that can't be had
' here: the mail item and what hangs off it (recipients, address entries, attachments, MAPI
' properties). The body is kept in its format's own form (plain text, HTML or RTF); Body, HTMLBody and
' RTFBody read and write it converting as Outlook does. Redemption's RDOMail works on these same
' objects, so what one side changes the other sees.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Class MailItem
        Friend Const PR_SECURITY_FLAGS As String = "http://schemas.microsoft.com/mapi/proptag/0x6E010003"

        Private ReadOnly m_app As Application
        Private m_folder As Folder
        Private ReadOnly m_recipients As Recipients
        Private ReadOnly m_attachments As Attachments
        Private m_inspector As Inspector
        Private m_subject As String = ""
        Private m_format As OlBodyFormat = OlBodyFormat.olFormatHTML
        Private m_content As String = ""
        Private m_messageClass As String = "IPM.Note"
        Private m_entryID As String = ""
        Private m_saved As Boolean
        Private m_sent As Boolean
        Private m_sender As AddressEntry
        Private m_sentOnBehalfOfName As String = ""
        Private m_account As Account
        ''' <summary>The item's MAPI properties by schema name. A new mail has none set, its security
        ''' flags (PR_SECURITY_FLAGS) included: only a signed or encrypted mail carries them.</summary>
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(app As Application, folder As Folder)
            m_app = app
            m_folder = folder
            m_recipients = New Recipients(Me)
            m_attachments = New Attachments(Me)
            If app.Session.Accounts.Count > 0 Then m_account = app.Session.Accounts(1)
        End Sub

        Friend Sub Changed()
            m_saved = False
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_app
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_app.Session
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return m_folder
            End Get
        End Property

        Public Property Subject As String
            Get
                Return m_subject
            End Get
            Set(value As String)
                m_subject = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>Changing the format converts the body's text into the new format.</summary>
        Public Property BodyFormat As OlBodyFormat
            Get
                Return m_format
            End Get
            Set(value As OlBodyFormat)
                If value = m_format Then Return
                Dim text As String = Body
                m_format = value
                Body = text
            End Set
        End Property

        Public Property Body As String
            Get
                Select Case m_format
                    Case OlBodyFormat.olFormatHTML
                        Return Word.BodyText.HtmlToText(m_content)
                    Case OlBodyFormat.olFormatRichText
                        Return Word.BodyText.RtfToText(m_content)
                    Case Else
                        Return m_content
                End Select
            End Get
            Set(value As String)
                value = If(value, "")
                Select Case m_format
                    Case OlBodyFormat.olFormatHTML
                        m_content = Word.BodyText.TextToHtml(value)
                    Case OlBodyFormat.olFormatRichText
                        m_content = Word.BodyText.TextToRtf(value)
                    Case Else
                        m_content = value
                End Select
                Changed()
            End Set
        End Property

        ''' <summary>Setting it makes the mail an HTML mail.</summary>
        Public Property HTMLBody As String
            Get
                If m_format = OlBodyFormat.olFormatHTML Then Return m_content
                Return Word.BodyText.TextToHtml(Body)
            End Get
            Set(value As String)
                m_format = OlBodyFormat.olFormatHTML
                m_content = If(value, "")
                Changed()
            End Set
        End Property

        ''' <summary>The RTF as bytes, as Outlook gives it. Setting it makes the mail an RTF mail.</summary>
        Public Property RTFBody As Byte()
            Get
                Return System.Text.Encoding.GetEncoding(28591).GetBytes(RtfText)
            End Get
            Set(value As Byte())
                RtfText = System.Text.Encoding.GetEncoding(28591).GetString(value)
            End Set
        End Property

        Friend Property RtfText As String
            Get
                If m_format = OlBodyFormat.olFormatRichText Then Return m_content
                Return Word.BodyText.TextToRtf(Body)
            End Get
            Set(value As String)
                m_format = OlBodyFormat.olFormatRichText
                m_content = If(value, "")
                Changed()
            End Set
        End Property

        Public ReadOnly Property Recipients As Recipients
            Get
                Return m_recipients
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return m_attachments
            End Get
        End Property

        Public Property MessageClass As String
            Get
                Return m_messageClass
            End Get
            Set(value As String)
                m_messageClass = value
                Changed()
            End Set
        End Property

        ''' <summary>Empty until the item is first saved.</summary>
        Public ReadOnly Property EntryID As String
            Get
                Return m_entryID
            End Get
        End Property

        Public ReadOnly Property Saved As Boolean
            Get
                Return m_saved
            End Get
        End Property

        Public ReadOnly Property Sent As Boolean
            Get
                Return m_sent
            End Get
        End Property

        Public Property SendUsingAccount As Account
            Get
                Return m_account
            End Get
            Set(value As Account)
                m_account = value
                Changed()
            End Set
        End Property

        ''' <summary>Stamped with the account's (or profile's) user on save when not set.</summary>
        Public Property Sender As AddressEntry
            Get
                Return m_sender
            End Get
            Set(value As AddressEntry)
                m_sender = value
                Changed()
            End Set
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return If(m_sender Is Nothing, "", m_sender.Name)
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return If(m_sender Is Nothing, "", m_sender.Address)
            End Get
        End Property

        Public Property SentOnBehalfOfName As String
            Get
                Return m_sentOnBehalfOfName
            End Get
            Set(value As String)
                m_sentOnBehalfOfName = If(value, "")
                Changed()
            End Set
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(Props)
            End Get
        End Property

        Public ReadOnly Property GetInspector As Inspector
            Get
                If m_inspector Is Nothing Then m_inspector = New Inspector(Me)
                Return m_inspector
            End Get
        End Property

        ''' <summary>Opens the item's window, which becomes Application.ActiveInspector.</summary>
        Public Sub Display(Optional Modal As Object = Nothing)
            ' Modal is ignored in this stub: Outlook's Display(True) blocks until the window is
            ' closed, while here Display returns at once.
            GetInspector.Display()
        End Sub

        ''' <summary>Stores the item (in Drafts when it has no folder yet); the first save gives it
        ''' its EntryID.</summary>
        Public Sub Save()
            If m_folder Is Nothing Then m_folder = m_app.Session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts)
            If Not m_folder.Items.List.Contains(Me) Then m_folder.Items.List.Add(Me)
            If m_entryID = "" Then m_entryID = [NameSpace].NewEntryID()
            If m_sender Is Nothing Then
                Dim user As Recipient = If(m_account IsNot Nothing, m_account.CurrentUser, m_app.Session.CurrentUser)
                If user IsNot Nothing Then m_sender = user.AddressEntry
            End If
            m_saved = True
        End Sub

        ''' <summary>Raises Application.ItemSend; unless a handler cancels, the item is sent: it
        ''' moves to Sent Items and its window closes.</summary>
        Public Sub Send()
            If m_sent Then Throw New COMException("The item has been moved or deleted.")
            If m_app.RaiseItemSend(Me) Then Return
            ' No recipient check is made here: Outlook's Send raises an error when a recipient
            ' cannot be resolved or there is none, while this stub sends with any recipients or
            ' none.
            Save()
            ' The item goes straight into Sent Items, and only a second Send throws. Outlook
            ' passes the item through the Outbox, and after Send any use of the same object raises
            ' "The item has been moved or deleted."
            m_folder.Items.List.Remove(Me)
            m_folder = m_app.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)
            m_folder.Items.List.Add(Me)
            m_sent = True
            If m_inspector IsNot Nothing Then m_app.CloseInspector(m_inspector)
        End Sub
    End Class

    ''' <summary>MAPI properties by schema name ("http://schemas.microsoft.com/mapi/proptag/0x...").</summary>
    Public Class PropertyAccessor
        Private ReadOnly m_props As Dictionary(Of String, Object)

        Friend Sub New(props As Dictionary(Of String, Object))
            m_props = props
        End Sub

        Public Function GetProperty(SchemaName As String) As Object
            Dim value As Object = Nothing
            If Not m_props.TryGetValue(SchemaName, value) Then Throw New COMException("The property """ & SchemaName & """ is unknown or cannot be found.")
            Return value
        End Function

        Public Sub SetProperty(SchemaName As String, Value As Object)
            m_props(SchemaName) = Value
        End Sub
    End Class

    Public Class Recipients
        Private ReadOnly m_mail As MailItem
        Friend ReadOnly List As New List(Of Recipient)

        Friend Sub New(mail As MailItem)
            m_mail = mail
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                Return ItemAt(List, Index)
            End Get
        End Property

        ''' <summary>A To recipient, resolved against the address book at once (an SMTP address
        ''' not in it becomes a one-off entry).</summary>
        Public Function Add(Name As String) As Recipient
            Dim r As New Recipient(m_mail.Session, Me, Name)
            ' The recipient is resolved at once in this stub. Outlook's Recipients.Add leaves it
            ' unresolved until Resolve or ResolveAll runs, so Resolved reads differently from
            ' Outlook right after Add.
            r.Resolve()
            List.Add(r)
            m_mail.Changed()
            Return r
        End Function

        Public Sub Remove(Index As Integer)
            ItemAt(List, Index).Delete()
        End Sub

        Friend Sub RemoveRecipient(r As Recipient)
            List.Remove(r)
            m_mail.Changed()
        End Sub

        Friend Sub Touch()
            m_mail.Changed()
        End Sub

        Public Function ResolveAll() As Boolean
            Dim all As Boolean = True
            For Each r As Recipient In List
                If Not r.Resolve() Then all = False
            Next
            Return all
        End Function
    End Class

    Public Class Recipient
        Friend Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"

        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_owner As Recipients
        Private ReadOnly m_text As String
        Private m_entry As AddressEntry
        Private m_type As Integer = OlMailRecipientType.olTo

        Friend Sub New(session As [NameSpace], owner As Recipients, text As String)
            m_session = session
            m_owner = owner
            m_text = If(text, "")
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(m_entry Is Nothing, m_text, m_entry.Name)
            End Get
        End Property

        ''' <summary>The address of the resolved entry; empty while unresolved.</summary>
        Public ReadOnly Property Address As String
            Get
                ' Gives the entry's SMTP address even for EX entries, unlike Outlook, where
                ' Recipient.Address of an Exchange recipient is its Exchange address.
                Return If(m_entry Is Nothing, "", m_entry.Address)
            End Get
        End Property

        ''' <summary>An OlMailRecipientType value.</summary>
        Public Property Type As Integer
            Get
                Return m_type
            End Get
            Set(value As Integer)
                m_type = value
                If m_owner IsNot Nothing Then m_owner.Touch()
            End Set
        End Property

        Public ReadOnly Property AddressEntry As AddressEntry
            Get
                Return m_entry
            End Get
        End Property

        Public ReadOnly Property Resolved As Boolean
            Get
                Return m_entry IsNot Nothing
            End Get
        End Property

        Public Function Resolve() As Boolean
            If m_entry Is Nothing Then
                Dim text As String = m_text.Trim()
                m_entry = m_session.FindEntry(text)
                If m_entry Is Nothing AndAlso text.Contains("@") AndAlso Not text.Contains(" ") Then m_entry = m_session.OneOffEntry(text)
            End If
            Return m_entry IsNot Nothing
        End Function

        Public Sub Delete()
            If m_owner IsNot Nothing Then m_owner.RemoveRecipient(Me)
        End Sub

        ''' <summary>Carries the entry's SMTP address (PR_SMTP_ADDRESS) once resolved.</summary>
        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Dim props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                If m_entry IsNot Nothing Then props(PR_SMTP_ADDRESS) = m_entry.Address
                Return New PropertyAccessor(props)
            End Get
        End Property
    End Class

    ''' <summary>An address-book entry: a user (SMTP or EX) or a distribution list, whose Members are
    ''' Nothing for users.</summary>
    Public Class AddressEntry
        Private ReadOnly m_name As String
        Private ReadOnly m_address As String
        Private ReadOnly m_type As String
        Private ReadOnly m_displayType As OlDisplayType
        Private ReadOnly m_members As AddressEntries
        Private ReadOnly m_id As String

        Friend Sub New(session As [NameSpace], type As String, name As String, address As String, displayType As OlDisplayType)
            m_type = type
            m_name = name
            m_address = address
            m_displayType = displayType
            If displayType = OlDisplayType.olDistList OrElse displayType = OlDisplayType.olPrivateDistList Then m_members = New AddressEntries(session)
            m_id = [NameSpace].NewEntryID()
            session.EntriesByID(m_id) = Me
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        ''' <summary>The SMTP address (for EX entries too).</summary>
        Public ReadOnly Property Address As String
            Get
                ' Always the SMTP address in this stub. In Outlook an EX entry's Address is its
                ' Exchange address, not SMTP, and the SMTP address is read through GetExchangeUser
                ' or PR_SMTP_ADDRESS.
                Return m_address
            End Get
        End Property

        ''' <summary>"SMTP", "EX" or "MAPIPDL".</summary>
        Public ReadOnly Property Type As String
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property DisplayType As OlDisplayType
            Get
                Return m_displayType
            End Get
        End Property

        Public ReadOnly Property Members As AddressEntries
            Get
                Return m_members
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return m_id
            End Get
        End Property
    End Class

    Public Class AddressEntries
        Private ReadOnly m_session As [NameSpace]
        Friend ReadOnly List As New List(Of AddressEntry)

        Friend Sub New(session As [NameSpace])
            m_session = session
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As AddressEntry
            Get
                Return ItemAt(List, Index)
            End Get
        End Property

        ''' <summary>A user entry; Type is "SMTP" or "EX".</summary>
        Public Function Add(Type As String, Optional Name As String = "", Optional Address As String = "") As AddressEntry
            Dim e As New AddressEntry(m_session, Type, If(Name = "", Address, Name), Address, OlDisplayType.olUser)
            List.Add(e)
            Return e
        End Function

        ''' <summary>Stand-in: a distribution list (an Exchange one, or a private contact group);
        ''' fill it through its Members.</summary>
        Public Function AddDistributionList(Name As String, Address As String, Optional IsPrivate As Boolean = False) As AddressEntry
            Dim e As New AddressEntry(m_session, If(IsPrivate, "MAPIPDL", "EX"), Name, Address, If(IsPrivate, OlDisplayType.olPrivateDistList, OlDisplayType.olDistList))
            List.Add(e)
            Return e
        End Function
    End Class

    Public Class Attachments
        Private ReadOnly m_mail As MailItem
        Friend ReadOnly List As New List(Of Attachment)

        Friend Sub New(mail As MailItem)
            m_mail = mail
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                Return ItemAt(List, Index)
            End Get
        End Property

        ''' <summary>Attaches a copy of the file at Source (a path).</summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            ' Source must be a path here, and Position is ignored. Outlook also takes an Outlook
            ' item as Source and uses Position to place the attachment in an RTF body.
            Dim path As String = CStr(Source)
            Dim kind As OlAttachmentType = If(Type Is Nothing, OlAttachmentType.olByValue, CType(Type, OlAttachmentType))
            Dim a As New Attachment(Me, IO.Path.GetFileName(path), If(DisplayName Is Nothing, IO.Path.GetFileName(path), CStr(DisplayName)),
                                    If(kind = OlAttachmentType.olByReference, path, ""), kind, File.ReadAllBytes(path))
            List.Add(a)
            m_mail.Changed()
            Return a
        End Function

        Public Sub Remove(Index As Integer)
            ItemAt(List, Index).Delete()
        End Sub

        Friend Sub RemoveAttachment(a As Attachment)
            List.Remove(a)
            m_mail.Changed()
        End Sub

        Friend Function IndexOf(a As Attachment) As Integer
            Return List.IndexOf(a) + 1
        End Function
    End Class

    Public Class Attachment
        Friend Const PR_ATTACHMENT_HIDDEN As String = "http://schemas.microsoft.com/mapi/proptag/0x7FFE000B"

        Private ReadOnly m_owner As Attachments
        Private ReadOnly m_fileName As String
        Private m_displayName As String
        Private ReadOnly m_pathName As String
        Private ReadOnly m_type As OlAttachmentType
        Friend ReadOnly Bytes As Byte()
        ''' <summary>The attachment's MAPI properties, e.g. PR_ATTACHMENT_HIDDEN or
        ''' PR_ATTACH_CONTENT_ID for an inline picture.</summary>
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(owner As Attachments, fileName As String, displayName As String, pathName As String, type As OlAttachmentType, bytes As Byte())
            m_owner = owner
            m_fileName = fileName
            m_displayName = displayName
            m_pathName = pathName
            m_type = type
            Me.Bytes = bytes
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return m_fileName
            End Get
        End Property

        Public Property DisplayName As String
            Get
                Return m_displayName
            End Get
            Set(value As String)
                m_displayName = value
            End Set
        End Property

        ''' <summary>The linked file's path, for olByReference attachments only.</summary>
        Public ReadOnly Property PathName As String
            Get
                Return m_pathName
            End Get
        End Property

        Public ReadOnly Property Type As OlAttachmentType
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return Bytes.Length
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return m_owner.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(Props)
            End Get
        End Property

        Public Sub SaveAsFile(Path As String)
            File.WriteAllBytes(Path, Bytes)
        End Sub

        Public Sub Delete()
            m_owner.RemoveAttachment(Me)
        End Sub
    End Class

End Namespace
