' Shared Boolean condition checks for a configurator, added to CSSharedFunctions as one part of a
' partial class. Each function takes a Window, returns False when it is Nothing, and otherwise
' reads question answers through GetQuestionCurrentBackEndValue. Some also look up attribute
' tables through PK_LookupAttribute or look outside the given window: up to the top window, into
' the wrapping of the first window in the parent common, or across the windows of a mull
' sub-group. The functions keep no shared state and depend on no call order, so each can be
' evaluated on its own.
Imports System.ComponentModel
Imports System.Math
Imports WeltaRia.PKLibrary.StairLibrary
Imports WeltaRia.PKLibrary.CustomLibrary
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "window.CC_UseAdditionalItems5Screws.BeforeOK PROGRAM SECTION START"
    ''' <summary>
    ''' Returns True only when an attribute row found for the current Component Parts answers has
    ''' "Screws" in its fifteenth "::"-separated field. A lookup runs only for a hinge stand-alone
    ''' selection, or for a clip selection whose Clip Type is "Installation". With neither,
    ''' sLookupValue stays empty and the result is False.
    ''' </summary>
    Public Shared Function CC_UseAdditionalItems5Screws(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bCronetITemSelected, bHardwareItemSelected As Boolean

            bCronetITemSelected = CC_IsStandAloneComponentPartsHinges(oWindow)
            bHardwareItemSelected = CC_IsStandAloneComponentPartsClips(oWindow)

            Dim sUnitOfMeasure, sModel, sVendorModelKey, sShortVendorModelKey As String
            Dim sRecordId As String, sHingeColor, sItem As String
            Dim sAdditionalItem, sLookupValue As String, sPanelThickness, sPanelHinging, sHingeType As String
            Dim sComponentPartsProduct, sComponentPartsType, sSize, sClipType As String
            Dim sBoxQuantity, sAssembly As String, sUnitOperation As String
            Dim sAttributes As String(), bEND As Single, bBackInstall As Boolean

            sAssembly = ""
            sItem = ""
            Dim bReturn As Boolean = False

            sModel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
            sComponentPartsProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
            sUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True)
            sHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True)
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True)
            sHingeType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True)
            sPanelHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True)
            sClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True)
            sSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True)
            sUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True)
            sBoxQuantity = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True)

            sRecordId = ""
            sAdditionalItem = ""
            sLookupValue = ""
            sComponentPartsType = ""
            sVendorModelKey = ""
            bEND = 0
            bBackInstall = False
            ' A clip selection counts only with the "Installation" clip type; any other clip type
            ' leaves both flags off unless the hinge check is also true.
            If bHardwareItemSelected AndAlso sClipType = "Installation" Then
                bBackInstall = True
            End If
            If bCronetITemSelected = True Or bBackInstall = True Then
                ' The model::product key is the most specific key and is tried first; the wildcard
                ' forms below are tried only when it finds nothing.
                sShortVendorModelKey = sModel + "::" + sComponentPartsProduct
                If bCronetITemSelected = True Then
                    ' Hinge selections key the assembly on four answers, giving a key such as
                    ' "Op::Thick::Type::Hinging", and key the item on the hinge colour alone.
                    sAssembly = sUnitOperation + "::" + sPanelThickness + "::" + sHingeType + "::" + sPanelHinging
                    sItem = sHingeColor
                    ' use the Screws table
                    sVendorModelKey = "343"
                End If
                ' This block runs after the hinge block, so when both flags are true it overwrites
                ' the assembly, item and table key, and table "339" is the one searched.
                If bBackInstall = True Then
                    ' A unit of measure of "Each" forces the box quantity to "0", so the item key
                    ' becomes "Each::0" whatever Box Quantity was answered.
                    If sUnitOfMeasure = "Each" Then
                        sBoxQuantity = "0"
                    End If
                    sAssembly = sClipType + "::" + sSize
                    sItem = sUnitOfMeasure + "::" + sBoxQuantity
                    sVendorModelKey = "339"
                End If
                sLookupValue = PK_LookupAttribute(oWindow, sVendorModelKey, sShortVendorModelKey, sAssembly, sItem)
                ' Fallback order is fixed: the full wildcard "*All::*All" is tried second, before
                ' the two half-wildcard keys. A row under "*All::*All" therefore wins over rows
                ' keyed "*All::product" or "model::*All". Each later lookup runs only while every
                ' earlier one has returned "".
                If sLookupValue = "" Then
                    sShortVendorModelKey = "*All" + "::" + "*All"
                    sLookupValue = PK_LookupAttribute(oWindow, sVendorModelKey, sShortVendorModelKey, sAssembly, sItem)
                End If
                If sLookupValue = "" Then
                    sShortVendorModelKey = "*All" + "::" + sComponentPartsProduct
                    sLookupValue = PK_LookupAttribute(oWindow, sVendorModelKey, sShortVendorModelKey, sAssembly, sItem)
                End If
                If sLookupValue = "" Then
                    sShortVendorModelKey = sModel + "::" + "*All"
                    sLookupValue = PK_LookupAttribute(oWindow, sVendorModelKey, sShortVendorModelKey, sAssembly, sItem)
                End If
            End If

            ' An empty lookup splits to a single element, so UBound is 0 and the attribute check
            ' is skipped.
            sAttributes = Split(sLookupValue, "::")
            If UBound(sAttributes) > 0 Then
                sComponentPartsType = sAttributes(14)
                If sComponentPartsType = "Screws" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when the back-end answer is exactly "Yes"; any other answer, or a Nothing window,
    ''' gives False. The nine functions that follow differ only in the item number inside the
    ''' question name.
    ''' </summary>
    Public Shared Function CC_ComplementaryItems1Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem1 As String
            sComplementaryItem1 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #1 Included", True)
            If sComplementaryItem1 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems2Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem2 As String
            sComplementaryItem2 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #2 Included", True)
            If sComplementaryItem2 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems3Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem3 As String
            sComplementaryItem3 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #3 Included", True)
            If sComplementaryItem3 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems4Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem4 As String
            sComplementaryItem4 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #4 Included", True)
            If sComplementaryItem4 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_ComplementaryItems5Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem5 As String
            sComplementaryItem5 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #5 Included", True)
            If sComplementaryItem5 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems6Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem6 As String
            sComplementaryItem6 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #6 Included", True)
            If sComplementaryItem6 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems7Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem7 As String
            sComplementaryItem7 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #7 Included", True)
            If sComplementaryItem7 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems8Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem8 As String
            sComplementaryItem8 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #8 Included", True)
            If sComplementaryItem8 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems9Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem9 As String
            sComplementaryItem9 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #9 Included", True)
            If sComplementaryItem9 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_ComplementaryItems10Selected(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sComplementaryItem10 As String
            sComplementaryItem10 = GetQuestionCurrentBackEndValue(oWindow, "Complementary Parts", "Complementary Item #10 Included", True)
            If sComplementaryItem10 = "Yes" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_ComponentCostException(ByVal oWindow As Window) As Boolean
        ' Calculation: GC_ComponentSetPricingCalculations
        ' Use - This will be used to execute original component pricing logic so it can bypass the Paragon Pricing logic

        If Not oWindow Is Nothing Then
        End If
        Return False
    End Function

    Public Shared Function CC_ComponentCostExceptionPaint(ByVal oWindow As Window) As Boolean
        ' Calculation: GC_ComponentSetPricingCalculations
        ' Use - This will be used to execute original component pricing logic so it can bypass the Paragon Pricing logic

        If Not oWindow Is Nothing Then
            ' The part number is first read as a back-end value and profiled. When
            ' CC_IsByPartNumber is true, the part number is re-read from the question's
            ' CurrentStringValue and profiled again, so that string decides the profile and the
            ' lookup key.
            Dim bByPartNumber As Boolean
            Dim sItemProfile, sPantsGroup, sPartNumber As String
            sItemProfile = ""
            sPartNumber = ""
            sPartNumber = GetQuestionCurrentBackEndValue(oWindow, "Part", "Part Number", True)
            sItemProfile = PKProfileByPartNumber(oWindow, sPartNumber)
            sPantsGroup = GetQuestionCurrentBackEndValue(oWindow, "Part", "Part GroupID", True)
            bByPartNumber = CC_IsByPartNumber(oWindow)
            If bByPartNumber = True Then
                ' Each level of the question group and question is checked for Nothing before it
                ' is read; if either is missing, the earlier back-end part number and profile stay
                ' in use.
                If Not oWindow.QuestionGroups.Item("Part") Is Nothing Then
                    If Not oWindow.QuestionGroups.Item("Part").Questions.Item("Part Number") Is Nothing Then
                        sPartNumber = oWindow.QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue
                        sItemProfile = PKProfileByPartNumber(oWindow, sPartNumber)
                    End If
                End If
            End If

            Dim sReturn As String
            ' Only the "BPT - PAINT" profile is checked. Table "347" is searched by part number
            ' with "-" for both the assembly and the item, and any non-empty row means True.
            If sItemProfile = "BPT - PAINT" Then
                sReturn = PK_LookupAttribute(oWindow, "347", sPartNumber, "-", "-")
                If sReturn <> "" Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function

    Public Shared Function CC_SecondaryStats(ByVal oWindow As Window) As Boolean
        ' Calculation: GC_SetPricingCalculationsScreens, GC_PartsPricingCalculations 
        If Not oWindow Is Nothing Then
            ' Climbs ParentWindow links until none is left, so the stat checks below see the
            ' outermost window while the pocket answer still comes from oWindow.
            Dim TopWindow As Window = oWindow
            Do While Not TopWindow.ParentWindow Is Nothing
                TopWindow = CType(TopWindow.ParentWindow, Window)
            Loop
            Dim bAllStatExist As Boolean, iCounter As Single = 0
            Dim sStatPocket As String

            bAllStatExist = False
            sStatPocket = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True)
            If CC_IsAllStat(TopWindow) Then bAllStatExist = True
            ' ReturnStatAmt is read from the top window's common; a zero result leaves iCounter at
            ' 0, which fails both count tests below.
            If CustomValue("ReturnStatAmt", TopWindow.ParentCommon, TopWindow) <> 0 Then
                iCounter = CSng(CustomValue("ReturnStatAmt", TopWindow.ParentCommon, TopWindow))
            End If
            ' And binds tighter than Or, so this reads as (no pocket And count > 2) Or (ISV pocket
            ' on either side And count > 1 And no all-stat). For example, "No Pocket(s)" with 3
            ' stats gives True, while "Pocket on Left - ISV" with 2 stats gives True only if
            ' CC_IsAllStat is false for the top window.
            If sStatPocket = "No Pocket(s)" And iCounter > 2 Or _
                 (sStatPocket = "Pocket on Left - ISV" Or sStatPocket = "Pocket on Right - ISV") And iCounter > 1 And Not bAllStatExist Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Compares the chosen jamb depth with a base depth and returns True when the two strings are
    ''' equal. The base is normally the "Jamb Base" answer, but awning windows in the same mull
    ''' sub-group can replace it with a fixed depth.
    ''' </summary>
    Public Shared Function CC_IsBasicJamb(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bAR, bStd, bHeg, bXL As Boolean, WO As MullHelpers.SubMullGroup, w As AWindow
            bAR = False : bStd = False : bXL = False : bHeg = False

            ' Every window in the sub-group is checked, and the flags only ever turn on. One
            ' qualifying window anywhere in the group therefore sets the flag for the whole group.
            WO = MullHelpers.GetSMGFromWindow(oWindow)
            If Not WO Is Nothing Then
                If WO.WIDs.Count > 0 Then
                    For Each w In WO.WIDs
                        Dim bAwning, bHeritage, bClassic, bUltraWindow As Boolean, sQuestionValue2, sQuestionValue As String
                        bAwning = CC_IsAwning(w) : bHeritage = CC_IsHeritage(w) : bClassic = CC_IsClassic(w) : bUltraWindow = CC_IsUltra(w)
                        sQuestionValue2 = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Window Hardware", True)
                        sQuestionValue = GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)
                        ' The branches are exclusive for each window: a Heritage awning never also
                        ' counts as an Ultra awning, and an Ultra awning is XL only for the EP or
                        ' XL Crank Out models.
                        If bHeritage And bAwning Then
                            bHeg = True
                        ElseIf bUltraWindow And bAwning And ( _
                                sQuestionValue = "EP Crank Out" Or sQuestionValue = "XL Crank Out") Then
                            bXL = True
                        ElseIf bUltraWindow And bAwning Then
                            bStd = True
                        End If
                        If bAwning And sQuestionValue2.Contains("Electronic Operator") Then
                            bAR = True
                        End If
                    Next
                End If
            End If
            Dim sVar1, sVar2 As String
            ' Both jamb answers come from the wrapping of the first window in the parent common,
            ' not from oWindow itself.
            sVar1 = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            sVar2 = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base")
            If bAR = True Then
                sVar2 = ("2 3/4""")
            End If
            ' Order decides the base when several flags are set. bStd outranks bXL, which outranks
            ' bHeg, and any of them overrides the "2 3/4" set by bAR. For example, a group holding
            ' both a standard Ultra awning and a Heritage awning compares against "2 3/4".
            If bStd = True Then
                sVar2 = ("2 3/4""")
            ElseIf bXL = True Then
                sVar2 = ("3 1/4""")
            ElseIf bHeg = True Then
                sVar2 = ("3 1/2""")
            End If
            ' This is a plain string comparison, so the depth must be written exactly as the
            ' chosen base literal to match.
            If sVar1 = sVar2 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Decides whether an extension jamb price applies by testing the window against a chain of
    ''' product and depth rules; the first rule that matches returns True. The jamb answers are read
    ''' from the wrapping of the first window in the parent common, while the unit answers are read
    ''' from oWindow.
    ''' </summary>
    Public Shared Function CC_ExtJambPriceRequired(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sJambDepth, sFrameCladProfile, sFrameType, sJambType, sJambBaseError, sFrameExtDefault, sFrameExtBuildup, sOtherJambDepth, sModernTrimExt, sGlassToFrame, sModel As String, bCircleHead, bRadiusTop, bGeometric As Boolean, bIsFieldService, bIsGAVPProduct, bIsHeritage, bIsClassic, bIsForgent, bIsUltra, bIsVinyl As Boolean, sComponentType As String, bGroup As MullHelpers.SubMullGroup, bGlueUp, bRectangle, bTransom, bSwingingDoorTransom, bTiltTurn, bMultiSlide, bIsCasement As Boolean, sRepItem As String
            sJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            sJambBaseError = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base")
            sFrameExtDefault = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Default")
            sFrameExtBuildup = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Build-up")
            sOtherJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True)
            sJambType = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
            sModernTrimExt = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Modern Trim Extension Jamb", True)
            sGlassToFrame = GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Frame Prep", True)
            sFrameCladProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True)
            sFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            sRepItem = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
            bIsFieldService = CC_IsFieldService(oWindow)
            bIsGAVPProduct = CC_IsGAVPSlidingDoor(oWindow)
            bIsHeritage = CC_IsHeritage(oWindow)
            bIsClassic = CC_IsClassic(oWindow)
            bIsUltra = CC_IsUltra(oWindow)
            bIsForgent = CC_IsForgent(oWindow)
            bIsVinyl = CC_IsVinyl(oWindow)
            bRectangle = CC_IsRectangle(oWindow)
            bGeometric = CC_IsGeometric(oWindow)
            bRadiusTop = CC_IsRadiusHead(oWindow)
            bTransom = CC_IsTransom(oWindow)
            bSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
            bTiltTurn = CC_IsTiltTurn(oWindow)
            bMultiSlide = CC_IsMultiSlide(oWindow)
            bIsCasement = CC_IsCasementProduct(oWindow)
            sComponentType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)

            ' For field service, only "Complete Unit" and "Frame Only" replacement items go on.
            ' Any other item leaves the function here with the Boolean default, False.
            If bIsFieldService = True And Not sRepItem = "Complete Unit" And Not sRepItem = ("Frame Only") Then
                Exit Function
            End If

            bGlueUp = False
            bCircleHead = False
            bGroup = MullHelpers.GetSMGFromWindow(oWindow)
            Dim w As Window
            ' The circle-head and glue-up flags are true if any window in the mull sub-group is
            ' radius-head or geometric, while bRadiusTop reflects only oWindow.
            For Each w In bGroup.WIDs
                If CC_IsRadiusHead(w) Then
                    bCircleHead = True
                End If
                If CC_IsGeometric(w) Then
                    bGlueUp = True
                End If
            Next
            ' Any blank answer leaves its depth at 0. With a blank default, for example, the "less
            ' than default" half of the first test can never hold for a positive depth.
            Dim sFrameExtDepth As Single = 0, sJambDepthChoice As Single = 0, sFrameExtDepthMax As Single = 0, sFrameExtDepthDefault As Single = 0, sJambFrameExtDepth As Single = 0
            If sJambDepth <> "" Then sFrameExtDepth = Frac2Num(sJambDepth)
            If sJambBaseError <> "" Then sJambDepthChoice = Frac2Num(sJambBaseError)
            If sFrameExtDefault <> "" Then sFrameExtDepthMax = Frac2Num(sFrameExtDefault)
            If sFrameExtBuildup <> "" Then sFrameExtDepthDefault = Frac2Num(sFrameExtBuildup)
            If sOtherJambDepth <> "" Then sJambFrameExtDepth = Frac2Num(sOtherJambDepth)
            ' For Forgent units, choosing "Other" takes the depth from the Other Jamb Depth answer
            ' instead of Jamb Depth.
            If bIsForgent AndAlso sJambDepth = "Other" Then sFrameExtDepth = sJambFrameExtDepth

            ' And binds before Or, giving (depth > base And depth < default) Or (depth > default,
            ' unless a non-vinyl radius top under 5.25). For example, with base 2.75 and default
            ' 4.5, a depth of 3.5 gives True. A depth of 5 on a non-vinyl radius-top unit is
            ' excluded here and falls through to the later rules.
            If sFrameExtDepth > sJambDepthChoice And sFrameExtDepth < sFrameExtDepthMax Or (sFrameExtDepth > sFrameExtDepthMax And Not (bRadiusTop And sFrameExtDepth < 5.25 And Not bIsVinyl)) Then
                Return True
            ElseIf bIsHeritage And bIsGAVPProduct And sFrameCladProfile = "No" And sFrameExtDepth >= 4.75 And Not sFrameExtDepth = 5 Then
                Return True
            ElseIf (bIsHeritage Or bIsClassic) And bSwingingDoorTransom And sFrameExtDepth >= 4.75 Then
                Return True
            ElseIf (sFrameType = "OGEE Direct Set" Or sFrameType = "Beveled Direct Set") And Not sModel.Contains("XL") And sFrameExtDepth > 2.75 Then
                Return True
            ElseIf (sFrameType = "OGEE Direct Set" Or sFrameType = "Beveled Direct Set" And sModel.Contains("XL")) And sFrameExtDepth > 3.25 Then
                Return True
            ElseIf bTiltTurn And sFrameExtDepth = 4.5625 Then
                Return True
            ElseIf bMultiSlide And sFrameExtDepthDefault > 0 Then
                Return True
            ElseIf bIsForgent And Not bCircleHead And (bRectangle Or bGlueUp) And Not sJambType.Contains("Remove Fin") And Not sFrameExtDepth = 2.5 And Not sFrameExtDepthMax = 3 And Not sFrameExtDepth = 4.5625 Then
                Return True
            ElseIf bIsForgent And sFrameExtDepth > sJambDepthChoice And Not (bCircleHead = False And bGlueUp = False And sModel = "Glastra/Wood" And sFrameExtDepth = 4.5625) Then
                Return True
            ElseIf sComponentType = "Extension Jambs" Then
                Return True
            ElseIf sFrameExtDepth = sFrameExtDepthMax And sModernTrimExt = "Yes" And (sModel.Contains("Crank Out") Or sModel.Contains("Push Out")) Then
                Return True
            ElseIf sGlassToFrame = "Include Wood Adapter for Drywall Return" Then
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_RunCollectionPricing(ByVal oWindow As Window) As Boolean
        ' Calculation:IC_CollectionCommand  
        ' Use - This will be only be used for the parts that shows up in the drawing and does not have the unit type mull kit
        If Not oWindow Is Nothing Then
            ' The answers come from the enclosing Unit window, not from oWindow. Field-service
            ' units are judged by their Replacement Item instead of their Unit Type, so only a
            ' "Mull Kit" answer in the question used stops collection pricing.
            Dim oUnit As Window = CType(GetParentWindow(oWindow, SubUnitTypes.Unit), Window)
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Unit Type", True)
            If CC_IsFieldService(oUnit) = True Then sUnitType = GetQuestionCurrentBackEndValue(oUnit, "Unit", "Replacement Item", True)
            If Not sUnitType = "Mull Kit" Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region


End Class
