' Prices casement-family windows whose width or height is off standard by evaluating a cubic in
' the sum of width and height, with coefficients read from pricing attributes keyed by the series,
' "629" and "Casement". NonStandardSizeChargeByFormula classifies the window with CC_ predicates
' and builds separate width and height polynomial subtotals for custom dimensions. It then takes
' either a flat cut-down attribute (new method) or a subtotal plus adjustment (old method),
' doubling for French casements, and returns nonzero only for complete, loose-frame or loose-sash
' units. NonStandardScreenSizeChargeByFormula evaluates the same width polynomial plus a "Screen"
' attribute and returns it rounded. Both walk to the root window first, because every attribute
' lookup and question read goes through the root.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports ZALDETIA.Contracts
Imports ZALDETIA.ParadigmF1
Imports PKEnums = ZALDETIA.Contracts.Global.Pricekey.enumPriceKey
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the non-standard size charge for a unit, or 0 when the shape is excluded, the unit
    ''' is not a casement-family type, no dimension is custom, or the unit is not a complete unit,
    ''' loose frame or loose sash.
    ''' </summary>
    Private Function NonStandardSizeChargeByFormula(ByVal ocommon As VSACommon,
                                          ByVal oWindow As ParadigmPlus.Window) As Single

        ' Flags filled from the CC_ classifiers below; the pricing branches combine them, so a
        ' unit can match several at once.
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsInsulatedGlass As Boolean
        Dim bIsFrenchCsmt As Boolean
        Dim bIsFrenchCSpricedAsCS As Boolean
        Dim bIsInswgCSpricedAsCS As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bCustomSize As Boolean
        Dim bIsFrame As Boolean
        Dim bIsSash As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCsmtProfileDoorTransom As Boolean
        Dim bIsStat As Boolean
        Dim bIsNewCsmt As Boolean
        Dim bRunNewCSBase As Boolean
        Dim bRunNewCSBaseWithOldMethod As Boolean
        Dim bIsCompleteCustomSizeUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsSUAll As Boolean
        Dim bCustomWidth As Boolean
        Dim bCustomHeight As Boolean

        Dim series As String
        Dim seriesID As String

        Dim iPriceBookID As Integer

        Dim owindowRoot As ParadigmPlus.Window
        Dim oGlassAllList As ParadigmPlus.WindowList
        Dim attrName As String
        Dim demensionType As String
        Dim pricekeyscreen As String
        Dim comparexScreen As String
        Dim comparehungHt As String
        Dim cmpframeType As String
        Dim cmpProduct As String
        Dim ScreenHingeType As String

        Dim sizeCharge As Single = 0
        Dim glassArea As Single
        Dim width1 As Single
        Dim height1 As Single
        Dim gwidth As Single
        Dim gHeight As Single
        Dim stdwidth As Single
        Dim stdheight As Single
        Dim newHeight As Single
        Dim skylightCoeff As Single
        Dim GrilleCharge As Single
        Dim screenSizeCharge As Single
        Dim dChargeUnit As Single
        Dim screenFactor As Single
        Dim adjustment2 As Single
        Dim singlecsmtcar As Single = 0
        Dim asgOrDaSub As Single = 0

        Dim sizeSubtotal As Object
        Dim widthSubtotal As Single
        Dim heightSubtotal As Single

        Dim charge1 As Single
        Dim charge2 As Single
        Dim charge3 As Single
        Dim nonStdCharge As Single
        Dim sizeSum As Single = 0
        Dim sizeFormula As Double

        Dim ScreenCharge1 As Single
        Dim ScreenCharge21 As Single
        Dim ScreenFrame1 As Single
        Dim widthSize As Single
        Dim heightSize As Single
        Dim widthAdj1 As Object
        Dim heightAdj1 As Object
        Dim ScreenSize As Single = 0
        Dim asgSubtotal As Single = 0
        Dim AwningScreenCharge As Single = 0

        width1 = 0
        height1 = 0
        GrilleCharge = 0
        charge1 = 0
        charge2 = 0
        charge3 = 0
        skylightCoeff = 0
        adjustment2 = 0
        glassArea = 0
        dChargeUnit = 0

        ' The price book ID is passed to every LookupPricingAttr call so that the coefficients
        ' come from the window's own book.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Exit Function here returns the default Single, so other shapes get a charge of 0.
        If CC_IsOtherShape(oWindow) Then
            Exit Function
        End If

        ' Climbs ParentWindow links to the top-level window, which owns the pricing attributes and
        ' the unit questions read below.
        owindowRoot = oWindow
        While owindowRoot.ParentWindow IsNot Nothing
            owindowRoot = owindowRoot.ParentWindow
        End While
        oGlassAllList = New ParadigmPlus.WindowList()

        Dim glassUnit As ParadigmPlus.Window

        ' String.Contains is case-sensitive, so only sub-unit names containing "Glass" with that
        ' exact casing are gathered.
        For Each glassUnit In owindowRoot.SubUnits
            If glassUnit.SubUnitName.Contains("Glass") Then
                oGlassAllList.Add(glassUnit)
            End If
        Next

        series = oWindow.SeriesName
        seriesID = CStr(oWindow.SeriesID)

        bIsAwning = CC_IsAwning(oWindow)
        bIsFrenchCsmt = CC_IsFrenchCasement(oWindow)
        bIsFrenchCSpricedAsCS = CC_IsFrenchCSpricedAsCS(oWindow)
        bIsInswgCSpricedAsCS = CC_IsInswgCSpricedAsCS(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bCustomSize = CC_IsCustomSizeUnit(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        bIsCasementBow = CC_IsCasementBow(oWindow)
        bIsCasementBay = CC_IsCasementBay(oWindow)
        bIsCsmtProfileDoorTransom = CC_CsmtProfileDoorTransom(oWindow)
        bIsStat = CC_IsAllStat(oWindow)
        bIsNewCsmt = CC_MultiWideCasementPricing(oWindow)
        bRunNewCSBase = CC_RunNewCSBase(oWindow)
        bRunNewCSBaseWithOldMethod = CC_RunNewCSBaseWithOldMethod(oWindow)
        bIsCompleteCustomSizeUnit = CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CC_IsLooseFrame(oWindow)
        bIsLooseSash = CC_IsLooseSash(oWindow)
        bIsSUAll = CC_IsSUAll(oWindow)

        cmpProduct = GetQuestionCurrentBackEndValue(owindowRoot, "Unit", "Hinging", True, "")
        cmpframeType = GetQuestionCurrentBackEndValue(owindowRoot, "Unit", "Frame Type", True, "")

        ScreenHingeType = GetQuestionCurrentBackEndValue(owindowRoot, "Hardware-Accessories", "Screen", True, "")
        comparexScreen = "YES"

        comparehungHt = ""
        pricekeyscreen = ""
        demensionType = ""
        attrName = ""
        nonStdCharge = 0
        ScreenCharge1 = 0
        ScreenCharge21 = 0
        gwidth = 0
        stdwidth = 0
        stdheight = 0
        gHeight = 0
        widthSize = 0
        heightSize = 0
        newHeight = 0
        bIsFrame = False
        bIsSash = False

        ' If a unit reports both loose frame and loose sash, frame wins and bIsFrame alone is set;
        ' this choice later selects the FrameWidth/FrameHeight adjustments and the frame cut-down
        ' attribute.
        If bIsLooseFrame Then
            bIsFrame = True
        ElseIf bIsLooseSash Then
            bIsSash = True
        End If

        bCustomWidth = CC_IsCustomWidthUnit(oWindow)
        bCustomHeight = CC_IsCustomHeightUnit(oWindow)
        bIsInsulatedGlass = CC_InsulatedGlassUnit(oWindow)

        ScreenFrame1 = 0
        screenFactor = 0
        screenSizeCharge = 0
        widthSubtotal = 0
        heightSubtotal = 0

        ' A door transom with a casement profile is forced through casement pricing with both
        ' dimensions treated as custom. Both polynomials then run, and either the doubled cut-down
        ' or ScreenCharge1 + adjustment2 * 2 applies.
        If bIsCsmtProfileDoorTransom Then
            bIsCasement = True
            bCustomWidth = True
            bCustomHeight = True
        End If

        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' ALL of CASEMENT(Custom Size) pricing
        ' CSMT PRICING using Csmt Formula + Nonstandard charge using Formula
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If Not bIsFrenchCSpricedAsCS And Not (bIsSash And bIsFrenchCsmt) And Not (bIsCompleteCustomSizeUnit And bIsFrenchCsmt) Then
            ' Halving the width makes a French unit priced per leaf use one leaf's width: 60 wide
            ' by 50 high gives 110 normally but 80 on this path.
            sizeSum = oWindow.Width + oWindow.Height
        Else
            sizeSum = oWindow.Width / 2 + oWindow.Height
        End If

        ' Copied into a Double so the cube and square below are taken in double precision rather
        ' than Single.
        sizeFormula = sizeSum

        pricekeyscreen = "Screen"

        ' Width polynomial: WidthCharge1*s^3 + WidthCharge2*s^2 + WidthCharge3*s +
        ' WidthAdjustment1, where s is the size sum. With s = 80, coefficients 0.0001, 0.01 and
        ' 0.5, and adjustment 10, this gives 51.2 + 64 + 40 + 10 = 165.2.
        If bCustomWidth AndAlso (bIsCasement Or bIsAwning Or bIsCasementAwningPicture Or
        bIsCasementAwningTransom Or bIsFrenchCsmt Or bIsCasementBay Or bIsCasementBow) Then

            ' The series name replaces "Screen" as the price key, so the coefficients are looked
            ' up per series.
            pricekeyscreen = series
            demensionType = "Casement"
            attrName = "WidthCharge1"
            charge1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthCharge2"
            charge2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthCharge3"
            charge3 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthAdjustment1"
            ' widthAdj1 is an Object; with Option Strict Off it is added to the Single terms by
            ' late binding.
            widthAdj1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ' Only one adjustment2 is read, by precedence: complete unit, then loose frame, then
            ' loose sash; for other units it stays 0.
            If bIsCompleteCustomSizeUnit Then
                attrName = "WidthAdjustment2"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ElseIf bIsFrame Then
                attrName = "FrameWidth"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ElseIf bIsSash Then
                attrName = "SashWidth"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            End If
            Dim wpow As Double = 3
            Dim wpow2 As Double = 2

            Dim wpowValSize As Double = sizeFormula ^ wpow
            Dim wpow2Val As Double = sizeFormula ^ wpow2
            widthSize = charge1 * wpowValSize + charge2 * wpow2Val + charge3 * sizeSum + widthAdj1
            widthSubtotal = widthSize

        End If

        ' The height polynomial uses the same width-plus-height sum as its input, so it differs
        ' from the width one only in its Height* coefficients.
        If bCustomHeight AndAlso (bIsCasement Or bIsAwning Or bIsCasementAwningPicture Or
        bIsCasementAwningTransom Or bIsFrenchCsmt Or bIsCasementBay Or bIsCasementBow) Then

            pricekeyscreen = series
            demensionType = "Casement"
            attrName = "HeightCharge1"
            charge1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "HeightCharge2"
            charge2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "HeightCharge3"
            charge3 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "HeightAdjustment1"
            heightAdj1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ' When both dimensions are custom, this lookup replaces the width-side adjustment2
            ' read above, so the old method below uses the height-side value.
            If bIsCompleteCustomSizeUnit Then
                attrName = "HeightAdjustment2"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ElseIf bIsFrame Then
                attrName = "FrameHeight"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            ElseIf bIsSash Then
                attrName = "SashHeight"
                adjustment2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)
            End If
            Dim hpow As Double = 3
            Dim hpow2 As Double = 2
            Dim hpowValSize As Double = sizeFormula ^ hpow
            Dim hpow2Val As Double = sizeFormula ^ hpow2
            heightSize = charge1 * hpowValSize + charge2 * hpow2Val + charge3 * sizeSum + heightAdj1
            heightSubtotal = heightSize
        End If

        'new line screen charge
        sizeSubtotal = widthSubtotal + heightSubtotal

        ' Screen charges are copied from the subtotals only for the same casement family used
        ' above; otherwise nonStdCharge stays 0.
        If (bIsCasement Or bIsAwning Or bIsCasementAwningPicture Or
                    bIsCasementAwningTransom Or bIsFrenchCsmt Or bIsCasementBay Or bIsCasementBow) Then
            ' Every branch here copies widthSubtotal except one case: insulated glass, not a
            ' frame, French casement, and width exactly 40, 48, 60 or 72. That case leaves
            ' ScreenCharge1 at 0.
            If (bCustomWidth) Then
                If Not bIsInsulatedGlass Then
                    ScreenCharge1 = widthSubtotal
                ElseIf Not bIsFrame And Not bIsFrenchCsmt Then
                    ScreenCharge1 = widthSubtotal
                ElseIf Not bIsFrame And bIsFrenchCsmt And oWindow.Width <> 40 And oWindow.Width <> 48 And
                       oWindow.Width <> 60 And oWindow.Width <> 72 Then
                    ScreenCharge1 = widthSubtotal
                ElseIf bIsFrame Then
                    ScreenCharge1 = widthSubtotal
                End If
            End If

            ' Non-French units always take heightSubtotal, whatever their glass or frame status.
            ' French units take it only when the height is neither 66 nor 72, so those two heights
            ' give 0.
            If (bCustomHeight) Then
                If Not bIsFrenchCsmt Then
                    If Not bIsInsulatedGlass Then
                        ScreenCharge21 = heightSubtotal
                    ElseIf Not bIsFrame Then
                        ScreenCharge21 = heightSubtotal
                    ElseIf bIsFrame Then
                        ScreenCharge21 = heightSubtotal
                    End If
                ElseIf bIsFrenchCsmt And oWindow.Height <> 66 And oWindow.Height <> 72 Then
                    If Not bIsInsulatedGlass Then
                        ScreenCharge21 = heightSubtotal
                    Else
                        ScreenCharge21 = heightSubtotal
                    End If
                End If
            End If

            ' New method: a flat cut-down amount replaces the polynomial result, using the unit
            ' attribute by default or the frame or sash one for loose parts.
            If bRunNewCSBase Then
                ' pricekeyscreen is the series name whenever a dimension is custom; when neither
                ' is custom it is still "Screen", but then no branch below uses the value.
                Dim cutDownUsingAttribute As Single = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", "Casement", "AlternativeMethodCutDownUnit", iPriceBookID)

                If bIsFrame Then
                    cutDownUsingAttribute = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", "Casement", "AlternativeMethodCutDownFrame", iPriceBookID)
                ElseIf bIsSash Then
                    cutDownUsingAttribute = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", "Casement", "AlternativeMethodCutDownSash", iPriceBookID)
                End If
                'New Method
                If bCustomWidth And bCustomHeight Then
                    ' Each custom dimension counts once, so with a cut-down of 25 both custom
                    ' gives 50 and one custom gives 25.
                    nonStdCharge = cutDownUsingAttribute * 2
                ElseIf (bCustomWidth And Not bCustomHeight) Or
                       (Not bCustomWidth And bCustomHeight) Then
                    nonStdCharge = cutDownUsingAttribute
                End If
            Else
                'Old Method
                If bCustomWidth And bCustomHeight Then
                    ' With both dimensions custom, only the width subtotal is used, plus
                    ' adjustment2 twice. For example, ScreenCharge1 = 165.2 and adjustment2 = 12
                    ' give 189.2; ScreenCharge21 does not enter this case.
                    nonStdCharge = ScreenCharge1 + adjustment2 * 2
                ElseIf bCustomWidth And Not bCustomHeight Then
                    nonStdCharge = ScreenCharge1 + adjustment2
                ElseIf bCustomHeight And Not bCustomWidth Then
                    nonStdCharge = ScreenCharge21 + adjustment2
                End If
            End If

            ' French casements count two leaves, so the charge is doubled for every French unit
            ' that is not a loose sash. A French loose sash is doubled only when bIsSUAll is set.
            If bIsFrenchCsmt And Not bIsSash Then
                nonStdCharge = nonStdCharge * 2
            ElseIf bIsFrenchCsmt And bIsSash And bIsSUAll Then
                nonStdCharge = nonStdCharge * 2
            End If
        End If

        ' A charge computed for any other unit kind is discarded, leaving the initial 0. The kept
        ' value is rounded with MathHelpers.Round to the nearest, passing 1 as its precision
        ' argument.
        If (bIsCompleteCustomSizeUnit Or bIsSash Or bIsFrame) Then
            sizeCharge = nonStdCharge
            sizeCharge = MathHelpers.Round(sizeCharge, 1, GeneralMath.RoundDirection.Nearest)
        End If

        Return sizeCharge

    End Function

    ''' <summary>
    ''' Returns a screen size charge from the width-coefficient polynomial plus a "Screen" attribute
    ''' for casement-family units, rounded, or 0 for other units.
    ''' </summary>
    Private Function NonStandardScreenSizeChargeByFormula(ByVal ocommon As VSACommon,
                                          ByVal oWindow As ParadigmPlus.Window) As Single

        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsFrenchCsmt As Boolean
        Dim bIsFrenchCSpricedAsCS As Boolean
        Dim bIsInswgCSpricedAsCS As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bCustomSize As Boolean
        Dim bIsFrame As Boolean
        Dim bIsSash As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsStat As Boolean
        Dim bIsNewCsmt As Boolean
        Dim bIsCompleteCustomSizeUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean

        Dim series As String
        Dim seriesID As String

        Dim iPriceBookID As Integer

        Dim owindowRoot As ParadigmPlus.Window
        Dim oGlassAllList As ParadigmPlus.WindowList
        Dim attrName As String
        Dim demensionType As String
        Dim pricekeyscreen As String
        Dim comparexScreen As String
        Dim comparehungHt As String
        Dim cmpframeType As String
        Dim cmpProduct As String
        Dim ScreenHingeType As String

        Dim sizeCharge As Single = 0
        Dim glassArea As Single
        Dim width1 As Single
        Dim height1 As Single
        Dim gwidth As Single
        Dim gHeight As Single
        Dim stdwidth As Single
        Dim stdheight As Single
        Dim newHeight As Single
        Dim skylightCoeff As Single
        Dim GrilleCharge As Single
        Dim screenSizeCharge As Single
        Dim dChargeUnit As Single
        Dim screenFactor As Single
        Dim adjustment2 As Single
        Dim singlecsmtcar As Single = 0
        Dim asgOrDaSub As Single = 0

        Dim widthSubtotal As Single
        Dim heightSubtotal As Single

        Dim charge1 As Single
        Dim charge2 As Single
        Dim charge3 As Single
        Dim nonStdCharge As Single
        Dim sizeSum As Single = 0
        Dim sizeFormula As Double

        Dim ScreenCharge1 As Single
        Dim ScreenCharge21 As Single
        Dim ScreenFrame1 As Single
        Dim widthSize As Single
        Dim heightSize As Single
        Dim widthAdj1 As Object
        Dim screenAdj As Object
        Dim ScreenSize As Single = 0
        Dim asgSubtotal As Single = 0
        Dim AwningScreenCharge As Single = 0

        width1 = 0
        height1 = 0
        GrilleCharge = 0
        charge1 = 0
        charge2 = 0
        charge3 = 0
        skylightCoeff = 0
        adjustment2 = 0
        glassArea = 0
        dChargeUnit = 0

        ' Unlike the first function, there is no other-shape check here, so shape does not stop
        ' the calculation.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Attribute lookups need the top-level window, reached here as in the first function.
        owindowRoot = oWindow
        While owindowRoot.ParentWindow IsNot Nothing
            owindowRoot = owindowRoot.ParentWindow
        End While
        oGlassAllList = New ParadigmPlus.WindowList()

        Dim glassUnit As ParadigmPlus.Window

        For Each glassUnit In owindowRoot.SubUnits
            If glassUnit.SubUnitName.Contains("Glass") Then
                oGlassAllList.Add(glassUnit)
            End If
        Next

        series = oWindow.SeriesName
        seriesID = CStr(oWindow.SeriesID)

        bIsAwning = CC_IsAwning(oWindow)
        bIsFrenchCsmt = CC_IsFrenchCasement(oWindow)
        bIsFrenchCSpricedAsCS = CC_IsFrenchCSpricedAsCS(oWindow)
        bIsInswgCSpricedAsCS = CC_IsInswgCSpricedAsCS(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bCustomSize = CC_IsCustomSizeUnit(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        bIsCasementBow = CC_IsCasementBow(oWindow)
        bIsCasementBay = CC_IsCasementBay(oWindow)
        bIsStat = CC_IsAllStat(oWindow)
        bIsNewCsmt = CC_MultiWideCasementPricing(oWindow)
        bIsCompleteCustomSizeUnit = CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CC_IsLooseFrame(oWindow)
        bIsLooseSash = CC_IsLooseSash(oWindow)

        cmpProduct = GetQuestionCurrentBackEndValue(owindowRoot, "Unit", "Hinging", True, "")
        cmpframeType = GetQuestionCurrentBackEndValue(owindowRoot, "Unit", "Frame Type", True, "")

        ScreenHingeType = GetQuestionCurrentBackEndValue(owindowRoot, "Hardware-Accessories", "Screen", True, "")
        comparexScreen = "YES"

        comparehungHt = ""
        pricekeyscreen = ""
        demensionType = ""
        attrName = ""
        nonStdCharge = 0
        ScreenCharge1 = 0
        ScreenCharge21 = 0
        gwidth = 0
        stdwidth = 0
        stdheight = 0
        gHeight = 0
        widthSize = 0
        heightSize = 0
        newHeight = 0
        bIsFrame = False
        bIsSash = False
        ScreenFrame1 = 0
        screenFactor = 0
        screenSizeCharge = 0
        widthSubtotal = 0
        heightSubtotal = 0

        ' Only units priced per leaf as French casements use half the width here. The sash and
        ' complete-unit French cases that the first function also halves use the full width here.
        If Not bIsFrenchCSpricedAsCS Then
            sizeSum = oWindow.Width + oWindow.Height
        Else
            sizeSum = oWindow.Width / 2 + oWindow.Height
        End If

        sizeFormula = sizeSum

        pricekeyscreen = "Screen"

        ' This family check omits the casement-awning picture and transom flags and does not test
        ' for custom width or height. Any casement, awning, French, bay or bow unit is charged
        ' whatever its size.
        If bIsCasement Or bIsAwning Or bIsFrenchCsmt Or bIsCasementBay Or bIsCasementBow Then

            pricekeyscreen = series
            demensionType = "Casement"
            attrName = "WidthCharge1"
            charge1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthCharge2"
            charge2 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthCharge3"
            charge3 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            attrName = "WidthAdjustment1"
            widthAdj1 = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            ' The "Screen" attribute is read under the same series key and "Casement" type, and it
            ' is added as a second constant term.
            attrName = "Screen"
            screenAdj = owindowRoot.LookupPricingAttr(pricekeyscreen, "629", demensionType, attrName, iPriceBookID)

            Dim wpow As Double = 3
            Dim wpow2 As Double = 2

            Dim wpowValSize As Double = sizeFormula ^ wpow
            Dim wpow2Val As Double = sizeFormula ^ wpow2
            ' Only the Width* coefficients are used; with the earlier example's 165.2 and a Screen
            ' value of 20 this gives 185.2. widthAdj1 and screenAdj are Objects, added by late
            ' binding under Option Strict Off.
            widthSize = charge1 * wpowValSize + charge2 * wpow2Val + charge3 * sizeSum + widthAdj1 + screenAdj
            ' Rounded with MathHelpers.Round to the nearest, passing 1 as its precision argument,
            ' before it becomes the result.
            widthSubtotal = MathHelpers.Round(widthSize, 1, GeneralMath.RoundDirection.Nearest)

        End If

        ' Units outside the family never set widthSubtotal, so they return its initial 0.
        sizeCharge = widthSubtotal
        Return sizeCharge

    End Function
End Class
