' Stand-in for Redemption (namespace Redemption), outside code that can't be had here. The code makes
' its objects through CreateObject with the ProgIds "SSOutlook.SSRDOSession" and
' "SSOutlook.SSSafeInspector". An RDOSession works on the profile of the Outlook stand-in: the one
' handed to MAPIOBJECT, or, after a plain Logon(), the Outlook running in this process. Its RDO
' objects are thin views over that Outlook's own objects (RDOMail over the MailItem, RDORecipient
' over the Recipient, ...), so what one side changes the other sees.
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    ''' <summary>
    ''' Wraps an Outlook NameSpace as a Redemption session: Logon or MAPIOBJECT sets the profile,
    ''' and Profile throws a COMException until one of them has run, or after Logoff clears it.
    ''' Wrappers such as RDOFolder, RDOAddressEntry and RDOAccount keep the session and the Outlook
    ''' object they were made from, and they read every property from that object on each call.
    ''' </summary>
    Public Enum rdoDefaultFolders
        olFolderSentMail = 5
        olFolderDrafts = 16
    End Enum

    Public Enum rdoMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum rdoAccountCategory
        acStore = 1
        acMail = 2
        acAddressBook = 3
    End Enum

    <ComVisible(True), ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        Private m_profile As Outlook.NameSpace

        Friend ReadOnly Property Profile As Outlook.NameSpace
            Get
                If m_profile Is Nothing Then Throw New COMException("Not logged on: call Logon or set MAPIOBJECT first.")
                Return m_profile
            End Get
        End Property

        ''' <summary>Outlook's Session.MAPIOBJECT: the session then works on that profile.</summary>
        Public Property MAPIOBJECT As Object
            Get
                Return m_profile
            End Get
            Set(value As Object)
                Dim ns As Outlook.NameSpace = TryCast(value, Outlook.NameSpace)
                If ns Is Nothing Then Throw New COMException("MAPIOBJECT must be an Outlook session.")
                m_profile = ns
            End Set
        End Property

        ''' <summary>Logs on to the default profile: that of the Outlook running in this process.</summary>
        Public Sub Logon(Optional ProfileName As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing,
                         Optional NewSession As Object = Nothing, Optional ParentWindowHandle As Object = Nothing, Optional NoMailbox As Object = Nothing)
            ' All six arguments are ignored in this stub. In Redemption, ProfileName, Password,
            ' ShowDialog and the other arguments choose and open the profile.
            If m_profile IsNot Nothing Then Return
            If Outlook.Application.Running Is Nothing Then Throw New COMException("Logon failed: no MAPI profile.")
            m_profile = Outlook.Application.Running.Session
        End Sub

        Public Sub Logoff()
            m_profile = Nothing
        End Sub

        Public ReadOnly Property LoggedOn As Boolean
            Get
                Return m_profile IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Dim user As Outlook.Recipient = Profile.CurrentUser
                If user Is Nothing Then Return Nothing
                Return RDOAddressEntry.Wrap(Me, user.AddressEntry)
            End Get
        End Property

        Public ReadOnly Property Accounts As RDOAccounts
            Get
                Return New RDOAccounts(Me)
            End Get
        End Property

        ''' <summary>The RDOMail over an Outlook MailItem; with ReturnEncryptedMessage, a signed or
        ''' encrypted item comes as an RDOEncryptedMessage.</summary>
        Public Function GetRDOObjectFromOutlookObject(OutlookObject As Object, Optional ReturnEncryptedMessage As Boolean = False) As Object
            ' Only a MailItem is accepted here. Redemption also turns other Outlook objects, such
            ' as folders and address entries, into their RDO counterparts.
            Dim mail As Outlook.MailItem = TryCast(OutlookObject, Outlook.MailItem)
            If mail Is Nothing Then Throw New COMException("Not an Outlook item.")
            If ReturnEncryptedMessage AndAlso IsSecure(mail) Then Return New RDOEncryptedMessage(Me, mail)
            Return New RDOMail(Me, mail)
        End Function

        Private Shared Function IsSecure(mail As Outlook.MailItem) As Boolean
            Dim cls As String = mail.MessageClass.ToLowerInvariant()
            If cls.StartsWith("ipm.note.smime") OrElse cls.StartsWith("ipm.note.secure") Then Return True
            Dim flags As Object = Nothing
            mail.Props.TryGetValue(Outlook.MailItem.PR_SECURITY_FLAGS, flags)
            Return flags IsNot Nothing AndAlso (CInt(flags) And 3) <> 0
        End Function

        Public Function GetMessageFromID(EntryIDMessage As String, Optional EntryIDStore As Object = Nothing, Optional Flags As Object = Nothing) As RDOMail
            ' EntryIDStore and Flags are ignored in this stub. Redemption uses them to open the
            ' message in a given store.
            Dim mail As Outlook.MailItem = Profile.FindItem(EntryIDMessage)
            If mail Is Nothing Then Throw New COMException("Error in IMAPISession.OpenEntry: MAPI_E_NOT_FOUND")
            Return New RDOMail(Me, mail)
        End Function

        Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
            Return New RDOFolder(Me, Profile.GetDefaultFolder(CType(FolderType, Outlook.OlDefaultFolders)))
        End Function

        ''' <summary>A folder by its path, "\\Store\Folder\Subfolder".</summary>
        Public Function GetFolderFromPath(Path As String) As RDOFolder
            Dim parts As String() = Path.TrimStart("\"c).Split("\"c)
            Dim folders As Outlook.Folders = Profile.Folders
            Dim folder As Outlook.Folder = Nothing
            For Each part As String In parts
                folder = folders.Find(part)
                If folder Is Nothing Then Throw New COMException("Could not open folder " & Path & ": MAPI_E_NOT_FOUND")
                folders = folder.Folders
            Next
            Return New RDOFolder(Me, folder)
        End Function

        Public Function GetAddressEntryFromID(EntryID As String) As RDOAddressEntry
            Dim entry As Outlook.AddressEntry = Nothing
            If Not Profile.EntriesByID.TryGetValue(EntryID, entry) Then Throw New COMException("Error in IAddrBook.OpenEntry: MAPI_E_NOT_FOUND")
            Return New RDOAddressEntry(Me, entry)
        End Function
    End Class

    Public Class RDOAddressEntry
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_entry As Outlook.AddressEntry

        Friend Sub New(session As RDOSession, entry As Outlook.AddressEntry)
            m_session = session
            m_entry = entry
        End Sub

        Friend Shared Function Wrap(session As RDOSession, entry As Outlook.AddressEntry) As RDOAddressEntry
            If entry Is Nothing Then Return Nothing
            Return New RDOAddressEntry(session, entry)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_entry.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return m_entry.Address
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                ' This gives the same value as Address whatever the entry type. Redemption
                ' resolves an Exchange entry to its SMTP address.
                Return m_entry.Address
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return m_entry.Type
            End Get
        End Property

        ''' <summary>An OlDisplayType value.</summary>
        Public ReadOnly Property DisplayType As Integer
            Get
                Return m_entry.DisplayType
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return m_entry.ID
            End Get
        End Property

        ''' <summary>Nothing unless the entry is a distribution list.</summary>
        Public ReadOnly Property Members As RDOAddressEntries
            Get
                If m_entry.Members Is Nothing Then Return Nothing
                Return New RDOAddressEntries(m_session, m_entry.Members)
            End Get
        End Property
    End Class

    Public Class RDOAddressEntries
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_entries As Outlook.AddressEntries

        Friend Sub New(session As RDOSession, entries As Outlook.AddressEntries)
            m_session = session
            m_entries = entries
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_entries.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAddressEntry
            Get
                Return New RDOAddressEntry(m_session, m_entries(Index))
            End Get
        End Property
    End Class

    Public Class RDOAccounts
        Private ReadOnly m_session As RDOSession

        Friend Sub New(session As RDOSession)
            m_session = session
        End Sub

        ''' <summary>The accounts of a category in their order; every account here is a mail account.</summary>
        Public Function GetOrder(Category As rdoAccountCategory) As RDOAccountOrderList
            Dim list As New List(Of RDOAccount)
            ' Any category but acMail gives an empty list in this stub. Redemption also lists the
            ' profile's store and address-book accounts.
            If Category = rdoAccountCategory.acMail Then
                For i As Integer = 1 To m_session.Profile.Accounts.Count
                    list.Add(New RDOAccount(m_session, m_session.Profile.Accounts(i)))
                Next
            End If
            Return New RDOAccountOrderList(list)
        End Function
    End Class

    Public Class RDOAccountOrderList
        Private ReadOnly m_list As List(Of RDOAccount)

        Friend Sub New(list As List(Of RDOAccount))
            m_list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAccount
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > m_list.Count Then Throw New COMException("Array index out of bounds.")
                Return m_list(i - 1)
            End Get
        End Property
    End Class

    Public Class RDOAccount
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_account As Outlook.Account

        Friend Sub New(session As RDOSession, account As Outlook.Account)
            m_session = session
            m_account = account
        End Sub

        Friend Shared Function Wrap(session As RDOSession, account As Outlook.Account) As RDOAccount
            If account Is Nothing Then Return Nothing
            Return New RDOAccount(session, account)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_account.DisplayName
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                If m_account.CurrentUser Is Nothing Then Return Nothing
                Return RDOAddressEntry.Wrap(m_session, m_account.CurrentUser.AddressEntry)
            End Get
        End Property
    End Class

    Public Class RDOFolder
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_folder As Outlook.Folder

        Friend Sub New(session As RDOSession, folder As Outlook.Folder)
            m_session = session
            m_folder = folder
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_folder.Name
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                Return m_folder.FolderPath
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(m_session, m_folder.Items)
            End Get
        End Property

        Public ReadOnly Property Folders As RDOFolders
            Get
                Return New RDOFolders(m_session, m_folder.Folders)
            End Get
        End Property
    End Class

    Public Class RDOFolders
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_folders As Outlook.Folders

        Friend Sub New(session As RDOSession, folders As Outlook.Folders)
            m_session = session
            m_folders = folders
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_folders.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by name (Nothing when no folder has that name).</summary>
        Default Public ReadOnly Property Item(Index As Object) As RDOFolder
            Get
                If TypeOf Index Is String Then
                    Dim f As Outlook.Folder = m_folders.Find(CStr(Index))
                    Return If(f Is Nothing, Nothing, New RDOFolder(m_session, f))
                End If
                Return New RDOFolder(m_session, m_folders(Index))
            End Get
        End Property
    End Class

    Public Class RDOItems
        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_items As Outlook.Items

        Friend Sub New(session As RDOSession, items As Outlook.Items)
            m_session = session
            m_items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by subject (Nothing when no item has that subject).</summary>
        Default Public ReadOnly Property Item(Index As Object) As RDOMail
            Get
                If TypeOf Index Is String Then
                    Dim m As Outlook.MailItem = m_items.List.Find(Function(x) String.Equals(x.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    Return If(m Is Nothing, Nothing, New RDOMail(m_session, m))
                End If
                Return New RDOMail(m_session, CType(m_items(Index), Outlook.MailItem))
            End Get
        End Property
    End Class

End Namespace
