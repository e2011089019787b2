' Stand-in for the maker's trial activation (outside code that can't be had here). It always refuses:
' the trial is kept by the maker's activation server, which can't be reached, so the module counts as
' in trial with no days left. No key is made and nothing passes it.
Namespace ElnetoRegistration

    Public Class CActivation

        Public Sub New(ByVal section As String, ByVal addInId As Integer)
        End Sub

        Public ReadOnly Property IsInTrialMode As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DaysLeftInTrial As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

End Namespace
