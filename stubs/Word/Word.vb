' Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word), outside code that can't be had
' here. Only what the Outlook stand-in's Inspector.WordEditor hands out and CInspectorText calls:
' a Document over the plain text of a mail body, with Range, Selection, Paragraphs and Characters.
' Word keeps a paragraph mark (vbCr) at the end of every document and uses vbCr between paragraphs;
' the mail body uses vbCrLf. Each change is written straight back to the mail body.
Imports System.Runtime.CompilerServices
Imports System.Text

<Assembly: InternalsVisibleTo("Microsoft.Office.Interop.Outlook")>

Namespace Microsoft.Office.Interop.Word

    Public Enum WdColor
        wdColorAutomatic = -16777216
        wdColorBlack = 0
    End Enum

    Public Enum WdUnderline
        wdUnderlineNone = 0
        wdUnderlineSingle = 1
    End Enum

    Public Enum WdRecoveryType
        wdPasteDefault = 0
        wdFormatOriginalFormatting = 16
        wdFormatPlainText = 22
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    Public Class Application
        Private ReadOnly m_selection As Selection

        Friend Sub New(doc As Document)
            m_selection = New Selection(doc)
        End Sub

        Public ReadOnly Property Selection As Selection
            Get
                Return m_selection
            End Get
        End Property
    End Class

    Public Class Document
        Private ReadOnly m_getBody As Func(Of String)
        Private ReadOnly m_setBody As Action(Of String)
        Private ReadOnly m_application As Application

        ''' <summary>A document over a mail body: getBody reads it, setBody writes it back.</summary>
        Friend Sub New(getBody As Func(Of String), setBody As Action(Of String))
            m_getBody = getBody
            m_setBody = setBody
            ' Each Document builds its own Application, and so its own Selection. In Word,
            ' Application is shared, and Selection belongs to the active window.
            m_application = New Application(Me)
        End Sub

        ''' <summary>The text as Word sees it: vbCr between paragraphs and one at the end.</summary>
        Friend Property Text As String
            Get
                Dim body As String = If(m_getBody(), "")
                Return body.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr) & vbCr
            End Get
            Set(value As String)
                If value.EndsWith(vbCr) Then value = value.Substring(0, value.Length - 1)
                m_setBody(value.Replace(vbCr, vbCrLf))
            End Set
        End Property

        ''' <summary>Replaces the characters from start to end with newText and moves the selection
        ''' along when the change lies before it.</summary>
        Friend Sub ReplaceText(start As Integer, [end] As Integer, newText As String)
            Dim t As String = Text
            start = Math.Max(0, Math.Min(start, t.Length))
            [end] = Math.Max(start, Math.Min([end], t.Length))
            Text = t.Substring(0, start) & newText & t.Substring([end])
            Dim delta As Integer = newText.Length - ([end] - start)
            Dim sel As Selection = m_application.Selection
            If sel.Start >= [end] Then
                sel.SetSpan(sel.Start + delta, sel.End + delta)
            ElseIf sel.End >= [end] Then
                sel.SetSpan(sel.Start, sel.End + delta)
            End If
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Dim s As Integer = If(Start Is Nothing, 0, CInt(Start))
            Dim e As Integer = If([End] Is Nothing, Text.Length, CInt([End]))
            Return New Range(Me, s, e)
        End Function

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me, 0, Text.Length)
            End Get
        End Property

        Public ReadOnly Property Characters As Characters
            Get
                Return New Characters(Me)
            End Get
        End Property

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(Me)
            End Get
        End Property
    End Class

    Public Class Range
        Private ReadOnly m_doc As Document
        Private m_start As Integer
        Private m_end As Integer

        Friend Sub New(doc As Document, start As Integer, [end] As Integer)
            m_doc = doc
            Dim n As Integer = doc.Text.Length
            m_start = Math.Max(0, Math.Min(start, n))
            m_end = Math.Max(m_start, Math.Min([end], n))
        End Sub

        Public ReadOnly Property Start As Integer
            Get
                Return m_start
            End Get
        End Property

        Public ReadOnly Property [End] As Integer
            Get
                Return m_end
            End Get
        End Property

        Public Property Text As String
            Get
                Return m_doc.Text.Substring(m_start, m_end - m_start)
            End Get
            Set(value As String)
                m_doc.ReplaceText(m_start, m_end, value)
                m_end = m_start + value.Length
            End Set
        End Property

        Public Sub [Select]()
            m_doc.Application.Selection.SetSpan(m_start, m_end)
        End Sub

        Public Sub InsertAfter(Text As String)
            m_doc.ReplaceText(m_end, m_end, Text)
            m_end += Text.Length
        End Sub

        Public Sub InsertParagraphAfter()
            InsertAfter(vbCr)
        End Sub

        Public Sub InsertParagraphBefore()
            m_doc.ReplaceText(m_start, m_start, vbCr)
            m_end += 1
        End Sub

        ''' <summary>Replaces the range with the clipboard's text (plain, or the text of RTF/HTML).</summary>
        Public Sub Paste()
            Dim pasted As String = BodyText.ClipboardText()
            If pasted Is Nothing Then Throw New System.Runtime.InteropServices.COMException("This method or property is not available because the Clipboard is empty or not valid.")
            pasted = pasted.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            m_doc.ReplaceText(m_start, m_end, pasted)
            m_end = m_start + pasted.Length
        End Sub

        ''' <summary>
        ''' The Type argument is ignored, so this always pastes plain text. Word instead pastes with
        ''' the recovery type asked for, for example keeping the original formatting.
        ''' </summary>
        Public Sub PasteAndFormat(Type As WdRecoveryType)
            Paste()
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly m_doc As Document
        ''' <summary>
        ''' One Font object is kept for the Selection whatever span it covers, so values set here
        ''' stay after the selection moves. In Word, Selection.Font reports and changes the
        ''' formatting of the selected text.
        ''' </summary>
        Private ReadOnly m_font As New Font()
        Private m_start As Integer
        Private m_end As Integer

        Friend Sub New(doc As Document)
            m_doc = doc
        End Sub

        Friend Sub SetSpan(start As Integer, [end] As Integer)
            m_start = start
            m_end = Math.Max(start, [end])
        End Sub

        Public ReadOnly Property Start As Integer
            Get
                Return m_start
            End Get
        End Property

        Public ReadOnly Property [End] As Integer
            Get
                Return m_end
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(m_doc, m_start, m_end)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return m_font
            End Get
        End Property

        Public Sub Collapse(Optional Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseEnd Then
                m_start = m_end
            Else
                m_end = m_start
            End If
        End Sub
    End Class

    ''' <summary>The selection's font. The body is plain text, so the values are only kept.</summary>
    Public Class Font
        ''' <summary>
        ''' Bold, Italic and StrikeThrough hold whatever integer is set and start at zero. Word
        ''' reports them from the selected text and applies a change to it.
        ''' </summary>
        Public Property Bold As Integer
        Public Property Color As WdColor = WdColor.wdColorAutomatic
        Public Property Italic As Integer
        ''' <summary>
        ''' Name starts empty and Size starts at zero here, and neither follows the text. Word
        ''' reports the selected text's font name and point size.
        ''' </summary>
        Public Property Name As String = ""
        Public Property Size As Single
        Public Property Underline As WdUnderline
        Public Property StrikeThrough As Integer
    End Class

    Public Class Characters
        Private ReadOnly m_doc As Document

        Friend Sub New(doc As Document)
            m_doc = doc
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_doc.Text.Length
            End Get
        End Property

        Public ReadOnly Property Last As Range
            Get
                Dim n As Integer = m_doc.Text.Length
                Return New Range(m_doc, n - 1, n)
            End Get
        End Property
    End Class

    Public Class Paragraph
        Private ReadOnly m_range As Range

        Friend Sub New(range As Range)
            m_range = range
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return m_range
            End Get
        End Property
    End Class

    ''' <summary>Paragraphs, 1-based; each one's range ends with its paragraph mark.</summary>
    Public Class Paragraphs
        Private ReadOnly m_doc As Document

        Friend Sub New(doc As Document)
            m_doc = doc
        End Sub

        Private Function Starts() As List(Of Integer)
            Dim t As String = m_doc.Text
            Dim result As New List(Of Integer) From {0}
            For i As Integer = 0 To t.Length - 2
                If t(i) = vbCr Then result.Add(i + 1)
            Next
            Return result
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Starts().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Paragraph
            Get
                Dim s As List(Of Integer) = Starts()
                If Index < 1 OrElse Index > s.Count Then Throw New System.Runtime.InteropServices.COMException("The requested member of the collection does not exist.")
                Dim e As Integer = If(Index < s.Count, s(Index), m_doc.Text.Length)
                Return New Paragraph(New Range(m_doc, s(Index - 1), e))
            End Get
        End Property
    End Class

    ''' <summary>Conversions between a mail body's plain text and its HTML or RTF forms, shared with
    ''' the Outlook stand-in.</summary>
    Friend Module BodyText

        Friend Function TextToHtml(text As String) As String
            If text = "" Then Return ""
            Dim lines As String() = text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            Dim encoded As New List(Of String)
            For Each line As String In lines
                encoded.Add(System.Net.WebUtility.HtmlEncode(line))
            Next
            Return "<html><body>" & String.Join("<br>" & vbCrLf, encoded) & "</body></html>"
        End Function

        Friend Function HtmlToText(html As String) As String
            If html = "" Then Return ""
            Dim t As String = html.Replace(vbCr, "").Replace(vbLf, "")
            t = RegularExpressions.Regex.Replace(t, "<(head|style|script)\b.*?</\1\s*>", "", RegularExpressions.RegexOptions.IgnoreCase)
            t = RegularExpressions.Regex.Replace(t, "<br\s*/?>", vbCrLf, RegularExpressions.RegexOptions.IgnoreCase)
            t = RegularExpressions.Regex.Replace(t, "</(p|div|tr|h\d)\s*>", vbCrLf, RegularExpressions.RegexOptions.IgnoreCase)
            t = RegularExpressions.Regex.Replace(t, "<[^>]*>", "")
            Return System.Net.WebUtility.HtmlDecode(t).TrimEnd(CChar(vbCr), CChar(vbLf))
        End Function

        Friend Function TextToRtf(text As String) As String
            Dim sb As New StringBuilder("{\rtf1\ansi\deff0 ")
            Dim lines As String() = If(text, "").Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            For i As Integer = 0 To lines.Length - 1
                If i > 0 Then sb.Append("\par" & vbCrLf)
                For Each c As Char In lines(i)
                    Select Case c
                        Case "\"c, "{"c, "}"c
                            sb.Append("\"c).Append(c)
                        Case Else
                            If AscW(c) > 127 Then
                                sb.Append("\u").Append(CShort(AscW(c))).Append("?")
                            Else
                                sb.Append(c)
                            End If
                    End Select
                Next
            Next
            sb.Append("}")
            Return sb.ToString()
        End Function

        ''' <summary>The text of an RTF document: groups such as the font table are skipped, \par and
        ''' \line give line breaks, escapes give their characters.</summary>
        Friend Function RtfToText(rtf As String) As String
            If rtf = "" Then Return ""
            Dim sb As New StringBuilder()
            Dim depth As Integer = 0
            Dim skipDepth As Integer = -1
            Dim i As Integer = 0
            Dim skipWords As String() = {"fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "generator"}
            Do While i < rtf.Length
                Dim c As Char = rtf(i)
                Select Case c
                    Case "{"c
                        depth += 1
                        i += 1
                    Case "}"c
                        If depth = skipDepth Then skipDepth = -1
                        depth -= 1
                        i += 1
                    Case vbCr, vbLf
                        i += 1
                    Case "\"c
                        If i + 1 >= rtf.Length Then Exit Do
                        Dim n As Char = rtf(i + 1)
                        If n = "\"c OrElse n = "{"c OrElse n = "}"c Then
                            If skipDepth < 0 Then sb.Append(n)
                            i += 2
                        ElseIf n = "'"c Then
                            If skipDepth < 0 AndAlso i + 3 < rtf.Length Then sb.Append(ChrW(Convert.ToInt32(rtf.Substring(i + 2, 2), 16)))
                            i += 4
                        ElseIf n = "*"c Then
                            If skipDepth < 0 Then skipDepth = depth
                            i += 2
                        ElseIf Char.IsLetter(n) Then
                            Dim j As Integer = i + 1
                            Do While j < rtf.Length AndAlso Char.IsLetter(rtf(j))
                                j += 1
                            Loop
                            Dim word As String = rtf.Substring(i + 1, j - i - 1)
                            Dim k As Integer = j
                            If k < rtf.Length AndAlso rtf(k) = "-"c Then k += 1
                            Do While k < rtf.Length AndAlso Char.IsDigit(rtf(k))
                                k += 1
                            Loop
                            Dim param As String = rtf.Substring(j, k - j)
                            If k < rtf.Length AndAlso rtf(k) = " "c Then k += 1
                            i = k
                            If skipDepth < 0 Then
                                If Array.IndexOf(skipWords, word) >= 0 Then
                                    skipDepth = depth
                                ElseIf word = "par" OrElse word = "line" Then
                                    sb.Append(vbCrLf)
                                ElseIf word = "tab" Then
                                    sb.Append(vbTab)
                                ElseIf word = "u" AndAlso param <> "" Then
                                    Dim code As Integer = CInt(param)
                                    If code < 0 Then code += 65536
                                    sb.Append(ChrW(code))
                                    If i < rtf.Length AndAlso rtf(i) = "?"c Then i += 1
                                End If
                            End If
                        Else
                            i += 2
                        End If
                    Case Else
                        If skipDepth < 0 Then sb.Append(c)
                        i += 1
                End Select
            Loop
            Return sb.ToString().TrimEnd(CChar(vbCr), CChar(vbLf))
        End Function

        ''' <summary>The clipboard's content as text, or Nothing when it holds no text.</summary>
        Friend Function ClipboardText() As String
            Dim data As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
            If data Is Nothing Then Return Nothing
            If data.GetDataPresent(System.Windows.Forms.DataFormats.UnicodeText) Then Return CStr(data.GetData(System.Windows.Forms.DataFormats.UnicodeText))
            If data.GetDataPresent(System.Windows.Forms.DataFormats.Text) Then Return CStr(data.GetData(System.Windows.Forms.DataFormats.Text))
            If data.GetDataPresent(System.Windows.Forms.DataFormats.Rtf) Then Return RtfToText(CStr(data.GetData(System.Windows.Forms.DataFormats.Rtf)))
            If data.GetDataPresent(System.Windows.Forms.DataFormats.Html) Then Return HtmlToText(CStr(data.GetData(System.Windows.Forms.DataFormats.Html)))
            Return Nothing
        End Function

    End Module

End Namespace
