' Decides screen-related outcomes for a window: whether a screen deduct or a screen add applies,
' what kind of screen the unit carries, and whether a sub unit is included. Most functions first
' find the topmost window and read its answers through GetQuestionCurrentBackEndValue by category
' and question. They then combine those answers with CC_Is* product-family checks in ordered
' If/ElseIf chains, where the first matching branch decides. Several functions rely on each other:
' CC_IsScreenAddRequired consults CC_IsScreenDeductRequired and CC_IsSubUnitIncludedScreen,
' CC_IsWoodScreen consults CC_IsScreenOnExterior, and several functions replace the unit answers
' with values parsed from the Component Product text when CC_IsStandAloneComponentPartsScreen
' holds. All members are Shared and keep only locals, so every result is recomputed from the
' current answers.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Wood Screen"
    ''' <summary>
    ''' Returns True only for specific no-screen or prep-only answers on specific product families.
    ''' The outer split is non-vinyl (not Luxe unless it is a complementary product) versus vinyl
    ''' non-Luxe, so a vinyl Luxe unit always ends in False. Inside each split the first matching
    ''' ElseIf decides, which makes branch order significant.
    ''' </summary>
    Shared Function CC_IsScreenDeductRequired(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            ' Climbs the ParentWindow links to the topmost window, so product answers are read
            ' from the root even when a sub unit is passed in.
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            Dim csScreen As String = GetQuestionCurrentBackEndValue(oParentW, "Hardware-Accessories", "Screen", True, "")
            Dim unitModel As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Model", True, "")
            Dim cshinging As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Hinging", True, "")
            ' Nominal Size is read from the window passed in, not from the root like the other
            ' answers, so callers that pass the root (as CC_IsScreenAddRequired does) test the
            ' root's size.
            Dim screenSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            ' Every product-family flag is evaluated up front on each non-null call, whichever
            ' branch ends up deciding.
            Dim CC_VentCasement As Boolean = CC_IsVentCSGroup(oParentW)
            Dim CC_FrenchCasement As Boolean = CC_IsFrenchCasement(oParentW)
            Dim CC_Awning As Boolean = CC_IsAwning(oParentW)
            Dim CC_InswingCasement As Boolean = CC_IsInswingCasement(oParentW)
            Dim CC_InswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(oParentW)
            ' CC_OversizedAwn and CC_OversizedAwnPicture come from the same call, so the awning
            ' branch and the S-hinging branch test the same value.
            Dim CC_OversizedAwn As Boolean = CC_IsOversizedAwnPricedAsPicture(oParentW)
            Dim CC_OversizedAwnPicture As Boolean = CC_IsOversizedAwnPricedAsPicture(oParentW)
            Dim CC_Oversized As Boolean = CC_IsOversized(oParentW)
            Dim CC_DHVentProduct As Boolean = CC_IsDHGroup(oParentW)
            Dim CC_SHVentProduct As Boolean = CC_IsSHGroup(oParentW)
            Dim CC_DoubleHung As Boolean = CC_IsDoubleHung(oParentW)
            Dim CC_SingleHung As Boolean = CC_IsSingleHung(oParentW)
            Dim CC_PocketSlider As Boolean = CC_IsPocketWindow(oParentW)
            Dim CC_DoubleSlider As Boolean = CC_IsDoubleSlider(oParentW)
            Dim CC_SingleSlider As Boolean = CC_IsSingleSlider(oParentW)
            Dim CC_TripleSlider As Boolean = CC_IsTripleSlider(oParentW)
            Dim CC_PictureSlider As Boolean = CC_IsPictureSlider(oParentW)
            Dim CC_SlidingDoor As Boolean = CC_IsSlidingDoor(oParentW)
            Dim CC_vinyl As Boolean = CC_IsVinyl(oParentW)
            Dim CC_WQ As Boolean = CC_IsWindquest(oParentW)
            Dim CC_Basement As Boolean = CC_IsBasement(oParentW)
            Dim CC_Luxe As Boolean = CC_IsVistaLuxe(oParentW)
            Dim CC_Forgent As Boolean = CC_IsForgent(oParentW)
            Dim cc_Shield4500 As Boolean = CC_Is4500(oParentW)
            Dim cc_4500FSC As Boolean = CC_IsFSCSlidingDoor(oParentW)
            Dim CC_SpringScreenConversionKit As Boolean = CC_IsSpringScreenConversionKit(oParentW)
            Dim CC_isCompProd As Boolean = CC_IsComplementaryProducts(oParentW)
            ' In VB, Not binds tighter than And, so this reads: not vinyl, and (not Luxe or a
            ' complementary product), and a non-empty screen answer. Example: a Luxe complementary
            ' non-vinyl unit with "No Screen" enters here, while a Luxe non-complementary one
            ' skips both outer branches and returns False.
            If Not CC_vinyl And (Not CC_Luxe Or CC_isCompProd) And (Not csScreen Is Nothing) And (csScreen <> "") Then
                ' Vent or French casements qualify only when all of these hold: the model is
                ' neither "Push Out" nor "EP Push Out", the size is not "Oversized", the screen
                ' answer is one of the three no-screen/prep values, and no Spring Screen
                ' Conversion Kit is present.
                If (CC_VentCasement Or CC_FrenchCasement) And (unitModel <> "Push Out") And (unitModel <> "EP Push Out") And (screenSize <> "Oversized") And (csScreen = "No Screen - No Prep" Or csScreen = "Prep Only" Or csScreen = "No Screen") And Not CC_SpringScreenConversionKit Then
                    Return True
                ElseIf (CC_Awning And Not CC_OversizedAwn) And (unitModel <> "Push Out") And (unitModel <> "EP Push Out") And (screenSize <> "Oversized") And (csScreen = "No Screen - No Prep" Or csScreen = "Prep Only" Or csScreen = "No Screen") And Not CC_SpringScreenConversionKit Then
                    Return True
                ElseIf (CC_InswingCasement Or CC_InswingFrenchCasement) And (screenSize <> "Oversized") And (csScreen = "No Screen - No Prep" Or csScreen = "Prep Only" Or csScreen = "No Screen") Then
                    Return True
                ElseIf (CC_SlidingDoor) And (screenSize <> "Oversized") And (cshinging <> "AFA") And (csScreen = "No Screen - No Prep" Or csScreen = "Prep Only" Or csScreen = "No Screen") Then
                    Return True
                ElseIf (CC_PocketSlider) And (csScreen = "No Screen - No Prep" Or csScreen = "Full Screen Prep Only") Then
                    Return True
                ElseIf CC_SpringScreenConversionKit Then
                    ' Screen Deduct is not forced for the Spring Screen Conversion Kit
                    Return False
                ElseIf (CC_OversizedAwnPicture And cshinging = "S") Then
                    'screen deduct is not forcing if the unit is a oversized awning and hinging is S, refer to 24215
                    Return False
                End If
            ElseIf CC_vinyl And Not CC_Luxe Then
                ' Every vinyl branch requires the exact answer "No Screen". Models whose name
                ' contains "Replacement" are excluded from the awning/casement, hung-vent, slider
                ' and sliding-door cases.
                If (CC_Awning Or CC_VentCasement) And Not unitModel.Contains("Replacement") And csScreen = "No Screen" Then
                    Return True
                ElseIf (CC_DHVentProduct Or CC_SHVentProduct) And Not unitModel.Contains("Replacement") And csScreen = "No Screen" Then
                    Return True
                ElseIf (CC_DoubleSlider Or CC_SingleSlider Or CC_TripleSlider Or CC_PictureSlider) And Not unitModel.Contains("Replacement") And csScreen = "No Screen" Then
                    Return True
                ElseIf (CC_SlidingDoor) And Not unitModel.Contains("Replacement") And csScreen = "No Screen" Then
                    Return True
                ElseIf (CC_Forgent Or (cc_Shield4500 And cc_4500FSC)) And csScreen = "No Screen" Then
                    Return True
                ElseIf (unitModel.Contains("Replacement") And Not CC_Basement Or CC_Oversized And (CC_DoubleHung Or CC_SingleHung And CC_WQ)) And csScreen = "No Screen" Then
                    Return True
                End If
            End If
        End If
        ' A Nothing window and every combination no branch matches end here with False.
        Return False
    End Function
    ''' <summary>
    ''' Returns True when a screen should be added. The second branch requires the deduct to be
    ''' False, and the first needs a swinging or retractable screen that the deduct never accepts.
    ''' So for the same root window, add and deduct never both return True.
    ''' </summary>
    Public Shared Function CC_IsScreenAddRequired(ByVal oWindow As Window) As Boolean
        'If a wood screen is not included if there is a sub unit included but, no sub unit attached there should be a screen option
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            Dim csScreen As String = GetQuestionCurrentBackEndValue(oParentW, "Hardware-Accessories", "Screen", True, "")
            Dim csUnitType As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Unit Type", True, "")
            Dim cshinging As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Hinging", True, "")
            Dim replacementItem As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Replacement Item", True, "")
            Dim unitModel As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Model", True, "")
            Dim subUnitType As String
            Dim CC_VentCasement As Boolean = CC_IsVentCSGroup(oParentW)
            Dim CC_Awning As Boolean = CC_IsAwning(oParentW)
            Dim CC_DHSHVentProducts As Boolean = CC_IsDHSHVentProduct(oParentW)
            Dim isPocketWindow As Boolean = CC_IsPocketWindow(oParentW)
            Dim CC_Oversized As Boolean = CC_IsOversized(oParentW)
            Dim oversizeAwning As Boolean = CC_IsOversizedAwnPricedAsPicture(oParentW)
            Dim oversizeCasement As Boolean = CC_IsOversizedCsPricedAsPicture(oParentW)
            Dim CC_InswgCS As Boolean = CC_IsInswgCSpricedAsCS(oParentW)
            Dim CC_FrenchCS As Boolean = CC_IsFrenchCSpricedAsCS(oParentW)
            Dim CC_CustomSizeUnit As Boolean = CC_IsCustomSizeUnit(oParentW)
            Dim CC_Entry As Boolean = CC_IsExteriorDoor(oParentW)
            Dim CC_vinyl As Boolean = CC_IsVinyl(oParentW)
            Dim CC_LTD As Boolean = CC_IsLatitude(oParentW)
            Dim cc_Shield4500 As Boolean = CC_Is4500(oParentW)
            Dim CC_Luxe As Boolean = CC_IsVistaLuxe(oParentW)
            Dim CC_Forgent As Boolean = CC_IsForgent(oParentW)
            Dim cc_4500FSC As Boolean = CC_IsFSCSlidingDoor(oParentW)
            ' The deduct is evaluated on the root, so its Nominal Size test uses the root's size
            ' rather than the passed window's.
            Dim CC_ScreenDeuct As Boolean = CC_IsScreenDeductRequired(oParentW)
            Dim CC_SubUnitIncludedScreen As Boolean = CC_IsSubUnitIncludedScreen(oParentW)
            Dim isFieldService As Boolean = CC_IsFieldService(oParentW)

            ' For field-service units the Replacement Item answer replaces the unit type, so
            ' "Screen Only" can come from either question.
            subUnitType = csUnitType
            If isFieldService Then
                subUnitType = replacementItem
            End If

            ' Luxe units bypass the deduct and prep checks: with a sub unit included screen and a
            ' swinging or retractable screen they always get the add.
            If CC_Luxe And CC_SubUnitIncludedScreen And (csScreen = "Swinging Screen" Or csScreen = "Retractable Screen") Then
                Return True
            ElseIf CC_SubUnitIncludedScreen And Not CC_ScreenDeuct And Not CC_Luxe And Not csScreen.Contains("Prep Only") And (csScreen <> "No Screen - No Prep" And csScreen <> "No Screen" And csScreen IsNot Nothing And csScreen <> "") Then
                ' Screen-only sub units and conversion kits get the add regardless of product
                ' family.
                If (subUnitType = "Screen Only" Or subUnitType = "Spring Screen Conversion Kit") Then
                    Return True
                ElseIf Not CC_vinyl And CC_Oversized And Not (unitModel.Contains("Push Out") And csScreen.Contains("Screen Prep")) And Not CC_InswgCS And Not CC_FrenchCS Then
                    Return True
                ElseIf oversizeAwning And Not CC_vinyl And Not csScreen.Contains("Screen Prep") Then
                    Return True
                ElseIf (CC_VentCasement Or CC_Awning) And (csScreen = "Swinging Screen" Or csScreen = "Retractable Screen") Then
                    Return True
                ElseIf CC_VentCasement And (oWindow.Shape = WindowTypes.Casement Or oWindow.Shape = WindowTypes.FrenchCasement) Then
                    Return True
                ElseIf (CC_DHSHVentProducts Or (oWindow.ParentWindowset.Name.Contains("Slider"))) And Not isPocketWindow And Not CC_vinyl Then
                    Return True
                ElseIf oWindow.ParentWindowset.Name.Contains("Sliding Window") Then
                    Return True
                ElseIf CC_Entry Then
                    Return True
                ElseIf cshinging = "AFA" Then
                    Return True
                ElseIf cc_Shield4500 And Not cc_4500FSC Then
                    Return True
                ElseIf CC_Forgent And csScreen = "Half Screen" Then
                    Return True
                End If
            End If
        End If
        ' A Nothing window and every combination no branch matches return False.
        Return False
    End Function


    ''' <summary>
    ''' Counts as a wood screen when any one of these holds: any wrap, a swinging screen on a
    ''' non-door, a retractable screen on a non-vinyl unit that is neither tilt-turn nor sliding, a
    ''' swinging screen on a venting sidelite, or a component product naming such a screen that is
    ''' not exterior-mounted.
    ''' </summary>
    Public Shared Function CC_IsWoodScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            'We now have the window at the top of the tree being worked on, use its parentWindowSet for a case statement to develope behaviors for that product
            Dim CC_vinyl As Boolean = CC_IsVinyl(oParentW)
            Dim CC_Door As Boolean = CC_IsDoor(oParentW)
            Dim CC_TiltTurn As Boolean = CC_IsTiltTurn(oParentW)
            Dim CC_SingleSliding As Boolean = CC_IsSingleSliding(oParentW)
            Dim CC_DoubleSliding As Boolean = CC_IsDoubleSliding(oParentW)
            Dim CC_TripleSliding As Boolean = CC_IsTripleSliding(oParentW)
            Dim CC_QuadSliding As Boolean = CC_IsQuadSliding(oParentW)
            Dim CC_VentingSidelite As Boolean = CC_IsVentingSidelite(oParentW)
            Dim CC_Screen As String = GetQuestionCurrentBackEndValue(oParentW, "Hardware-Accessories", "Screen", True, "")
            Dim cscomponentProd As String = GetQuestionCurrentBackEndValue(oParentW, "Component Parts", "Component Product", True, "")
            ' CC_IsScreenOnExterior does its own parent lookup; it is called here with the root.
            Dim CC_ScreenOnExterior As Boolean = CC_IsScreenOnExterior(oParentW)
            ' For a stand-alone component parts screen the flags and screen answer are rebuilt
            ' from the Component Series and Component Product text.
            If CC_IsStandAloneComponentPartsScreen(oParentW) Then
                Dim cscomponentSeries As String = GetQuestionCurrentBackEndValue(oParentW, "Component Parts", "Component Series", True, "")
                'Windquest and Latitude are covered based on whether or not the type of exp. is in the script search
                Select Case cscomponentSeries
                    ' These series are treated as vinyl, which blocks the retractable-screen rule
                    ' below.
                    Case "Forgent Series", "Teutonic Series", "Latitude Series", "Windquest Series"
                        CC_vinyl = True
                End Select
                ' Prefix tests run in order and only the first match sets a flag. The door test
                ' alone uses Contains, so it matches "Door" anywhere in the text.
                If cscomponentProd.StartsWith("Single Sliding Window") Then
                    CC_SingleSliding = True
                ElseIf cscomponentProd.StartsWith("Double Sliding Window") Then
                    CC_DoubleSliding = True
                ElseIf cscomponentProd.StartsWith("Triple Sliding Window") Then
                    CC_TripleSliding = True
                ElseIf cscomponentProd.StartsWith("Quad Sliding Window") Then
                    CC_QuadSliding = True
                ElseIf cscomponentProd.StartsWith("Tilt Turn") Then
                    CC_TiltTurn = True
                ElseIf cscomponentProd.Contains("Door") Then
                    CC_Door = True
                End If
                ' Keyword order decides the screen type when the text holds several keywords.
                ' Example: "Double Sliding Window Half Screen" sets CC_DoubleSliding and CC_Screen
                ' = "Half Screen". That matches none of the tests below, so the result is False.
                If cscomponentProd.Contains("Retractable Screen") Then
                    CC_Screen = "Retractable Screen"
                ElseIf cscomponentProd.Contains("Swinging Screen") Then
                    CC_Screen = "Swinging Screen"
                ElseIf cscomponentProd.Contains("Wrap") Then
                    CC_Screen = "Wood Wrap"
                ElseIf cscomponentProd.Contains("Full") Then
                    CC_Screen = "Full Screen"
                ElseIf cscomponentProd.Contains("Half") Then
                    CC_Screen = "Half Screen"
                End If
            End If
            'Forgent, SingleSliding & Windquest do not include TRADDSK on wood screen scope but TRADDSC
            'Windquest bug 4141 -  Windquest Door did not cover a subunit included screen
            If CC_Screen.Contains("Wrap") Or (CC_Screen = "Swinging Screen" And Not CC_Door) Or (CC_Screen = "Retractable Screen" And Not CC_vinyl And Not CC_TiltTurn And Not CC_SingleSliding And Not CC_DoubleSliding And Not CC_TripleSliding And Not CC_QuadSliding) Then
                Return True
            ElseIf CC_VentingSidelite And CC_Screen = "Swinging Screen" Then
                Return True
            ElseIf ((cscomponentProd.Contains("Retractable Screen")) Or (cscomponentProd.Contains("Swinging Screen")) Or (cscomponentProd.Contains("Wrap"))) And Not CC_Door And Not CC_ScreenOnExterior Then
                Return True
            End If
        End If
        ' A Nothing window and unmatched answers return False.
        Return False
    End Function

    ''' <summary>
    ''' True when the root's screen answer contains "Wrap", or when a stand-alone component parts
    ''' screen's product text contains "Wrap"; for other units the product text is ignored.
    ''' </summary>
    Shared Function CC_IsWoodWrapScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            'We now have the window at the top of the tree being worked on, use its parentWindowSet for a case statement to develope behaviors for that product
            Dim CC_Screen As String = GetQuestionCurrentBackEndValue(oParentW, "Hardware-Accessories", "Screen", True, "")
            Dim cscomponentProd As String = GetQuestionCurrentBackEndValue(oParentW, "Component Parts", "Component Product", True, "")
            Dim CC_StandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(oParentW)
            If CC_Screen.Contains("Wrap") Or (CC_StandAloneComponentPartsScreen And cscomponentProd.Contains("Wrap")) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True for the product families in the chain below, with stand-alone component
    ''' overrides applied first, and False otherwise.
    ''' </summary>
    Shared Function CC_IsScreenOnExterior(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The parent comes from GetParentWindow with SubUnitTypes.None, cast to Window, rather
            ' than from the ParentWindow loop used elsewhere in this class.
            Dim oParentW As Window = CType(GetParentWindow(oWindow, SubUnitTypes.None), Window)
            'We now have the window at the top of the tree being worked on, use its parentWindowSet for a case statement to develope behaviors for that product
            Dim CC_Screen As String = GetQuestionCurrentBackEndValue(oParentW, "Hardware-Accessories", "Screen", True, "")
            ' The venting sidelite check uses the passed window itself, while the other flags use
            ' the parent.
            Dim CC_VentingSidelite As Boolean = CC_IsVentingSidelite(oWindow)
            Dim CC_Ultra As Boolean = CC_IsUltra(oParentW)
            Dim CC_LuxeAL As Boolean = CC_IsVistaLuxeAL(oParentW)
            Dim cc_Shield4500 As Boolean = CC_Is4500(oParentW)
            Dim CC_InswingCasement As Boolean = CC_IsInswingCasement(oParentW)
            Dim CC_InswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(oParentW)
            Dim CC_DoubleHung As Boolean = CC_IsDoubleHung(oParentW)
            Dim CC_SingleHung As Boolean = CC_IsSingleHung(oParentW)
            Dim CC_DoubleHungBay As Boolean = CC_IsDoubleHungBay(oParentW)
            Dim CC_SingleHungBay As Boolean = CC_IsSingleHungBay(oParentW)
            Dim CC_DoubleSlider As Boolean = CC_IsDoubleSlider(oParentW)
            Dim CC_TripleSlider As Boolean = CC_IsTripleSlider(oParentW)
            Dim CC_SingleCasement As Boolean = CC_IsInswingCasement(oParentW)
            Dim CC_SingleSliding As Boolean = CC_IsSingleSliding(oParentW)
            Dim CC_DoubleSliding As Boolean = CC_IsDoubleSliding(oParentW)
            Dim CC_TripleSliding As Boolean = CC_IsTripleSliding(oParentW)
            Dim CC_QuadSliding As Boolean = CC_IsQuadSliding(oParentW)
            Dim CC_Door As Boolean = CC_IsExteriorDoor(oParentW)
            Dim CC_SlidingDoor As Boolean = CC_IsSlidingDoor(oParentW)
            Dim CC_PocketWindow As Boolean = CC_IsPocketWindow(oParentW)
            Dim cctiltTurn As Boolean = CC_IsTiltTurn(oParentW)
            Dim compProd As String
            Dim compSer As String

            ' For stand-alone component parts screens the family flags and screen answer are
            ' rebuilt from the component answers. "Ultra Series" sets CC_Ultra so the tilt-turn
            ' rule below can match.
            If CC_IsStandAloneComponentPartsScreen(oParentW) Then
                compProd = GetQuestionCurrentBackEndValue(oParentW, "Component Parts", "Component Product", True, "")
                compSer = GetQuestionCurrentBackEndValue(oParentW, "Component Parts", "Component Series", True, "")
                Select Case compSer
                    Case "Ultra Series"
                        CC_Ultra = True
                End Select
                If compProd.StartsWith("Single Sliding Window") Then
                    CC_SingleSliding = True
                ElseIf compProd.StartsWith("Double Sliding Window") Then
                    CC_DoubleSliding = True
                ElseIf compProd.StartsWith("Triple Sliding Window") Then
                    CC_TripleSliding = True
                ElseIf compProd.StartsWith("Quad Sliding Window") Then
                    CC_QuadSliding = True
                ElseIf compProd.StartsWith("Tilt Turn") Then
                    cctiltTurn = True
                ElseIf compProd.StartsWith("Double Hung") Then
                    CC_DoubleHung = True
                ElseIf compProd.StartsWith("Single Hung") Then
                    CC_SingleHung = True
                ElseIf compProd.StartsWith("Pocket Window") Then
                    CC_PocketWindow = True
                ElseIf compProd.StartsWith("Exterior Door") Then
                    CC_Door = True
                ElseIf compProd.StartsWith("Sliding Door") Then
                    CC_SlidingDoor = True
                ElseIf compProd = "Inswing Casement Screen" Then
                    CC_InswingCasement = True
                ElseIf compProd = "Inswing French Casement Screen" Then
                    CC_InswingFrenchCasement = True
                End If
                ' Uses the same keyword order and values as CC_IsWoodScreen, so both functions
                ' derive the same screen type from a given product text.
                If compProd.Contains("Retractable Screen") Then
                    CC_Screen = "Retractable Screen"
                ElseIf compProd.Contains("Swinging Screen") Then
                    CC_Screen = "Swinging Screen"
                ElseIf compProd.Contains("Wrap") Then
                    CC_Screen = "Wood Wrap"
                ElseIf compProd.Contains("Full") Then
                    CC_Screen = "Full Screen"
                ElseIf compProd.Contains("Half") Then
                    CC_Screen = "Half Screen"
                End If
            End If
            ' The empty If/ElseIf bodies make this chain a disjunction: any matching branch falls
            ' through to Return True. Example: a double hung with "Retractable Screen" skips its
            ' branch, and with no other flag set it returns False; with "Full Screen" it returns
            ' True.
            If CC_InswingCasement Then
            ElseIf CC_InswingFrenchCasement Then
            ElseIf (CC_DoubleHung And CC_Screen <> "Retractable Screen") Then
            ElseIf (CC_SingleHung And CC_Screen <> "Retractable Screen") Then
            ElseIf CC_DoubleHungBay Then
            ElseIf CC_SingleHungBay Then
            ElseIf CC_DoubleSlider Then
            ElseIf CC_TripleSlider Then
            ElseIf CC_SingleCasement Then
            ElseIf CC_SingleSliding Then
            ElseIf CC_DoubleSliding Then
            ElseIf CC_TripleSliding Then
            ElseIf CC_QuadSliding Then
            ElseIf (CC_Door And Not (CC_VentingSidelite And CC_Screen = "Swinging Screen")) Then
            ElseIf CC_SlidingDoor Then
            ElseIf CC_PocketWindow Then
            ElseIf (cctiltTurn) And (CC_Ultra Or CC_LuxeAL) Then
            ElseIf (cctiltTurn Or CC_IsTiltSlideDoor(oParentW)) And cc_Shield4500 Then
            Else
                ' Reached only when no family branch matched, for example a tilt turn that is
                ' neither Ultra/LuxeAL nor 4500. CC_IsTiltSlideDoor runs only when every earlier
                ' condition has failed.
                Return False
            End If
            ' Reached from every matched branch. Doors are excluded only when they are venting
            ' sidelites with a swinging screen.
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads Screen Color from the window passed in, not the root. Beige, White or any value
    ''' containing "Laminate" count as standard.
    ''' </summary>
    Public Shared Function CC_IsStdScreenCoatingColor(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim CC_screenColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")
            If CC_screenColor = "Beige" Or CC_screenColor = "White" Or CC_screenColor.Contains("Laminate") Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Uses the color returned by CustomString("ReturnScreenColor") on the root; seven named colors
    ''' qualify. Example: Black on a stand-alone Teutonic or Forgent component parts screen returns
    ''' False, while Black on any other unit returns True.
    ''' </summary>
    Public Shared Function CC_IsAnodizedScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentPdSet As Window = oWindow
            While Not oParentPdSet.ParentWindow Is Nothing
                oParentPdSet = oParentPdSet.ParentWindow
            End While
            Dim CC_woodScreen As Boolean = CC_IsWoodScreen(oParentPdSet)
            Dim CC_standAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(oParentPdSet)
            Dim cc_screenColor As String = CustomString("ReturnScreenColor", Nothing, oParentPdSet)
            Dim cc_matchExt As String = GetQuestionCurrentBackEndValue(oParentPdSet, "Species-Finish-Color", "Match All Exterior Colors", True, "")
            Dim CC_extColor As String = GetQuestionCurrentBackEndValue(oParentPdSet, "Species-Finish-Color", "Exterior Color", True, "")
            Dim csComponentSeries As String = GetQuestionCurrentBackEndValue(oParentPdSet, "Component Parts", "Component Series", True, "")
            If CC_standAloneComponentPartsScreen And (csComponentSeries = "Teutonic Series" Or csComponentSeries = "Forgent Series") And (cc_screenColor = "Black") Then
                Return False
            ElseIf cc_screenColor = "Auburn" Or cc_screenColor = "Black" Or cc_screenColor = "Champagne" Or cc_screenColor = "Clear" Or cc_screenColor = "Dark Bronze" Or cc_screenColor = "Light Bronze" Or cc_screenColor = "Medium Bronze" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads Screen Color from the passed window. When the value lacks "Laminate", or the window is
    ''' Nothing, End Function is reached without a Return and yields the Boolean default, False.
    ''' </summary>
    Public Shared Function CC_IsLaminateScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim CC_Laminate As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")
            If CC_Laminate.Contains("Laminate") Then
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' A non-field-service "Complete Unit" is included outright. Every other unit type, including a
    ''' field-service complete unit, defers to the WindowDrawing function through the window's
    ''' LibraryObject. A Nothing window yields the default False.
    ''' </summary>
    Shared Function CC_IsSubUnitIncluded(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            'We now have the window at the top of the tree being worked on, use its parentWindowSet or unittype for a case statement to develope behaviors for that product
            Dim isFieldService As Boolean = CC_IsFieldService(oParentW)
            Dim CC_unitType As String = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Unit Type", True, "")
            If CC_unitType = "Complete Unit" And Not isFieldService Then
                Return True
            Else

                ' The drawing check receives the passed window rather than the root, and its
                ' result is converted with CBool.
                Return CBool(oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", oWindow))

            End If
        End If
    End Function
    ''' <summary>
    ''' Non-field-service complete units and conversion kits are included outright. For field
    ''' service the Replacement Item answer is tested instead, so only there can "Complete Unit"
    ''' reach the drawing check.
    ''' </summary>
    Shared Function CC_IsSubUnitIncludedScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            Dim cc_unitType As String = ""

            'We now have the window at the top of the tree being worked on, use its parentWindowSet or unittype for a case statement to develope behaviors for that product
            If CC_IsFieldService(oParentW) Then
                cc_unitType = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Replacement Item", True, "")
            Else
                cc_unitType = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Unit Type", True, "")
                If cc_unitType = "Complete Unit" Or cc_unitType = "Spring Screen Conversion Kit" Then
                    Return True
                End If
            End If

            ' "Screen Only" from either question, and a field-service "Complete Unit", defer to
            ' the drawing check. Otherwise a stand-alone component parts screen counts as
            ' included, and anything else gets the default False. Example: a field-service "Spring
            ' Screen Conversion Kit" returns False unless the unit is a stand-alone component
            ' parts screen.
            If cc_unitType = "Complete Unit" Or cc_unitType = "Screen Only" Then
                Return CBool(oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", oWindow))
            ElseIf CC_IsStandAloneComponentPartsScreen(oParentW) Then
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Narrower than CC_IsSubUnitIncluded: only "Complete Unit" can return True. A
    ''' non-field-service one returns True directly, a field-service one defers to the drawing
    ''' check, and any other value or a Nothing window gets the default False.
    ''' </summary>
    Shared Function CC_IsSubUnitIncludedUnit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oParentW As Window = oWindow
            While Not oParentW.ParentWindow Is Nothing
                oParentW = oParentW.ParentWindow
            End While
            Dim cc_unitType As String = ""
            'We now have the window at the top of the tree being worked on, use its parentWindowSet or unittype for a case statement to develope behaviors for that product
            If CC_IsFieldService(oParentW) Then
                cc_unitType = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Replacement Item", True, "")
            Else
                cc_unitType = GetQuestionCurrentBackEndValue(oParentW, "Unit", "Unit Type", True, "")
                If cc_unitType = "Complete Unit" Then
                    Return True
                End If
            End If
            ' Only reachable with a field-service Replacement Item answer, because a
            ' non-field-service "Complete Unit" has already returned.
            If cc_unitType = "Complete Unit" Then
                Return CBool(oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", oWindow))
            End If

        End If
    End Function

#End Region

End Class
