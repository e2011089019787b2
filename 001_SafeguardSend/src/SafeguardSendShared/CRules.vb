' Keeps an ordered list of CRule objects and persists it with the VB GetSetting/SaveSetting
' registry functions, under the title from YSUtil_GetAppTitle and the section "SafeguardSend".
' Each rule's conditions and actions are stored as flat keys prefixed "Rule<n>", where n is the
' rule's 1-based position, plus one RuleCount key that tells Load how many prefixes to read.
' RuleId links Find and Remove to those positions: Load assigns it from n, and Save renumbers
' every rule to its current position before writing. Each member traps its own errors, shows the
' reason in a message box and returns its default value instead of raising.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports ElnetoShared.CYSUtil

Namespace SafeguardSendShared
Public Class CRules
    ''' <summary>
    ''' Zero-based store in insertion order. Item and Save index it from 0, while registry key
    ''' prefixes and RuleIds count from 1.
    ''' </summary>
    Private m_rules As Collection(Of CRule)

    Public Sub New()
        m_rules = New Collection(Of CRule)
    End Sub

    ''' <summary>
    ''' If reading the count fails, the message box is shown and the property returns 0, the Integer
    ''' default, because Count was never assigned.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            On Error GoTo LocalErr

            Count = m_rules.Count

            Exit Property

LocalErr:
            YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CRules.Count")
        End Get
    End Property

    ''' <summary>
    ''' index is a zero-based position in the collection, not a RuleId. An out-of-range index is
    ''' caught by LocalErr and shown in a message box, and the property returns Nothing, so callers
    ''' must check for Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CRule
        Get
            On Error GoTo LocalErr

            Item = m_rules(index)
            Exit Property

LocalErr:
            YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CRules.Item")
        End Get
    End Property

    ''' <summary>
    ''' Returns True once the rule is appended. If the append fails, control drops to LocalErr and
    ''' the False set first is returned. RuleId is not touched here, so a new rule keeps whatever id
    ''' it carries until Save renumbers it.
    ''' </summary>
    Public Function Add(ByVal Rule As CRule) As Boolean
        On Error GoTo LocalErr

        Add = False

        m_rules.Add(Rule)

        Return True

LocalErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CRules.Add")
    End Function

    ''' <summary>
    ''' Linear scan that returns the first rule whose RuleId matches. When nothing matches, Exit
    ''' Function returns the Nothing assigned below. Example: with ids 1, 2 and 3, Find(2) returns
    ''' the second entry after two comparisons.
    ''' </summary>
    Public Function Find(ByVal RuleId As Integer) As CRule
        On Error GoTo LocalErr

        Find = Nothing

        Dim i As Integer
        Dim rule As CRule

        For i = 0 To m_rules.Count - 1
            rule = m_rules(i)
            If RuleId = rule.RuleId Then
                Return rule
            Else
                rule = Nothing
            End If
        Next
        Exit Function

LocalErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Find")
    End Function

    ''' <summary>
    ''' Removes only the first rule with the matching id and returns at once, so the shift of later
    ''' entries caused by RemoveAt never disturbs the loop. The remaining rules keep their ids,
    ''' leaving a gap (1 and 3 after removing 2) until Save renumbers them.
    ''' </summary>
    Public Function Remove(ByVal RuleId As Integer) As Boolean
        On Error GoTo LocalErr

        ' Stays False when no rule has this id or when an error occurs.
        Remove = False

        Dim i As Integer
        Dim rule As CRule

        For i = 0 To m_rules.Count - 1
            rule = m_rules(i)
            If RuleId = rule.RuleId Then
                m_rules.RemoveAt(i)
                Return True
            Else
                rule = Nothing
            End If
        Next
        Exit Function

