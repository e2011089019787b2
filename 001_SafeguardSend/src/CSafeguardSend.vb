Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine
Imports Redemption
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class CSafeguardSend
    Implements IModuleAPI

    ''' <summary>
    ''' Registry section used by every GetSetting call here; the FormsList, AlwaysSendWanted and
    ''' ShowMultiplePromptsWanted values are all read under the application title and this section.
    ''' </summary>
    Private Const m_section As String = "SafeguardSend"

    ''' <summary>
    ''' Host engine; AllowedToSend takes the Outlook Application from its olApp property for the
    ''' version check and for rule evaluation.
    ''' </summary>
    Private m_engine As IEngineAPI

    ''' <summary>
    ''' Session used to turn Outlook items into RDO messages, to look messages up by EntryID and to
    ''' search Drafts; AllowedToSend uses it with no Nothing check, so it must be set before any
    ''' send is checked.
    ''' </summary>
    Private m_RDOSession As RDOSession

    ''' <summary>
    ''' Returns True to let the item go and False to block it. It filters by message class, makes
    ''' sure the item is saved, gets a matching RDO message (decrypted if signed), then runs each
    ''' loaded rule in order until one blocks. Any path that cannot evaluate (excluded class, no
    ''' item found, no inspector, rules failing to load) falls through with True. The error handler
    ''' also returns whatever bReturn held, and bReturn starts True.
    ''' </summary>
    Private Function AllowedToSend(ByVal olItem As Object) As Boolean
        On Error GoTo eh
        Dim bReturn As Boolean = True

        Dim RDO_item As RDOMail
        Dim oRules As SafeguardSendShared.CRules
        Dim oRule As SafeguardSendShared.CRule
        Dim count As Integer

        Dim oConds As SafeguardSendShared.CConditions
        Dim oActions As SafeguardSendShared.CActions

        Dim oVia As SafeguardSendShared.CViolationDetails
        Dim bLoadOK As Boolean

        Dim olApp As Outlook.Application

        Dim bSaveItem As Boolean
        Dim olItemEntryID As String
        Dim overrideReportWanted As Boolean

        Dim bAllow As Boolean
        Dim allowAgain As Boolean
        Dim bSigned As Boolean
        Dim oEncryptedItem As RDOEncryptedMessage

        Dim eh_point As Integer = 4
        WriteToLog("ProcessItem", "Entering with subject '" & olItem.Subject & "' and type '" & TypeName(olItem) & "'", False)

        eh_point = 5
        ' False means the class is listed in the FormsList setting; then no rules run and the item
        ' is allowed.
        bAllow = MyAllowedMessageClass(olItem.MessageClass)

        If bAllow = True Then
            ' Attachments only show up if the item is saved.

            eh_point = 8
            olApp = m_engine.olApp
            bSaveItem = True

            Dim ver As String = olApp.Version
            ' Meeting items are left unsaved only when the version string begins with "15"; on
            ' other versions a meeting item is saved like any other item.
            If ver.StartsWith("15") Then
                If OutlookTypeName(olItem) = "MeetingItem" Then
                    ' The following code prevents an O-365 for Business issue that pops the following erroneous message:
                    '  "Publicize your working hours to other users by selecting the Free/Busy Options button on the 
                    '   Scheduling Assistant tab when creating the meeting request."

                    bSaveItem = False
                    WriteToLog("ProcessItem", "Save declined for " & OutlookTypeName(olItem) & " with subject '" & olItem.Subject & "'", False)
                End If
            End If

            ' An item with no pending changes is not saved again.
            If olItem.Saved Then
                bSaveItem = False
            End If

            eh_point = 6
            ' Until the handler is restored below, errors from saving, converting or decrypting do
            ' not jump to eh; the Nothing checks that follow are what detect a missing message.
            On Error Resume Next
            If bSaveItem = True Then
                olItem.Save()
                WriteToLog("ProcessItem", "Calling Save on " & OutlookTypeName(olItem) & " with subject '" & olItem.Subject & "'", False)
            End If

            eh_point = 500
            bSigned = IsItSignedOrEncrypted(olItem)
            ' The signed flag is passed so the conversion yields an object that the next block can
            ' treat as an encrypted message.
            RDO_item = m_RDOSession.GetRDOObjectFromOutlookObject(olItem, bSigned)

            If bSigned = True Then
                eh_point = 502

                ' The converted object is taken as an encrypted message and replaced by its
                ' decrypted form, so the rules see the real body and attachments.
                oEncryptedItem = RDO_item
                RDO_item = Nothing

                eh_point = 504
                RDO_item = oEncryptedItem.GetDecryptedMessage()
            End If

            WriteToLog("YSButtonAction", "Number of RDO attachments: " & RDO_item.Attachments.Count, False)
            WriteToLog("YSButtonAction", "Number of Outlook attachments: " & olItem.Attachments.Count, False)

            ' A count mismatch means the RDO copy does not match the current item. For example,
            ' Outlook reports 2 attachments while the RDO object shows 0. The copy is then dropped
            ' and fetched again below.
            If olItem.Attachments.Count <> RDO_item.Attachments.Count Then
                RDO_item = Nothing
            End If

            If RDO_item Is Nothing Then
                olItemEntryID = olItem.EntryID
                ' Second attempt: load the stored message by its EntryID.
                RDO_item = m_RDOSession.GetMessageFromID(olItemEntryID)

                If RDO_item Is Nothing Then
                    ' Last attempt: the Drafts message with exactly the same subject, as chosen by
                    ' FindInDrafts.
                    RDO_item = FindInDrafts(m_RDOSession, olItem.Subject)
                End If

                ' Clears any error left from the lookups above so that it does not carry past the
                ' restored handler.
                Err.Clear()

                ' With no message to inspect, the user is told and the send is allowed, because
                ' bReturn is still True.
                If RDO_item Is Nothing Then
                    YSUtil_MsgBox("Error occurred: Failed to obtain item.", 0, "")
                    Return bReturn
                End If

                WriteToLog("YSButtonAction", "Redo Number of RDO attachments: " & RDO_item.Attachments.Count, False)
            End If


            ' Handle case of systems that don't display the Outlook UI (Exchange ActiveSync)

            On Error GoTo eh
            ' Items without an inspector are allowed without running any rule.
            If olItem.GetInspector Is Nothing Then
                WriteToLog("AllowedToSend", "No Inspector associated with item, skipping processing.", False)
                bReturn = True

                RDO_item = Nothing
                olApp = Nothing

                Return bReturn
            End If

            eh_point = 10
            oRules = New SafeguardSendShared.CRules()
            ' If loading fails, the loop is skipped and the item is allowed.
            bLoadOK = oRules.Load()

            If bLoadOK = True Then
                WriteToLog("AllowedToSend", "Loaded " & oRules.Count() & " rules", False)
                bReturn = True

                ' Rules run in stored order, and each violated rule may prompt; processing stops
                ' at the first rule whose outcome blocks the send.
                For count = 0 To oRules.Count - 1
                    oRule = oRules.Item(count)

                    oConds = oRule.Conditions()
                    oActions = oRule.Actions()

                    WriteToLog("AllowedToSend", "Rule " & count & " conditions: " & oConds.AsText(), False)
                    WriteToLog("AllowedToSend", "Rule " & count & " actions: " & oActions.AsText(), False)

                    ' The actions object fetched for logging is released; a fresh one is fetched
                    ' only for a violated rule.
                    oActions = Nothing

                    If oConds.ViolatesConditions(RDO_item, olItem, m_RDOSession, olApp) = True Then
                        WriteToLog("AllowedToSend", "Email violated conditions", False)

                        oActions = oRule.Actions()
                        oVia = oConds.ViolationDetails()

                        allowAgain = False
                        ' allowAgain goes in as False and may be set by the actions; it is read
                        ' below to decide whether later rules still get a chance to prompt.
                        bReturn = oActions.PerformActions(RDO_item, oVia, olItem, allowAgain)

                        If bReturn = False Then
                            Dim userSetting As Boolean
                            ' With AlwaysSendWanted on, a block from the actions becomes an allow
                            ' unless the actions report CancelWanted, so an explicit cancel still
                            ' stops the send.
                            userSetting = CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "AlwaysSendWanted", "False"))

                            If userSetting Then
                                bReturn = True
                                WriteToLog("AllowedToSend", "AlwaysSendWanted: " & userSetting, False)

                                If oActions.CancelWanted Then
                                    bReturn = False
                                    WriteToLog("AllowedToSend", "User cancelled send action", False)
                                End If
                            End If
                        End If

                        WriteToLog("AllowedToSend", "Email allowed to send: " & bReturn, False)
                        ' Tally and report are recorded for every violated rule with the final
                        ' decision, after the AlwaysSendWanted override has been applied.
                        IncrementTally(oRule, bReturn)

                        WriteReportingLog(oRule, bReturn, oVia)

                        If bReturn = False Then
                            oVia = Nothing
                            oActions = Nothing
                            oConds = Nothing
                            oRule = Nothing
                            Exit For
                        Else
                            If allowAgain = True Then
                                ' ShowMultiplePromptsWanted defaults to True. When it is False,
                                ' the first rule the user lets through ends the loop, and later
                                ' rules are not checked.
                                overrideReportWanted = CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "ShowMultiplePromptsWanted", "True"))
                                WriteToLog("AllowedToSend", "Multiple prompts allowed: " & overrideReportWanted, False)

                                If overrideReportWanted = False Then
                                    oVia = Nothing
                                    oActions = Nothing
                                    oConds = Nothing
                                    oRule = Nothing
                                    Exit For
                                End If
                            End If
                        End If

                        oVia = Nothing
                        oActions = Nothing
                    End If

                    oConds = Nothing
                    oRule = Nothing
                Next
            End If

            oRules = Nothing
            olApp = Nothing
        Else
            WriteToLog("AllowedToSend", "Disallowed class: " & olItem.MessageClass, False)
        End If

        RDO_item = Nothing

        Return bReturn

