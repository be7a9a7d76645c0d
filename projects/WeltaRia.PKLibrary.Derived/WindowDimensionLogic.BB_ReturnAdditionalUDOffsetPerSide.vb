Imports WeltaRia
Imports System.Math

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "Cross Sections"
    ''' <summary>
    ''' Floating point value for additional up & down offset to apply to cross section offsets. Unlike straight
    ''' lines, up & down offsets will move further at an angle the more in/out your line is offset. For the
    ''' purposes of documentation, this measurement should be an overage value to account for cross sections
    ''' being off by a little bit, meaning if you have an in/out from the end-angle of something like 1/3 your
    ''' up/down measurement, you'd express it as (1/3 * A) rather than just (A), effectively rounding all in/outs
    ''' up to the highest one occurring on any angle, in order to maximize positioning for any cross section. This
    ''' is especially important when defining a cross section on an angled dimension line.
    ''' </summary>
    Private Function BB_ReturnAdditionalUDOffsetPerSide(ByRef windowset As AWindowset) As Single
        Dim uDOffset As Single = 0

        ' A set with no windows returns 0, as in every function here.
        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim nSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(windowset)
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
            Dim sEndAngle As Single = CommonConstants.BB_GetEdgeAngle(windowset, False)
            Dim sEndAngleT As Single = CommonConstants.BB_GetEdgeAngle(windowset, True)

            Dim sCladPro As Boolean = CSSharedFunctions.BB_ReturnIsCladPro(windowset)
            Dim sWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(windowset)

            Dim uU As Single
            Dim uV As Single
            Dim uW As Single
            Dim uX As Single
            Dim uY As Single
            Dim uZ As Single

            Dim sHasFrame As Boolean = False

            ' Square corners return 0 for every series. A Latitude bay adds something only when it
            ' is a walk-out, and an unlisted series adds nothing.
            If defAng <> 90 Then
                Dim sWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping
                If sWrapping IsNot Nothing Then
                    Dim sCasing As String
                    Dim sBackBand As String
                    sCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(sWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                    sBackBand = CSSharedFunctions.GetQuestionCurrentBackEndValue(sWrapping, "Casing-Jambs-Trim", "Back Band", True, "")

                    Select Case prodLine
                        Case "Heritage Series"
                            ' Any back band answer containing "Yes" fails this test, including the
                            ' narrow option.
                            If sWalkOut = False And sCasing = "Standard Brickmould" And sBackBand.Contains("Yes") = False Then 'and bb is not yes
                                uW = 0

                                ' Matching is exact on the Single value. Angles 10 and 20, and any
                                ' angle not listed, leave uW at 0 so the block below adds nothing,
                                ' while 30 sets a fixed 0.122 and also skips that block.
                                Select Case sEndAngle
                                    Case 10
                                    Case 15
                                        uW = 10
                                    Case 20
                                    Case 25
                                        uW = 20
                                    Case 30
                                        uDOffset = 0.122
                                    Case 45
                                        uW = 37.55
                                End Select

                                ' Requiring uW below sEndAngle keeps uU positive. Example: end
                                ' angle 45, uW 37.55, uY 0.5: uV = 0.5 / Cos(37.55) = 0.6306, uU =
                                ' 7.45, and 0.6306 * Sin(7.45) adds 0.0818.
                                If uW > 0 And uW < sEndAngle Then
                                    uX = CSSharedFunctions.BB_ReturnProjectionFromFrame_Brickmould(windowset)
                                    uZ = CSSharedFunctions.BB_ReturnProjectionFromFrame_SillNosing(windowset)
                                    uY = uZ - uX
                                    ' Only a sill nosing that projects past the brickmould adds
                                    ' anything.
                                    If uY > 0 Then
                                        uV = uY / Cos(uW * Math.PI / 180)
                                        uU = sEndAngle - uW
                                        uDOffset = uDOffset + uV * Sin(uU * Math.PI / 180)
                                    End If
                                End If
                            ElseIf sCasing = "2"" Beaded Casing" Or sCasing = "3 1/2"" Beaded Casing" Then
                                ' sEndAngleT is the form passed to the helper because the helper
                                ' hands its angle straight to Sin and Cos.
                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.193, 0.193, 0.193, sEndAngleT)
                            ElseIf sCladPro = True Then 'Heritage AWM 3
                                If windowset.BaseProductType = ProductTypes.Millwork Then
                                    uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.062, 0.14, 0.062, sEndAngleT)
                                Else
                                    uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.0625, 0.125, 0.0625, sEndAngleT)
                                End If
                            End If
                        Case "Classic Series"
                            If windowset.BaseProductType = ProductTypes.Millwork Then
                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.056, 0.132, 0.0815, sEndAngleT)
                            Else
                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.059, 0.124, 0.0865, sEndAngleT)
                            End If
                        Case "Ultra Series"
                            ' Back band values are matched exactly; any other value falls through
                            ' to the casing list, and a casing not listed there adds nothing.
                            If sBackBand = "Yes" Then
                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.015, 0.015, 0.015, sEndAngleT)
                            ElseIf sBackBand = "Yes, Narrow (BU905)" Then
                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.03125, 0.03125, 0.03125, sEndAngleT)
                            Else
                                Select Case sCasing
                                    Case "2"" Standard Brickmould (B820/BU919)", "2"" Mitered Flat Casing (B860/BU924)", "1 5/8"" Brickmould (BU900)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.062, 0.062, 0.062, sEndAngleT)
                                    Case "3 1/2"" Brickmould (B821/BU920)", "3 1/2"" Flat Casing (B822/BU921)", "3 1/2"" Mitered Flat Casing (Profile Varies)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.015, 0.015, 0.015, sEndAngleT)
                                    Case "3 1/2"" Beaded Casing (BU917)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.015625, 0.015625, 0.015625, sEndAngleT)
                                    Case "Pavilion Casing (BU864)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.0625, 0.0625, 0.0625, sEndAngleT)
                                    Case "Ogee Casing (B842)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.06, 0.06, 0.06, sEndAngleT)
                                    Case "Bull Nose Casing (BU865/BU929)"
                                        ' The threshold is compared in degrees; at or above it the
                                        ' second parameter set applies. The same holds for the
                                        ' other end-angle thresholds below.
                                        If sEndAngle < 50.91 Then
                                            uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.271, 0.0156, 0.0156, sEndAngleT)
                                        Else
                                            uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.318, 0.4375, 0.318, sEndAngleT)
                                        End If
                                    Case "Historic Casing (BU866/BU942)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.0156, 0.0156, 0.0156, sEndAngleT)
                                    Case "Stucco Casing (B8329)"
                                        uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.016, 0.016, 0.016, sEndAngleT)
                                    Case "", "No Casing", "Custom Casing"
                                        If windowset.BaseProductType = ProductTypes.Millwork Then
                                            If sEndAngle < 65.54 Then
                                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.103, 0.025, 0.025, sEndAngleT)
                                            Else
                                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.06, 0.204, 0.06, sEndAngleT)
                                            End If
                                        Else
                                            If sEndAngle < 65.09 Then
                                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.101, 0.023, 0.023, sEndAngleT)
                                            Else
                                                uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.06, 0.199, 0.06, sEndAngleT)
                                            End If
                                        End If
                                End Select
                            End If
                        Case "Latitude Series"
                            If sWalkOut = True Then
                                If sEndAngle < 68.721 Then
                                    uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.07, 0.01, 0.01, sEndAngleT)
                                Else
                                    uDOffset = uDOffset + BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(0.015, 0.165, 0.015, sEndAngleT)
                                End If
                            End If
                    End Select
                End If
            End If
        End If

        Return uDOffset
    End Function

    ''' <summary>
    ''' Floating point value for the offset caused by the radius of the dimension, given front/edge offsets
    ''' and a 90 degree angle in respect to the dimension (this is good for calculating the hook disappearance
    ''' result of an up/down offset at an angle).
    ''' </summary>
    Private Function BB_ReturnAdditionalUDOffsetPerSide_CalcNegativeRadiusOffset(ByVal sFrontOffset As Single, ByVal sEdgeOffset As Single, ByVal sRadius As Single, ByVal sEndAngleR As Single) As Single
        Dim uHook, uFoot As Single
        Dim uTotal As Single = 0

        'Adding the offset from the front/edge of the hook
        uHook = sFrontOffset * Sin(sEndAngleR)
        uFoot = sEdgeOffset * Cos(sEndAngleR)
        uTotal = uHook + uFoot

        'Subtracting the radius of the dimension (it is assumed that must offsets are added away from
        'the dimension in the direction of the end angle, and therefore must be adjusted away from the
        'direction of the end angle to be calculated in the proper 90 degree projection)
        uTotal = uTotal - sRadius

        'Just converts the projection number to the opposite of what it was
        uTotal = -uTotal

        Return uTotal
    End Function

    ''' <summary>
    ''' Floating point value for an overall frame offset (projection minus width) of the window set, by side rather
    ''' than its total measurement
    ''' </summary>
    Private Function BB_ReturnOverallFrameOffsetPerSide(ByRef windowset As AWindowset) As Single
        Dim frameOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim sWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(windowset)
            Dim sEndAngle As Single = CommonConstants.BB_GetEdgeAngle(windowset, False)

            ' Only Latitude non-walk-out bays get a frame offset; everything else returns 0.
            If prodLine = "Latitude Series" And sWalkOut = False Then
                If windowset.BaseProductType = ProductTypes.Millwork Then
                    ' Exact equality on the end angle; any angle not listed returns 0.
                    Select Case sEndAngle
                        Case 9
                            frameOffset = 0.9208
                        Case 13.5
                            frameOffset = 0.8621
                        Case 18
                            frameOffset = 0.8822
                        Case 30
                            frameOffset = 0.9194
                        Case 45
                            frameOffset = 0.9417
                        Case 90
                            frameOffset = 0.907
                    End Select
                Else
                    Select Case sEndAngle
                        Case 30
                            frameOffset = 0.8665
                        Case 45
                            frameOffset = 0.8776
                    End Select
                End If
            End If
        End If

        Return frameOffset
    End Function

    ''' <summary>
    ''' Floating point value for the exterior projection offset from the frame of the window (this assumes the
    ''' frame pass-thru offset will be that at its largest dimension). This should is logic that needs to be configured
    ''' for each product line. This offset is SYMMETRICAL on all corners.
    ''' </summary>
    Private Function BB_ReturnExteriorProjectionOffset(ByRef windowset As AWindowset) As Single
        Dim exteriorProjectionOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim sWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(windowset)
            Dim nSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(windowset)
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
            Dim sEndAngle As Single = CommonConstants.BB_GetEdgeAngle(windowset, False)

            Dim maxProjection As Single = 0
            Dim mullProjection As Single
            Dim brickProjection As Single
            Dim sillProjection As Single

            Dim tanAng As Single

            If prodLine = "Latitude Series" And sWalkOut = False Then
                ' Latitude non-walk-out and Classic use fixed values; every other case takes the
                ' largest of the three frame projections.
                maxProjection = 0.15625 'A minimum of 5/32 frame projection offset is recommended, so we shall use this and only this value up here

            ElseIf prodLine = "Classic Series" Then
                If windowset.BaseProductType = ProductTypes.Millwork Then
                    maxProjection = 0.026
                Else
                    maxProjection = 0.033
                End If

            Else
                mullProjection = CSSharedFunctions.BB_ReturnProjectionFromFrame_MullCasing(windowset)
                brickProjection = CSSharedFunctions.BB_ReturnProjectionFromFrame_Brickmould(windowset)
                sillProjection = CSSharedFunctions.BB_ReturnProjectionFromFrame_SillNosing(windowset)

                maxProjection = mullProjection
                If brickProjection > maxProjection Then
                    maxProjection = brickProjection
                End If
                If sillProjection > maxProjection Then
                    maxProjection = sillProjection
                End If
            End If

            ' If every projection is 0 or less the offset stays 0.
            If maxProjection > 0 Then
                ' Only even side counts are scaled by 1 / Cos(defAng / 2). Example: 0.15625 at
                ' defAng 45 gives 0.15625 / 0.9239 = 0.1691. A count of 0 also takes this path.
                If nSides Mod 2 = 0 Then 'We do calcs only if the total is EVEN
                    ' tanAng holds half the deflection in radians, not a tangent.
                    tanAng = (defAng / 2) * (Math.PI / 180)
                    exteriorProjectionOffset = maxProjection / Cos(tanAng)
                Else
                    exteriorProjectionOffset = maxProjection
                End If
            End If
        End If

        Return exteriorProjectionOffset
    End Function

    ''' <summary>
    ''' Floating point value for the interior projection offset from the frame of the window (this assumes the
    ''' frame pass-thru offset will be that at its smallest dimension). This should is logic that needs to be configured
    ''' for each product line. This offset is ASYMMETRICAL on all corners.
    ''' </summary>
    Public Function BB_ReturnInteriorProjectionOffset(ByRef windowset As AWindowset) As Single
        Dim interiorProjectionOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim sWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(windowset)
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
            Dim sEndAngle As Single = CommonConstants.BB_GetEdgeAngle(windowset, False)
            Dim sEndAngleT As Single = CommonConstants.BB_GetEdgeAngle(windowset, True)
            Dim sSetBack As Single = BB_ReturnSetBackDistance(windowset)

            ' Latitude non-walk-out angled bays use fixed values keyed on the exact end angle; an
            ' angle not listed leaves 0. Square corners of every series go to the last branch.
            If prodLine = "Latitude Series" And sWalkOut = False And defAng <> 90 Then
                If windowset.BaseProductType = ProductTypes.Millwork Then
                    Select Case sEndAngle
                        Case 9
                            interiorProjectionOffset = interiorProjectionOffset - 2.0555
                        Case 13.5
                            interiorProjectionOffset = interiorProjectionOffset - 2.0084
                        Case 18
                            interiorProjectionOffset = interiorProjectionOffset - 1.9267
                        Case 30
                            interiorProjectionOffset = interiorProjectionOffset - 1.6117
                        Case 45
                            interiorProjectionOffset = interiorProjectionOffset - 1.0421
                    End Select
                Else
                    Select Case sEndAngle
                        Case 30
                            interiorProjectionOffset = interiorProjectionOffset - 1.6179
                        Case 45
                            interiorProjectionOffset = interiorProjectionOffset - 1.0583
                    End Select
                End If
            ElseIf defAng <> 90 Then 'This is for angled 5,9
                Dim sWallDist As Single = BB_ReturnSetBackToWallDistance(windowset)
                ' dFirst is sWallDist times the tangent of the end angle. Sin and Cos take
                ' sEndAngleT as it is, so it must already be in radians, and the end angle must
                ' stay below 90 degrees because the quotient grows without bound as Cos approaches
                ' 0.
                Dim dFirst As Single = (sWallDist / Cos(sEndAngleT)) * Sin(sEndAngleT)
                Dim dSet As Single = Abs(sSetBack - dFirst)

                ' Together with the sign flip below, the result always equals (dFirst - sSetBack)
                ' * Cos(sEndAngleT). Example: sWallDist 1.4375 at 45 degrees gives dFirst 1.4375;
                ' with a setback of 4.5625, dSet is 3.125 and the result is -2.2097.
                interiorProjectionOffset = dSet * Cos(sEndAngleT)
                If dFirst < sSetBack Then
                    interiorProjectionOffset = -interiorProjectionOffset 'This makes is so it comes directly from the parent
                End If
            Else
                interiorProjectionOffset = BB_ReturnSetBackToWallDistance(windowset)
            End If
        End If

        Return interiorProjectionOffset
    End Function

    ''' <summary>
    ''' Floating point value for the depth of a notch that may be considered for applying to either the front
    ''' outside of window, or the rough opening of wood framing where walls/windows meet during the crosssection
    ''' process on an angled bay corner
    ''' </summary>
    Private Function BB_ReturnFrameOverlap_FindFaceOffset(ByRef windowset As AWindowset) As Single
        Dim faceOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)

            ' Only Latitude gets a face offset, so both frame overlap functions return 0 for every
            ' other series.
            If prodLine = "Latitude Series" Then
                If defAng = 90 Then
                    faceOffset = 0.05559
                Else
                    faceOffset = 0.06
                End If
            End If
        End If

        Return faceOffset
    End Function

    ''' <summary>
    ''' Floating point value for the full depth of the notch of an angled corner (which will sometimes hit the
    ''' outside of window or void next to it (say referencing setback for an anlge 5 or 9, for example). This
    ''' offset is should be applied to the frame's mitred ends to hide beneath the window frame created from the
    ''' adjacent window.
    ''' </summary>
    Private Function BB_ReturnFrameOverlap_FrameOffsetPerSide(ByRef windowset As AWindowset) As Single
        Dim frameOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim faceOffset As Single = BB_ReturnFrameOverlap_FindFaceOffset(windowset)
            Dim defAng As Single
            If faceOffset > 0 Then
                defAng = CommonConstants.BB_GetAngleofDeflection(windowset, False)
                If defAng = 90 Then
                    ' Square corners use the face offset itself, which becomes negative below.
                    frameOffset = faceOffset
                Else
                    Dim defAngT As Single = CommonConstants.BB_GetAngleofDeflection(windowset, True)
                    ' Equals faceOffset * Tan(defAngT / 2); defAngT goes straight into Cos and
                    ' Sin, so it is taken as radians, while defAng is used in degrees.
                    Dim joinOffsetBasic As Single = (faceOffset / Cos(defAngT / 2)) * Sin(defAngT / 2)
                    Dim nSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(windowset)
                    Dim sCount As Integer
                    Dim pAngle As Single = 0
                    Dim joinOffset As Single

                    ' One pass per side on half the bay, Ceiling(nSides / 2), so 3 sides give 2
                    ' passes and 4 sides give 2. Example: 3 sides, defAng 45, faceOffset 0.06: the
                    ' basic join is 0.06 * Tan(22.5) = 0.02485, pass 1 adds it whole, pass 2 adds
                    ' 0.02485 * Cos(45) = 0.01757, and the result is -0.0424.
                    For sCount = 1 To Math.Ceiling(nSides / 2)
                        ' With an odd count the first pass adds the full basic join and leaves
                        ' pAngle at 0, so the next pass starts at a whole defAng instead of half
                        ' of it.
                        If sCount = 1 And nSides Mod 2 <> 0 Then
                            frameOffset = frameOffset + joinOffsetBasic
                        Else

                            If sCount = 1 Then
                                pAngle = pAngle + (defAng / 2)
                            Else
                                pAngle = pAngle + defAng
                            End If

                            ' Only sides turned less than 90 degrees contribute; anything at or
                            ' past 90 adds nothing.
                            If pAngle < 90 Then
                                joinOffset = joinOffsetBasic * Cos(pAngle * (Math.PI / 180))
                                ' Every pass except the outermost is added twice.
                                If sCount < Math.Ceiling(nSides / 2) Then
                                    joinOffset = joinOffset + joinOffset
                                End If

                                frameOffset = frameOffset + joinOffset
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' Always returned as zero or negative; a face offset of 0 gives 0.
        frameOffset = -frameOffset
        Return frameOffset
    End Function

    ''' <summary>
    ''' Floating point value for the projection distance of a full connection at a mitered corner, in the case of a
    ''' projection overlap (no wall noent) situation. This should not be used for angle 5 or 9.
    ''' </summary>
    Private Function BB_ReturnFrameOverlap_ProjectionOffset(ByRef windowset As AWindowset) As Single
        Dim projectionOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim faceOffset As Single = BB_ReturnFrameOverlap_FindFaceOffset(windowset)
            Dim defAng As Single
            If faceOffset > 0 Then
                defAng = CommonConstants.BB_GetAngleofDeflection(windowset, False)
                If defAng = 90 Then
                    projectionOffset = faceOffset
                Else
                    Dim defAngT As Single = CommonConstants.BB_GetAngleofDeflection(windowset, True)
                    Dim joinOffsetBasic As Single = (faceOffset / Cos(defAngT / 2)) * Sin(defAngT / 2)
                    Dim nSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(windowset)
                    Dim sCount As Integer
                    Dim pAngle As Single = 0
                    Dim joinOffset As Single

                    For sCount = 1 To Math.Ceiling(nSides / 2)
                        ' With an odd count the first pass adds nothing and pAngle stays 0.
                        ' Example: 3 sides, defAng 45, faceOffset 0.06: only pass 2 adds 0.02485 *
                        ' Sin(45) = 0.01757, so the result is -0.0176.
                        If sCount <> 1 Or nSides Mod 2 = 0 Then
                            If sCount = 1 Then
                                pAngle = pAngle + (defAng / 2)
                            Else
                                pAngle = pAngle + defAng
                            End If

                            If pAngle < 90 Then
                                joinOffset = joinOffsetBasic * Sin(pAngle * (Math.PI / 180))
                                If sCount < Math.Ceiling(nSides / 2) Then
                                    joinOffset = joinOffset + joinOffset
                                End If

                                projectionOffset = projectionOffset + joinOffset
                            End If
                        End If
                    Next
                End If
            End If
        End If

        projectionOffset = -projectionOffset
        Return projectionOffset
    End Function
#End Region

#Region "External Dims"
    ''' <summary>
    ''' Brickmould-to-frame overhang, or 0 when the set has no windows. Only the left side offset of
    ''' the first window is read.
    ''' </summary>
    Private Function BB_ReturnBrickmouldToFrameOverhang(ByRef windowset As AWindowset) As Single
        Dim uOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim bbOffset As OffsetSettings = GetTipToTipOffsetsWindow(windowset, TipToTipTypes.BrickmouldToFrame, windowset.Windows(0))
            uOffset = bbOffset.LeftSideOffset
        End If

        Return uOffset
    End Function
    ''' <summary>
    ''' Returns the standard setback distance for a window or door. IMPORTANT NOTE: This is really just as
    ''' ugly as the BackendConstants, but this is a fundamental piece of information that does not exhibit itself
    ''' in SYSCAL and should be documented IN PARADIGM as much as possible in a central location here in the EXE.
    ''' </summary>
    Private Function BB_ReturnSetBackDistance(ByRef windowset As AWindowset) As Single
        Dim uSetBack As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName

            Select Case prodLine
                Case "Heritage Series"
                    ' Non-millwork is tested first, so clad-pro matters only for millwork.
                    If windowset.BaseProductType <> ProductTypes.Millwork Then
                        uSetBack = 4.5625
                    ElseIf CSSharedFunctions.BB_ReturnIsCladPro(windowset) = True Then
                        uSetBack = 2.4375
                    Else
                        uSetBack = 3.5
                    End If
                Case "Classic Series"
                    If windowset.BaseProductType = ProductTypes.Millwork Then
                        uSetBack = 2.4375
                    Else
                        uSetBack = 4.5625
                    End If
                Case "Ultra Series"
                    If windowset.BaseProductType = ProductTypes.Millwork Then
                        uSetBack = 2.7425
                    Else
                        uSetBack = 4.5625
                    End If
                    Dim sBrickmould As String = ""
                    Dim sWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping
                    If sWrapping IsNot Nothing Then
                        sBrickmould = CSSharedFunctions.GetQuestionCurrentBackEndValue(sWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                    End If

                    ' The stucco casing adds 1.25 on top of either base setback.
                    If sBrickmould = "Stucco Casing (B8329)" Then
                        uSetBack = uSetBack + 1.25
                    End If

                Case "Latitude Series"
                    ' Latitude has a setback only for walk-outs; a series not listed returns 0.
                    If CSSharedFunctions.BB_ReturnIsWalkOut(windowset) = True Then
                        If windowset.BaseProductType = ProductTypes.Millwork Then
                            uSetBack = 2
                        Else
                            uSetBack = 3.25
                        End If
                    End If
            End Select
        End If

        Return uSetBack
    End Function

    ''' <summary>
    ''' Returns a floating point value that is equal to the distance from the frame to the side wall/siding
    ''' </summary>
    Private Function BB_ReturnSetBackToWallDistance(ByRef windowset As AWindowset) As Single
        Dim uOffset As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim bbOverhang As Single = BB_ReturnBrickmouldToFrameOverhang(windowset)
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
            Dim nSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(windowset)
            Dim sWallOut As Single = BB_ReturnWallBuildOut_StartingWidth(windowset)
            Dim sWallDiv As Single = BB_ReturnWallBuildOut_AdditionalStudWidth(windowset)

            Dim sBrickmould As String = ""
            Dim sWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping
            If sWrapping IsNot Nothing Then
                sBrickmould = CSSharedFunctions.GetQuestionCurrentBackEndValue(sWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            End If

            ' Stucco casing replaces whatever overhang was read.
            If sBrickmould = "Stucco Casing (B8329)" Then
                bbOverhang = 1.53125 'This should be changed to a constant if it changes based on different settings and choices
            End If

            Dim sEndAngle As Single
            Dim sFoot As Single
            Dim nSdFinal As Single

            ' A zero side count or zero deflection returns 0.
            If nSides > 0 And defAng > 0 Then
                If CSSharedFunctions.BB_ReturnIsWalkOut(windowset) = True Then
                    ' For a walk-out, the starting build-out with square corners is 0, so this
                    ' returns 0.
                    If defAng = 90 Then
                        uOffset = sWallOut
                    Else
                        sEndAngle = CommonConstants.BB_GetEdgeAngle(windowset, False)
                        nSdFinal = sEndAngle / 2 * (Math.PI / 180)
                        ' Removes the siding thickness times the tangent of half the end angle.
                        ' Example: at a 45 degree end angle, Tan(22.5) = 0.4142, so siding 0.5
                        ' thick takes off 0.2071.
                        sFoot = sWallOut - Tan(nSdFinal) * BB_ReturnSidingThickness()
                        ' A non-positive foot returns 0 and skips the stud stepping.
                        If sFoot > 0 Then
                            uOffset = sFoot

                            If bbOverhang > 0 And sWallDiv > 0 Then
                                ' Grows in whole stud widths until it reaches the overhang, so it
                                ' can overshoot. Example: 1.2 with studs 1.5 and overhang 2 ends
                                ' at 2.7. The sWallDiv > 0 guard keeps the loop finite.
                                Do Until uOffset >= bbOverhang
                                    uOffset = uOffset + sWallDiv
                                Loop
                            End If
                        End If
                    End If
                Else
                    Dim isClassic As Boolean = (prodLine = "Classic Series")
                    If isClassic Or (prodLine = "Heritage Series" AndAlso CSSharedFunctions.BB_ReturnIsCladPro(windowset) = True) Then 'Heritage AWM 3
                        uOffset = 1.4375
                    ElseIf prodLine = "Heritage Series" Then
                        'Min wall dim is 1 7/16
                        If windowset.BaseProductType = ProductTypes.Millwork Then
                            uOffset = 1.5
                        Else
                            uOffset = 1.4375
                        End If

                        ' For other casings a smaller overhang lowers the minimum to the overhang;
                        ' on angled corners the raise to the overhang further down then leaves it
                        ' unchanged.
                        If sBrickmould <> "Standard Brickmould" Then
                            If bbOverhang > 0 And bbOverhang < uOffset Then
                                uOffset = bbOverhang
                            End If
                        End If
                    ElseIf prodLine = "Ultra Series" Then
                        'IMPORTANT NOTE: This was measured at 1 7/16, which may work fine for wood, but not for metal clad masonry/steel (woud require 1 9/16), this
                        '   should be treated as code, but also mentally accounted for on a per-project basis
                        uOffset = 1.4375
                    ElseIf prodLine = "Latitude Series" Then
                        uOffset = 1.3922
                    End If

                    ' Square corners never come out below the starting build-out; an unlisted
                    ' series starts at 0 and so takes the build-out too.
                    If defAng = 90 And uOffset <= sWallOut Then
                        uOffset = sWallOut
                    End If

                    ' Latitude, and Heritage angled bays with standard brickmould, keep the values
                    ' set above.
                    If Not prodLine = "Latitude Series" And Not (prodLine = "Heritage Series" And sBrickmould = "Standard Brickmould" And defAng <> 90) Then
                        If uOffset > 0 Then
                            If defAng = 90 Then
                                If bbOverhang > 0 And sWallDiv > 0 Then
                                    ' Square corners must clear the overhang by 1/8 and step in
                                    ' stud widths; angled corners are only raised to match the
                                    ' overhang.
                                    Do Until uOffset >= bbOverhang + 0.125
                                        uOffset = uOffset + sWallDiv
                                    Loop
                                End If
                            ElseIf bbOverhang > uOffset Then
                                uOffset = bbOverhang
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return uOffset
    End Function

    ''' <summary>
    ''' Starting wall build-out width. Walk-out square corners and angled non-walk-out bays return
    ''' 0.
    ''' </summary>
    Private Function BB_ReturnWallBuildOut_StartingWidth(ByRef windowset As AWindowset) As Single
        Dim wallDimension As Single = 0

        If windowset.Windows.Count > 0 Then
            Dim prodLine As String = windowset.Windows(0).SeriesName
            Dim defAng As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)

            If CSSharedFunctions.BB_ReturnIsWalkOut(windowset) = True And defAng = 90 Then
                wallDimension = 0
            ElseIf defAng = 90 Then
                Select Case prodLine
                    Case "Heritage Series"
                        If CSSharedFunctions.BB_ReturnIsCladPro(windowset) = True Then
                            wallDimension = 1.5
                        ElseIf windowset.BaseProductType = ProductTypes.Millwork Then
                            wallDimension = 2.75
                        Else
                            wallDimension = 2.6875
                        End If
                    Case "Classic Series"
                        wallDimension = 1.5
                    Case "Ultra Series"
                        wallDimension = 2.75
                    Case "Latitude Series"
                        wallDimension = 1.3922
                End Select
            ElseIf CSSharedFunctions.BB_ReturnIsWalkOut(windowset) = True Then
                Select Case prodLine
                    Case "Heritage Series"
                        wallDimension = 1.5
                    Case "Classic Series"
                        wallDimension = 1.5
                    Case "Ultra Series"
                        wallDimension = 1.5
                    Case "Latitude Series"
                        wallDimension = 1.5
                End Select
                ' The opening-to-stud offset is added even for a series not listed, which then
                ' returns that offset alone.
                wallDimension = wallDimension + BB_ReturnTypicalROtoBSOffset()
            End If
        End If

        Return wallDimension
    End Function
#End Region

End Class