LocalErr:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.Remove")
    End Function

    ''' <summary>
    ''' Appends the rules read from the registry to whatever the collection already holds; it does
    ''' not clear the collection first. RuleCount defaults to 0, so with no saved settings nothing
    ''' is added and True is returned. Every key string and GetSetting default here must match what
    ''' Save writes, because a missing key silently yields its default.
    ''' </summary>
    Public Function Load() As Boolean
        On Error GoTo LocalErr
        ' iLineNo is a progress marker reported in the error message. Its values are not shared
        ' with Save, which uses different markers for the same keys.
        Dim iLineNo As Integer = 2  'default to registry access

        Load = False

        Dim n As Integer
        Dim nRuleCount As Integer

        ' If the stored count is not numeric, CInt fails and control goes to LocalErr before any
        ' rule is read.
        nRuleCount = CInt(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "RuleCount", CStr(0)))
        For n = 1 To nRuleCount
            Dim aRule As New CRule()
            ' RuleId comes from the key prefix, so loaded ids run from 1 to RuleCount with no
            ' gaps.
            aRule.RuleId = n
            Dim c As CConditions
            Dim a As CActions
            iLineNo = 4    'parse condition values

            c = aRule.Conditions
            a = aRule.Actions

            iLineNo = 6    'loop to load wanted flags for conditions
            ' The key uses the enum member name from ToString. For example, rule 2's HavingDomains
            ' flag is read from "Rule2ConditionHavingDomainsWanted". Renaming a member or changing
            ' ConditionsCount changes which keys are read, and a missing key gives False.
            For eCondIndex As CConditions.ConditionEnum = CConditions.ConditionEnum.HavingDomains To CType(aRule.Conditions.ConditionsCount - 1, CConditions.ConditionEnum)
                Dim bValue As Boolean = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "Condition" & eCondIndex.ToString & "Wanted", False))
                c.ConditionWanted(eCondIndex, bValue)
            Next

            Dim s As String

            iLineNo = 100    'condition string and numeric values
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionAttachmentContains", "")
            c.AttachmentContains = s

            iLineNo = 102
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionAttachmentNameContains", "")
            c.AttachmentNameContains = s

            iLineNo = 104
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionBodyContains", "")
            c.BodyContains = s

            iLineNo = 106
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionBodyContainsType", "")
            c.BodyContainsType = s

            iLineNo = 107
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionDomainToMatch", "")
            c.DomainToMatch = s

            iLineNo = 108
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionFromAddressContains", "")
            c.FromAddressContains = s

            iLineNo = 110
            ' CInt on a stored value that is not numeric raises an error. That ends the whole Load
            ' at this rule.
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHasNumberOfAttachmentsCount", "0")
            c.HasNumberOfAttachmentsCount = CInt(s)

            iLineNo = 112
            ' When the key is missing, the default 2 is cast straight to AttachmentCountMatchType
            ' with no range check.
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHasAttachmentMatchType", CStr(2))
            c.HasAttachmentMatchType = CType(CInt(s), CConditions.AttachmentCountMatchType)

            iLineNo = 114
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHavingDomains", "")
            c.HavingDomains = s

            iLineNo = 116
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionNotHavingDomains", "")
            c.NotHavingDomains = s

            iLineNo = 118
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionNumberOfRecipients", "0")
            c.NumberOfRecipients = CInt(s)

            iLineNo = 120
            ' Unlike the other flags, SendingReplies and SeparateDLsWanted default to True when
            ' their keys are missing.
            Dim b As Boolean = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSendingReplies", True))
            c.SendingReplies = b

            iLineNo = 122
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSendingToDistributionLists", "")
            c.SendingToDistributionLists = s

            iLineNo = 124
            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSeparateDLsWanted", True))
            c.SeparateDLsWanted = b

            iLineNo = 126
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSubjectContains", "")
            c.SubjectContains = s

            iLineNo = 128
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSubjectContainsType", "")
            c.SubjectContainsType = s

            iLineNo = 129
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionUserDefinedButtons", "")
            c.UserDefinedButtons = s

            iLineNo = 130
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionUserDomains", "")
            c.UserDomains = s

            iLineNo = 132
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionReplyCountLowThreshold", "0")
            ' The key is spelled "ReplyCount..." while the property is "ReplyCounts...". Save
            ' writes the same key text, and the two must stay identical.
            c.ReplyCountsLowThreshold = CInt(s)

            iLineNo = 134
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionReplyCountHighThreshold", "0")
            c.ReplyCountsHighThreshold = CInt(s)


            iLineNo = 200    'load actions for this rule

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayWanted", False))
            a.DisplayPromptWanted = b

            ' A missing title falls back to "Warning".
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayPromptTitle", "Warning")
            a.DisplayPromptTitle = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayPromptText", "")
            a.DisplayPromptText = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayStyleWanted", "")
            a.DisplayStyleWanted = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayButtons", "0")
            ' Stored as an integer and cast back to MsgBoxStyle; the value is 0 when the key is
            ' missing.
            a.DisplayButtons = CType(CInt(s), MsgBoxStyle)

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayGridStyleWanted", "")
            a.DisplayGridStyleWanted = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayHTMLPromptFile", "")
            a.DisplayHTMLPromptFile = s

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCCWanted", False))
            a.CCBCCWanted = b

            ' The Redemption recipient type is stored as its integer value. A missing key yields
            ' olBCC.
            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCC", CStr(Redemption.rdoMailRecipientType.olBCC))
            a.CCBCC = CType(CInt(s), Redemption.rdoMailRecipientType)

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCCRecipients", "")
            a.CCBCCRecipients = s

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddToSubjectWanted", False))
            a.AddTextToSubjectWanted = b

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToSubject", "")
            a.AddTextToSubject = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToSubjectStyle", "")
            a.AddTextToSubjectStyle = s

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddToBodyWanted", False))
            a.AddTextToBodyWanted = b

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToBody", "")
            a.AddTextToBody = s

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToBodyStyle", "")
            a.AddTextToBodyStyle = s

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionShareFileWanted", False))
            a.ShareFileWanted = b

            s = GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionShareFileButtonText", "")
            a.ShareFileButtonText = s

            b = CBool(GetSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionStopMessageWanted", False))
            a.StopMessageWanted = b

            iLineNo = 300
            ' A rule is added only after all of its keys have been read. If any read fails, this
            ' rule is dropped, earlier rules stay in the collection and Load returns False.
            m_rules.Add(aRule)

            aRule = Nothing
        Next n

        Return True

' Shows the last marker reached and the error text. Load then returns the False assigned at the
' start.
LocalErr:
        YSUtil_MsgBox("Error occurred at line " & CStr(iLineNo) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CRules.Load")
    End Function

    ''' <summary>
    ''' Writes RuleCount first, then writes every rule under a prefix taken from its position. Keys
    ''' of rules numbered above the new count are not deleted, and Load ignores them because it
    ''' stops at RuleCount. Example: with ids 1, 2 and 3, Remove(1) leaves two rules; Save writes
    ''' them as Rule1 and Rule2, sets their ids to 1 and 2, and leaves the old Rule3 keys unread. If
    ''' a write fails partway through, the count already matches the new list while later prefixes
    ''' may still hold older values.
    ''' </summary>
    Public Function Save() As Boolean
        On Error GoTo LocalErr
        Dim iLineNo As Integer = 2  'default to registry access

        Save = False

        Dim n As Integer
        Dim nRuleCount As Integer

        nRuleCount = m_rules.Count

        ' WriteToLog receives the count here and, after each rule is written, a summary built from
        ' AsText of that rule's conditions and actions.
        WriteToLog("CRules.Save", "Saving " & CStr(nRuleCount) & " rules", False)

        ' SaveSetting stores values as strings, which is why Load converts them back with CInt and
        ' CBool.
        SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "RuleCount", nRuleCount)

        For n = 1 To nRuleCount
            iLineNo = 4    'set the rule's ID number to the correct base1 index (!)

            Dim r As CRule
            r = m_rules.Item(n - 1)
            ' Renumbering here changes the ids that Find and Remove match on. An id a caller
            ' obtained before Save may now name a different rule.
            r.RuleId = n
            Dim c As CConditions
            Dim a As CActions

            iLineNo = 6    'write out all conditions 
            c = r.Conditions
            a = r.Actions

            iLineNo = 8    'loop writes out wanted condition booleans
            ' Uses the same range and the same enum-name keys as the matching loop in Load, so the
            ' two loops must stay in step.
            For eCondIndex As CConditions.ConditionEnum = CConditions.ConditionEnum.HavingDomains To CType(r.Conditions.ConditionsCount - 1, CConditions.ConditionEnum)
                Dim bValue As Boolean = c.ConditionWanted(eCondIndex)
                SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "Condition" & eCondIndex.ToString & "Wanted", bValue)
            Next

            iLineNo = 100    'write string and numeric condition values
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionAttachmentContains", c.AttachmentContains)

            iLineNo = 102
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionAttachmentNameContains", c.AttachmentNameContains)

            iLineNo = 104
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionBodyContains", c.BodyContains)

            iLineNo = 106
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionBodyContainsType", c.BodyContainsType)

            iLineNo = 107
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionDomainToMatch", c.DomainToMatch)

            iLineNo = 108
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionFromAddressContains", c.FromAddressContains)

            iLineNo = 110
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHasNumberOfAttachmentsCount", c.HasNumberOfAttachmentsCount)

            iLineNo = 111
            ' Enum values are written as integers to match the CInt and CType reads in Load.
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHasAttachmentMatchType", CInt(c.HasAttachmentMatchType))

            iLineNo = 112
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionHavingDomains", c.HavingDomains)

            iLineNo = 114
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionNotHavingDomains", c.NotHavingDomains)

            iLineNo = 116
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionNumberOfRecipients", c.NumberOfRecipients)

            iLineNo = 118
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSendingReplies", c.SendingReplies)

            iLineNo = 120
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSendingToDistributionLists", c.SendingToDistributionLists)

            iLineNo = 122
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSeparateDLsWanted", c.SeparateDLsWanted)

            iLineNo = 124
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSubjectContains", c.SubjectContains)

            iLineNo = 126
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionSubjectContainsType", c.SubjectContainsType)

            iLineNo = 127
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionUserDefinedButtons", c.UserDefinedButtons)

            iLineNo = 128
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionUserDomains", c.UserDomains)

            iLineNo = 130
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionReplyCountLowThreshold", c.ReplyCountsLowThreshold)

            iLineNo = 132
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ConditionReplyCountHighThreshold", c.ReplyCountsHighThreshold)

            iLineNo = 200    'write actions for this rule
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayWanted", a.DisplayPromptWanted)

            iLineNo = 201
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayPromptTitle", a.DisplayPromptTitle)

            iLineNo = 202
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayPromptText", a.DisplayPromptText)

            iLineNo = 204
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayStyleWanted", a.DisplayStyleWanted)

            iLineNo = 206
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayButtons", CInt(a.DisplayButtons))

            iLineNo = 207
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayGridStyleWanted", a.DisplayGridStyleWanted)

            iLineNo = 208
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionDisplayHTMLPromptFile", a.DisplayHTMLPromptFile)

            ' Markers here break the sequence (2100, 2120, 2140, then 210). They only label the
            ' step in the error message and imply no order.
            iLineNo = 2100
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCCWanted", a.CCBCCWanted)

            iLineNo = 2120
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCC", CInt(a.CCBCC))

            iLineNo = 2140
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionCCBCCRecipients", a.CCBCCRecipients)

            iLineNo = 210
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddToSubjectWanted", a.AddTextToSubjectWanted)

            iLineNo = 212
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToSubject", a.AddTextToSubject)

            iLineNo = 214
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToSubjectStyle", a.AddTextToSubjectStyle)

            iLineNo = 220
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddToBodyWanted", a.AddTextToBodyWanted)

            iLineNo = 222
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToBody", a.AddTextToBody)

            iLineNo = 224
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionAddTextToBodyStyle", a.AddTextToBodyStyle)

            iLineNo = 2200
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionShareFileWanted", a.ShareFileWanted)

            iLineNo = 2220
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionShareFileButtonText", a.ShareFileButtonText)

            iLineNo = 230
            SaveSetting(YSUtil_GetAppTitle(), "SafeguardSend", "Rule" & n & "ActionStopMessageWanted", a.StopMessageWanted)

            ' Logged only after all of this rule's keys are written, so a failed write skips the
            ' log entry for that rule.
            WriteToLog("CRules.Save", "Rule " & CStr(n) & ": " & c.AsText() & " Then " & a.AsText(), False)

            r = Nothing
        Next n

        Return True

' Reached on any failed write. Save returns the False assigned at the start, and the message shows
' the last marker set before the failure.
LocalErr:
        YSUtil_MsgBox("Error occurred at line " & CStr(iLineNo) & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.CRules.Save")
    End Function

End Class
End Namespace
