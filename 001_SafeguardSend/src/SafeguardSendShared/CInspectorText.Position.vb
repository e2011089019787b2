Imports ElnetoShared
Imports Microsoft.Office.Interop.Word

Namespace SafeguardSendShared
Partial Public Class CInspectorText

    ''' <summary>
    ''' Inserts the text where the Word editor's selection stands: RTF mail takes rtfToInsert through
    ''' the clipboard, any other format the plain text.
    ''' </summary>
    Public Function InsertTextAtCurrentPosition(ByRef insp As Microsoft.Office.Interop.Outlook.Inspector,
        ByVal textToInsert As String, ByVal rtfToInsert As String, ByVal formatStyleWanted As Microsoft.Office.Interop.Outlook.OlBodyFormat) As Boolean

        ' Any error from here on, whether in the editor, the clipboard or the paste, jumps to the
        ' handler below.
        On Error GoTo Err_InsertTextAtCurrentPosition

        Dim wdDoc As Microsoft.Office.Interop.Word.Document
        Dim myRange As Microsoft.Office.Interop.Word.Range

        wdDoc = insp.WordEditor
        myRange = wdDoc.Application.Selection.Range

        If formatStyleWanted = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatRichText Then
            ' This replaces whatever the user had on the clipboard. PasteAndFormat then keeps the
            ' RTF formatting.
            Clipboard.SetData(DataFormats.Rtf, rtfToInsert)
            myRange.PasteAndFormat(WdRecoveryType.wdFormatOriginalFormatting)
        Else
            ' InsertAfter adds the text after the selection's end and leaves the selected text in
            ' place. Here rtfToInsert is not used.
            myRange.InsertAfter(textToInsert)
        End If

        ' Returning here keeps success from falling through into the error message.
        Return True

Err_InsertTextAtCurrentPosition:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok,
        "CInspectorText.InsertTextAtCurrentPosition")
        ' The result is never set on this path, so callers get False.
        Exit Function

    End Function

End Class
End Namespace
