' Evaluates one outgoing Outlook message against one safeguard rule's conditions and reports
' whether the rule fires. Callers choose the wanted conditions through ConditionWanted and the
' property values, then call ViolatesConditions. That method clears the violation bits, skips
' excluded senders, runs one Check method per wanted condition, and returns True only when every
' wanted condition was violated. The Check methods share two pieces of state: the
' m_violatedConditions bit array, indexed by ConditionEnum, and m_violationDetails, which collects
' the addresses, phrases and file names shown to the user. Recipient checks expand distribution
' lists through a cache keyed by entry-ID hash, attachment checks use Redemption, C1Zip and a scan
' manager, and AsText turns the wanted conditions into a sentence.
Imports ElnetoShared.CYSUtil
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports ElnetoShared
Imports System.Xml
Imports Microsoft.Office.Interop.Outlook

Namespace SafeguardSendShared
''' <summary>
''' One instance holds one rule's condition settings. CheckAttachmentContains also reads other
''' instances through the loaded CRules, to compare their attachment phrases with this one.
''' </summary>
Public Class CConditions

    ''' <summary>
    ''' Each member's value, 0 through 16, is also its bit index in m_wantedConditions and
    ''' m_violatedConditions. The members must therefore keep this order, and ConditionsCount must
    ''' equal the member count. AsText and ViolatedAllRules walk the conditions in this order, so it
    ''' also sets the order of the clauses in the rule's text.
    ''' </summary>
    Public Enum ConditionEnum As Integer
        HavingDomains
        NotHavingDomains
        SendingToMoreThanOneExternalDomain
        NumberOfRecipients
        SendingToDistributionLists
        DomainMatching
        FromAddressContains
        SubjectContains
        BodyContains
        AttachmentContains
        AttachmentNameContains
        HasNumberOfAttachments
        AnySend
        SendingReplies
        SendingToNewRecipient
        UserDefinedPrompt
        NumberOfReplies
    End Enum

    ''' <summary>
    ''' Selects how CheckNumberOfAttachments compares the real attachment count with
    ''' HasNumberOfAttachmentsCount. AsText words each case differently.
    ''' </summary>
    Public Enum AttachmentCountMatchType As Integer
        LessThanOrEqualTo
        EqualTo
        GreaterThanOrEqualTo
    End Enum

    ''' <summary>
    ''' Number of ConditionEnum members: 17, for the values 0 through 16. It sizes both bit arrays
    ''' and bounds the loops in AsText and ViolatedAllRules, so a new condition also needs this
    ''' value raised.
    ''' </summary>
    Public ConditionsCount As Integer = 17
    ''' <summary>
    ''' Records which conditions this rule requires. Only the ConditionWanted sub changes it;
    ''' evaluation never clears it.
    ''' </summary>
    Private m_wantedConditions As New BitArray(ConditionsCount, False)
    ''' <summary>
    ''' Result bits for the current evaluation, one per condition. ViolatesConditions clears them
    ''' all first. The Check methods then only set bits to True, except CheckRecipients, which also
    ''' resets the NumberOfRecipients bit. ViolatedAllRules reads the final state.
    ''' </summary>
    Private m_violatedConditions As New BitArray(ConditionsCount, False)
    ''' <summary>
    ''' Collects what is shown to the user about a violation. The checks append to its lists, and
    ''' ViolatesConditions does not reset it. Entries from earlier evaluations of the same instance
    ''' therefore remain unless a new object is assigned through ViolationDetails.
    ''' </summary>
    Private m_violationDetails As New CViolationDetails
    ''' <summary>
    ''' Entries separated by ';', or a 'RegExp:[...]' pattern, tested against each recipient's
    ''' domain, address and display name. Any match violates HavingDomains.
    ''' </summary>
    Private m_havingDomains As String = ""
    ''' <summary>
    ''' Same format as m_havingDomains. In keyword mode, a recipient that matches none of the
    ''' entries violates NotHavingDomains.
    ''' </summary>
    Private m_notHavingDomains As String = ""
    ''' <summary>
    ''' Domains that CheckAllowedDomainsList accepts. Recipients on these domains are left out of
    ''' the external-domain count. The list is split with the CKeywords default delimiter.
    ''' </summary>
    Private m_userDomains As String = ""
    ''' <summary>
    ''' Recipient threshold. CheckRecipients flags the mail when the total recipient count is at
    ''' least this value.
    ''' </summary>
    Private m_numberOfRecipients As Integer = 0
    ''' <summary>
    ''' When True, each expanded distribution list adds its member count minus one to the recipient
    ''' total, because the list itself already counts once in Recipients.Count.
    ''' </summary>
    Private m_separateDLsWanted As Boolean = False
    ''' <summary>
    ''' List names, or a 'RegExp:[...]' pattern, checked against each distribution-list recipient's
    ''' display name. AsText shows the value '*' as any distribution list.
    ''' </summary>
    Private m_sendingToDistributionLists As String = ""
    ''' <summary>
    ''' Extra domains that DomainMatching accepts for recipients whose domain differs from the
    ''' sender's. Entries are separated by ';'.
    ''' </summary>
    Private m_domainToMatch As String = ""
    Private m_fromAddressContains As String = ""
    ''' <summary>
    ''' Match mode for subject phrases. The recognized values are 'contains'/'Contains' and 'does
    ''' not contain'/'Does Not Contain'. Any other text sends the phrase to YSUtil_Compare.
    ''' </summary>
    Private m_subjectContainsType As String = "contains"
    Private m_subjectContains As String = ""
    Private m_bodyContains As String = ""
    ''' <summary>
    ''' Takes the same mode values as m_subjectContainsType and applies them to body phrases in
    ''' CheckBodyContains.
    ''' </summary>
    Private m_bodyContainsType As String = "contains"
    ''' <summary>
    ''' Phrase searched for inside attachment contents. CheckAttachmentContains also uses it as the
    ''' key to find saved rules that carry the same phrase.
    ''' </summary>
    Private m_attachmentContains As String = ""
    ''' <summary>
    ''' Created at the start of each CheckAttachmentContains call and released at its end. Because
    ''' the field is WithEvents, its Progress event reaches m_scanManager_Progress while a scan
    ''' runs.
    ''' </summary>
    Private WithEvents m_scanManager As CScanManager
    Private m_attachmentNameContains As String = ""
    ''' <summary>
    ''' Compared with the real attachment count as m_hasAttachmentMatchType says. With
    ''' GreaterThanOrEqualTo, a value of 0 means any attachment at all.
    ''' </summary>
    Private m_hasNumberOfAttachmentsCount As Integer = 0
    Private m_hasAttachmentMatchType As AttachmentCountMatchType = AttachmentCountMatchType.GreaterThanOrEqualTo
    Private m_sendingReplies As Boolean = False
    Private m_userDefinedButtons As String = ""
    ''' <summary>
    ''' NumberOfReplies is violated when the line-match count is above this threshold or above
    ''' m_replyCountsHighThreshold. The high test runs first, so only one of the two detail counts
    ''' is recorded.
    ''' </summary>
    Private m_replyCountsLowThreshold As Integer = 0
    Private m_replyCountsHighThreshold As Integer = 0
    ''' <summary>
    ''' Exists only while ViolatesConditions runs with the ShowPleaseWait setting on. The timer and
    ''' scan-progress handlers test it for Nothing before touching it.
    ''' </summary>
    Private m_frmPleaseWait As frmPleaseWait
    ''' <summary>
    ''' Ticks at the 1000 interval set in ViolatesConditions while the please-wait form is up, and
    ''' drives the progress bar through m_timer_TimerTick.
    ''' </summary>
    Private WithEvents m_timer As ElnetoTimers.COutlookTimer
    ''' <summary>
    ''' Progress value that the timer cycles from 1 to 100. Teardown sets it to -1 so that later
    ''' ticks stop updating the bar.
    ''' </summary>
    Private m_timerCount As Integer

    ''' <summary>
    ''' Reads the wanted bit, using the enum value as the bit index.
    ''' </summary>
    Public Function ConditionWanted(myCondition As ConditionEnum) As Boolean
        ConditionWanted = m_wantedConditions(myCondition)
    End Function

    ''' <summary>
    ''' Overload with the same name that writes the wanted bit instead of reading it; the extra
    ''' Boolean argument selects it.
    ''' </summary>
    Public Sub ConditionWanted(myCondition As ConditionEnum, wanted As Boolean)
        m_wantedConditions(myCondition) = wanted
    End Sub

    ''' <summary>
    ''' Assigning a new details object here is how the lists get emptied, because evaluation itself
    ''' only appends to them.
    ''' </summary>
    Public Property ViolationDetails() As CViolationDetails
        Get
            Return m_violationDetails
        End Get
        Set(ByVal Value As CViolationDetails)
            m_violationDetails = Value
        End Set
    End Property

    Public Property HavingDomains() As String
        Get
            Return m_havingDomains
        End Get
        Set(ByVal Value As String)
            m_havingDomains = Value
        End Set
    End Property

    Public Property NotHavingDomains() As String
        Get
            Return m_notHavingDomains
        End Get
        Set(ByVal Value As String)
            m_notHavingDomains = Value
        End Set
    End Property

    Public Property UserDomains() As String
        Get
            Return m_userDomains
        End Get
        Set(ByVal Value As String)
            m_userDomains = Value
        End Set
    End Property

    Public Property NumberOfRecipients() As Integer
        Get
            Return m_numberOfRecipients
        End Get
        Set(ByVal Value As Integer)
            m_numberOfRecipients = Value
        End Set
    End Property

    Public Property SeparateDLsWanted() As Boolean
        Get
            Return m_separateDLsWanted
        End Get
        Set(ByVal Value As Boolean)
            m_separateDLsWanted = Value
        End Set
    End Property

    Public Property SendingToDistributionLists() As String
        Get
            Return m_sendingToDistributionLists
        End Get
        Set(ByVal Value As String)
            m_sendingToDistributionLists = Value
        End Set
    End Property

    Public Property DomainToMatch() As String
        Get
            Return m_domainToMatch
        End Get
        Set(ByVal Value As String)
            m_domainToMatch = Value
        End Set
    End Property

    Public Property FromAddressContains() As String
        Get
            Return m_fromAddressContains
        End Get
        Set(ByVal Value As String)
            m_fromAddressContains = Value
        End Set
    End Property

    Public Property SubjectContainsType() As String
        Get
            Return m_subjectContainsType
        End Get
        Set(ByVal Value As String)
            m_subjectContainsType = Value
        End Set
    End Property

    Public Property SubjectContains() As String
        Get
            Return m_subjectContains
        End Get
        Set(ByVal Value As String)
            m_subjectContains = Value
        End Set
    End Property

    Public Property BodyContains() As String
        Get
            Return m_bodyContains
        End Get
        Set(ByVal Value As String)
            m_bodyContains = Value
        End Set
    End Property

    Public Property BodyContainsType() As String
        Get
            Return m_bodyContainsType
        End Get
        Set(ByVal Value As String)
            m_bodyContainsType = Value
        End Set
    End Property

    Public Property AttachmentContains() As String
        Get
            Return m_attachmentContains
        End Get
        Set(ByVal Value As String)
            m_attachmentContains = Value
        End Set
    End Property

    Public Property AttachmentNameContains() As String
        Get
            Return m_attachmentNameContains
        End Get
        Set(ByVal Value As String)
            m_attachmentNameContains = Value
        End Set
    End Property

    Public Property HasNumberOfAttachmentsCount() As Integer
        Get
            Return m_hasNumberOfAttachmentsCount
        End Get
        Set(ByVal Value As Integer)
            m_hasNumberOfAttachmentsCount = Value
        End Set
    End Property

    Public Property HasAttachmentMatchType() As AttachmentCountMatchType
        Get
            Return m_hasAttachmentMatchType
        End Get
        Set(ByVal Value As AttachmentCountMatchType)
            m_hasAttachmentMatchType = Value
        End Set
    End Property

    Public Property SendingReplies() As Boolean
        Get
            Return m_sendingReplies
        End Get
        Set(ByVal Value As Boolean)
            m_sendingReplies = Value
        End Set
    End Property

    Public Property UserDefinedButtons() As String
        Get
            Return m_userDefinedButtons
        End Get
        Set(ByVal Value As String)
            m_userDefinedButtons = Value
        End Set
    End Property

    Public Property ReplyCountsLowThreshold() As Integer
        Get
            Return m_replyCountsLowThreshold
        End Get
        Set(ByVal Value As Integer)
            m_replyCountsLowThreshold = Value
        End Set
    End Property

    Public Property ReplyCountsHighThreshold() As Integer
        Get
            Return m_replyCountsHighThreshold
        End Get
        Set(ByVal Value As Integer)
            m_replyCountsHighThreshold = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one readable sentence from every wanted condition in enum order, joining the clauses
    ''' with ' and ' and inserting the stored values as they are. For example, with SubjectContains
    ''' wanted (type 'contains', phrase 'budget') and AnySend wanted, the result is 'If Subject
    ''' contains budget and If sending any email'. With nothing wanted it returns an empty string.
    ''' On an error it shows a message, and the String result is then Nothing.
    ''' </summary>
    Public Function AsText() As String

        On Error GoTo ErrorHandler

        Dim myFinishedString As String = ""

        ' The loop variable is the enum itself, so i runs from 0 to 16 and doubles as the bit
        ' index.
        For i As ConditionEnum = ConditionEnum.HavingDomains To ConditionsCount - 1
            If Me.m_wantedConditions(i) Then
                ' The separator is added only once a clause exists, so the first clause has no
                ' leading ' and '.
                If myFinishedString <> "" Then
                    myFinishedString = myFinishedString & " and "
                End If
                If i = ConditionEnum.HavingDomains Then
                    myFinishedString = myFinishedString & "If sending to recipients having these specific email addresses or domains: " & m_havingDomains
                ElseIf i = ConditionEnum.NotHavingDomains Then
                    myFinishedString = myFinishedString & "If sending to recipients not having these specific domains: " & Me.m_notHavingDomains
                ElseIf i = ConditionEnum.SendingToMoreThanOneExternalDomain Then
                    myFinishedString = myFinishedString & "If sending to more than one external domain"
                ElseIf i = ConditionEnum.NumberOfRecipients Then
                    myFinishedString = myFinishedString & "If sending to " & Me.m_numberOfRecipients & " or more recipients"
                ElseIf i = ConditionEnum.SendingToDistributionLists Then
                    ' The value '*' is shown as any list; any other value is echoed as given.
                    If Me.m_sendingToDistributionLists = "*" Then
                        myFinishedString = myFinishedString & "If sending to any distribution lists"
                    Else
                        myFinishedString = myFinishedString & "If sending to these distribution lists: " & Me.m_sendingToDistributionLists
                    End If
                ElseIf i = ConditionEnum.DomainMatching Then
                    myFinishedString = myFinishedString & "If sending domain does not match recipient domain"
                ElseIf i = ConditionEnum.FromAddressContains Then
                    myFinishedString = myFinishedString & "If From address contains " & Me.m_fromAddressContains
                ElseIf i = ConditionEnum.SubjectContains Then
                    myFinishedString = myFinishedString & "If Subject " & Me.m_subjectContainsType & " " & Me.m_subjectContains
                ElseIf i = ConditionEnum.BodyContains Then
                    myFinishedString = myFinishedString & "If Body " & Me.m_bodyContainsType & " " & Me.m_bodyContains
                ElseIf i = ConditionEnum.AttachmentContains Then
                    myFinishedString = myFinishedString & "If any attachments contain " & Me.m_attachmentContains
                ElseIf i = ConditionEnum.AttachmentNameContains Then
                    myFinishedString = myFinishedString & "If any attachment names contain " & Me.m_attachmentNameContains
                ElseIf i = ConditionEnum.HasNumberOfAttachments Then
                    If Me.m_hasAttachmentMatchType = AttachmentCountMatchType.GreaterThanOrEqualTo Then
                        ' A zero count with GreaterThanOrEqualTo is worded as any attachments.
                        ' This matches CheckNumberOfAttachments, which also needs at least one
                        ' attachment in that mode.
                        If Me.m_hasNumberOfAttachmentsCount = 0 Then
                            myFinishedString = myFinishedString & "If there are any attachments"
                        Else
                            myFinishedString = myFinishedString & "If there is/are " & Me.m_hasNumberOfAttachmentsCount & " or more attachments"
                        End If
                    ElseIf Me.m_hasAttachmentMatchType = AttachmentCountMatchType.EqualTo Then
                        myFinishedString = myFinishedString & "If there is/are exactly " & Me.m_hasNumberOfAttachmentsCount & " attachment(s)"
                    ElseIf Me.m_hasAttachmentMatchType = AttachmentCountMatchType.LessThanOrEqualTo Then
                        myFinishedString = myFinishedString & "If there is/are " & Me.m_hasNumberOfAttachmentsCount & " or fewer attachment(s)"
                    End If
                ElseIf i = ConditionEnum.AnySend Then
                    myFinishedString = myFinishedString & "If sending any email"
                ElseIf i = ConditionEnum.SendingReplies Then
                    myFinishedString = myFinishedString & "If sending a reply"
                ElseIf i = ConditionEnum.SendingToNewRecipient Then
                    myFinishedString = myFinishedString & "If sending to a new recipient"
                ElseIf i = ConditionEnum.UserDefinedPrompt Then
                    myFinishedString = myFinishedString & "User defined prompt"
                ElseIf i = ConditionEnum.NumberOfReplies Then
                    ' Both thresholds are printed. CheckReplyCounts decides which one was crossed
                    ' and records only that count.
                    myFinishedString = myFinishedString & "If the number of replies exceeds " & Me.m_replyCountsLowThreshold & " or " & Me.m_replyCountsHighThreshold & " replies"
                End If

            End If
        Next

        Return myFinishedString

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.AsText")

    End Function

    ''' <summary>
    ''' Runs the whole evaluation for one mail and returns True when every wanted condition is
    ''' violated. The order is fixed. First the bits are reset, the please-wait form and timer
    ''' optionally start, and excluded senders return early. Then the recipient block runs, followed
    ''' by the sender, subject, body, attachment-name, attachment-count and attachment-content
    ''' checks. Next come the reply, new-recipient, prompt, any-send and reply-count checks, and
    ''' ViolatedAllRules folds the bits into the verdict. The TearDown block closes the form and
    ''' timer on both the normal path and the excluded-sender path.
    ''' </summary>
    Public Function ViolatesConditions(myRDOMail As Redemption.RDOMail, olItem As Object, myRDOSession As Redemption.RDOSession, myOutlookApplication As Microsoft.Office.Interop.Outlook.Application) As Boolean

        ' If function returns True, then email violates conditions.  Save with formatting if wanted.  Save as ASD file.
        ' If function returns False, then no condition violated and there are no safeguards for this condition.  Save as ASD file.
        ' If condition violated and there are NO safeguards, show violation, then ask how to handle violation. SaveMail() function is called if anything but "send".

        On Error GoTo ErrorHandler

        ' Default result, which the jump for an excluded sender leaves in place.
        ViolatesConditions = False

        Dim allRulesViolated As Boolean = False

        'Clear all violation booleans
        m_violatedConditions.SetAll(False)

        ' Read from the registry through GetSetting with the default 'False', then converted with
        ' CBool.
        Dim showPleaseWait As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ShowPleaseWait", "False"))
        If showPleaseWait Then
            ' Created fresh for each evaluation and released at TearDown, so the timer and
            ' progress handlers see it only during this call.
            m_frmPleaseWait = New frmPleaseWait()
            m_frmPleaseWait.lblScanning.Text = "Checking safeguards..."
            ' The bar runs from 1 to 100, the same range through which m_timer_TimerTick cycles
            ' m_timerCount.
            m_frmPleaseWait.ProgressBar1.Minimum = 1
            m_frmPleaseWait.ProgressBar1.Maximum = 100
            m_frmPleaseWait.Show()

            ' Started only together with the form, so TearDown can stop it whenever the form
            ' exists.
            m_timer = New ElnetoTimers.COutlookTimer
            m_timer.Interval = 1000
            m_timer.CallerFriendlyName = "Safeguard Send"
            m_timer.CallerSection = "SafeguardSend"
            m_timer.StartTimer()
            ' Starting at 0 keeps the scan-progress handler from writing a value below the bar's
            ' minimum of 1 before the first tick.
            m_timerCount = 0
        End If

        'Only find violations if the user wants to look for them
        Dim ExcludeFromDL As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ExcludeFromDL", "")
        ' ExcludeFromDL lists senders, separated by ";", whose mail bypasses every condition. A
        ' match returns False before any rule is evaluated, once the please-wait form is closed.
        If ExcludeFromDL <> "" Then

            Dim mySender As Redemption.RDOAddressEntry
            Dim senderName As String
            Dim senderEmailAddress As String

            ' A delegated sender takes precedence. When SentOnBehalfOf is set, its name and
            ' address are compared instead of the mailbox owner's. Otherwise Sender is used, and
            ' after that the item's SendUsingAccount. If none of these is present, both strings
            ' are empty.
            If myRDOMail.SentOnBehalfOf IsNot Nothing Then
                mySender = myRDOMail.SentOnBehalfOf
                Globals.WriteToLog("ViolatesConditions", "Checking sentOnBehalfOfName " & myRDOMail.SentOnBehalfOfName, False)
                Globals.WriteToLog("ViolatesConditions", "Checking sender.Address " & myRDOMail.SentOnBehalfOfEmailAddress, False)
                senderName = myRDOMail.SentOnBehalfOfName.ToLower
                senderEmailAddress = myRDOMail.SentOnBehalfOfEmailAddress.ToLower
            Else
                Globals.WriteToLog("ViolatesConditions", "SentOnBehalfOf is null", False)
                If myRDOMail.Sender IsNot Nothing Then
                    mySender = myRDOMail.Sender
                    senderEmailAddress = myRDOMail.SenderEmailAddress.ToLower
                    senderName = myRDOMail.SenderName.ToLower
                    Globals.WriteToLog("ViolatesConditions", "Checking sender.Name " & mySender.Name, False)
                    Globals.WriteToLog("ViolatesConditions", "Checking sender.Address " & mySender.SMTPAddress, False)
                Else
                    Globals.WriteToLog("ViolatesConditions", "Sender is null", False)
                    Globals.WriteToLog("ViolatesConditions", "Checking sender.Name using SendUsingAccount", False)
                    ' olItem is declared As Object, so SendUsingAccount and its members are
                    ' resolved at run time on the Outlook item.
                    If olItem.SendUsingAccount IsNot Nothing Then
                        If olItem.SendUsingAccount.SmtpAddress IsNot Nothing Then
                            senderName = olItem.SendUsingAccount.UserName.ToString.ToLower
                            senderEmailAddress = olItem.SendUsingAccount.SmtpAddress.ToString.ToLower
                            Globals.WriteToLog("ViolatesConditions", "Checking sender.Name " & senderName, False)
                            Globals.WriteToLog("ViolatesConditions", "Checking sender.Address " & senderEmailAddress, False)
                        Else
                            Globals.WriteToLog("ViolatesConditions", "No Sender found", False)
                            senderName = ""
                            senderEmailAddress = ""
                        End If
                    Else
                        Globals.WriteToLog("ViolatesConditions", "No Sender found", False)
                        senderName = ""
                        senderEmailAddress = ""
                    End If
                End If
            End If

            ' Splits the setting into single sender entries at each ';'.
            Dim ExcludeFromDLObj As New CKeywords
            ExcludeFromDLObj.KeywordListDelimiter = ";"
            ExcludeFromDLObj.KeywordList = ExcludeFromDL

            Dim index As Integer

            For index = 0 To ExcludeFromDLObj.PhraseCount() - 1
                Dim thePhrase As String = ExcludeFromDLObj.PhraseItem(index)
                ' Entries and sender values are both lowercased, so matching ignores case.
                thePhrase = thePhrase.ToLower

                Globals.WriteToLog("ViolatesConditions", "Checking sender " & senderName & " [" & senderEmailAddress & "] against " & thePhrase, False)
                ' An entry that contains '*' is treated as a VB Like pattern; for example '*team'
                ' matches the name 'support team'. Like also treats '?', '#' and brackets as
                ' pattern characters. An entry without '*' must equal the whole name or the whole
                ' address.
                If thePhrase.Contains("*") Then
                    'Have wildcard
                    If (senderName Like thePhrase) Or (senderEmailAddress Like thePhrase) Then
                        Globals.WriteToLog("ViolatesConditions", "Sender match " & senderName & " [" & senderEmailAddress & "] exit function ", False)
                        ' Jumping to TearDown skips every rule check, so an excluded sender always
                        ' gets False.
                        GoTo TearDown
                    End If
                Else
                    'SMTP address and display name
                    If (senderName = thePhrase Or (senderEmailAddress = thePhrase)) Then
                        Globals.WriteToLog("ViolatesConditions", "Sender match " & senderName & " [" & senderEmailAddress & "] exit function ", False)
                        GoTo TearDown
                    End If
                End If
            Next index

            ExcludeFromDLObj = Nothing
        End If

        ' CheckRecipients serves six recipient conditions in one walk, so it runs once if any of
        ' them is wanted.
        If Me.ConditionWanted(ConditionEnum.HavingDomains) Or _
           Me.ConditionWanted(ConditionEnum.NotHavingDomains) Or _
           Me.ConditionWanted(ConditionEnum.NumberOfRecipients) Or _
           Me.ConditionWanted(ConditionEnum.SendingToDistributionLists) Or _
           Me.ConditionWanted(ConditionEnum.DomainMatching) Or _
           Me.ConditionWanted(ConditionEnum.SendingToMoreThanOneExternalDomain) Then
            CheckRecipients(myRDOMail, olItem)
        End If

        If ConditionWanted(ConditionEnum.FromAddressContains) Then
            CheckFromAddressContains(myRDOMail)
        End If

        If ConditionWanted(ConditionEnum.SubjectContains) Then
            CheckSubjectContains(myRDOMail)
        End If

        If ConditionWanted(ConditionEnum.BodyContains) Then
            CheckBodyContains(myRDOMail)
        End If

        If ConditionWanted(ConditionEnum.AttachmentNameContains) Then
            CheckAttachmentNameContains(myRDOMail, myRDOSession, myOutlookApplication)
        End If


        If ConditionWanted(ConditionEnum.HasNumberOfAttachments) Then
            CheckNumberOfAttachments(myRDOMail, myRDOSession, myOutlookApplication)
        End If

        ' Repaints the form between the quicker checks and the attachment-content scan.
        If Not m_frmPleaseWait Is Nothing Then
            m_frmPleaseWait.Refresh()
        End If

        If Me.ConditionWanted(ConditionEnum.AttachmentContains) Then
            ' With this optimization setting on, attachment contents are scanned only when
            ' NotHavingDomains is wanted and CheckRecipients has already violated it, which is why
            ' the recipient block must run first. If NotHavingDomains is not wanted or not
            ' violated, AttachmentContains stays unviolated and the rule cannot fire.
            Dim optimizationWanted As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "OptimizeAttachmentContainsRuleWanted", "False"))
            If optimizationWanted Then
                If Me.m_wantedConditions(ConditionEnum.NotHavingDomains) Then
                    If Me.m_violatedConditions(ConditionEnum.NotHavingDomains) Then
                        CheckAttachmentContains(myRDOMail, myRDOSession, myOutlookApplication, m_frmPleaseWait)
                    End If
                End If
            Else
                CheckAttachmentContains(myRDOMail, myRDOSession, myOutlookApplication, m_frmPleaseWait)
            End If
        End If


        If Not m_frmPleaseWait Is Nothing Then
            m_frmPleaseWait.Refresh()
            m_frmPleaseWait.Activate()
        End If

        ' The remaining checks run after the attachment scan; each one only sets its own bit.
        If Me.ConditionWanted(ConditionEnum.SendingReplies) Then
            CheckSendingReplies(myRDOMail)
        End If

        If Me.ConditionWanted(ConditionEnum.SendingToNewRecipient) Then
            CheckSendingToNewRecipient(myRDOMail)
        End If

        If Me.ConditionWanted(ConditionEnum.UserDefinedPrompt) Then
            Me.CheckUserDefinedPrompt(myRDOMail)
        End If

        If Me.ConditionWanted(ConditionEnum.AnySend) Then
            ' AnySend is marked violated directly. CheckRecipients runs again so that
            ' CheckRecipientsEmailAddress lists every recipient address for display. If the
            ' recipient block above also ran, the recipients are walked a second time and the
            ' NumberOfRecipients bit is recomputed.
            m_violatedConditions(ConditionEnum.AnySend) = True
            CheckRecipients(myRDOMail, olItem)
        End If

        If ConditionWanted(ConditionEnum.NumberOfReplies) Then
            CheckReplyCounts(myRDOMail)
        End If

        ' Folds the bits into the verdict: every wanted condition must be violated.
        allRulesViolated = Me.ViolatedAllRules
        ViolatesConditions = allRulesViolated

        ' After the verdict, every real attachment name is appended to AttachmentsInViolation
        ' whatever the outcome, so names already added by the attachment checks appear again.
        ' CRealAttachments is indexed from 0 here.
        Dim myRealattachments As New ElnetoShared.CRealAttachments
        myRealattachments.RDOSession = myRDOSession
        myRealattachments.olApp = myOutlookApplication
        Dim myRealAttachmentsCount As Integer = myRealattachments.Count(myRDOMail)

        For i As Integer = 0 To myRealAttachmentsCount - 1
            Dim myRDOAttachment As Redemption.RDOAttachment = myRealattachments.Item(i)
            Dim attachmentName As String = myRDOAttachment.FileName
            m_violationDetails.AttachmentsInViolation.Add(attachmentName)
            myRDOAttachment = Nothing
        Next i
        myRealattachments = Nothing

