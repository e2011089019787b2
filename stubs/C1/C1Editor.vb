' Stand-in for ComponentOne's C1Editor (outside code that can't be had here): a read-only
' RichTextBox that shows the text of the XHTML document given to it (Xml or LoadXml), one line per
' paragraph, line break, heading, list item or table row; text that is not well-formed XML shows
' as given.
Namespace C1.Win.C1Editor

    Public Class C1Editor
        Inherits System.Windows.Forms.RichTextBox
        Implements System.ComponentModel.ISupportInitialize

        Private m_xml As String = ""
        Private m_xmlExtensions As Object

        Private Shared ReadOnly s_blockElements As String() = {"p", "div", "br", "h1", "h2", "h3", "h4", "h5", "h6", "tr", "li", "table", "ul", "ol"}

        Public Sub New()
            [ReadOnly] = True
            BackColor = SystemColors.Window
        End Sub

        ''' <summary>
        ''' The document as XHTML text; setting it shows its text.
        ''' </summary>
        Public Property Xml() As String
            Get
                Return m_xml
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                m_xml = value
                Me.Text = ReadableText(value)
            End Set
        End Property

        ''' <summary>
        ''' Extra XML handling the designer may name; kept as given.
        ''' </summary>
        Public Property XmlExtensions() As Object
            Get
                Return m_xmlExtensions
            End Get
            Set(ByVal value As Object)
                m_xmlExtensions = value
            End Set
        End Property

        ''' <summary>
        ''' Loads and shows the XHTML document in the file.
        ''' </summary>
        Public Sub LoadXml(ByVal fileName As String)
            Xml = System.IO.File.ReadAllText(fileName)
        End Sub

        Private Shared Function ReadableText(ByVal xmlText As String) As String
            If xmlText.Trim() = "" Then Return ""
            Dim document As New System.Xml.XmlDocument
            Try
                Dim settings As New System.Xml.XmlReaderSettings
                settings.DtdProcessing = System.Xml.DtdProcessing.Ignore
                settings.XmlResolver = Nothing
                Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xmlText), settings)
                    document.Load(reader)
                End Using
            Catch ex As System.Xml.XmlException
                Return xmlText
            End Try
            Dim text As New System.Text.StringBuilder
            AppendText(document.DocumentElement, text)
            Return text.ToString().Trim()
        End Function

        Private Shared Sub AppendText(ByVal node As System.Xml.XmlNode, ByVal text As System.Text.StringBuilder)
            For Each child As System.Xml.XmlNode In node.ChildNodes
                If child.NodeType = System.Xml.XmlNodeType.Text Or child.NodeType = System.Xml.XmlNodeType.CDATA Then
                    text.Append(System.Text.RegularExpressions.Regex.Replace(child.Value, "\s+", " "))
                ElseIf child.NodeType = System.Xml.XmlNodeType.Element Then
                    Dim name As String = child.LocalName.ToLowerInvariant()
                    If name = "head" Or name = "script" Or name = "style" Then Continue For
                    AppendText(child, text)
                    If Array.IndexOf(s_blockElements, name) >= 0 Then text.Append(vbCrLf)
                    If name = "td" Or name = "th" Then text.Append(vbTab)
                End If
            Next
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
