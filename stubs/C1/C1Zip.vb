' Stand-in for ComponentOne's C1Zip (outside code that can't be had here): C1ZipFile opens a zip
' file and lists its entries through System.IO.Compression.ZipArchive; each entry gives its name,
' its stored file attributes, whether it is encrypted (read from the zip's central directory) and
' can be extracted to a file.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    Public Class C1ZipFile

        Private m_stream As FileStream
        Private m_archive As ZipArchive
        Private m_entries As C1ZipEntryCollection

        Public Sub New(ByVal fileName As String)
            m_stream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Try
                Dim encrypted As List(Of Boolean) = ReadEncryptedFlags(m_stream)
                m_stream.Position = 0
                m_archive = New ZipArchive(m_stream, ZipArchiveMode.Read, True)
                Dim entries As New List(Of C1ZipEntry)
                For i As Integer = 0 To m_archive.Entries.Count - 1
                    entries.Add(New C1ZipEntry(m_archive.Entries(i), i < encrypted.Count AndAlso encrypted(i)))
                Next
                m_entries = New C1ZipEntryCollection(entries)
            Catch
                Close()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' True when the file exists and reads as a zip archive.
        ''' </summary>
        Public Shared Function IsZipFile(ByVal fileName As String) As Boolean
            If Not File.Exists(fileName) Then Return False
            Try
                Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Using archive As New ZipArchive(stream, ZipArchiveMode.Read)
                        Return archive.Entries IsNot Nothing
                    End Using
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public ReadOnly Property Entries() As C1ZipEntryCollection
            Get
                Return m_entries
            End Get
        End Property

        Public Sub Close()
            If m_archive IsNot Nothing Then m_archive.Dispose()
            If m_stream IsNot Nothing Then m_stream.Dispose()
            m_archive = Nothing
            m_stream = Nothing
        End Sub

        ''' <summary>
        ''' Bit 0 of each central-directory record's flags, in the records' order (the order
        ''' ZipArchive lists its entries in).
        ''' </summary>
        Private Shared Function ReadEncryptedFlags(ByVal stream As Stream) As List(Of Boolean)
            Dim flags As New List(Of Boolean)
            Dim tailLength As Integer = CInt(Math.Min(stream.Length, 22 + 65535))
            Dim tail(tailLength - 1) As Byte
            stream.Position = stream.Length - tailLength
            Dim read As Integer = 0
            While read < tailLength
                Dim n As Integer = stream.Read(tail, read, tailLength - read)
                If n <= 0 Then Return flags
                read += n
            End While
            For i As Integer = tailLength - 22 To 0 Step -1
                If BitConverter.ToUInt32(tail, i) = &H6054B50UI Then
                    Dim count As Integer = BitConverter.ToUInt16(tail, i + 10)
                    Dim offset As Long = BitConverter.ToUInt32(tail, i + 16)
                    If offset >= stream.Length Then Return flags
                    stream.Position = offset
                    Using reader As New BinaryReader(stream, System.Text.Encoding.UTF8, True)
                        For entry As Integer = 1 To count
                            If reader.ReadUInt32() <> &H2014B50UI Then Exit For
                            reader.ReadBytes(4)
                            flags.Add((reader.ReadUInt16() And 1) = 1)
                            reader.ReadBytes(18)
                            Dim nameLength As Integer = reader.ReadUInt16()
                            Dim extraLength As Integer = reader.ReadUInt16()
                            Dim commentLength As Integer = reader.ReadUInt16()
                            reader.ReadBytes(12 + nameLength + extraLength + commentLength)
                        Next
                    End Using
                    Exit For
                End If
            Next
            Return flags
        End Function

    End Class

    Public Class C1ZipEntryCollection

        Private m_entries As List(Of C1ZipEntry)

        Friend Sub New(ByVal entries As List(Of C1ZipEntry))
            m_entries = entries
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_entries.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As C1ZipEntry
            Get
                Return m_entries(index)
            End Get
        End Property

    End Class

    Public Class C1ZipEntry

        Private m_entry As ZipArchiveEntry
        Private m_isEncrypted As Boolean

        Friend Sub New(ByVal entry As ZipArchiveEntry, ByVal isEncrypted As Boolean)
            m_entry = entry
            m_isEncrypted = isEncrypted
        End Sub

        ''' <summary>
        ''' The entry's name inside the zip, folders included.
        ''' </summary>
        Public ReadOnly Property FileName() As String
            Get
                Return m_entry.FullName
            End Get
        End Property

        ''' <summary>
        ''' The DOS attributes stored with the entry; a folder entry has Directory, and a file
        ''' stored with none reads as Normal.
        ''' </summary>
        Public ReadOnly Property Attributes() As FileAttributes
            Get
                Dim value As FileAttributes = CType(m_entry.ExternalAttributes And &HFFFF, FileAttributes)
                If m_entry.FullName.EndsWith("/") Or m_entry.FullName.EndsWith("\") Then value = value Or FileAttributes.Directory
                If value = 0 Then value = FileAttributes.Normal
                Return value
            End Get
        End Property

        Public ReadOnly Property IsEncrypted() As Boolean
            Get
                Return m_isEncrypted
            End Get
        End Property

        ''' <summary>
        ''' Writes the entry's contents to the file, replacing it.
        ''' </summary>
        Public Sub Extract(ByVal destFileName As String)
            Using source As Stream = m_entry.Open()
                Using target As New FileStream(destFileName, FileMode.Create, FileAccess.Write)
                    source.CopyTo(target)
                End Using
            End Using
        End Sub

    End Class

End Namespace
