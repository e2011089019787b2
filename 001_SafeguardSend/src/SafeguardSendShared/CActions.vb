' Holds the configured actions of one rule and applies them to an outgoing Outlook message, using
' both the Outlook object model and Redemption objects. The caller fills the properties and then
' calls PerformActions, which may show a prompt through DisplayPrompt, built from the lists in a
' CViolationDetails. If sending is still allowed, it then adds CC/BCC recipients, changes the
' subject or body, presses a configured ribbon button and may block the message, saving the item
' when a change was made. The grid prompt can remove recipients and attachments the user
' unchecked, through the recipient and attachment helpers further down. Behaviour flags and texts
' come from registry settings read with GetSetting under the application title and the
' "SafeguardSend" section.
Imports Redemption
Imports System.Collections.ObjectModel
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace SafeguardSendShared
''' <summary>
''' The fields hold one rule's configuration. The action methods change only two of them:
''' m_cancelWanted, set by DisplayPrompt, and m_olApp, filled by InvokeShareFileEncryption.
''' </summary>
Public Class CActions
    ''' <summary>
    ''' Defaults to True, so a new instance prompts before sending unless the caller turns this off.
    ''' </summary>
    Private m_displayPromptWanted As Boolean = True
    Private m_displayPromptText As String = ""
    Private m_displayPromptTitle As String = ""
    ''' <summary>
    ''' A MsgBoxStyle button set. The Standard style combines it with m_displayButtonDefault using
    ''' Or, and the form-based styles get both values as they are.
    ''' </summary>
    Private m_displayButtons As MsgBoxStyle = MsgBoxStyle.YesNo
    Private m_displayButtonDefault As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    ''' <summary>
    ''' Compared exactly and case-sensitively against "Standard", "Simple", "Grid", "Basic", "HTML"
    ''' and "XML". With any other value and a prompt wanted, DisplayPrompt shows nothing and returns
    ''' False, so the message is not allowed to send.
    ''' </summary>
    Private m_displayStyleWanted As String = ""
    ''' <summary>
    ''' Passed through unchanged to the grid form; nothing in this class reads it otherwise.
    ''' </summary>
    Private m_displayGridStyleWanted As String = "Any Offending Values"
    Private m_displayHTMLPromptFile As String = ""
    ''' <summary>
    ''' Has no setter. DisplayPrompt resets it to False before each prompt, and only the Standard
    ''' style can leave it True, when the user picks Cancel.
    ''' </summary>
    Private m_cancelWanted As Boolean
    Private m_ccbccWanted As Boolean = False
    ''' <summary>
    ''' Defaults to BCC. AsText describes any other value as CC, and CCIt assigns the value to each
    ''' added recipient's Type.
    ''' </summary>
    Private m_ccbcc As rdoMailRecipientType = rdoMailRecipientType.olBCC
    ''' <summary>
    ''' A semicolon-separated list that CCIt splits; a single trailing semicolon is tolerated.
    ''' </summary>
    Private m_ccbccRecipients As String = ""
    Private m_addTextToSubjectWanted As Boolean = False
    Private m_addTextToSubject As String = ""
    ''' <summary>
    ''' AddSubjectText knows "Prepend" and "Append" and treats every other value as a substitution,
    ''' while AsText describes unknown values as "Unknown Subject Alteration".
    ''' </summary>
    Private m_addTextToSubjectStyle As String = ""
    Private m_addTextToBodyWanted As Boolean = False
    Private m_addTextToBody As String = ""
    ''' <summary>
    ''' Passed as is to CInspectorText.InsertText; AsText knows only "Top" and "Bottom".
    ''' </summary>
    Private m_addTextToBodyStyle As String = ""
    Private m_shareFileWanted As Boolean = False
    ''' <summary>
    ''' Compared exactly with each ribbon control's Name in InvokeShareFileEncryption.
    ''' </summary>
    Private m_shareFileButtonText As String = ""
    ''' <summary>
    ''' Taken from the first item that InvokeShareFileEncryption handles and kept for the life of
    ''' the instance.
    ''' </summary>
    Private m_olApp As Outlook.Application
    ''' <summary>
    ''' Overrides a Yes from the prompt and every earlier action: PerformActions returns False
    ''' whenever this is set and the prompt did not already refuse.
    ''' </summary>
    Private m_stopMessageWanted As Boolean = False

    Public Property DisplayPromptWanted() As Boolean
        Get
            DisplayPromptWanted = m_displayPromptWanted
        End Get
        Set(Value As Boolean)
            m_displayPromptWanted = Value
        End Set
    End Property
    Public Property DisplayPromptTitle() As String
        Get
            DisplayPromptTitle = m_displayPromptTitle
        End Get
        Set(Value As String)
            m_displayPromptTitle = Value
        End Set
    End Property
    Public Property DisplayPromptText() As String
        Get
            DisplayPromptText = m_displayPromptText
        End Get
        Set(Value As String)
            m_displayPromptText = Value
        End Set
    End Property
    Public Property DisplayButtons() As MsgBoxStyle
        Get
            DisplayButtons = m_displayButtons
        End Get
        Set(Value As MsgBoxStyle)
            m_displayButtons = Value
        End Set
    End Property
    Public Property DisplayButtonDefault() As MsgBoxStyle
        Get
            DisplayButtonDefault = m_displayButtonDefault
        End Get
        Set(Value As MsgBoxStyle)
            m_displayButtonDefault = Value
        End Set
    End Property
    Public Property DisplayStyleWanted() As String
        Get
            DisplayStyleWanted = m_displayStyleWanted
        End Get
        Set(Value As String)
            m_displayStyleWanted = Value
        End Set
    End Property
    Public Property DisplayGridStyleWanted() As String
        Get
            DisplayGridStyleWanted = m_displayGridStyleWanted
        End Get
        Set(Value As String)
            m_displayGridStyleWanted = Value
        End Set
    End Property
    Public Property DisplayHTMLPromptFile() As String
        Get
            DisplayHTMLPromptFile = m_displayHTMLPromptFile
        End Get
        Set(Value As String)
            m_displayHTMLPromptFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Meaningful only after PerformActions has run a prompt; it tells the caller to cancel rather
    ''' than just not send.
    ''' </summary>
    Public ReadOnly Property CancelWanted() As Boolean
        Get
            CancelWanted = m_cancelWanted
        End Get
    End Property
    Public Property CCBCCWanted() As Boolean
        Get
            CCBCCWanted = m_ccbccWanted
        End Get
        Set(Value As Boolean)
            m_ccbccWanted = Value
        End Set
    End Property
    Public Property CCBCC() As rdoMailRecipientType
        Get
            CCBCC = m_ccbcc
        End Get
        Set(Value As rdoMailRecipientType)
            m_ccbcc = Value
        End Set
    End Property
    Public Property CCBCCRecipients() As String
        Get
            CCBCCRecipients = m_ccbccRecipients
        End Get
        Set(Value As String)
            m_ccbccRecipients = Value
        End Set
    End Property
    Public Property AddTextToSubjectWanted() As Boolean
        Get
            AddTextToSubjectWanted = m_addTextToSubjectWanted
        End Get
        Set(Value As Boolean)
            m_addTextToSubjectWanted = Value
        End Set
    End Property
    Public Property AddTextToSubject() As String
        Get
            AddTextToSubject = m_addTextToSubject
        End Get
        Set(Value As String)
            m_addTextToSubject = Value
        End Set
    End Property
    Public Property AddTextToSubjectStyle() As String
        Get
            AddTextToSubjectStyle = m_addTextToSubjectStyle
        End Get
        Set(Value As String)
            m_addTextToSubjectStyle = Value
        End Set
    End Property
    Public Property AddTextToBodyWanted() As Boolean
        Get
            AddTextToBodyWanted = m_addTextToBodyWanted
        End Get
        Set(Value As Boolean)
            m_addTextToBodyWanted = Value
        End Set
    End Property
    Public Property AddTextToBody() As String
        Get
            AddTextToBody = m_addTextToBody
        End Get
        Set(Value As String)
            m_addTextToBody = Value
        End Set
    End Property
    Public Property AddTextToBodyStyle() As String
        Get
            AddTextToBodyStyle = m_addTextToBodyStyle
        End Get
        Set(Value As String)
            m_addTextToBodyStyle = Value
        End Set
    End Property
    Public Property ShareFileWanted() As Boolean
        Get
            ShareFileWanted = m_shareFileWanted
        End Get
        Set(Value As Boolean)
            m_shareFileWanted = Value
        End Set
    End Property
    Public Property ShareFileButtonText() As String
        Get
            ShareFileButtonText = m_shareFileButtonText
        End Get
        Set(Value As String)
            m_shareFileButtonText = Value
        End Set
    End Property

    Public Property StopMessageWanted() As Boolean
        Get
            StopMessageWanted = m_stopMessageWanted
        End Get
        Set(Value As Boolean)
            m_stopMessageWanted = Value
        End Set
    End Property

    Public Function AsText() As String
        ' Returns a text describing what the rule does when executed
        On Error GoTo HandleError
        Dim sMsg As String = ""
        Dim sDescription As String = ""

        ' Prompt wanted?
        If (m_displayPromptWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            ' The style strings here must match the ones DisplayPrompt tests, or the description
            ' and the behaviour disagree.
            If (m_displayStyleWanted = "Standard") Then
                sDescription = sDescription & "Display a standard Windows prompt"
            ElseIf (m_displayStyleWanted = "Simple") Then
                sDescription = sDescription & "Display a simple prompt"
            ElseIf (m_displayStyleWanted = "Grid") Then
                sDescription = sDescription & "Display a grid prompt"
            ElseIf (m_displayStyleWanted = "Basic") Then
                sDescription = sDescription & "Display a basic prompt"
            ElseIf (m_displayStyleWanted = "HTML") Then
                sDescription = sDescription & "Display an HTML based prompt"
            ElseIf (m_displayStyleWanted = "XML") Then
                sDescription = sDescription & "Display an XML based prompt"
            Else
                sDescription = sDescription & "Unknown Display Prompt"
            End If
        End If

        ' CC / BCC?
        If (m_ccbccWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            ' Only olBCC counts as BCC; every other recipient type is described as CC.
            If (m_ccbcc = rdoMailRecipientType.olBCC) Then
                sDescription = sDescription & "BCC these recipients: " & m_ccbccRecipients
            Else
                sDescription = sDescription & "CC these recipients: " & m_ccbccRecipients
            End If
        End If

        ' Add text to subject?
        If (m_addTextToSubjectWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            If (m_addTextToSubjectStyle = "Prepend") Then
                sDescription = sDescription & "Prepend this text to the subject: " & m_addTextToSubject
            ElseIf (m_addTextToSubjectStyle = "Append") Then
                sDescription = sDescription & "Append this text to the subject: " & m_addTextToSubject
            ElseIf (m_addTextToSubjectStyle = "Substitute") Then
                sDescription = sDescription & "Substitute the subject with this text: " & m_addTextToSubject
            Else
                sDescription = sDescription & "Unknown Subject Alteration"
            End If
        End If

        ' Add text to body?
        If (m_addTextToBodyWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            If (m_addTextToBodyStyle = "Top") Then
                sDescription = sDescription & "Add this text at the top of the email body: " & m_addTextToBody
            ElseIf (m_addTextToBodyStyle = "Bottom") Then
                sDescription = sDescription & "Add this text to the bottom of the email body: " & m_addTextToBody
            Else
                sDescription = sDescription & "Unknown Email Body Alteration"
            End If
        End If

        ' Invoke ShareFile encryption?
        If (m_shareFileWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            sDescription = sDescription & "Invoke ShareFile encryption on the email and/or any attachments"
        End If

        ' Stop the message wanted?
        If (m_stopMessageWanted) Then
            If (sDescription <> "") Then sDescription = sDescription & " and "
            sDescription = sDescription & "Do not allow the message to be sent"
        End If

        AsText = sDescription
        Exit Function

' On any error the user sees a message box and the function returns sMsg, which is still the empty
' string.
HandleError:
        Dim sModuleName As String = "SafeguardSend.Actions.AsText"
        Dim sErrorMsg As String
        sErrorMsg = "Error occurred.  Reason: " & Err.Description
        ElnetoShared.CYSUtil.YSUtil_MsgBox(sErrorMsg, MsgBoxResult.Ok, sModuleName)
        AsText = sMsg
        Exit Function
    End Function
    ''' <summary>
    ''' Runs the actions in a fixed order: prompt, CC/BCC, subject, body, ribbon button, stop. It
    ''' returns whether the message may be sent. promptWasDisplayed is set to True only when a
    ''' prompt is configured and is otherwise left as the caller passed it, so the caller must
    ''' initialise it.
    ''' </summary>
    Public Function PerformActions(ByVal myRDOMail As RDOMail, ByVal violationDetails As CViolationDetails,
                                                    ByVal olItem As Object, ByRef promptWasDisplayed As Boolean) As Boolean
        Dim bSaveWanted As Boolean
        On Error GoTo HandleError
        Dim bRC As Boolean = True
        Dim allowedToSend As Boolean = True
        Dim bRCLocal As Boolean

        ' Prompt wanted
        SharedGlobals.WriteToLog("PerformActions", "Display prompt wanted: " & m_displayPromptWanted, False)
        If (m_displayPromptWanted) Then
            ' Set before the prompt runs, so it is already True even if DisplayPrompt then fails
            ' and returns through its error handler.
            promptWasDisplayed = True
            allowedToSend = DisplayPrompt(myRDOMail, violationDetails, olItem)
        End If

        ' When the prompt refuses, no later action runs and the method returns False without
        ' touching the item.
        If (allowedToSend) Then
            ' CC/BCC wanted?
            SharedGlobals.WriteToLog("PerformActions", "Add CC/BCC wanted: " & m_ccbccWanted, False)
            If (m_ccbccWanted) Then
                allowedToSend = True
                bRCLocal = CCIt(olItem)
                ' A save is requested only when an editing step reports success; a failed step
                ' does not cancel a save requested by an earlier one.
                If bRCLocal Then bSaveWanted = True
            End If

            ' Add text to subject wanted?
            SharedGlobals.WriteToLog("PerformActions", "Add to subject wanted: " & m_addTextToSubjectWanted, False)
            If (m_addTextToSubjectWanted) Then
                allowedToSend = True
                bRCLocal = AddSubjectText(olItem, violationDetails)
                If bRCLocal Then bSaveWanted = True
            End If

            ' Add text to body wanted?
            SharedGlobals.WriteToLog("PerformActions", "Add text to body wanted: " & m_addTextToBodyWanted, False)
            If (m_addTextToBodyWanted) Then
                allowedToSend = True
                bRCLocal = AddBodyText(myRDOMail, violationDetails)
                If bRCLocal Then bSaveWanted = True
            End If

            ' Invoke ShareFile encryption wanted
            SharedGlobals.WriteToLog("PerformActions", "Invoke ShareFile Encryption wanted: " & m_shareFileWanted, False)
            If (m_shareFileWanted) Then
                allowedToSend = True
                ' Clears any save requested by the earlier steps. After the ribbon button has run,
                ' this method does not save the item even if the recipients, subject or body were
                ' changed above.
                bSaveWanted = False
                InvokeShareFileEncryption(olItem)
            End If

            ' Stop the message wanted
            SharedGlobals.WriteToLog("PerformActions", "Stop message wanted: " & m_stopMessageWanted, False)
            If (m_stopMessageWanted) Then
                ' Stopping also blocks the Save below, because the save needs allowedToSend to be
                ' True.
                allowedToSend = False
            End If

            SharedGlobals.WriteToLog("PerformActions", "Allow sending, save wanted: " & CStr(allowedToSend) & ", " & CStr(bSaveWanted), False)

            ' Both flags must hold: for example, after a successful CC with no stop and no button,
            ' the item is saved and True is returned.
            If (allowedToSend And bSaveWanted) Then olItem.Save()
        End If

        PerformActions = allowedToSend
        Exit Function

' On an error this returns bRC, which is True, so the caller treats the message as allowed to
' send.
HandleError:
        Dim sModuleName As String = "SafeguardSend.Actions.PerformActions"
        Dim sErrorMsg As String
        sErrorMsg = "Error occurred.  Reason: " & Err.Description
        ElnetoShared.CYSUtil.YSUtil_MsgBox(sErrorMsg, MsgBoxResult.Ok, sModuleName)
        PerformActions = bRC
        Exit Function
    End Function

    ''' <summary>
    ''' Builds token lists from the violation details and substitutes them into DisplayPromptText.
    ''' It then shows the prompt style named by m_displayStyleWanted and returns True only when the
    ''' user answers Ok or Yes. Some styles also get the raw lists as collections, for a per-item
    ''' display.
    ''' </summary>
    Private Function DisplayPrompt(ByVal myRDOMail As RDOMail, ByVal violationDetails As CViolationDetails, ByVal olItem As Object) As Boolean
        ' Displays the prompt set up by the user.
        ' Returns true if the item may be sent after prompting.
        On Error GoTo HandleError
        Dim bRC As Boolean = True
        Dim bAllowedToSend As Boolean = False
        Dim frmSPrompt As frmSimpleYesNoPrompt
        Dim frmBPrompt As frmBasicWarningPrompt
        Dim frmHPrompt As frmHTMLWarningPrompt
        Dim frmXPrompt As frmXMLWarningPrompt
        Dim sMessage As String
        Dim listOfEmailAddressesLAOnePerLine As String
        Dim listOfEmailAddressesLA As String
        Dim listOfEmailAddressesHV As Collection(Of String)
        Dim dateNow As String
        Dim timeNow As String
        Dim dateFormat As String
        Dim timeFormat As String
        Dim listOfDLsOnePerLine As String
        Dim listOfDLs As String
        Dim index As Integer
        Dim listOfAttachmentsOnePerLine As String
        Dim listOfAttachmentsLA As String
        Dim listOfAttachmentNames As Collection(Of String)
        Dim listOfSubjectTextsOnePerLine As String
        Dim listOfSubjectTextsLA As String
        Dim listOfSubjectTexts As Collection(Of String)
        Dim attachment As String
        Dim numberOfReplies As Integer
        Dim numberOfRepliesLow As Integer
        Dim numberOfRepliesText As String = ""
        Dim response As MsgBoxResult
        ' Read once per prompt. When True, each address is reduced to "@" plus the value from
        ' SharedGlobals.FetchDomain, so addresses that give the same domain collapse into one
        ' entry.
        Dim showDomainsOnly As Boolean = CBool(GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "ShowDomainsOnly", "False"))

        Dim windowCaption As String
        Dim style As MsgBoxStyle

        Dim myUC As Collection(Of String)
        Dim domain As String
        Dim domainNotInList As Collection(Of String)
        Dim fullDomainName As String

        listOfEmailAddressesLA = ""
        listOfEmailAddressesLAOnePerLine = ""
        listOfEmailAddressesHV = New Collection(Of String)
        listOfDLsOnePerLine = ""
        listOfDLs = ""
        listOfAttachmentNames = New Collection(Of String)
        listOfAttachmentsLA = ""
        listOfAttachmentsOnePerLine = ""
        listOfSubjectTexts = New Collection(Of String)
        listOfSubjectTextsLA = ""
        listOfSubjectTextsOnePerLine = ""
        numberOfReplies = 0 'high
        numberOfRepliesLow = 0 'low
        ' Each section gets a fresh duplicate-check set, so duplicates are dropped only within one
        ' section. The same entry in two sections appears twice in the text and in
        ' listOfEmailAddressesHV.
        myUC = New Collection(Of String)

        ' New External Domains
        domainNotInList = violationDetails.HavingDomainsInViolation
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                ' The separator is added by position, before the duplicate check decides whether
                ' the entry itself is added.
                If (index > 0) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & vbCrLf
                    listOfEmailAddressesLA = listOfEmailAddressesLA & "; "
                End If
                domain = domainNotInList.Item(index)
                If showDomainsOnly Then fullDomainName = "@" & SharedGlobals.FetchDomain(domain) Else fullDomainName = domain
                If IsUnique(fullDomainName, myUC) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & fullDomainName
                    listOfEmailAddressesLA = listOfEmailAddressesLA & fullDomainName
                    ' The collection for the forms is stored in lower case; RemoveUncheckedItems
                    ' later compares lower-cased recipient addresses against the grid's unchecked
                    ' entries.
                    listOfEmailAddressesHV.Add(fullDomainName.ToLower)
                End If
            Next
        End If
        myUC = Nothing

        ' Approved domains
        myUC = New Collection(Of String)
        domainNotInList = violationDetails.NotHavingDomainsInViolation
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & vbCrLf
                    listOfEmailAddressesLA = listOfEmailAddressesLA & "; "
                End If
                domain = domainNotInList.Item(index)
                If showDomainsOnly Then fullDomainName = "@" & SharedGlobals.FetchDomain(domain) Else fullDomainName = domain
                If IsUnique(fullDomainName, myUC) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & fullDomainName
                    listOfEmailAddressesLA = listOfEmailAddressesLA & fullDomainName
                    listOfEmailAddressesHV.Add(fullDomainName.ToLower)
                End If
            Next
        End If
        myUC = Nothing

        ' Offending domains
        myUC = New Collection(Of String)
        domainNotInList = violationDetails.SendingToOffendingDomains
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & vbCrLf
                    listOfEmailAddressesLA = listOfEmailAddressesLA & "; "
                End If
                domain = domainNotInList.Item(index)
                If showDomainsOnly Then fullDomainName = "@" & SharedGlobals.FetchDomain(domain) Else fullDomainName = domain
                If IsUnique(fullDomainName, myUC) Then
                    listOfEmailAddressesLAOnePerLine = listOfEmailAddressesLAOnePerLine & fullDomainName
                    listOfEmailAddressesLA = listOfEmailAddressesLA & fullDomainName
                    listOfEmailAddressesHV.Add(fullDomainName.ToLower)
                End If
            Next
        End If
        myUC = Nothing

        ' New DLs
        domainNotInList = violationDetails.SendingToDistributionListsInViolation
        ' Distribution lists go into their own tokens, with no duplicate check and no domain
        ' reduction.
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfDLsOnePerLine = listOfDLsOnePerLine & vbCrLf
                    listOfDLs = listOfDLs & "; "
                End If
                domain = domainNotInList.Item(index)
                listOfDLsOnePerLine = listOfDLsOnePerLine & domain
                listOfDLs = listOfDLs & domain
            Next
        End If

        ' Subject Text
        myUC = New Collection(Of String)
        ' Subject, body and from-address matches all feed the same keyword strings and collection,
        ' each source with its own duplicate check, so the %Keywords% tokens list them together.
        domainNotInList = violationDetails.SubjectText
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & vbCrLf
                    listOfSubjectTextsLA = listOfSubjectTextsLA & "; "
                End If
                fullDomainName = domainNotInList.Item(index)
                If IsUnique(fullDomainName, myUC) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & fullDomainName
                    listOfSubjectTextsLA = listOfSubjectTextsLA & fullDomainName
                    listOfSubjectTexts.Add(fullDomainName)
                End If
            Next
        End If
        myUC = Nothing

        ' Body Text
        myUC = New Collection(Of String)
        domainNotInList = violationDetails.BodyText
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & vbCrLf
                    listOfSubjectTextsLA = listOfSubjectTextsLA & "; "
                End If
                fullDomainName = domainNotInList.Item(index)
                If IsUnique(fullDomainName, myUC) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & fullDomainName
                    listOfSubjectTextsLA = listOfSubjectTextsLA & fullDomainName
                    listOfSubjectTexts.Add(fullDomainName)
                End If
            Next
        End If
        myUC = Nothing

        ' From Address Text
        myUC = New Collection(Of String)
        domainNotInList = violationDetails.FromAddressText
        If (domainNotInList.Count > 0) Then
            For index = 0 To domainNotInList.Count - 1
                If (index > 0) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & vbCrLf
                    listOfSubjectTextsLA = listOfSubjectTextsLA & "; "
                End If
                fullDomainName = domainNotInList.Item(index)
                If IsUnique(fullDomainName, myUC) Then
                    listOfSubjectTextsOnePerLine = listOfSubjectTextsOnePerLine & fullDomainName
                    listOfSubjectTextsLA = listOfSubjectTextsLA & fullDomainName
                    listOfSubjectTexts.Add(fullDomainName)
                End If
            Next
        End If
        myUC = Nothing

        ' Attachments
        myUC = New Collection(Of String)
        domainNotInList = violationDetails.AttachmentsInViolation
        If (domainNotInList.Count > 0) Then
            ' When on, the attachment named by FilterAttachmentName still appears in the text
            ' tokens but is left out of the collection given to the forms.
            Dim filterAttachmentWanted As Boolean = CBool(GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "FilterAttachmentWanted", "False"))
            For index = 0 To domainNotInList.Count - 1
                attachment = domainNotInList.Item(index)
                If IsUnique(attachment, myUC) Then
                    ' Unlike the address sections, the separator is added only after something has
                    ' been written, so skipped duplicates leave no stray separator.
                    If (listOfAttachmentsLA <> "") Then
                        listOfAttachmentsOnePerLine = listOfAttachmentsOnePerLine & vbCrLf
                        listOfAttachmentsLA = listOfAttachmentsLA & "; "
                    End If
                    listOfAttachmentsOnePerLine = listOfAttachmentsOnePerLine & attachment
                    listOfAttachmentsLA = listOfAttachmentsLA & attachment
                    If filterAttachmentWanted Then
                        Dim attachmentName As String = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "FilterAttachmentName", "")
                        If attachmentName <> attachment Then listOfAttachmentNames.Add(attachment)
                    Else
                        listOfAttachmentNames.Add(attachment)
                    End If
                End If
            Next
        End If
        myUC = Nothing

        numberOfRepliesText = ""
        numberOfReplies = violationDetails.NumberOfRepliesHighThresholdViolationCount
        numberOfRepliesLow = violationDetails.NumberOfRepliesLowThresholdViolationCount
        ' The high-threshold count takes precedence. Example: high 0 and low 3 gives the
        ' low-threshold text with %NumberOfReplies% replaced by "3". If both counts are 0, the
        ' text stays empty.
        If numberOfReplies > 0 Then
            numberOfRepliesText = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "ActionNumberOfRepliesHighThresholdText", "")
            numberOfRepliesText = numberOfRepliesText.Replace("%NumberOfReplies%", CStr(numberOfReplies))
            SharedGlobals.WriteToLog("DisplayPrompt", "NumberOfRepliesText (High): " & numberOfRepliesText, False)
        Else
            If numberOfRepliesLow > 0 Then
                numberOfRepliesText = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "ActionNumberOfRepliesLowThresholdText", "")
                numberOfRepliesText = numberOfRepliesText.Replace("%NumberOfReplies%", CStr(numberOfRepliesLow))
                SharedGlobals.WriteToLog("DisplayPrompt", "NumberOfRepliesText (Low): " & numberOfRepliesText, False)
            End If
        End If

        sMessage = DisplayPromptText
        ' The replacement order does not matter: the closing % keeps each short token, such as
        ' %EmailAddresses%, from matching inside its OnePerLine form.
        sMessage = sMessage.Replace("%EmailAddresses%", listOfEmailAddressesLA)
        sMessage = sMessage.Replace("%EmailAddressesOnePerLine%", listOfEmailAddressesLAOnePerLine)
        sMessage = sMessage.Replace("%DistributionLists%", listOfDLs)
        sMessage = sMessage.Replace("%DistributionListsOnePerLine%", listOfDLsOnePerLine)
        sMessage = sMessage.Replace("%AttachmentNames%", listOfAttachmentsLA)
        sMessage = sMessage.Replace("%AttachmentNamesOnePerLine%", listOfAttachmentsOnePerLine)

        sMessage = sMessage.Replace("%Keywords%", listOfSubjectTextsLA)
        sMessage = sMessage.Replace("%KeywordsOnePerLine%", listOfSubjectTextsOnePerLine)

        sMessage = sMessage.Replace("%NumberOfRecipients%", CStr(violationDetails.NumberOfRecipients))

        ' Both formats come from the registry and are applied with Format to the current time, as
        ' .NET date and time format strings.
        dateFormat = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "DateFormat", "MM/dd/yyyy")
        timeFormat = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "TimeFormat", "h:mm tt")
        dateNow = Format(Now, dateFormat)
        timeNow = Format(Now, timeFormat)

        sMessage = sMessage.Replace("%Date%", dateNow)
        sMessage = sMessage.Replace("%Time%", timeNow)
        SharedGlobals.WriteToLog("CActions.DisplayPrompt", "Display message: " & sMessage, False)

        ' Reset so that a value from an earlier call does not leak into this prompt.
        m_cancelWanted = False

        If (m_displayStyleWanted = "Standard") Then
            ' With Yes/No/Cancel buttons the result starts as "cancel" and is then overwritten by
            ' the answer. A response that matches none of Ok, Yes, No or Cancel keeps this preset.
            If (Me.m_displayButtons = MsgBoxStyle.YesNoCancel) Then
                bAllowedToSend = False
                m_cancelWanted = True
            End If

            ' For example, YesNo Or DefaultButton2 shows Yes and No with No as the default button.
            style = m_displayButtons Or m_displayButtonDefault
            windowCaption = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "WindowCaption", "Safeguard Send")
            response = MsgBox(sMessage, style, windowCaption)

            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                bAllowedToSend = True
                m_cancelWanted = False
            Else
                If (response = MsgBoxResult.No) Then
                    bAllowedToSend = False
                    m_cancelWanted = False
                ElseIf (response = MsgBoxResult.Cancel) Then
                    bAllowedToSend = False
                    m_cancelWanted = True
                End If
            End If
        ElseIf (m_displayStyleWanted = "Simple") Then
            frmSPrompt = New frmSimpleYesNoPrompt
            frmSPrompt.MessageText = sMessage
            frmSPrompt.DisplayButtons = m_displayButtons
            frmSPrompt.DisplayButtonDefault = m_displayButtonDefault
            ' ShowDialog returns a DialogResult, which is compared with MsgBoxResult values; the
            ' OK and Yes members of the two enums have equal numeric values, so the test works.
            response = frmSPrompt.ShowDialog

            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                bAllowedToSend = True
            End If

            frmSPrompt.Dispose()
            frmSPrompt = Nothing
        ElseIf (m_displayStyleWanted = "Grid") Then
            Dim frmGPrompt As frmGridWarningPrompt
            frmGPrompt = New frmGridWarningPrompt
            frmGPrompt.MessageText = sMessage
            frmGPrompt.TitleText = m_displayPromptTitle
            frmGPrompt.DisplayButtons = m_displayButtons
            frmGPrompt.DisplayButtonDefault = m_displayButtonDefault
            frmGPrompt.DisplayGridStyleWanted = m_displayGridStyleWanted
            frmGPrompt.ListOfExternalAddresses = listOfEmailAddressesHV
            frmGPrompt.ListOfAttachments = listOfAttachmentNames
            frmGPrompt.ListOfKeywords = listOfSubjectTexts

            ' The logo is placed to the left of the message. The label moves right by the logo's
            ' width and narrows by the same amount, so its right edge stays where it was.
            If CBool(GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "DisplayStyleGridLogo", "False")) Then
                frmGPrompt.PBLogo.Visible = True
                Dim labelLocationPt As Point
                labelLocationPt.X = frmGPrompt.lblConfirmationMessage.Location.X + frmGPrompt.PBLogo.Width
                labelLocationPt.Y = frmGPrompt.lblConfirmationMessage.Location.Y
                frmGPrompt.lblConfirmationMessage.Location = labelLocationPt
                frmGPrompt.lblConfirmationMessage.Width = frmGPrompt.lblConfirmationMessage.Width - frmGPrompt.PBLogo.Width
                Dim logoPath As String = GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "DisplayStyleGridLogoPath", "")
                frmGPrompt.PBLogo.ImageLocation = logoPath

            Else
                frmGPrompt.PBLogo.Visible = False
            End If

            ' For one specific licensed user name, the form icon is loaded from an image in the
            ' application's Images folder. Grid colour settings are also written to the registry
            ' before the dialog opens, with a background that depends on the prompt title.
            ' SaveSetting persists these values, so they stay in effect for later prompts as well.
            Dim vendorNameTorvavo As String = YSUtil_GetUserNameFromVolumeLicenses()
            Dim fileNameTorvavo As String
            Dim initialImageTorvavo As Bitmap
            Dim icoIconTorvavo As Icon
            If vendorNameTorvavo = "Torvavo Life Sciences" Then
                fileNameTorvavo = My.Application.Info.DirectoryPath & "\Images\Logosai.png"

                initialImageTorvavo = Bitmap.FromFile(fileNameTorvavo, True)
                icoIconTorvavo = Icon.FromHandle(initialImageTorvavo.GetHicon)
                frmGPrompt.Icon = icoIconTorvavo
                If m_displayPromptTitle = "Multiple External Email Domain Warning" Then
                    SaveSetting(YSUtil_GetAppTitle, "SafeguardSend", "GridSetBackgroundColorWanted", "True")
                    SaveSetting(YSUtil_GetAppTitle, "SafeguardSend", "GridBackgroundColor", "#F2B1B1")
                Else
                    SaveSetting(YSUtil_GetAppTitle, "SafeguardSend", "GridSetBackgroundColorWanted", "True")
                    SaveSetting(YSUtil_GetAppTitle, "SafeguardSend", "GridBackgroundColor", "#EAF1FA")
                End If
                SaveSetting(YSUtil_GetAppTitle, "SafeguardSend", "GridSetButtonColorWanted", "True")
            End If

            ' The dialog is modal; nothing below runs until the user closes it.
            response = frmGPrompt.ShowDialog

            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                ' Unchecked recipients and attachments are removed only after an approving answer
                ' and only when DisplayStyleGridRemoveUnChecked is set; otherwise the checkboxes
                ' have no effect on the message.
                If CBool(GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "DisplayStyleGridRemoveUnChecked", "False")) Then
                    If frmGPrompt.UncheckedList.Count <> 0 Then listOfEmailAddressesHV = RemoveUncheckedItems(olItem, listOfEmailAddressesHV, frmGPrompt.UncheckedList)
                    If frmGPrompt.UncheckedAttachmentList.Count <> 0 Then RemoveUncheckedAttachments(olItem, frmGPrompt.UncheckedAttachmentList)
                End If
                ' Waits one second and then saves the item on every approving answer, whether or
                ' not anything was removed.
                Threading.Thread.Sleep(1000)
                olItem.Save()
                bAllowedToSend = True
            End If

            frmGPrompt.Dispose()
            frmGPrompt = Nothing
        ElseIf (m_displayStyleWanted = "Basic") Then
            frmBPrompt = New frmBasicWarningPrompt
            frmBPrompt.MessageText = sMessage
            frmBPrompt.DisplayTitleText = m_displayPromptTitle
            frmBPrompt.DisplayButtons = m_displayButtons
            frmBPrompt.DisplayButtonDefault = m_displayButtonDefault
            frmBPrompt.ListOfExternalAddresses = listOfEmailAddressesHV
            frmBPrompt.ListOfAttachments = listOfAttachmentNames
            frmBPrompt.ListOfKeywords = listOfSubjectTexts

            ' Only the Basic and HTML forms receive the reply-count text.
            frmBPrompt.DynamicInsertion = numberOfRepliesText

            response = frmBPrompt.ShowDialog
            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                bAllowedToSend = True
            End If

            SharedGlobals.WriteToLog("DisplayPrompt", "AllowedToSend: " & CStr(bAllowedToSend), False)

            ' The form is closed and disposed here, after ShowDialog has returned and its result
            ' has been read.
            frmBPrompt.Close()
            frmBPrompt.Dispose()
            frmBPrompt = Nothing
        ElseIf (m_displayStyleWanted = "HTML") Then
            frmHPrompt = New frmHTMLWarningPrompt
            frmHPrompt.MessageText = sMessage
            frmHPrompt.DisplayTitleText = m_displayPromptTitle
            frmHPrompt.DisplayButtons = m_displayButtons
            frmHPrompt.DisplayButtonDefault = m_displayButtonDefault
            frmHPrompt.ListOfExternalAddresses = listOfEmailAddressesHV
            frmHPrompt.ListOfAttachments = listOfAttachmentNames
            frmHPrompt.ListOfKeywords = listOfSubjectTexts
            frmHPrompt.DisplayHTMLPromptFile = m_displayHTMLPromptFile

            frmHPrompt.DynamicInsertion = numberOfRepliesText

            response = frmHPrompt.ShowDialog

            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                bAllowedToSend = True
            End If

            SharedGlobals.WriteToLog("DisplayPrompt", "AllowedToSend: " & CStr(bAllowedToSend), False)
            frmHPrompt.Close()
            frmHPrompt.Dispose()
            frmHPrompt = Nothing

        ElseIf (m_displayStyleWanted = "XML") Then
            ' The XML form gets only the message and the buttons: no title, lists or reply-count
            ' text.
            frmXPrompt = New frmXMLWarningPrompt
            frmXPrompt.MessageText = sMessage
            frmXPrompt.DisplayButtons = m_displayButtons
            frmXPrompt.DisplayButtonDefault = m_displayButtonDefault
            response = frmXPrompt.ShowDialog

            If (response = MsgBoxResult.Ok) Or (response = MsgBoxResult.Yes) Then
                bAllowedToSend = True
            End If

            frmXPrompt.Dispose()
            frmXPrompt = Nothing
        End If

        DisplayPrompt = bAllowedToSend
        Exit Function

