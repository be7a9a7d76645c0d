' Prices extension-jamb, kerf-jamb, exact-jamb, offset-jamb, mull-cover and casing-stop options
' for a window unit. Each one reads an answer from the unit's "Casing-Jambs-Trim" or "Unit"
' questions and looks up a rate by attribute key and price book. Some options charge a flat rate.
' Others multiply the rate by a length in feet and round the result up. Most methods first find
' the window's sub-mull group and price only its first window, returning 0 for the other windows
' and 999998 when there is no group.
Option Strict Off
Option Explicit On

Imports WeltaRia.ClassLibrary
Imports WeltaRia.Interface
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ZALDETIA.PK1016.CommonFunctions_CC
Imports ZALDETIA.PK1016.Constants

Partial Public Class Pricing_JK_2021 : Inherits VSAPKLibrary

#Region "***1302 misc***"

    ''' <summary>
    ''' Returns a charge only for a mulled window that is not itself OGEE or Beveled Direct Set and
    ''' has a direct-set neighbour on its left or right. An unpriced case returns 0, which includes
    ''' windows with no mull flag and windows of a direct-set frame type.
    ''' </summary>
    Private Function OGEEDirectSetExtensionJambPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim mSingle As Single = 0
        Dim moWindow As Window
        Dim oWindow_Right As Window
        Dim oWindow_Left As Window
        Dim FrameTypeBottom As String
        Dim FrameTypeTop As String
        Dim FrameTypeRight As String
        Dim FrameTypeLeft As String
        Dim mbool1 As Boolean = False
        Dim mbool2 As Boolean = False
        Dim mbool3 As Boolean = False
        Dim mbool4 As Boolean = False
        Dim mbool5 As Boolean

        mPrice = 0
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' FrameTypeTop first holds the window's own frame type, then is reused for the neighbours'
        ' frame types in the top-mull loop.
        FrameTypeTop = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)

        mbool5 = CC_CommonContainsMullflag(oWindow)
        If (mbool5 = False) Then
            Exit Function
        Else
            ' The neighbour scan runs only when the window's own frame type is not one of the two
            ' direct-set types. Otherwise the method returns 0.
            If (FrameTypeTop <> "OGEE Direct Set" And FrameTypeTop <> "Beveled Direct Set") Then
                ' Only the single mull exposed by TopMull is scanned, not every entry in TopMulls,
                ' and only when its MullType is non-zero. The same applies to the bottom, left and
                ' right checks below.
                If (oWindow.TopMulls.Count > 0) Then
                    If (oWindow.TopMull.MullType <> 0) Then
                        For Each o_window As Window In oWindow.TopMull.TopWindows
                            FrameTypeTop = GetQuestionCurrentBackEndValue(o_window, "Unit", "Frame Type", True)
                            If (FrameTypeTop = "OGEE Direct Set" Or FrameTypeTop = "Beveled Direct Set") Then
                                mbool1 = True
                            End If
                        Next
                    End If
                End If


                If (oWindow.BottomMulls.Count > 0) Then
                    If (oWindow.BottomMull.MullType <> 0) Then
                        For Each o_window As Window In oWindow.BottomMull.BottomWindows
                            FrameTypeBottom = GetQuestionCurrentBackEndValue(o_window, "Unit", "Frame Type", True)
                            If (FrameTypeBottom = "OGEE Direct Set" Or FrameTypeBottom = "Beveled Direct Set") Then
                                mbool4 = True
                            End If
                        Next
                    End If
                End If
                If (oWindow.LeftMulls.Count > 0) Then
                    If (oWindow.LeftMull.MullType <> 0) Then
                        For Each o_window As Window In oWindow.LeftMull.LeftWindows
                            FrameTypeLeft = GetQuestionCurrentBackEndValue(o_window, "Unit", "Frame Type", True)
                            If (FrameTypeLeft = "OGEE Direct Set" Or FrameTypeLeft = "Beveled Direct Set") Then
                                mbool2 = True
                            End If
                        Next
                    End If
                End If
                If (oWindow.RightMulls.Count > 0) Then
                    If (oWindow.RightMull.MullType <> 0) Then
                        For Each o_window As Window In oWindow.RightMull.RightWindows
                            FrameTypeRight = GetQuestionCurrentBackEndValue(o_window, "Unit", "Frame Type", True)
                            If (FrameTypeRight = "OGEE Direct Set" Or FrameTypeRight = "Beveled Direct Set") Then
                                mbool3 = True
                            End If
                        Next
                    End If
                End If

                ' The flags map to directions as mbool1 top, mbool2 left, mbool3 right and mbool4
                ' bottom. A window surrounded by direct-set units on all four sides is not
                ' charged.
                If (mbool4 = True And mbool2 = True And mbool3 = True And mbool1 = True) Then

                    Exit Function
                Else
                    ' Top or bottom direct-set neighbours alone do not trigger a charge. Only a
                    ' left or right one does.
                    If (mbool2 = True Or mbool3 = True) Then

                        mPrice = oCommon.LookupPricingAttr(mQuestionBackendValue, "492", "-", "-", mPriceBookID)
                        ' The window's full perimeter is converted from inches to feet. For
                        ' example, width 36 and height 60 give (36+60)*2/12 = 16 ft, and a rate of
                        ' 1.50 gives 24.00.
                        mSingle = (oWindow.Width + oWindow.Height) * 2 / 12 * mPrice

                        ' The charge is rounded up to the next 0.05.
                        mSingle = CSng(SharedLibrary.MathHelpers.Round(mSingle, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up))
                    End If
                End If
            End If
        End If

        Return mSingle

    End Function
    ''' <summary>
    ''' Returns a flat extension-jamb rate, and only when the jamb depth is greater than the jamb
    ''' base. The rate key depends on vinyl, sliding-door, bay, casement-bow and the "Jambs Applied"
    ''' answer.
    ''' </summary>
    Private Function ExtensionJambLooseAppliedPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim oMainUnit As Window
        Dim mPriceBookID As Integer
        Dim mPrice As Single = 0
        Dim oWID As Window
        Dim mSMG As SubMullGroup
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"

        Dim mConstant As String
        Dim bhaveradiushead As Boolean
        Dim moveoffsetexist As Boolean
        Dim mvinyl As Boolean
        Dim mforgent, mbay, mcasement, mextjamb, mslidingdoor As Boolean


        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        'issue 88
        mSMG = GetSMGFromWindow(oWindow)
        ' Only the first window of the sub-mull group carries the charge, so a group is priced
        ' once. Other members get 0, and a missing or empty group returns 999998 instead of a
        ' price.
        If Not mSMG Is Nothing AndAlso mSMG.WIDs.Count > 0 Then
            If (oWindow IsNot mSMG.WIDs(0)) Then Return 0
        Else : Return 999998
        End If

        Dim JambDepth As Single = 0
        Dim JambBase As Single = 0
        Dim mJamdepth2 As String
        Dim mJambBase2 As String
        Dim mJambsApplied As String

        ' Jamb depth and base are read from the wrapping of the first window in ParentCommon, not
        ' from this window's own wrapping.
        mJamdepth2 = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        mJambBase2 = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)

        ' An empty answer leaves the value at 0, so a missing base with any positive depth passes
        ' the depth > base test below.
        If mJamdepth2 <> "" Then
            JambDepth = CommonConstants.Frac2Num(mJamdepth2)
        End If
        If mJambBase2 <> "" Then
            JambBase = CommonConstants.Frac2Num(mJambBase2)
        End If

        If (JambDepth > JambBase) Then

            bhaveradiushead = False
            moveoffsetexist = False

            mConstant = "  "

            mvinyl = CC_IsVinyl(oWindow)
            mforgent = CC_IsForgent(oWindow)
            mbay = CC_IsBay(oWindow)
            mcasement = CC_IsCasementBow(oWindow)
            mslidingdoor = CC_IsSlidingDoor(oWindow)
            mextjamb = CC_IsComponentPartsExtensionJambs(oWindow)
            'HSR 3435
            mJambsApplied = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)

            ' With no "Jambs Applied" answer and no extension-jamb component, the method returns
            ' 0.
            If mJambsApplied = "" And mextjamb = False Then Exit Function


            ' Non-vinyl units that are not sliding doors get the "219" rate when jambs are not
            ' applied or are mixed. The next branch gives the same rate to non-vinyl units with
            ' extension-jamb components.
            If (mvinyl = False) And (mJambsApplied = "No" Or mJambsApplied = "Mixed (Apply Where Possible)") And (mslidingdoor = False) Then

                mPrice = DataAccess.LookupPricingAttr(mQuestionBackendValue, "219", "-", "-", mPriceBookID)


            ElseIf (mvinyl = False) And (mextjamb = True) And (mslidingdoor = False) Then

                mPrice = DataAccess.LookupPricingAttr(mQuestionBackendValue, "219", "-", "-", mPriceBookID)

            ElseIf (mvinyl = True) And (mJambsApplied = "Yes" Or mJambsApplied = "Mixed (Apply Where Possible)") And (mbay = False) And (mcasement = False) And (mforgent = False) Then

                ' A single radius-head or geometric window anywhere in the group switches the
                ' whole group to the "Shape" rate.
                For Each oWID In mSMG.WIDs
                    If CC_IsRadiusHead(oWID) Then bhaveradiushead = True
                Next

                For Each oWID In mSMG.WIDs
                    If (CC_IsGeometric(oWID)) Then moveoffsetexist = True
                Next

                If bhaveradiushead = True Or moveoffsetexist = True Then

                    mConstant = "Shape"

                Else

                    mConstant = "Rect"

                End If

                mPrice = DataAccess.LookupPricingAttr(mConstant, "220", "-", "-", mPriceBookID)

            End If

            ' A zero or negative lookup falls through, and the function then returns the default
            ' Single value 0.
            If (mPrice > 0) Then

                Return mPrice

            End If

        End If

    End Function
    ''' <summary>
    ''' Charges kerf jambs by length: the unit's linear footage times the "222" rate, rounded up to
    ''' 0.1.
    ''' </summary>
    Private Function KerfJambPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim mSingle As Single = 0
        Dim oMainUnit As Window
        Dim oWID As AWindow
        Dim mSMG As SubMullGroup
        Dim mHasMullFlag As Boolean
        Dim mIsDoor As Boolean
        Dim mQuestionAnswer As String

        Dim mwidth, mheight As Single
        Dim mmullwidth, mmullheight As Single

        mPrice = 0

        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        'set variables
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        'issue 88
        mSMG = GetSMGFromWindow(oWindow)

        If Not mSMG Is Nothing AndAlso mSMG.WIDs.Count > 0 Then
            If (oWindow IsNot mSMG.WIDs(0)) Then Return 0
        Else : Return 999998
        End If
        mQuestionAnswer = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Kerf Jambs", True)

        ' Under VB string comparison an empty answer also equals Nothing, so a blank answer exits
        ' with 0, just as "No" does.
        If mQuestionAnswer = Nothing Or mQuestionAnswer = "No" Then Exit Function
        mHasMullFlag = CC_SMGContainsMullflag(oWindow)
        mIsDoor = False

        ' If any window in the group is a door, the whole group is measured as a door.
        For Each oWID In mSMG.WIDs
            If (CC_IsDoor(oWID)) Then mIsDoor = True
        Next

        ' These four values come from named custom-value calculations and are all in inches. The
        ' mull-box pair is used for mulled groups and the overall pair otherwise.
        mmullwidth = 0
        'Unit Configuration custom Value id#29
        mmullwidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
        'Unit Configuration custom Value id#28
        mmullheight = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWindow)
        'Unit Configuration custom Value id#32
        mwidth = CSSharedFunctions.CustomValue("GetSMGOverallBSWidth", oCommon, oWindow)
        'Unit Configuration custom Value id#31
        mheight = CSSharedFunctions.CustomValue("GetSMGOverallBSHeight", oCommon, oWindow)

        If mHasMullFlag = True Then
            ' A non-door is charged on all four sides.
            If mIsDoor = False Then
                mSingle = (mmullwidth + mmullheight) * 2 / 12
            Else
                mSingle = (mmullwidth + (mmullheight * 2)) / 12
            End If
        ElseIf mHasMullFlag = False Then
            If mIsDoor = False Then
                mSingle = (mwidth + mheight) * 2 / 12
            Else
                mSingle = ((mheight * 2) + mwidth) / 12
            End If
        End If
        mPrice = DataAccess.LookupPricingAttr(mQuestionBackendValue, "222", "-", "-", mPriceBookID)
        mPrice = mPrice * mSingle
        ' The price is rounded up to 0.1 after the rate is multiplied by the footage. A
        ' non-positive result returns 0.
        mPrice = CSng(SharedLibrary.MathHelpers.Round(mPrice, 0.1, CommonLibrary.GeneralMath.RoundDirection.Up))

        If mPrice > 0 Then
            Return mPrice
        End If

    End Function
    ''' <summary>
    ''' Charges the flat "221" rate when "Jambs Exact" is answered "Yes". Corner sections that are
    ''' also exterior doors are excluded.
    ''' </summary>
    Private Function JambsExactPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim oMainUnit As Window
        Dim oWID As AWindow
        Dim mSMG As SubMullGroup
        Dim mQuestionAnswer As String
        Dim mCornerSec, mExtDoor As Boolean

        mPrice = 0

        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        'set variables
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        'issue 88
        mSMG = GetSMGFromWindow(oWindow)

        If Not mSMG Is Nothing AndAlso mSMG.WIDs.Count > 0 Then
            If (oWindow IsNot mSMG.WIDs(0)) Then Return 0
        Else : Return 999998
        End If
        'HSR 3540
        mQuestionAnswer = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Exact", True)

        mCornerSec = CC_IsCornerSection(oWindow)
        mExtDoor = CC_IsExteriorDoor(oWindow)

        ' A blank or missing answer counts as Nothing here and returns 0.
        If mQuestionAnswer = Nothing Then Exit Function

        ' Both conditions must hold to skip the charge. A corner section alone or an exterior door
        ' alone is still priced.
        If mCornerSec = True And mExtDoor = True Then
            Exit Function
        End If

        If mQuestionAnswer = "Yes" Then
            mPrice = DataAccess.LookupPricingAttr(mQuestionBackendValue, "221", "-", "-", mPriceBookID)
        End If

        If mPrice > 0 Then
            Return mPrice
        End If

    End Function

    ''' <summary>
    ''' Prices offset jambs in one of two ways. Forgent units with "All Sides Offset" pay a per-foot
    ''' shape or rect rate, and every other offset choice pays one flat rate.
    ''' </summary>
    Private Function OffsetJambsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim mSingle As Single = 0
        Dim oMainUnit, oWID As Window
        Dim mIsForgent, mIsRadiusHead, mIsGeometric As Boolean
        Dim hasMullFlag As Boolean
        Dim moffsetJamb As String
        Dim mSMG As SubMullGroup
        Dim moverallwidthCalc As Single

        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop
        'set variables
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        'issue 88
        mSMG = GetSMGFromWindow(oWindow)

        If Not mSMG Is Nothing AndAlso mSMG.WIDs.Count > 0 Then
            If (oWindow IsNot mSMG.WIDs(0)) Then Return 0
        Else : Return 999998
        End If
        'issue 799
        moffsetJamb = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs", True)

        ' The Forgent check is made on the top-level parent unit, not on the window passed in.
        mIsForgent = CC_IsForgent(oMainUnit)
        ' The rough-opening value from this custom calculation is multiplied by a per-foot rate
        ' below.
        moverallwidthCalc = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)

        mIsRadiusHead = False
        mIsGeometric = False
        For Each oWID In mSMG.WIDs
            If (CC_IsRadiusHead(oWID)) Then mIsRadiusHead = True
            If (CC_IsGeometric(oWID)) Then mIsGeometric = True
        Next

        ' This is a reference test, so an empty answer gets past it. It then matches neither
        ' branch and results in 0.
        If (moffsetJamb IsNot Nothing) Then
            'HSR 1683
            If (mIsForgent = True And moffsetJamb = "All Sides Offset") Then
                If (mIsRadiusHead = True Or mIsGeometric = True) Then
                    ' The rate is keyed "Shape" if any window in the group is radius-head or
                    ' geometric, and "Rect" otherwise.
                    mSingle = moverallwidthCalc * DataAccess.LookupPricingAttr("Offset Jambs", "1683", "Shape", "-", mPriceBookID)
                Else
                    mSingle = moverallwidthCalc * DataAccess.LookupPricingAttr("Offset Jambs", "1683", "Rect", "-", mPriceBookID)
                End If
                ' The per-foot total is rounded up to the next whole unit.
                mSingle = SharedLibrary.MathHelpers.Round(mSingle, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
            ElseIf moffsetJamb = "Head Only Offset" Or moffsetJamb = "Sides Only Offset" Or moffsetJamb = "All Sides Offset" Or moffsetJamb = "Sill Only Offset" Then
                mSingle = DataAccess.LookupPricingAttr("Offset Jambs 2017", "0", mQuestionBackendValue, "", mPriceBookID)
            End If
        End If

        If mSingle > 0 Then
            Return mSingle
        End If

    End Function
    ''' <summary>
    ''' Charges the "219" rate for loose mull covers unless the answer is exactly "No". Unlike the
    ''' other methods it has no sub-mull-group check, so whichever window it is called for is
    ''' priced.
    ''' </summary>
    Private Function MullCoversLoosePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim mSingle As Single
        Dim mQuestionBackendValue As String = "Yes"
        Dim oMainUnit As Window
        Dim mValueMulled As String
        Dim mask As String = "Ship Factory Mulled, Mull Covers Loose"

        mPrice = 0

        'set variables
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        mValueMulled = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", mask, True)

        ' Any answer other than "No" is priced, including an empty or missing one.
        If mValueMulled <> "No" Then
            mPrice = DataAccess.LookupPricingAttr(mQuestionBackendValue, "219", "-", "-", mPriceBookID)
        End If

        ' The looked-up rate is returned as is, without a positive-value check.
        Return mPrice

    End Function
    ''' <summary>
    ''' Charges casing stops per foot of rough opening, only for Glastra units whose "Casing Stops"
    ''' answer contains "Yes".
    ''' </summary>
    Private Function CasingStopsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim mPriceBookID As Integer
        Dim mQuestionID As String
        Dim mQuestionBackendValue As String = "Yes"
        Const mRepParam As Single = 0
        Dim mPrice As Single
        Dim mSingle As Single = 0
        Dim oMainUnit, oWID As Window
        Dim mIsForgent, mIsRadiusHead, mIsGeometric, mIsGlastra As Boolean
        Dim hasMullFlag As Boolean
        Dim mCasingStops As String
        Dim mSMG As SubMullGroup
        Dim moverallwidthCalc As Single

        oMainUnit = oWindow
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        'set variables
        mPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        'issue 88
        mSMG = GetSMGFromWindow(oWindow)

        If Not mSMG Is Nothing AndAlso mSMG.WIDs.Count > 0 Then
            If (oWindow IsNot mSMG.WIDs(0)) Then Return 0
        Else : Return 999998
        End If
        'issue 799
        mCasingStops = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing Stops", True)

        mIsForgent = CC_IsForgent(oMainUnit)
        moverallwidthCalc = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)

        mIsRadiusHead = False
        mIsGeometric = False
        mIsGlastra = False
        ' The Glastra check reads "Model" from the top-level unit, so it gives the same result on
        ' every pass of the loop. The group always has at least one window here, so the flag is
        ' always evaluated.
        For Each oWID In mSMG.WIDs
            If (CC_IsRadiusHead(oWID)) Then mIsRadiusHead = True
            If (CC_IsGeometric(oWID)) Then mIsGeometric = True
            Dim mManufacturer As String = GetQuestionCurrentBackEndValue(oMainUnit, "Unit", "Model", True)
            If (mManufacturer = "Glastra") Then mIsGlastra = True
        Next

        ' The check uses Contains, not an exact match, so any answer that includes "Yes"
        ' qualifies.
        If mIsGlastra = True And (mCasingStops IsNot Nothing AndAlso mCasingStops.Contains("Yes")) Then
            'HSR 1683
            If (mIsRadiusHead = True Or mIsGeometric = True) Then
                mSingle = moverallwidthCalc * DataAccess.LookupPricingAttr("Casing Stops", "1683", "Shape", "-", mPriceBookID)
            Else
                mSingle = moverallwidthCalc * DataAccess.LookupPricingAttr("Casing Stops", "1683", "Rect", "-", mPriceBookID)
            End If
            ' As in the offset-jamb pricing, the total is rounded up to a whole unit, and a
            ' non-positive result returns 0.
            mSingle = SharedLibrary.MathHelpers.Round(mSingle, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
        End If

        If mSingle > 0 Then
            Return mSingle
        End If

    End Function
#End Region

End Class
