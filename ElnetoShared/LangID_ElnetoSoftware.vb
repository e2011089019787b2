Namespace ElnetoShared

    ''' <summary>The ids of the ElnetoSoftware language strings (ElnetoSoftware.lang).</summary>
    Public Class LangID_ElnetoSoftware
        Public Const IDS_NoNewUpgradeAvailableCaption As String = "IDS_NoNewUpgradeAvailableCaption"
        Public Const IDS_NoNewUpgradeAvailableMsg As String = "IDS_NoNewUpgradeAvailableMsg"
    End Class

End Namespace