' On an error this returns bRC, which is True, so the message is treated as allowed to send.
HandleError:
        Dim sModuleName As String = "SafeguardSend.CActions.DisplayPrompt"
        Dim sMsg As String
        sMsg = "Error occurred.  Reason: " & Err.Description

        ElnetoShared.CYSUtil.YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, sModuleName)
        DisplayPrompt = bRC
        Exit Function

    End Function
    ''' <summary>
    ''' Adds each address in m_ccbccRecipients to the item as a recipient of the configured type and
    ''' tries to resolve it. Unresolved addresses stay on the message and are only logged. The
    ''' result is True only when the last address was created, which PerformActions uses to decide
    ''' whether to save.
    ''' </summary>
    Private Function CCIt(ByVal olMailItem As Object) As Boolean
        On Error GoTo HandleError
        Dim sRecipient As String
        Dim sCCBCCRecipients As String
        Dim bRC As Boolean = False
        Dim oRecipient As Object
        Dim oRecipients As Object
        Dim iDelim As Integer
        Dim oType As Integer
        Dim bResolved As Boolean
        Dim i As Integer
        ' lineToContinue records how far the method got and is reported by the error handler; the
        ' numbers are only progress markers.
        Dim lineToContinue As Integer = 2

        sCCBCCRecipients = Me.m_ccbccRecipients
        If (Me.m_ccbcc = rdoMailRecipientType.olBCC) Then
            SharedGlobals.WriteToLog("CCIt", "Preparing BCC to " & sCCBCCRecipients, False)
        Else
            SharedGlobals.WriteToLog("CCIt", "Preparing to CC to " & sCCBCCRecipients, False)
        End If

        lineToContinue = 6
        oType = m_ccbcc

        lineToContinue = 4
        ' An empty list adds nothing and returns False, so PerformActions requests no save for
        ' this step.
        If (sCCBCCRecipients <> "") Then
            lineToContinue = 8
            oRecipients = olMailItem.Recipients
            If (Right(sCCBCCRecipients, 1) = ";") Then sCCBCCRecipients = Left(sCCBCCRecipients, Len(sCCBCCRecipients) - 1)
            i = 1
            iDelim = InStr(i, sCCBCCRecipients, ";")

            Do While iDelim <> 0
                sRecipient = Trim(Mid(sCCBCCRecipients, i, iDelim - i))
                i = iDelim + 1

                oRecipient = oRecipients.Add(sRecipient)
                lineToContinue = 10
                oRecipient.Type = oType
                lineToContinue = 12
                bResolved = oRecipient.Resolve
                If (bResolved) Then
                    SharedGlobals.WriteToLog("CCIt", "Successfully added " & sRecipient & " as a recipient", False)
                Else
                    SharedGlobals.WriteToLog("CCIt", "Failed to resolve address '" & sRecipient & "'...sending message anyway", False)
                End If

                lineToContinue = 14
                iDelim = InStr(i, sCCBCCRecipients, ";")
            Loop

            ' If no semicolon was found, i is still 1 and the whole string is the only recipient.
            ' Otherwise the text after the last semicolon is used; unlike the loop's segments, it
            ' is not passed through Trim.
            If (i = 1) Then
                sRecipient = sCCBCCRecipients
            Else
                sRecipient = Mid(sCCBCCRecipients, i, Len(sCCBCCRecipients) - i + 1)
            End If

            oRecipient = oRecipients.Add(sRecipient)
            ' A Nothing result leaves bRC False, even if earlier addresses in the list were added.
            If (oRecipient Is Nothing) Then
                SharedGlobals.WriteToLog("CCIt", "Error occurred.  Failed to create recipient with address '" & sRecipient & "'", False)
            Else
                lineToContinue = 16
                oRecipient.Type = oType
                lineToContinue = 18
                bResolved = oRecipient.Resolve
                If (bResolved) Then
                    SharedGlobals.WriteToLog("CCIt", "Successfully added " & CStr(sRecipient) & " as a recipient", False)
                Else
                    SharedGlobals.WriteToLog("CCIt", "Failed to resolve address '" & CStr(sRecipient) & "'...sending message anyway", False)
                End If

                bRC = True
            End If
            lineToContinue = 24

            oRecipient = Nothing
            oRecipients = Nothing
        End If

        CCIt = bRC
        Exit Function

