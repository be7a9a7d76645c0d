' Helpers for corner windows, bay/bow part projections, frame depths and part descriptions, all
' shared and stateless as members of the CSSharedFunctions partial class. The corner routines
' split a mull group's windows into one list per side of each corner mull. They also derive a
' corner unit's angle, its half-angle cut, its bevel and a depth-based side offset. The BB
' routines read the first window's series, product type and wrapping answers to choose fixed
' projection and depth values. The BOM routine joins description words, skipping blanks and
' dashes.
Imports System.Double
Imports System.Math
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WeltaRia.BaseInterfaceLibrary
Imports WeltaRia.CustomDrawingDef
Imports VSADataAccessInterface
Imports WeltaRia.PKLibrary.CSSharedFunctionsCS
Imports WeltaRia.PKLibrary.CSSharedFunctionsCS_BB

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "/////Corner Info Functions/////"
    ''' <summary>
    ''' Splits a sub-mull group's windows into lists, one per side of each vertical corner mull,
    ''' ordered left to right by corner position. An empty list comes back unless the group has at
    ''' least two windows and at least one mull, at least one window is a corner unit, and every
    ''' window passes QA size filtering.
    ''' </summary>
    Public Shared Function Corner_GetWindowListsPerSideFromSMG(ByVal oSMG As MullHelpers.SubMullGroup) As List(Of WindowList)

        Dim olst As New List(Of WindowList)
        If oSMG Is Nothing Then Return olst
        ' A lone window has nothing to split, so one or zero windows gives the empty list.
        If oSMG.WIDs Is Nothing OrElse oSMG.WIDs.Count <= 1 Then Return olst
        If oSMG.Mulls Is Nothing OrElse oSMG.Mulls.Count = 0 Then Return olst

        Dim bHasCorner As Boolean = False
        Dim bAllWindowsHaveQA As Boolean = True

        ' The loop runs over every window instead of stopping at the first corner, because the QA
        ' result must hold for all of them.
        For Each owin As AWindow In oSMG.WIDs
            If owin.ProductConfiguration = ProductConfigurations.Corner Then bHasCorner = True
            If CC_RunQASizedBasedFiltering(owin) = False Then bAllWindowsHaveQA = False  'Check the QA
        Next

        If bHasCorner = False Then Return olst
        If bAllWindowsHaveQA = False Then Return olst


        'Let's find all the Corner Mulls and get the starting location on each side
        'Sort it and then allocate the windows to each one.
        'then deal with the extra window (on the end of the list) if we get it!
        Dim ofltCornerMullStartXCoords As New List(Of Single)
        ' Only vertical mulls whose selected option's backend name contains "Corner" mark a side
        ' boundary; other mulls are ignored.
        For Each omull As Mull In oSMG.Mulls
            If omull.MullOrientation = MullOrientations.Vertical AndAlso omull.SelectedMullOption IsNot Nothing AndAlso omull.SelectedMullOption.BackendName.Contains("Corner") Then
                ' The boundary is the mull start plus the side 1 width answer, or half the mull
                ' width when that answer is missing or negative, e.g. StartX 36 and width 4 with
                ' no answer gives 38. A mull of zero width keeps its StartX.
                Dim sCornerMullCalcStartX As Single = omull.StartX
                If omull.Width > 0 Then
                    Dim oquesCornerWidth As ExtensibleMullQuestion = omull.QuestionsForSelectedOption.Item("Side 1 Corner Mull Width")
                    If oquesCornerWidth IsNot Nothing AndAlso oquesCornerWidth.CurrentFloatValue >= 0 Then
                        sCornerMullCalcStartX += oquesCornerWidth.CurrentFloatValue
                    Else
                        sCornerMullCalcStartX += omull.Width / 2.0!
                    End If
                End If

                'Make sure its not already in the list.
                Dim bCoordInList As Boolean = False
                ' Duplicate corners are merged with a tolerant comparison, so two mulls at almost
                ' the same point make a single boundary.
                For Each sCoord As Single In ofltCornerMullStartXCoords
                    If CommonConstants.SinglesAreEqual(sCoord, sCornerMullCalcStartX) = True Then
                        bCoordInList = True
                        Exit For
                    End If
                Next
                If bCoordInList = False Then ofltCornerMullStartXCoords.Add(sCornerMullCalcStartX)
            End If
        Next
        ' The sort puts boundaries in ascending order, so list j holds the windows left of
        ' boundary j and the extra last list holds those right of every boundary.
        ofltCornerMullStartXCoords.Sort()

        'Now add that WindowList() to the olst list.
        For j = 0 To ofltCornerMullStartXCoords.Count - 1
            olst.Add(New WindowList)
        Next
        If ofltCornerMullStartXCoords.Count > 0 Then olst.Add(New WindowList)


        ' Each window goes to the first boundary it starts before. With boundaries 40 and 90,
        ' windows at 0, 45 and 95 land in lists 0, 1 and 2. If no corner mull qualified, the inner
        ' loop never runs and the result is empty.
        For Each oWIN As AWindow In oSMG.WIDs
            For j = 0 To ofltCornerMullStartXCoords.Count - 1
                ' A window starting at the boundary (within tolerance) is not treated as before
                ' it. A window at 40 therefore moves on and lands in list 1.
                If CommonConstants.SinglesAreEqual(oWIN.StartX, ofltCornerMullStartXCoords(j)) = False AndAlso oWIN.StartX < ofltCornerMullStartXCoords(j) Then
                    'Window Start Coordinate is less than the corner mull's.. so.. the window is before the mull
                    olst(j).Add(oWIN)
                    Exit For
                End If
                ' Reaching the last boundary without a match means the window lies past all of
                ' them, so it goes in the trailing list.
                If j = ofltCornerMullStartXCoords.Count - 1 Then
                    olst(j + 1).Add(oWIN)
                    Exit For
                End If
            Next
        Next

        Return olst
    End Function

    ''' <summary>
    ''' Returns the windowset's corner angle for a corner unit that has a corner on its left or
    ''' right side; any other window gives 0.
    ''' </summary>
    Public Shared Function GetMiteredCornerInfo_UnitAngle(ByVal oWindow As AWindow) As Single
        Dim sAngle As Single = 0
        If oWindow.ProductConfiguration = ProductConfigurations.Corner Then
            If (CC_IsCornerOnLeftSide(oWindow) = True Or CC_IsCornerOnRightSide(oWindow) = True) Then
                sAngle = Corner_ReturnCornerAngle(oWindow.ParentWindowset)
            End If
        End If
        Return sAngle
    End Function
    ''' <summary>
    ''' Half the unit angle, so a 90 degree corner cuts at 45 and a 135 degree corner at 67.5;
    ''' non-corner windows give 0.
    ''' </summary>
    Public Shared Function GetMiteredCornerInfo_UnitCutAngle(ByVal oWindow As AWindow) As Single
        Dim sCutAngle As Single = 0.0!
        If oWindow.ProductConfiguration = ProductConfigurations.Corner Then
            If (CC_IsCornerOnLeftSide(oWindow) = True Or CC_IsCornerOnRightSide(oWindow) = True) Then
                'Cut Angle = Angle /2  for 90 deg and definitely for mitered corners at weird angles.
                sCutAngle = GetMiteredCornerInfo_UnitAngle(oWindow) / 2
            End If
        End If
        Return sCutAngle
    End Function
    ''' <summary>
    ''' Bevel is 90 minus the cut angle, negated for an inverted corner. A 135 degree corner gives
    ''' cut 67.5 and bevel 22.5, or -22.5 when inverted; a 90 degree corner gives 45 either way in
    ''' size.
    ''' </summary>
    Public Shared Function GetMiteredCornerInfo_UnitBevel(ByVal oWindow As AWindow) As Single
        Dim sBevel As Single = 0.0!
        If oWindow.ProductConfiguration = ProductConfigurations.Corner Then
            If (CC_IsCornerOnLeftSide(oWindow) = True Or CC_IsCornerOnRightSide(oWindow) = True) Then
                sBevel = GetMiteredCornerInfo_UnitCutAngle(oWindow)  'Angle here for bevel is 90 minus the base angle. == Cut angle
                sBevel = 90 - sBevel
                If Corner_ReturnIsInvertedCorner(oWindow.ParentWindowset) = True Then sBevel = -sBevel
            End If
        End If
        Return sBevel
    End Function
    ''' <summary>
    ''' Wraps the by-values calculation, supplying the cut angle and inverted flag from the window's
    ''' corner data; non-corner windows give 0.
    ''' </summary>
    Public Shared Function GetMiteredCornerInfo_SideOffset(ByVal oWindow As AWindow, ByVal sPartDepth As Single, ByVal sExteriorDepthOffset As Single) As Single
        Dim sOffsetLength As Single = 0.0!
        If oWindow.ProductConfiguration = ProductConfigurations.Corner Then
            If (CC_IsCornerOnLeftSide(oWindow) = True Or CC_IsCornerOnRightSide(oWindow) = True) Then
                Dim sCutAngle As Single = GetMiteredCornerInfo_UnitCutAngle(oWindow)
                sOffsetLength = GetMiteredCornerInfo_SideOffset_ByValues(Corner_ReturnIsInvertedCorner(oWindow.ParentWindowset), sCutAngle, sPartDepth, sExteriorDepthOffset)
            End If
        End If
        Return sOffsetLength
    End Function
    ''' <summary>
    ''' Calculate the offset width of an exterior/interior cap.  May be extended to other primary parts and also to parts that are not primary.
    ''' Offset will be returned as negative if left side and Positive if right side.
    ''' For Inverted R corners, change the logic as necessary.
    ''' </summary>
    ''' <param name="sExteriorDepthOffset">For Inverted Corners it is interior part depth.
    ''' For regular sides it is exterior Cap/FinInner Depth.</param>
    ''' <returns></returns>
    Public Shared Function GetMiteredCornerInfo_SideOffset_ByValues(ByVal bIsInvertedCorner As Boolean, ByVal sCutAngle As Single, ByVal sPartDepth As Single, ByVal sExteriorDepthOffset As Single) As Single
        'hold on to the sexterior depth offset in a variable. this will be the interior depth if inverted.
        Dim saside As Single
        Dim soffset As Single = 0.0!

        ' For an inverted corner the adjacent side is the given depth less the part depth, e.g.
        ' 0.75 - 2 = -1.25.
        saside = sExteriorDepthOffset
        If bIsInvertedCorner = True Then saside = sExteriorDepthOffset - sPartDepth

        ' sin(90 - a) / sin(a) is the cotangent of the cut angle, so the result is the side length
        ' times cot(cut). At a 45 degree cut, side 1 gives 1; at 67.5 degrees it gives about
        ' 0.414.
        soffset = Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - sCutAngle)) * saside / Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(sCutAngle))
        ' Negation restores the sign for inverted corners: the -1.25 side at 45 degrees gives
        ' -1.25 and then 1.25.
        If bIsInvertedCorner = True Then
            soffset = -soffset
        End If
        GetMiteredCornerInfo_SideOffset_ByValues = soffset

    End Function
#End Region

#Region "/////BB Part Projection Math Functions/////"

    ''' <summary>
    ''' The projection value needs to be calculated from the die steel to the part.
    ''' For example.. frames are not 0,0 but the part is 0,0
    '''    using (+) for down stream and (-) for up stream parts 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BB_ReturnProjectionFromFrame_Brickmould(ByRef windowset As AWindowset) As Single
        ' Projection of the exterior casing chosen on the wrapping, plus any back band. Classic
        ' units and clad Heritage units keep 0, as do windowsets with no windows, windows with no
        ' wrapping and profiles not listed below.
        Dim sProjection As Single = 0.0!
        Dim oWrapping As AVSAWrapping
        Dim oDG As QuestionGroup
        Dim oQues As Question

        If windowset.Windows.Count <= 0 Then Return sProjection

        Dim sseriesname As String = windowset.Windows(0).SeriesName

        'Things Common to both cases
        Select Case True
            ' Select Case True takes the first case whose condition holds, so the series checks
            ' come before any wrapping lookup.
            Case sseriesname = "Classic Series"
            Case sseriesname = "Heritage Series" And BB_ReturnIsCladPro(windowset) = True
            Case Else
                oWrapping = windowset.Windows(0).ParentWrapping
                If oWrapping Is Nothing = False Then
                    ' Both answers are read up front, but the flat casing thickness answer matters
                    ' only for the special width profiles.
                    Dim sProfile As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                    Dim sStdFlatCasing3pt5 As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Standard Flat Casing Thickness", True, "")
                    ' Several profiles give different values for Heritage and other series, so the
                    ' series name still matters inside this branch.
                    Select Case sProfile
                        Case "3 1/2"" Brickmould"
                            If sseriesname = "Heritage Series" Then
                                sProjection = 1.0625 '17/16
                            Else
                                sProjection = 0.5
                            End If
                        Case "3 1/2"" Flat Casing"
                            If sseriesname = "Heritage Series" Then
                                sProjection = 1.0625 '17/16
                            Else
                                sProjection = 0.5
                            End If
                        Case "Standard Brickmould"
                            sProjection = 1.0625 '17/16
                        Case "2"" Beaded Casing"
                            sProjection = 1.0625 '17/16
                        Case "3 1/2"" Beaded Casing"
                            sProjection = 1.0625 '17/16
                        Case "Prospect Casing"
                            sProjection = 1.875 '15/8
                        Case "1 15/16"" Flat Casing"
                            sProjection = 1.0625 '17/16
                        Case "4"" Flat Casing"
                            sProjection = 1.0625 '17/16
                        Case "5 1/2"" Flat Casing"
                            sProjection = 1.0625 '17/16
                        Case "Special Width Flat Casing", _
                             "Specify Flat Casing Width per Side"
                            'Cust Stnd Thickness
                            sProjection = 1.0625 '17/16
                            'Per Side Thickness
                            If sStdFlatCasing3pt5 = "No" Then
                                ' When the standard thickness is not used, the projection becomes
                                ' the largest visible answered thickness among the overall, left,
                                ' right, head and sill questions, starting from 0. For example,
                                ' left 0.75 and right 1.0 with the others hidden gives 1.0.
                                sProjection = 0.0!
                                oDG = oWrapping.QuestionGroups.Item("Casing-Jambs-Trim")
                                If oDG IsNot Nothing Then
                                    oQues = Nothing
                                    oQues = oDG.Questions.Item("Flat Casing Thickness")
                                    ' A question counts only if it and its current answer are both
                                    ' visible, so hidden leftovers from earlier choices do not
                                    ' raise the maximum.
                                    If oQues IsNot Nothing AndAlso oQues.Visible = True AndAlso oQues.CurrentAnswer IsNot Nothing AndAlso oQues.CurrentAnswer.Visible = True Then
                                        If sProjection < oQues.CurrentAnswer.FloatValue Then sProjection = oQues.CurrentAnswer.FloatValue
                                    End If
                                    oQues = oDG.Questions.Item("Flat Casing Thickness for Left Side")
                                    If oQues IsNot Nothing AndAlso oQues.Visible = True AndAlso oQues.CurrentAnswer IsNot Nothing AndAlso oQues.CurrentAnswer.Visible = True Then
                                        If sProjection < oQues.CurrentAnswer.FloatValue Then sProjection = oQues.CurrentAnswer.FloatValue
                                    End If
                                    oQues = oDG.Questions.Item("Flat Casing Thickness for Right Side")
                                    If oQues IsNot Nothing AndAlso oQues.Visible = True AndAlso oQues.CurrentAnswer IsNot Nothing AndAlso oQues.CurrentAnswer.Visible = True Then
                                        If sProjection < oQues.CurrentAnswer.FloatValue Then sProjection = oQues.CurrentAnswer.FloatValue
                                    End If
                                    oQues = oDG.Questions.Item("Flat Casing Thickness for Head")
                                    If oQues IsNot Nothing AndAlso oQues.Visible = True AndAlso oQues.CurrentAnswer IsNot Nothing AndAlso oQues.CurrentAnswer.Visible = True Then
                                        If sProjection < oQues.CurrentAnswer.FloatValue Then sProjection = oQues.CurrentAnswer.FloatValue
                                    End If
                                    oQues = oDG.Questions.Item("Flat Casing Thickness for Sill")
                                    If oQues IsNot Nothing AndAlso oQues.Visible = True AndAlso oQues.CurrentAnswer IsNot Nothing AndAlso oQues.CurrentAnswer.Visible = True Then
                                        If sProjection < oQues.CurrentAnswer.FloatValue Then sProjection = oQues.CurrentAnswer.FloatValue
                                    End If
                                End If
                            End If
                        Case "2"" Brickmould"
                            sProjection = 0.5 '1/2

                        Case "Baltimore Brickmould"
                            sProjection = 0.615 '39/64
                        ' Profiles with empty cases, like this one, leave the projection at 0
                        ' before any back band is added.
                        Case "J"" Channel"

                        Case "1 5/8"" Brickmould (BU900)"
                            sProjection = 0.07
                        Case "2"" Standard Brickmould (B820/BU919)"
                            sProjection = 0.07
                        Case "2"" Mitered Flat Casing (B860/BU924)"
                            sProjection = 0.07
                        Case "3"" Flat Trim (BU944)"
                            sProjection = 0.07
                        Case "3 1/2"" Brickmould (B821/BU920)"
                            sProjection = 0.07
                        ' These two profiles share the 1/8 value only in appearance: VB cases do
                        ' not fall through, so this empty case gives 0.
                        Case "3 1/2"" Flat Casing (B822/BU921)"
                        Case "3 1/2"" Mitered Flat Casing (Profile Varies)"
                        Case "3 1/2"" Beaded Casing (BU917)"
                            sProjection = 0.125 '1/8
                        Case "Pavilion Casing (BU864)"
                            sProjection = 0.75 '3/4
                        Case "Ogee Casing (B842)"
                            sProjection = 0.75 '3/4
                        Case "Bull Nose Casing (BU865/BU929)"
                            sProjection = 0.752 '3/4
                        Case "Historic Casing (BU866/BU942)"
                            sProjection = 0.752 '3/4
                        Case "Stucco Casing (B8329)"
                            sProjection = 0.875
                        Case "Flat Casing (BU911)"
                        Case "Flat Casing (BU916)"
                        Case "Stucco Return (BU910)"
                        Case "Accessory Groove Filler (BU825)"
                        Case "Accessory Groove Filler (BU940/BU941)"
                    End Select

                    'Extend Projection for Back Band
                    Select Case GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Band", True, "")
                        ' The back band adds to whatever the profile set, e.g. Standard Brickmould
                        ' 1.0625 + 0.6875 = 1.75.
                        Case "Yes"
                            sProjection = sProjection + 0.6875
                        Case "Yes, Narrow (BU905)"
                            sProjection = sProjection + 0.59375
                    End Select
                End If
        End Select

        Return sProjection
    End Function
    '/////////////////////////////////////////////////////////////////////////////////////////
    Public Shared Function BB_ReturnProjectionFromFrame_MullCasing(ByRef windowset As AWindowset) As Single
        ' Mull casing projection applies only to non-clad Heritage units in Bow or Circle
        ' configurations; everything else returns 0.
        Dim sProjection As Single = 0.0!

        If windowset.Windows.Count <= 0 Then Return sProjection
        Dim sSeriesname As String = windowset.Windows(0).SeriesName
        Dim bIsCladPro As Boolean = BB_ReturnIsCladPro(windowset)
        If sSeriesname = "Heritage Series" = True AndAlso bIsCladPro = False Then
            Dim iCount As Integer
            Dim sSheet As Single = 0.0!

            Select Case windowset.ProductConfiguration
                Case ProductConfigurations.Bow 'Bow
                    iCount = BB_ReturnNumberOfSides(windowset)
                    ' An even number of bow sides gives 0.438 and an odd number gives 0.493, e.g.
                    ' four wide gives 0.438.
                    If iCount Mod 2 = 0 Then sProjection = 0.438 Else sProjection = 0.493
                Case ProductConfigurations.Circle
                    sSheet = CommonConstants.BB_GetAngleofDeflection(windowset, False)
                    ' A circle deflecting exactly 90 degrees uses 0.5; any other angle uses
                    ' 1.0625.
                    If sSheet = 90 Then
                        sProjection = 0.5
                    Else
                        sProjection = 1.0625
                    End If
            End Select

        End If

        Return sProjection
    End Function

    Public Shared Function BB_ReturnProjectionFromFrame_SillNosing(ByRef windowset As AWindowset) As Single
        ' Sill nosing projection from the wrapping's sill nosing answer, with the same series gate
        ' as the brickmould projection: Classic, clad Heritage, a missing wrapping or an unlisted
        ' answer give 0.
        Dim sProjection As Single = 0.0!

        If windowset.Windows.Count <= 0 Then Return sProjection
        Dim sSeriesname As String = windowset.Windows(0).SeriesName
        Select Case True
            Case sSeriesname = "Classic Series" 'No Change. classic
            Case sSeriesname = "Heritage Series" And BB_ReturnIsCladPro(windowset) = True
            Case Else ' Just return to make the if group shorter.
                Dim oWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping()
                If oWrapping Is Nothing = False Then
                    Select Case GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
                        ' Standard nosing depends on series: Heritage gives 1.234375 and other
                        ' series give 0.75.
                        Case "Standard Sill Nosing"
                            If sSeriesname = "Heritage Series" Then
                                sProjection = 1.234375  '1-15/64"
                            Else
                                sProjection = 0.75
                            End If
                        Case "2"" Projected Sill Nosing"
                            sProjection = 2
                        Case "2"" x 2"" Sill Nosing"
                            sProjection = 2

                        Case "Standard Sill Nosing (BU824)"
                            sProjection = 0.125
                        Case "Sill Drip (BU806)"
                            sProjection = 0.291
                        Case "1 5/8"" Sill Nosing (B8309)"
                            sProjection = 0.3125                       '"5/16"" or 0.3125
                        Case "2 1/8"" Sill Nosing (B8310)"
                            sProjection = 0.814
                        Case "3 1/2"" Sill Nosing (BU893/BU894)"
                            sProjection = 0.063 '1/16

                        Case "Historic 2"" x 2"" Sill Nosing (B8321)"
                            sProjection = 0.814
                        Case "Stucco Nosing (B8330)"
                            sProjection = 2.078125
                        Case "5 3/16"" Extended Sill Nosing (B8332)"
                            sProjection = 3.88
                            ' Non-casement products get a small extra amount, so this nosing gives
                            ' 3.885 for them and 3.88 for casements.
                            If ((windowset.BaseProductType.ToString.Contains("Casement") = False) = True) Then
                                sProjection = sProjection + 0.005
                            End If
                    End Select
                End If
        End Select

        Return sProjection
    End Function
    ''' <summary>
    ''' Frame depth from series, product type and, for Ultra casements, the model answer. Casement
    ''' is detected by the product type's text containing "Casement", and a series not listed
    ''' returns 0.
    ''' </summary>
    Public Shared Function BB_ReturnFrameDepth(ByRef windowset As AWindowset) As Single
        'Uses the main part that is found at teh 0,0 point
        'Frames for "Circle" were originally thought to be done as convex and flush etc. For part .683 (brickmould) it does not matter

        Dim sFrameDepth As Single = 0.0!
        If windowset.Windows.Count <= 0 Then Return sFrameDepth
        Dim sSeriesname As String = windowset.Windows(0).SeriesName
        Dim bIsCladPro As Boolean = BB_ReturnIsCladPro(windowset)
        ' The model is read for every series but is used only by Ultra casements.
        Dim sModel As String = GetQuestionCurrentBackEndValue(windowset.Windows(0), "Unit", "Model", True, "")
        Select Case sSeriesname

            Case "Heritage Series"
                If windowset.BaseProductType.ToString.Contains("Casement") Then
                    'Casements
                    If bIsCladPro = True Then
                        sFrameDepth = 3.75!
                    Else
                        sFrameDepth = 3.5!
                    End If
                Else
                    'Single Hung
                    If bIsCladPro = True Then
                        sFrameDepth = 5.875
                    Else
                        sFrameDepth = 4.5625
                    End If

                End If
            Case "Classic Series"
                If windowset.BaseProductType.ToString.Contains("Casement") Then
                    'Casements
                    sFrameDepth = 3.75!
                Else
                    'Single Hung
                    sFrameDepth = 5.875
                End If
            Case "Ultra Series"
                ' Ultra casement models whose code contains "EP" or "XL" get the deeper 4.555
                ' frame; other models get 4.055.
                If windowset.BaseProductType.ToString.Contains("Casement") Then
                    'Casements
                    If sModel.Contains("EP") Or sModel.Contains("XL") Then
                        sFrameDepth = 4.555
                    Else
                        sFrameDepth = 4.055
                    End If

                Else
                    'Single Hung
                    sFrameDepth = 5.875
                End If
            Case "Latitude Series"
                If windowset.BaseProductType.ToString.Contains("Casement") Then
                    'Casements
                    sFrameDepth = 3.25
                Else
                    'Single Hung
                    sFrameDepth = 3.25
                End If

        End Select


        Return sFrameDepth
    End Function

    ''' <summary>
    ''' A windowset counts as clad only when its first window answers "Yes" to the Unit clad profile
    ''' question; an empty windowset is not clad.
    ''' </summary>
    Public Shared Function BB_ReturnIsCladPro(ByRef windowset As AWindowset) As Boolean
        If windowset.Windows.Count > 0 Then
            If GetQuestionCurrentBackEndValue(windowset.Windows(0), "Unit", "Clad Profile", True, "") = "Yes" Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' True only when the first window's wrapping answers "Walk Out" for head and seat board; no
    ''' windows or no wrapping gives False.
    ''' </summary>
    Public Shared Function BB_ReturnIsWalkOut(ByRef windowset As AWindowset) As Boolean
        Dim oWrapping As AVSAWrapping

        If windowset.Windows.Count <= 0 Then Return False

        oWrapping = windowset.Windows(0).ParentWrapping
        If oWrapping Is Nothing = False Then
            If GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Head and Seat Board", True, "") = "Walk Out" Then Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Bow uses its window count across, a circle always counts 3 sides, and other configurations
    ''' return 0.
    ''' </summary>
    Public Shared Function BB_ReturnNumberOfSides(ByRef windowset As AWindowset) As Single
        Dim iCount As Integer = 0
        Select Case windowset.ProductConfiguration
            Case ProductConfigurations.Bow    '"Bow"
                iCount = windowset.NumberWide
            Case ProductConfigurations.Circle 'Present Name "Circle"
                iCount = 3
            Case Else
        End Select

        Return iCount
    End Function
    ''' <summary>
    ''' Outside frames are treated as touching only for bow windowsets in series 28 or 29 whose
    ''' deflection angle is 16 degrees or less.
    ''' </summary>
    Public Shared Function BB_DoOutsideFramesTouch(ByRef windowset As AWindowset) As Boolean
        If windowset Is Nothing = False AndAlso BB_IsBow(windowset) Then
            Select Case windowset.SeriesID
                Case 28, 29  'Heritage 5000
                    Dim sAxD As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
                    If sAxD <= 16 Then Return True
            End Select
        End If
        Return False
    End Function
    ''' <summary>
    ''' A windowset is a bow when its first window is; a missing or empty windowset is not.
    ''' </summary>
    Public Shared Function BB_IsBow(ByVal windowset As AWindowset)
        If IsNothing(windowset) = False Then
            If windowset.Windows.Count > 0 Then Return BB_IsBow(windowset.Windows(0))
        End If
        Return False
    End Function
    Public Shared Function BB_IsBow(ByVal window As AWindow)
        If IsNothing(window) = False Then
            Return (window.ProductConfiguration = ProductConfigurations.Bow)
        End If
        Return False
    End Function
#End Region

#Region "/////BOM Functions/////"
    ''' <summary>
    ''' Builds a part description as space-separated words: primary description, orientation words,
    ''' species and finish color. Empty or "-" values are skipped. For "Jamb Extension", "Pine",
    ''' "White" and "LeftSide", the result is "Jamb Extension Left Side Pine White".
    ''' </summary>
    Public Shared Function BOM_CreatePartDescription(ByVal strPrimaryDescription As String, Optional ByVal strMaterialSpecies As String = "", Optional ByVal strFinishColor As String = "", Optional ByVal strSegOrientation As String = "", Optional ByVal bSegAsTopBottom As Boolean = False) As String
        Dim strDesc As String = ""

        If (strPrimaryDescription <> "" And strPrimaryDescription <> "-") Then
            If strDesc <> "" Then
                strDesc += " "
            End If
            strDesc += strPrimaryDescription
        End If

        'which side only our parts where in. Just using the Orientation pointing left, right, headers and seats
        If (strSegOrientation <> "" And strSegOrientation <> "-") Then
            Dim strSegDesc As String = ""
            Dim sTopBotSector As String = strSegOrientation
            Dim sLeftRightSector As String = ""

            ' Head and Sill become Top and Bottom only when the top/bottom style is requested;
            ' LeftSide and RightSide always become Left and Right. Any other orientation text is
            ' used as it stands.
            Select Case strSegOrientation
                Case "Head"
                    If bSegAsTopBottom = True Then sTopBotSector = "Top"
                Case "Sill"
                    If bSegAsTopBottom = True Then sTopBotSector = "Bottom"
                Case "LeftSide"
                    sTopBotSector = "Left"
                Case "RightSide"
                    sTopBotSector = "Right"
            End Select
            ' "Side" is appended only in the non top/bottom style, so top/bottom style with
            ' LeftSide gives just "Left".
            If bSegAsTopBottom = False And strSegOrientation.Contains("Side") Then sLeftRightSector = "Side"
            If sTopBotSector <> "" Then
                ' A word already in the primary description, as a case-sensitive substring, is not
                ' repeated; a "Sidelite" description suppresses "Side".
                If strPrimaryDescription.Contains(sTopBotSector) = False Then
                    strSegDesc = sTopBotSector
                End If
            End If
            If sLeftRightSector <> "" Then
                If strPrimaryDescription.Contains(sLeftRightSector) = False Then
                    If strSegDesc <> "" Then strSegDesc += " "
                    strSegDesc += sLeftRightSector
                End If
            End If
            ' Top/bottom style puts orientation first ("Top Jamb Extension"); otherwise it follows
            ' the primary description.
            If strSegDesc <> "" Then
                If bSegAsTopBottom = True Then
                    If strDesc <> "" Then strDesc = " " + strDesc
                    strDesc = strSegDesc + strDesc
                Else
                    If strDesc <> "" Then strDesc += " "
                    strDesc += strSegDesc
                End If

            End If
        End If
        ' Species and color are appended after orientation in both styles, with a space only when
        ' text already exists.
        If (strMaterialSpecies <> "" And strMaterialSpecies <> "-") Then
            If strDesc <> "" Then
                strDesc += " "
            End If
            strDesc += strMaterialSpecies
        End If
        If (strFinishColor <> "" And strFinishColor <> "-") Then
            If strDesc <> "" Then
                strDesc += " "
            End If
            strDesc += strFinishColor
        End If

        ' All inputs empty or "-" give an empty string.
        Return strDesc
    End Function

#End Region

End Class
