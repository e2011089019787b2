Option Explicit On

Imports System
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports System.Xml

Partial Public Class CSafeguardSend
    Implements IModuleAPI

    ''' <summary>
    ''' Parses theXMLString and turns each enabled prompt flag into one or more numbered
    ''' send-warning rules in the per-user settings under m_section. It then copies the three lists
    ''' of registry entries. SaveSetting stores values under the current user's VB and VBA Program
    ''' Settings key. Returns True when everything was read and saved. On any error it shows a
    ''' message with the step reached and returns False.
    ''' </summary>
    Private Function ReadSettingsFromXML(theXMLString As String) As Boolean
        ' Any exception from here on jumps to eh, which shows nStep and returns False without
        ' rethrowing. Settings saved before the failure stay saved, so an error late in the XML
        ' still leaves the earlier rules and entries written.
        On Error GoTo eh

        ' Startup runs this import up to twice: first through FetchSettingsFromNetworkLocation,
        ' then through FetchSettingsFromExchange, when both sources are configured. The second
        ' import writes after the first, so its rules and entries overwrite any keys with the same
        ' names. FormXMLWarningPrompt runs after both imports and reads the HTMLWarningPrompt
        ' value saved here. The XML object variables are declared once and reassigned in each
        ' section. Setting them to Nothing between sections only drops the references, because
        ' every later read assigns them again first.
        Dim xmlDoc As Xml.XmlDocument = Nothing
        Dim xmlNode As Xml.XmlNode = Nothing
        Dim xmlNodes As Xml.XmlNodeList = Nothing
        Dim xmlChildNodes As Xml.XmlNodeList = Nothing
        ' i is an Integer, so "For i = 1 To lNumber" with lNumber 0 makes no passes. lNumber
        ' always holds the child count of whichever list is being joined or copied at that moment.
        Dim i, lNumber As Integer

        Dim PromptForOutsideDomainsWanted As Integer
        ' The three list strings start empty because the join loops append the first child to the
        ' current value rather than assigning it. A leftover value would end up in front of the
        ' joined list.
        Dim ListOfOutsideDomains As String = ""
        Dim MessageForOutsideDomains As String
        Dim PromptForEmailAddressesDomainsWanted As Integer
        Dim ListOfEmailAddressesDomains As String = ""
        Dim MessageForEmailAddressesDomains As String
        Dim PromptForKeywordsWanted As Integer
        Dim ListOfKeywords As String = ""
        Dim MessageForKeywords As String
        Dim PromptForNumberOfRecipientsWanted As Integer
        ' The count is held as an Integer and written back later with CStr. For example, element
        ' text "25" is stored as "25".
        Dim NumberOfRecipients As Integer
        ' SeparateDLsWanted is kept as the number read, not turned into True or False, before it
        ' is saved.
        Dim SeparateDLsWanted As Integer
        Dim MessageForNumberOfRecipients As String
        Dim PromptForBlankSubjectWanted As Integer
        Dim MessageForBlankSubject As String
        Dim PromptForAnySendWanted As Integer
        ' This empty start value is what the any-send rule stores as its prompt text when
        ' MessageForAnySend is absent from the XML.
        Dim MessageForAnySend As String = ""

        ' The result stays False unless the end of the success path is reached.
        ReadSettingsFromXML = False

        ' A new document is built on every call, so no nodes from an earlier import, such as the
        ' network file read before the Exchange item, carry into this parse.
        xmlDoc = New Xml.XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities named in the
        ' document.
        xmlDoc.XmlResolver = Nothing
        ' This local value is saved to the HTMLWarningPrompt setting only when it is not empty.
        ' FetchHTMLWarningText returns that setting ahead of its built-in per-user fallback.
        Dim HTMLWarningPrompt As String
        Dim bResult As Boolean
        ' nStep records which part of the XML is being handled so the error message can say where
        ' the import stopped. The values are labels, not line numbers.
        Dim nStep As Integer = 2

        bResult = True
        ' Malformed XML throws here and reaches eh with nStep still 2, so the function returns
        ' False before any setting is saved.
        xmlDoc.LoadXml(theXMLString)
        ' This line is reached only after a successful parse. bResult is not changed after being
        ' set True above, so the log always reports True.
        Globals.WriteToLog("ReadSettingsFromXML", "Read XML successfully: " & bResult, False)
        If bResult = True Then
            '****************************************************************
            'prompt for outside domains
            '****************************************************************
            nStep = 10
            ' Each section reads its flag, then its list when the flag is on, then its message.
            ' nStep is set before each read, so a failure names the element being read. For
            ' example, 12 means the outside domain list and 14 means its message.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForOutsideDomainsWanted")
            ' GetElementsByTagName searches the whole document, and Item(0) takes the first match
            ' in document order whatever its parent. If the element is missing, Item(0) is Nothing
            ' and InnerText throws, so every flag, count and message read without a guard is
            ' required. The text is converted implicitly to Integer: 0 turns the rule off, any
            ' other number turns it on, and non-numeric text raises an error.
            PromptForOutsideDomainsWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            ' If the flag is on but ListOfOutsideDomains is missing, the failure is reported with
            ' nStep 12 and nothing has been saved yet.
            nStep = 12
            ' The list is read only when the rule is on, so the list element may be absent when
            ' the flag is 0. When the flag is on, the element must exist or ChildNodes throws.
            If PromptForOutsideDomainsWanted <> 0 Then
                ' Only the first ListOfOutsideDomains element in document order is used. A second
                ' one elsewhere in the document is ignored.
                xmlNodes = xmlDoc.GetElementsByTagName("ListOfOutsideDomains")
                xmlNode = xmlNodes.Item(0)

                ' PreserveWhitespace keeps its default of False, so indentation between child
                ' elements does not create extra children, and a pretty-printed list joins without
                ' blank entries. A list written as plain text, such as a.com; b.com directly
                ' inside the element, has a single text child and is copied as it stands.
                xmlChildNodes = xmlNode.ChildNodes
                xmlNode = Nothing
                xmlNodes = Nothing

                ' Each child's InnerText is joined with "; ". For example, children a.com and
                ' b.com give "a.com; b.com", a single child gives "a.com" and an empty element
                ' gives "". Child nodes of any type count, so a comment inside the list adds its
                ' text as an entry.
                lNumber = xmlChildNodes.Count
                ' i counts from 1 while ChildNodes is indexed from 0, hence Item(i - 1).
                For i = 1 To lNumber
                    xmlNode = xmlChildNodes.Item(i - 1)
                    ' The first child is appended with no separator, so the joined text never
                    ' starts with "; ".
                    If i = 1 Then
                        ListOfOutsideDomains = ListOfOutsideDomains & xmlNode.InnerText
                    Else
                        ' Child element names are not checked, so children named Domain, Item or
                        ' anything else all add their text in the same way.
                        ListOfOutsideDomains = ListOfOutsideDomains & "; " & xmlNode.InnerText
                    End If
                    xmlNode = Nothing
                Next
            End If
            ' A missing MessageForOutsideDomains element stops the import with nStep 14, even when
            ' the flag is 0.
            nStep = 14
            ' The message is read whether or not the rule is on, so this element must exist even
            ' when PromptForOutsideDomainsWanted is 0.
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForOutsideDomains")
            ' InnerText drops any markup inside the message. For example, a message containing a
            ' bold element with Note inside is stored as "Note". Only the HTMLWarningPrompt read
            ' further down keeps markup.
            MessageForOutsideDomains = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing
            '****************************************************************

            '****************************************************************
            'prompt for email addresses with domains
            '****************************************************************
            nStep = 20
            ' Listed-domain section. Its flag, list and message report nStep 20, 22 and 24 when
            ' they fail.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForEmailAddressesDomainsWanted")
            ' This flag follows the same rules as the outside domains flag: it is required,
            ' numeric, and 0 means off.
            PromptForEmailAddressesDomainsWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            ' As with the outside domains, the list element is needed only when this flag is not
            ' 0.
            nStep = 22
            If PromptForEmailAddressesDomainsWanted <> 0 Then
                xmlNodes = xmlDoc.GetElementsByTagName("ListOfEmailAddressesDomains")
                ' Only the first ListOfEmailAddressesDomains element in document order is read.
                xmlNode = xmlNodes.Item(0)

                xmlChildNodes = xmlNode.ChildNodes
                xmlNode = Nothing
                xmlNodes = Nothing

                ' The children are joined exactly as in the outside-domain loop. For example,
                ' a.com and b.org give "a.com; b.org".
                lNumber = xmlChildNodes.Count
                For i = 1 To lNumber
                    xmlNode = xmlChildNodes.Item(i - 1)
                    If i = 1 Then
                        ListOfEmailAddressesDomains = ListOfEmailAddressesDomains & xmlNode.InnerText
                    Else
                        ListOfEmailAddressesDomains = ListOfEmailAddressesDomains & "; " & xmlNode.InnerText
                    End If
                    xmlNode = Nothing
                Next
            End If
            ' MessageForEmailAddressesDomains is read whatever the flag says, so it must be
            ' present in every XML.
            nStep = 24
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForEmailAddressesDomains")
            MessageForEmailAddressesDomains = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing
            '****************************************************************

            '****************************************************************
            'prompt for keywords
            '****************************************************************
            nStep = 30
            ' Keyword section. The flag reports nStep 30, the list 32 and the message 36 on
            ' failure.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForKeywordsWanted")
            PromptForKeywordsWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            nStep = 32
            ' When keywords are off, ListOfKeywords stays empty and none of the four keyword rules
            ' is written.
            If PromptForKeywordsWanted <> 0 Then
                xmlNodes = xmlDoc.GetElementsByTagName("ListOfKeywords")
                ' Only the first ListOfKeywords element is read. A child holding a phrase with
                ' spaces, such as "credit card", stays whole, because "; " is added only between
                ' children.
                xmlNode = xmlNodes.Item(0)

                xmlChildNodes = xmlNode.ChildNodes
                xmlNode = Nothing
                xmlNodes = Nothing

                ' One joined list serves all four keyword rules, so it is built once here and
                ' stored four times below.
                lNumber = xmlChildNodes.Count
                For i = 1 To lNumber
                    xmlNode = xmlChildNodes.Item(i - 1)
                    If i = 1 Then
                        ListOfKeywords = ListOfKeywords & xmlNode.InnerText
                    Else
                        ListOfKeywords = ListOfKeywords & "; " & xmlNode.InnerText
                    End If
                    xmlNode = Nothing
                Next
            End If
            nStep = 36
            ' MessageForKeywords becomes the prompt text of all four keyword rules. There is no
            ' separate message per keyword rule.
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForKeywords")
            MessageForKeywords = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing
            '****************************************************************

            '****************************************************************
            'prompt for number of recipients
            '****************************************************************
            nStep = 40
            ' Recipient-count section. The flag, count, DL option and message report nStep 40, 42,
            ' 44 and 46.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForNumberOfRecipientsWanted")
            PromptForNumberOfRecipientsWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            nStep = 42
            xmlNodes = xmlDoc.GetElementsByTagName("NumberOfRecipients")
            ' This is read even when the count rule is off. NumberOfRecipients and
            ' SeparateDLsWanted must be present and numeric in every XML, or the import stops
            ' here.
            NumberOfRecipients = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing
            nStep = 44
            ' A non-numeric SeparateDLsWanted stops the import with nStep 44, even when the count
            ' rule is off.
            xmlNodes = xmlDoc.GetElementsByTagName("SeparateDLsWanted")
            SeparateDLsWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            nStep = 46
            ' MessageForNumberOfRecipients is required whether or not the count rule is on.
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForNumberOfRecipients")
            MessageForNumberOfRecipients = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing
            '****************************************************************

            '****************************************************************
            'prompt for blank subject
            '****************************************************************
            nStep = 50
            ' Blank-subject section. It has only a flag and a message, with no list, reported as
            ' nStep 50 and 54.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForBlankSubjectWanted")
            PromptForBlankSubjectWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            nStep = 54
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForBlankSubject")
            ' This message is required even when PromptForBlankSubjectWanted is 0.
            MessageForBlankSubject = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            '****************************************************************
            'prompt for any send
            '****************************************************************
            nStep = 60
            ' Any-send section. Its flag at nStep 60 is required like every other flag, but its
            ' message at nStep 61 is not.
            xmlNodes = xmlDoc.GetElementsByTagName("PromptForAnySendWanted")
            PromptForAnySendWanted = xmlNodes.Item(0).InnerText
            xmlNodes = Nothing

            ' This message is optional: when it is missing, the any-send prompt text stays empty.
            nStep = 61
            xmlNodes = xmlDoc.GetElementsByTagName("MessageForAnySend")
            ' Count is checked before Item(0), so an absent element leaves the empty start value
            ' in place instead of raising an error.
            If Not xmlNodes Is Nothing AndAlso xmlNodes.Count > 0 Then
                MessageForAnySend = xmlNodes.Item(0).InnerText
            End If
            xmlNodes = Nothing

            ' Resetting to empty here means that, for any User value other than the two below,
            ' nothing is written to HTMLWarningPrompt.
            HTMLWarningPrompt = ""
            ' User is compared with two exact strings, and HTMLWarningPrompt is read only for
            ' those values. InnerXml keeps the child markup, unlike the InnerText used elsewhere.
            ' This element is optional: when it is missing, the prompt stays empty.
            If User = "Fabrikam Group" Or User = "Fabrikam Holdings" Then
                ' This step is reached only for the two User values tested above. nStep 62 marks a
                ' failure while the HTML prompt is being read.
                nStep = 62
                HTMLWarningPrompt = ""
                xmlNodes = xmlDoc.GetElementsByTagName("HTMLWarningPrompt")
                If Not xmlNodes Is Nothing AndAlso xmlNodes.Count > 0 Then
                    ' InnerXml returns the markup between the tags. For example, an
                    ' HTMLWarningPrompt element wrapping a paragraph returns that paragraph markup
                    ' with its tags intact. FetchHTMLWarningText later returns this, and
                    ' FormXMLWarningPrompt writes it into the body of EditorContents.xml.
                    HTMLWarningPrompt = xmlNodes.Item(0).InnerXml
                End If
                xmlNodes = Nothing
            End If

            ' nStep stays 70 through every rule save and through EnsureResiliencyAddInDefaults. An
            ' error anywhere in that span is reported as 70, whichever rule was being written.
            nStep = 70
            'save the prompt for outside domains rule
            i = 0

            ' From here i is the rule number; it was only a loop counter above. Rules are numbered
            ' without gaps in a fixed order: outside domains, listed domains, the four keyword
            ' rules, recipient count, blank subject, any send. For example, with only keywords and
            ' recipient count turned on, the keyword rules are 1 to 4, the count rule is 5 and
            ' RuleCount ends at 5.
            If PromptForOutsideDomainsWanted <> 0 Then
                ' i is 0 on entry, so the outside-domain rule, when it is on, is always rule 1.
                i = i + 1
                ' RuleCount is rewritten after every increment, so it always equals the highest
                ' rule number saved so far. When no rule is turned on it is never written, and
                ' whatever value was stored earlier stays.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                ' Every rule writes its full set of keys, including the off flags and empty lists.
                ' This overwrites anything an earlier run left at the same rule number.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                ' In the outside-domain rule, ConditionNotHavingDomainsWanted is the only
                ' condition flag set to True, so this rule rests on the list stored under
                ' ConditionNotHavingDomains below.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                ' ConditionHasNumberOfAttachmentsCount "1" and ConditionHasAttachmentMatchType "2"
                ' are written identically in every generated rule, always with their Wanted flag
                ' False.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                ' The joined outside-domain list is stored as the exclusion list. An empty list
                ' element, with the flag on, stores "".
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", ListOfOutsideDomains)
                ' ConditionNumberOfRecipients is "0" in every generated rule except the
                ' recipient-count rule, which stores the number read from the XML.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                ' Every generated rule writes the same action keys with the same values, except
                ' ActionDisplayPromptText. The rules differ only in their condition keys and their
                ' prompt text.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                ' This same title is used by all generated rules, including the keyword,
                ' blank-subject and any-send rules.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                ' The message text from the XML becomes the prompt text exactly as it was read.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForOutsideDomains)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                ' ActionDisplayButtons "4" and ActionDisplayStyleWanted "Standard" are the same in
                ' all generated rules.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                ' The path is built from the add-in's folder when the settings are saved. If the
                ' add-in moves, the stored path keeps pointing at the old folder until this runs
                ' again.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                ' The subject and body actions are written as off with empty text in every rule.
                ' Their Prepend and Top styles are still stored, so each rule has a complete set
                ' of action keys.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If
            'save the prompt for email recipient with domains rule

            If PromptForEmailAddressesDomainsWanted <> 0 Then
                ' This rule is number 2 when the outside-domain rule was saved, and number 1
                ' otherwise.
                i = i + 1
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                ' The listed-domain rule mirrors the outside-domain rule.
                ' ConditionHavingDomainsWanted is True and ConditionNotHavingDomainsWanted is
                ' False.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                ' The joined listed-domain list is stored as the domains to match, in the same ";
                ' " separated form.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", ListOfEmailAddressesDomains)
                ' The exclusion list is cleared here, so a rule number that held an outside-domain
                ' rule on an earlier import does not keep its old list.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                ' The prompt text for this rule comes from MessageForEmailAddressesDomains.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForEmailAddressesDomains)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If

            'save the prompt for keywords rule

            If PromptForKeywordsWanted <> 0 Then
                ' The keyword list drives four rules: subject, body, attachment name and
                ' attachment contents. Each gets its own rule number and the same
                ' MessageForKeywords text, so turning keywords on adds four to RuleCount.
                i = i + 1
                ' The subject keyword rule takes the next number after the domain rules. For
                ' example, it is 3 when both domain rules are on and 1 when neither is.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                ' Only the subject flag is on in this rule. The body, attachment-name and
                ' attachment-contents rules below each turn on exactly one different flag.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                ' The keyword list goes under ConditionSubjectContains, the key that matches the
                ' flag turned on above. The other three Contains keys stay empty.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", ListOfKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")

                'save the prompt for keyword in body rule
                i = i + 1
                ' The body keyword rule is always numbered one past the subject keyword rule.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                ' ConditionBodyContainsWanted True pairs with the keyword list stored under
                ' ConditionBodyContains further down.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", ListOfKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                ' ConditionSubjectContains is emptied here, so this body rule does not also carry
                ' the subject list that the previous rule stored under its own number.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")

                'save the prompt for keyword in attachment name rule
                i = i + 1
                ' The attachment-name keyword rule is numbered two past the subject keyword rule.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                ' The same joined keyword list is matched here against attachment names.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", ListOfKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")

                'save the prompt for keyword in attachment contents rule
                i = i + 1
                ' The attachment-contents keyword rule is the last of the four. With both domain
                ' rules also on, it is rule 6.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                ' The keyword list is stored a fourth time, now under ConditionAttachmentContains.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", ListOfKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForKeywords)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If

            'save the prompt for number of recipients rule

            If PromptForNumberOfRecipientsWanted <> 0 Then
                ' Recipient-count rule. With every section on it is rule 7, and with only this
                ' section on it is rule 1.
                i = i + 1
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                ' The count is written back as text with CStr. For example, element text "25"
                ' becomes 25 and is stored as "25".
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", CStr(NumberOfRecipients))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                ' The number is stored as text, such as "0" or "1", whereas every other rule
                ' stores "False" under this key.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", CStr(SeparateDLsWanted))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                ' The prompt text comes from MessageForNumberOfRecipients, which was read even if
                ' this rule had been off.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForNumberOfRecipients)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If
            'save the prompt for blank subject rule

            If PromptForBlankSubjectWanted <> 0 Then
                ' Blank-subject rule. With every section on it is rule 8.
                i = i + 1
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                ' The blank subject rule turns on subject matching with ConditionSubjectContains
                ' left empty. Its message is the only other setting that differs from the off
                ' state.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                ' MessageForBlankSubject is the only value that this rule takes from the XML.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForBlankSubject)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If
            'save the prompt for any send rule

            If PromptForAnySendWanted <> 0 Then
                ' The any-send rule is always the last one generated. With every section on it is
                ' rule 9, and RuleCount ends at 9. Keys of higher-numbered rules from an earlier,
                ' larger import stay stored but lie beyond the new RuleCount.
                i = i + 1
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "RuleCount", CStr(i))
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToMoreThanOneExternalDomainWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipientsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionListsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainMatchingWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContainsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsWanted", "False")
                ' ConditionAnySendWanted is the only condition flag set to True in this rule.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAnySendWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingRepliesWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToNewRecipientWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedPromptWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionAttachmentNameContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionBodyContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionDomainToMatch", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionFromAddressContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasNumberOfAttachmentsCount", "1")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHasAttachmentMatchType", "2")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNotHavingDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionNumberOfRecipients", "0")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingReplies", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSendingToDistributionLists", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSeparateDLsWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionSubjectContains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDefinedButtons", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ConditionUserDomains", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayWanted", "True")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptTitle", "External Recipient Warning")

                ' When the MessageForAnySend element was missing, "" is saved here as the prompt
                ' text.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayPromptText", MessageForAnySend)
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayStyleWanted", "Standard")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayButtons", "4")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayGridStyleWanted", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionDisplayHTMLPromptFile", My.Application.Info.DirectoryPath & "\WarningContents-SafeguardSend.html")

                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToSubjectWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubject", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToSubjectStyle", "Prepend")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddToBodyWanted", "False")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBody", "")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionAddTextToBodyStyle", "Top")
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "Rule" & CStr(i) & "ActionStopMessageWanted", "False")
            End If
            ' The prompt is saved only when non-empty, so a previously stored HTMLWarningPrompt is
            ' kept when this run supplies none.
            If HTMLWarningPrompt <> "" Then
                ' The stored value is what FetchHTMLWarningText returns ahead of its per-user
                ' fallback text.
                SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "HTMLWarningPrompt", HTMLWarningPrompt)
            End If

            ' This runs after all rules are saved and before the registry entry sections, so those
            ' entries are written after whatever it sets.
            EnsureResiliencyAddInDefaults()

            ' Steps 100 to 106 split the first container's lookup into finding it, taking its
            ' first match and reading its children, so the reported step shows how far the lookup
            ' got.
            nStep = 100
            ' The three registry entry containers are required. A missing one leaves xmlNode as
            ' Nothing, ChildNodes throws, and the import ends with the error message. An empty
            ' container writes nothing.
            xmlNodes = xmlDoc.GetElementsByTagName("ElnetoSoftwareRegistryEntries")
            nStep = 102
            ' Item(0) on an empty node list returns Nothing rather than raising an error, so a
            ' missing container is reported one step later, at 104.
            xmlNode = xmlNodes.Item(0)
            nStep = 104
            ' The same whitespace rule applies as for the lists: indentation between entries is
            ' not a child node, so only elements, text and comments are copied.
            xmlChildNodes = xmlNode.ChildNodes
            nStep = 106
            xmlNode = Nothing
            xmlNodes = Nothing

            ' For an empty container lNumber is 0 and the loop makes no passes.
            lNumber = xmlChildNodes.Count
            ' i is reused as a loop counter here. RuleCount has already been saved, so this does
            ' not change the rule count.
            For i = 1 To lNumber
                ' Inside this loop nStep moves through 1080 to 1091 for each entry, so a failure
                ' names the stage within the entry being copied.
                nStep = 1080
                ' Each child's Name becomes the value name and its InnerText becomes the value. A
                ' comment child would be saved under the name "#comment".
                xmlNode = xmlChildNodes.Item(i - 1)
                nStep = 1082
                ' An entry that comes back as Nothing is skipped without an error and without a
                ' log line.
                If Not xmlNode Is Nothing Then
                    nStep = 1084
                    ' The full value is written to the log.
                    Globals.WriteToLog("ReadSettingsFromXML", "ElnetoSoftwareRegistryEntry " & xmlNode.Name & ": " & xmlNode.InnerText, False)
                    ' Section ElnetoSoftware differs from ElnetoResiliency, which
                    ' EnsureResiliencyAddInDefaults writes to, so these entries cannot replace the
                    ' failure-notification defaults that were just written.
                    nStep = 1091
                    ' These are written under the fixed app name ElnetoSoftware, not the app
                    ' title that the other sections use.
                    SaveSetting("ElnetoSoftware", "ElnetoSoftware", xmlNode.Name, xmlNode.InnerText)
                End If
                xmlNode = Nothing
            Next

            ' The profile entries section has the same shape as the one above, but nStep does not
            ' change inside its loop, so any failure in it is reported as 120.
            nStep = 120
            xmlNodes = xmlDoc.GetElementsByTagName("ProfileElnetoSoftwareRegistryEntries")
            xmlNode = xmlNodes.Item(0)

            ' A missing ProfileElnetoSoftwareRegistryEntries container raises an error here, after
            ' the first container's values have already been saved.
            xmlChildNodes = xmlNode.ChildNodes
            xmlNode = Nothing
            xmlNodes = Nothing

            lNumber = xmlChildNodes.Count
            ' Entries are written in document order, so a name repeated inside one container ends
            ' with the later value.
            For i = 1 To lNumber
                xmlNode = xmlChildNodes.Item(i - 1)
                If Not xmlNode Is Nothing Then
                    ' This app title and section are the ones CustomizeAppDataAndLogFilePath uses
                    ' for AppDataFolder and LogFilePathName, so entries with those names set the
                    ' same stored values.
                    Globals.WriteToLog("ReadSettingsFromXML", "ProfileElnetoSoftwareRegistryEntry " & xmlNode.Name & ": " & xmlNode.InnerText, False)
                    ' This uses the same section name as the loop above but under the add-in's app
                    ' title, so these values land in a different key from the ones just written.
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", xmlNode.Name, xmlNode.InnerText)
                End If
                xmlNode = Nothing
            Next

            ' This section uses the same step number as the one above, so an error reported at 120
            ' may come from either section.
            nStep = 120
            ' This is the last container read. When the import succeeds, the values it writes are
            ' the final ones under m_section.
            xmlNodes = xmlDoc.GetElementsByTagName("ProfileSafeguardSendRegistryEntries")
            xmlNode = xmlNodes.Item(0)

            ' A missing ProfileSafeguardSendRegistryEntries container raises an error here, after
            ' all rules and both earlier containers are saved.
            xmlChildNodes = xmlNode.ChildNodes
            xmlNode = Nothing
            xmlNodes = Nothing

            lNumber = xmlChildNodes.Count
            ' As in the loops above, a name repeated in this container keeps its later value, and
            ' that value also overrides any generated rule key of the same name.
            For i = 1 To lNumber
                xmlNode = xmlChildNodes.Item(i - 1)
                If Not xmlNode Is Nothing Then
                    Globals.WriteToLog("ReadSettingsFromXML", "ProfileSafeguardSendRegistryEntry " & xmlNode.Name & ": " & xmlNode.InnerText, False)
                    ' These entries go to the same app title and section as the generated rules
                    ' and are written after them. A child element named like a rule key, such as
                    ' RuleCount or Rule2ActionDisplayPromptText, therefore replaces the value set
                    ' above.
                    SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, xmlNode.Name, xmlNode.InnerText)
                End If
                xmlNode = Nothing
            Next
        Else
            CYSUtil.YSUtil_MsgBox("XML Contents:" & theXMLString, MsgBoxResult.Ok, "SafeguardSend.ReadSettingsFromXML")
        End If

        ' bResult is True whenever this line is reached, because parse and read errors go to eh
        ' instead.
        ReadSettingsFromXML = bResult
        ' Exit Function keeps the success path from running on into the error handler below.
        Exit Function
' After the message box is dismissed, FetchSettingsFromNetworkLocation and
' FetchSettingsFromExchange log the False result. Nothing saved before the error is rolled back.
eh:
        ' nStep and Err.Description are shown to the user in a message box. The return value stays
        ' False from the assignment at the top.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & nStep & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.ReadSettingsFromXML")
    End Function

End Class