' The error message includes the item's type name and the last progress marker. bRC is False here
' unless the last recipient had already been handled.
HandleError:
        Dim sModuleName As String = "SafeguardSend.CCIt"
        Dim sErrorMsg As String
        sErrorMsg = "Error CC'ing email of type " & TypeName(olMailItem) & ": " & Err.Description & "; LastLineNumber: " & lineToContinue
        YSUtil_MsgBox(sErrorMsg, vbOKOnly, sModuleName)
        Err.Clear()
        CCIt = bRC
        Exit Function
    End Function

    ''' <summary>
    ''' Example with the subject "Report" and the text "[EXT] ": Prepend gives "[EXT] Report",
    ''' Append gives "Report[EXT] ", and any other style replaces the subject with "[EXT] ". It
    ''' returns True once the new subject is assigned.
    ''' </summary>
    Private Function AddSubjectText(ByVal olMailItem As Object, ByVal violationDetails As CViolationDetails) As Boolean
        On Error GoTo HandleError
        Dim bRC As Boolean = False
        Dim sSubject As String
        Dim iLineNum As Integer

        ' Read the current subject text
        sSubject = olMailItem.Subject

        ' Insert in the right place
        If (Me.m_addTextToSubjectStyle = "Prepend") Then
            sSubject = Me.m_addTextToSubject & sSubject
        ElseIf (Me.m_addTextToSubjectStyle = "Append") Then
            sSubject = sSubject & Me.m_addTextToSubject
        Else
            ' Must just be "Substitute"
            sSubject = Me.m_addTextToSubject
        End If


        olMailItem.Subject = sSubject
        bRC = True

        AddSubjectText = bRC
        Exit Function

HandleError:
        Dim sModuleName As String = "SafeguardSend.AddSubjectText"
        Dim sErrorMsg As String
        sErrorMsg = "Error occurred at line & " & CStr(iLineNum) & ".  Reason: " & Err.Description
        YSUtil_MsgBox(sErrorMsg, vbOKOnly, sModuleName)
        AddSubjectText = bRC
        Exit Function
    End Function
    ''' <summary>
    ''' Passes the body text and position to CInspectorText.InsertText through the Redemption item
    ''' and returns its result. On an error, bRC keeps its default of False unless InsertText had
    ''' already returned.
    ''' </summary>
    Private Function AddBodyText(ByVal myRDOMail As RDOMail, ByVal violationDetails As CViolationDetails) As Boolean
        On Error GoTo HandleError
        Dim bRC As Boolean
        Dim myAddActionObj As CInspectorText = New CInspectorText
        Dim myText As String
        Dim myStyle As String

        myStyle = Me.m_addTextToBodyStyle
        myText = Me.m_addTextToBody
        bRC = myAddActionObj.InsertText(myRDOMail, myText, myStyle)
        myAddActionObj = Nothing

        AddBodyText = bRC
        Exit Function

