' Prices one configured unit in three independent parts: labor, glass and finish material. Each
' function gets a price book ID from a library object and reads configurator answers with
' GetQuestionCurrentBackEndValue. It classifies the unit with the CC_Is* predicates and combines
' LookupPricingAttr values from numbered tables with multipliers from table "1667". Each result is
' rounded to one decimal with RoundDirection.Nearest, and a rounded zero is replaced by 999998
' under each function's own conditions. The functions share no fields. Glass and finish read
' answers from the topmost parent window, while labor reads them from the window it is given.
Imports System.Math

Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports TormeVex.GeneralExtensions
Imports TormeVex.GeneralMath
Imports TormeVex.GeneralDataType
Imports TormeVex.FormattingHelpers
Imports ZALDETIA.DataAccessInterface

Partial Public Class [TaldaNix_2021]
    Inherits VSAPKLibrary

#Region " rr "

#Region " LBR "
    ''' <summary>
    ''' Labor is Labor Rate × the table "1662" bundle × Labor Cost Multiplier, plus any
    ''' raised-profile add-on × the same multiplier. The bundle is keyed by a type string, a finish
    ''' category and a shape, all derived below from the unit flags and finish answers.
    ''' </summary>
    Private Function VivanteLabor(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        'determine type
        Dim nPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        ' oSU is only an alias for oWindow here; unlike the other two functions it is not walked
        ' up the ParentWindow chain.
        Dim oSU As Window = oWindow

        Dim bIsAllStat As Boolean
        Dim bIsCasement As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsFrenchCasement As Boolean

        Dim bIsCompleteUnit As Boolean
        Dim bIsOtherShape As Boolean

        Dim bIsRectangle As Boolean
        Dim bIsVivanteDirectSet As Boolean

        'JambDepth
        Dim fJambDepth As Single = 0

        'INITIALIZE VARIABLES
        Dim fLaborOpts As Single = 0

        Dim fBaseRawLaborBundle As Single = 0
        Dim fLaborCostMultiplier As Single = 0
        Dim fLaborRate As Single = 0
        Dim fBaseLaborCharge As Single = 0

        Dim sTYPE As String = ""
        Dim sSHAPE As String = ""
        Dim sLOOKUPFINISH As String = ""

        'GET CONSTANTS LOOKUPS
        fLaborCostMultiplier = oSU.LookupPricingAttr("Labor Cost Multiplier", "1667", "-", "-", nPriceBookID)

        'GATHER FINISHING SELECTIONS -- DON'T REARRANGE THESE??

        Dim ExteriorFinishType As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Exterior Finish Type", True, "")
        Dim ExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim ExteriorSashFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        Dim InteriorFinishType As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Interior Finish Type", True, "")
        Dim InteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Interior Frame Finish", True, "")
        Dim InteriorSashFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Interior Sash Finish", True, "")
        Dim sUnitHinging As String = GetQuestionCurrentBackEndValue(oSU, "Unit", "Hinging", True, "")
        Dim sFrameType As String = GetQuestionCurrentBackEndValue(oSU, "Unit", "Frame Type", True, "")
        Dim sScreen As String = GetQuestionCurrentBackEndValue(oSU, "Hardware-Accessories", "Screen", True, "")
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(oSU, "Unit", "Unit Type", True, "")
        Dim sDoorSash As String = GetQuestionCurrentBackEndValue(oSU, "Unit", "Panel Style", True, "")
        Dim sDoorProfile As String = GetQuestionCurrentBackEndValue(oSU, "Unit", "Panel Profile", True, "")
        ' Jamb depth comes from the wrapping of the first window in the parent common, not from
        ' this unit, so ParentCommon.Windows must have at least one entry.
        Dim sJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")

        'TYPE - CHECK VARIOUS CONDITIONS

        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        ' These predicates are evaluated independently, so several can be True at once; the
        ' If/ElseIf chain further down decides which one sets the type.
        bIsCasement = CC_IsCasement(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)

        'SHAPE - CHECK VARIOUS CONDITIONS

        bIsVivanteDirectSet = CC_IsVivanteDirectSet(oWindow)

        bIsRectangle = CC_IsRectangle(oWindow)
        bIsAllStat = CC_IsAllStat(oWindow)

        bIsCompleteUnit = CC_IsCompleteUnit(oWindow)
        bIsOtherShape = CC_IsOtherShape(oWindow)

        'HALT IF OTHER SHAPE
        If bIsOtherShape Then
            ' An other-shape unit returns 0 before any pricing lookup, so it never receives the
            ' 999998 value used below.
            Return 0
        End If

        'GET JAMB DEPTH        
        fJambDepth = 0
        ' An empty answer leaves the depth at 0, and Frac2Num is only called on a non-empty
        ' string.
        If sJambDepth <> "" Then
            fJambDepth = CommonConstants.Frac2Num(sJambDepth)
        End If

        'handle factors
        Dim iNumDPs As Single
        ' The panel count stays 0 when there is no parent windowset or no "Number of Panels Wide"
        ' question, so the two-wide door type needs that question to exist and equal 2.
        If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            iNumDPs = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'for non direct set casements
        If bIsVivanteDirectSet = False Then
            'do not sub empty
            If ExteriorFrameFinish = "" Then
                ' For units that are not direct set, an empty frame finish copies the sash finish
                ' and vice versa, so one answered side drives both; if both are empty, both stay
                ' empty.
                ExteriorFrameFinish = ExteriorSashFinish
            End If

            If ExteriorSashFinish = "" Then
                ExteriorSashFinish = ExteriorFrameFinish
            End If

            If InteriorFrameFinish = "" Then
                InteriorFrameFinish = InteriorSashFinish
            End If

            If InteriorSashFinish = "" Then
                InteriorSashFinish = InteriorFrameFinish
            End If

        End If

        'TYPE
        If bIsCasement = True Then
            ' Precedence runs casement, casement-awning picture, casement-awning transom, direct
            ' set, French casement, two-wide door, then door; a unit that is both casement and
            ' direct set gets "Casement". If no flag is set, sTYPE stays "" and that empty string
            ' becomes the lookup key.
            sTYPE = "Casement"
        ElseIf bIsCasementAwningPicture = True Then
            sTYPE = "Casement"
        ElseIf bIsCasementAwningTransom = True Then
            sTYPE = "Casement"
        ElseIf bIsVivanteDirectSet = True Then
            sTYPE = "Direct Set"
        ElseIf bIsFrenchCasement = True Then
            sTYPE = "French Casement"
        ElseIf bIsExteriorDoor And iNumDPs = 2 Then
            sTYPE = "Outswing Door 2 Wide"
        ElseIf bIsExteriorDoor Then
            sTYPE = "Outswing Door"
        End If

        'GET LOOKUP VALUES

        'SHAPE
        If bIsRectangle = True Then
            ' Any non-rectangle reaching this point uses "Shape", because other shapes have
            ' already returned.
            sSHAPE = "Rectangle"
        Else
            sSHAPE = "Shape"
        End If

        'FINISH

        'ALL THE SAME
        If InteriorFrameFinish = "Unfinished" And InteriorSashFinish = "Unfinished" And ExteriorFrameFinish = "Unfinished" And ExteriorSashFinish = "Unfinished" Then
            ' The finish rules below are separate Ifs, so each match overwrites the last and the
            ' final matching rule wins; if none match, the key stays "". Example: all four
            ' "Primed" matches Prime Both Sides, then Prime 1 Side, then the all-same rule, ending
            ' as "Ext/Int Finish Same Finish". All four "Unfinished" likewise ends as Same Finish.
            sLOOKUPFINISH = "Unfinished"
        End If

        'Prime Both Sides
        If InteriorFrameFinish = "Primed" And InteriorSashFinish = "Primed" And ExteriorFrameFinish = "Primed" And ExteriorSashFinish = "Primed" Then
            sLOOKUPFINISH = "Prime Both Sides"
        End If

        'Prime 1 Side
        If ExteriorFrameFinish = "Primed" And ExteriorSashFinish = "Primed" Then
            ' Only the exterior is tested here, so later rules usually override this. Example:
            ' exterior Primed with interior Unfinished on both parts is set here, then becomes
            ' "Ext/Int Finish Differing Finishes" at the exterior-primed rule.
            sLOOKUPFINISH = "Prime 1 Side"
        End If

        'Ext finish only   
        If ExteriorFrameFinish = "Stain with Clear Top Coat" Or ExteriorSashFinish = "Stain with Clear Top Coat" Or ExteriorFrameFinish = "Painted" Or ExteriorSashFinish = "Painted" Then
            ' Unlike the other rules, one exterior part being stained or painted is enough.
            ' Example: exterior Painted on both parts and interior Painted on both parts is set
            ' here, then the all-same rule replaces it.
            sLOOKUPFINISH = "Ext Finish Only"
        End If

        'Interior/Exterior all the same
        If ExteriorFrameFinish = ExteriorSashFinish And InteriorFrameFinish = InteriorSashFinish And ExteriorFrameFinish = InteriorFrameFinish And ExteriorSashFinish = InteriorSashFinish And ExteriorFrameFinish = InteriorFrameFinish And ExteriorSashFinish = InteriorSashFinish Then
            sLOOKUPFINISH = "Ext/Int Finish Same Finish"
        End If

        'Exterior same finish, interior different finishes or unfinished
        If ExteriorFrameFinish <> ExteriorSashFinish And InteriorFrameFinish <> InteriorSashFinish Then
            ' This matches only when frame and sash differ on both the exterior and the interior;
            ' a mismatch on one side alone does not match.
            sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
        End If

        'Exterior unfinished, interior different except primed, painted, or stained w/ top coat
        If ExteriorFrameFinish = "Unfinished" And ExteriorSashFinish = "Unfinished" And ((InteriorFrameFinish = "Primed" And InteriorSashFinish = "Primed") Or (InteriorFrameFinish = "Stain with Clear Top Coat" And InteriorSashFinish = "Stain with Clear Top Coat") Or (InteriorFrameFinish = "Painted" And InteriorSashFinish = "Painted")) Then
            sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
        End If

        'Exterior primed, interior different except unfinished, painted, or stained w/ top coat
        If ExteriorFrameFinish = "Primed" And ExteriorSashFinish = "Primed" And ((InteriorFrameFinish = "Unfinished" And InteriorSashFinish = "Unfinished") Or (InteriorFrameFinish = "Stain with Clear Top Coat" And InteriorSashFinish = "Stain with Clear Top Coat") Or (InteriorFrameFinish = "Painted" And InteriorSashFinish = "Painted")) Then
            sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
        End If

        'Exterior painted, interior different except unfinished, primed, or stained w/top coat
        If ExteriorFrameFinish = "Painted" And ExteriorSashFinish = "Painted" And ((InteriorFrameFinish = "Unfinished" And InteriorSashFinish = "Unfinished") Or (InteriorFrameFinish = "Primed" And InteriorSashFinish = "Primed") Or (InteriorFrameFinish = "Stain with Clear Top Coat" And InteriorSashFinish = "Stain with Clear Top Coat")) Then
            sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
        End If

        'Exterior stained w/top coat, interior differnet except unfinished, primed, or painted
        If ExteriorFrameFinish = "Stain with Clear Top Coat" And ExteriorSashFinish = "Stain with Clear Top Coat" And ((InteriorFrameFinish = "Unfinished" And InteriorSashFinish = "Unfinished") Or (InteriorFrameFinish = "Primed" And InteriorSashFinish = "Primed") Or (InteriorFrameFinish = "Painted" And InteriorSashFinish = "Painted")) Then
            sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
        End If

        'special case: direct set casements second pass
        If bIsVivanteDirectSet Or sUnitType = "Frame Only" Then

            ' Direct-set and "Frame Only" units get a second pass that compares frame finishes
            ' only. Any rule that matches here replaces the first-pass result. Example: exterior
            ' frame Painted and interior frame Primed becomes "Ext Finish Only", then "Ext/Int
            ' Finish Differing Finishes".
            If InteriorFrameFinish = "Unfinished" And ExteriorFrameFinish = "Unfinished" Then
                sLOOKUPFINISH = "Unfinished"
            End If

            If InteriorFrameFinish = "Primed" And ExteriorFrameFinish = "Primed" Then
                sLOOKUPFINISH = "Prime Both Sides"
            End If

            'Interior/Exterior same finish
            If InteriorFrameFinish = "Stain with Clear Top Coat" And ExteriorFrameFinish = "Stain with Clear Top Coat" Or InteriorFrameFinish = "Painted" And ExteriorFrameFinish = "Painted" Then
                ' And binds tighter than Or in VB, so this reads as (both stained) Or (both
                ' painted).
                sLOOKUPFINISH = "Ext/Int Finish Same Finish"
            End If

            'Exterior same finish, interior different primed, stained w/top coat or painted
            If ExteriorFrameFinish = "Stain with Clear Top Coat" Or ExteriorFrameFinish = "Painted" Then
                sLOOKUPFINISH = "Ext Finish Only"
            End If

            If ExteriorFrameFinish <> InteriorFrameFinish Then
                sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
            End If

        End If

        ' "Sash Only" applies the same idea to the sash finishes. Because it runs after the frame
        ' pass, it wins if a direct-set unit also has this unit type.
        If sUnitType = "Sash Only" Then

            If InteriorSashFinish = "Primed" And ExteriorSashFinish = "Primed" Then
                sLOOKUPFINISH = "Prime Both Sides"
            End If

            ' As above, And binds before Or: (both stained) Or (both painted).
            If InteriorSashFinish = "Stain with Clear Top Coat" And ExteriorSashFinish = "Stain with Clear Top Coat" Or InteriorSashFinish = "Painted" And ExteriorSashFinish = "Painted" Then
                sLOOKUPFINISH = "Ext/Int Finish Same Finish"
            End If

            If ExteriorSashFinish = "Stain with Clear Top Coat" Or ExteriorSashFinish = "Painted" Then
                sLOOKUPFINISH = "Ext Finish Only"
            End If

            If ExteriorSashFinish <> InteriorSashFinish Then
                sLOOKUPFINISH = "Ext/Int Finish Differing Finishes"
            End If

        End If

        'LABOR RATE
        Dim fBasicAddSM As Single = 0
        Dim fBasicAddHours As Single = 0

        ' A panel profile containing "Raised" adds LaborRate × RectHours from table "1675", with
        ' the product stored back in fBasicAddHours. Example: rate 50 and 0.5 hours give 25.
        ' Contains is case-sensitive, and an empty profile adds nothing.
        If bIsRectangle = True And sDoorProfile.Contains("Raised") Then
            fBasicAddSM = oSU.LookupPricingAttr("LaborRate", "1675", "-", "-", nPriceBookID)
            fBasicAddHours = oSU.LookupPricingAttr("RectHours", "1675", "-", "-", nPriceBookID)

            fBasicAddHours = fBasicAddSM * fBasicAddHours
        End If

        ' Not has lower precedence than = in VB, so this is Not (bIsRectangle = True), which makes
        ' it exactly the non-rectangle counterpart of the block above.
        If Not bIsRectangle = True And sDoorProfile.Contains("Raised") Then
            fBasicAddSM = oSU.LookupPricingAttr("LaborRate", "1675", "-", "-", nPriceBookID)
            fBasicAddHours = oSU.LookupPricingAttr("ShapedHours", "1675", "-", "-", nPriceBookID)

            fBasicAddHours = fBasicAddSM * fBasicAddHours
        End If

        fLaborRate = oSU.LookupPricingAttr("Labor Rate", "1662", "-", "-", nPriceBookID)
        ' The bundle is looked up by type name in table "1662", with the finish category and shape
        ' as the two extra keys.
        fBaseRawLaborBundle = oSU.LookupPricingAttr(sTYPE, "1662", sLOOKUPFINISH, sSHAPE, nPriceBookID)

        'START OF WINDPW
        fLaborOpts = fBaseLaborCharge + (fLaborRate * fBaseRawLaborBundle * fLaborCostMultiplier) + (fBasicAddHours * fLaborCostMultiplier)
        ' fBaseLaborCharge is still 0 at this point. Example: rate 40, bundle 2, multiplier 1.1
        ' and add-on 25 give 88 + 27.5 = 115.5, which stays 115.5 after rounding to one decimal.
        fLaborOpts = SharedLibrary.MathHelpers.Round(fLaborOpts, 1, RoundDirection.Nearest)

        'chekc for zero
        If fLaborOpts = 0 Then
            ' The zero check follows rounding, so any total below 0.05 is also returned as 999998.
            fLaborOpts = 999998
        End If

        Return fLaborOpts

    End Function
#End Region

#Region " MAT "
#End Region


#Region " FGL "
    ''' <summary>
    ''' Glass price is the cost per square foot from the "CalculateGenericGlassCost" custom value ×
    ''' Glass Cost Multiplier × Purchasing Multiplier, all from the topmost unit's price book.
    ''' </summary>
    Private Function VivanteGlassPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single
        Dim oSU As Window = oGlassSU

        ' The loop climbs to the topmost window; its answers and price book are used, while the
        ' original glass window is still passed to the custom cost calculation.
        While oSU.ParentWindow IsNot Nothing
            oSU = oSU.ParentWindow
        End While

        ' Set lookup Book to correct price book
        Dim nPriceBookID As Integer = GetPriceBookID(oSU.LibraryObject)

        Dim GlassProductCode As String = GetQuestionCurrentBackEndValue(oSU, "Glass", "Glass", True, "")
        If GlassProductCode = "No Glass" Then
            ' Exit Function returns the default Single value 0, so "No Glass" yields 0 rather than
            ' 999998.
            Exit Function
        End If

        Dim bIsLooseFrame As Boolean
        Dim bIsOtherShape As Boolean

        'check shapes that follow different rules
        bIsLooseFrame = CC_IsLooseFrame(oSU)
        bIsOtherShape = CC_IsOtherShape(oSU)
        ' Loose frames and other shapes return 0 before any cost lookup.
        If bIsLooseFrame Or bIsOtherShape Then
            Return 0
        End If

        Dim fCostGlassPerSF As Single
        Dim fOptionalGlassCostOperand As Single
        Dim fOptionalGlassPrice As Single
        Dim fPurchasingMultiplier As Single

        'GET COST
        fCostGlassPerSF = CSSharedFunctions.CustomValue("CalculateGenericGlassCost", oSU.ParentCommon, oGlassSU)
        fOptionalGlassCostOperand = oSU.LookupPricingAttr("Glass Cost Multiplier", "1667", "-", "-", nPriceBookID)
        fPurchasingMultiplier = oSU.LookupPricingAttr("Purchasing Multiplier", "1667", "-", "-", nPriceBookID)
        ' Example: 12.5 per square foot × 1.2 × 1.1 = 16.5.
        fOptionalGlassPrice = (fCostGlassPerSF * fOptionalGlassCostOperand) * fPurchasingMultiplier

        'rounding
        fOptionalGlassPrice = SharedLibrary.MathHelpers.Round(fOptionalGlassPrice, 1, RoundDirection.Nearest)

        'PART ERROR CHECKING
        If fOptionalGlassPrice = 0 Then
            ' Only a priced result that rounds to 0 becomes 999998; the early exits above already
            ' returned 0.
            fOptionalGlassPrice = 999998
        End If
        Return fOptionalGlassPrice
    End Function
#End Region

#Region " FIN "

    ''' <summary>
    ''' Finish material is summed over four surfaces: exterior frame, exterior sash, interior frame
    ''' and interior sash. Each term is linear feet × a per-type factor from "1666" × a per-finish
    ''' factor from "1665" × Finish Material Cost Multiplier. Surfaces that are "Unfinished" or
    ''' empty add nothing.
    ''' </summary>
    Private Function VivanteFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim nPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim bIsCasement As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsFrenchCasement As Boolean

        Dim bIsVivanteDirectSet As Boolean

        Dim fFinMatPrice As Single = 0
        Dim fFrameLFT As Single = 0
        Dim fFrameSFT As Single = 0
        Dim fFrmSashSFT As Single = 0

        Dim fFrmSashSqrFt As Single = 0

        'INITIALIZE VARIABLES
        Dim fFrmSqFt As Single = 0
        Dim fFinMat As Single = 0

        Dim sTSPerimLFT As String = ""
        Dim sBRPerimLFT As String = ""

        Dim oSU As Window = oWindow
        ' Width and height are divided by 12 to give feet. Example with 36 × 60: PerimeterLFT =
        ' 16, SDPerimeterLFT = (18 + 60) × 4 / 12 = 26, FRAMEPerimeterLFT = (36 + 120) / 12 = 13,
        ' SRFrmPerimLFT = 3.
        Dim PerimeterLFT As Single = (oWindow.Width + oWindow.Height) * 2 / 12
        ' This is twice the perimeter of a half-width panel, and it is used only for French
        ' casement exterior sash.
        Dim SDPerimeterLFT As Single = (oWindow.Width / 2 + (oWindow.Height)) * 2 * 2 / 12
        ' This covers width plus two heights, a three-sided run used for door frames.
        Dim FRAMEPerimeterLFT As Single = (oWindow.Width + oWindow.Height * 2) / 12
        Dim SRFrmPerimLFT As Single = (oWindow.Width) / 12
        Dim oParent As AVSAWrapping

        ' Finish answers and lookups use the topmost window, while dimensions, sub-units and the
        ' unit predicates use oWindow, and the price book ID comes from oWindow's library object.
        While oSU.ParentWindow IsNot Nothing
            oSU = oSU.ParentWindow
        End While
        oParent = oSU.ParentWrapping
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)

        bIsVivanteDirectSet = CC_IsVivanteDirectSet(oWindow)

        '-GET COMMON LIBRARY DATA-
        Dim ExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim ExteriorSashFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        Dim InteriorFrameFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Interior Frame Finish", True, "")
        Dim InteriorSashFinish As String = GetQuestionCurrentBackEndValue(oSU, "Species-Finish-Color", "Interior Sash Finish", True, "")
        '-LOOKUP VARIABLES-
        Dim sLOOKUPTYPE As String = ""

        'TYPE
        If bIsFrenchCasement Or bIsCasement Or bIsCasementAwningPicture Or bIsCasementAwningTransom Then
            ' French casement is grouped with casement here, unlike in labor. With no matching
            ' flag, sLOOKUPTYPE stays "", which is not "Door", so the window branches run with an
            ' empty type prefix in the lookup keys.
            sLOOKUPTYPE = "Casement"
        ElseIf bIsVivanteDirectSet = True Then
            sLOOKUPTYPE = "Direct Set"
        ElseIf bIsExteriorDoor Then
            sLOOKUPTYPE = "Door"
        End If

        '-GET MULTIPLIERS              
        fFinMat = oSU.LookupPricingAttr("Finish Material Cost Multiplier", "1667", "-", "-", nPriceBookID)

        'INITIAL CALCS
        If ExteriorFrameFinish <> "Unfinished" And ExteriorFrameFinish <> "" Then
            ' Windows price the exterior frame over the full perimeter; doors use the three-sided
            ' frame run with the "FrameHJ" factor.
            If sLOOKUPTYPE <> "Door" Then
                'WINDOW
                fFrmSqFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " Frame - Exterior", "1666", "-", "-", nPriceBookID)
                fFrameLFT = oSU.LookupPricingAttr(ExteriorFrameFinish, "1665", "-", "-", nPriceBookID)

                ' Example: 16 ft × 0.5 × 2 × 1.1 = 17.6.
                fFinMatPrice = fFinMatPrice + PerimeterLFT * fFrmSqFt * fFrameLFT * fFinMat
            Else
                'DOOR
                fFrameLFT = oSU.LookupPricingAttr(ExteriorFrameFinish, "1665", "-", "-", nPriceBookID)

                fFrmSqFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " FrameHJ - Exterior", "1666", "-", "-", nPriceBookID)
                fFinMatPrice = fFinMatPrice + FRAMEPerimeterLFT * fFrmSqFt * fFrameLFT * fFinMat
            End If
        End If


        If ExteriorSashFinish <> "Unfinished" And ExteriorSashFinish <> "" Then
            If sLOOKUPTYPE <> "Door" Then
                'WINDOW
                fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " Sash - Exterior", "1666", "-", "-", nPriceBookID)
                fFrmSashSFT = oSU.LookupPricingAttr(ExteriorSashFinish, "1665", "-", "-", nPriceBookID)
                ' For French casements the half-width term is added on top of the full-perimeter
                ' term below, not instead of it.
                If bIsFrenchCasement Then
                    fFinMatPrice = fFinMatPrice + SDPerimeterLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
                End If
                fFinMatPrice = fFinMatPrice + PerimeterLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
            Else
                'DOOR - BUT CUZ 1 perimeter is the frame perimeter, and 1 perimeter is for number of slab panels, this has to loop multipying sashTS and sashBR
                For Each oSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.eSLAB_DOOR_PANEL)
                    Dim fFrmPerimLFT As Single = (oSubUnit.Width + oSubUnit.Height * 2) / 12
                    Dim fFrmPerimWidthLFT As Single = (oSubUnit.Width) / 12
                    'FRAME + SASH
                    fFrmSashSFT = oSU.LookupPricingAttr(ExteriorSashFinish, "1665", "-", "-", nPriceBookID)
                    'FRAMEHJ
                    fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " SashTS - Exterior", "1666", "-", "-", nPriceBookID)
                    fFinMatPrice = fFinMatPrice + fFrmPerimLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
                    'FRAMES
                    fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " SashBR - Exterior", "1666", "-", "-", nPriceBookID)
                    fFinMatPrice = fFinMatPrice + fFrmPerimWidthLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
                Next
            End If
        End If

        ' The interior frame follows the exterior pattern, except that the door branch also adds
        ' the width run priced with the "FrameS" factor.
        If InteriorFrameFinish <> "Unfinished" And InteriorFrameFinish <> "" Then
            If sLOOKUPTYPE <> "Door" Then
                'WINDOW
                fFrmSqFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " Frame - Interior", "1666", "-", "-", nPriceBookID)
                fFrameLFT = oSU.LookupPricingAttr(InteriorFrameFinish, "1665", "-", "-", nPriceBookID)
                fFinMatPrice = fFinMatPrice + PerimeterLFT * fFrmSqFt * fFrameLFT * fFinMat
            Else
                'DOOR
                fFrameLFT = oSU.LookupPricingAttr(InteriorFrameFinish, "1665", "-", "-", nPriceBookID)
                fFrmSqFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " FrameHJ - Interior", "1666", "-", "-", nPriceBookID)
                fFrameSFT = oSU.LookupPricingAttr(sLOOKUPTYPE + " FrameS - Interior", "1666", "-", "-", nPriceBookID)
                ' The door interior frame is priced over the frame perimeter with the FrameHJ factor,
                ' plus the width run with the FrameS factor.
                fFinMatPrice = fFinMatPrice + (FRAMEPerimeterLFT * fFrmSqFt + SRFrmPerimLFT * fFrameSFT) * fFrameLFT * fFinMat
            End If
        End If

        If InteriorSashFinish <> "Unfinished" And InteriorSashFinish <> "" Then
            If sLOOKUPTYPE <> "Door" Then
                'WINDOW
                fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " Sash - Interior", "1666", "-", "-", nPriceBookID)
                fFrmSashSFT = oSU.LookupPricingAttr(InteriorSashFinish, "1665", "-", "-", nPriceBookID)
                fFinMatPrice = fFinMatPrice + PerimeterLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
            Else
                'DOOR - BUT CUZ 1 perimeter is the frame perimeter, and 1 perimeter is for number of slab panels, this has to loop multipying sashTS and sashBR
                For Each oSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.eSLAB_DOOR_PANEL)
                    Dim fFrmPerimLFT As Single = (oSubUnit.Width + oSubUnit.Height * 2) / 12
                    Dim fFrmPerimWidthLFT As Single = (oSubUnit.Width) / 12
                    'FRAME + SASH
                    fFrmSashSFT = oSU.LookupPricingAttr(InteriorSashFinish, "1665", "-", "-", nPriceBookID)
                    'FRAMEHJ
                    fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE & " SashTS - Interior", "1666", "-", "-", nPriceBookID)
                    fFinMatPrice = fFinMatPrice + fFrmPerimLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
                    'FRAMES
                    fFrmSashSqrFt = oSU.LookupPricingAttr(sLOOKUPTYPE + " SashBR - Interior", "1666", "-", "-", nPriceBookID)
                    fFinMatPrice = fFinMatPrice + fFrmPerimWidthLFT * fFrmSashSqrFt * fFrmSashSFT * fFinMat
                Next
            End If

        End If

        'Rounded Price
        fFinMatPrice = SharedLibrary.MathHelpers.Round(fFinMatPrice, 1, RoundDirection.Nearest)

        'Check for 0 MaT

        If fFinMatPrice = 0 And ExteriorFrameFinish <> "Unfinished" And ExteriorFrameFinish <> "" And ExteriorSashFinish <> "Unfinished" And ExteriorSashFinish <> "" And InteriorFrameFinish <> "Unfinished" And InteriorFrameFinish <> "" And InteriorSashFinish <> "Unfinished" And InteriorSashFinish <> "" Then
            ' 999998 replaces a rounded zero only when all four finishes are set and none is
            ' "Unfinished"; otherwise a zero total is returned as 0.
            fFinMatPrice = 999998
        End If

        ' The result is in currency units rounded to one decimal, or 999998 as set above.
        Return fFinMatPrice

    End Function
#End Region

#End Region


#Region " Part Handler Routines "

#End Region

End Class
