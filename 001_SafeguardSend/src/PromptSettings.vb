''' <summary>
''' Defines the string names for every per-rule setting, plus eight shared flags recording which
''' rule a send violated. Each of the eight rules (outside domains, listed addresses or domains,
''' keywords, recipient count, blank subject, any send, Social Security numbers and EINs, credit
''' cards) has a key for "Wanted", a key for its message, and some have extras such as a list, a
''' maximum count or an attachments-only switch. Some stored strings differ from their constant
''' names, such as "MaxNumberOfRecipients" and "MessageForAnySocialSecurityNumbers", and editing a
''' value renames the stored setting. The remaining keys name where settings are fetched from and
''' whether prompts are shown separately. The Boolean fields are module-level state visible across
''' the assembly and start as False.
''' </summary>
Friend Module PromptSettings

    Public Const m_prefPromptForOutsideDomainsWanted As String = "PromptForOutsideDomainsWanted"
    Public Const m_prefListOfOutsideDomains As String = "ListOfOutsideDomains"
    Public Const m_prefMessageForOutsideDomains As String = "MessageForOutsideDomains"

    Public Const m_prefPromptForEmailAddressesDomainsWanted As String = "PromptForEmailAddressesDomainsWanted"
    Public Const m_prefListOfEmailAddressesDomains As String = "ListOfEmailAddressesDomains"
    Public Const m_prefMessageForEmailAddressesDomains As String = "MessageForEmailAddressesDomains"

    Public Const m_prefPromptForKeywordsWanted As String = "PromptForKeywordsWanted"
    Public Const m_prefListOfKeywords As String = "ListOfKeywords"
    Public Const m_prefMessageForKeywords As String = "MessageForKeywords"

    Public Const m_prefPromptForNumberOfRecipientsWanted As String = "PromptForNumberOfRecipientsWanted"
    Public Const m_prefNumberOfRecipients As String = "MaxNumberOfRecipients"
    Public Const m_prefSeparateDLsWanted As String = "SeparateDLsWanted"
    Public Const m_prefMessageForNumberOfRecipients As String = "MessageForNumberOfRecipients"

    Public Const m_prefPromptForBlankSubjectWanted As String = "PromptForBlankSubjectWanted"
    Public Const m_prefMessageForBlankSubject As String = "MessageForBlankSubject"
    Public Const m_prefPromptForAnySendWanted As String = "PromptForAnySendWanted"
    Public Const m_prefPromptOnlyIfAttachments As String = "PromptOnlyIfAttachments"
    Public Const m_prefMessageForAnySend As String = "MessageForAnySend"

    Public Const m_prefPromptForAnySocialSecurityNumbersWanted As String = "PromptForAnySocialSecurityNumbersWanted"
    Public Const m_prefPromptForAnyEINsWanted As String = "PromptForAnyEINsWanted"
    Public Const m_prefMessageForAnySocialSecurity As String = "MessageForAnySocialSecurityNumbers"

    Public Const m_prefPromptForAnyCreditCardNumbersWanted As String = "PromptForAnyCreditCardNumbersWanted"
    Public Const m_prefMessageForAnyCreditCard As String = "MessageForAnyCreditCardNumbers"

    Public Const m_prefFetchSettingsExchangePublicFolder As String = "FetchSettingsExchangePublicFolder"
    Public Const m_prefFetchSettingsNetworkLocation As String = "FetchSettingsNetworkLocation"

    Public Const m_prefSeparatePromptsWanted As String = "SeparatePromptsWanted"

    Public m_violatedOutsideDomainsRule As Boolean
    Public m_violatedEmailAddressesDomainsRule As Boolean
    Public m_violatedKeywordsRule As Boolean
    Public m_violatedNumberOfRecipientsRule As Boolean
    Public m_violatedBlankSubjectRule As Boolean
    Public m_violatedAnySendRule As Boolean
    Public m_violatedAnySocialSecurityRule As Boolean
    Public m_violatedAnyCreditCardRule As Boolean

End Module