HandleError:
        Dim sModuleName As String = "SafeguardSend.AddBodyText"
        Dim sErrorMsg As String
        sErrorMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrorMsg, MsgBoxResult.Ok, sModuleName)
        AddBodyText = bRC
        Exit Function
    End Function
    Private Function IsUnique(ByVal emailDisplay As String, ByVal uniqueList As Collection(Of String)) As Boolean
        On Error GoTo HandleError
        Dim match As Boolean = True
        Dim index As Integer
        Dim uniqueListEntry As String

        Dim casingCheck As StringComparison
        ' The setting is read on every call. It defaults to comparing case-insensitively under the
        ' current culture.
        If CBool(GetSetting(YSUtil_GetAppTitle, "SafeguardSend", "CaseSensitiveDomainsWanted", "False")) Then
            casingCheck = StringComparison.CurrentCulture
        Else
            casingCheck = StringComparison.CurrentCultureIgnoreCase
        End If

        For index = 0 To uniqueList.Count - 1
            uniqueListEntry = uniqueList.Item(index)
            If (emailDisplay.Equals(uniqueListEntry, casingCheck)) Then
                match = False
                Exit For
            End If
        Next

        ' Adding here is what lets the caller's next call see this entry as a duplicate.
        If match Then uniqueList.Add(emailDisplay)

        IsUnique = match
        Exit Function

