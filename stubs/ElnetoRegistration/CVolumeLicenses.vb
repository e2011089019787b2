' Stand-in for the maker's volume licence reader (outside code that can't be had here). It always
' refuses: a *.licx file can only be read through the maker's decoder, which this project does not
' write, so it returns no licensed add-ins. No key is made and nothing passes it.
Namespace ElnetoRegistration

    Public Class CVolumeLicenses

        ''' <summary>The add-ins (sections) that the volume licence file names: none here.</summary>
        Public Function DecryptXMLFileGetLicensedAddins(ByVal decryptionKey As String, ByVal filePath As String) As List(Of String)
            Return New List(Of String)
        End Function

    End Class

End Namespace
