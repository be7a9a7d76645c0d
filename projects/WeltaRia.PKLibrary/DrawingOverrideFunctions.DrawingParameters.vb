' Supplies daylight-opening (DLO) offsets for a window drawing by writing named single values into
' DrawingInfo.Parameters. GetDLOOffsetParameters adds offsets for matching combinations of series,
' product, frame type and shape. It returns False once it has added any, and True when nothing
' matched. OverrideDLOOffsetParameters works on values already in the collection, mostly by
' assigning FloatValue to existing entries, and for bay/bow corner units it replaces the generic
' side offset with left and right values. Both methods compute their own predicates from the
' window's question answers, series name and shape, and each repeats the same shape-classification
' chain.
Imports System.Windows.Forms
Imports ZALDETIA.Interface.UI
Imports WeltaRia.VSAData
Imports WeltaRia.CommonObjects
Imports WeltaRia.VSACommon
Imports System.Collections.Generic
Imports WeltaRia.WindowClassLibrary

Partial Public Class DrawingOverrideFunctions
    Inherits VSAPKLibrary

#Region "GetDLOOffsetParameters"

    ''' <summary>
    ''' Mehod to set a few DLO Offset Parameters based on certain conditions.
    ''' </summary>
    ''' <param name="window">Window Object.</param>
    ''' <param name="DrawingInfo">Drawing Information for the window.</param>
    ''' <returns>boolean to determine if the DLO parameters need to be overriden as well.</returns>
    ''' <remarks></remarks>
    Public Function GetDLOOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation) As Boolean

        ' Stays True until a block below adds its own offsets. Every block that adds parameters
        ' clears it, so the caller receives False whenever at least one block matched.
        Dim addStandardDLO As Boolean = True

        Dim bAwning As Boolean = CSSharedFunctions.CC_IsAwning(window)

        ' A window can match more than one of these transom flags. The conditions below combine
        ' them with Or, so the flags are not mutually exclusive.
        Dim bSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(window)
        Dim bSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(window)
        Dim bCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(window)
        Dim b_Is_SingleHung_Transom_Replacement_3250 As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(window)
        Dim bIsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(window)

        ' Back-end answers of the Unit group's Frame Type and Model questions. Frame Type is
        ' always compared exactly. Model is tested with Contains, except in the Latitude branches,
        ' which compare it exactly with the 3 1/4 replacement-frame answer.
        Dim sFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Type", True, "")
        Dim sModelName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
        ' Series names are compared exactly throughout the method. The product name from
        ' CustomString is only ever tested with Contains.
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, window)
        Dim sSeriesName As String = window.SeriesName.ToString
        Dim eWindowType As WindowTypes = window.WindowType
        Dim sStopSelect As String
        Dim sTransomSelect As String

        Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasementProduct(window)
        Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(window)
        Dim _is_Forgent_SLider As Boolean = CSSharedFunctions.CC_IsForgentSlidingWindow(window)
        Dim _is_Forgent_TripleSlider As Boolean = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(window)
        Dim bIsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(window)
        Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(window)

        ' VistaLuxe awnings get 0.5 head and side offsets and a deeper 1.125 sill only when the
        ' Stop Profile answer or the Window Hardware answer contains "Marvel". Both answers are
        ' read only inside this branch.
        If sSeriesName = "VistaLuxe Collection" And bAwning Then

            sStopSelect = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Stop Profile", True, "")
            sTransomSelect = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Hardware-Accessories", "Window Hardware", True, "")

            If sTransomSelect.Contains("Marvel") Or sStopSelect.Contains("Marvel") Then

                DrawingInfo.Parameters.Add("Daylight Opening Left Side Offset from Glass", 0.5F)
                DrawingInfo.Parameters.Add("Daylight Opening Right Side Offset from Glass", 0.5F)
                DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.5F)
                DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.5F)
                DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 1.125F)
                addStandardDLO = False

            End If

        End If

        '8036 -- Fixing incorrect offset value for all Forgent Sliding Window working variations
        If DrawingInfo.ParametricName = "Slider" And Not sSeriesName.Contains("Forgent") _
            And Not sSeriesName = "Teutonic Series" Then

            ' Runs for any drawing whose parametric name is "Slider", unless the series name
            ' contains "Forgent" or is exactly "Teutonic Series". Every operating and fixed sash
            ' edge, both interlocks included, gets a uniform 0.5.
            DrawingInfo.Parameters.Add("Daylight Opening Operating Side Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Operating Interlock Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Operating Head Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Operating Sill Offset from Glass", 0.5F)

            DrawingInfo.Parameters.Add("Daylight Opening Fixed Side Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Fixed Interlock Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Fixed Head Offset from Glass", 0.5F)
            DrawingInfo.Parameters.Add("Daylight Opening Fixed Sill Offset from Glass", 0.5F)

            addStandardDLO = False

        End If

        ' The inner parentheses group the transom tests before the frame check. Sliding-door and
        ' casement/awning transoms always qualify, while swinging-door transoms qualify only when
        ' the Model contains "Crank Out" or "Push Out". The Frame Type must then equal "Direct
        ' Set" exactly.
        If ((bSlidingDoorTransom Or bCasementAwningTransom Or (bSwingingDoorTransom And _
         (sModelName.Contains("Crank Out") Or sModelName.Contains("Push Out")))) _
         And sFrameType = "Direct Set") Then

            DrawingInfo.Parameters.Add("Daylight Opening Left Side Offset from Glass", 0.625F)
            DrawingInfo.Parameters.Add("Daylight Opening Right Side Offset from Glass", 0.625F)
            DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.625F)
            DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.625F)
            DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.625F)

            addStandardDLO = False

        ElseIf ((bSlidingDoorTransom Or bCasementAwningTransom Or (bSwingingDoorTransom And _
        (sModelName.Contains("Crank Out") Or sModelName.Contains("Push Out")))) _
        And (sFrameType = "OGEE Direct Set" Or sFrameType = "Beveled Direct Set")) Then
            ' Uses the same transom test as the branch above, but for OGEE and Beveled direct-set
            ' frames, which take 0.5625 (9/16) instead of 0.625 (5/8). A plain "Direct Set" frame
            ' never reaches here.
            DrawingInfo.Parameters.Add("Daylight Opening Left Side Offset from Glass", 0.5625F)
            DrawingInfo.Parameters.Add("Daylight Opening Right Side Offset from Glass", 0.5625F)
            DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.5625F)
            DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.5625F)
            DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.5625F)
            addStandardDLO = False
        End If

        ' Shape-specific offsets apply only to the Latitude and Windquest series and never to
        ' dormer window types. OverrideDLOOffsetParameters repeats this classification, so any
        ' change here should be mirrored there.
        If ((sSeriesName = "Latitude Series") Or (sSeriesName = "Windquest Series")) _
                                And (Not eWindowType = WindowTypes.Dormer) Then

            Dim shapeDescription As String = ""
            ' The parent windowset's display name supplements the shape enum, and later tests look
            ' for "Half Circle" or "Quarter Circle" in it. Without a parent windowset the name
            ' stays empty, so those substring tests are False.
            If window.ParentWindowset IsNot Nothing Then shapeDescription = window.ParentWindowset.DisplayName
            Dim bIsOgeeArchedSingle As Boolean = False
            Dim bIsArchedSingle As Boolean = False
            Dim bIsArchedDouble As Boolean = False
            Dim bisOgeeRadius As Boolean = False
            Dim bisOgeeHalfCircleSingle As Boolean = False
            Dim bIsOgeeExactRadiusSingle As Boolean = False
            Dim bIsRadiusSingle As Boolean = False
            Dim bisRadiusHalfCircleSingle As Boolean = False


            ' This ElseIf chain sets at most one flag, and the first matching shape wins. An
            ' unlisted shape leaves every flag False, so only the windowset-name and Rectangular
            ' tests can then pick a branch.
            If window.Shape = WindowTypes.CentralArch Then
                bIsArchedDouble = True
            ElseIf window.Shape = WindowTypes.CentralPalladianOgee Then
                bisOgeeHalfCircleSingle = True
            ElseIf window.Shape = WindowTypes.ArchedOperatingTransom And CommonConstants.SinglesAreEqual(((window.Width / 2) - (1 / 4)), window.Height) Then
                bIsOgeeExactRadiusSingle = True
            ElseIf window.Shape = WindowTypes.ArchedOperatingTransom Then
                bisOgeeRadius = True
            ElseIf window.Shape = WindowTypes.ExactRadiusHeadAndSide Then
                bIsArchedSingle = True
            ElseIf window.Shape = WindowTypes.ExactRadiusHead Then
                bisRadiusHalfCircleSingle = True
            ElseIf window.Shape = WindowTypes.Elliptical Then
                bIsOgeeArchedSingle = True
            ElseIf window.Shape = WindowTypes.Radius Then
                bIsRadiusSingle = True
            End If


            ' And binds tighter than Or inside the first parentheses. The condition therefore
            ' reads: a single-hung transom, or a double-hung transom whose Model is not the 3 1/4
            ' replacement frame. The unit must also be a central arch, an exact-radius arched
            ' transom, or sit in a windowset named with "Half Circle".
            If sSeriesName = "Latitude Series" And (b_Is_SingleHung_Transom_Replacement_3250 Or bIsDoubleHungTransom _
           And Not (sModelName = "Replacement : 3 1/4"" Frame")) _
           And ((bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or (shapeDescription.Contains("Half Circle"))) Then

                DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.429F)
                DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.429F)
                DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.571F)
                addStandardDLO = False


            ElseIf sSeriesName = "Latitude Series" And (bCasementAwningTransom Or (bIsDoubleHungTransom _
                                         And sModelName = "Replacement : 3 1/4"" Frame")) _
                                         And ((bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or (shapeDescription.Contains("Half Circle"))) Then

                ' Covers the 3 1/4 replacement-frame double-hung transom plus casement/awning
                ' transoms, with each edge 0.004 smaller than in the branch above (for example,
                ' 0.429 becomes 0.425). Because this is an ElseIf, a window matching both
                ' conditions takes the first branch's values.
                DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.425F)
                DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.425F)
                DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.567F)
                addStandardDLO = False
            ElseIf window.SeriesName.ToString = "Windquest Series" AndAlso (sProductName.Contains("Picture") Or sProductName.Contains("Studio") Or sProductName.Contains("Transom")) Then
                ' Standard-profile units choose by shape in priority order: half-circle and
                ' exact-radius forms, then quarter-circle, head-and-side and elliptical forms,
                ' then the remaining ogee forms, then rectangles. A Radius shape with no circle
                ' windowset name and a non-rectangular window type adds nothing.
                If Not (sModelName.Contains("Narrow Profile")) Then

                    If (bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or shapeDescription.Contains("Half Circle") Then

                        ' For these arched forms the sill sits 0.084 deeper than the head and side
                        ' (0.555375 - 0.471375).
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.471375F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.471375F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.555375F)
                        addStandardDLO = False
                    ElseIf (bIsArchedSingle Or bIsOgeeArchedSingle) Or (shapeDescription.Contains("Quarter Circle")) Then
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.53125F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.53125F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.53125F)
                        addStandardDLO = False
                    ElseIf (bisOgeeHalfCircleSingle Or bisOgeeRadius) Then
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.46875F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.46875F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.46875F)
                        addStandardDLO = False
                    ElseIf eWindowType = WindowTypes.Rectangular Then
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.5F)
                        addStandardDLO = False
                    End If
                ElseIf (sModelName.Contains("Narrow Profile")) Then
                    ' Unlike the standard-profile chain, a "Half Circle" windowset name counts
                    ' here only together with a non-exact ArchedOperatingTransom. Because this
                    ' chain ends in Else, Narrow Profile units always receive offsets.
                    If bIsOgeeExactRadiusSingle Or (bisOgeeRadius And shapeDescription.Contains("Half Circle")) Then
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.4155F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.4155F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.4895F)
                        addStandardDLO = False
                    ElseIf (bIsOgeeArchedSingle Or bisOgeeHalfCircleSingle Or eWindowType = WindowTypes.Rectangular) Then
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.477F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.477F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.477F)
                        addStandardDLO = False
                    Else
                        ' This fallback catches the Narrow Profile shapes not listed above, for
                        ' example a central arch on a non-rectangular window type, which gets a
                        ' uniform 0.5.
                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.5F)
                        addStandardDLO = False
                    End If

                End If

            End If

        End If


        ' False only means that at least one block supplied offsets, not which one. The blocks are
        ' independent If statements, so several can add parameters in one call.
        Return addStandardDLO

    End Function

    ''' <summary>
	''' Method is called to override any DLO offset values defined in xml.  It allows the 
	''' DLO offsets to be overridden by Company Level code.
	''' </summary>
	''' <param name="window">Window object</param>
	''' <param name="DrawingInfo">DrawingInformationInstance</param>
	''' <remarks></remarks>
    Public Sub OverrideDLOOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)

        ' Recomputes the same predicates and answers as GetDLOOffsetParameters instead of
        ' receiving them. It also reads double/single-hung transom, radius head, Operation and
        ' Vintage, which only the override blocks use.
        Dim bCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(window)

        Dim b_Is_SingleHung_Transom_Replacement_3250 As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(window)
        Dim bIsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(window)
        Dim bIsDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(window)
        Dim sModelName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
        Dim bIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(window)
        Dim bIsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(window)
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, window)
        Dim sSeriesName As String = window.SeriesName.ToString
        Dim eWindowType As WindowTypes = window.WindowType
        Dim sFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Frame Type", True, "")
        Dim sOperating As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Operation", True, "")
        Dim sVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Vintage", True, "")
        ' Profile stays empty unless the Unit group has a Profile question that is currently
        ' visible. A hidden question's answer is ignored, and an empty profile disables the
        ' transom-profile block further down.
        Dim sProfile As String = ""
        If window.QuestionGroups("Unit") IsNot Nothing Then
            If window.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                If window.QuestionGroups("Unit").Questions("Profile").Visible Then
                    sProfile = window.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                End If
            End If
        End If

        ' For PS products, an interlock offset that exists but is zero inherits the matching head
        ' offset, separately for the operating and the fixed sash. For example, an Operating
        ' Interlock of 0 with an Operating Head of 0.5 becomes 0.5. A nonzero interlock, or a
        ' missing head entry, leaves the interlock unchanged.
        If window.ProductType = ProductTypes.PS Then

            Dim tParameter As ParametricParameter = DrawingInfo.Parameters("Daylight Opening Operating Interlock Offset from Glass")
            If tParameter IsNot Nothing Then
                If tParameter.FloatValue = 0 Then
                    If DrawingInfo.Parameters("Daylight Opening Operating Head Offset from Glass") IsNot Nothing Then
                        tParameter.FloatValue = DrawingInfo.Parameters("Daylight Opening Operating Head Offset from Glass").FloatValue
                    End If
                End If
            End If

            tParameter = DrawingInfo.Parameters("Daylight Opening Fixed Interlock Offset from Glass")
            If tParameter IsNot Nothing Then
                If tParameter.FloatValue = 0 Then
                    If DrawingInfo.Parameters("Daylight Opening Fixed Head Offset from Glass") IsNot Nothing Then
                        tParameter.FloatValue = DrawingInfo.Parameters("Daylight Opening Fixed Head Offset from Glass").FloatValue
                    End If
                End If
            End If

        End If

        ' This repeats GetDLOOffsetParameters' Latitude/Windquest gate and shape chain line for
        ' line. The two copies select the same shape cases and must stay in step.
        If ((sSeriesName = "Latitude Series") Or (sSeriesName = "Windquest Series")) _
       And (Not eWindowType = WindowTypes.Dormer) Then

            Dim shapeDescription As String = ""
            If window.ParentWindowset IsNot Nothing Then shapeDescription = window.ParentWindowset.DisplayName
            Dim bIsOgeeArchedSingle As Boolean = False
            Dim bIsArchedSingle As Boolean = False
            Dim bIsArchedDouble As Boolean = False
            Dim bisOgeeRadius As Boolean = False
            Dim bisOgeeHalfCircleSingle As Boolean = False
            Dim bIsOgeeExactRadiusSingle As Boolean = False
            Dim bIsRadiusSingle As Boolean = False
            Dim bisRadiusHalfCircleSingle As Boolean = False


            If window.Shape = WindowTypes.CentralArch Then
                bIsArchedDouble = True
            ElseIf window.Shape = WindowTypes.CentralPalladianOgee Then
                bisOgeeHalfCircleSingle = True
            ElseIf window.Shape = WindowTypes.ArchedOperatingTransom And CommonConstants.SinglesAreEqual(((window.Width / 2) - (1 / 4)), window.Height) Then
                bIsOgeeExactRadiusSingle = True
            ElseIf window.Shape = WindowTypes.ArchedOperatingTransom Then
                bisOgeeRadius = True
            ElseIf window.Shape = WindowTypes.ExactRadiusHeadAndSide Then
                bIsArchedSingle = True
            ElseIf window.Shape = WindowTypes.ExactRadiusHead Then
                bisRadiusHalfCircleSingle = True
            ElseIf window.Shape = WindowTypes.Elliptical Then
                bIsOgeeArchedSingle = True
            ElseIf window.Shape = WindowTypes.Radius Then
                bIsRadiusSingle = True
            End If


            ' Unlike GetDLOOffsetParameters, the Latitude branches assign FloatValue through the
            ' indexer. They therefore expect head, side and sill entries to be present already,
            ' and make no Nothing check like the PS block does.
            If sSeriesName = "Latitude Series" And (b_Is_SingleHung_Transom_Replacement_3250 Or bIsDoubleHungTransom _
                                         And Not (sModelName = "Replacement : 3 1/4"" Frame")) _
                                         And ((bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or (shapeDescription.Contains("Half Circle"))) Then

                DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.429F
                DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.429F
                DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.571F

            ElseIf sSeriesName = "Latitude Series" And (bCasementAwningTransom Or (bIsDoubleHungTransom _
                                         And sModelName = "Replacement : 3 1/4"" Frame")) _
                                         And ((bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or (shapeDescription.Contains("Half Circle"))) Then

                DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.425F
                DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.425F
                DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.567F

            ElseIf sSeriesName = "Windquest Series" Then
                ' Windquest here uses Add rather than assignment. It applies the standard-profile
                ' shape chain whatever the Model's Narrow Profile answer is, and it adds nothing
                ' when no shape case matches.
                If sProductName.Contains("Picture") Or sProductName.Contains("Studio") Or sProductName.Contains("Transom") Then

                    If (bIsArchedDouble Or bIsOgeeExactRadiusSingle) Or shapeDescription.Contains("Half Circle") Then

                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.471375F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.471375F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.555375F)

                    ElseIf (bIsArchedSingle Or bIsOgeeArchedSingle) Or (shapeDescription.Contains("Quarter Circle")) Then

                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.53125F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.53125F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.53125F)

                    ElseIf (bisOgeeHalfCircleSingle Or bisOgeeRadius) Then

                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.46875F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.46875F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.46875F)

                    ElseIf eWindowType = WindowTypes.Rectangular Then

                        DrawingInfo.Parameters.Add("Daylight Opening Side Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Head Offset from Glass", 0.5F)
                        DrawingInfo.Parameters.Add("Daylight Opening Sill Offset from Glass", 0.5F)

                    End If
                End If
            End If
        ElseIf sSeriesName = "Teutonic Series" Then
            ' Reached only for series other than Latitude and Windquest. Teutonic transoms get a
            ' uniform 0.546875 (35/64) on head, side and sill.
            If sProductName.Contains("Transom") Then
                DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.546875F
                DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.546875F
                DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.546875F
            End If
        End If

        ' And and AndAlso share one precedence level and evaluate left to right, so all three
        ' parts must hold: Ultra series, a double/single-hung or inswing swinging-door transom,
        ' and a Direct Set frame. All five edges then become 0.625, replacing values set above.
        If sSeriesName = "Ultra Series" AndAlso (bIsDoubleSingleHungTransom Or (bIsSwingingDoorTransom _
                                               And sOperating = "Inswing")) And sFrameType = "Direct Set" Then

            DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.625F
            DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.625F
            DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.625F
            DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass").FloatValue = 0.625F
            DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass").FloatValue = 0.625F

        End If

        If sProfile <> "" Then
            ' The profile override needs a non-empty visible Profile answer and
            ' CC_RunTransomProfiles returning True. Within it, only the DHDS profile on a Classic
            ' Series radius-head unit changes any values.
            If CSSharedFunctions.CC_RunTransomProfiles(window) Then

                ' Runs DHDS transom profile, when DHDS casement used in transom overlay
                If sProfile = "DHDS" AndAlso sSeriesName = "Classic Series" And bIsRadiusHead Then

                    DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.63F
                    DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.63F
                    DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.63F
                    DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass").FloatValue = 0.63F
                    DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass").FloatValue = 0.63F

                End If
            End If
        End If


        ' Not applies to the comparison, so every VistaLuxe wood-core unit except vintage
        ' "Pre-#1116" gets 0.515625 (33/64). Because this runs after the series blocks, its values
        ' replace theirs for the same window.
        If CSSharedFunctions.CC_IsVistaLuxeWoodCore(window) And Not sVintage = "Pre-#1116" Then

            DrawingInfo.Parameters("Daylight Opening Head Offset from Glass").FloatValue = 0.515625F
            DrawingInfo.Parameters("Daylight Opening Side Offset from Glass").FloatValue = 0.515625F
            DrawingInfo.Parameters("Daylight Opening Sill Offset from Glass").FloatValue = 0.515625F
            DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass").FloatValue = 0.515625F
            DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass").FloatValue = 0.515625F

        End If


        'Description:  Modifications to thickness of Daylight Opening Side Offset from Glass
        'parameter of windows to 1/2" if corner is mitered with post.
        'Company Level
        If window.ProductConfiguration = ProductConfigurations.BoxBayBow Then

            Dim bIsMitered_Corner_Configuration_on_Left_Side As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnLeftSide(window)
            Dim bIsMitered_Corner_Configuration_on_Right_Side As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnRightSide(window)
            Dim b_Is_Boxed_Corner_on_Left_Side As Boolean = CSSharedFunctions.CC_IsBoxedCornerOnLeftSide(window)
            Dim b_Is_Boxed_Corner_on_Right_Side As Boolean = CSSharedFunctions.CC_IsBoxedCornerOnRightSide(window)
            Dim b_Is_Boxed_Corner_POST As Boolean = CSSharedFunctions.CC_IsBoxedCornerPost(window)

            ' With And binding tighter than Or, this reads: mitered on the left, or mitered on the
            ' right, or a boxed corner on either side that also has a corner post. A boxed corner
            ' without a post skips the whole block.
            If (bIsMitered_Corner_Configuration_on_Left_Side Or bIsMitered_Corner_Configuration_on_Right_Side _
               Or (b_Is_Boxed_Corner_on_Left_Side Or b_Is_Boxed_Corner_on_Right_Side) _
               And b_Is_Boxed_Corner_POST) Then

                Dim bIs_Boxed_NAILING_FIN As Boolean = False
                Dim sBOXED_CORNER_CONFIG As String = ""
                ' The parent windowset's Corner Connection Type is used only when it has an answer
                ' and is visible. Otherwise the config stays empty and none of the named cases
                ' below match.
                Dim tDimension As Dimension = window.ParentWindowset.Dimensions("Corner Connection Type")
                If tDimension IsNot Nothing AndAlso tDimension.CurrentAnswer IsNot Nothing AndAlso tDimension.Visible Then
                    sBOXED_CORNER_CONFIG = tDimension.CurrentAnswer.BackendName
                End If

                Dim sGlazing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Thickness", True, "")
                Dim sGLASS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass", True, "")
                Dim bISSTUDIO_GLAZING As Boolean = CSSharedFunctions.CC_IsTripleGlazed(window)

                Dim bTRIP_GLAZED As Boolean = False

                ' A unit counts as triple glazed if any one of these three sources says so. The
                ' flag only matters in the mitered-with-post case.
                If sGlazing = "Triple Glazed" Or (sGLASS.Contains("Triple")) Or bISSTUDIO_GLAZING Then
                    bTRIP_GLAZED = True
                End If

                ' Defaults to 0. A mitered side whose connection type matches none of the named
                ' cases below therefore still has its side offset written as 0.
                Dim fDLO_OVERRIDE_DIMENSION As Single = 0.0F
                If sBOXED_CORNER_CONFIG = "Mitered Corner w/ Post" Then

                    ' Mitered corners with a post use 0.5. This drops to 0.4375 (7/16) only for
                    ' triple-glazed VistaLuxe direct-set units whose unit angle is exactly 90; any
                    ' other angle keeps 0.5.
                    Dim fUNIT_ANGLE As Single = CSSharedFunctions.GetMiteredCornerInfo_UnitAngle(window)
                    fDLO_OVERRIDE_DIMENSION = 0.5F

                    If bTRIP_GLAZED And fUNIT_ANGLE = 90 And CSSharedFunctions.CC_IsVistaLuxeDirectSet(window) Then
                        fDLO_OVERRIDE_DIMENSION = 0.4375F
                    End If

                ElseIf sBOXED_CORNER_CONFIG = "Mitered Corner w/o Post" Then
                    fDLO_OVERRIDE_DIMENSION = 0.0F
                ElseIf sBOXED_CORNER_CONFIG = "Boxed Corner Post" Then
                    ' A boxed corner post changes the value only for casement products, which also
                    ' set bIs_Boxed_NAILING_FIN. For non-casement units, boxed sides are not
                    ' written below.
                    If CSSharedFunctions.CC_IsCasementProduct(window) Then
                        bIs_Boxed_NAILING_FIN = True
                        fDLO_OVERRIDE_DIMENSION = 0.625F
                    End If

                End If


                Dim bIs_Parameter_has_been_Overriden = False
                ' And binds tighter than Or, so a mitered left corner always takes the computed
                ' value, while a boxed left corner takes it only when the nailing-fin flag is set.
                ' The right side follows the same rule independently.
                If bIsMitered_Corner_Configuration_on_Left_Side Or (b_Is_Boxed_Corner_on_Left_Side) And bIs_Boxed_NAILING_FIN Then
                    bIs_Parameter_has_been_Overriden = True
                    DrawingInfo.Parameters("Daylight Opening Left Side Offset from Glass").FloatValue = fDLO_OVERRIDE_DIMENSION
                End If


                If bIsMitered_Corner_Configuration_on_Right_Side Or (b_Is_Boxed_Corner_on_Right_Side) And bIs_Boxed_NAILING_FIN Then
                    bIs_Parameter_has_been_Overriden = True
                    DrawingInfo.Parameters("Daylight Opening Right Side Offset from Glass").FloatValue = fDLO_OVERRIDE_DIMENSION
                End If

                ' Once either per-side value has been written, the generic side offset is removed,
                ' leaving only the left and right entries. If neither side was written, the
                ' generic entry stays.
                If bIs_Parameter_has_been_Overriden Then

                    If DrawingInfo.Parameters("Daylight Opening Side Offset from Glass") IsNot Nothing Then
                        DrawingInfo.Parameters.Remove(DrawingInfo.Parameters("Daylight Opening Side Offset from Glass"))
                    End If

                End If

            End If

        End If

    End Sub

#End Region

End Class
