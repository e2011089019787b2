Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace ElnetoShared

    ''' <summary>
    ''' Scans attachments for keywords: ScanAttachment saves the attachment to a temporary file,
    ''' reads its text and returns how many times the keywords occur in it, raising Progress with
    ''' the attachment's name while it works. Text files are read (a byte-order mark names their
    ''' encoding, otherwise UTF-8); a file with NUL bytes and no byte-order mark is binary and holds
    ''' no text here. Pictures are not read (no OCR), so EntryIdForOCR, the mail whose attachments
    ''' are scanned, is only kept.
    ''' </summary>
    Public Class CScanManager

        Public Event Progress(ByVal workingOnFilename As String)

        Private m_entryIdForOCR As String = ""

        Public Property EntryIdForOCR() As String
            Get
                Return m_entryIdForOCR
            End Get
            Set(ByVal Value As String)
                m_entryIdForOCR = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the number of keyword occurrences in the attachment's text; 0 means none. The
        ''' keyword list is split on "; " (see CKeywords); in each keyword "*" stands for any run of
        ''' characters within a line and "?" for one character, and case is ignored. A list that
        ''' starts with "RegExp:[" is one regular expression instead, written as in the rules:
        ''' "RegExp:[\d{6}]" counts the matches of "\d{6}".
        ''' </summary>
        Public Function ScanAttachment(ByVal theAttachment As Redemption.RDOAttachment, ByVal theSession As Redemption.RDOSession, ByVal keywordList As String) As Integer
            Dim attachmentName As String = theAttachment.FileName
            RaiseEvent Progress(attachmentName)

            Dim tempFile As String = CYSUtil.YSUtil_GetTempFileName("Scan")
            Try
                theAttachment.SaveAsFile(tempFile)
                Dim theText As String = ReadText(tempFile)
                Dim hits As Integer = CountKeywords(theText, keywordList)
                Dim logger As New CLog
                logger.SaveMessage("CScanManager", "ScanAttachment", attachmentName & ": " & theText.Length & " characters of text, " & hits & " keyword hits", False)
                Return hits
            Finally
                If File.Exists(tempFile) Then File.Delete(tempFile)
            End Try
        End Function

        Private Shared Function ReadText(ByVal filePath As String) As String
            Dim bytes() As Byte = File.ReadAllBytes(filePath)
            Dim hasMark As Boolean = (bytes.Length >= 2 AndAlso ((bytes(0) = &HFF AndAlso bytes(1) = &HFE) OrElse (bytes(0) = &HFE AndAlso bytes(1) = &HFF))) OrElse
                                     (bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF)
            If Not hasMark AndAlso Array.IndexOf(bytes, CByte(0)) >= 0 Then
                Return ""
            End If
            Using reader As New StreamReader(New MemoryStream(bytes), Encoding.UTF8, True)
                Return reader.ReadToEnd()
            End Using
        End Function

        Private Shared Function CountKeywords(ByVal theText As String, ByVal keywordList As String) As Integer
            If theText = "" OrElse keywordList Is Nothing OrElse keywordList = "" Then Return 0

            If keywordList.StartsWith("RegExp:[") Then
                Dim expression As String = keywordList.Substring(8, keywordList.Length - 9)
                Return Regex.Matches(theText, expression, RegexOptions.IgnoreCase).Count
            End If

            Dim total As Integer = 0
            Dim keywords As New CKeywords
            keywords.KeywordListDelimiter = "; "
            keywords.KeywordList = keywordList
            For i As Integer = 0 To keywords.PhraseCount - 1
                Dim expression As String = Regex.Escape(keywords.PhraseItem(i)).Replace("\*", ".*?").Replace("\?", ".")
                total += Regex.Matches(theText, expression, RegexOptions.IgnoreCase).Count
            Next
            Return total
        End Function

    End Class

End Namespace
