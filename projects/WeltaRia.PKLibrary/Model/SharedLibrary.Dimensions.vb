' The shared library's dimension members that NonCS_DimensionLogic and
' NonCS_DrawingLogic call and no project holds: the tip to tip type of a dimension list, the ADP sync
' check by level, the standard windowset dimensions, the windowset's call size check and the names
' of the tip to tip dimensions.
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

    ''' <summary>
    ''' The tip to tip type of the current answer to the dimensions' "TipToTip Measurement Type":
    ''' None for no answer or the frame size, Undefined when the dimensions have no such question.
    ''' </summary>
    Public Shared Function GetTipToTipType(ByVal Dimensions As WeltaRia.DimensionList) As WeltaRia.TipToTipTypes
        Dim oMeasurementType As Dimension = Dimensions("TipToTip Measurement Type")
        If oMeasurementType Is Nothing Then Return WeltaRia.TipToTipTypes.Undefined
        If oMeasurementType.CurrentAnswer Is Nothing OrElse oMeasurementType.CurrentAnswerBackendName = "Frame Size" Then Return WeltaRia.TipToTipTypes.None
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
        ''' The name of a tip to tip dimension ("TipToTip Width") for the measurement type named
        ''' TypeIdentifier: the identifier in place of "TipToTip" ("Glass Width"); a display-only copy
        ''' keeps the name after the identifier ("Glass TipToTip Width"), as the configurator prefixes
        ''' the display-only copies it builds.
        ''' </summary>
        Public Shared Function FormatTipToTipDimensionName(ByVal BackendName As String, ByVal TypeIdentifier As String, ByVal DisplayOnly As Boolean) As String
            If DisplayOnly Then Return TypeIdentifier & " " & BackendName
            Return BackendName.Replace("TipToTip", TypeIdentifier)
        End Function

        ''' <summary>
        ''' The display-only dimension of another tip to tip type's width, height or short side: named
        ''' after that type's answer to "TipToTip Measurement Type"; Nothing when there is none.
        ''' </summary>
        Public Shared Function FindTipToTipDisplayOnlyDimension(ByVal Dimensions As WeltaRia.DimensionList, ByVal TipToTipType As WeltaRia.TipToTipTypes, ByVal MeasurementType As WeltaRia.MeasurementTypes) As Dimension
            Dim oMeasurementType As Dimension = Dimensions("TipToTip Measurement Type")
            If oMeasurementType Is Nothing Then Return Nothing
            Dim sMeasure As String = System.Text.RegularExpressions.Regex.Replace(MeasurementType.ToString(), "(?<=[a-z])(?=[A-Z])", " ")
            For Each oAnswer As Answer In oMeasurementType.Answers
                If GetTipToTipType(oAnswer.BackendName) = TipToTipType Then
                    Return Dimensions(FormatTipToTipDimensionName("TipToTip " & sMeasure, oAnswer.BackendName, True))
                End If
            Next
            Return Nothing
        End Function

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