' Reached on errors outside the Resume Next stretch; after the message box the function returns
' the value bReturn had when the error happened.
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, 0,
                      "SafeguardSend.AllowedToSend")

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True when the item counts as signed. Four S/MIME-style message classes, compared
    ''' lower-cased, give True directly. Mail and post items of any other class are checked through
    ''' the security flags property. RDO objects are always checked that way, so bit 2 decides their
    ''' result even over a class match: flag 3 gives True, and flag 1 (encrypted only) gives False.
    ''' Any other item type keeps the class-based answer.
    ''' </summary>
    Private Function IsItSignedOrEncrypted(ByVal olEmail As Object) As Boolean
        On Error GoTo eh

        Dim msgClass As String
        Dim bSigned As Boolean

        Dim pa As Outlook.PropertyAccessor
        Dim flag As Long

        msgClass = olEmail.MessageClass
        msgClass = msgClass.ToLower

        Select Case msgClass
            Case "ipm.note.smime.multipartsigned"
                bSigned = True

            Case "ipm.note.secure.sign"
                bSigned = True

            Case "ipm.note.secure"
                bSigned = True

            Case "ipm.note.smime"
                bSigned = True

            Case Else
                bSigned = False
        End Select
        WriteToLog("SignedOrEncrypted", "MessageClass: " & msgClass & "; Signed: " & bSigned, False)

        If OutlookTypeName(olEmail) = "MailItem" Or
            OutlookTypeName(olEmail) = "PostItem" Then

            ' The class already marks the item as signed, so the property read is skipped.
            If bSigned = True Then
                ' Going through Select Case for MC reasons not required, so punt out
            Else
                pa = olEmail.PropertyAccessor
                ' A mail with no security flags set is neither signed nor encrypted: flag stays 0.
                On Error Resume Next
                flag = pa.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x6E010003")
                On Error GoTo eh
                ' 1 = encrypted, 2 = signed, 0 = neither

                WriteToLog("IsItSigned", "Original flag value is: " & flag, False)

                ' Bit 1 is only logged; only bit 2 changes the returned value.
                If (flag And 1) Then
                    WriteToLog("IsItSigned", "Encrypted: True", False)
                End If

                If (flag And 2) Then
                    WriteToLog("IsItSigned", "Signed: True", False)
                    bSigned = True
                Else
                    WriteToLog("IsItSigned", "Signed: False", False)
                    bSigned = False
                End If

                ' Releases the COM property accessor as soon as the flag has been read.
                YSUtil_DestroyComObject(pa)
                pa = Nothing
            End If
        Else
            If OutlookTypeName(olEmail).StartsWith("RDO") Then
                ' RDO objects expose the same property through Fields. It is read with no class
                ' shortcut, so the flag result replaces any class-based answer.
                flag = olEmail.Fields("http://schemas.microsoft.com/mapi/proptag/0x6E010003")

                WriteToLog("IsItSignedRDO", "Original flag value is: " & flag, False)

                If (flag And 1) Then
                    WriteToLog("IsItSignedRDO", "Encrypted: True", False)
                End If

                If (flag And 2) Then
                    WriteToLog("IsItSignedRDO", "Signed: True", False)
                    bSigned = True
                Else
                    WriteToLog("IsItSignedRDO", "Signed: False", False)
                    bSigned = False
                End If
            End If
        End If

        Return bSigned

' After the message box the function ends without a Return, so an error yields False.
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
                     "SafeguardSend.IsItSignedOrEncrypted")
    End Function

    ''' <summary>
    ''' Returns False when the FormsList setting excludes the class. It returns True otherwise,
    ''' including when the setting is empty or an error occurs. The setting is split by the keyword
    ''' parser with "; " as delimiter. Each phrase is compared, ignoring case, against the full
    ''' class name and, for names starting with "IPM.Note.", against the rest of the name. For
    ''' example, a phrase "Secure" excludes "IPM.Note.Secure" through its stripped form.
    ''' </summary>
    Private Function MyAllowedMessageClass(ByVal messageClassName As String) As Boolean
        On Error GoTo eh
        Dim bReturn As Boolean = True

        Dim outlookFormsList As String
        outlookFormsList = GetSetting(YSUtil_GetAppTitle(), m_section, "FormsList", "")

        If outlookFormsList <> "" Then
            Dim keyParser As New CKeywords
            Dim iCtr As Integer
            Dim v As String

            keyParser.KeywordListDelimiter = "; "
            keyParser.KeywordList = outlookFormsList

            For iCtr = 0 To keyParser.PhraseCount - 1
                v = keyParser.PhraseItem(iCtr)
                WriteToLog("AllowedMessageClass", "Checking " & messageClassName & " vs " & v, False)

                If messageClassName.Equals(v, StringComparison.CurrentCultureIgnoreCase) = True Then
                    Return False
                End If

                ' This prefix test is case-sensitive, so "ipm.note.secure" is only ever compared
                ' in full.
                If messageClassName.StartsWith("IPM.Note.") = True Then
                    Dim w As String
                    w = messageClassName.Replace("IPM.Note.", "")
                    WriteToLog("AllowedMessageClass", "Checking " & w & " vs " & v, False)

                    If w.Equals(v, StringComparison.CurrentCultureIgnoreCase) = True Then
                        Return False
                    End If
                End If
            Next
        End If

        Return bReturn

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
                      "SafeguardSend.AllowedMessageClass")

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the Drafts message whose subject equals subjectToLookFor exactly. It scans from the
    ''' last index back to 1 and takes the first hit. It returns Nothing when nothing matches or on
    ''' error. Both ByRef arguments are only read.
    ''' </summary>
    Private Function FindInDrafts(ByRef myRDOSession As RDOSession, ByRef subjectToLookFor As String) As RDOMail
        On Error GoTo eh

        Dim bFound As Boolean

        Dim RDODraftsFolder As RDOFolder
        Dim RDODraftsItems As RDOItems

        Dim i As Integer
        Dim cIt As Integer

        Dim RDOItem As RDOMail

        FindInDrafts = Nothing
        RDOItem = Nothing
        RDODraftsFolder = myRDOSession.GetDefaultFolder(rdoDefaultFolders.olFolderDrafts)
        RDODraftsItems = RDODraftsFolder.Items

        cIt = RDODraftsItems.Count

        For i = cIt To 1 Step -1
            ' Want by descending time of arrival, but classic Outlook grid is the other way
            ' and will return the wrong message

            RDOItem = RDODraftsFolder.Items.Item(i)
            If RDOItem.Subject = subjectToLookFor Then
                bFound = True
                Exit For
            End If

            RDOItem = Nothing
        Next

        ' With no match the result stays Nothing from the initialization above.
        If bFound = True Then
            FindInDrafts = RDOItem
        End If

        RDOItem = Nothing
        RDODraftsItems = Nothing
        RDODraftsFolder = Nothing

        Exit Function
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
                      "SafeguardSend.FindInDrafts")
        RDOItem = Nothing
        RDODraftsItems = Nothing
        RDODraftsFolder = Nothing
    End Function

End Class
