Imports Microsoft.Office.Interop.Word
Imports System.Runtime.InteropServices
Imports ElnetoShared

Namespace SafeguardSendShared
Partial Public Class CInspectorText
    Private Const m_prefFontFamily As String = "FontFamily"
    Private Const m_prefFontSize As String = "FontSize"
    Private Const m_prefFontStyle As String = "FontStyle"
    Private Const m_prefFontWeight As String = "FontWeight"
    Private Const m_prefTextDecoration As String = "TextDecoration"
    Private Const m_prefFontColor As String = "FontColor"

    Private m_fontBold As Integer
    Private m_fontcolor As Microsoft.Office.Interop.Word.WdColor
    Private m_fontItalic As Integer
    Private m_fontFamilyName As String
    Private m_fontSize As Single
    Private m_fontUnderline As WdUnderline
    Private m_fontStrikeThrough As Integer

    ''' <summary>
    ''' Edits the stored body through Redemption without opening the editor. BodyFormat 2 is HTML, 3
    ''' is RTF, and any other value is handled as plain text. Only the exact, case-sensitive value
    ''' "Bottom" inserts at the end; any other value inserts at the top. RTF text always goes at the
    ''' end. On error a message is shown and False is returned.
    ''' </summary>
    Public Function InsertText(ByVal myRDOMail As Redemption.RDOMail, ByVal givenText As String, ByVal atLocation As String) As Boolean

        On Error GoTo Err_InsertText

        '******************************************************************
        ' Insert the given text string at the specified location
        '       atLocation can be either Top or Bottom
        '******************************************************************
        InsertText = False

        Dim newText As String
        Dim indPoint As Integer
        Dim wkStr As String

        Dim lineNum As Integer

        If myRDOMail.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML Then        ' HTML
            ' givenText goes in unescaped, so any markup inside it is rendered and a literal < or
            ' & must already be encoded.
            newText = "<p>" & givenText & "</p>"
            lineNum = 18
            If myRDOMail.HTMLBody = "" Then
                myRDOMail.HTMLBody = myRDOMail.HTMLBody & newText
            Else
                If atLocation = "Bottom" Then
                    ' CompareMethod.Text matches the tag in any case, such as </body> or </BODY>.
                    ' Replace then inserts the text before every match.
                    indPoint = InStr(1, myRDOMail.HTMLBody, "</Body>", CompareMethod.Text)
                    If indPoint <> 0 Then
                        myRDOMail.HTMLBody = Replace(myRDOMail.HTMLBody, "</Body>", newText & "</Body>",
                            , , CompareMethod.Text)
                    Else
                        myRDOMail.HTMLBody = myRDOMail.HTMLBody & newText

                    End If
                Else
                    ' Only a bare <Body> tag matches. A tag with attributes, such as <body
                    ' lang=...>, does not, so the text then goes in front of the whole document.
                    indPoint = InStr(1, myRDOMail.HTMLBody, "<Body>", CompareMethod.Text)
                    If indPoint <> 0 Then
                        myRDOMail.HTMLBody = Replace(myRDOMail.HTMLBody, "<Body>", "<Body>" & newText,
                            , , CompareMethod.Text)
                    Else
                        myRDOMail.HTMLBody = newText & myRDOMail.HTMLBody

                    End If

                End If
            End If
        ElseIf myRDOMail.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then    ' RTF
            newText = givenText
            lineNum = 200
            Dim rtfText As String
            Dim rtfIndexPoint As Integer

            rtfText = myRDOMail.RTFBody
            lineNum = 212
            ' The last closing brace ends the outer RTF group, and the new text is placed just
            ' inside it. Anything after that brace is dropped.
            rtfIndexPoint = InStrRev(rtfText, "}")
            lineNum = 214
            If rtfIndexPoint <> 0 Then
                lineNum = 220
                wkStr = Left(rtfText, rtfIndexPoint - 1)
                lineNum = 222
                ' Backslashes are doubled so RTF does not read them as control words, and braces
                ' are escaped so they open or close no group. For example, C:\Temp is written as
                ' C:\\Temp and {x} as \{x\}.
                newText = Replace(newText, "\", "\\")
                newText = Replace(newText, "{", "\{")
                newText = Replace(newText, "}", "\}")
                lineNum = 224
                ' The \par before and after puts the text in its own paragraph, and the closing
                ' brace is added back.
                rtfText = wkStr & "\par" & vbCrLf & newText & "\par}"
                myRDOMail.RTFBody = rtfText
                lineNum = 225
            Else
                lineNum = 226
                'If no RTF, then just set the BODY equal to the text
                myRDOMail.Body = newText
            End If
        Else
            newText = givenText
            lineNum = 24
            If atLocation = "Bottom" Then
                ' Two line breaks leave one blank line between the old body and the new text.
                myRDOMail.Body = myRDOMail.Body & vbCrLf & vbCrLf & newText
            Else
                myRDOMail.Body = newText & vbCrLf & vbCrLf & myRDOMail.Body
            End If
        End If

        ' Returning before the label keeps the handler from running on success.
        Return True

Err_InsertText:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "SafeguardSend.InsertText")
        Exit Function

    End Function

    ''' <summary>
    ''' Opens the mail's inspector, hands it to the Inspector overload, and then saves the item.
    ''' </summary>
    Public Function InsertTextAtCurrentPosition(ByRef olMailItem As Microsoft.Office.Interop.Outlook.MailItem,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextAtCurrentPosition

        Dim lineNum As Long = 2
        Dim insp As Microsoft.Office.Interop.Outlook.Inspector

        insp = olMailItem.GetInspector
        lineNum = 2
        InsertTextAtCurrentPosition = InsertTextAtCurrentPosition(insp, textToInsert, rtfToInsert, formatStyleWanted)
        olMailItem.Save()
        insp = Nothing

        Exit Function

Err_InsertTextAtCurrentPosition:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
        "CInspectorText.InsertTextAtCurrentPosition(mailitem)")
        Exit Function

    End Function

    ''' <summary>
    ''' Pastes the text at the very start of the Word editor through the clipboard. The clipboard is
    ''' saved first and put back afterward.
    ''' </summary>
    Public Function InsertTextAtStart(ByRef insp As Microsoft.Office.Interop.Outlook.Inspector,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextAtStart

        '*****************************************************************
        ' This function does not function properly when the body of the
        ' message is in HTML.  The PasteAndFormat or Paste... for some
        ' reason just doubles everything.  I expect the insertion of the
        ' simple text into the RTF Clipboard may have something to do
        ' with this.
        '*****************************************************************
        Dim wdDoc As Microsoft.Office.Interop.Word.Document
        Dim myRange As Microsoft.Office.Interop.Word.Range      'Must be Word Range object, not Outlook
        Dim lineNum As Long

        lineNum = 2
        wdDoc = insp.WordEditor

        lineNum = 4
        ' Range(0, 0) is an empty range before the first character, so the paste inserts without
        ' replacing anything.
        myRange = wdDoc.Range(0, 0)
        lineNum = 6
        myRange.Select()

        lineNum = 8
        Dim contentsOfClipboard As Boolean = False
        Dim contents As String = ""
        Dim chosenFormat As String = DataFormats.UnicodeText

        ' See what there is in the Clipboard, so we know what format to retrieve
        If Clipboard.ContainsData(DataFormats.Html) Then
            chosenFormat = DataFormats.Html
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.Rtf) Then
            chosenFormat = DataFormats.Rtf
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.StringFormat) Then
            chosenFormat = DataFormats.StringFormat
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.Text) Then
            chosenFormat = DataFormats.Text
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.UnicodeText) Then
            chosenFormat = DataFormats.UnicodeText
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.OemText) Then
            chosenFormat = DataFormats.OemText
            contentsOfClipboard = True
        End If

        ' Get the contents, if any, of the Clipboard
        If contentsOfClipboard = True Then
            lineNum = 10
            contents = Clipboard.GetData(chosenFormat)
        End If

        lineNum = 12
        ' Clearing makes the paste use only the text set next.
        Clipboard.Clear()

        ' olFormatPlain pastes plain text, and olFormatUnspecified is used for HTML mail. Any
        ' other value, olFormatHTML included, takes the RTF branch and pastes rtfToInsert.
        If formatStyleWanted = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain Then
            ' We have an Email in Plain Text body format.  Make the insertion formatted accordingly.
            lineNum = 121
            Clipboard.SetData(DataFormats.Text, textToInsert)
            lineNum = 122
            myRange.Paste()
        ElseIf formatStyleWanted = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatUnspecified Then
            ' We have an Email in HTML body format.  Make the insertion formatted accordingly.
            lineNum = 123
            Clipboard.SetData(DataFormats.Text, textToInsert)
            lineNum = 124
            ' From here to the end of the function, errors are skipped instead of reaching the
            ' handler, and True is still returned.
            On Error Resume Next
            Err.Clear()
            ' If the formatted paste fails, a plain paste is tried.
            myRange.PasteAndFormat(WdRecoveryType.wdPasteDefault)
            If Err.Number <> 0 Then
                myRange.Paste()
                Err.Clear()
            End If
            ' SendKeys sends an End keystroke to whichever window has focus, not to myRange.
            SendKeys.Send("{END}")
        Else
            ' We have an Email in RTF body format.  Make the insertion formatted accordingly.
            lineNum = 125
            Clipboard.SetData(DataFormats.Rtf, rtfToInsert)
            lineNum = 126
            myRange.PasteAndFormat(WdRecoveryType.wdFormatOriginalFormatting)
        End If

        lineNum = 14
        ' When nothing was saved, the clipboard is left holding the inserted text.
        If contents <> "" Then
            Clipboard.SetData(chosenFormat, contents)
        End If

        myRange = Nothing
        wdDoc = Nothing
        InsertTextAtStart = True

        Exit Function

Err_InsertTextAtStart:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
        "CInspectorText.InsertTextAtStart")
        ' The user's clipboard is put back when the paste failed after it was cleared.
        If contents <> "" Then Clipboard.SetData(chosenFormat, contents)
        Exit Function

    End Function

    Public Function InsertTextAtStart(ByRef olMailItem As Microsoft.Office.Interop.Outlook.MailItem,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextAtStart

        Dim lineNum As Integer = 2
        Dim insp As Microsoft.Office.Interop.Outlook.Inspector

        insp = olMailItem.GetInspector
        lineNum = 2
        InsertTextAtStart = InsertTextAtStart(insp, textToInsert, rtfToInsert, formatStyleWanted)
        ' Save runs whatever the insertion returned, because that overload shows its own errors
        ' and returns False.
        olMailItem.Save()
        insp = Nothing

        Exit Function

Err_InsertTextAtStart:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
            "CInspectorText.InsertTextAtStart(MailItem)")
        Exit Function

    End Function

    ''' <summary>
    ''' Pastes the text at the end of the body through the clipboard, saving and restoring the
    ''' clipboard as InsertTextAtStart does.
    ''' </summary>
    Public Function InsertTextAtEnd(ByRef insp As Microsoft.Office.Interop.Outlook.Inspector,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextAtEnd

        Dim wdDoc As Microsoft.Office.Interop.Word.Document
        Dim myRange As Microsoft.Office.Interop.Word.Range      'Must be Word Range object, not Outlook
        Dim lineNum As Integer

        lineNum = 2
        wdDoc = insp.WordEditor
        lineNum = 3
        myRange = wdDoc.Content
        If myRange Is Nothing Then
            WriteToLog("InsertTextAtEnd", "Warning: WordDoc.Content is nothing!")

            ' Get the ending character index of the body text
            lineNum = 5
            ' Select the last character and collapse the selection. Collapse defaults to the
            ' start, so the point sits before the final paragraph mark.
            wdDoc.Characters.Last.Select()
            ' Move the Insertion Point to the end of the multistyled line.
            lineNum = 7
            wdDoc.Application.Selection.Collapse()

            lineNum = 9
            myRange = wdDoc.Application.Selection.Range     'This is the insertion point at the end of the text
            If myRange Is Nothing Then
                WriteToLog("InsertTextAtEnd", "Warning: Range not found!")
            End If
        Else
            Dim myIndexEnd As Object

            myIndexEnd = myRange.End
            WriteToLog("InsertTextAtEnd", "TextLen: " & CInt(myIndexEnd))

            ' Get the ending character index of the body text
            lineNum = 6
            ' Subtracting one places the point before the final paragraph mark that Word keeps at
            ' the end of every document. For a body of "Hi" plus that mark, End is 3 and the text
            ' goes in at 2.
            myIndexEnd = wdDoc.Content.End - 1

            ' Get all of the specified range
            lineNum = 7
            myRange = wdDoc.Range(myIndexEnd, myIndexEnd)
            If myRange Is Nothing Then
                WriteToLog("InsertTextAtEnd", "Warning: Range not found")
            End If
            lineNum = 8
            myRange.Select()

        End If

        Dim contentsOfClipboard As Boolean = False
        Dim contents As String = ""
        Dim chosenFormat As String = DataFormats.UnicodeText

        lineNum = 10
        ' See what there is in the Clipboard, so we know what format to retrieve
        If Clipboard.ContainsData(DataFormats.Html) Then
            chosenFormat = DataFormats.Html
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.Rtf) Then
            chosenFormat = DataFormats.Rtf
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.StringFormat) Then
            chosenFormat = DataFormats.StringFormat
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.Text) Then
            chosenFormat = DataFormats.Text
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.UnicodeText) Then
            chosenFormat = DataFormats.UnicodeText
            contentsOfClipboard = True
        ElseIf Clipboard.ContainsData(DataFormats.OemText) Then
            chosenFormat = DataFormats.OemText
            contentsOfClipboard = True
        End If

        ' Get the contents, if any, of the Clipboard
        If contentsOfClipboard = True Then
            lineNum = 1000
            contents = Clipboard.GetData(chosenFormat)
        End If

        Clipboard.Clear()

        If formatStyleWanted = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatPlain Then
            ' We have an Email in Plain Text body format.  Make the insertion formatted accordingly.
            lineNum = 121
            Clipboard.SetData(DataFormats.Text, textToInsert)
            lineNum = 122
            myRange.Paste()
        ElseIf formatStyleWanted = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatUnspecified Then
            ' We have an Email in HTML body format.  Make the insertion formatted accordingly.
            lineNum = 123
            Clipboard.SetData(DataFormats.Text, textToInsert)
            lineNum = 124
            ' Errors are skipped from here to the end of the function, so a failed paste or
            ' clipboard restore still returns True.
            On Error Resume Next
            Err.Clear()
            myRange.PasteAndFormat(WdRecoveryType.wdPasteDefault)
            If Err.Number <> 0 Then
                myRange.Paste()
                Err.Clear()
            End If
        Else
            ' We have an Email in RTF body format.  Make the insertion formatted accordingly.
            lineNum = 125
            Clipboard.SetData(DataFormats.Rtf, rtfToInsert)
            lineNum = 126
            myRange.PasteAndFormat(WdRecoveryType.wdFormatOriginalFormatting)
        End If

        If contents <> "" Then
            Clipboard.SetData(chosenFormat, contents)
        End If

        wdDoc = Nothing
        InsertTextAtEnd = True

        Exit Function

Err_InsertTextAtEnd:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
            "CInspectorText.InsertTextAtEnd(Inspector)")
        ' The user's clipboard is put back when the paste failed after it was cleared.
        If contents <> "" Then Clipboard.SetData(chosenFormat, contents)
        Exit Function

    End Function

    Public Function InsertTextAtEnd(ByRef olMailItem As Microsoft.Office.Interop.Outlook.MailItem,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextAtEnd

        Dim lineNum As Integer = 2
        Dim insp As Microsoft.Office.Interop.Outlook.Inspector

        insp = olMailItem.GetInspector
        lineNum = 2
        InsertTextAtEnd = InsertTextAtEnd(insp, textToInsert, rtfToInsert, formatStyleWanted)
        ' Save runs whatever the insertion returned, because that overload shows its own errors
        ' and returns False.
        olMailItem.Save()
        insp = Nothing

        Exit Function

Err_InsertTextAtEnd:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
            "CInspectorText.InsertTextAtEnd(MailItem)")
        Exit Function

    End Function

    ''' <summary>
    ''' Looks for the first paragraph that starts with "From:" or "-----Original Message", the
    ''' header of the quoted message. The text is inserted above it as plain text, without using the
    ''' clipboard. If no header is found, the call falls back to InsertTextAtEnd, which is the only
    ''' path that uses rtfToInsert and formatStyleWanted.
    ''' </summary>
    Public Function InsertTextBeforeNextEmailHeader(ByRef insp As Microsoft.Office.Interop.Outlook.Inspector,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextBeforeNextEmailHeader

        Dim wdDoc As Microsoft.Office.Interop.Word.Document
        Dim myRange As Microsoft.Office.Interop.Word.Range
        Dim textString As String
        Dim pos As Integer
        Dim foundMark As Boolean
        Dim loc As Integer
        Dim lineNum As Integer

        lineNum = 2
        wdDoc = insp.WordEditor
        ' Add the created body to the end of the email
        lineNum = 4
        foundMark = False
        ' Paragraphs is 1-based. The loop leaves at the first header, so the insertions do not
        ' disturb the rest of the scan.
        For pos = 1 To wdDoc.Paragraphs.Count
            myRange = wdDoc.Paragraphs(pos).Range
            textString = myRange.Text
            ' StartsWith is case-sensitive, so "from:" or a header with leading spaces is not
            ' matched.
            If textString.StartsWith("From:") Or textString.StartsWith("-----Original Message") Then
                ' Insert before the preceding line with 1-line paragraph followed by the
                ' "From:" or "-----Original Message" text.
                If pos >= 3 Then
                    ' Insert at the end of the line before the preceding paragraph
                    ' Also add a 1-line paragraph at the end of this line before the preceding paragraph
                    loc = pos - 2
                    ' The text goes after the paragraph two above the header, keeping the one
                    ' directly above the header in place. For a header at paragraph 5, the text
                    ' goes after paragraph 3. Each insert extends myRange, so the next one follows
                    ' what was just added.
                    myRange = wdDoc.Paragraphs(loc).Range
                    myRange.InsertParagraphAfter()
                    myRange.InsertAfter(textToInsert)
                    myRange.InsertParagraphAfter()
                Else
                    ' Insert at the beginning of the 1st line
                    ' Also add a 1-line paragraph at the end of this line before the preceding paragraph
                    loc = 1
                    myRange = wdDoc.Paragraphs(loc).Range
                    ' Two empty paragraphs go above the header. Setting the text of the first
                    ' replaces its paragraph mark, and the mark added after restores it. This
                    ' leaves the text, an empty line, then the header.
                    myRange.InsertParagraphBefore()
                    myRange.InsertParagraphBefore()
                    myRange = Nothing
                    ' Paragraph 1 is fetched again so the range covers only the new first
                    ' paragraph.
                    myRange = wdDoc.Paragraphs(1).Range
                    myRange.Text = textToInsert
                    myRange.InsertParagraphAfter()
                End If
                foundMark = True
                myRange = Nothing
                Exit For
            End If
            myRange = Nothing
        Next

        If Not foundMark Then
            ' Just insert the text at the End of the body
            InsertTextBeforeNextEmailHeader = InsertTextAtEnd(insp, textToInsert, rtfToInsert, formatStyleWanted)
        Else
            InsertTextBeforeNextEmailHeader = True
        End If

        wdDoc = Nothing

        Exit Function

Err_InsertTextBeforeNextEmailHeader:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
        "CInspectorText.InsertTextBeforeNextEmailHeader")
        Exit Function

    End Function

    Public Function InsertTextBeforeNextEmailHeader(ByRef olMailItem As Microsoft.Office.Interop.Outlook.MailItem,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        On Error GoTo Err_InsertTextBeforeNextEmailHeader

        Dim lineNum As Integer = 2
        Dim insp As Microsoft.Office.Interop.Outlook.Inspector

        insp = olMailItem.GetInspector
        lineNum = 2
        ' The item is left unsaved here.
        InsertTextBeforeNextEmailHeader = InsertTextBeforeNextEmailHeader(insp, textToInsert, rtfToInsert, formatStyleWanted)

        insp = Nothing

        Exit Function

Err_InsertTextBeforeNextEmailHeader:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(lineNum) & ".  Reason: " & Err.Description, MsgBoxResult.Ok,
            "CInspectorText.InsertTextBeforeNextEmailHeader(MailItem)")
        Exit Function

    End Function

    ''' <summary>
    ''' Copies the selection's font into the fields for RestoreCurrentFont, and each call overwrites
    ''' the last. For mixed formatting, Word reports wdUndefined for these properties, and that
    ''' value is stored as is.
    ''' </summary>
    Private Function SaveCurrentFont(ByVal myWordSelection As Microsoft.Office.Interop.Word.Selection) As Boolean

        SaveCurrentFont = False

        m_fontBold = myWordSelection.Font.Bold
        m_fontcolor = myWordSelection.Font.Color
        m_fontItalic = myWordSelection.Font.Italic
        m_fontFamilyName = myWordSelection.Font.Name
        m_fontSize = myWordSelection.Font.Size
        m_fontUnderline = myWordSelection.Font.Underline
        m_fontStrikeThrough = myWordSelection.Font.StrikeThrough

        SaveCurrentFont = True
        Exit Function

    End Function

    ''' <summary>
    ''' Reapplies the font last saved by SaveCurrentFont. Before any save, the fields hold their
    ''' defaults, such as zero and Nothing.
    ''' </summary>
    Private Function RestoreCurrentFont(ByVal myWordSelection As Microsoft.Office.Interop.Word.Selection) As Boolean

        RestoreCurrentFont = False

        myWordSelection.Font.Bold = m_fontBold
        myWordSelection.Font.Color = m_fontcolor
        myWordSelection.Font.Italic = m_fontItalic
        myWordSelection.Font.Name = m_fontFamilyName
        myWordSelection.Font.Size = m_fontSize
        myWordSelection.Font.Underline = m_fontUnderline
        myWordSelection.Font.StrikeThrough = m_fontStrikeThrough

        RestoreCurrentFont = True

    End Function

    Private Sub WriteToLog(ByVal moduleName As String, ByVal message As String)

        '*** Send message to Log ***
        Dim myLog As New CLog
        ' A new CLog is made for each message.
        myLog.SaveMessage("SafeguardSend", moduleName, message, False)
        myLog = Nothing

    End Sub


End Class
End Namespace
