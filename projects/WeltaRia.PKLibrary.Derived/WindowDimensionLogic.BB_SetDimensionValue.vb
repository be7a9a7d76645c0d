' Bay and bow geometry helpers for WindowDimensionLogic classify windowsets, copy shared width
' dimensions onto member windows, and total the horizontal and projection add-ons that offsets
' contribute to an angled window. BB_GetOAWidthHorizontalAddons and BB_GetProjectionAddons each
' sum one term per offset name by calling BB_GetOffsetHorizontalAddOn or
' BB_GetOffsetVerticalAddOn. Those two methods take each raw value from a visible question on the
' windowset's first parent wrapping, or else from a string lookup that BB_LookupOffsetValue
' parses. An orientation answer then decides whether the raw value is used as is, projected with
' the sine or cosine of an angle, or spread across half a bow by BB_CalculateBowBasedDistance.
' Offset names are matched as exact strings, so an unrecognised name adds zero.
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants

Imports TormeVex.WindowLibrary.AreaCalculator


Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ''' <summary>
    ''' Writes a named windowset dimension and reports True only when both the windowset and that
    ''' dimension exist. Otherwise it returns False and changes nothing.
    ''' </summary>
    Private Function BB_SetDimensionValue(ByRef windowset As AWindowset, ByRef sDimensionName As String, ByRef Value As Single) As Boolean
        If Not (windowset Is Nothing) Then
            Dim oDimension As Dimension = windowset.Dimensions.Item(sDimensionName)
            If Not (oDimension Is Nothing) Then
                ' Math.Round rounds to five decimal places with its default midpoint-to-even rule,
                ' so 1.234565 becomes 1.23456.
                oDimension.Value = Math.Round(Value, 5)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies the windowset's "Individual Frame Width" onto every window's Width and its "Frame
    ''' Width" dimension. Nothing happens when the windowset or that dimension is missing.
    ''' </summary>
    Private Function BB_SyncIndividualWidth(ByVal Windowset As AWindowset) As Boolean
        If Not IsNothing(Windowset) Then
            Dim WidthDimension As Dimension = Windowset.Dimensions.Item("Individual Frame Width")
            If Not IsNothing(WidthDimension) Then

                ' Each window gets the same width; a window without a "Frame Width" dimension
                ' still has its Width property set.
                For Each oWindow As AWindow In Windowset.Windows
                    oWindow.Width = WidthDimension.Value
                    Dim oDimension As Dimension = oWindow.Dimensions("Frame Width")
                    If Not IsNothing(oDimension) Then
                        oDimension.Value = WidthDimension.Value
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Applies "Flanker Frame Width" only to windows lacking a mull on at least one side, which are
    ''' the ends of a mulled run or any unmulled window.
    ''' </summary>
    Private Function BB_SyncFlankerWidth(ByVal Windowset As AWindowset) As Boolean
        If Not IsNothing(Windowset) Then
            Dim WidthDimension As Dimension = Windowset.Dimensions.Item("Flanker Frame Width")
            If Not IsNothing(WidthDimension) Then

                For Each oWindow As AWindow In Windowset.Windows
                    ' Or evaluates both tests. A window that has both LeftMull and RightMull is
                    ' left for BB_SyncCenterWidth.
                    If IsNothing(oWindow.LeftMull) Or IsNothing(oWindow.RightMull) Then
                        oWindow.Width = WidthDimension.Value
                        Dim oDimension As Dimension = oWindow.Dimensions("Frame Width")
                        If Not IsNothing(oDimension) Then
                            oDimension.Value = WidthDimension.Value
                        End If
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Applies "Center Frame Width" to windows mulled on both sides, the complement of the windows
    ''' that BB_SyncFlankerWidth handles.
    ''' </summary>
    Private Function BB_SyncCenterWidth(ByVal Windowset As AWindowset) As Boolean
        If Not IsNothing(Windowset) Then
            Dim WidthDimension As Dimension = Windowset.Dimensions.Item("Center Frame Width")
            If Not IsNothing(WidthDimension) Then

                Dim MulledCenterCount As Integer = 0
                For Each oWindow As AWindow In Windowset.Windows
                    If Not IsNothing(oWindow.LeftMull) AndAlso _
                       Not IsNothing(oWindow.RightMull) Then
                        MulledCenterCount += 1
                    End If
                Next

                ' Uses the same both-mulls test as the counting loop above, so with windows A-B-C
                ' mulled in a row only B is resized.
                For Each oWindow As AWindow In Windowset.Windows
                    If Not IsNothing(oWindow.LeftMull) AndAlso _
                       Not IsNothing(oWindow.RightMull) Then
                        oWindow.Width = WidthDimension.Value
                        Dim oDimension As Dimension = oWindow.Dimensions("Frame Width")
                        If Not IsNothing(oDimension) Then
                            oDimension.Value = WidthDimension.Value
                        End If
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' True for a window whose own ProductConfiguration is Bow or Bay, and False for Nothing.
    ''' </summary>
    Private Function BB_IsBowBay(ByVal oWindow As AWindow) As Boolean

        If Not IsNothing(oWindow) Then
            Select Case oWindow.ProductConfiguration
                Case ProductConfigurations.Bow, ProductConfigurations.Bay
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' Checks the windowset's own ProductConfiguration. BB_IsBay(windowset) below looks at the
    ''' first window instead.
    ''' </summary>
    Private Function BB_IsBowBay(ByVal windowset As AWindowset) As Boolean

        If Not (windowset Is Nothing) Then
            Select Case windowset.ProductConfiguration
                Case ProductConfigurations.Bow, ProductConfigurations.Bay
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns a boxed Boolean taken from the first window's configuration. An empty or Nothing
    ''' windowset gives False.
    ''' </summary>
    Private Function BB_IsBay(ByVal windowset As AWindowset) As Object

        If Not IsNothing(windowset) Then
            If windowset.Windows.Count > 0 Then
                Return BB_IsBay(windowset.Windows.Item(0))
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' True only when the window's configuration is Bay. A Bow window or Nothing gives False.
    ''' </summary>
    Private Function BB_IsBay(ByVal window As AWindow) As Object

        If Not IsNothing(window) Then
            Return (window.ProductConfiguration = ProductConfigurations.Bay)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Decides whether a window is sized from its "Call Width" dimension. A missing dimension
    ''' always yields False.
    ''' </summary>
    Private Function BB_UsingCallSizeDims(ByVal Window As AWindow) As Boolean

        Dim CallWidth As Dimension = Window.Dimensions.Item("Call Width")

        Dim bUseCallWidth As Boolean
        ' A visible Call Width counts as in use by itself. A hidden one can still qualify through
        ' its CommonLogicValue below.
        If (CallWidth Is Nothing OrElse CallWidth.Visible = False) Then
            bUseCallWidth = False
        Else
            bUseCallWidth = True
        End If

        ' Requires the dimension to exist, to be visible or marked with CommonLogicValues.Call,
        ' and to hold either a positive value or exactly -99. Zero and other negatives fail.
        If (Not (CallWidth Is Nothing) AndAlso _
            (bUseCallWidth Or CallWidth.CommonLogicValue = CommonLogicValues.Call) AndAlso _
            (CallWidth.Value > 0 Or CallWidth.Value = -99)) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Index of the first window in the half of the bow that is walked. It is NumberWide halved and
    ''' rounded down, so 5 wide gives 2 and 4 wide gives 2.
    ''' </summary>
    Private Function BB_GetBowMiddleIndex(ByVal windowset As AWindowset) As Integer

        Return GeneralMath.Round(windowset.NumberWide / 2, 0, GeneralMath.RoundDirection.Down)

    End Function

    ''' <summary>
    ''' Sums the sine (vertical) or cosine (horizontal) components of sValue over the second half of
    ''' a bow, with each later window turned one more deflection step. Zero or negative input
    ''' returns 0.
    ''' </summary>
    Private Function BB_CalculateBowBasedDistance(ByRef windowset As Windowset, ByRef sValue As Single, Optional ByRef bVertical As Boolean = True) As Single

        If (sValue > 0) Then

            Dim CornerAngle As Single = BB_GetAngleofDeflection(windowset, True)
            Dim CurrentAngle As Single = CornerAngle
            ' With an even count the bow's centre falls on a mull, so the first window sits half a
            ' step off centre.
            If BB_IsEvenWide(windowset) Then
                CurrentAngle /= 2
            End If

            ' Example with five windows, NumberWide 5 and deflection A: the loop runs nCount 2..4
            ' and adds sValue*sin(A), sin(2A) and sin(3A). With four windows the loop runs 2..3
            ' and uses A/2 and 3A/2.
            Dim middleIndex As Integer = BB_GetBowMiddleIndex(windowset)
            Dim nIndex As Integer = CInt(windowset.Windows.Count - 1)

            Dim dResult As Single = 0.0
            ' The loop bound comes from Windows.Count while the start comes from NumberWide, so
            ' both are assumed to describe the same number of windows.
            For nCount As Integer = middleIndex To nIndex
                If bVertical Then

                    dResult += (sValue * Math.Sin(CurrentAngle))

                Else

                    dResult += (sValue * Math.Cos(CurrentAngle))

                End If
                ' Math.Sin and Math.Cos take radians, so CornerAngle is treated as a radian step.
                CurrentAngle += CornerAngle
            Next
            Return dResult
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Total width added beyond the frames of an angled window. Every term comes from the
    ''' per-offset horizontal logic or a per-side frame offset helper.
    ''' </summary>
    Private Function BB_GetOAWidthHorizontalAddons(ByRef windowset As Windowset) As Single

        Dim returnValue As Single = 0.0

        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Frame Depth")
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Brickmould Offset")
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Brickmould Overhang")
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Brickmould Depth")
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Jamb Offset")
        ' These two per-side frame offset terms come from separate helpers rather than from the
        ' offset name switch.
        returnValue += Me.BB_ReturnOverallFrameOffsetPerSide(windowset)
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Mull Offset")
        returnValue += Me.BB_ReturnFrameOverlap_FrameOffsetPerSide(windowset)
        returnValue += Me.BB_GetOffsetHorizontalAddOn(windowset, "Mulls")

        Return returnValue

    End Function

    ''' <summary>
    ''' Total outward projection. It mirrors the width add-ons but uses the vertical per-offset
    ''' logic.
    ''' </summary>
    Private Function BB_GetProjectionAddons(ByRef windowset As Windowset) As Single

        Dim returnValue As Single = 0.0

        returnValue += Me.BB_GetOffsetVerticalAddOn(windowset, "Frame Depth")
        ' Unlike the width total, the brickmould offset is added here at its raw looked-up value,
        ' without any sine projection.
        returnValue += Me.BB_GetOffsetValue(windowset, "Brickmould Offset")
        returnValue += Me.BB_ReturnExteriorProjectionOffset(windowset)
        returnValue += Me.BB_ReturnInteriorProjectionOffset(windowset)
        returnValue += Me.BB_GetOffsetVerticalAddOn(windowset, "Mull Offset")
        returnValue += Me.BB_ReturnFrameOverlap_ProjectionOffset(windowset)

        Return returnValue

    End Function

#Region "Offset Information"
    ''' <summary>
    ''' Returns the horizontal component of one named offset. Names that no case matches return 0.
    ''' </summary>
    Public Overridable Function BB_GetOffsetHorizontalAddOn(ByRef windowset As Windowset, ByRef OffsetName As String) As Single

        Dim returnValue As Single = 0.0

        Dim CornerAngle As Single = BB_GetEdgeAngle(windowset, True)
        Dim FrameDepth As Single
        Dim BrickmouldOffset As Single
        Dim BrickmouldDepth As Single
        Dim OffsetOrientation As OffsetOrientation
        Dim JambOffset As Single
        Dim MullOffset As Single
        Dim MullOffsetOrientation As OffsetOrientation
        Dim BayBowAngle As Single
        Dim i As Integer

        ' Only the first parent wrapping is consulted. When there is none, every question lookup
        ' fails and values come from BB_GetOffsetValue.
        Dim parentWrapping As VSAWrapping = Nothing
        If windowset.ParentWrapping.Count > 0 Then
            parentWrapping = windowset.ParentWrapping.Item(0)
        End If

        Select Case OffsetName

            Case "Frame Depth"
                ' Frame depth contributes width only when the outer frames do not meet. Example:
                ' an edge angle of 0.5236 rad and depth 4 give sin*4 = 2.
                If (BB_DoOutsideFramesTouch(windowset) = False) Then

                    'sine value * ...
                    FrameDepth = BB_ReturnFrameDepth(windowset)
                    returnValue = (Math.Sin(CornerAngle) * FrameDepth)
                End If
            Case "Brickmould Offset"
                BrickmouldOffset = Me.BB_GetOffsetValue(windowset, "Brickmould Offset")

                'sine value * ...
                returnValue = (Math.Sin(CornerAngle) * BrickmouldOffset)

            Case "Brickmould Depth"
                BrickmouldDepth = 0.0

                'get from question answers first
                If Not Me.BB_GetWrappingQuestionValue(parentWrapping, "", BrickmouldDepth) Then
                    'if not in the questions, get it from the line/surface
                    BrickmouldDepth = Me.BB_GetOffsetValue(windowset, "Brickmould Depth")
                End If

                'sine value * ...
                returnValue = (Math.Sin(CornerAngle) * BrickmouldDepth)

            Case "Brickmould Overhang"
                BrickmouldDepth = Me.BB_GetOffsetValue(windowset, "Brickmould Overhang")

                'cosine value*...
                returnValue = (Math.Cos(CornerAngle) * BrickmouldDepth)

            ' A question answer, when present, replaces the looked-up jamb offset before the
            ' orientation decides how much of it counts horizontally.
            Case "Jamb Offset"
                JambOffset = 0.0
                OffsetOrientation = Me.BB_GetOffsetOrientation(windowset, "Jamb Offset Orientation")
                BayBowAngle = BB_GetAngleofDeflection(windowset, True)

                'get bay/bow type if applicable from question
                If Not Me.BB_GetWrappingQuestionValue(parentWrapping, "Bay/Bow Type", JambOffset) Then

                    'get from line
                    JambOffset = Me.BB_GetOffsetValue(windowset, "Jamb Offset")
                End If

                ' A vertical orientation contributes nothing horizontally, and Split matches no
                ' case, so both leave 0.
                Select Case OffsetOrientation
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Vertical

                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Horizontal
                        returnValue = JambOffset
                    ' For a slanted offset a bay takes cos(deflection)*offset. A bow spreads it
                    ' with cosines across half the bow, and any other configuration leaves 0.
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Slanted

                        'cosine of the corner angle * the jamb offset
                        If BB_IsBay(windowset) Then

                            returnValue = (Math.Cos(BayBowAngle) * JambOffset)

                        ElseIf BB_IsBow(windowset) Then

                            'if bow, set that dimension like the myers bar
                            returnValue = Me.BB_CalculateBowBasedDistance(windowset, JambOffset, False)

                        End If

                End Select
            Case "Mull Offset"

                MullOffset = Me.BB_GetOffsetValue(windowset, "Mull Offset")
                MullOffsetOrientation = Me.BB_GetOffsetOrientation(windowset, "Mull Offset Orientation")
                BayBowAngle = BB_GetAngleofDeflection(windowset, True)

                Select Case MullOffsetOrientation
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Vertical

                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Horizontal
                        returnValue = MullOffset
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Slanted

                        'cosine of the corner angle * the mull offset
                        If BB_IsBay(windowset) Then

                            returnValue = (Math.Cos(BayBowAngle) * MullOffset)

                        ElseIf BB_IsBow(windowset) Then

                            'if bow, set that dimension like the myers bar
                            returnValue = Me.BB_CalculateBowBasedDistance(windowset, MullOffset, False)

                        End If

                End Select

            ' Half the summed right-mull widths of the inner windows, counted only for a bay.
            Case "Mulls"

                If BB_IsBay(windowset) Then
                    ' With five windows, i runs 1..2; with three windows the range 1..0 is empty
                    ' and the term is 0.
                    For i = 1 To windowset.Windows.Count - 3
                        If Not windowset.Windows.Item(i).RightMull Is Nothing Then
                            returnValue += windowset.Windows.Item(i).RightMull.Width
                        End If

                    Next

                    ' Example: two inner mulls 2 wide each total 4, so 2 is added.
                    returnValue = returnValue / 2

                End If

        End Select

        ' Every case falls through to here, including the empty vertical and Split branches.
        Return returnValue

    End Function

    ''' <summary>
    ''' Returns the projection component of one named offset, using the sine counterparts of the
    ''' horizontal rules. Names that no case matches return 0.
    ''' </summary>
    Public Overridable Function BB_GetOffsetVerticalAddOn(ByRef windowset As Windowset, ByRef OffsetName As String) As Single

        Dim returnValue As Single = 0.0
        Dim bayAngle As Single = BB_GetAngleofDeflection(windowset, True)
        Dim parentWrapping As VSAWrapping = Nothing

        If windowset.ParentWrapping.Count > 0 Then
            parentWrapping = windowset.ParentWrapping.Item(0)
        End If

        Select Case OffsetName

            ' A bay, or a bow with an odd count, adds the full frame depth.
            Case "Frame Depth"

                'add frame depth/2 if even
                Dim depth As Single = BB_ReturnFrameDepth(windowset)
                Dim bIsEven As Boolean = BB_IsEvenWide(windowset)

                If BB_IsBay(windowset) OrElse Not bIsEven Then
                    returnValue = depth
                End If

                ' For an even bow the centre is a mull between two half-turned windows. Example:
                ' angle 0.2 rad and depth 4 give 4/cos(0.1), about 4.02.
                If BB_IsBow(windowset) AndAlso bIsEven Then
                    returnValue = depth / (Math.Cos(bayAngle / 2))
                End If

            ' This name has its own empty case, so brickmould overhang adds no projection.
            Case "Brickmould Overhang"
            ' Projects the jamb depth beyond the frame depth. Example: a jamb depth of 6, frame
            ' depth 4 and edge angle 0 give 6-4 = 2.
            Case "Jamb Depth"
                Dim valOffset As Single = Me.BB_GetOffsetValue(windowset, "Frame Depth")
                Dim valMiter As Single = 0.0
                Dim flMiterAngle As Single = BB_GetEdgeAngle(windowset, True)
                Dim dValue As Single

                If Not Me.BB_GetWrappingQuestionValue(parentWrapping, "", valMiter) Then
                    If Not Me.BB_GetWrappingQuestionValue(parentWrapping, "", valMiter) Then
                        valMiter = Me.BB_GetOffsetValue(windowset, "Jamb Depth")
                    End If
                End If

                ' The jamb value comes from a question if one answers, otherwise from the "Jamb
                ' Depth" lookup.
                dValue = valMiter - (Math.Cos(flMiterAngle) * valOffset)
                ' A zero or negative remainder is dropped, and the method ends up returning 0.
                If (dValue > 0) Then
                    Return dValue

                End If

            Case "Jamb Offset"
                Dim JambOffset As Single = 0.0
                Dim JambOffsetOrientation As OffsetOrientation

                JambOffsetOrientation = Me.BB_GetOffsetOrientation(windowset, "Jamb Offset Orientation")

                'get bay/bow type if applicable from question
                If Not Me.BB_GetWrappingQuestionValue(parentWrapping, "Bay/Bow Type", JambOffset) Then

                    'get from line
                    JambOffset = Me.BB_GetOffsetValue(windowset, "Jamb Offset")

                End If

                ' Here Vertical counts in full and Horizontal counts nothing, the reverse of the
                ' horizontal add-on. Split also yields 0.
                Select Case JambOffsetOrientation
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Vertical
                        returnValue = JambOffset
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Horizontal

                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Slanted

                        'sine of the deflection angle * the jamb offset
                        If BB_IsBay(windowset) Then
                            returnValue = (Math.Sin(bayAngle) * JambOffset)
                        ElseIf BB_IsBow(windowset) Then
                            returnValue = Me.BB_CalculateBowBasedDistance(windowset, JambOffset)
                        End If


                End Select

            ' Mull offsets are always taken from the lookup, with no question override, and then
            ' follow the same orientation rules as the jamb offset.
            Case "Mull Offset"
                Dim MullOffset As Single = Me.BB_GetOffsetValue(windowset, "Mull Offset")
                Dim MullOffsetOrientation As OffsetOrientation

                MullOffsetOrientation = Me.BB_GetOffsetOrientation(windowset, "Mull Offset Orientation")

                Select Case MullOffsetOrientation
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Vertical
                        returnValue = MullOffset
                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Horizontal

                    Case Global.WeltaRia.PKLibrary.WindowDimensionLogic.OffsetOrientation.Slanted

                        'sine of the deflection angle * the mull offset
                        If BB_IsBay(windowset) Then
                            returnValue = (Math.Sin(bayAngle) * MullOffset)
                        ElseIf BB_IsBow(windowset) Then
                            returnValue = Me.BB_CalculateBowBasedDistance(windowset, MullOffset)
                        End If


                End Select

        End Select

        Return returnValue

    End Function

    ''' <summary>
    ''' Overridable entry point for raw offset values. The base class parses the lookup answer as a
    ''' number.
    ''' </summary>
    Public Overridable Function BB_GetOffsetValue(ByRef windowset As Windowset, ByRef OffsetName As String) As Single

        Return Me.BB_LookupOffsetValue(windowset, OffsetName)

    End Function

    ''' <summary>
    ''' Maps a lookup answer to an orientation by case-insensitive comparison in the current
    ''' culture. Any unrecognised answer stays Vertical.
    ''' </summary>
    Private Function BB_GetOffsetOrientation(ByRef windowset As Windowset, ByRef OffsetName As String) As OffsetOrientation

        Dim returnValue As OffsetOrientation = OffsetOrientation.Vertical
        Dim Answer As String = Me.BB_PerformLookup(windowset, OffsetName)

        ' Select Case True runs the first case whose comparison holds.
        Select Case True
            Case Answer.Equals("Vertical", StringComparison.CurrentCultureIgnoreCase)
                returnValue = OffsetOrientation.Vertical

            Case Answer.Equals("Horizontal", StringComparison.CurrentCultureIgnoreCase)
                returnValue = OffsetOrientation.Horizontal

            Case Answer.Equals("Slanted", StringComparison.CurrentCultureIgnoreCase)
                returnValue = OffsetOrientation.Slanted

            Case Answer.Equals("Split", StringComparison.CurrentCultureIgnoreCase)
                returnValue = OffsetOrientation.Split

        End Select

        Return returnValue

    End Function

    ''' <summary>
    ''' True only when the lookup answer is exactly "Yes". Unlike the orientation lookup, this
    ''' comparison is case-sensitive.
    ''' </summary>
    Private Function BB_IsDimensionalEntryAnswerAvailable(ByRef windowset As AWindowset, ByRef AnswerName As String) As Boolean

        If Not windowset Is Nothing Then

            Dim Answer As String = Me.BB_PerformLookup(windowset, AnswerName)

            If Answer = "Yes" Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Tries to read a numeric value from a visible question on the wrapping into the ByRef Single.
    ''' It returns False, leaving that Single unchanged, when the wrapping, question or answer is
    ''' missing, or the question is hidden.
    ''' </summary>
    Private Function BB_GetWrappingQuestionValue(ByRef oWrapping As VSAWrapping, ByRef QuestionName As String, ByRef OffsetName As Single) As Boolean

        If Not (oWrapping Is Nothing) Then

            Dim question As Question = oWrapping.QuestionGroups.FindQuestion(QuestionName)

            If Not (question Is Nothing) Then
                If (question.Visible = True) Then
                    ' Text questions give their typed float; dropdowns and answer grids need a
                    ' selected answer. Any other question type returns False.
                    Select Case question.QuestionType
                        Case QuestionTypes.TextAnswer
                            OffsetName = question.CurrentFloatValue
                            Return True
                        Case QuestionTypes.Dropdown, QuestionTypes.AnswerGrid
                            If Not (question.CurrentAnswer Is Nothing) Then
                                OffsetName = question.CurrentAnswer.FloatValue
                                Return True
                            End If
                    End Select
                End If
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Parity of NumberWide decides the half-step start in the bow sums and the frame-depth rule.
    ''' </summary>
    Private Function BB_IsEvenWide(ByVal windowset As AWindowset) As Boolean

        Return ((windowset.NumberWide Mod 2) = 0)

    End Function

    ''' <summary>
    ''' Returns 0 when the windowset is Nothing or has no windows, so empty sets add nothing to the
    ''' totals.
    ''' </summary>
    Private Function BB_LookupOffsetValue(ByVal windowset As AWindowset, ByVal OffsetName As String) As Single
        If Not windowset Is Nothing AndAlso windowset.Windows.Count > 0 Then
            Dim lookupValue As String = BB_PerformLookup(windowset, OffsetName)
            ' Non-numeric answers such as "Slanted" or an empty string yield 0. Numeric text is
            ' converted with the current culture.
            If IsNumeric(lookupValue) Then
                Return CType(lookupValue, Single)
            End If
        End If
        Return 0.0F
    End Function
#End Region
End Class
