Namespace ElnetoShared

    ''' <summary>
    ''' A keyword list split into its phrases. KeywordList is cut at every KeywordListDelimiter
    ''' ("; " unless set otherwise); each piece is trimmed of surrounding white space and empty
    ''' pieces are left out. Example: "a.com; b.com;; c.com " with the delimiter ";" gives
    ''' "a.com", "b.com" and "c.com". PhraseItem is 0-based.
    ''' </summary>
    Public Class CKeywords

        Private m_keywordListDelimiter As String = "; "
        Private m_keywordList As String = ""
        Private m_phrases As New List(Of String)

        Public Property KeywordListDelimiter() As String
            Get
                Return m_keywordListDelimiter
            End Get
            Set(ByVal Value As String)
                m_keywordListDelimiter = Value
                SplitList()
            End Set
        End Property

        Public Property KeywordList() As String
            Get
                Return m_keywordList
            End Get
            Set(ByVal Value As String)
                m_keywordList = Value
                SplitList()
            End Set
        End Property

        Public Function PhraseCount() As Integer
            Return m_phrases.Count
        End Function

        Public Function PhraseItem(ByVal index As Integer) As String
            Return m_phrases(index)
        End Function

        Private Sub SplitList()
            m_phrases.Clear()
            If m_keywordList Is Nothing OrElse m_keywordList = "" Then Exit Sub
            Dim pieces() As String
            If m_keywordListDelimiter Is Nothing OrElse m_keywordListDelimiter = "" Then
                pieces = New String() {m_keywordList}
            Else
                pieces = m_keywordList.Split(New String() {m_keywordListDelimiter}, StringSplitOptions.None)
            End If
            For Each piece As String In pieces
                piece = piece.Trim()
                If piece <> "" Then m_phrases.Add(piece)
            Next
        End Sub

    End Class

End Namespace
