' Stand-in for ComponentOne's C1SuperLabel (outside code that can't be had here): a plain label
' that shows the text given to it.
Namespace C1.Win.C1SuperTooltip

    Public Class C1SuperLabel
        Inherits System.Windows.Forms.Label
    End Class

End Namespace
