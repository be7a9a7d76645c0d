' The price book 8 mullion cache of the generated pricing script, which no given file holds: the
' counterpart of MullInfo_PB7 for the flags book 8's rules read.
Partial Public Class GeneratedScript_Pricing

    ''' <summary>
    ''' Per-mullion cache of book 8's condition flags: each CF_ value is worked out once, when its
    ''' CFNotSet_ flag is still set.
    ''' </summary>
    Private Class MullInfo_PB8
        Public mull As WeltaRia.Mull

        Public CFNotSet_CustomHeight As Boolean = True
        Public CF_CustomHeight As Boolean

        Public CFNotSet_IsVinyl As Boolean = True
        Public CF_IsVinyl As Boolean

        Public CFNotSet_IsCasementBow As Boolean = True
        Public CF_IsCasementBow As Boolean

        Public CFNotSet_IsStandardSizeBow As Boolean = True
        Public CF_IsStandardSizeBow As Boolean

        Public CFNotSet_IsComponentParts As Boolean = True
        Public CF_IsComponentParts As Boolean

        Public CFNotSet_IsMultiSlide As Boolean = True
        Public CF_IsMultiSlide As Boolean

        Public CFNotSet_RunCollectionPricing As Boolean = True
        Public CF_RunCollectionPricing As Boolean

        <JitInPKCaching()>
        Public Sub New(ByVal mull As WeltaRia.Mull)
            Me.mull = mull
        End Sub
    End Class

End Class
