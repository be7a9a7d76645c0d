''' <summary>
''' Overrides the four ApplyRuleBasedLimitations overloads (window, window set, wrapping, window
''' group), each passing its arguments unchanged to NonCS_CalcLimitations, so results match the base
''' class while every override carries JitInPKCachingAttribute.
''' </summary>
Public Class GeneratedScript_CalcLimitations
    Inherits NonCS_CalcLimitations


    <JitInPKCachingAttribute> _
    Protected Overrides Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindow As AWindow)
        ' MyBase makes a non-virtual call, so this reaches the base implementation instead of
        ' recursing into this override; the other overloads rely on the same.
        Call MyBase.ApplyRuleBasedLimitations(SourceCommon, SourceWindow)
    End Sub
    <JitInPKCachingAttribute> _
    Protected Overrides Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindowSet As AWindowset)
        Call MyBase.ApplyRuleBasedLimitations(SourceCommon, SourceWindowSet)
    End Sub
    <JitInPKCachingAttribute> _
    Protected Overrides Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWrap As AVSAWrapping)
        Call MyBase.ApplyRuleBasedLimitations(SourceCommon, SourceWrap)
    End Sub
    <JitInPKCachingAttribute> _
    Protected Overrides Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindowGroup As AWindowGroup)
        Call MyBase.ApplyRuleBasedLimitations(SourceCommon, SourceWindowGroup)
    End Sub
End Class
