' Writes the warning-prompt HTML, moves the app-data folder and its log, and records rule hits two
' ways: an appended reporting log and a per-user, per-rule tally CSV. Reporting starts in
' WriteReportingLog, which builds a one-line violation summary, flattens it through
' RemoveExtraWhitespaceFromLine and appends it under a named mutex in SaveReportingLog.
' IncrementTally reads the whole CSV, finds or adds the line for the current user and rule, raises
' its counters and rewrites the file. Both are switched on by registry settings read with
' GetSetting, and both use the m_currentUserName and m_currentEmailAddress fields, which are read
' here but not set.
Imports SafeguardSend.SafeguardSendShared
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine
Imports C1.C1Zip

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.AccessControl
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports ElnetoShared
Imports ElnetoInterfaceEngine.CElnetoMapiHandler

Partial Public Class CSafeguardSend
    Implements IModuleAPI

#Region "Interface for Elneto Excellerator"
	''' <summary>
	''' Writes the failure-notification defaults under ElnetoResiliency, and only for the one user
	''' value checked below.
	''' </summary>
	Private Sub EnsureResiliencyAddInDefaults()
		' Surface tension to the user that this specific version of Safeguard Send
		' has the ability to override the default email recipients and subject, all
		' without requiring the inputs to the MSI.
		' On Error Resume Next
		If (Me.User = "VALDAZA") Then
			Dim storedVersion As String
			' The stored version gates the writes, so the defaults are written once per
			' application version and again whenever the running version string differs from the
			' stored one.
			storedVersion = GetSetting("ElnetoSoftware", "ElnetoResiliency", "Version", "")
			If (storedVersion <> My.Application.Info.Version.ToString) Then
				SaveSetting("ElnetoSoftware", "ElnetoResiliency", "Version", My.Application.Info.Version.ToString)
				SaveSetting("ElnetoSoftware", "ElnetoResiliency", "NotificationOnFailureWanted", "True")
				SaveSetting("ElnetoSoftware", "ElnetoResiliency", "FailedEmailTo", "alerts@company.example; security@company.example")
				SaveSetting("ElnetoSoftware", "ElnetoResiliency", "FailedEmailSubject", "Safeguard Send is disabled")
				' The body holds the machine name as it was when the version last changed, so it
				' is not refreshed until the version differs again.
				SaveSetting("ElnetoSoftware", "ElnetoResiliency", "FailedEmailBody", ("Machine Name: " + My.Computer.Name))
			End If
		End If

	End Sub

    ''' <summary>
    ''' Builds the full warning document from the preamble, the warning text and the closing tags,
    ''' writes it to EditorContents.xml in the app-data folder and returns True once the file is
    ''' closed.
    ''' </summary>
    Private Function FormXMLWarningPrompt() As Boolean

        ' On Error GoTo eh

        Dim htmlWarningFilePath As String
        htmlWarningFilePath = YSUtil_GetAppDataFolder(False) + "EditorContents.xml"
        WriteToLog("FormXMLWarningPrompt", "Writing to " + htmlWarningFilePath, False)
        ' With append False the file is created or truncated on each call, so only the latest
        ' prompt is kept.
        Dim editorContentsFileWriter As New StreamWriter(htmlWarningFilePath, False)

        Dim warningText As String = FetchHTMLWarningText()
        ' The preamble ends with the opening body tag, so the closing body and html tags are added
        ' here to complete the document.
        Dim completeWarningHTML As String = FetchHTMLWarningPreamble() + warningText + "  </body>" + vbCrLf + "</html>"
        WriteToLog("FormXMLWarningPrompt", "Writing " + completeWarningHTML, False)
        editorContentsFileWriter.WriteLine(completeWarningHTML)
        editorContentsFileWriter.Flush()
        editorContentsFileWriter.Close()
        editorContentsFileWriter.Dispose()
        editorContentsFileWriter = Nothing

        Return True

eh:
        Dim sMsg As String
        sMsg = "Error occurred.  Reason: " + Err.Description
        YSUtil_MsgBox(sMsg, MsgBoxResult.Ok, "SafeguardSend.FormXMLWarningPrompt")

    End Function

    ''' <summary>
    ''' Returns the XHTML declaration, doctype and head, ending with the opening body tag; the
    ''' caller supplies the body content and the closing tags.
    ''' </summary>
    Private Function FetchHTMLWarningPreamble() As String

        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & _
               "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"" > " & _
               "<html xmlns=""http://www.w3.org/1999/xhtml"">" & _
               "  <head>" & _
               "    <title>Warning Prompt</title>" & _
               "    <meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & _
               "  </head>" & _
               "  <body>"

    End Function

    ''' <summary>
    ''' The HTMLWarningPrompt setting, when present, always wins; the per-user text is only its
    ''' fallback. The first two user values fall back to the rule 1 display prompt setting, the
    ''' third to a fixed WARNING banner with a confirmation question, and any other user to an empty
    ''' default.
    ''' </summary>
    Private Function FetchHTMLWarningText() As String

        Dim HTMLWarningPrompt As String = ""

        If (Me.User = "TelveNex") Or (Me.User = "SelmeVo") Then
            HTMLWarningPrompt = GetSetting(YSUtil_GetAppTitle(), m_section, "Rule1ActionDisplayPromptText", "")
        ElseIf Me.User = "TorraZo" Then
            HTMLWarningPrompt = "<p style=""color:Red;font-size:10.25pt;font-family:Microsoft Sans Serif; " & _
                                "FONT-WEIGHT: bold; text-align:center;"">WARNING!</p>" & _
                                "<p style=""color:Black;font-size:8.75pt;font-family:Microsoft Sans Serif; " & _
                                "text-align:left;"">Please be certain that you intend this email to go to all external addresses.  Continue?</p>"
        End If

        Return GetSetting(YSUtil_GetAppTitle(), m_section, "HTMLWarningPrompt", HTMLWarningPrompt)

    End Function

    ''' <summary>
    ''' Returns the number of case-insensitive matches of pattern in findIn. An empty findIn returns
    ''' 0 silently, an empty pattern shows a message and returns 0, and no match also returns 0, the
    ''' default for an Integer function.
    ''' </summary>
    Private Function FindRegularExpressionMatch(ByRef findIn As String, ByRef pattern As String) As Integer

        ' On Error GoTo eh

        If findIn <> "" Then
            If pattern <> "" Then
                ' A new Regex is built on each call, and an invalid pattern makes the constructor
                ' throw ArgumentException.
                Dim patternRegex As New Regex(pattern, RegexOptions.IgnoreCase)
                ' Example: findIn "Secret and SECRET" with pattern "secret" matches twice under
                ' IgnoreCase, so the result is 2.
                If patternRegex.IsMatch(findIn) Then
                    Dim patternMatches As MatchCollection
                    patternMatches = patternRegex.Matches(findIn)
                    Return patternMatches.Count
                End If
            Else
                YSUtil_MsgBox("Error occurred.  Reason: No pattern specified.", _
                    MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")
            End If
        End If

        Exit Function
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, _
            MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")
        Err.Clear()
        YSUtil_MsgBox("Continuing...", _
            MsgBoxResult.Ok, "SafeguardSend.FindRegularExpressionMatch")

        Return InStr(findIn, pattern)

    End Function

    ''' <summary>
    ''' Points the app-data and log-file settings at newFolderLocation, then copies the log there
    ''' and empties and deletes the old folder. The new location is joined to file names with no
    ''' separator, so "C:\Data\" gives "C:\Data\ElnetoSoftwareLog.txt" and needs its trailing
    ''' backslash.
    ''' </summary>
    Private Sub CustomizeAppDataAndLogFilePath(ByVal newFolderLocation As String)

        ' On Error GoTo eh

        Dim currentFolderLocation As String
        ' line records how far the method got, for the error message.
        Dim line As Integer = 2
        Dim currentFolderLocationWasFound As Boolean = False
        ' The current location is captured before the new settings are saved below.
        currentFolderLocation = YSUtil_GetAppDataFolder(currentFolderLocationWasFound)

        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AppDataFolder", newFolderLocation)
        SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName", newFolderLocation & "ElnetoSoftwareLog.txt")
        Dim i As Integer

        line = 3
        ' The new folder is made first, so that the log can be copied into it.
        If Not Directory.Exists(newFolderLocation) Then
            ' CreateDirectory also makes any missing parent folders.
            Directory.CreateDirectory(newFolderLocation)
        End If

        line = 4

        If Directory.Exists(currentFolderLocation) Then
            line = 6
            Dim directoryFiles As New CFileList
            directoryFiles.FileNameMask = "*.*"
            directoryFiles.FolderName = currentFolderLocation
            ' Only the log file is copied, overwriting a log of the same name in the new folder;
            ' every file in the old folder, the log included, is then deleted.
            For i = 0 To directoryFiles.FileCount - 1
                line = 8
                Dim leFileName As String = directoryFiles.FileName(i)
                If leFileName = "ElnetoSoftwareLog.txt" Then
                    line = 10
                    File.Copy(directoryFiles.FolderName & directoryFiles.FileName(i), newFolderLocation & "ElnetoSoftwareLog.txt", True)
                End If
                line = 12
                File.Delete(directoryFiles.FolderName & directoryFiles.FileName(i))
            Next
            line = 14
            ' The recursive delete also removes subfolders, which the file loop above does not
            ' touch.
            Directory.Delete(currentFolderLocation, True)
        End If

        Exit Sub
eh:
        YSUtil_MsgBox("Error occurred at line " & line & ".  Reason: " + Err.Description, _
            MsgBoxStyle.OkOnly, "SafeguardSend.CustomizeAppDataAndLogFilePath")

    End Sub

    ''' <summary>
    ''' Saves where the warning-prompt HTML lives under the user's Documents folder, choosing
    ''' Documents when that folder exists and the older My Documents name otherwise. The saved path
    ''' keeps the literal %USERPROFILE% token, not the expanded profile path that was used only for
    ''' the existence check.
    ''' </summary>
    Private Sub PrepareEditorContentsLocationForCitrix()

        ' On Error GoTo eh

        Dim localDataFolder As String
        Dim myDocumentsPath As String = Environ("USERPROFILE")

        ' Vista documentation makes the transition to "Documents" and away from "My Documents"
        localDataFolder = myDocumentsPath + "\Documents"
        If My.Computer.FileSystem.DirectoryExists(localDataFolder) Then
            localDataFolder = "%USERPROFILE%\Documents" + "\" + "Elneto Software\WarningPrompt-SafeguardSend.html"
        Else
            ' This is the scenarios for XP
            localDataFolder = "%USERPROFILE%\My Documents" + "\" + "Elneto Software\WarningPrompt-SafeguardSend.html"
        End If

        SaveSetting(YSUtil_GetAppTitle(), m_section, "EditorContentsLocation", localDataFolder)
        WriteToLog("PrepareEditorContents", "Saving new location: " + localDataFolder, False)

        Exit Sub
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, _
            MsgBoxResult.Ok, "SafeguardSend.PrepareEditorContentsLocationForCitrix")

    End Sub

    ''' <summary>
    ''' When the ReportingWanted setting converts to True, appends one semicolon- and tab-separated
    ''' record for this rule hit to SafeguardSendReporting.log. A setting value that is not a
    ''' Boolean string makes the conversion throw InvalidCastException.
    ''' </summary>
    Private Sub WriteReportingLog(ByVal rule As CRule, ByVal allowedToSend As Boolean, ByVal RuleViolationDetails As CViolationDetails)

        Dim reportingFilePath As String
        Dim askedLast As Boolean = True
        Dim declinesLast As Boolean = False
        Dim line As Integer

        ' On Error GoTo eh

        If GetSetting(YSUtil_GetAppTitle(), m_section, "ReportingWanted", "False") Then

            line = 2
            ' The directory setting is joined with no separator, so it needs a trailing backslash;
            ' an empty setting gives a bare file name, resolved against the current working
            ' directory.
            reportingFilePath = GetSetting(YSUtil_GetAppTitle(), m_section, "ReportingLogDirectory", "") & "SafeguardSendReporting.log"

            line = 4

            Dim ruleNumberText As String = "Rule " & rule.RuleId

            line = 6
            ' Asked is always True in the record; only Declines depends on the outcome.
            askedLast = True
            declinesLast = False

            line = 8
            Dim violationSummary As String = String.Empty

            ' A Nothing details object leaves the summary empty, so the record reads
            ' ViolationDetails= with no text.
            If Not (RuleViolationDetails Is Nothing) Then
                ' In this branch only the first attachment and the first body text item are
                ' written.
                If RuleViolationDetails.AttachmentsInViolation.Count <> 0 Then
                    ' Every real attachment is listed on any violation, which need not list body text.
                    violationSummary = "Attachments " & RuleViolationDetails.AttachmentsInViolation.Item(0).ToString & " " &
                        "Text " & If(RuleViolationDetails.BodyText.Count <> 0, RuleViolationDetails.BodyText.Item(0).ToString, "") & " "
                End If
                ' Body text items are listed one by one only when no attachment was in violation;
                ' otherwise just the first item was written above.
                If RuleViolationDetails.BodyText.Count <> 0 And RuleViolationDetails.AttachmentsInViolation.Count = 0 Then
                    For i As Integer = 0 To RuleViolationDetails.BodyText.Count - 1
                        violationSummary &= "Body Text " & RuleViolationDetails.BodyText.Item(i).ToString & " "
                    Next
                End If
                ' Each remaining category appends every item with its own label, always in this
                ' order: domains, not-having domains, distribution lists, offending domains,
                ' subject text.
                If RuleViolationDetails.HavingDomainsInViolation.Count <> 0 Then
                    For i As Integer = 0 To RuleViolationDetails.HavingDomainsInViolation.Count - 1
                        violationSummary &= "Domains Violation " & RuleViolationDetails.HavingDomainsInViolation.Item(i).ToString & " "
                    Next
                End If
                If RuleViolationDetails.NotHavingDomainsInViolation.Count <> 0 Then
                    For i As Integer = 0 To RuleViolationDetails.NotHavingDomainsInViolation.Count - 1
                        violationSummary &= "Domains Not Violation " & RuleViolationDetails.NotHavingDomainsInViolation.Item(i).ToString & " "
                    Next
                End If
                If RuleViolationDetails.SendingToDistributionListsInViolation.Count <> 0 Then
                    For i As Integer = 0 To RuleViolationDetails.SendingToDistributionListsInViolation.Count - 1
                        violationSummary &= "Distribution Lists Violation " & RuleViolationDetails.SendingToDistributionListsInViolation.Item(i).ToString & " "
                    Next
                End If
                If RuleViolationDetails.SendingToOffendingDomains.Count <> 0 Then
                    For i As Integer = 0 To RuleViolationDetails.SendingToOffendingDomains.Count - 1
                        violationSummary &= "To Offending Domains " & RuleViolationDetails.SendingToOffendingDomains.Item(i).ToString & " "
                    Next
                End If
                If RuleViolationDetails.SubjectText.Count <> 0 Then
                    For i As Integer = 0 To RuleViolationDetails.SubjectText.Count - 1
                        violationSummary &= "Subject Text " & RuleViolationDetails.SubjectText.Item(i).ToString & " "
                    Next
                End If
            End If

            If allowedToSend = False Then
                declinesLast = True
            End If

            line = 10
            ' Tabs and line breaks in item text are flattened here so they cannot split the
            ' one-line, tab-separated record.
            violationSummary = RemoveExtraWhitespaceFromLine(violationSummary)
            ' Example record: the current date and time in the current culture's format, then
            ' UserName=..., Email=..., Rule 3, ViolationDetails=Subject Text x, Asked=True and
            ' Declines=False, each ended by a semicolon and joined by tabs.
            Dim reportOutputText As String = Now & ";" & vbTab & "UserName=" & m_currentUserName & ";" & vbTab & "Email=" & m_currentEmailAddress & ";" & vbTab & ruleNumberText & ";" & vbTab & "ViolationDetails=" & violationSummary & ";" & vbTab & "Asked=" & askedLast.ToString & ";" & vbTab & "Declines=" & declinesLast.ToString & ";"
            SaveReportingLog(reportingFilePath, reportOutputText)
            WriteToLog("SaveReportingLog", "Log File Path: " + reportingFilePath, False)
        End If

        Exit Sub
eh:
        YSUtil_MsgBox("Error occurred at line " & line & ".  Reason: " & Err.Description, _
            MsgBoxResult.Ok, "SafeguardSend.IncrementTally")

    End Sub

#End Region

    ''' <summary>
    ''' Turns tabs, line feeds, carriage returns and backslashes into spaces, collapses runs of
    ''' spaces to one and trims. Since line is ByRef, the caller's variable is changed as well; for
    ''' example "a" &amp; vbTab &amp; "\ b" &amp; vbCrLf becomes "a b".
    ''' </summary>
    Public Function RemoveExtraWhitespaceFromLine(ByRef line As String) As String

        Dim ReturnValue As String = ""
        ' On Error GoTo eh

        ' Remove embedded carriage returns
        line = Replace(line, vbTab, " ")
        line = Replace(line, vbLf, " ")
        line = Replace(line, vbCr, " ")

        ' Remove backslashes which represent positions back in Excellerator
        line = Replace(line, "\", " ")

        ' Each Replace pass halves a run of spaces, so a run of eight takes three passes: 8, then
        ' 4, then 2, then 1.
        Do While InStr(line, "  ") > 0 ' two sequential spaces
            line = Replace(line, "  ", " ")
        Loop
        line = line.Trim
        ' Text that trims to nothing returns an empty string.
        If line.Length > 0 Then
            ReturnValue &= line
        End If

        Return ReturnValue

eh:
        YSUtil_MsgBox("Error occurred .  Reason: " + Err.Description, MsgBoxResult.Ok, "SafeguardSend.SaveReporting")

    End Function

    ''' <summary>
    ''' Appends outputString as one line to LogPath, with instances taking turns through a named
    ''' mutex.
    ''' </summary>
    Public Sub SaveReportingLog(ByVal LogPath As String, ByVal outputString As String)

        ' On Error GoTo eh

        ' Safeguard Send presents similar criteria as Excellerator when having to use a mutex to ensure
        ' that multiple instances aren't saving to disk at the same time.
        Dim reportingFileWriter As StreamWriter
        ' A named mutex is shared by every process that opens the same name in the same session,
        ' so the name must match in each instance writing this log.
        Dim reportingFileAccess As New System.Threading.Mutex(False, "D432EAFA-2C3C-4DDE-8807-DEBDFB152E3E")
        ' WaitOne with no timeout blocks until the mutex is free; if a previous owner ended
        ' without releasing it, AbandonedMutexException is thrown here.
        reportingFileAccess.WaitOne()

        Try
            ' Both branches create the file when it is missing; append True only matters once it
            ' exists.
            If My.Computer.FileSystem.FileExists(LogPath) Then
                reportingFileWriter = New StreamWriter(LogPath, True)
            Else
                reportingFileWriter = New StreamWriter(LogPath, False)
            End If

            reportingFileWriter.WriteLine(outputString)
            reportingFileWriter.Flush()
            reportingFileWriter.Close()
            reportingFileWriter.Dispose()
            reportingFileWriter = Nothing
        Finally
            ' The mutex is released only after the writer is closed, so the next holder appends
            ' after a complete line. It is released too when the log can't be written.
            reportingFileAccess.ReleaseMutex()
            reportingFileAccess.Dispose()
            reportingFileAccess = Nothing
        End Try

        Exit Sub

eh:
        YSUtil_MsgBox("Error occurred .  Reason: " + Err.Description, MsgBoxResult.Ok, "SafeguardSend.SaveReporting")

    End Sub

    ''' <summary>
    ''' When TalliesWanted converts to True, keeps running counts per user and rule in a CSV, by
    ''' default SafeguardSendTallies.csv in the app-data folder, by reading it whole, updating or
    ''' adding one line and rewriting it.
    ''' </summary>
    Private Sub IncrementTally(ByVal rule As CRule, ByVal allowedToSend As Boolean)

        ' On Error GoTo eh

        Dim textLine As Integer

        If GetSetting(YSUtil_GetAppTitle(), m_section, "TalliesWanted", "False") Then

            textLine = 2
            Dim tallyFilePath As String
            Dim tallyFileText As String = ""

            Dim dataFileReader As StreamReader

            tallyFilePath = GetSetting(YSUtil_GetAppTitle(), m_section, "TalliesFilePath", YSUtil_GetAppDataFolder(False) & "SafeguardSendTallies.csv")
            If File.Exists(tallyFilePath) Then
                WriteToLog("IncrementTally", "Found " + tallyFilePath, False)
                dataFileReader = New StreamReader(tallyFilePath)
                tallyFileText = dataFileReader.ReadToEnd
                dataFileReader.Close()
                dataFileReader.Dispose()
                dataFileReader = Nothing
            Else
                WriteToLog("IncrementTally", "Missing file " + tallyFilePath, False)
            End If

            textLine = 4
            Dim foundRuleModelLine As String = ""
            Dim uniqueLineFound As Boolean = False
            Dim conditions As CConditions = rule.Conditions

            ' The model is the rule id followed by its conditions text, as in "Rule 3: " and then
            ' the conditions, and is matched as a substring of each line.
            Dim model As String = "Rule " & rule.RuleId & ": " & conditions.AsText
            ' A missing file leaves the text empty, so the scan sees one empty line and adds a new
            ' entry.
            ' The split is on the whole CR LF pair, so no line keeps a stray LF.
            Dim linesOfFile() As String = tallyFileText.Split(New String() {vbCrLf}, StringSplitOptions.None)
            WriteToLog("IncrementTally", "Looking for """ + m_currentUserName + """, " + model, False)
            Dim lineNumber As Integer
            For lineNumber = linesOfFile.GetLowerBound(0) To linesOfFile.GetUpperBound(0)
                foundRuleModelLine = linesOfFile(lineNumber)
                WriteToLog("IncrementTally", "Checking " + foundRuleModelLine, False)
                ' A line matches when it starts with the quoted user name and contains the rule
                ' model. The first matching line wins.
                If foundRuleModelLine.StartsWith("""" & m_currentUserName & """,") And foundRuleModelLine.Contains(model) Then
                    WriteToLog("IncrementTally", "Found " + foundRuleModelLine, False)
                    uniqueLineFound = True
                    Exit For
                End If
            Next

            textLine = 6
            Dim userName As String
            Dim userEmail As String
            Dim conditionsText As String
            Dim violationsTotal As Integer
            Dim declinesTotal As Integer
            If uniqueLineFound Then
                ' Fields come from splitting on every comma, so the counts land in positions 3 and
                ' 4 only when neither the quoted name, the email nor the conditions text holds a
                ' comma.
                Dim tallyLineParts As String() = foundRuleModelLine.Split(","c)
                userName = tallyLineParts(0)
                userEmail = tallyLineParts(1)
                conditionsText = tallyLineParts(2)
                ' CInt throws InvalidCastException when a count field is not numeric.
                violationsTotal = CInt(tallyLineParts(3))
                declinesTotal = CInt(tallyLineParts(4))
            Else
                userName = """" & m_currentUserName & """"
                userEmail = """" & m_currentEmailAddress & """"
                conditionsText = model
                violationsTotal = 0
                declinesTotal = 0
            End If

            textLine = 8
            ' Example: an existing line ending 4,1 for a refused send becomes 5,2, and for an
            ' allowed send 5,1.
            violationsTotal += 1
            If Not allowedToSend Then
                declinesTotal += 1
            End If

            textLine = 10
            ' Field order is user, email, conditions, violations, declines. A new entry for a
            ' declined send is written with violations 1 and declines 1. An allowed send gets 1
            ' and 0.
            ' The user name and email are already quoted, and the line carries no line break of
            ' its own.
            foundRuleModelLine = userName & "," & userEmail & "," & conditionsText & "," & violationsTotal & "," & declinesTotal
            WriteToLog("IncrementTally", "New totals: " + foundRuleModelLine, False)

            textLine = 12
            If uniqueLineFound Then
                ' lineNumber still holds the matching index because the loop was left with Exit
                ' For.
                linesOfFile(lineNumber) = foundRuleModelLine
                tallyFileText = String.Join(vbCrLf, linesOfFile)
            Else
                ' The new line is added after a CR LF, so a file created here starts with an empty
                ' first line.
                tallyFileText &= vbCrLf & foundRuleModelLine
            End If

            textLine = 14
            Dim dataFileWriter As StreamWriter
            ' Without append the whole file is overwritten, which is why the full text was rebuilt
            ' first.
            dataFileWriter = New StreamWriter(tallyFilePath)
            dataFileWriter.Write(tallyFileText)
            dataFileWriter.Flush()
            dataFileWriter.Close()
            dataFileWriter.Dispose()
            dataFileWriter = Nothing
            WriteToLog("IncrementTally", "Successfully updated totals to " + tallyFilePath, False)

        End If

        Exit Sub
eh:
        YSUtil_MsgBox("Error occurred at line " & textLine & ".  Reason: " & Err.Description, _
            MsgBoxResult.Ok, "SafeguardSend.IncrementTally")

    End Sub

    ''' <summary>
    ''' The user name quoted as the first tally field and written to the reporting record.
    ''' </summary>
    Private m_currentUserName As String
    ''' <summary>
    ''' The email address quoted as the second field of a new tally line and written to the
    ''' reporting record.
    ''' </summary>
    Private m_currentEmailAddress As String

End Class
