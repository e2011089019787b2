' Gathers shared setting key names, default HTML for a table of addresses and attachments, and
' small address helpers. FetchDomain cuts an SMTP address after its first '@'.
' GetExternalDomainCount runs each address through FetchDomain and counts distinct domains with
' IsOnTheList, which both tests a value and records it. StripQuotes removes one enclosing pair of
' single quotes. WriteToLog forwards a message, the caller's function name and an optional force
' flag to CLog under this module's section.
Imports System.Collections.ObjectModel
Imports ElnetoShared

Namespace SafeguardSendShared
Module SharedGlobals

    ''' <summary>
    ''' Changing this value changes the section under which every WriteToLog call from this module
    ''' records its messages.
    ''' </summary>
    Public Const m_section As String = "SafeguardSend"
    Public Const m_friendlyName As String = "Safeguard Send"

    Public Const m_licensePDFOne As String = "YOUR-PDFONE-LICENSE-KEY"

    Public Const m_licenseDocumentStudio As String = "YOUR-DOCUMENTSTUDIO-LICENSE-KEY"


    ' key outside domains
    Public Const m_prefPromptForOutsideDomainsWanted As String = "PromptForOutsideDomainsWanted"
    Public Const m_prefListOfOutsideDomains As String = "ListOfOutsideDomains"
    Public Const m_prefMessageForOutsideDomains As String = "MessageForOutsideDomains"

    ' title for outside domains
    Public Const m_prefMessageForOutsideDomainsTitle As String = "MessageForOutsideDomainsTitle"

    ' key email addresses, domains
    Public Const m_prefPromptForEmailAddressesDomainsWanted As String = "PromptForEmailAddressesDomainsWanted"
    Public Const m_prefListOfEmailAddressesDomains As String = "ListOfEmailAddressesDomains"
    Public Const m_prefMessageForEmailAddressesDomains As String = "MessageForEmailAddressesDomains"

    ' title for email addresses, domains
    Public Const m_prefTitleForEmailAddressesDomains As String = "TitleForEmailAddressesDomains"

    ' Key words
    Public Const m_prefPromptForKeywordsWanted As String = "PromptForKeywordsWanted"
    Public Const m_prefListOfKeywords As String = "ListOfKeywords"
    Public Const m_prefMessageForKeywords As String = "MessageForKeywords"

    ' Number of Recipients
    Public Const m_prefPromptForNumberOfRecipientsWanted As String = "PromptForNumberOfRecipientsWanted"
    Public Const m_prefNumberOfRecipients As String = "NumberOfRecipients"
    Public Const m_prefSeparateDLsWanted As String = "SeparateDLsWanted"
    Public Const m_prefMessageForNumberOfRecipients As String = "MessageForNumberOfRecipients"

    ' blank subject
    Public Const m_prefPromptForBlankSubjectWanted As String = "PromptForBlankSubjectWanted"
    Public Const m_prefMessageForBlankSubject As String = "MessageForBlankSubject"

    ' any send
    Public Const m_prefPromptForAnySendWanted As String = "PromptForAnySendWanted"
    Public Const m_prefMessageForAnySend As String = "MessageForAnySend"


    ' regular expression
    Public Const m_prefRegularExpression As String = "RegularExpressionPattern"

    Public Const m_prefFetchSettingsExchangePublicFolder As String = "FetchSettingsExchangePublicFolder"
    Public Const m_prefFetchSettingsNetworkLocation As String = "FetchSettingsNetworkLocation"
    Public Const m_prefSeparatePromptsWanted As String = "SeparatePromptsWanted"

    ' image location
    Public Const m_prefImageFileLocation As String = "ImageFileLocation"
    Public Const m_prefImageAllowOCR As String = "ImageAllowOCR"
    Public Const m_prefImageOCRMethod As String = "ImageOCRMethod"

    Public Const m_prefEditorContentsLocation As String = "EditorContentsLocation"
    Public Const m_prefDefaultContentsFileLocation As String = "DefaultContentsFileLocation"

    ' maximum counts
    Public Const m_prefMaxAddressesToShow As String = "MaxAddressesToShow"
    Public Const m_prefMaxAttachmentsToShow As String = "MaxAttachmentsToShow"
    Public Const m_prefMaxKeywordsToShow As String = "MaxKeywordsToShow"

    ' tallies
    Public Const m_prefTalliesWanted As String = "TalliesWanted"
    Public Const m_prefTalliesFilePath As String = "TalliesFilePath"

    Public Const m_prefRule As String = "Rule"
    Public Const m_prefCondition As String = "Condition"
    Public Const m_prefAction As String = "Action"
    Public Const m_prefWanted As String = "Wanted"
    Public Const m_prefRuleCount As String = "RuleCount"
    ' rule conditions
    Public Const m_prefConditionAttachmentContains As String = "ConditionAttachmentContains"
    Public Const m_prefConditionAttachmentNameContains As String = "ConditionAttachmentNameContains"
    Public Const m_prefConditionBodyContains As String = "ConditionBodyContains"
    Public Const m_prefConditionBodyContainsType As String = "ConditionBodyContainsType"
    Public Const m_prefConditionDomainToMatch As String = "ConditionDomainToMatch"
    Public Const m_prefConditionFromAddressContains As String = "ConditionFromAddressContains"
    Public Const m_prefConditionHasNumberOfAttachmentsCount As String = "ConditionHasNumberOfAttachmentsCount"
    Public Const m_prefConditionHasAttachmentMatchType As String = "ConditionHasAttachmentMatchType"
    Public Const m_prefConditionHavingDomains As String = "ConditionHavingDomains"
    Public Const m_prefConditionNotHavingDomains As String = "ConditionNotHavingDomains"
    Public Const m_prefConditionNumberOfRecipients As String = "ConditionNumberOfRecipients"
    Public Const m_prefConditionSendingReplies As String = "ConditionSendingReplies"
    Public Const m_prefConditionSendingToDistributionLists As String = "ConditionSendingToDistributionLists"
    Public Const m_prefConditionSeparateDLsWanted As String = "ConditionSeparateDLsWanted"
    Public Const m_prefConditionSubjectContains As String = "ConditionSubjectContains"
    Public Const m_prefConditionSubjectContainsType As String = "ConditionSubjectContainsType"
    Public Const m_prefConditionUserDefinedButtons As String = "ConditionUserDefinedButtons"
    Public Const m_prefConditionUserDomains As String = "ConditionUserDomains"
    Public Const m_prefConditionReplyCountLowThreshold As String = "ConditionReplyCountLowThreshold"
    Public Const m_prefConditionReplyCountHighThreshold As String = "ConditionReplyCountHighThreshold"

    ' rule actions
    Public Const m_prefActionNumberOfRepliesLowThresholdText As String = "ActionNumberOfRepliesLowThresholdText"
    Public Const m_prefActionNumberOfRepliesHighThresholdText As String = "ActionNumberOfRepliesHighThresholdText"
    Public Const m_prefActionDisplayWanted As String = "ActionDisplayWanted"
    Public Const m_prefActionDisplayStyleWanted As String = "ActionDisplayStyleWanted"
    Public Const m_prefActionDisplayPromptTitle As String = "ActionDisplayPromptTitle"
    Public Const m_prefActionDisplayPromptText As String = "ActionDisplayPromptText"
    Public Const m_prefActionDisplayButtons As String = "ActionDisplayButtons"
    Public Const m_prefActionDisplayGridStyleWanted As String = "ActionDisplayGridStyleWanted"
    Public Const m_prefActionDisplayHTMLPromptFile As String = "ActionDisplayHTMLPromptFile"

    Public Const m_prefActionCCBCCWanted As String = "ActionCCBCCWanted"
    Public Const m_prefActionCCBCC As String = "ActionCCBCC"
    Public Const m_prefActionCCBCCRecipients As String = "ActionCCBCCRecipients"
    Public Const m_prefActionAddToSubjectWanted As String = "ActionAddToSubjectWanted"
    Public Const m_prefActionAddTextToSubjectStyle As String = "ActionAddTextToSubjectStyle"
    Public Const m_prefActionAddTextToSubject As String = "ActionAddTextToSubject"
    Public Const m_prefActionAddToBodyWanted As String = "ActionAddToBodyWanted"
    Public Const m_prefActionAddTextToBodyStyle As String = "ActionAddTextToBodyStyle"
    Public Const m_prefActionAddTextToBody As String = "ActionAddTextToBody"
    Public Const m_prefActionShareFileWanted As String = "ActionShareFileWanted"
    Public Const m_prefActionShareFileButtonText As String = "ActionShareFileButtonText"

    Public Const m_prefActionStopMessageWanted As String = "ActionStopMessageWanted"
    Public Const m_prefAlwaysSendWanted As String = "AlwaysSendWanted"

    ' dates
    Public Const m_prefDateFormat As String = "DateFormat"
    Public Const m_prefTimeFormat As String = "TimeFormat"
    Public Const m_prefShowDomainsOnly As String = "ShowDomainsOnly"

    ' window
    Public Const m_prefWindowCaption As String = "WindowCaption"
    Public Const m_prefFormBorderStyleWanted As String = "FormBorderStyleWanted"
    Public Const m_prefAllowResizing As String = "AllowResizing"
    Public Const m_prefWhatToDisplay As String = "WhatToDisplay"
    Public Const m_prefButtonRandomPlacementsWanted As String = "ButtonRandomPlacementsWanted"

    ' user must acknowledge violations
    Public Const m_prefUserAcknowledgeWanted As String = "UserAcknowledgeWanted"

    Public Const m_prefPullFilenamesFromLinksWanted As String = "PullFilenamesFromLinksWanted"
    Public Const m_prefPullFilenamesFromLinksKeyword As String = "PullFilenamesFromLinksKeyword"

    Public Const m_prefMaxNumberOfDLRecipients As String = "MaxNumberOfDLRecipients"
    Public Const m_prefCaseSensitiveDomainsWanted As String = "CaseSensitiveDomainsWanted"

    ' show the please wait form during lengthy operations wanted
    Public Const m_prefShowPleaseWait As String = "ShowPleaseWait"
    Public Const m_prefShowPleaseWaitOCR As String = "ShowPleaseWaitOCR"

    ' maximum window height
    Public Const m_prefMaxWindowHeight As String = "MaxWindowHeight"

    ' storage for User Defined forms
    Public Const m_prefFormsList As String = "FormsList"
    Public Const m_prefShowMultiplePromptsWanted As String = "ShowMultiplePromptsWanted"
    Public Const m_prefShowAllEmailAddressesWhenSendingToMoreThanOneExternalDomain As String = "ShowAllEmailAddressesWhenSendingToMoreThanOneExternalDomain"
    Public Const m_prefSkipBCCRecipientsWanted As String = "SkipBCCRecipientsWanted"
    Public Const m_prefCaseSensitivityWanted As String = "CaseSensitivityWanted"
    Public Const m_prefExaminePrivateDLsWanted As String = "ExaminePrivateDLsWanted"

    ' reporting
    Public Const m_prefReportingWanted As String = "ReportingWanted"
    Public Const m_prefReportingLogDirectory As String = "ReportingLogDirectory"
    Public Const m_prefReportingCSVFilePath As String = "ReportingCSVFilePath"
    Public Const m_prefExamineExchangeDLsWanted As String = "ExamineExchangeDLsWanted"

    ' rule locking
    Public Const m_prefLockedRulesCount As String = "LockedRulesCount"
    Public Const m_prefLockedRulesCountDisabled As String = "LockedRulesCountDisabled"

    ' button flat style wanted
    Public Const m_prefButtonFlatStyleWanted As String = "ButtonFlatStyleWanted"

    ' button flat style
    Public Const m_prefButtonFlatStyle As String = "ButtonFlatStyle"

    ' button fore color
    Public Const m_prefButtonForeColor As String = "ButtonForeColor"

    ' button back color
    Public Const m_prefButtonBackColor As String = "ButtonBackColor"

    ' button back color disabled
    Public Const m_prefButtonBackColorDisabled As String = "ButtonBackColorDisabled"

    ' icon customization wanted
    Public Const m_prefIconCustomizationWanted As String = "IconCustomizationWanted"

    'HTML tables wanted
    Public Const m_prefHTMLTableWanted As String = "HTMLTableWanted"

    ''' <summary>
    ''' These constant names start with TableHTML while their values start with HTMLTable, so when
    ''' tracing a stored setting, search by the value rather than the constant name.
    ''' </summary>
    Public Const m_prefTableHTMLStyleEmailAddressesPreamble As String = "HTMLTableStyleEmailAddressesPreamble"
    Public Const m_prefTableHTMLStyleEmailAddressesPost As String = "HTMLTableStyleEmailAddressesPost"
    Public Const m_prefTableHTMLStyleAttachmentsPreamble As String = "HTMLTableStyleAttachmentsPreamble"
    Public Const m_prefTableHTMLStyleAttachmentsPost As String = "HTMLTableStyleAttachmentsPost"

    'HTML preamble
    Public Const m_prefHTMLTablePreamble As String = "HTMLTablePreamble"

    'HTML post text
    Public Const m_prefHTMLTablePostText As String = "HTMLTablePostText"
    Public Const m_prefHTMLTablePostTextMessage As String = "HTMLTablePostTextMessage"
    ''' <summary>
    ''' In the defaults that follow, id t01 on the nested table and its header cells matches the
    ''' table#t01, th#t01 and td#t01 selectors of the default style. The preamble opens an outer row
    ''' and cell spanning two columns and leaves the nested table open after its Type / Email
    ''' Address or Attachment header row, so data rows go between preamble and post text. The post
    ''' text closes the nested table, then holds the literal %TableHTMLPostTextMessage% token, then
    ''' closes the outer cell and row.
    ''' </summary>
    Public Const m_prefHTMLTableStyle As String = "HTMLTableStyle"

    'Default HTML table Style
    Public Const m_defaultTableStyle As String = "<style> " & _
                            "table#t01 {font-family: arial, sans-serif; border-collapse: collapse; width: 97%;} " & _
                            "th#t01 {border: 1px solid #dddddd; text-align: left; padding: 8px; background-color: #dddddd} " & _
                            "td#t01 {border: 1px solid #dddddd; text-align: left; padding: 8px;} " & _
                            "</style>"

    'Default start of table
    Public Const m_defaultTableHTMLPreamble As String = "<tr colspan=""2""><td colspan=""2"">" & _
                                "<table id=""t01"">" & _
                                "<tr id=""t01"">" & _
                                "<th id=""t01"">Type</th>" & _
                                "<th id=""t01"">Email Address or Attachment</th>" & _
                                "</tr>"

    'Default end of table
    Public Const m_defaultTableHTMLPostText As String = "</table>" & "%TableHTMLPostTextMessage%" & "</td></tr>"


    Public Function StripQuotes(ByVal emailTo As String) As String

        Dim firstChar As String
        Dim lastChar As String

        ' see if the e-mail address has leading and trailing single quotes
        ' (they'll prevent sending from working)
        firstChar = Left$(emailTo, 1)
        lastChar = Right$(emailTo, 1)

        If firstChar = "'" And lastChar = "'" Then

            ' strip the leading and trailing quotes
            StripQuotes = Mid$(emailTo, 2, Len(emailTo) - 2)
        Else
            StripQuotes = emailTo
        End If

    End Function


    Public Function FetchDomain(ByVal mySMTPAddress As String) As String

        Dim pos As Integer
        Dim domainVal As String = ""


        ' strip out everything from the '@' onwards to get the domain
        pos = InStr(1, mySMTPAddress, "@")
        If pos = 0 Then

            ' shouldn't get here (unless it is a REALLY bad SMTP address)
            CYSUtil.YSUtil_MsgBox("Error occurred fetching domain for SMTP: '" & mySMTPAddress & "'", MsgBoxStyle.OkOnly, "")

        Else
            ' strip everything before/including the '@' to select just the domain
            domainVal = Right$(mySMTPAddress, Len(mySMTPAddress) - pos)
        End If

        ' domainVal starts as "", which is what the no-'@' branch returns.
        Return domainVal

    End Function

    ''' <summary>
    ''' Simple list comparison test.  If NOT on the list, the value is added!
    ''' </summary>
    Private Function IsOnTheList(ByVal theList As Collection(Of String), ByVal value As String) As Boolean

        ' Each call scans the whole list with the = operator. Because a miss appends the value,
        ' two calls with the same value give False then True, which is how GetExternalDomainCount
        ' counts each domain once. Duplicates never enter the list through this function.
        Dim itemIndex As Integer

        IsOnTheList = False

        ' With an empty list the loop body never runs, so the value is added and False is
        ' returned.
        For itemIndex = 0 To theList.Count - 1

            If value = theList.Item(itemIndex) Then

                IsOnTheList = True

                Exit Function
            End If

        Next itemIndex

        ' add to the list
        theList.Add(value)

        IsOnTheList = False

        Exit Function


    End Function


    Public Function GetExternalDomainCount(ByVal listOfExternalAddresses As Collection(Of String)) As Integer


        ' Any runtime error in the loop, such as a Nothing list whose Count cannot be read, jumps
        ' to lbl_error.
        On Error GoTo lbl_error

        Dim theDomains As Collection(Of String)
        Dim index As Integer
        Dim theSMTP As String
        Dim theDomain As String
        Dim uniqueExternalDomainCount As Integer

        ' initialize, assume no external domains
        uniqueExternalDomainCount = 0

        ' create collection of unique domains
        theDomains = New Collection(Of String)

        ' for every address, create collection of domains, incrementing count for EVERY
        ' one NOT ON THE LIST!!!
        For index = 0 To listOfExternalAddresses.Count - 1

            ' fetch SMTP address
            theSMTP = listOfExternalAddresses(index)

            ' fetch external domain
            theDomain = FetchDomain(theSMTP)

            ' add ONLY if NOT ON THE LIST (and increment tally also)
            If Not IsOnTheList(theDomains, theDomain) Then

                uniqueExternalDomainCount = uniqueExternalDomainCount + 1

            End If
        Next index

        ' The local list is needed only for this count and is dropped before returning.
        theDomains = Nothing

        GetExternalDomainCount = uniqueExternalDomainCount

        Exit Function

' Reached only on a runtime error. The function result has not been assigned yet, so after the
' message box the caller receives 0, the same result as for an empty list.
lbl_error:

        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SafeguardSend.GetExternalDomainCount")

        Exit Function

    End Function

    ''' <summary>
    ''' Creates a new CLog for each message and passes this module's section, the caller's function
    ''' name, the text and forceIt, which defaults to False. What happens to the message is decided
    ''' inside SaveMessage.
    ''' </summary>
    Public Sub WriteToLog(functionName As String, msg As String, Optional forceIt As Boolean = False)

        Dim myLog As New CLog

        myLog.SaveMessage(m_section, functionName, msg, forceIt)

        myLog = Nothing

    End Sub


End Module
End Namespace
