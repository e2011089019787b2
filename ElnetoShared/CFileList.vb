Imports System.IO

Namespace ElnetoShared

    ''' <summary>
    ''' The files of one folder that match a mask, by name in order. FolderName is given back with a
    ''' closing separator, so a file's path is FolderName &amp; FileName(i).
    ''' </summary>
    Public Class CFileList

        ''' <summary>
        ''' Kept exactly as set. The getter adds the closing separator only on the way out, and
        ''' Files reads this raw value.
        ''' </summary>
        Private m_folderName As String = ""
        Private m_fileNameMask As String = "*.*"
        ''' <summary>
        ''' Cache of bare file names. Nothing means it must be rebuilt, and both setters set it to
        ''' Nothing so that a changed folder or mask is read afresh on the next call.
        ''' </summary>
        Private m_files As List(Of String)

        Public Property FolderName As String
            Get
                ' An empty folder stays "", so callers never get a lone separator. "C:\Data" comes
                ' back as "C:\Data\".
                If m_folderName <> "" AndAlso Not m_folderName.EndsWith(Path.DirectorySeparatorChar) AndAlso Not m_folderName.EndsWith("\") Then
                    Return m_folderName & Path.DirectorySeparatorChar
                End If
                Return m_folderName
            End Get
            Set(ByVal value As String)
                m_folderName = value
                m_files = Nothing
            End Set
        End Property

        Public Property FileNameMask As String
            Get
                Return m_fileNameMask
            End Get
            Set(ByVal value As String)
                m_fileNameMask = value
                m_files = Nothing
            End Set
        End Property

        Public Function FileCount() As Integer
            Return Files.Count
        End Function

        Public Function FileName(ByVal index As Integer) As String
            Return Files(index)
        End Function

        Private ReadOnly Property Files As List(Of String)
            Get
                ' The list is built on the first FileCount or FileName after a setter runs. Files
                ' added to or removed from the folder later are not seen until a setter runs
                ' again.
                If m_files Is Nothing Then
                    m_files = New List(Of String)
                    ' A missing folder or an empty name leaves the list empty, so FileCount gives
                    ' 0 rather than an error.
                    If m_folderName <> "" AndAlso Directory.Exists(m_folderName) Then
                        For Each f As String In Directory.GetFiles(m_folderName, m_fileNameMask)
                            m_files.Add(Path.GetFileName(f))
                        Next
                        ' Ordinal order that ignores case, so "b.txt" comes before "C.txt".
                        ' FileName(i) indexes this sorted list and throws for an index past
                        ' FileCount - 1.
                        m_files.Sort(StringComparer.OrdinalIgnoreCase)
                    End If
                End If
                Return m_files
            End Get
        End Property

    End Class

End Namespace