HandleError:
        Dim sErrorMsg As String
        sErrorMsg = "Error occurred.  Reason: " & Err.Description
        ElnetoShared.CYSUtil.YSUtil_MsgBox(sErrorMsg, MsgBoxResult.Ok, "SafeguardSend.CActions.IsUnique")
        ' On an error, match is returned as it stood: True unless an equal entry had already been
        ' found.
        IsUnique = match
        Exit Function
    End Function
    ''' <summary>
    ''' Presses every ribbon control on the item's inspector whose Name equals
    ''' m_shareFileButtonText, through Redemption's safe inspector wrappers. It returns True if at
    ''' least one control matched; PerformActions does not use the result.
    ''' </summary>
    Private Function InvokeShareFileEncryption(ByVal olItem As Object) As Boolean

        On Error GoTo HandleError
        Dim bRC As Boolean = False
        Dim buttonText As String
        Dim oInspector As Outlook.Inspector
        Dim safeInspector As Redemption.SafeInspector
        Dim safeRibbon As Redemption.SafeRibbon
        Dim safeRibbonControls As Redemption.SafeRibbonControls
        Dim safeRibbonControl As Redemption.SafeRibbonControl
        Dim controlCount As Integer
        Dim pauseUntil As Date
        Dim pauseStatus As Boolean
        Dim controlIndex As Integer

        buttonText = Me.m_shareFileButtonText
        SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Looking for button text: " & buttonText, False)

        If m_olApp Is Nothing Then m_olApp = olItem.Application
        ' The button is looked for on the window of olItem itself, whichever window is in front.
        oInspector = olItem.GetInspector

        'Get the invoke ShareFile button from the ribbon controls
        safeInspector = CreateObject("SSOutlook.SSSafeInspector")
        ' The Redemption wrapper needs the Outlook inspector assigned before its Ribbon property
        ' can be read.
        safeInspector.Item = oInspector
        safeRibbon = safeInspector.Ribbon
        safeRibbonControls = safeRibbon.Controls
        controlCount = safeRibbonControls.Count

        Dim bodyText As String
        ' Ribbon controls are indexed from 1. The loop does not stop at the first match, so every
        ' control with that name is executed.
        For controlIndex = 1 To controlCount
            safeRibbonControl = safeRibbonControls.Item(controlIndex)
            SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Control Name: " & safeRibbonControl.Name & " Description: " & safeRibbonControl.Description, False)
            If (safeRibbonControl.Name = buttonText) Then
                SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Invoking Control Name: " & safeRibbonControl.Name & " Description: " & safeRibbonControl.Description, False)
                safeRibbonControl.Execute()
                bRC = True
                SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Delay Start", False)
                ' After each Execute, waits five seconds while calling DoEvents, so Outlook keeps
                ' processing messages. Each pass logs the attachment count and reads the body.
                pauseUntil = Now.AddSeconds(5)
                pauseStatus = True
                Do While pauseStatus
                    If Now >= pauseUntil Then pauseStatus = False
                    System.Windows.Forms.Application.DoEvents()
                    SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Checking Control Name: " & safeRibbonControl.Name & "; Attachments.Count: " & olItem.Attachments.Count, False)
                    bodyText = olItem.Body
                Loop
                SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Checking Control Name: " & safeRibbonControl.Name & " Description: " & safeRibbonControl.Description, False)
                SharedGlobals.WriteToLog("InvokeShareFileEncryption", "Delay End", False)
            End If
            ' Each COM reference is released to Nothing as soon as it is finished with, inside the
            ' loop and again after it.
            safeRibbonControl = Nothing
        Next
        safeRibbonControls = Nothing
        safeRibbon = Nothing
        safeInspector = Nothing
        oInspector = Nothing

        InvokeShareFileEncryption = bRC
        Exit Function

HandleError:
        Dim sErrMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrMsg, vbOKOnly, "SafeguardSend.CActions.EncryptContents")
        InvokeShareFileEncryption = bRC
        Exit Function
    End Function


    ''' <summary>
    ''' Deletes from the item every recipient whose lower-cased address is unchecked in the grid,
    ''' and returns the same address collection with those entries removed. The first pass compares
    ''' each recipient's plain Address. The second pass expands groups in the To field and converts
    ''' Exchange ("EX") recipients to SMTP before comparing, so recipients missed by the first pass
    ''' can still be matched.
    ''' </summary>
    Private Function RemoveUncheckedItems(ByVal olItem As Object, ByVal emailAddressesInViolationAsAList As Collection(Of String), ByVal UncheckInViolationAsAList As Collection(Of String)) As Collection(Of String)
        Dim emailAddresses As New Collection(Of String)
        On Error GoTo HandleError
        RemoveUncheckedItems = emailAddressesInViolationAsAList
        'remove the unchecked emailAddressesInViolationAsAList
        If (UncheckInViolationAsAList.Count <> 0) Then
            emailAddresses = New Collection(Of String)(GetListOfNonDLEmailAddress(olItem).Select(Function(a) a.ToLower).ToList())
            For Each emailAddress As String In emailAddresses
                ' The grid lists addresses in lower case, so they are matched in lower case.
                If IsUncheckedAddress(UncheckInViolationAsAList, emailAddress) Then
                    Dim olRecipients As Outlook.Recipients = olItem.Recipients
                    ' Walks backwards so that deleting recipient i does not shift the indexes
                    ' still to be visited. Every recipient with the same address is deleted, not
                    ' just the first.
                    For i As Int32 = olRecipients.Count To 1 Step -1
                        Dim olRecipient As Outlook.Recipient = olRecipients(i)
                        If olRecipient.Address.ToLower = emailAddress Then
                            olRecipients(i).Delete()
                            emailAddressesInViolationAsAList.Remove(emailAddress)
                            ' Removing a matched address from the unchecked list keeps the second
                            ' pass from looking for it again. An "@domain" entry is never removed
                            ' here, so a domain-level uncheck always leads to the second pass.
                            UncheckInViolationAsAList.Remove(emailAddress)
                        End If
                    Next
                End If
            Next
        End If

        If (UncheckInViolationAsAList.Count <> 0) Then
            ' Expanding the To-field groups changes olItem.Recipients; the next line re-reads the
            ' now expanded recipient list from the item.
            emailAddresses = ExpandAllDlsAndCreateList(olItem)
            emailAddresses = New Collection(Of String)(GetListOfNonDLEmailAddress(olItem).Select(Function(a) a.ToLower).ToList())
            For Each emailAddress As String In emailAddresses
                If IsUncheckedAddress(UncheckInViolationAsAList, emailAddress) Then
                    Dim olRecipients As Outlook.Recipients = olItem.Recipients
                    Dim msgRecipient As String
                    For i As Int32 = olRecipients.Count To 1 Step -1

                        ' Exchange entries are converted to SMTP here, because the address list
                        ' they are compared with holds SMTP addresses for them.
                        If (olRecipients(i).AddressEntry.Type = "EX") Then
                            msgRecipient = GetSMTPAddressForRecipient(olRecipients.Item(i))
                        Else
                            Dim olRecipient As Outlook.Recipient = olRecipients(i)
                            msgRecipient = olRecipient.Address()
                        End If

                        If msgRecipient.ToLower = emailAddress Then
                            olRecipients(i).Delete()
                            emailAddressesInViolationAsAList.Remove(emailAddress)
                            ' Deletes only the first matching recipient for each address in this
                            ' pass, and leaves the unchecked list unchanged.
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
        Return emailAddressesInViolationAsAList

