' Placeholder entry point; the example program is written under its issue.
Module Program
    Sub Main()
    End Sub
End Module