' Reached both by falling through and by the jump for an excluded sender. The form and timer exist
' only when ShowPleaseWait was on.
TearDown:
        If Not m_frmPleaseWait Is Nothing Then
            Globals.WriteToLog("ViolatedConditions", "Updating frmPleaseWait", False)
            m_frmPleaseWait.ProgressBar1.Value = 100
            m_frmPleaseWait.Refresh()
            Globals.WriteToLog("ViolatedConditions", "Stopping timer", False)
            ' Setting -1 makes any tick that still arrives skip its update, because the tick
            ' handler acts only on counts of 0 or more.
            m_timerCount = -1
            m_timer.StopTimer()
            m_timer = Nothing
            Globals.WriteToLog("ViolatedConditions", "Cleaning frmPleaseWait", False)
            m_frmPleaseWait.Close()
            m_frmPleaseWait.Dispose()
            m_frmPleaseWait = Nothing
        End If
        Globals.WriteToLog("ViolatedConditions", "Exiting", False)

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.ViolatesConditions")

    End Function

    ''' <summary>
    ''' Returns True when each wanted condition has its violated bit set. Unwanted conditions are
    ''' ignored, and with nothing wanted the result is True. Example: SubjectContains and
    ''' HasNumberOfAttachments are wanted, the subject matched, and there are no attachments, so the
    ''' result is False. The wanted and violated state of every condition is logged along the way.
    ''' </summary>
    Private Function ViolatedAllRules() As Boolean

        On Error GoTo ErrorHandler

        Dim FunctionReturnValue As Boolean = True

        Dim j As Integer = 2
        j = 4

        For i As ConditionEnum = ConditionEnum.HavingDomains To ConditionsCount - 1
            j = 6
            Globals.WriteToLog("ViolatesConditions", i.ToString & " Wanted: " & m_wantedConditions(i), False)
            Globals.WriteToLog("ViolatesConditions", i.ToString & " Violated: " & m_violatedConditions(i), False)

            j = 8
            ' A single wanted condition that is not violated makes the result False, but the loop
            ' goes on so that every condition is still logged.
            If Me.m_wantedConditions(i) Then
                If Not Me.m_violatedConditions(i) Then
                    'Rule not violated
                    FunctionReturnValue = False
                    Globals.WriteToLog("ViolatesConditions", "Email violated rule " & i.ToString, False)
                End If
            End If

        Next

        Return FunctionReturnValue

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.ViolatedAnyRule")

    End Function

    ''' <summary>
    ''' Walks every recipient once. Each resolved address goes to CheckRecipientsEmailAddress, and
    ''' distribution lists are expanded through CheckRecipientsDL or replayed from the cache. After
    ''' the walk it applies the two count-based rules. The j values are step markers that the error
    ''' message reports.
    ''' </summary>
    Private Function CheckRecipients(myRDOMail As Redemption.RDOMail, olItem As Object) As Boolean

        On Error GoTo ErrorHandler

        CheckRecipients = False

        Dim myRDORecipients As Redemption.RDORecipients
        Dim myRDORecipient As Redemption.RDORecipient
        Dim myAddressEntry As Redemption.RDOAddressEntry
        Dim recipientCountFromDLs As Integer
        Dim index As Integer
        Dim emailSMTPAddress As String
        Dim emailDisplayName As String
        Dim emailFromDomain As String = ""

        Dim j As Integer = 2

        ' The sender domain comes from the session's current user, or from the mail's own Sender
        ' when one is set, whose SMTP domain then wins. Only DomainMatching needs it, so it stays
        ' empty otherwise.
        If Me.ConditionWanted(ConditionEnum.DomainMatching) Then
            Dim tmpRDOSession As Redemption.RDOSession = myRDOMail.Session
            Dim senderAddressEntry As Redemption.RDOAddressEntry = tmpRDOSession.CurrentUser
            Dim mailAddressEX As String = senderAddressEntry.Address
            Dim mailAddressSMTP As String = senderAddressEntry.SMTPAddress
            Globals.WriteToLog("CheckRecipients", "Current user SMTP: " & mailAddressSMTP, False)
            Globals.WriteToLog("CheckRecipients", "Current user EX: " & mailAddressEX, False)

            Globals.WriteToLog("CheckRecipients", "SenderEmailAddress: " & myRDOMail.SenderEmailAddress, False)
            Globals.WriteToLog("CheckRecipients", "SenderEntryId: " & myRDOMail.SenderEntryID, False)
            If Not myRDOMail.Sender Is Nothing Then
                Dim mySender As Redemption.RDOAddressEntry = myRDOMail.Sender
                mailAddressSMTP = mySender.SMTPAddress
                mySender = Nothing
            End If
            Globals.WriteToLog("CheckRecipients", "Final SMTPAddress: " & mailAddressSMTP, False)
            emailFromDomain = SharedGlobals.FetchDomain(mailAddressSMTP)
            Globals.WriteToLog("CheckRecipients", "Final FromDomain: " & emailFromDomain, False)
            senderAddressEntry = Nothing
            tmpRDOSession = Nothing
        End If

        j = 4

        ' Collects the distinct external domains found during the walk. It stays Nothing unless
        ' SendingToMoreThanOneExternalDomain is wanted, and CheckRecipientsEmailAddress touches it
        ' only under that same condition.
        Dim emailToDomains As System.Collections.ObjectModel.Collection(Of String) = Nothing

        If Me.ConditionWanted(ConditionEnum.SendingToMoreThanOneExternalDomain) Then
            emailToDomains = New System.Collections.ObjectModel.Collection(Of String)
        End If

        j = 6

        ' Decides whether every external address, or only the first address per domain, goes into
        ' the offending list.
        Dim showEveryEmailAddress As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ShowAllEmailAddressesWhenSendingToMoreThanOneExternalDomain", "False"))

        j = 8
        recipientCountFromDLs = 0

        Dim recipientCount As Integer = 0
        myRDORecipients = myRDOMail.Recipients
        ' Logs both the Outlook and the Redemption recipient counts, so any difference between the
        ' two object models shows in the log.
        WriteToLog("ProcessItem", "Outlook Starting recipients count: " & olItem.Recipients.Count, False)
        WriteToLog("ProcessItem", "RDO Starting recipients count: " & myRDORecipients.Count, False)
        ' Redemption collections are indexed from 1.
        For index = 1 To myRDORecipients.Count
            'Get information about the recipient 

            On Error Resume Next
            ' Resume Next lets a recipient that cannot be loaded be logged and skipped instead of
            ' ending the walk. Error handling returns to the handler once an address entry has
            ' been found.
            Err.Clear()

            j = 10
            myRDORecipient = myRDORecipients.Item(index)

            If myRDORecipient Is Nothing Then
                WriteToLog("ProcessItem", "Error occurred: Recipient #" & index & " could not be loaded or identified.  Reason: " & Err.Description, False)
            Else
                myAddressEntry = myRDORecipient.AddressEntry
                ' A recipient without an address entry is a one-off entry. If it has no SMTP
                ' address, its display name is used as the address.
                If myAddressEntry Is Nothing Then
                    'OneOff is an old style internet recipient
                    WriteToLog("ProcessItem", "Recipient #" & index & ": " & myRDORecipient.Name & " [" & myRDORecipient.SMTPAddress & "] One-Off Entry", False)
                    emailDisplayName = myRDORecipient.Name
                    If myRDORecipient.SMTPAddress <> "" Then
                        emailSMTPAddress = myRDORecipient.SMTPAddress
                    Else
                        emailSMTPAddress = myRDORecipient.Name
                    End If
                    If emailSMTPAddress <> "" Then
                        CheckRecipientsEmailAddress(emailDisplayName, emailSMTPAddress, emailFromDomain, showEveryEmailAddress, emailToDomains)
                    End If
                Else

                    Err.Clear()
                    ' From here on, errors go to the handler again, which ends the walk for the
                    ' remaining recipients.
                    On Error GoTo ErrorHandler
                    j = 12
                    Dim myEntryId As String = myAddressEntry.EntryID
                    ' A non-Nothing Members collection marks the entry as a distribution list.
                    If Not myAddressEntry.Members Is Nothing Then
                        WriteToLog("ProcessItem", "Recipient #" & index & ": " & myRDORecipient.Name & " [DL]", False)

                        j = 14
                        If ConditionWanted(ConditionEnum.SendingToDistributionLists) Then
                            'recipient is a DL and Rule 5 is wanted
                            CheckEmailDistributionListNames(myRDORecipient.Name)
                        End If
                        Dim ExamineDLs As Boolean = False
                        ' Exchange lists and personal contact-group lists each have their own
                        ' setting, and both default to True. A list of any other display type is
                        ' never expanded, although its name was already checked just above.
                        Dim ExchangeDLsWanted = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ExamineExchangeDLsWanted", "True"))
                        If ExchangeDLsWanted Then
                            If myAddressEntry.DisplayType = OlDisplayType.olDistList Then
                                'recipient is an Exchange DL and it is wanted
                                ExamineDLs = True
                            End If
                        End If
                        If ExamineDLs = False Then
                            Dim PrivateDLsWanted = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ExaminePrivateDLsWanted", "True"))
                            If PrivateDLsWanted Then
                                If myAddressEntry.DisplayType = OlDisplayType.olPrivateDistList Then
                                    'recipient is a private DL (Outlook) and it is wanted
                                    ExamineDLs = True
                                End If
                            End If
                        End If
                        If ExamineDLs = False Then
                            WriteToLog("CheckRecipients", "Skipping DL examination by user request", False)
                        Else
                            j = 16
                            ' The cache key is the MD5 hex string of the entry ID. A list that is
                            ' already cached is replayed from the cache instead of being read from
                            ' the address book again.
                            Dim hash As String = GetHash(myAddressEntry.EntryID)
                            If Not m_DLCache.ContainsKey(hash) Then
                                ' Haven't seen this AddressEntry yet
                                recipientCountFromDLs = recipientCountFromDLs + CheckRecipientsDL(myAddressEntry, emailFromDomain, showEveryEmailAddress, emailToDomains)
                            Else
                                ' Found entry in cache
                                Dim cachedDL As New DLCache
                                m_DLCache.TryGetValue(hash, cachedDL)
                                recipientCountFromDLs = recipientCountFromDLs + CheckRecipientsDLCache(cachedDL, emailFromDomain, showEveryEmailAddress, emailToDomains)
                            End If
                        End If
                    Else
                        'not a DL
                        j = 20
                        If myRDORecipient.AddressEntry Is Nothing Then
                            emailSMTPAddress = myRDORecipient.Address
                        Else
                            emailSMTPAddress = myAddressEntry.SMTPAddress
                        End If
                        j = 22
                        emailDisplayName = myRDORecipient.Name
                        WriteToLog("ProcessItem", "Recipient #" & index & ": " & myRDORecipient.Name & " [" & emailSMTPAddress & "]", False)

                        If emailSMTPAddress <> "" Then
                            Dim SkipBCCRecipientsWanted As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "SkipBCCRecipientsWanted", "False"))
                            ' With SkipBCCRecipientsWanted on, BCC recipients are not examined,
                            ' but they still count in Recipients.Count below.
                            If SkipBCCRecipientsWanted AndAlso myRDORecipient.Type = OlMailRecipientType.olBCC Then
                                WriteToLog("CheckRecipients", "Recipient is BCC'ed, skipping it", False)
                            Else
                                j = 24
                                'Examine email address
                                CheckRecipientsEmailAddress(emailDisplayName, emailSMTPAddress, emailFromDomain, showEveryEmailAddress, emailToDomains)
                            End If

                        Else
                            'Recipient is not in Outlook 97 ContactItem format, must be an x.400 search name or other format
                            'MAL entries typically come in as recipients having no smtp
                        End If
                    End If
                    j = 26
                    YSUtil_DestroyComObject(myAddressEntry)
                    myAddressEntry = Nothing
                End If  'If Not myAddressEntry Is Nothing Then

                YSUtil_DestroyComObject(myRDORecipient)
                myRDORecipient = Nothing
            End If  'If Not myRDORecipient Is Nothing Then
        Next index

        j = 30
        ' The total is the number of top-level recipients plus the extra counts from the list
        ' walks. Example: one person and a five-member list with SeparateDLsWanted on give 2 + 4 =
        ' 6; with it off, the total is 2.
        recipientCount = myRDORecipients.Count + recipientCountFromDLs
        'Determine if email violates using the NumberOfRecipientCount approach
        Globals.WriteToLog("CheckRecipients", "NumberOfRecipients in the email: " & recipientCount, False)
        ' The bit is reset before the test, so each CheckRecipients call computes it anew.
        m_violatedConditions(ConditionEnum.NumberOfRecipients) = False
        If Me.ConditionWanted(ConditionEnum.NumberOfRecipients) Then
            Globals.WriteToLog("CheckRecipients", "NumberOfRecipients by user rule: " & Me.m_numberOfRecipients, False)
            ' 'Not less than' means the rule fires at exactly the threshold: a threshold of 6 with
            ' 6 recipients is a violation.
            If Not recipientCount < Me.m_numberOfRecipients Then
                m_violatedConditions(ConditionEnum.NumberOfRecipients) = True
                ' The actual count is stored so the user sees how many recipients triggered the
                ' rule.
                m_violationDetails.NumberOfRecipients = recipientCount
            End If
        End If

        j = 32

        'handle SendingToMoreThanOneExternalDomain rule
        If Me.ConditionWanted(ConditionEnum.SendingToMoreThanOneExternalDomain) Then
            Globals.WriteToLog("CheckRecipients", "EmailToDomains.Count: " & emailToDomains.Count, False)
            ' More than one distinct external domain is a violation. With exactly one, the
            ' collected addresses are discarded so none is reported. With none, nothing changes.
            If emailToDomains.Count > 1 Then
                m_violatedConditions(ConditionEnum.SendingToMoreThanOneExternalDomain) = True
                For i As Integer = 0 To m_violationDetails.SendingToOffendingDomains.Count - 1
                    Globals.WriteToLog("CheckRecipients", "Offending email address: " & m_violationDetails.SendingToOffendingDomains(i), False)
                Next
            ElseIf emailToDomains.Count = 1 Then
                m_violationDetails.SendingToOffendingDomains.Clear()
            End If

        End If

        ' True only signals that the walk finished; the results are in the bit array.
        CheckRecipients = True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ". Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckRecipients")

    End Function

    ''' <summary>
    ''' Reports whether a distribution list appears in the ExcludeDLNames setting. Both sides are
    ''' lowercased and compared for exact equality, with no wildcards. The callers pass the list's
    ''' lowercased SMTP address, so only entries written as addresses can match.
    ''' </summary>
    Private Function IsExcludedDL(DLName As String) As Boolean

        ' This function checks if the Distribution List is in the exclude list and does not check members
        ' of the DL to the list of recipients based on rules

        IsExcludedDL = False

        On Error GoTo ErrorHandler

        ' An empty setting returns False at once, without building a keyword list.
        Dim ExcludeDLs As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ExcludeDLNames", "").ToLower

        If ExcludeDLs = "" Then
            Return False
        End If

        Dim ExcludedDLsObj As New CKeywords
        ExcludedDLsObj.KeywordListDelimiter = ";"
        ExcludedDLsObj.KeywordList = ExcludeDLs

        For i = 0 To ExcludedDLsObj.PhraseCount() - 1
            Dim thePhrase As String = ExcludedDLsObj.PhraseItem(i)
            thePhrase = thePhrase.ToLower

            Globals.WriteToLog("IsExcludeDL", "Checking excluded DL: " & thePhrase & " = " & DLName, False)
            If DLName = thePhrase Then
                Globals.WriteToLog("IsExcludeDL", "Exclude " & DLName, False)
                IsExcludedDL = True
                Exit For
            End If
        Next i

        ExcludedDLsObj = Nothing

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.IsExcludeDL")

    End Function

    ''' <summary>
    ''' Expands one distribution list from the address book and returns how many extra recipients it
    ''' adds. Each member, up to MaxNumberOfDLRecipients, is hashed into a member list and checked
    ''' as an address. A member that is itself a list is expanded recursively; any other member is
    ''' cached as a plain entry. At the end the list itself is cached with its member list, so
    ''' CheckRecipientsDLCache can replay it later without the address book.
    ''' </summary>
    Private Function CheckRecipientsDL(myRDOAddressEntry As Redemption.RDOAddressEntry, emailFromDomain As String, showEveryEmailAddress As Boolean, emailToDomains As System.Collections.ObjectModel.Collection(Of String)) As Integer

        Dim isDLExcluded As Boolean
        Dim members As New List(Of String)
        On Error GoTo ErrorHandler

        Dim myAddressEntries As Redemption.RDOAddressEntries
        Dim index As Integer
        Dim innerIndex As Integer
        Dim myAddressEntry As Redemption.RDOAddressEntry
        Dim emailSMTPAddress As String
        Dim emailDisplayName As String
        Dim j As Integer = 2

        CheckRecipientsDL = 0
        Dim recipientCount As Integer = 0

        myAddressEntries = myRDOAddressEntry.Members
        Globals.WriteToLog("CheckRecipientsDL", "DL [" & myRDOAddressEntry.Name & "] Membership Count: " & myAddressEntries.Count, False)

        ' A list without an SMTP address cannot be excluded, because exclusion compares addresses.
        If myRDOAddressEntry.SMTPAddress IsNot Nothing Then
            isDLExcluded = IsExcludedDL(myRDOAddressEntry.SMTPAddress.ToLower)
        End If
        j = 4
        If isDLExcluded Then
            ' skip this one
        Else

            ' The list adds its member count minus one, because the list itself already counts
            ' once. The full member count is used even when the walk below is capped. Example: 250
            ' members with the default cap of 100 add 249, but only 100 members are examined.
            If m_separateDLsWanted Then
                If Not myAddressEntries Is Nothing Then
                    recipientCount = myAddressEntries.Count - 1
                End If
            End If

            j = 6
            innerIndex = myAddressEntries.Count
            ' A setting of 0 turns member examination off completely, and then no cache entry is
            ' written for this list.
            Dim maxDLRecipients As Integer = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "MaxNumberOfDLRecipients", "100"))
            If maxDLRecipients = 0 Then
                'No DLs wanted
            Else
                ' Only the first maxDLRecipients members are walked.
                If innerIndex > maxDLRecipients Then
                    innerIndex = maxDLRecipients
                End If

                j = 8
                For index = 1 To innerIndex
                    myAddressEntry = myAddressEntries.Item(index)
                    Dim hash As String = GetHash(myAddressEntry.EntryID)
                    members.Add(hash)
                    j = 10
                    emailSMTPAddress = myAddressEntry.SMTPAddress
                    emailDisplayName = myAddressEntry.Name

                    j = 12
                    WriteToLog("CheckRecipientsDL", "Recipient #" & index & ": " & emailDisplayName & " [" & emailSMTPAddress & "]", False)
                    ' A nested list is expanded recursively and its count is added, and that inner
                    ' call writes the nested list's cache entry. The nested list's own address, if
                    ' it has one, is still checked below like any other member.
                    If Not myAddressEntry.Members Is Nothing Then
                        j = 14
                        recipientCount = recipientCount + CheckRecipientsDL(myAddressEntry, emailFromDomain, showEveryEmailAddress, emailToDomains)
                    Else
                        Dim memberHash As String = GetHash(myAddressEntry.EntryID)

                        'No reason to check the member's own entries here.  Simply store the reference here.  Worry about the member when you get there
                        Dim memberCache As New DLCache
                        memberCache.Name = emailDisplayName
                        memberCache.SMTPAddress = emailSMTPAddress

                        ' TryAdd keeps an entry that already exists, so the first data stored for
                        ' a hash wins.
                        m_DLCache.TryAdd(memberHash, memberCache)
                    End If

                    If emailSMTPAddress = "" Then
                        'x400 names have no email
                    Else
                        j = 16

                        CheckRecipientsEmailAddress(emailDisplayName, emailSMTPAddress, emailFromDomain, showEveryEmailAddress, emailToDomains)
                    End If
                    j = 18
                    YSUtil_DestroyComObject(myAddressEntry)
                    myAddressEntry = Nothing
                Next index

                ' The list's own entry is written after its members, so its member hashes already
                ' point to cached entries when it is replayed.
                Dim rootHash As String = GetHash(myRDOAddressEntry.EntryID)

                Dim DLCacheRoot As New DLCache
                DLCacheRoot.Name = myRDOAddressEntry.Name
                DLCacheRoot.SMTPAddress = myRDOAddressEntry.SMTPAddress
                DLCacheRoot.Members = members

                m_DLCache.TryAdd(rootHash, DLCacheRoot)
            End If
        End If

        j = 20
        YSUtil_DestroyComObject(myAddressEntries)
        myAddressEntries = Nothing

        Return recipientCount

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CheckRecipientsDL")

    End Function

    ''' <summary>
    ''' Replays a cached distribution list with the same rules as CheckRecipientsDL: exclusion by
    ''' address, the members-minus-one count when SeparateDLsWanted is on, the
    ''' MaxNumberOfDLRecipients cap, recursion into nested lists, and an address check for each
    ''' member that has an SMTP address. It relies on every hash in Members having its own cache
    ''' entry, which CheckRecipientsDL writes while it walks the list.
    ''' </summary>
    Private Function CheckRecipientsDLCache(myAddressEntries As DLCache, emailFromDomain As String, showEveryEmailAddress As Boolean, emailToDomains As System.Collections.ObjectModel.Collection(Of String)) As Integer

        Dim isDLExcluded As Boolean
        On Error GoTo ErrorHandler


        Dim j As Integer = 2

        CheckRecipientsDLCache = 0
        Dim recipientCount As Integer = 0
        Dim count As Integer
        Dim emailSMTPAddress As String
        Dim emailDisplayName As String

        Globals.WriteToLog("CheckRecipientsDLCache", "DL [" & myAddressEntries.Name & "] Membership Count: " & myAddressEntries.Members.Count, False)

        If myAddressEntries.SMTPAddress IsNot Nothing Then
            isDLExcluded = IsExcludedDL(myAddressEntries.SMTPAddress.ToLower)
        End If
        j = 4
        If isDLExcluded Then
            ' skip this one
        Else

            If m_separateDLsWanted Then
                ' The cached member list holds only the members that were walked when the list was
                ' cached, so this count is taken from that list.
                recipientCount = myAddressEntries.Members.Count - 1
            End If


            j = 6
            count = myAddressEntries.Members.Count
            Dim maxDLRecipients As Integer = CInt(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "MaxNumberOfDLRecipients", "100"))
            If maxDLRecipients = 0 Then
                'No DLs wanted
            Else
                If count > maxDLRecipients Then
                    count = maxDLRecipients
                End If

                j = 8
                ' Cached member lists are indexed from 0.
                For index As Integer = 0 To count - 1
                    Dim hash As String = myAddressEntries.Members(index)
                    Dim member As New DLCache
                    j = 10
                    m_DLCache.TryGetValue(hash, member)

                    emailSMTPAddress = member.SMTPAddress
                    emailDisplayName = member.Name

                    j = 12
                    WriteToLog("CheckRecipientsDLCache", "Recipient #" & index & ": " & emailDisplayName & " [" & emailSMTPAddress & "]", False)
                    ' Nested lists were cached with a member list, so a non-Nothing Members marks
                    ' them.
                    If member.Members IsNot Nothing Then
                        j = 14
                        recipientCount = recipientCount + CheckRecipientsDLCache(member, emailFromDomain, showEveryEmailAddress, emailToDomains)
                    End If

                    If emailSMTPAddress = "" Then
                        'x400 names have no email
                    Else
                        j = 16
                        CheckRecipientsEmailAddress(emailDisplayName, emailSMTPAddress, emailFromDomain, showEveryEmailAddress, emailToDomains)
                    End If
                    j = 18
                Next index
            End If

        End If

        j = 20

        Return recipientCount

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CheckRecipientsDLCache")

    End Function

    ''' <summary>
    ''' Handles one address for the top-level walk and for both list walkers. It returns early in
    ''' the two cases where every address already counts as a violation. Otherwise it runs the
    ''' domain rules through CheckForRecipientViolations and then records the address for the
    ''' external-domain rule. emailToDomains is passed ByVal, but it is a reference type, so the
    ''' caller's collection receives the additions.
    ''' </summary>
    Private Function CheckRecipientsEmailAddress(ByVal emailDisplayName As String, ByVal emailSMTPAddress As String, ByVal emailFromDomain As String, showEveryEmailAddress As Boolean, ByVal emailToDomains As System.Collections.ObjectModel.Collection(Of String)) As Boolean

        On Error GoTo ErrorHandler

        Dim j As Integer = 2

        'If only NumberOfRecipientCount is wanted and nothing more, do not
        'bother checking the recipient's email address for rule matches since
        'the recipient will alone violate this rule.  This behavior saves
        'time looking into extensive domain/email attributes
        If Not Me.ConditionWanted(ConditionEnum.HavingDomains) And Not Me.ConditionWanted(ConditionEnum.NotHavingDomains) And Me.ConditionWanted(ConditionEnum.NumberOfRecipients) And Not Me.ConditionWanted(ConditionEnum.SendingToDistributionLists) And Not Me.ConditionWanted(ConditionEnum.DomainMatching) And Not Me.ConditionWanted(ConditionEnum.SendingToMoreThanOneExternalDomain) Then
            'We know all rules except NumberOfRecipientCount have not been met yet
            'Since numberofrecipients have been met, then this recipient is a violation
            m_violationDetails.HavingDomainsInViolation.Add(emailSMTPAddress)
            Return True
        End If

        'Similar to the code above: when any send is a violation, so is this recipient
        If ConditionWanted(ConditionEnum.AnySend) Then
            m_violationDetails.HavingDomainsInViolation.Add(emailSMTPAddress)
            Return True
        End If

        'This is an important line because it prepares us for Rule 1.
        'This function gets called from within several functions, and we always
        '  need to check for violants regardless of calling function
        CheckForRecipientViolations(emailDisplayName, emailSMTPAddress, emailFromDomain)


        j = 4
        ' Example with UserDomains empty: a@x, b@x and c@y give the domains x and y. The offending
        ' list holds a@x and c@y, or all three addresses when showEveryEmailAddress is on.
        If ConditionWanted(ConditionEnum.SendingToMoreThanOneExternalDomain) Then
            Dim domain As String = SharedGlobals.FetchDomain(emailSMTPAddress)

            ' Domains on the UserDomains list count as internal and are never added.
            If Not CheckAllowedDomainsList(domain) Then
                'This domain is not in the allowed domain list

                j = 6
                Dim exists As Boolean = False
                For i As Integer = 0 To emailToDomains.Count - 1
                    ' The duplicate test ignores case, so 'Corp' and 'corp' count as one domain.
                    If String.Equals(domain, emailToDomains(i), StringComparison.CurrentCultureIgnoreCase) Then
                        exists = True
                    End If
                Next

                If Not exists Then
                    'This domain is not in the collection yet
                    emailToDomains.Add(domain)
                    Globals.WriteToLog("CheckRecipients", "Adding domain '" & domain & "' for rule Sending To More Than One External Domain", False)
                End If

                j = 8
                If showEveryEmailAddress Then
                    m_violationDetails.SendingToOffendingDomains.Add(emailSMTPAddress)
                    Globals.WriteToLog("CheckRecipientsEmailAddress", "Adding (every) address '" & emailSMTPAddress & "' for rule Sending To More Than One External Domain", False)
                Else
                    If Not exists Then
                        m_violationDetails.SendingToOffendingDomains.Add(emailSMTPAddress)
                        Globals.WriteToLog("CheckRecipientsEmailAddress", "Adding address '" & emailSMTPAddress & "' for rule Sending To More Than One External Domain", False)
                    End If
                End If
            End If
        End If

        Return True 'if all rules not violated

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CheckRecipientsEmailAddress")

    End Function

    ''' <summary>
    ''' Applies the three list-based recipient rules to one address: DomainMatching, HavingDomains
    ''' and NotHavingDomains, each only when it is wanted. Each rule sets its own bit and adds the
    ''' address to its details list. No bit is ever cleared here, so one offending recipient is
    ''' enough for the whole mail.
    ''' </summary>
    Private Function CheckForRecipientViolations(ByVal emailDisplayName As String, ByVal emailSMTPAddress As String, ByVal emailFromDomain As String) As Boolean

        On Error GoTo ErrorHandler

        CheckForRecipientViolations = False

        Dim emailToDomain As String
        Dim cleanSMTPAddress As String
        Dim userAllowedDomain As String
        Dim firewallDomainExistsInList As Boolean = False

        ' Quotes are stripped before the domain is taken. The raw address is still the one
        ' compared in the address tests and the one reported.
        cleanSMTPAddress = SharedGlobals.StripQuotes(emailSMTPAddress)
        emailToDomain = SharedGlobals.FetchDomain(cleanSMTPAddress)

        '---------- 1. Match Domains
        If Me.ConditionWanted(ConditionEnum.DomainMatching) Then

            Globals.WriteToLog("CheckForRecipientViolations", "Rule DomainMatching: Looking at email From domain '" & emailFromDomain & "'", False)
            Globals.WriteToLog("CheckForRecipientViolations", "Now comparing with To domain: '" & emailToDomain & "'", False)

            ' YSUtil_Compare returns an Integer that is used as a truth value, so any nonzero
            ' result counts as a match.
            Dim retVal As Integer = YSUtil_Compare(emailToDomain, emailFromDomain)
            If retVal Then  'i.e they match
                firewallDomainExistsInList = True
                Globals.WriteToLog("CheckForRecipientViolations", "Matched domains", False)
            Else
                'else perform normal checks

                Dim objKeywords As New CKeywords
                ' A recipient domain that differs from the sender's still passes if DomainToMatch
                ' lists it. For example, a sender on domain a who writes to domain b passes when
                ' DomainToMatch contains b.
                objKeywords.KeywordListDelimiter = ";"
                objKeywords.KeywordList = m_domainToMatch
                firewallDomainExistsInList = False
                Dim phrase_count As Integer = objKeywords.PhraseCount
                Dim i As Integer = 0
                Do While i <= phrase_count - 1
                    userAllowedDomain = objKeywords.PhraseItem(i)
                    Globals.WriteToLog("CheckForRecipientViolations", "Comparing with allowed domain '" & userAllowedDomain & "'", False)
                    retVal = YSUtil_Compare(emailToDomain, userAllowedDomain)
                    If retVal Then  'i.e they match
                        firewallDomainExistsInList = True
                        Globals.WriteToLog("CheckForRecipientViolations", "Matched '" & userAllowedDomain & "'; this domain is allowed by the user", False)
                        Exit Do
                    End If
                    i = i + 1
                Loop

                ' Only a recipient that neither shares the sender's domain nor appears in the list
                ' is reported.
                If Not firewallDomainExistsInList Then
                    m_violatedConditions(ConditionEnum.DomainMatching) = True
                    m_violationDetails.HavingDomainsInViolation.Add(emailSMTPAddress)
                    Globals.WriteToLog("CheckForRecipientViolations", "Violation: Matched domain: '" & emailToDomain & "'", False)
                End If
                objKeywords = Nothing

            End If
        End If


        '---------- 2. Contains Domains
        If ConditionWanted(ConditionEnum.HavingDomains) Then

            Globals.WriteToLog("CheckForRecipientViolations", "Rule HavingDomains: Looking at email address '" & cleanSMTPAddress & "'", False)
            Globals.WriteToLog("CheckForRecipientViolations", "and domain '" & emailToDomain & "'", False)
            Globals.WriteToLog("CheckForRecipientViolations", "and display name '" & emailDisplayName & "'", False)

            ' A value that starts with 'RegExp:[' switches to regular expressions, tried in turn
            ' against the domain, the address and the display name. Each match adds the address
            ' again, so one recipient can be listed more than once.
            If m_havingDomains.StartsWith("RegExp:[") Then
                FindRegularExpressionMatch(emailToDomain, m_havingDomains, ConditionEnum.HavingDomains, emailSMTPAddress)
                FindRegularExpressionMatch(emailSMTPAddress, m_havingDomains, ConditionEnum.HavingDomains, emailSMTPAddress)
                FindRegularExpressionMatch(emailDisplayName, m_havingDomains, ConditionEnum.HavingDomains, emailSMTPAddress)
            Else
                Dim HavingDomainsObj As New CKeywords
                HavingDomainsObj.KeywordListDelimiter = ";"
                HavingDomainsObj.KeywordList = m_havingDomains

                Dim compareEmail As Boolean = False
                ' The full address is compared only when some entry contains '@', so a plain
                ' domain list compares domains and display names only.
                If m_havingDomains.Contains("@") Then
                    compareEmail = True
                End If
                Dim compareDisplayName As Boolean = False
                ' Empty display names are skipped, so no entry can match through them.
                If emailDisplayName <> "" Then
                    compareDisplayName = True
                End If

                firewallDomainExistsInList = False
                Dim theName As String = ""
                ' The first entry that matches on any of the three values stops the loop, and
                ' theName keeps that entry for the log.
                For i = 0 To HavingDomainsObj.PhraseCount - 1
                    theName = HavingDomainsObj.PhraseItem(i)
                    Globals.WriteToLog("CheckForRecipientViolations", "Comparing with '" & theName & "'", False)
                    Dim compareResult As Integer = CYSUtil.YSUtil_Compare(emailToDomain, theName)
                    If compareResult Then
                        firewallDomainExistsInList = True
                        Exit For
                    End If
                    If compareEmail Then
                        compareResult = CYSUtil.YSUtil_Compare(emailSMTPAddress, theName)
                        If compareResult Then
                            firewallDomainExistsInList = True
                            Exit For
                        End If
                    End If
                    If compareDisplayName Then
                        compareResult = CYSUtil.YSUtil_Compare(emailDisplayName, theName)
                        If compareResult Then
                            firewallDomainExistsInList = True
                            Exit For
                        End If
                    End If
                Next i

                HavingDomainsObj = Nothing

                If firewallDomainExistsInList Then
                    m_violatedConditions(ConditionEnum.HavingDomains) = True
                    m_violationDetails.HavingDomainsInViolation.Add(emailSMTPAddress)
                    Globals.WriteToLog("CheckForRecipientViolations", "Violation: Found a match with '" & theName & "'", False)
                End If
            End If
        End If


        '---------- 3. NotContains Domains
        If ConditionWanted(ConditionEnum.NotHavingDomains) Then

            Globals.WriteToLog("CheckForRecipientViolations", "Rule NotHavingDomains: Looking at email address '" & cleanSMTPAddress & "'", False)
            Globals.WriteToLog("CheckForRecipientViolations", "and domain '" & emailToDomain & "'", False)
            Globals.WriteToLog("CheckForRecipientViolations", "and display name '" & emailDisplayName & "'", False)

            ' In regex mode a match, not the absence of one, sets the NotHavingDomains bit, so the
            ' pattern must describe the addresses to flag.
            If m_notHavingDomains.StartsWith("RegExp:[") Then
                FindRegularExpressionMatch(emailToDomain, m_notHavingDomains, ConditionEnum.NotHavingDomains, emailSMTPAddress)
                FindRegularExpressionMatch(emailSMTPAddress, m_notHavingDomains, ConditionEnum.NotHavingDomains, emailSMTPAddress)
                FindRegularExpressionMatch(emailDisplayName, m_notHavingDomains, ConditionEnum.NotHavingDomains, emailSMTPAddress)
            Else
                Dim NotHavingDomainsObj As New CKeywords
                NotHavingDomainsObj.KeywordListDelimiter = ";"
                NotHavingDomainsObj.KeywordList = m_notHavingDomains

                Globals.WriteToLog("CheckForRecipientViolations", "Rule NotHavingDomains: Looking at email address '" & cleanSMTPAddress & "'", False)

                Dim compareEmail As Boolean = False
                If m_notHavingDomains.Contains("@") Then
                    compareEmail = True
                End If
                Dim compareDisplayName As Boolean = False
                If emailDisplayName <> "" Then
                    compareDisplayName = True
                End If

                firewallDomainExistsInList = False
                Dim theName As String = ""
                ' Uses the same three comparisons as HavingDomains; finding any entry clears this
                ' recipient.
                For i = 0 To NotHavingDomainsObj.PhraseCount - 1
                    theName = NotHavingDomainsObj.PhraseItem(i)
                    Globals.WriteToLog("CheckForRecipientViolations", "Comparing domain with '" & theName & "'", False)
                    Dim compareResult As Integer = CYSUtil.YSUtil_Compare(emailToDomain, theName)
                    If compareResult Then
                        firewallDomainExistsInList = True
                        Exit For
                    End If
                    If compareEmail Then
                        Globals.WriteToLog("CheckForRecipientViolations", "Also comparing '" & emailSMTPAddress & "' with '" & theName & "'", False)
                        compareResult = CYSUtil.YSUtil_Compare(emailSMTPAddress, theName)
                        If compareResult Then
                            firewallDomainExistsInList = True
                            Exit For
                        End If
                    End If
                    If compareDisplayName Then
                        compareResult = CYSUtil.YSUtil_Compare(emailDisplayName, theName)
                        If compareResult Then
                            firewallDomainExistsInList = True
                            Exit For
                        End If
                    End If
                Next i

                NotHavingDomainsObj = Nothing

                ' Example with the single entry 'corp': a recipient on corp passes, while a
                ' recipient on any other domain violates and is listed.
                If Not firewallDomainExistsInList Then
                    'rule 2 is violated (for this particular recipient) if NONE of the
                    'recipients on list exist in the DOMAINS list

                    m_violatedConditions(ConditionEnum.NotHavingDomains) = True
                    m_violationDetails.NotHavingDomainsInViolation.Add(emailSMTPAddress)
                    Globals.WriteToLog("CheckForRecipientViolations", "Violation: No matches found for domain: '" & emailToDomain & "'", False)
                End If
            End If
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckForRecipientViolations")

    End Function

    ''' <summary>
    ''' Returns True when the domain matches an entry of UserDomains, split with the CKeywords
    ''' default delimiter. An empty list returns False, so every recipient domain then counts as
    ''' external.
    ''' </summary>
    Public Function CheckAllowedDomainsList(emailToDomain As String) As Boolean

        On Error GoTo ErrorHandler

        CheckAllowedDomainsList = False

        Globals.WriteToLog("CheckAllowedDomainsList", "Looking at domain '" & emailToDomain & "'", False)


        Dim myDomains As New CKeywords
        myDomains.KeywordList = m_userDomains

        Dim findInStr As String = ""
        For i As Integer = 0 To myDomains.PhraseCount - 1
            findInStr = myDomains.PhraseItem(i)
            Globals.WriteToLog("CheckAllowedDomainsList", "Comparing domain with '" & findInStr & "'", False)
            Dim retVal As Integer = YSUtil_Compare(emailToDomain, findInStr)
            If retVal Then 'i.e they match
                CheckAllowedDomainsList = True
                Globals.WriteToLog("CheckAttachmentNameContains", "Found a match on the allowed domains list", False)
                Exit For
            End If
        Next i

        myDomains = Nothing

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckAllowedDomainsList")

    End Function

    ''' <summary>
    ''' Checks one list recipient's display name against SendingToDistributionLists, either as a
    ''' 'RegExp:[...]' pattern or as a CKeywords list with its default delimiter. The first matching
    ''' entry sets the bit and records the list name. CheckRecipients calls it for every list
    ''' recipient, whether or not the list is expanded afterwards.
    ''' </summary>
    Private Function CheckEmailDistributionListNames(emailDLName As String) As Boolean

        On Error GoTo ErrorHandler

        CheckEmailDistributionListNames = False

        If m_sendingToDistributionLists.StartsWith("RegExp:[") Then
            Me.FindRegularExpressionMatch(emailDLName, m_sendingToDistributionLists, ConditionEnum.SendingToDistributionLists, "")
        Else
            Dim myKeywords As New CKeywords
            myKeywords.KeywordList = m_sendingToDistributionLists

            Dim isInList As Boolean = False
            Globals.WriteToLog("CheckEmailDistributionListNames", "Looking at DL '" & emailDLName & "'", False)
            For i As Integer = 0 To myKeywords.PhraseCount - 1
                Dim theName As String = myKeywords.PhraseItem(i)
                Globals.WriteToLog("CheckEmailDistributionListNames", "Comparing with '" & theName & "'", False)
                Dim resultX As Integer = YSUtil_Compare(emailDLName, theName)
                If resultX Then 'i.e they match
                    isInList = True
                    m_violatedConditions(ConditionEnum.SendingToDistributionLists) = True
                    m_violationDetails.SendingToDistributionListsInViolation.Add(emailDLName)
                    Globals.WriteToLog("CheckEmailDistributionListNames", "Violation: DL '" & emailDLName & "' found", False)
                    Exit For
                End If
            Next i
            myKeywords = Nothing
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckEmailDistributionListNames")

    End Function

    ''' <summary>
    ''' Tests the sender against FromAddressContains. When the stored sender address is an
    ''' Exchange-style one containing '/o=', the real SMTP address and name are looked up first.
    ''' Sender or SenderEntryID is tried, then SentOnBehalfOf or its entry ID, which overrides, and
    ''' last the sending account. Each entry is compared with the name first and then with the
    ''' address; the first match sets the bit and records the entry.
    ''' </summary>
    Private Function CheckFromAddressContains(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckFromAddressContains = False

        Dim foundInList As Boolean

        Dim mySender As Redemption.RDOAddressEntry
        Dim senderName As String
        Dim senderEmailAddress As String
        Dim myRDOSession As Redemption.RDOSession = Nothing

        foundInList = False

        senderName = myRDOMail.SenderName
        senderEmailAddress = myRDOMail.SenderEmailAddress

        Globals.WriteToLog("CheckFromAddressContains", "Checking " & senderName & " [" & senderEmailAddress & "]", False)
        ' Both spellings of '/o=' are tested because String.Contains is case-sensitive.
        If senderEmailAddress.Contains("/o=") Or senderEmailAddress.Contains("/O=") Then
            'This is an Exchange user
            mySender = Nothing
            If myRDOMail.Sender IsNot Nothing Then
                mySender = myRDOMail.Sender
            Else
                If myRDOMail.SenderEntryID <> "" Then
                    myRDOSession = myRDOMail.Session
                    mySender = myRDOSession.GetAddressEntryFromID(myRDOMail.SenderEntryID)
                End If
            End If
            ' Runs after the Sender lookup, so a delegated sender replaces the mailbox owner when
            ' both are present.
            If myRDOMail.SentOnBehalfOf IsNot Nothing Then
                mySender = myRDOMail.SentOnBehalfOf
            Else
                If myRDOMail.SentOnBehalfOfEntryID <> "" Then
                    If myRDOSession Is Nothing Then
                        myRDOSession = myRDOMail.Session
                    End If
                    mySender = myRDOSession.GetAddressEntryFromID(myRDOMail.SentOnBehalfOfEntryID)
                End If
            End If

            Globals.WriteToLog("CheckFromAddressContains", "Typename(theSender) :  " & TypeName(mySender), False)
            If Not mySender Is Nothing Then
                senderEmailAddress = mySender.SMTPAddress
                senderName = mySender.Name
            Else
                Globals.WriteToLog("CheckFromAddressContains", "Object theSender Is Nothing, using account...", False)
                ' FetchSenderByAccount writes into the ByRef strings; if it finds no user, they
                ' keep the values read from the mail.
                FetchSenderByAccount(myRDOMail, senderName, senderEmailAddress)
            End If
        End If

        Globals.WriteToLog("CheckFromAddressContains", "Looking at email sender '" & senderName & "' [" & senderEmailAddress & "]", False)

        ' Split with the CKeywords default delimiter, unlike the '; ' used for subject and body
        ' phrases.
        Dim fromAddressesObj As New CKeywords
        fromAddressesObj.KeywordList = m_fromAddressContains


        For i = 0 To fromAddressesObj.PhraseCount - 1
            Dim thePhrase As String = fromAddressesObj.PhraseItem(i)

            Globals.WriteToLog("CheckFromAddressContains", "Comparing name with '" & thePhrase & "'", False)
            Dim resultX As Integer = YSUtil_Compare(senderName, thePhrase)
            If resultX Then 'i.e they match
                foundInList = True
                m_violatedConditions(ConditionEnum.FromAddressContains) = True
                m_violationDetails.FromAddressText.Add(thePhrase)
                Globals.WriteToLog("CheckFromAddressContains", "Violation: Matched From text: " & thePhrase, False)
                Exit For
            Else

                Globals.WriteToLog("CheckFromAddressContains", "Comparing email address with '" & thePhrase & "'", False)
                resultX = YSUtil_Compare(senderEmailAddress, thePhrase)
                If resultX Then 'i.e they match
                    foundInList = True
                    m_violatedConditions(ConditionEnum.FromAddressContains) = True
                    m_violationDetails.FromAddressText.Add(thePhrase)
                    Globals.WriteToLog("CheckFromAddressContains", "Violation: Matched From text: " & thePhrase, False)
                    Exit For
                End If

            End If
        Next i

        fromAddressesObj = Nothing


        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckFromAddressContains")

    End Function

    ''' <summary>
    ''' Fills in the sender name and SMTP address from the mail's account or, when the mail has
    ''' none, from the first mail account in the session's account order. The ByRef outputs stay
    ''' untouched when the account has no current user.
    ''' </summary>
    Private Sub FetchSenderByAccount(myRDOMail As Redemption.RDOMail, ByRef emailSenderName As String, ByRef emailSenderAddress As String)
        On Error GoTo ErrorHandler
        Dim myRDOAccount As Redemption.RDOAccount = myRDOMail.Account
        If myRDOAccount Is Nothing Then
            Dim myRDOSession As Redemption.RDOSession = myRDOMail.Session
            Dim myRDOAccounts As Redemption.RDOAccounts = myRDOSession.Accounts
            Dim myRDOAccountOrderList As Redemption.RDOAccountOrderList = myRDOAccounts.GetOrder(Redemption.rdoAccountCategory.acMail)
            ' Account order lists are indexed from 1, so Item(1) is the first mail account.
            myRDOAccount = myRDOAccountOrderList.Item(1)
            myRDOAccountOrderList = Nothing
            myRDOAccounts = Nothing
            myRDOSession = Nothing
        End If
        Dim senderAddressEntry As Redemption.RDOAddressEntry = myRDOAccount.CurrentUser
        If Not senderAddressEntry Is Nothing Then
            emailSenderName = senderAddressEntry.Name
            emailSenderAddress = senderAddressEntry.SMTPAddress
        End If
        senderAddressEntry = Nothing
        myRDOAccount = Nothing
        Exit Sub
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "SafeguardSend.CConditions.FetchSenderByAccount")
    End Sub

    ''' <summary>
    ''' Tests the subject against SubjectContains. A 'RegExp:[...]' value goes to
    ''' FindRegularExpressionMatch. Otherwise the phrases are split at '; ' and tested one by one,
    ''' and every matching phrase is recorded in SubjectText with its '*' characters removed.
    ''' </summary>
    Private Function CheckSubjectContains(myRDOMail As Redemption.RDOMail) As Boolean

        Dim resultX As Integer

        On Error GoTo ErrorHandler

        CheckSubjectContains = False

        Dim foundInList As Boolean = False

        Dim thePhrase As String

        Dim emailSubject As String = myRDOMail.Subject

        Dim index As Integer

        Globals.WriteToLog("CheckSubjectContains", "Looking at email subject '" & emailSubject & "'", False)
        Globals.WriteToLog("CheckSubjectContains", "And Comparing subject with '" & m_subjectContains & "'", False)

        If m_subjectContains.StartsWith("RegExp:[") Then
            FindRegularExpressionMatch(emailSubject, m_subjectContains, ConditionEnum.SubjectContains)
        Else

            ' With CaseSensitivityWanted on, each phrase becomes a plain case-sensitive contains
            ' test, and the match type is not consulted.
            Dim doCaseSensitiveSearch As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "CaseSensitivityWanted", "False"))

            Dim myKeywordsObj As New CKeywords
            ' The delimiter here is '; ', a semicolon followed by a space, unlike the ';' used for
            ' the domain and sender lists.
            myKeywordsObj.KeywordListDelimiter = "; "
            myKeywordsObj.KeywordList = m_subjectContains

            For index = 0 To myKeywordsObj.PhraseCount - 1
                thePhrase = myKeywordsObj.PhraseItem(index)
                Globals.WriteToLog("CheckSubjectContains", "Comparing subject with '" & thePhrase & "'", False)

                If doCaseSensitiveSearch Then
                    If InStr(emailSubject, thePhrase, CompareMethod.Binary) > 0 Then
                        resultX = 1
                    Else
                        resultX = 0
                    End If
                Else
                    Dim matchTypeWanted As String
                    matchTypeWanted = Me.m_subjectContainsType
                    ' A '*' in the phrase forces YSUtil_Compare and overrides the stored match
                    ' type.
                    If thePhrase.Contains("*") Then matchTypeWanted = "Wildcard Match"
                    Globals.WriteToLog("CheckSubjectContains", "matchTypeWanted: " & matchTypeWanted, False)
                    If matchTypeWanted = "Contains" Or matchTypeWanted = "contains" Then
                        Globals.WriteToLog("CheckSubjectContains", "Checking if subject contains '" & thePhrase & "'", False)
                        resultX = InStr(emailSubject, thePhrase, CompareMethod.Text)      'Case insensitive search
                    ElseIf matchTypeWanted = "Does Not Contain" Or matchTypeWanted = "does not contain" Then
                        Globals.WriteToLog("CheckSubjectContains", "Checking if subject does not contain '" & thePhrase & "'", False)
                        ' The leading space lets a phrase that starts with a space match at the
                        ' very start of the subject; for example ' draft' is found in 'draft
                        ' notes' once the space is added. Each absent phrase is a violation on its
                        ' own: with the phrases 'a; b' and only 'a' present, 'b' is recorded.
                        resultX = InStr(" " & emailSubject, thePhrase, CompareMethod.Text)      'Case insensitive search
                        If resultX = 0 Then
                            resultX = 1
                        Else
                            resultX = 0
                        End If
                    Else
                        Globals.WriteToLog("CheckSubjectContains", "Comparing Subject with '" & thePhrase & "'", False)
                        resultX = YSUtil_Compare(emailSubject, thePhrase)
                    End If
                End If

                ' Every matching phrase is recorded. There is no early exit, so several phrases
                ' can be listed for one subject.
                If resultX Then 'i.e they match
                    foundInList = True
                    m_violatedConditions(ConditionEnum.SubjectContains) = True
                    m_violationDetails.SubjectText.Add(thePhrase.Replace("*", ""))
                    Globals.WriteToLog("CheckSubjectContains", "Violation: Matched Subject text: " & thePhrase, False)
                End If
            Next index

            myKeywordsObj = Nothing

        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckSubjectContains")

    End Function

    ''' <summary>
    ''' Applies the same phrase logic as CheckSubjectContains to the body, using BodyContainsType,
    ''' without the case-sensitive or '*' overrides. The plain body is tried first. If it is empty,
    ''' the RTF or HTML body is taken according to the format, so phrases may then be matched
    ''' against markup.
    ''' </summary>
    Private Function CheckBodyContains(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckBodyContains = False

        Dim index As Integer
        Dim resultX As Integer
        Dim thePhrase As String
        Dim emailBody As String
        Dim j As Integer = 4


        emailBody = myRDOMail.Body
        If emailBody = "" Then
            ' For plain format this reads the same empty Body again, so the text stays empty.
            If myRDOMail.BodyFormat = OlBodyFormat.olFormatPlain Then
                emailBody = myRDOMail.Body
            ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatRichText Then
                emailBody = myRDOMail.RTFBody
            ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatHTML Then
                emailBody = myRDOMail.HTMLBody
            End If
        End If

        ' The whole body is written to the log.
        Globals.WriteToLog("CheckBodyContains", "Looking at email body '" & emailBody & "'", False)


        'Check if email's "Body" violates filter rules
        j = 6
        If m_bodyContains.StartsWith("RegExp:[") Then
            j = 8
            FindRegularExpressionMatch(emailBody, m_bodyContains, ConditionEnum.BodyContains)
        Else
            j = 12

            Dim matchTypeWanted As String
            matchTypeWanted = Me.m_bodyContainsType

            Dim myKeywordsObj As New CKeywords
            myKeywordsObj.KeywordListDelimiter = "; "
            myKeywordsObj.KeywordList = m_bodyContains

            For index = 0 To myKeywordsObj.PhraseCount - 1
                thePhrase = myKeywordsObj.PhraseItem(index)
                If matchTypeWanted = "Contains" Or matchTypeWanted = "contains" Then
                    Globals.WriteToLog("CheckBodyContains", "Checking if body contains '" & thePhrase & "'", False)
                    resultX = InStr(emailBody, thePhrase, CompareMethod.Text)      'Case insensitive search
                ElseIf matchTypeWanted = "Does Not Contain" Or matchTypeWanted = "does not contain" Then
                    Globals.WriteToLog("CheckBodyContains", "Checking if body does not contain '" & thePhrase & "'", False)
                    ' Same leading-space handling as in CheckSubjectContains; each absent phrase
                    ' is its own violation.
                    resultX = InStr(" " & emailBody, thePhrase, CompareMethod.Text)      'Case insensitive search
                    If resultX = 0 Then
                        resultX = 1
                    Else
                        resultX = 0
                    End If
                Else
                    Globals.WriteToLog("CheckBodyContains", "Comparing body with '" & thePhrase & "'", False)
                    resultX = YSUtil_Compare(emailBody, thePhrase)
                End If

                ' All matching phrases are recorded, with '*' removed for display.
                If resultX Then 'i.e they match
                    m_violatedConditions(ConditionEnum.BodyContains) = True
                    m_violationDetails.BodyText.Add(thePhrase.Replace("*", ""))
                    Globals.WriteToLog("CheckBodyContains", "Violation: Matched Body text: " & thePhrase, False)
                End If
            Next index

            myKeywordsObj = Nothing
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckBodyContains")

    End Function

    ''' <summary>
    ''' Loads all saved rules, and for each rule that wants AttachmentContains with this rule's
    ''' phrase, scans every attachment of the mail for it. A hit marks this instance's
    ''' condition and records both the file name and the phrase. Attachments are taken straight from
    ''' Attachments, so hidden ones are scanned too.
    ''' </summary>
    Private Function CheckAttachmentContains(myRDOMail As Redemption.RDOMail, myRDOSession As Redemption.RDOSession, myOutlookApplication As Microsoft.Office.Interop.Outlook.Application, Optional myFrmPleaseWait As frmPleaseWait = Nothing) As Boolean

        On Error GoTo ErrorHandler

        CheckAttachmentContains = False


        Dim myRDOAttachments As Redemption.RDOAttachments
        Dim index As Integer
        Dim myRDOAttachment As Redemption.RDOAttachment
        Dim attachmentCount As Integer
        Dim thePhrase As String

        Dim j As Integer = 4


        j = 8
        ' A new scan manager for each call. Assigning it to the WithEvents field connects its
        ' Progress event for as long as the scan runs.
        m_scanManager = New CScanManager

        'Check if attachments' "Content" violates filter rules

        thePhrase = ""

        j = 10
        Dim theRules As New CRules
        ' If the rules cannot be loaded, nothing is scanned and the condition stays unviolated.
        If theRules.Load Then

            For ruleIndex As Integer = 0 To theRules.Count - 1

                Dim myRule As CRule = theRules.Item(ruleIndex)

                Dim myConditions As CConditions = myRule.Conditions

                ' Every loaded rule whose phrase equals this instance's phrase starts a full scan
                ' of all attachments. With two such rules, the attachments are scanned and
                ' recorded twice.
                If myConditions.ConditionWanted(ConditionEnum.AttachmentContains) And myConditions.AttachmentContains = m_attachmentContains Then


                    j = 12
                    myRDOAttachments = myRDOMail.Attachments
                    attachmentCount = myRDOAttachments.Count
                    Globals.WriteToLog("CheckAttachmentContains", "Checking " & attachmentCount & " attachments", False)

                    ' A mail without attachments skips the scan but still releases the collection.
                    If attachmentCount > 0 Then
                        For index = 1 To attachmentCount
                            j = 14
                            myRDOAttachment = myRDOAttachments.Item(index)

                            j = 16
                            ' The label shows which file is being scanned when the form exists.
                            If Not myFrmPleaseWait Is Nothing Then
                                myFrmPleaseWait.lblScanning.Text = "Scanning " & myRDOAttachment.FileName
                                myFrmPleaseWait.Refresh()
                            End If

                            j = 18
                            thePhrase = myConditions.AttachmentContains
                            ' The mail's entry ID is passed to the scan manager before each
                            ' attachment.
                            m_scanManager.EntryIdForOCR = myRDOMail.EntryID
                            Dim result As Integer = m_scanManager.ScanAttachment(myRDOAttachment, myRDOSession, thePhrase)
                            j = 20
                            ' A positive result means the phrase was found. The file name goes to
                            ' AttachmentsInViolation and the phrase to BodyText.
                            If result > 0 Then
                                m_violatedConditions(ConditionEnum.AttachmentContains) = True
                                m_violationDetails.AttachmentsInViolation.Add(myRDOAttachment.FileName)
                                m_violationDetails.BodyText.Add(thePhrase)
                            End If

                            j = 22
                            YSUtil_DestroyComObject(myRDOAttachment)
                            myRDOAttachment = Nothing
                        Next index
                    End If


                    j = 24
                    YSUtil_DestroyComObject(myRDOAttachments)
                    myRDOAttachments = Nothing

                End If

                myConditions = Nothing
                myRule = Nothing


            Next ruleIndex

        End If

        theRules = Nothing

        m_scanManager = Nothing

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckAttachmentContains")
        ' The scan manager is released on the error path as well, which disconnects its events.
        m_scanManager = Nothing

    End Function

    ''' <summary>
    ''' Checks each visible attachment's file name against AttachmentNameContains. For names ending
    ''' in 'zip' it also checks the names of the files inside, through CheckZipFileContents. Hidden
    ''' attachments are skipped. The True result only means the pass finished; any violations are in
    ''' the bit array and the details.
    ''' </summary>
    Private Function CheckAttachmentNameContains(myRDOMail As Redemption.RDOMail, myRDOSession As Redemption.RDOSession, myOutlookApplication As Microsoft.Office.Interop.Outlook.Application) As Boolean

        On Error GoTo ErrorHandler

        CheckAttachmentNameContains = False

        Dim RDOAttachments As Redemption.RDOAttachments = myRDOMail.Attachments
        Dim tmpRDOAttachment As Redemption.RDOAttachment
        Dim AttachmentsCount As Integer = RDOAttachments.Count
        Dim objKeywords As CKeywords
        Dim ruleViolated As Boolean

        Globals.WriteToLog("CheckAttachmentNameContains", "Checking " & AttachmentsCount & " attachments", False)

        If AttachmentsCount > 0 Then

            For i As Integer = 1 To AttachmentsCount

                Dim AttachmentName As String = ""

                'Get attachment object
                On Error Resume Next
                ' A failed fetch is reported and that attachment is skipped, because
                ' tmpRDOAttachment is Nothing at the start of each pass.
                tmpRDOAttachment = RDOAttachments.Item(i)
                If Err.Number <> 0 Then
                    YSUtil_MsgBox("Error occurred attempting to get attachment #" & i & ": " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CheckAttachmentNameContains")
                    If tmpRDOAttachment Is Nothing Then
                        YSUtil_MsgBox("More information: attachment is Nothing => continuing anyway...", MsgBoxResult.Ok, "SafeguardSend.CheckAttachmentNameContains")
                    End If
                End If

                Err.Clear()
                On Error GoTo ErrorHandler
                If tmpRDOAttachment IsNot Nothing Then

                    If tmpRDOAttachment.Hidden = False Then

                        'Get attachment name
                        AttachmentName = tmpRDOAttachment.FileName
                        Globals.WriteToLog("CheckAttachmentNameContains", "Looking at attachment '" & AttachmentName & "'", False)

                        If m_attachmentNameContains.StartsWith("RegExp:[") Then
                            FindRegularExpressionMatch(AttachmentName, m_attachmentNameContains, ConditionEnum.AttachmentNameContains)
                        Else
                            objKeywords = New CKeywords
                            objKeywords.KeywordListDelimiter = "; "
                            objKeywords.KeywordList = m_attachmentNameContains

                            Dim searchCriteria As String = ""
                            Dim compareResult As Integer
                            For j As Integer = 0 To objKeywords.PhraseCount - 1
                                searchCriteria = objKeywords.PhraseItem(j)
                                ' MatchTypeWanted is read from the settings for each phrase.
                                ' 'Contains' gives a case-insensitive substring test; any other
                                ' value uses YSUtil_Compare.
                                Dim matchType As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "MatchTypeWanted", "Wildcard Match")
                                If matchType = "Contains" Then
                                    Globals.WriteToLog("CheckAttachmentNameContains", "Checking if attachment name contains '" & searchCriteria & "'", False)
                                    compareResult = InStr(AttachmentName, searchCriteria, CompareMethod.Text)      'Case insensitive search
                                Else
                                    Globals.WriteToLog("CheckAttachmentNameContains", "Comparing attachment name with '" & searchCriteria & "'", False)
                                    compareResult = YSUtil_Compare(AttachmentName, searchCriteria)
                                End If

                                ' Each matching phrase adds the name again, so an attachment that
                                ' matches two phrases is listed twice.
                                If compareResult Then 'i.e they match
                                    ruleViolated = True
                                    m_violatedConditions(ConditionEnum.AttachmentNameContains) = True

                                    m_violationDetails.AttachmentsInViolation.Add(AttachmentName)
                                    Globals.WriteToLog("CheckAttachmentNameContains", "Violation: Attachment name contains: " & searchCriteria, False)
                                End If

                            Next j
                        End If
                        ' EndsWith is case-sensitive, so the test uses a lowercased copy. Names
                        ' such as 'x.gzip' also qualify, and CheckZipFileContents then returns
                        ' False for files that are not zip archives.
                        Dim AttachmentNameLcase As String = AttachmentName.ToLower

                        'if zip file, then conduct examination of contents regardless of matches
                        If AttachmentNameLcase.EndsWith("zip") Then
                            Dim TempFileName As String = YSUtil_GetTempFileName("SafeguardSend")
                            Globals.WriteToLog("CheckAttachmentNameContains", "Saving zip file to " & TempFileName, False)
                            ' The attachment is saved to a temporary file, and C1Zip is given that
                            ' path. The file is deleted once the check returns.
                            tmpRDOAttachment.SaveAsFile(TempFileName)
                            Globals.WriteToLog("CheckAttachmentNameContains", "Checking zip file contents of " & AttachmentName, False)
                            Dim foundZip As Boolean = CheckZipFileContents(TempFileName, AttachmentName, m_attachmentNameContains)
                            IO.File.Delete(TempFileName)
                            If foundZip Then ruleViolated = True
                        End If
                        objKeywords = Nothing

                    End If 'If tmpRDOAttachment.Hidden = False Then


                    YSUtil_DestroyComObject(tmpRDOAttachment)
                    tmpRDOAttachment = Nothing

                End If  ' If Not tmpRDOAttachment Is Nothing Then
            Next i
        Else
            'No attachments

            'No need to check

        End If

        YSUtil_DestroyComObject(RDOAttachments)
        RDOAttachments = Nothing

        'OK, we did process.  We will use the ruleViolated value to trim out this
        '   file from the list or not
        CheckAttachmentNameContains = True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckAttachmentNameContains")

    End Function

    ''' <summary>
    ''' Lists the entries of a zip file and tests each unencrypted entry's name against the keyword
    ''' list, then recurses into entries whose names end in 'zip'. Returns True when a name at any
    ''' depth matched. A hit is recorded as 'entry(in archive)', for example 'plan.doc(in docs.zip)'
    ''' for a match inside docs.zip.
    ''' </summary>
    Private Function CheckZipFileContents(zipFilePathName As String, emailAttachmentName As String, keywordList As String) As Boolean


        On Error GoTo ErrorHandler
        CheckZipFileContents = False

        Dim strFullFilePath As String = zipFilePathName
        Dim zipFile As C1.C1Zip.C1ZipFile = Nothing

        ' A file that is not a zip archive returns False without an error.
        If C1.C1Zip.C1ZipFile.IsZipFile(strFullFilePath) Then

            zipFile = New C1.C1Zip.C1ZipFile(strFullFilePath)
            Dim zipEntryCollection As C1.C1Zip.C1ZipEntryCollection = zipFile.Entries

            Globals.WriteToLog("FindKeywordsInZIP", "Found " & zipEntryCollection.Count & " entries in " & strFullFilePath, False)

            ' The entry collection is indexed from 0.
            For i As Integer = 0 To zipEntryCollection.Count - 1
                Dim zipEntry As C1.C1Zip.C1ZipEntry = zipEntryCollection(i)
                If zipEntry IsNot Nothing Then
                    Globals.WriteToLog("FindKeywordsInZIP", "Found " & zipEntry.FileName & " with attributes " & zipEntry.Attributes.ToString, False)
                    Globals.WriteToLog("FindKeywordsInZIP", zipEntry.FileName & " is encrypted: " & zipEntry.IsEncrypted, False)
                    ' Only entries that have the Normal or the Archive attribute and no encryption
                    ' are tested or opened.
                    If (zipEntry.Attributes And IO.FileAttributes.Normal) > 0 Or (zipEntry.Attributes And IO.FileAttributes.Archive) > 0 Then
                        If zipEntry.IsEncrypted = False Then
                            Dim zipFileName As String = zipEntry.FileName
                            If keywordList.StartsWith("RegExp:[") Then
                                FindRegularExpressionMatch(zipFileName, keywordList, ConditionEnum.AttachmentNameContains)
                            Else
                                Dim objKeywords As New CKeywords
                                objKeywords.KeywordListDelimiter = "; "
                                objKeywords.KeywordList = keywordList

                                Dim searchCriteria As String = ""
                                Dim compareResult As Integer
                                For j As Integer = 0 To objKeywords.PhraseCount - 1
                                    searchCriteria = objKeywords.PhraseItem(j)
                                    Dim matchType As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "MatchTypeWanted", "Wildcard Match")
                                    If matchType = "Contains" Then
                                        Globals.WriteToLog("CheckAttachmentNameContains", "Checking if zip file name '" & zipFileName & "' contains '" & searchCriteria & "'", False)
                                        compareResult = InStr(zipFileName, searchCriteria, CompareMethod.Text)      'Case insensitive search
                                    Else
                                        Globals.WriteToLog("CheckAttachmentNameContains", "Comparing if zip file name '" & zipFileName & "' with '" & searchCriteria & "'", False)
                                        compareResult = YSUtil_Compare(zipFileName, searchCriteria)
                                    End If

                                    ' Each matching keyword sets the result and records the entry;
                                    ' the loop does not stop at the first match.
                                    If compareResult Then 'i.e they match
                                        CheckZipFileContents = True
                                        m_violatedConditions(ConditionEnum.AttachmentNameContains) = True

                                        m_violationDetails.AttachmentsInViolation.Add(zipFileName & "(in " & emailAttachmentName & ")")
                                        Globals.WriteToLog("CheckAttachmentNameContains", "Violation: Zip file name contains: " & searchCriteria, False)
                                    End If

                                Next j

                            End If

                            'Recursively process this zip file
                            Dim LCaseZipFileName As String = zipFileName.ToLower
                            If LCaseZipFileName.EndsWith("zip") Then

                                Dim TempFileName As String = YSUtil_GetTempFileName("SafeguardSend")
                                Globals.WriteToLog("CheckZipFileContents", "Saving zip file to " & TempFileName, False)
                                ' The nested archive is extracted to its own temporary file and
                                ' checked recursively, with its own name as the 'in' label. A True
                                ' from the inner call is ORed into this result.
                                zipEntry.Extract(TempFileName)
                                Globals.WriteToLog("CheckZipFileContents", "Checking zip file contents of " & zipFileName, False)
                                If CheckZipFileContents(TempFileName, zipFileName, keywordList) Then CheckZipFileContents = True
                                IO.File.Delete(TempFileName)

                            End If

                        End If
                    End If

                    zipEntry = Nothing
                End If
            Next i
            zipEntryCollection = Nothing
            zipFile.Close()
            zipFile = Nothing
        End If

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CheckZipFileContents")
        ' Closes the archive if the failure happened after it was opened.
        If zipFile IsNot Nothing Then zipFile.Close()
    End Function

    ''' <summary>
    ''' Compares the real attachment count from CRealAttachments with HasNumberOfAttachmentsCount
    ''' according to the match type, and lists every real attachment name when the count matches.
    ''' Examples: GreaterThanOrEqualTo 2 with 3 attachments is a violation; EqualTo 0 with no
    ''' attachments is a violation that lists no names; LessThanOrEqualTo 1 with 2 attachments is
    ''' not. A second path then treats files named in the body as attachments.
    ''' </summary>
    Private Function CheckNumberOfAttachments(myRDOMail As Redemption.RDOMail, myRDOSession As Redemption.RDOSession, myOutlookApplication As Microsoft.Office.Interop.Outlook.Application) As Boolean

        On Error GoTo ErrorHandler

        CheckNumberOfAttachments = False


        'One can simply check the number of attachments in the email to determine
        'if this condition is violated.  REALATTACHMENT.COUNT is required to obtain
        'the true number of attachments.  OUTLOOK.ITEM.COUNT will not provide the correct
        'number of attachments as it includes embedded and other hidden attachments.

        Dim myRealAttachments As New ElnetoShared.CRealAttachments
        myRealAttachments.RDOSession = myRDOSession
        myRealAttachments.olApp = myOutlookApplication
        ' CRealAttachments is given both the Redemption session and the Outlook application before
        ' counting.
        Dim realAttachmentsCount As Integer = myRealAttachments.Count(myRDOMail)

        'Take this opportunity to capture the attachment name and store it with the rule violated string
        'May need to process attachment name together with other rules states later on
        If Me.m_hasAttachmentMatchType = AttachmentCountMatchType.GreaterThanOrEqualTo Then
            Globals.WriteToLog("CheckNumberOfAttachments", "RealAttachmentsCount: " & realAttachmentsCount & "; m_hasNumberOfAttachmentsCount: " & Me.m_hasNumberOfAttachmentsCount, False)
            ' A count of 0 reads "any attachments", so a mail without one does not violate.
            If realAttachmentsCount >= Me.m_hasNumberOfAttachmentsCount And realAttachmentsCount > 0 Then
                m_violatedConditions(ConditionEnum.HasNumberOfAttachments) = True
                Dim i As Integer
                For i = 0 To realAttachmentsCount - 1
                    Dim myRDOAttachment As Redemption.RDOAttachment = myRealAttachments.Item(i)
                    Dim attachmentName As String = myRDOAttachment.FileName

                    m_violationDetails.AttachmentsInViolation.Add(attachmentName)
                    myRDOAttachment = Nothing
                Next
            End If
        ElseIf Me.m_hasAttachmentMatchType = AttachmentCountMatchType.EqualTo Then
            If realAttachmentsCount = Me.m_hasNumberOfAttachmentsCount Then
                m_violatedConditions(ConditionEnum.HasNumberOfAttachments) = True
                Dim i As Integer
                For i = 0 To realAttachmentsCount - 1
                    Dim myRDOAttachment As Redemption.RDOAttachment = myRealAttachments.Item(i)
                    Dim attachmentName As String = myRDOAttachment.FileName

                    m_violationDetails.AttachmentsInViolation.Add(attachmentName)
                    myRDOAttachment = Nothing
                Next
            End If

        Else ' AttachmentCountMatchType.LessThanOrEqualTo
            ' LessThanOrEqualTo also fires when there are no attachments at all: a threshold of 2
            ' with 0 attachments is a violation.
            If realAttachmentsCount <= Me.m_hasNumberOfAttachmentsCount Then
                m_violatedConditions(ConditionEnum.HasNumberOfAttachments) = True
                Dim i As Integer
                For i = 0 To realAttachmentsCount - 1
                    Dim myRDOAttachment As Redemption.RDOAttachment = myRealAttachments.Item(i)
                    Dim attachmentName As String = myRDOAttachment.FileName

                    m_violationDetails.AttachmentsInViolation.Add(attachmentName)
                    myRDOAttachment = Nothing
                Next
            End If

        End If

        ' With PullFilenamesFromLinksWanted on, a body that matches the trigger keyword violates
        ' the condition even without an attachment, whatever the count test decided. The file
        ' names found in the body are listed.
        Dim filenameLinkOmissionWanted As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "PullFilenamesFromLinksWanted", "False"))
        If filenameLinkOmissionWanted Then
            Dim emailBody As String = myRDOMail.Body
            ' Same body fallback as in CheckBodyContains.
            If emailBody = "" Then
                If myRDOMail.BodyFormat = OlBodyFormat.olFormatPlain Then
                    emailBody = myRDOMail.Body
                ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatRichText Then
                    emailBody = myRDOMail.RTFBody
                ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatHTML Then
                    emailBody = myRDOMail.HTMLBody
                End If
            End If
            ' The trigger keyword comes from the settings and is compared against the whole body
            ' with YSUtil_Compare.
            Dim filenameKeywordTrigger As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "PullFilenamesFromLinksKeyword", "*Secured by Accellion*")
            Dim compareResult As Integer = YSUtil_Compare(emailBody, filenameKeywordTrigger)
            If compareResult Then 'i.e. match
                'Yes here is a violation on this rule even though there technically is no attachment
                m_violatedConditions(ConditionEnum.HasNumberOfAttachments) = True
                'There will be as many extra filenames in m_violationdetails as attachments, because
                'the filenames will not be displayed.  Just the SS filename and Attachments.  At least
                'this is the initial take on it.  11/3/2023
                FetchFilenamesFromBody(emailBody)
            End If
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckNumberOfAttachments")

    End Function

    ''' <summary>
    ''' A reply is recognized only by a subject that begins with 'RE:' in any case. 'Re: plans'
    ''' counts; 'Fwd: Re: plans' and ' RE: x' with a leading space do not.
    ''' </summary>
    Private Function CheckSendingReplies(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckSendingReplies = False

        Dim subject As String = myRDOMail.Subject
        If subject.StartsWith("RE:", StringComparison.InvariantCultureIgnoreCase) Then
            m_violatedConditions(ConditionEnum.SendingReplies) = True
            Globals.WriteToLog("CheckSendingReplies", "Violation: Sending a reply: True; Subject: " & subject, False)
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckSendingReplies")

    End Function

    ''' <summary>
    ''' Reads the recipients of every item in the default Sent Items folder into a lowercased list,
    ''' then flags each current recipient whose lowercased SMTP address is not in that list. Each
    ''' lookup is linear, so the cost grows with the number of sent items times their recipients.
    ''' With an empty Sent Items folder, every recipient is new. Lists are not expanded here; a list
    ''' counts by its own address.
    ''' </summary>
    Private Function CheckSendingToNewRecipient(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckSendingToNewRecipient = False

        ' A recipient is new when no mail in Sent Items went to its address; each new address is
        ' listed like the AnySend addresses.
        Dim sentAddresses As New List(Of String)
        Dim sentItems As Redemption.RDOItems = myRDOMail.Session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderSentMail).Items
        For i As Integer = 1 To sentItems.Count
            Dim sentRecipients As Redemption.RDORecipients = sentItems.Item(i).Recipients
            For k As Integer = 1 To sentRecipients.Count
                sentAddresses.Add(sentRecipients.Item(k).SMTPAddress.ToLower)
            Next k
        Next i
        Dim myRDORecipients As Redemption.RDORecipients = myRDOMail.Recipients
        For i As Integer = 1 To myRDORecipients.Count
            ' The address is added to the details as stored; only the comparison is lowercased.
            Dim address As String = myRDORecipients.Item(i).SMTPAddress
            If Not sentAddresses.Contains(address.ToLower) Then
                m_violatedConditions(ConditionEnum.SendingToNewRecipient) = True
                m_violationDetails.HavingDomainsInViolation.Add(address)
                Globals.WriteToLog("CheckSendingToNewRecipient", "Violation: new recipient " & address, False)
            End If
        Next i

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckSendingToNewRecipient")

    End Function


    ''' <summary>
    ''' Takes the mail only to match the other checks' signature; the result does not depend on it.
    ''' </summary>
    Private Function CheckUserDefinedPrompt(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckUserDefinedPrompt = False

        ' The rule's own prompt is wanted on every send, so the condition always holds.
        m_violatedConditions(ConditionEnum.UserDefinedPrompt) = True

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckUserDefinedPrompt")

    End Function

    ''' <summary>
    ''' Counts reply headers in the body and sets NumberOfReplies according to the two thresholds,
    ''' then runs a second phrase pass over the body for BodyContains. The body is read with the
    ''' same fallback as in CheckBodyContains.
    ''' </summary>
    Private Function CheckReplyCounts(myRDOMail As Redemption.RDOMail) As Boolean

        On Error GoTo ErrorHandler

        CheckReplyCounts = False

        Dim index As Integer
        Dim resultX As Integer

        Dim thePhrase As String
        Dim emailBody As String
        Dim j As Integer = 4

        emailBody = myRDOMail.Body
        If emailBody = "" Then
            If myRDOMail.BodyFormat = OlBodyFormat.olFormatPlain Then
                emailBody = myRDOMail.Body
            ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatRichText Then
                emailBody = myRDOMail.RTFBody
            ElseIf myRDOMail.BodyFormat = OlBodyFormat.olFormatHTML Then
                emailBody = myRDOMail.HTMLBody
            End If
        End If

        Globals.WriteToLog("CheckReplyCounts", "Looking at email body '" & emailBody & "'", False)


        'This code goes through the low and high threshold values as stored in config
        ' and retreives all strings from email with matches
        ' Then the filter count is compared to the values of the thresholds and state variables set,
        ' notifiying to save when necessary.

        Dim matchCount As Integer = 0
        ' ReplyCountFromList holds the header phrases to count, separated by '; ', with 'From:' as
        ' the default.
        Dim searchFilter As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "ReplyCountFromList", "From:")
        Dim myKeywordsObj As New CKeywords
        myKeywordsObj.KeywordListDelimiter = "; "
        myKeywordsObj.KeywordList = searchFilter
        For index = 0 To myKeywordsObj.PhraseCount - 1
            thePhrase = myKeywordsObj.PhraseItem(index)
            ' Without Singleline, '.*phrase.*' cannot cross a line break, and the greedy match
            ' takes up the rest of the line. The count is therefore the number of lines that
            ' contain the phrase, ignoring case; for example, three quoted 'From:' lines give 3.
            ' The phrase is inserted unescaped, so any regex characters in it keep their meaning.
            Dim pattern As String = ".*" & thePhrase & ".*"
            Dim patternRegex As New Regex(pattern, RegexOptions.IgnoreCase)
            Dim myMatches As System.Text.RegularExpressions.MatchCollection = patternRegex.Matches(emailBody)
            ' The counts for all phrases are added together.
            matchCount = matchCount + myMatches.Count
            patternRegex = Nothing
        Next

        Globals.WriteToLog("FindRegularExpressionMatch", "Found " & CStr(matchCount) & " matches", False)

        ' Example with a low threshold of 2 and a high threshold of 5: 6 matches record the high
        ' count, 3 record the low count, and 2 record nothing.
        If matchCount > m_replyCountsHighThreshold Then
            m_violatedConditions(ConditionEnum.NumberOfReplies) = True
            m_violationDetails.NumberOfRepliesHighThresholdViolationCount = matchCount
        ElseIf matchCount > m_replyCountsLowThreshold Then
            m_violatedConditions(ConditionEnum.NumberOfReplies) = True
            m_violationDetails.NumberOfRepliesLowThresholdViolationCount = matchCount
        End If

        ' A regex BodyContains value is applied here as well, through the shared regex path.
        If m_bodyContains.StartsWith("RegExp:[") Then

            j = 8
            FindRegularExpressionMatch(emailBody, m_bodyContains, ConditionEnum.BodyContains)
        ElseIf m_bodyContainsType <> "Does Not Contain" And m_bodyContainsType <> "does not contain" Then
            j = 12


            Dim matchTypeWanted As String
            ' This body pass uses the global MatchTypeWanted setting rather than BodyContainsType,
            ' and stops at the first matching phrase. It sets the BodyContains bit, which only
            ' affects the verdict when BodyContains is wanted. A "does not contain" rule is left to
            ' CheckBodyContains, as a found phrase is no violation there.
            matchTypeWanted = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "MatchTypeWanted", "Wildcard Match")

            myKeywordsObj = New CKeywords
            myKeywordsObj.KeywordListDelimiter = "; "
            myKeywordsObj.KeywordList = m_bodyContains
            For index = 0 To myKeywordsObj.PhraseCount - 1
                thePhrase = myKeywordsObj.PhraseItem(index)
                If matchTypeWanted = "Contains" Then
                    Globals.WriteToLog("CheckBodyContains", "Checking if body contains '" & thePhrase & "'", False)
                    resultX = InStr(emailBody, thePhrase, CompareMethod.Text)      'Case insensitive search
                Else
                    Globals.WriteToLog("CheckBodyContains", "Comparing body with '" & thePhrase & "'", False)
                    resultX = YSUtil_Compare(emailBody, thePhrase)
                End If

                If resultX Then 'i.e they match
                    m_violatedConditions(ConditionEnum.BodyContains) = True
                    m_violationDetails.BodyText.Add(thePhrase.Replace("*", ""))
                    Globals.WriteToLog("CheckBodyContains", "Violation: Matched Body text: " & thePhrase, False)
                    Exit For
                End If
            Next index
            myKeywordsObj = Nothing
        End If

        Return True

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & j & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.CheckReplyCounts")

    End Function

    ''' <summary>
    ''' Shared regex path for every 'RegExp:[...]' setting. The wrapper is removed, so
    ''' 'RegExp:[^secret]' becomes '^secret'. A match sets the given condition's bit and adds one
    ''' details entry per match: the matched text for subject and body, the whole name for
    ''' attachment names, and violationHint for the two domain rules. Callers read the outcome from
    ''' the bits; the return value is never set to True.
    ''' </summary>
    Private Function FindRegularExpressionMatch(findIn As String, pattern As String, inWhatCondition As ConditionEnum, Optional violationHint As String = "") As Boolean

        On Error GoTo ErrorHandler

        FindRegularExpressionMatch = False

        ' Empty input is only logged and cannot cause a violation; an empty pattern shows a
        ' message instead.
        If findIn <> "" Then

            If pattern <> "" Then

                ' Replace removes every 'RegExp:[' occurrence, and Substring then drops the last
                ' character, taking the value to end with ']'.
                Dim regEx As String = pattern.Replace("RegExp:[", "")
                regEx = regEx.Substring(0, regEx.Length - 1)
                Globals.WriteToLog("FindRegularExpressionMatch", "Regex: " & regEx, False)

                Dim doCaseSensitiveSearch As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "CaseSensitivityWanted", "False"))

                ' Create a regular expression.
                Dim patternRegex As Regex
                ' CaseSensitivityWanted selects between a case-sensitive and a case-insensitive
                ' IsMatch test.
                If doCaseSensitiveSearch Then
                    ' Perform a case sensitive search.
                    patternRegex = New Regex(regEx, RegexOptions.None)
                Else
                    ' Perform a case insensitive search.
                    patternRegex = New Regex(regEx, RegexOptions.IgnoreCase)
                End If

                Dim isMatch As Boolean = patternRegex.IsMatch(findIn)
                patternRegex = Nothing

                Globals.WriteToLog("FindRegularExpressionMatch", "FindIn: " & findIn & vbCrLf & "Regex: " & regEx & vbCrLf & "Found: " & isMatch, False)

                If isMatch Then
                    Dim j As Integer = 10
                    m_violatedConditions(inWhatCondition) = True
                    patternRegex = New Regex(regEx, RegexOptions.IgnoreCase)
                    Dim myCollection As MatchCollection = patternRegex.Matches(findIn)
                    patternRegex = Nothing
                    ' Each match in the collection adds its own entry, so text with three matches
                    ' adds three entries.
                    For matchIndex As Integer = 1 To myCollection.Count
                        Globals.WriteToLog("FindRegularExpressionMatch", "Matches found: " & myCollection.Count, False)
                        Dim thisMatchItem As Match = myCollection(matchIndex - 1)
                        If inWhatCondition = ConditionEnum.SubjectContains Then
                            m_violationDetails.SubjectText.Add(thisMatchItem.Value)
                            Globals.WriteToLog("FindRegularExpressionMatch", "Violation " & matchIndex & ": Matched Subject text: " & thisMatchItem.Value, False)
                        ElseIf inWhatCondition = ConditionEnum.BodyContains Then
                            m_violationDetails.BodyText.Add(thisMatchItem.Value)
                            Globals.WriteToLog("FindRegularExpressionMatch", "Violation: Matched Body text: " & thisMatchItem.Value, False)
                            ' With PullFilenamesFromLinksWanted on, file names are pulled from the
                            ' whole text once for each body match.
                            Dim isPullFilenamesFromLinksWanted As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "PullFilenamesFromLinksWanted", "False"))
                            If isPullFilenamesFromLinksWanted Then
                                FetchFilenamesFromBody(findIn)
                            End If
                        ElseIf inWhatCondition = ConditionEnum.AttachmentNameContains Then
                            m_violationDetails.AttachmentsInViolation.Add(findIn)
                            Globals.WriteToLog("CheckAttachmentNameContains", "Violation: Matched Attachment name: " & findIn, False)
                        ElseIf inWhatCondition = ConditionEnum.HavingDomains Then
                            Globals.WriteToLog("FindRegularExpressionMatch", "Violation: Matched HavingDomains text: " & thisMatchItem.Value, False)
                            Globals.WriteToLog("FindRegularExpressionMatch", "ViolationHint: " & violationHint, False)
                            m_violationDetails.HavingDomainsInViolation.Add(violationHint)
                        ElseIf inWhatCondition = ConditionEnum.NotHavingDomains Then
                            Globals.WriteToLog("FindRegularExpressionMatch", "Violation: Matched NotHavingDomains text: " & thisMatchItem.Value, False)
                            Globals.WriteToLog("FindRegularExpressionMatch", "ViolationHint: " & violationHint, False)
                            m_violationDetails.NotHavingDomainsInViolation.Add(violationHint)
                        End If
                        thisMatchItem = Nothing
                    Next
                End If

            Else
                Dim myMsg As String = "Error occurred.  Reason: No pattern specified."
                YSUtil_MsgBox(myMsg, MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")
            End If
        Else
            Globals.WriteToLog("FindRegularExpressionMatch", "Nothing to compare", False)
        End If


        Exit Function

ErrorHandler:
        Dim myErrorMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(myErrorMsg, MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Finds file names written in the text using the Pattern setting and adds each one to
    ''' AttachmentsInViolation. With the default pattern, a body line 'File: report.pdf' gives the
    ''' match 'File: report.pdf', which becomes 'report.pdf' once the prefix is removed and the text
    ''' trimmed. Matches without a dot are dropped.
    ''' </summary>
    Private Function FetchFilenamesFromBody(findIn As String) As Boolean

        On Error GoTo ErrorHandler

        FetchFilenamesFromBody = False

        If findIn <> "" Then

            ' Default pattern: 'File: ', then a run of letters, digits, spaces and the listed
            ' punctuation, a dot, and an alphanumeric extension.
            Dim regEx As String = GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "Pattern", "(File: [\\/\$\(\)\+\^\$\[\]a-zA-Z 0-9-_=&%#@!~`',;]+\.[a-zA-Z0-9]+)")
            Globals.WriteToLog("FetchFilenamesFromBody", "Regex: " & regEx, False)

            Dim doCaseSensitiveSearch As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle, "SafeguardSend", "CaseSensitivityWanted", "False"))

            ' Create a regular expression.
            Dim patternRegex As Regex
            ' Multiline is set in both cases, so anchors in a custom pattern apply to each line of
            ' the body.
            If doCaseSensitiveSearch Then
                ' Perform a case sensitive search.
                patternRegex = New Regex(regEx, RegexOptions.Multiline)
            Else
                ' Perform a case insensitive search.
                patternRegex = New Regex(regEx, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            End If

            Dim isMatch As Boolean = patternRegex.IsMatch(findIn)
            patternRegex = Nothing

            Globals.WriteToLog("FetchFilenamesFromBody", "FindIn: " & findIn & vbCrLf & "Regex: " & regEx & vbCrLf & "Found: " & isMatch, False)

            If isMatch Then
                Dim j As Integer = 10
                patternRegex = New Regex(regEx, RegexOptions.IgnoreCase)
                Dim myCollection As MatchCollection = patternRegex.Matches(findIn)
                patternRegex = Nothing
                For matchIndex As Integer = 1 To myCollection.Count
                    Dim thisMatchItem As Match = myCollection(matchIndex - 1)
                    Globals.WriteToLog("FetchFilenamesFromBody", "Found raw filename: " & thisMatchItem.Value, False)
                    Dim fileNameMatch As String = thisMatchItem.Value
                    fileNameMatch = fileNameMatch.Replace("File: ", "")
                    fileNameMatch = fileNameMatch.Trim()

                    'Disallow filename without extensions from being displayed
                    If fileNameMatch.Contains(".") = True Then
                        Globals.WriteToLog("FetchFilenamesFromBody", "Adding valid filename: " & fileNameMatch, False)
                        m_violationDetails.AttachmentsInViolation.Add(fileNameMatch)
                    End If

                    thisMatchItem = Nothing
                Next
            End If

        Else
            Globals.WriteToLog("FetchFilenamesFromBody", "Nothing to compare", False)
        End If


        Exit Function

ErrorHandler:
        Dim myErrorMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(myErrorMsg, MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Returns the MD5 digest of the string's UTF-16 little-endian bytes as 32 uppercase hex
    ''' characters, two for each byte; the byte 171 is written 'ab' and then uppercased to 'AB'.
    ''' This class uses it as the key for distribution-list cache entries. On an error it shows a
    ''' message and returns Nothing.
    ''' </summary>
    Public Function GetHash(ByVal theInput As String) As String
        On Error GoTo ErrorHandler
        ' step 1, calculate MD5 hash from input
        Dim hash As New Org.BouncyCastle.Crypto.Digests.MD5Digest

        Dim inputBuffer As Byte() = System.Text.Encoding.Unicode.GetBytes(theInput)
        hash.BlockUpdate(inputBuffer, 0, inputBuffer.Length)
        ' GetDigestSize gives the digest length, which is 16 bytes for MD5.
        Dim checksum As Byte() = New Byte(hash.GetDigestSize() - 1) {}
        hash.DoFinal(checksum, 0)


        ' step 2, convert byte array to hex string
        Dim sb As New System.Text.StringBuilder()
        For i As Integer = 0 To checksum.Length - 1
            sb.Append(checksum(i).ToString("x2"))
        Next

        Return sb.ToString().ToUpper

        Exit Function
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.GetHash")
    End Function


    ''' <summary>
    ''' Moves the bar one step per tick and wraps from 100 back to 1, so the 101st tick shows 1. A
    ''' negative count, set at teardown, stops the updates.
    ''' </summary>
    Private Sub m_timer_TimerTick() Handles m_timer.TimerTick

        On Error GoTo ErrorHandler

        If m_timerCount >= 0 Then
            m_timerCount += 1
            If m_timerCount > 100 Then
                m_timerCount = 1
            End If
            If Not m_frmPleaseWait Is Nothing Then
                m_frmPleaseWait.ProgressBar1.Value = m_timerCount
                m_frmPleaseWait.ProgressBar1.Refresh()
                m_frmPleaseWait.Refresh()
            End If
        End If

        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Conditions.TimerTick")

    End Sub

    ''' <summary>
    ''' Shows the file name the scan manager reports. The timer's value is copied to the bar only
    ''' when it lies in the bar's range of 1 to 100, so the count of 0 before the first tick is
    ''' skipped. Errors are cleared here, so a display failure does not reach the scan.
    ''' </summary>
    Private Sub m_scanManager_Progress(workingOnFilename As String) Handles m_scanManager.Progress
        On Error Resume Next
        If Not m_frmPleaseWait Is Nothing Then
            m_frmPleaseWait.lblScanning.Text = "Working on " & workingOnFilename
            If (m_timerCount >= 1) AndAlso (m_timerCount <= 100) Then
                m_frmPleaseWait.ProgressBar1.Value = m_timerCount
            End If
            m_frmPleaseWait.ProgressBar1.Refresh()
            m_frmPleaseWait.Refresh()
        End If
        Err.Clear()
    End Sub

End Class
End Namespace