HandleError:
        Dim sErrorMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrorMsg, vbOKOnly, "SafeguardSend.CActions.RemoveUncheckedItems")
        Return emailAddressesInViolationAsAList
    End Function

    ''' <summary>
    ''' Whether the grid entry of the (lower-case) address was left unchecked: the address itself,
    ''' or with ShowDomainsOnly its "@domain" entry, which stands for every address in the domain.
    ''' </summary>
    Private Function IsUncheckedAddress(ByVal UncheckInViolationAsAList As Collection(Of String), ByVal emailAddress As String) As Boolean
        Return UncheckInViolationAsAList.Contains(emailAddress) Or
            UncheckInViolationAsAList.Any(Function(entry) entry.StartsWith("@") And emailAddress.EndsWith(entry))
    End Function

    ''' <summary>
    ''' Hands each unchecked name to RemoveAttachment and ignores that method's result. It returns
    ''' False only when an error reaches this method's own handler.
    ''' </summary>
    Private Function RemoveUncheckedAttachments(ByVal olItem As Object, ByVal UncheckedAttachmentList As Collection(Of String)) As Boolean
        On Error GoTo HandleError
        'remove the unchecked attachments
        If (UncheckedAttachmentList.Count <> 0) Then
            For Each attachmentName As String In UncheckedAttachmentList
                Me.RemoveAttachment(olItem, attachmentName)
            Next
        End If
        RemoveUncheckedAttachments = True
        Exit Function
