' Stand-in for Outlook's interop (Microsoft.Office.Interop.Outlook), outside code that can't be had
' here: a plain in-memory Outlook with the members the module and its host call. Application holds
' one NameSpace (the MAPI profile): the current user and mail account, the address book (users and
' distribution lists), and the folders (a default store with Drafts and Sent Items, plus any stores
' and folders the host adds, e.g. public folders). MailItem.Send raises Application.ItemSend; when
' no handler cancels it, the item counts as sent (Sent = True) and moves to Sent Items.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<Assembly: InternalsVisibleTo("Interop.Redemption")>

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum OlDisplayType
        olUser = 0
        olDistList = 1
        olForum = 2
        olAgent = 3
        olOrganization = 4
        olPrivateDistList = 5
        olRemoteUser = 6
    End Enum

    Public Enum OlDefaultFolders
        olFolderSentMail = 5
        olFolderDrafts = 16
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
        olOLE = 6
    End Enum

    Public Class Application
        ''' <summary>The Outlook running in this process: a Redemption Logon() without a MAPIOBJECT
        ''' joins its profile.</summary>
        Friend Shared Running As Application

        Private ReadOnly m_session As [NameSpace]
        Private m_activeInspector As Inspector

        ''' <summary>Raised by MailItem.Send before the item goes; Cancel = True keeps it.</summary>
        Public Event ItemSend(Item As Object, ByRef Cancel As Boolean)

        Public Sub New()
            m_session = New [NameSpace](Me)
            Running = Me
        End Sub

        Public ReadOnly Property Version As String
            Get
                ' This stub always reports this fixed string, while Outlook reports the version
                ' that is actually installed.
                Return "16.0.0.0"
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New COMException("Only the MAPI namespace is available.")
            Return m_session
        End Function

        Public Function ActiveInspector() As Inspector
            Return m_activeInspector
        End Function

        Public Function CreateItem(ItemType As OlItemType) As Object
            ' Only mail items can be created here, and any other item type throws; Outlook creates
            ' every item type in OlItemType.
            If ItemType <> OlItemType.olMailItem Then Throw New COMException("Only mail items can be created.")
            Return New MailItem(Me, Nothing)
        End Function

        ''' <summary>Stand-in: the names of the ribbon buttons that add-ins put on every mail window
        ''' (Redemption's SafeRibbon lists them).</summary>
        Public ReadOnly Property RibbonButtons As New List(Of String)

        Friend Sub Activate(insp As Inspector)
            m_activeInspector = insp
        End Sub

        Friend Sub CloseInspector(insp As Inspector)
            If m_activeInspector Is insp Then m_activeInspector = Nothing
        End Sub

        ''' <summary>Raises ItemSend and returns whether a handler cancelled the send.</summary>
        Friend Function RaiseItemSend(item As MailItem) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent ItemSend(item, cancel)
            Return cancel
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly m_app As Application
        Private ReadOnly m_folders As Folders
        Private ReadOnly m_addressEntries As AddressEntries
        Private ReadOnly m_accounts As New Accounts()
        Private ReadOnly m_drafts As Folder
        Private ReadOnly m_sent As Folder
        Private m_currentUser As Recipient
        Private ReadOnly m_oneOffs As New Dictionary(Of String, AddressEntry)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly EntriesByID As New Dictionary(Of String, AddressEntry)

        Friend Sub New(app As Application)
            m_app = app
            m_folders = New Folders(Me, Nothing)
            m_addressEntries = New AddressEntries(Me)
            Dim store As Folder = m_folders.Add("Personal Folders")
            m_drafts = store.Folders.Add("Drafts")
            m_sent = store.Folders.Add("Sent Items")
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_app
            End Get
        End Property

        ''' <summary>The profile itself, as handed to Redemption's RDOSession.MAPIOBJECT.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                ' This stub hands back the NameSpace object itself. Outlook hands back the
                ' underlying MAPI session COM object.
                Return Me
            End Get
        End Property

        Public ReadOnly Property CurrentUser As Recipient
            Get
                Return m_currentUser
            End Get
        End Property

        Public ReadOnly Property Accounts As Accounts
            Get
                Return m_accounts
            End Get
        End Property

        ''' <summary>The stores' root folders; the host may add stores (e.g. "Public Folders - x").</summary>
        Public ReadOnly Property Folders As Folders
            Get
                Return m_folders
            End Get
        End Property

        ''' <summary>Stand-in: the address book (users and distribution lists).</summary>
        Public ReadOnly Property AddressEntries As AddressEntries
            Get
                Return m_addressEntries
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As Folder
            Select Case FolderType
                Case OlDefaultFolders.olFolderDrafts
                    Return m_drafts
                Case OlDefaultFolders.olFolderSentMail
                    Return m_sent
            End Select
            ' Only Drafts and Sent Items exist here, so any other default folder (Inbox, Outbox
            ' and the rest) throws. Outlook returns each of its default folders.
            Throw New COMException("The folder does not exist.")
        End Function

        Public Function CreateRecipient(RecipientName As String) As Recipient
            Dim r As New Recipient(Me, Nothing, RecipientName)
            ' This stub resolves the recipient as soon as it is created. Outlook returns it
            ' unresolved, so a caller has to call Resolve itself.
            r.Resolve()
            Return r
        End Function

        ''' <summary>Stand-in: the profile's user. Puts the user in the address book and makes the
        ''' default mail account.</summary>
        Public Sub SetCurrentUser(Name As String, SmtpAddress As String)
            m_addressEntries.Add("SMTP", Name, SmtpAddress)
            m_currentUser = New Recipient(Me, Nothing, SmtpAddress)
            m_currentUser.Resolve()
            m_accounts.Add(New Account(Name, SmtpAddress, m_currentUser))
        End Sub

        ''' <summary>The address-book entry whose name or address is text (distribution-list members
        ''' included), or Nothing.</summary>
        Friend Function FindEntry(text As String) As AddressEntry
            Return FindIn(m_addressEntries, text, New HashSet(Of AddressEntries))
        End Function

        Private Shared Function FindIn(entries As AddressEntries, text As String, seen As HashSet(Of AddressEntries)) As AddressEntry
            If Not seen.Add(entries) Then Return Nothing
            For Each e As AddressEntry In entries.List
                If String.Equals(e.Name, text, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(e.Address, text, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            For Each e As AddressEntry In entries.List
                If e.Members IsNot Nothing Then
                    Dim found As AddressEntry = FindIn(e.Members, text, seen)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The one-off SMTP entry for an address that is not in the address book.</summary>
        Friend Function OneOffEntry(address As String) As AddressEntry
            Dim e As AddressEntry = Nothing
            If Not m_oneOffs.TryGetValue(address, e) Then
                e = New AddressEntry(Me, "SMTP", address, address, OlDisplayType.olUser)
                m_oneOffs(address) = e
            End If
            Return e
        End Function

        ''' <summary>The saved item with this EntryID in any folder, or Nothing.</summary>
        Friend Function FindItem(entryID As String) As MailItem
            Return FindItemIn(m_folders, entryID)
        End Function

        Private Shared Function FindItemIn(folders As Folders, entryID As String) As MailItem
            For Each f As Folder In folders.List
                For Each m As MailItem In f.Items.List
                    If m.EntryID <> "" AndAlso m.EntryID = entryID Then Return m
                Next
                Dim found As MailItem = FindItemIn(f.Folders, entryID)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Friend Shared Function NewEntryID() As String
            Return "00000000" & Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function
    End Class

    Public Class Account
        Private ReadOnly m_userName As String
        Private ReadOnly m_smtpAddress As String
        Private ReadOnly m_currentUser As Recipient

        Friend Sub New(userName As String, smtpAddress As String, currentUser As Recipient)
            m_userName = userName
            m_smtpAddress = smtpAddress
            m_currentUser = currentUser
        End Sub

        Public ReadOnly Property UserName As String
            Get
                Return m_userName
            End Get
        End Property

        Public ReadOnly Property SmtpAddress As String
            Get
                Return m_smtpAddress
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                ' The display name is always the SMTP address in this stub, whereas Outlook gives
                ' the account's own display name, which need not be the address.
                Return m_smtpAddress
            End Get
        End Property

        Public ReadOnly Property CurrentUser As Recipient
            Get
                Return m_currentUser
            End Get
        End Property
    End Class

    Public Class Accounts
        Friend ReadOnly List As New List(Of Account)

        Friend Sub Add(a As Account)
            List.Add(a)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Account
            Get
                Return ItemAt(List, Index)
            End Get
        End Property

    End Class

    Friend Module Indexing
        ''' <summary>The item at a 1-based index, as Outlook's collections count.</summary>
        Friend Function ItemAt(Of T)(list As List(Of T), index As Object) As T
            Dim i As Integer = CInt(index)
            If i < 1 OrElse i > list.Count Then Throw New COMException("Array index out of bounds.")
            Return list(i - 1)
        End Function
    End Module

    Public Class Folder
        Private ReadOnly m_name As String
        Private ReadOnly m_parent As Folder
        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_folders As Folders
        Private ReadOnly m_items As Items

        Friend Sub New(session As [NameSpace], name As String, parent As Folder)
            m_session = session
            m_name = name
            m_parent = parent
            m_folders = New Folders(session, Me)
            m_items = New Items(Me)
        End Sub

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                ' A store's root folder has Nothing as its parent here; in Outlook a root folder's
                ' Parent is the NameSpace.
                Return m_parent
            End Get
        End Property

        ''' <summary>"\\Store\Folder\Subfolder".</summary>
        Public ReadOnly Property FolderPath As String
            Get
                If m_parent Is Nothing Then Return "\\" & m_name
                Return m_parent.FolderPath & "\" & m_name
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return m_folders
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return m_items
            End Get
        End Property
    End Class

    Public Class Folders
        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_parent As Folder
        Friend ReadOnly List As New List(Of Folder)

        Friend Sub New(session As [NameSpace], parent As Folder)
            m_session = session
            m_parent = parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Folder
            Get
                If TypeOf Index Is String Then
                    Dim f As Folder = Find(CStr(Index))
                    If f Is Nothing Then Throw New COMException("The attempted operation failed.  An object could not be found.")
                    Return f
                End If
                Return ItemAt(List, Index)
            End Get
        End Property

        Friend Function Find(name As String) As Folder
            Return List.Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Type is ignored, so every new folder is a plain folder. Outlook uses it to choose the
        ''' folder's default item type.
        ''' </summary>
        Public Function Add(Name As String, Optional Type As Object = Nothing) As Folder
            If Find(Name) IsNot Nothing Then Throw New COMException("Cannot create the folder.")
            Dim f As New Folder(m_session, Name, m_parent)
            List.Add(f)
            Return f
        End Function
    End Class

    Public Class Items
        Private ReadOnly m_folder As Folder
        Friend ReadOnly List As New List(Of MailItem)

        Friend Sub New(folder As Folder)
            m_folder = folder
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by subject.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim m As MailItem = List.Find(Function(x) String.Equals(x.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If m Is Nothing Then Throw New COMException("The attempted operation failed.  An object could not be found.")
                    Return m
                End If
                Return ItemAt(List, Index)
            End Get
        End Property

        ''' <summary>A new mail item in this folder; it is listed here once saved.</summary>
        Public Function Add(Optional Type As Object = Nothing) As Object
            ' Type is ignored and the item is always a MailItem. Outlook creates an item of the
            ' given type or of the folder's default type.
            Return New MailItem(m_folder.Session.Application, m_folder)
        End Function
    End Class

    Public Class Inspector
        Private ReadOnly m_mail As MailItem
        Private m_editor As Word.Document

        Friend Sub New(mail As MailItem)
            m_mail = mail
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_mail.Application
            End Get
        End Property

        Public ReadOnly Property CurrentItem As Object
            Get
                Return m_mail
            End Get
        End Property

        ''' <summary>A Word document over the mail's body: what it changes, the body shows.</summary>
        Public ReadOnly Property WordEditor As Object
            Get
                If m_editor Is Nothing Then m_editor = New Word.Document(Function() m_mail.Body, Sub(t) m_mail.Body = t)
                Return m_editor
            End Get
        End Property

        Public Sub Display(Optional Modal As Object = Nothing)
            ' Modal is ignored and no window is shown: the inspector only becomes the active one.
            ' Outlook opens the item's window, modal when asked.
            m_mail.Application.Activate(Me)
        End Sub

        ''' <summary>Stand-in: the names of the ribbon buttons executed on this window.</summary>
        Public ReadOnly Property ExecutedButtons As New List(Of String)
    End Class

End Namespace
