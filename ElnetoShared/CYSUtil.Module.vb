Imports System.IO
Imports System.Runtime.InteropServices

Namespace ElnetoShared

    ''' <summary>
    ''' The CYSUtil helpers that the modules call for matching, temporary files, releasing COM
    ''' objects and the licensed user name.
    ''' </summary>
    Partial Public Class CYSUtil

        ''' <summary>
        ''' Matches theText against thePattern, ignoring case. "*" stands for any run of characters
        ''' (none included) and "?" for any one character; every other character, "[" and "#"
        ''' included, stands for itself. A pattern without wildcards must equal the whole text, so
        ''' "example.com" matches the domain "Example.COM" but not "mail.example.com", while
        ''' "*example.com" matches both. Returns 1 on a match and 0 otherwise; Nothing counts as "".
        ''' </summary>
        Public Shared Function YSUtil_Compare(ByVal theText As String, ByVal thePattern As String) As Integer
            If theText Is Nothing Then theText = ""
            If thePattern Is Nothing Then thePattern = ""
            Dim likePattern As String = thePattern.ToLowerInvariant().Replace("[", "[[]").Replace("#", "[#]")
            If theText.ToLowerInvariant() Like likePattern Then
                Return 1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' A new, unused path in the user's temporary folder whose name starts with the prefix. The
        ''' file itself is not created, so it can be written or extracted to directly.
        ''' </summary>
        Public Shared Function YSUtil_GetTempFileName(ByVal prefix As String) As String
            Return Path.Combine(Path.GetTempPath(), prefix & "_" & Guid.NewGuid().ToString("N") & ".tmp")
        End Function

        ''' <summary>Releases the object when it is a COM object; anything else is left alone.</summary>
        Public Shared Sub YSUtil_DestroyComObject(ByVal theObject As Object)
            If theObject IsNot Nothing AndAlso Marshal.IsComObject(theObject) Then
                Marshal.ReleaseComObject(theObject)
            End If
        End Sub

        ''' <summary>
        ''' The user name that the volume licence file is issued to. Volume licences are read only
        ''' through the licence decoder, which is outside code that this project does not have, so
        ''' there is no licensed name to give and the answer is "".
        ''' </summary>
        Public Shared Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function

    End Class

End Namespace