HandleError:
        Dim sErrorMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrorMsg, vbOKOnly, "SafeguardSend.CActions.RemoveUncheckedItems")
        RemoveUncheckedAttachments = False
    End Function

    ''' <summary>
    ''' Collects the To, CC and BCC recipients whose address entry is a single user, skipping
    ''' groups. Exchange entries are converted to SMTP; for others, the entry's Address is used, or
    ''' its Name if reading the Address throws. The list is built from the last recipient to the
    ''' first, so its order is the reverse of the item's.
    ''' </summary>
    Public Function GetListOfNonDLEmailAddress(ByVal olItem As Object) As Collection(Of String)
        ' Returns a list of the non distribution list recipient email addresses located in the To, CC, BCC fields
        Dim listOfAddresses As New Collection(Of String)
        Dim lineToContinue As Integer

        Try
            Dim oRecipients As Outlook.Recipients

            oRecipients = olItem.Recipients
            lineToContinue = 6
            Dim iCount, i As Integer
            ' An error while scanning stops the scan, shows a message and returns the addresses
            ' collected up to that point.
            Try
                iCount = oRecipients.Count
                For i = iCount To 1 Step -1
                    If (oRecipients(i).Type = Outlook.OlMailRecipientType.olTo) Or (oRecipients(i).Type = Outlook.OlMailRecipientType.olCC) Or (oRecipients(i).Type = Outlook.OlMailRecipientType.olBCC) Then
                        lineToContinue = 8
                        'we don't want to check distribution lists, and we want to be certain that we capture random addresses
                        If oRecipients(i).AddressEntry.DisplayType = Outlook.OlDisplayType.olUser Then
                            If oRecipients(i).AddressEntry.Type = "EX" Then
                                Dim SMTP As String = GetSMTPAddressForRecipient(oRecipients(i))
                                listOfAddresses.Add(SMTP)
                            Else
                                Try
                                    listOfAddresses.Add(oRecipients(i).AddressEntry.Address)
                                    SharedGlobals.WriteToLog("GetListOfNonDLEmailAddress", "Email Added " & oRecipients(i).Address, False)
                                Catch ex1 As System.Exception
                                    listOfAddresses.Add(oRecipients(i).AddressEntry.Name)
                                    SharedGlobals.WriteToLog("GetListOfNonDLEmailAddress", "Email Added " & oRecipients(i).Name, False)
                                End Try
                            End If
                        End If

                    End If
                Next
            Catch ex2 As System.Exception
                Try
                    ' i still holds the index where the scan failed; its name is logged if it can
                    ' still be read.
                    SharedGlobals.WriteToLog("GetListOfNonDLEmailAddress", "Email Contact Group Deleted " & oRecipients(i).Name, False)
                Catch ex3 As System.Exception
                End Try
                Dim sMsg As String = "Error occurred at line " & lineToContinue & ".  Reason: " & Err.Description
                Dim sDescr As String = "SafeguardSend.CActions.GetListOfNonDLEmailAddress"
                YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, sDescr)
            End Try
            lineToContinue = 32
        Catch ex As System.Exception
            Dim sMsg As String = "Error occurred at line " & lineToContinue & ".  Reason: " & Err.Description
            Dim sDescr As String = "SafeguardSend.CActions.GetListOfNonDLEmailAddress"
            YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, sDescr)
        End Try
        Return listOfAddresses
    End Function
    ''' <summary>
    ''' Expands, one group per pass, every group in the To field into its members on the item
    ''' itself, deleting each group once its members have been added. If reading a To recipient's
    ''' address entry throws in the first check, the method returns Nothing without changing
    ''' anything.
    ''' </summary>
    Private Function ExpandAllDlsAndCreateList(ByVal olItem As Object) As Collection(Of String)
        Dim addresses As Outlook.Recipients = Nothing
        Dim listOfAddresses As New Collection(Of String)
        Dim i, j, iCount As Integer
        Dim deleteItem As Boolean = True
        Dim expandAgain As Boolean
        Dim lineToContinue As Integer
        Try
            lineToContinue = 2
            Dim hasDistributionList As Boolean = False
            'get the recipients.  No Errors should happen here
            addresses = olItem.Recipients
            iCount = addresses.Count
            ' Only the To field is checked; groups in CC or BCC are never expanded.
            For i = iCount To 1 Step -1
                If addresses(i).Type = Outlook.OlMailRecipientType.olTo Then
                    Try
                        If addresses(i).AddressEntry IsNot Nothing Then
                            If addresses(i).AddressEntry.DisplayType <> Outlook.OlDisplayType.olUser Then hasDistributionList = True
                        End If
                    Catch ex As System.Exception
                        Return Nothing
                    End Try
                End If
            Next

            ' if we have a distribution list we loop until we
            ' have no more distribution lists.  This is done by
            ' re-reading all the recipients and checking the "To" field
            ' for recipients who have a DisplayType other than olUser
            ' and a recipient.AddressEntry.Members list.
            ' Once all DLs are expanded into Email Addresses we delete the
            ' DL from the recipients collections.
            ' Then we read the list items again and look for
            ' any more remaining DLs
            ' The loop ends when we find no more "To" Distribution lists
            If hasDistributionList Then
                lineToContinue = 4
                expandAgain = True
            End If
            Do While expandAgain
                addresses = olItem.Recipients
                expandAgain = False
                lineToContinue = 6
                deleteItem = False
                iCount = addresses.Count
                For i = iCount To 1 Step -1
                    If addresses(i).Type = Outlook.OlMailRecipientType.olTo Then
                        lineToContinue = 8
                        If addresses(i).AddressEntry.DisplayType <> Outlook.OlDisplayType.olUser Then
                            lineToContinue = 10
                            If addresses(i).AddressEntry.Members IsNot Nothing Then
                                lineToContinue = 11
                                ' add each member of the distribution list to the recipients
                                For j = 1 To addresses(i).AddressEntry.Members.Count
                                    If (addresses(i).AddressEntry.Members.Item(j).DisplayType = Outlook.OlDisplayType.olUser) Then
                                        lineToContinue = 12
                                        ' User members are added by address and other members by
                                        ' name. A nested group added this way is expanded on a
                                        ' later pass, if its entry has Members.
                                        olItem.Recipients.Add(addresses(i).AddressEntry.Members(j).Address)
                                        SharedGlobals.WriteToLog("ExpandAllDlsAndCreateList", "Email Address " & addresses(i).AddressEntry.Members.Item(j).Name, False)
                                    Else
                                        lineToContinue = 14
                                        olItem.Recipients.Add(addresses(i).AddressEntry.Members(j).Name)
                                        SharedGlobals.WriteToLog("ExpandAllDlsAndCreateList", "Found Contact Group " & addresses(i).AddressEntry.Members.Item(j).Name, False)
                                    End If
                                Next
                                expandAgain = True
                                lineToContinue = 16
                                SharedGlobals.WriteToLog("ExpandAllDlsAndCreateList", "Email Contact Group Deleted " & addresses(i).Name, False)
                                ' The group is deleted only after its members are added. Exit For
                                ' then ends the pass, because the Add and Delete calls have
                                ' changed the collection being indexed.
                                addresses(i).Delete()
                                Exit For
                            End If
                        End If

                    End If
                Next
                lineToContinue = 18
                ' Resolves the newly added entries, so the next pass can read their address
                ' entries and DisplayType.
                addresses.ResolveAll()
            Loop
            Return listOfAddresses
        Catch ex As System.Exception
            Dim sMsg As String = "Error occurred at line " & lineToContinue & ".  Reason: " & Err.Description
            Dim sDescr As String = "SafeguardSend.CActions.ExpandAllContactGroupsInToField"
            YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, sDescr)
            Return listOfAddresses
        End Try
    End Function
    ''' <summary>
    ''' Deletes every attachment whose FileName equals AttachmentName exactly. It walks from the
    ''' last attachment to the first, so each deletion leaves the lower indexes still to be visited
    ''' unchanged. It returns True when the loop completes, whether or not anything matched.
    ''' </summary>
    Public Function RemoveAttachment(ByVal olItem As Object, ByVal AttachmentName As String) As Boolean
        'Removes the given attachment from the email
        On Error GoTo HandleError
        Dim attachments As Outlook.Attachments
        Dim attachment As Outlook.Attachment
        Dim numberOfAttachments As Integer
        Dim i As Integer
        Dim sMsg As String

        attachments = olItem.Attachments


        numberOfAttachments = attachments.Count
        SharedGlobals.WriteToLog("RemoveAttachment", "Checking " & CStr(numberOfAttachments) & " attachments", False)
        If (numberOfAttachments > 0) Then
            For i = numberOfAttachments To 1 Step -1
                ' A failure to fetch one attachment is reported and skipped rather than ending the
                ' method; the normal handler is restored right after.
                On Error Resume Next
                attachment = attachments.Item(i)

                If (Err.Number <> 0) Then
                    Dim sErrMsg As String = "Error occurred attempting to get attachment #" & i & ": " & Err.Description
                    YSUtil_MsgBox(sErrMsg, MsgBoxResult.Ok, "SafeguardSend.RemoveAttachment")
                    If (attachment Is Nothing) Then
                        YSUtil_MsgBox("More information: attachment is Nothing => continuing anyway...", MsgBoxResult.Ok, "SafeguardSend.GetAttachmentList")
                    End If
                End If
                Err.Clear()
                On Error GoTo HandleError

                If Not (attachment Is Nothing) Then
                    If (AttachmentName = attachment.FileName) Then
                        attachment.Delete()
                        SharedGlobals.WriteToLog("RemoveAttachment", "Delete attachment '" & AttachmentName & "'", False)
                    End If
                    ' Each attachment's COM object is released through YSUtil_DestroyComObject
                    ' once it has been checked, and the collection is released after the loop.
                    YSUtil_DestroyComObject(attachment)
                    attachment = Nothing
                End If
            Next
        End If
        YSUtil_DestroyComObject(attachments)
        attachments = Nothing
        RemoveAttachment = True
        Exit Function

HandleError:
        sMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, "SafeguardSend.CActions.RemoveAttachment")
        RemoveAttachment = False
    End Function

    ''' <summary>
    ''' Reads the recipient's SMTP address property through its PropertyAccessor; if that throws, it
    ''' falls back to the recipient's Address. Assigning the result in Finally means both paths
    ''' return a value.
    ''' </summary>
    Private Function GetSMTPAddressForRecipient(ByVal myRecipient As Outlook.Recipient) As String
        Dim pa As Outlook.PropertyAccessor
        Dim smtpAddress As String
        Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Try
            pa = myRecipient.PropertyAccessor
            smtpAddress = pa.GetProperty(PR_SMTP_ADDRESS)
        Catch ex As System.Exception
            smtpAddress = myRecipient.Address
        Finally
            GetSMTPAddressForRecipient = smtpAddress
        End Try
    End Function

End Class
End Namespace
