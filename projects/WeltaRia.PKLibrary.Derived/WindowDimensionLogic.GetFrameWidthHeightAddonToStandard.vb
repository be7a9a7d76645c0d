' Computes how far a unit's frame width and height differ from its standard (call) size, returning
' both offsets through ByRef arguments so other sizing code can apply them. The single method
' reads the unit's configuration answers (sash material, model, operation, clad profile, hinging,
' vintage, sill and more) through CSSharedFunctions, plus the panel count of the parent windowset.
' It then adds fixed offsets branch by branch. Sash kits take a negated pair of custom values and
' skip everything else. Other units get a height pass, run only when a "Call Height" dimension
' exists, and a width pass, run only when a "Call Width" dimension exists. Folding and multi-slide
' units hand part of the width to two companion routines on the same partial class, and pivot
' doors pull frame-to-panel offsets from a library class function.
#Region "Imports"

Imports System.Drawing
Imports ZALDETIA.Basis
Imports WeltaRia
Imports ZALDETIA.BackEnd
Imports System.Math
Imports ZALDETIA.Pricing
Imports ZALDETIA.ConflictManagement
Imports ZALDETIA.Services
Imports ZALDETIA.Reports
Imports ZALDETIA.BEConnector
Imports System.Windows.Forms
Imports AddonLogicInterface
Imports WeltaRiaPlatform
Imports ZALDETIA.Data

#End Region

Partial Public Class WindowDimensionLogic : Inherits NonCS_DimensionLogic

#Region "Overrides/Overloads"

#Region "Dimension - 10 Frame Width & Height Add-on to Standard Size"
    ''' <summary>
    ''' Both outputs are reset to zero on entry, so any value the caller passes in is discarded and
    ''' every later step adds to a known start. The order of blocks matters mainly through which arm
    ''' of each If/ElseIf chain is reached first, since only the first match in a chain applies. The
    ''' fixed amounts used are multiples of 1/32, e.g. 0.03125.
    ''' </summary>
    Public Sub GetFrameWidthHeightAddonToStandard(ByVal SourceWindow As Window, ByRef sAddWidth As Single, ByRef sAddHeight As Single)
        ' This routine is to be called from within the Frame Width & Height Add-on to
        '   Standard Size PK Dimensions or from another application wishing to know
        '   the Frame Width/Height offsets

        Dim feature As Object
        ' Stays 0 when the unit has no parent windowset, or when that windowset lacks a "Number of
        ' Panels Wide" layout question. In that case none of the width cases keyed to 1, 2, 3 or 4
        ' panels match, and the folding-door add-on multiplies the call width by 0 − 1 = −1.
        Dim sParentWindowsetTotalWindowsWide As Single
        Dim bExteriorDoor As Boolean
        Dim bComplimentaryProduct As Boolean
        Dim bNonComplimentaryUsingComplimentarySizing As Boolean
        Dim bVinyl As Boolean
        Dim bCustomDoorPanel As Boolean
        Dim bIsCGImyQ As Boolean

        ' Held as Object so it can be compared with "Fiberglass" and also searched with
        ' Contains("Steel") through late binding. The material decides which of the door branches
        ' below applies.
        feature = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)

        ' ***** INITIALIZE INPUT ARGUMENTS FOR RECALCULATION *****
        sAddWidth = 0
        ' Zeroing here also fixes the result for the early exit when the series name is missing:
        ' both offsets come back as 0.
        sAddHeight = 0

        bExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        bVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        bCustomDoorPanel = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        bComplimentaryProduct = CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow)
        bNonComplimentaryUsingComplimentarySizing = CSSharedFunctions.CC_IsNonComplementaryUsingComplementarySizing(SourceWindow)
        bIsCGImyQ = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)

        ' A sash kit gets only the two custom offsets, negated. The whole height and width logic
        ' in the Else is skipped for it, so no sill, astragal or panel-count adjustment is ever
        ' added to a kit.
        If CSSharedFunctions.CC_IsSashKit(SourceWindow) Then
            ' Negation turns the custom value into a reduction: a returned width offset of 0.5
            ' gives sAddWidth = −0.5.
            sAddWidth = -CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", SourceWindow.ParentCommon, SourceWindow)
            sAddHeight = -CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", SourceWindow.ParentCommon, SourceWindow)
            'LOOK AT CODE IN CC_IsSashKit - OFFSETS NEED TO MIRROR EACH OTHER
        Else
            Dim family As String
            family = SourceWindow.SeriesName.ToString
            ' Leaving here returns the zeroed offsets, because no family-specific rule can be
            ' chosen without a series name.
            If (family = vbNullString) Then Exit Sub
            Dim Model As String
            Model = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
            Dim sSill As String
            ' The sill comes from a custom string function rather than a Unit question, and is
            ' tested below with Contains. Any sill name holding "Adjustable", "Bumper", "Recessed"
            ' or an ADA label therefore triggers those branches.
            sSill = CSSharedFunctions.CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)
            Dim Operation As String
            Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
            Dim sPanelStyle As String, sHinging As String, sCladProfile As String, sVintage As String, sLateralYesNo As String, sDoorDirection As String, sPivotHeight As String, sFrameThickness As String, sPanelThickness As String, sRadiusStop As String

            sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
            sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
            sCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Clad Profile", True)
            sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)
            sDoorDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite for Which Door", True)
            sPivotHeight = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)

            sFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True)
            sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True)
            sRadiusStop = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Radius Blind Stop/Casing", True)

            ' Both checks are needed. A free-standing unit has no parent windowset, and the lookup
            ' by question name gives Nothing when the layout lacks that question.
            If (SourceWindow.ParentWindowset IsNot Nothing) Then
                If (SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing) Then
                    sParentWindowsetTotalWindowsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            ' ********** set Frame Heights Standard Size add-on
            If (SourceWindow.Dimensions("Call Height") IsNot Nothing) Then
                ' Any feature containing "Steel" is excluded here, as in the width block, so
                ' steel exterior doors take the steel height branch below.
                If (bExteriorDoor And feature <> "Fiberglass" And Not feature.contains("Steel") And Not bVinyl And sDoorDirection <> "For Fiberglass Door") Then
                    ' Wood-type exterior doors first get a base offset chosen by family and
                    ' operation. Vivante skips this base and relies on its own clad-profile table
                    ' further down. Example: a VistaLuxe outswing complementary door gets +0.1875
                    ' twice, i.e. +0.375.
                    If (family <> "Vivante Windows and Doors") Then
                        If ((family = "VistaLuxe Collection") And (Operation = "Outswing")) Then
                            sAddHeight = sAddHeight + 0.1875
                            If (bComplimentaryProduct = True) Then
                                sAddHeight = sAddHeight + 0.1875
                            End If
                        ElseIf ((family = "VistaLuxe Collection") And (Operation = "Inswing") And bComplimentaryProduct) Then
                            sAddHeight = sAddHeight - 0.0625                    'leave in place for FC, Aug'07 spec sheets appear correct as is
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing")) Then
                            sAddHeight = sAddHeight - 0.125                     'acc to FC drawings, not liniar frame
                        ElseIf ((family = "Classic Series") And (Operation = "Outswing")) Then
                            sAddHeight = sAddHeight + 0.125
                        End If
                    End If

                    ' The thicker-frame answer adds a quarter to outswing height here, and the
                    ' width block adds +0.5 for the same answer, so one answer changes both axes.
                    If ((Operation = "Outswing") And (sFrameThickness = "Yes")) Then
                        sAddHeight = sAddHeight + 0.25
                    End If

                    ' This chain runs after the base offset, so its amounts stack on it. Worked
                    ' case: a VistaLuxe outswing, complementary door with frame thickness "Yes"
                    ' and clad profile "No Sill" gives 0.1875 + 0.1875 + 0.25 − 0.65625 =
                    ' −0.03125.
                    If ((family = "VistaLuxe Collection") And (Operation = "Inswing")) Then
                        ' Check for the VistaLuxe 2.0 inswing door sill type
                        Dim Is20InswingVLSill As Boolean = CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(SourceWindow)

                        ' The 2.0 sill check is always evaluated, but it counts only when neither
                        ' the thermal-break ADA profile nor "No Sill" matched, since it is the
                        ' last ElseIf.
                        If (sCladProfile = "ADA-compliant w/ Thermal Break") Then
                            sAddHeight = sAddHeight + 0.03125
                            If (bComplimentaryProduct = True) Then
                                sAddHeight = sAddHeight - 0.0625
                            End If
                        ElseIf sCladProfile = "No Sill" Then
                            sAddHeight = sAddHeight - 0.46875
                            If (bComplimentaryProduct = True) Then
                                sAddHeight = sAddHeight - 0.0625
                            End If
                        ElseIf Is20InswingVLSill = True Then
                            sAddHeight = sAddHeight + 0.1875
                        End If

                    ElseIf ((family = "VistaLuxe Collection") And (Operation = "Outswing")) Then
                        ' VistaLuxe outswing reductions grow as the sill drops: −0.15625 with
                        ' thermal break, −0.40625 without, and −0.65625 for no sill. Any other
                        ' profile keeps the base offset.
                        If (sCladProfile = "ADA-compliant w/ Thermal Break") Then
                            sAddHeight = sAddHeight - 0.15625
                        ElseIf (sCladProfile = "ADA-compliant w/o Thermal Break") Then
                            sAddHeight = sAddHeight - 0.40625
                        ElseIf (sCladProfile = "No Sill") Then
                            sAddHeight = sAddHeight - 0.65625
                        End If
                    ElseIf ((family = "Vivante Windows and Doors") And (Operation = "Outswing")) Then
                        ' Vivante inswing and outswing use the same profile amounts. "Mahogany -
                        ' No Edge Glue" and "Custom Species Wood Sill" are matched explicitly but
                        ' add nothing, so the offset from the earlier blocks stands.
                        If (sCladProfile = "ADA-compliant w/ Thermal Break") Then
                            sAddHeight = sAddHeight - 1.375
                        ElseIf (sCladProfile = "ADA-compliant w/o Thermal Break") Then
                            sAddHeight = sAddHeight - 1.375
                        ElseIf (sCladProfile = "No Sill") Then
                            sAddHeight = sAddHeight - 0.75
                        ElseIf (sCladProfile = "Weep") Then
                            sAddHeight = sAddHeight + 0.0625
                        ElseIf (sCladProfile = "Mahogany - No Edge Glue") Or (sCladProfile = "Custom Species Wood Sill") Then
                            sAddHeight = sAddHeight + 0
                        End If
                    ElseIf ((family = "Vivante Windows and Doors") And (Operation = "Inswing")) Then
                        If (sCladProfile = "ADA-compliant w/ Thermal Break") Then
                            sAddHeight = sAddHeight - 1.375
                        ElseIf (sCladProfile = "ADA-compliant w/o Thermal Break") Then
                            sAddHeight = sAddHeight - 1.375
                        ElseIf (sCladProfile = "No Sill") Then
                            sAddHeight = sAddHeight - 0.75
                        ElseIf (sCladProfile = "Weep") Then
                            sAddHeight = sAddHeight + 0.0625
                        ElseIf (sCladProfile = "Mahogany - No Edge Glue") Or (sCladProfile = "Custom Species Wood Sill") Then
                            sAddHeight = sAddHeight + 0
                        End If
                    ElseIf (sPanelStyle = "Adjustable Wood Cap") Then
                        ' This arm is reached only by families other than VistaLuxe and Vivante,
                        ' or by those families with an operation other than Inswing or Outswing.
                        ' The first matching panel-style or profile rule wins and the rest are
                        ' skipped.
                        sAddHeight = sAddHeight - 0.21875
                    ElseIf ((sCladProfile = "ADA-compliant w/ Thermal Break") And (Operation = "Inswing")) Then
                        sAddHeight = sAddHeight - 0.71875
                    ElseIf ((sCladProfile = "ADA-compliant w/ Thermal Break") And (Operation = "Outswing")) Then
                        sAddHeight = sAddHeight - 0.375
                    ElseIf ((sCladProfile = "ADA-compliant w/o Thermal Break") And (Operation = "Outswing")) Then
                        sAddHeight = sAddHeight - 0.625
                    ElseIf (Operation = "Inswing" And sCladProfile = "Mahogany - No Edge Glue") Or (sCladProfile = "Mahogany - Edge Glue") Or (sCladProfile = "Oak - Edge Glue") Or (sCladProfile = "Custom Species Wood Sill") Then
                        sAddHeight = (sAddHeight + 0.53125)
                    ElseIf ((sCladProfile = "Aluminum Low Profile") And (Operation = "Outswing")) Then
                        sAddHeight = sAddHeight - 0.21875
                    End If
                ElseIf ((feature = "Fiberglass") And (bNonComplimentaryUsingComplimentarySizing = False) And (bExteriorDoor = True) And Not bVinyl) Then
                    If ((Operation = "Outswing") And (sFrameThickness = "Yes")) Then
                        sAddHeight = sAddHeight + 0.25
                    End If

                    Dim sHeight As Single
                    sHeight = SourceWindow.Height
                    ' Both height cases add the same amount, so 6.75 or any other height gives
                    ' +0.46875 inswing and +0.28125 outswing.
                    If (Operation = "Inswing") Then
                        Select Case sHeight
                            Case 6.75
                                sAddHeight = sAddHeight + 0.46875
                            Case Else '7
                                sAddHeight = sAddHeight + 0.46875
                        End Select
                    ElseIf (Operation = "Outswing") Then
                        Select Case sHeight
                            Case 6.75
                                sAddHeight = sAddHeight + 0.28125
                            Case Else '7
                                sAddHeight = sAddHeight + 0.28125
                        End Select
                    End If
                    ' ***** FIBERGLASS DOORS - SDLT AND STEEL DOORS INCLUDE SILL IN SIZE *****
                    If (sSill.Contains("Adjustable")) Then
                        ' Sill and clad-profile reductions form one chain, and an adjustable sill
                        ' wins over any ADA or low-profile rule. A fiberglass inswing door with an
                        ' adjustable sill therefore ends at 0.46875 − 0.21875 = 0.25, not 0.46875
                        ' − 0.71875.
                        sAddHeight = sAddHeight - 0.21875
                    ElseIf (sCladProfile = "ADA-compliant w/ Thermal Break" And Operation = "Inswing") Then
                        sAddHeight = sAddHeight - 0.71875
                    ElseIf (sCladProfile = "ADA-compliant w/ Thermal Break" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.375
                    ElseIf (sCladProfile = "ADA-compliant w/o Thermal Break" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.625
                    ElseIf (sCladProfile = "Aluminum Low Profile" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.21875
                    End If
                ElseIf ((feature = "Fiberglass") And (bNonComplimentaryUsingComplimentarySizing = True) And (bExteriorDoor = True) And Not bVinyl) Then
                    ' A Select Case True with only Case Else always runs, so the amount is fixed
                    ' per operation: −1.0625 inswing and −1.1875 outswing.
                    If (Operation = "Inswing") Then
                        Select Case True
                            Case Else '6-10 and 7-0
                                sAddHeight = sAddHeight - 1.0625
                        End Select
                    ElseIf (Operation = "Outswing") Then
                        Select Case True
                            Case Else '6-10 and 7-0
                                sAddHeight = sAddHeight - 1.1875
                        End Select
                    End If

                    ' ***** FIBERGLASS DOORS - SDLT AND STEEL DOORS INCLUDE SILL IN SIZE *****
                    If (sSill.Contains("Adjustable")) Then
                        sAddHeight = sAddHeight - 0.21875
                    ElseIf (sCladProfile = "ADA-compliant w/ Thermal Break" And Operation = "Inswing") Then
                        sAddHeight = sAddHeight - 0.71875
                    ElseIf (sCladProfile = "ADA-compliant w/ Thermal Break" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.375
                    ElseIf (sCladProfile = "ADA-compliant w/o Thermal Break" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.625
                    ElseIf (sCladProfile = "Aluminum Low Profile" And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 0.21875
                    ElseIf (Operation = "Inswing") And (sCladProfile = "Mahogany - No Edge Glue") Or (sCladProfile = "Mahogany - Edge Glue") Or (sCladProfile = "Oak - Edge Glue") Or (sCladProfile = "Custom Species Wood Sill") Then
                        sAddHeight = sAddHeight + 0.53125
                    End If
                ElseIf (feature.contains("Steel") And bExteriorDoor = True And Not bVinyl) Then
                    ' Steel doors are matched by any material containing "Steel". The
                    ' adjustable-sill inswing case subtracts two amounts in turn, −0.96875 then
                    ' −0.0625, for −1.03125 in total.
                    If (Operation = "Inswing" And sSill.Contains("Adjustable")) Then
                        ' Only Case Else exists, so every steel material takes the same reduction.
                        Select Case feature
                            Case Else '6/10 Steel
                                sAddHeight = sAddHeight - 0.96875
                        End Select

                        sAddHeight = sAddHeight - 0.0625
                    ElseIf (Operation = "Outswing" And sSill.Contains("Bumper")) Then
                        sAddHeight = sAddHeight - 1.46875
                    ElseIf (sSill.Contains("ADA-compliant w/ Thermal Break") And Operation = "Inswing") Then
                        sAddHeight = sAddHeight - 1.96875
                    ElseIf (sSill.Contains("ADA-compliant w/ Thermal Break") And Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 1.96875
                    End If
                End If

                ' *********** CUSTOM DOOR PANELS SDLT FIXED DIRECT SET CHANGE ********************
                If sHinging = "SDLT" And sDoorDirection = "Fixed - Direct Set" And sSill.Contains("Adjustable") Then
                    ' This check runs after the material chain and apart from it. An SDLT fixed
                    ' direct-set unit with an adjustable sill gets this reduction on top of
                    ' whatever the material branch already applied.
                    If (Operation = "Inswing") Then
                        sAddHeight = sAddHeight - 1.0625
                    ElseIf (Operation = "Outswing") Then
                        sAddHeight = sAddHeight - 1.1875
                    End If

                    ' The outer condition already requires an adjustable sill, so this always
                    ' applies inside the block. The totals are −1.28125 inswing and −1.40625
                    ' outswing.
                    If sSill.Contains("Adjustable") Then
                        sAddHeight = sAddHeight - 0.21875
                    End If
                End If

                ' ********* Double and single hung height add-on to standard size
                If (CSSharedFunctions.CC_IsDoubleHung(SourceWindow) Or CSSharedFunctions.CC_IsSingleHung(SourceWindow)) And Not CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
                    ' Non-vinyl hung windows get +0.1875 only when the vintage is Sterling or XL
                    ' Sterling and the unit is either mulled or bay, or half-in-square-out with
                    ' panel thickness "Yes".
                    Dim iWindowType As Integer
                    Dim bSterling As Boolean, bMulledOrBay As Boolean
                    Dim iHalfInSquareOut As Integer
                    iWindowType = SourceWindow.WindowType
                    bSterling = (sVintage = "Sterling" Or sVintage = "XL Sterling")
                    bMulledOrBay = (iWindowType = WindowTypes.vsaDoubleHungMulled Or _
                        iWindowType = WindowTypes.vsaSingleHungMulled Or _
                        iWindowType = WindowTypes.vsaDoubleHungBay Or _
                        iWindowType = WindowTypes.vsaSingleHungBay)
                    If (CSSharedFunctions.CC_IsHalfInSquareOut(SourceWindow)) Then
                        If (sPanelThickness = "Yes") Then
                            ' Assigning True to an Integer stores −1, and False stores 0. In the
                            ' test below only a nonzero value counts as true.
                            iHalfInSquareOut = True
                        Else
                            iHalfInSquareOut = False
                        End If
                    Else
                        iHalfInSquareOut = 0
                    End If
                    ' Example: a Sterling double-hung bay unit adds 0.1875, while a Sterling
                    ' single unit that is not half-in-square-out adds nothing.
                    If (bSterling And (bMulledOrBay Or iHalfInSquareOut)) Then
                        sAddHeight = sAddHeight + 0.1875
                    End If
                End If

                ' *************************
                sAddHeight = sAddHeight + CSSharedFunctions.CustomValue("ReturnFloorSillOffset", SourceWindow.ParentCommon, SourceWindow)
                ' *************************
                ' ********* Call Width Add-on to Standard Size
                If (CSSharedFunctions.CC_IsVinyl(SourceWindow) And CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) And _
                    family = "Windquest Series" And Not (CSSharedFunctions.CC_IsCustomSizeUnit(SourceWindow)) AndAlso _
                    SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName = "6-10") Then

                    ' This width adjustment sits inside the Call Height block, so it needs that
                    ' dimension, and it reads the displayed call-size answers. Only a vinyl
                    ' Windquest sliding door at "6-10" height that is not a custom-size unit
                    ' qualifies.
                    Dim sCallWidth As String
                    sCallWidth = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName

                    ' The two size lists do not overlap, so at most one reduction applies. Call
                    ' width "6-0" gives −0.5, "3-4" gives −0.25, and any other size leaves the
                    ' width unchanged.
                    If (sCallWidth = "5-0" Or sCallWidth = "6-0" Or sCallWidth = "6-6" Or sCallWidth = "8-0") Then
                        sAddWidth = sAddWidth - 0.5
                    End If

                    If (sCallWidth = "2-10" Or sCallWidth = "3-4" Or sCallWidth = "4-4") Then
                        sAddWidth = sAddWidth - 0.25
                    End If
                End If

                ' *************************
                If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)) Then
                    ' Folding units add a large height offset that includes the bottom view:
                    ' 3.671875 with a recessed sill, otherwise 5.125.
                    If (sSill.Contains("Recessed")) Then
                        sAddHeight = sAddHeight + 3.671875       'based on bottom view size and including sill
                    Else
                        sAddHeight = sAddHeight + 5.125          'based on actual bottom view size
                    End If
                    ' *************************
                End If

                ' *************************
                If (CSSharedFunctions.CC_IsMultiSlide(SourceWindow)) Then
                    ' Multi-slide units always add 2.4375 to height. This check is separate from
                    ' the folding one, so a unit matching both would add both amounts.
                    sAddHeight = sAddHeight + 2.4375
                End If

                ' *************************
                If ((family = "Latitude Series") And (sVintage = "1998 Size Spec") And (CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) Or (CSSharedFunctions.CC_IsTripleSlider(SourceWindow)))) Then
                    ' The 1998 size spec for Latitude double and triple sliders adds +0.125 to
                    ' height here, and the matching width block below subtracts 0.125.
                    sAddHeight = sAddHeight + 0.125
                End If

                'Pivot door height adjust for door panels greater than Standard
                If (CSSharedFunctions.CC_IsPivotDoor(SourceWindow)) Then
                    ' Pivot doors where CC_IsVistaLuxeAL is true are excluded. Others add the top
                    ' and bottom frame-to-panel offsets, which the library class function, called
                    ' by number and by class and method name, returns as an OffsetSettings
                    ' structure.
                    If (Not (CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow))) Then
                        Dim mystruct As OffsetSettings = CType(LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", SourceWindow), OffsetSettings)
                        sAddHeight = sAddHeight + (mystruct.BottomOffset + mystruct.TopOffset)
                    End If
                End If
            End If 'NOTHING for Dimensions("Call Height")

            ' Width logic does not depend on the height block and runs only when a Call Width
            ' dimension exists. It is still skipped for sash kits and for units without a series
            ' name.
            If (SourceWindow.Dimensions("Call Width") IsNot Nothing) Then
                ' This uses the same wood exterior door test as the height block, but without the
                ' fiberglass-sidelite exclusion. Vivante gets no width add-on from this arm.
                If (bExteriorDoor And feature <> "Fiberglass" And Not feature.contains("Steel") And Not bVinyl) Then
                    If (family <> "Vivante Windows and Doors") Then
                        ' The arms are tried in order and keyed to panel count and hinging. For
                        ' example, a non-Classic outswing single door not hinged SDLT gets
                        ' +0.59375, and with hinging "S" the later check subtracts 0.09375, giving
                        ' +0.5.
                        If ((family <> "Classic Series") And (Operation = "Outswing") And (sHinging <> "SDLT") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 1)) Then
                            sAddWidth = sAddWidth + 0.59375
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sHinging = "SDLT") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 1)) Then
                            sAddWidth = sAddWidth + 0.5
                        ElseIf ((family = "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 1)) Then
                            sAddWidth = sAddWidth + 1.09375
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 2)) Then
                            ' covers the big 2u pull 1 1/8 finger pull double door
                            sAddWidth = sAddWidth + 0.6875
                        ElseIf ((family = "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 2)) Then
                            ' covers the big 2u pull 1 1/8 finger pull double door
                            sAddWidth = sAddWidth + 1.1875
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 3) And (sHinging <> "SSS")) Then
                            sAddWidth = sAddWidth + 0.75
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 3) And (sHinging = "SSS")) Then
                            sAddWidth = sAddWidth + 0.875
                        ElseIf ((family = "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 3) And (sHinging <> "SSS")) Then
                            ' covers the big 3u pull 1 1/8 finger pull triple door
                            sAddWidth = sAddWidth + 1.25
                        ElseIf ((family = "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 3) And (sHinging = "SSS")) Then
                            ' covers the big 3u pull 1 1/8 finger pull triple door
                            sAddWidth = sAddWidth + 1.375
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 4) And (sHinging <> "SSSS")) Then
                            sAddWidth = sAddWidth + 0.90625
                        ElseIf ((family <> "Classic Series") And (Operation = "Outswing") And (sLateralYesNo <> "Yes") And (sParentWindowsetTotalWindowsWide = 4) And (sHinging = "SSSS")) Then
                            sAddWidth = sAddWidth + 1.03125
                        End If

                        If ((Operation = "Outswing") And (sParentWindowsetTotalWindowsWide = 1) And (sHinging = "S")) Then
                            sAddWidth = sAddWidth - 0.09375
                        End If

                        ' This adds to whatever panel-count arm applied. A Classic outswing double
                        ' door with the thicker frame gets 1.1875 + 0.5 = 1.6875.
                        If ((Operation = "Outswing") And (sFrameThickness = "Yes")) Then
                            sAddWidth = sAddWidth + 0.5
                        End If
                    End If
                ElseIf ((feature = "Fiberglass") And (Not bNonComplimentaryUsingComplimentarySizing) And (bExteriorDoor = True) And (Not bIsCGImyQ) And (Not bVinyl)) Then
                    ' Fiberglass doors without complementary sizing, and where CC_IsCGImyQ is
                    ' false, take this arm. A double-wide unit gets +0.125 inswing or +0.875
                    ' outswing, and every other panel count, including 0, falls to the hinging
                    ' arms.
                    If (sParentWindowsetTotalWindowsWide = 2) Then
                        If (Operation = "Inswing") Then
                            Select Case True
                                Case Else '6-0
                                    sAddWidth = sAddWidth + 0.125
                            End Select
                        ElseIf (Operation = "Outswing") Then
                            Select Case True
                                Case Else '6-0
                                    sAddWidth = sAddWidth + 0.875
                            End Select
                        End If
                    Else
                        ' Inswing non-SDLT adds nothing and both outswing hingings add +0.625, so
                        ' only inswing SDLT (+0.125) differs by hinging.
                        If ((Operation = "Inswing") And (sHinging <> "SDLT")) Then
                            sAddWidth = sAddWidth + 0
                        ElseIf ((Operation = "Inswing") And (sHinging = "SDLT")) Then
                            sAddWidth = sAddWidth + 0.125
                        ElseIf ((Operation = "Outswing") And (sHinging <> "SDLT")) Then
                            sAddWidth = sAddWidth + 0.625
                        ElseIf ((Operation = "Outswing") And (sHinging = "SDLT")) Then
                            sAddWidth = sAddWidth + 0.625
                        End If
                    End If

                    If ((Operation = "Outswing") And (sFrameThickness = "Yes")) Then
                        sAddWidth = sAddWidth + 0.5
                    End If
                Else
                    ' This arm needs all five conditions. A fiberglass unit that matches neither
                    ' fiberglass arm, e.g. one using complementary sizing where CC_IsCGImyQ is
                    ' false, gets no material width add-on, since the Else handles only steel.
                    If ((feature = "Fiberglass") And (bNonComplimentaryUsingComplimentarySizing = True) And (bExteriorDoor = True) And (bIsCGImyQ = True) And (Not bVinyl)) Then
                        If (sParentWindowsetTotalWindowsWide = 2) Then
                            If (Operation = "Inswing") Then
                                Select Case True
                                    Case Else '6-0
                                        sAddWidth = sAddWidth - 0.0625
                                End Select
                            ElseIf (Operation = "Outswing") Then
                                Select Case True
                                    Case Else
                                        sAddWidth = sAddWidth + 0.6875
                                End Select
                            End If
                        Else
                            If ((Operation = "Inswing") And (sHinging <> "SDLT")) Then
                                sAddWidth = sAddWidth - 0.125
                            ElseIf ((Operation = "Inswing") And (sHinging = "SDLT")) Then
                                sAddWidth = sAddWidth - 0.125
                            ElseIf ((Operation = "Outswing") And (sHinging <> "SDLT")) Then
                                sAddWidth = sAddWidth + 0.5
                            ElseIf ((Operation = "Outswing") And (sHinging = "SDLT")) Then
                                sAddWidth = sAddWidth + 0.625
                            End If
                        End If

                        ' The thicker-frame width add-on here is +0.375, against +0.5 in the other
                        ' door arms.
                        If ((Operation = "Outswing") And (sFrameThickness = "Yes")) Then
                            sAddWidth = sAddWidth + 0.375
                        End If

                    Else
                        ' Steel width depends only on operation: −0.125 inswing and +0.875
                        ' outswing. No exterior-door test is made in this Else, so any unit whose
                        ' material contains "Steel" and that missed the earlier arms takes it.
                        If (feature.contains("Steel")) Then
                            If (Operation = "Inswing") Then
                                sAddWidth = sAddWidth - 0.125
                            ElseIf (Operation = "Outswing") Then
                                sAddWidth = sAddWidth + 0.875
                            End If
                        End If
                    End If
                End If 'feature = fiberglass

                ' VistaLuxe exterior doors and swinging-door transoms get a hinging-based offset
                ' when they are complementary, use complementary sizing, or are Heritage. The
                ' transom answer chooses the case for a transom, while an exterior door is matched
                ' by its panel count and all-stationary state.
                If (bExteriorDoor Or CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)) Then
                    If (family = "VistaLuxe Collection") Then
                        If (bComplimentaryProduct Or bNonComplimentaryUsingComplimentarySizing Or CSSharedFunctions.CC_IsHeritage(SourceWindow)) Then
                            Dim sTransomConfig As String
                            Dim bAllStat As Boolean
                            sTransomConfig = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door Hinging", True)

                            bAllStat = CSSharedFunctions.CC_IsAllStat(SourceWindow)

                            ' The arms are tested in order. A single all-stationary door gets
                            ' −0.375 inswing or +0.125 outswing, a single door with an active
                            ' panel gets −0.375 or +0.21875, and any wider door gets −0.59375 or
                            ' +0.09375.
                            If ((bExteriorDoor And sParentWindowsetTotalWindowsWide = 1 And bAllStat) Or (sTransomConfig = "For 1 Wide Stationary")) Then
                                If (Operation = "Inswing") Then
                                    sAddWidth = sAddWidth - 0.375
                                ElseIf (Operation = "Outswing") Then
                                    sAddWidth = sAddWidth + 0.125
                                End If
                            ElseIf ((bExteriorDoor And sParentWindowsetTotalWindowsWide = 1 And Not (bAllStat)) Or (sTransomConfig = "For 1 Wide Active")) Then
                                If (Operation = "Inswing") Then
                                    sAddWidth = sAddWidth - 0.375
                                ElseIf (Operation = "Outswing") Then
                                    sAddWidth = sAddWidth + 0.21875
                                End If
                            ElseIf ((bExteriorDoor And sParentWindowsetTotalWindowsWide > 1) Or (sTransomConfig = "For Non-1 Wide")) Then
                                If (Operation = "Inswing") Then
                                    sAddWidth = sAddWidth - 0.59375
                                ElseIf (Operation = "Outswing") Then
                                    sAddWidth = sAddWidth + 0.09375
                                End If
                            End If
                        End If
                    End If
                End If

                ' Folding Door Width changes
                If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)) Then
                    ' The companion routine adjusts sAddWidth by reference first. Then the call
                    ' width, or failing that the individual panel width, is multiplied by one less
                    ' than the panel count, so the offset covers the panels beyond the first.
                    GetFrameWidthHeightAddonToStandard_FoldingDoorWidthOffset(SourceWindow, sAddWidth)
                    'From CC Folding Door Width PK
                    If (SourceWindow.Dimensions("Call Width").Value > 0) Then
                        ' Example: call width 36 with 3 panels wide adds 36 × 2 = 72. If there is
                        ' no positive call width but the unit has a width, the individual panel
                        ' width is used instead; with neither, nothing more is added.
                        sAddWidth = sAddWidth + (SourceWindow.Dimensions("Call Width").Value * (sParentWindowsetTotalWindowsWide - 1))
                    ElseIf (SourceWindow.Width > 0) Then
                        'From CC Folding Door Width PK
                        'We now know the nominal size has been defined or coded up somehow
                        'Implicit definition - Slot width * number of slots

                        Dim pafMe As Dimension = SourceWindow.Dimensions.Item("Individual Panel Width")
                        ' The panel-width dimension may be missing or zero, and in both cases
                        ' nothing is added.
                        If (pafMe IsNot Nothing) Then
                            If (pafMe.Value > 0) Then
                                sAddWidth = sAddWidth + (pafMe.Value * (sParentWindowsetTotalWindowsWide - 1))
                            End If
                        End If
                    End If
                End If

                Dim feature2 As String
                Dim iPanels As Single
                Dim Pocket As String
                ' Multi-slide doors count pockets as extra panel slots. iPanels starts at the
                ' windowset's panel count and rises by 2 for pockets on both sides, or by 1 for a
                ' single OSV pocket on either side.
                If (CSSharedFunctions.CC_IsMultiSlide(SourceWindow) = True) Then
                    '//Using the manual adjust, set the value of the adjustable to the total number of panel
                    Pocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True)

                    iPanels = sParentWindowsetTotalWindowsWide

                    feature2 = Pocket
                    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
                    If feature2 = "Pocket on Both Sides" Then
                        iPanels = iPanels + 2
                    End If
                    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
                    If feature2 = "Pocket on Left - OSV" Or feature2 = "Pocket on Right - OSV" Then
                        iPanels = iPanels + 1
                    End If

                    ' The companion routine runs before the per-panel add-on, which then uses
                    ' iPanels. For example, 4 panels with pockets on both sides gives iPanels 6,
                    ' so a 36 call width adds 36 × 5 = 180.
                    GetFrameWidthHeightAddonToStandard_MultiSlideDoorWidthOffset(SourceWindow, sAddWidth)
                    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////
                    'From CC Multi Slide Width PK
                    If (SourceWindow.Dimensions("Call Width").Value > 0) Then
                        sAddWidth = sAddWidth + (SourceWindow.Dimensions("Call Width").Value * (iPanels - 1))
                    ElseIf (SourceWindow.Width > 0) Then
                        'From CC Multi Slide Width PK
                        'We now know the nominal size has been defined or coded up somehow
                        'Implicit definition - Slot width * number of slots

                        Dim pafMe As Dimension = SourceWindow.Dimensions.Item("Individual Panel Width")
                        If (pafMe IsNot Nothing) Then
                            If (pafMe.Value > 0) Then
                                sAddWidth = sAddWidth + (pafMe.Value * (iPanels - 1))
                            End If
                        End If
                    End If

                End If
                'END FOLDING DOOR CALL WIDTH CHANGE

                'Pivot door width adjust for door panels greater than Standard
                If (CSSharedFunctions.CC_IsPivotDoor(SourceWindow)) Then
                    If (Not (CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow))) Then

                        ' This is the same library lookup as in the height block; here the left
                        ' and right side offsets are summed into the width.
                        Dim mystruct As OffsetSettings = CType(LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", SourceWindow), OffsetSettings)
                        sAddWidth = sAddWidth + (mystruct.LeftSideOffset + mystruct.RightSideOffset)
                    End If
                End If

                ' Four-wide sliding doors in the Heritage, Ultra or VistaLuxe families get +0.25
                ' when the vintage is one of those listed. They also get it when the frame
                ' thickness answer is 2 1/4", or when that answer is blank and the panel thickness
                ' is 2 1/4".
                If CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) And (family = "Heritage Series" Or family = "Ultra Series" Or family = "VistaLuxe Collection") And sParentWindowsetTotalWindowsWide = 4 And (sVintage = "#217" Or sVintage = "#218 Lock Location" Or sVintage = "#418" Or sVintage = "#918" Or sVintage = "#220" Or sVintage = "Pre-#220" Or (sFrameThickness = "2 1/4""" Or (sFrameThickness = "" And sPanelThickness = "2 1/4"""))) Then
                    sAddWidth = sAddWidth + 0.25
                End If

                ' This mirrors the +0.125 height add-on for the same Latitude 1998 double and
                ' triple sliders.
                If (family = "Latitude Series") And (sVintage = "1998 Size Spec") And (CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) Or CSSharedFunctions.CC_IsTripleSlider(SourceWindow)) Then
                    sAddWidth = sAddWidth - 0.125
                End If

                ' The astragal answer is trimmed before matching, and only the two no-astragal gap
                ' choices change the width. The amount depends on the gap, on the operation
                ' re-read from the Unit question, and on whether the unit is a VistaLuxe exterior
                ' door.
                Select Case Trim(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True))
                    Case "No Astragal - 3/8"" Gap"
                        Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
                            Case "Inswing"
                                If (family = "VistaLuxe Collection" And bExteriorDoor) Then
                                    sAddWidth = sAddWidth - 0.65625
                                Else 'Default///
                                    sAddWidth = sAddWidth - 0.5625
                                End If
                            Case "Outswing"
                                If (family = "VistaLuxe Collection" And bExteriorDoor) Then
                                    sAddWidth = sAddWidth - 0.59375
                                Else 'Default///
                                    sAddWidth = sAddWidth - 0.625
                                End If
                        End Select
                    Case "No Astragal - 1/2"" Gap"
                        Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
                            Case "Inswing"
                                If (family = "VistaLuxe Collection" And bExteriorDoor) Then
                                    sAddWidth = sAddWidth - 0.53125
                                Else 'Default///
                                    sAddWidth = sAddWidth - 0.4375
                                End If
                            Case "Outswing"
                                If (family = "VistaLuxe Collection" And bExteriorDoor) Then
                                    sAddWidth = sAddWidth - 0.46875
                                Else 'Default///
                                    sAddWidth = sAddWidth - 0.5
                                End If
                        End Select
                End Select

                ' This second pass re-reads the astragal answer and adds a small correction for
                ' inswing units three panels wide that are not VistaLuxe exterior doors. For
                ' example, inswing with the 3/8 gap ends at −0.5625 + 0.03125 = −0.53125.
                Select Case Trim(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True))
                    Case "No Astragal - 3/8"" Gap", "No Astragal - 1/2"" Gap"
                        If Not (family = "VistaLuxe Collection" And bExteriorDoor) Then
                            If (CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True) = "Inswing") And sParentWindowsetTotalWindowsWide = 3 Then
                                sAddWidth = sAddWidth + 0.03125
                            End If
                        End If
                End Select
            End If 'NOTHING for Dimensions("Call Width")
        End If
    End Sub
#End Region

#End Region

End Class
