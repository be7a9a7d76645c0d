' The shared library's dimension members that 260's NonCS_DimensionLogic and 236's
' NonCS_DrawingLogic call and no part holds: the tip to tip type of a dimension list, the ADP sync
' check by level, the standard windowset dimensions and the windowset's call size check.
Partial Public Class SharedLibrary

    ''' <summary>What an advanced drawing parametric synchronizes to its window set.</summary>
    Public Enum ADPSyncLevels
        Dimensions
    End Enum

    ''' <summary>
    ''' The frame, call and tip to tip size dimensions of a standard windowset, which its dimension
    ''' filtering makes available by the same standard rule.
    ''' </summary>
    Public Shared ReadOnly StandardWindowsetDimensionNames As String() = {
        "Overall Frame Width", "Overall Frame Height", "Overall Frame Short Side", "Overall Frame Radius",
        "Overall Frame Head Length", "Overall Frame Left Head Length", "Overall Frame Right Head Length",
        "Overall Frame Minor Radius", "Overall Frame Major Radius", "Overall Frame Sill Length",
        "Overall Frame Pitch Offset", "Overall Call Width", "Overall Call Height",
        "TipToTip Width", "TipToTip Height", "TipToTip Short Side", "TipToTip Head Length",
        "TipToTip Radius", "TipToTip Minor Radius", "TipToTip Major Radius"}

    ''' <summary>The tip to tip type of the current answer to the dimensions' "TipToTip Measurement Type".</summary>
    Public Shared Function GetTipToTipType(ByVal Dimensions As WeltaRia.DimensionList) As WeltaRia.TipToTipTypes
        Dim oMeasurementType As Dimension = Dimensions("TipToTip Measurement Type")
        If oMeasurementType Is Nothing Then Return WeltaRia.TipToTipTypes.Undefined
        Return GetTipToTipType(oMeasurementType.CurrentAnswerBackendName)
    End Function

    ''' <summary>
    ''' Whether the windowset's ADP synchronizes this level to it. The parametric has one sync switch
    ''' for all its levels.
    ''' </summary>
    Public Shared Function IsWindowsetADPSynced(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SyncLevel As ADPSyncLevels) As Boolean
        Return IsWindowsetADPSynced(SourceWindowset)
    End Function

    Partial Public Class QnAHelpers

        ''' <summary>
        ''' Whether the windowset is sized by its call sizes: its "Overall Call Width" is shown or
        ''' ruled as the call size, and holds a size or the custom value -99.
        ''' </summary>
        Public Shared Function UsingWindowsetCallSizes(ByVal SourceWindowset As WeltaRia.AWindowset) As Boolean
            Dim oCallWidth As Dimension = SourceWindowset.Dimensions("Overall Call Width")
            Return Not oCallWidth Is Nothing AndAlso
                (oCallWidth.Visible OrElse oCallWidth.CommonLogicValue = CommonLogicValues.Call) AndAlso
                (oCallWidth.Value > 0 OrElse oCallWidth.Value = -99)
        End Function

    End Class

End Class
