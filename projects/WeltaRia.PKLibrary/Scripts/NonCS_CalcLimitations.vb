' The generic limitations base of the PK library's generated limitations scripts (GeneratedScript_CalcLimitations), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. 
Public MustInherit Class NonCS_CalcLimitations
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns a new empty list on each call, so callers get no alignment limitations for the group
    ''' until a PK overrides it.
    ''' </summary>
    Protected Overridable Function ValidateWindowAlignment(ByVal SourceWindowGroup As AWindowGroup, ByVal TooClose As Single) As LimitationList
        Return New LimitationList()
    End Function
    ''' <summary>
    ''' Behaves as ValidateWindowAlignment does, but for overhang; the base likewise yields an empty
    ''' list whatever TooClose is.
    ''' </summary>
    Protected Overridable Function ValidateWindowAlignmentForOverhang(ByVal SourceWindowGroup As AWindowGroup, ByVal TooClose As Single) As LimitationList
        Return New LimitationList()
    End Function
    ''' <summary>
    ''' False tells the caller no custom limitation was calculated, and ReturnLimitation stays as
    ''' the caller passed it.
    ''' </summary>
    Public Overridable Function CalculateCustomLimitation(ByVal SourceMetaLimitation As SharedLibrary.LimitationMetaData, ByRef ReturnLimitation As Limitations) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The base offers no limitations for the common, only an empty metadata list.
    ''' </summary>
    Public Overridable Function GetAvailableLimitations(ByVal common As VSACommon) As SharedLibrary.LimitationMetaDataList
        Return New SharedLibrary.LimitationMetaDataList()
    End Function
    ''' <summary>
    ''' The base does nothing here, so limitations stay as the configurator left them.
    ''' </summary>
    Public Overridable Sub CalculateLimitations(ByVal common As VSACommon)
    End Sub
    Public Overridable Sub CalculateUnitRatingLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindow As AWindow)
    End Sub
    Public Overridable Sub ModifyADPLimitation(ByVal SourceLimitation As WeltaRia.Limitations, ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceCommon As WeltaRia.AVSACommon)
    End Sub
    ''' <summary>
    ''' Stop types are left untouched unless a PK overrides this hook or the next.
    ''' </summary>
    Public Overridable Sub SetLimitationStopTypes(ByVal oLimits As LimitationList, ByVal oCommon As AVSACommon)
    End Sub
    Public Overridable Sub SetUnansweredStopTypes(ByVal AllStopTypeQuestions As WeltaRia.QuestionList, ByVal oCommon As WeltaRia.AVSACommon)
    End Sub
    ''' <summary>
    ''' The four overloads apply rule-based limitations to a window, group, set or wrapping, and
    ''' each is empty in the base.
    ''' </summary>
    Protected Overridable Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindow As AWindow)
    End Sub
    Protected Overridable Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindowGroup As AWindowGroup)
    End Sub
    Protected Overridable Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWindowSet As AWindowset)
    End Sub
    Protected Overridable Sub ApplyRuleBasedLimitations(ByVal SourceCommon As AVSACommon, ByVal SourceWrap As AVSAWrapping)
    End Sub
End Class
