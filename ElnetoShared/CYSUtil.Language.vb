Imports System.IO

Namespace ElnetoShared

    Partial Public Class CYSUtil

        ''' <summary>
        ''' Loads the language strings named (the file name.lang beside the program: one "ID=text" a
        ''' line, lines starting with ";" are remarks) into langStrings, which is created when Nothing.
        ''' A missing file leaves it empty.
        ''' </summary>
        Public Shared Sub YSUtil_LoadLanguageStrings(ByRef langStrings As Dictionary(Of String, String), ByVal name As String)
            If langStrings Is Nothing Then langStrings = New Dictionary(Of String, String)
            Dim fileName As String = Path.Combine(Path.GetDirectoryName(GetType(CYSUtil).Assembly.Location), name & ".lang")
            If Not File.Exists(fileName) Then
                Dim logger As New CLog
                logger.SaveMessage(m_productName, "YSUtil_LoadLanguageStrings", "No language strings: " & fileName, False)
                Exit Sub
            End If

            For Each line As String In File.ReadAllLines(fileName)
                Dim equals As Integer = line.IndexOf("="c)
                If equals > 0 AndAlso Not line.StartsWith(";") Then
                    langStrings(line.Substring(0, equals).Trim()) = line.Substring(equals + 1).Trim()
                End If
            Next
        End Sub

        ''' <summary>The text of the string id from the loaded language strings, "" when it has none.</summary>
        Public Shared Function YSUtil_GetHelpForControl(ByVal langStrings As Dictionary(Of String, String), ByVal id As String) As String
            Dim text As String = ""
            If langStrings IsNot Nothing AndAlso langStrings.TryGetValue(id, text) Then
                Return text
            End If
            Return ""
        End Function

    End Class

End Namespace
