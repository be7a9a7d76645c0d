' Builds the parts list of one sliding patio sash panel. It reads the window's configuration
' answers, works out the part colors, and adds rail, stile, rebar, glazing bead, glass shim,
' interlock, weatherpile and astragal parts to oAssembly through CreatePartByLookup. It first
' picks the panel sub-unit whose position matches oAssembly.Name within a two-, three- or
' four-wide unit. It then walks the rotated glass segments of that panel; for each edge, cut
' lengths come either from the unit width split by the panel count or from the unit height less
' fixed offsets. One instruction list is shared by every part added in that loop. Afterwards it
' labels the assembly and, depending on the unit type and sub type answers, copies chosen parts
' into child BOMs while marking the originals with a shared remove instruction.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports WeltaRia
Imports TormeVex
Imports PK1.PKDatabaseLibrary
Imports PKShared
Imports ZALDETIA.PKBusiness
Imports ZALDETIA.WindowClassLibrary
Imports WeltaRia.PKLibrary.SharedLibrary
Imports PK1.StatusUpdate

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary


    ''' <summary>
    ''' Expects oAssembly.Name to be "Panel 1" to "Panel 4" and oWindow to be a two-, three- or
    ''' four-wide unit. The name picks both the panel sub-unit whose glass segments are walked and
    ''' which hinging-dependent rebar, interlock and astragal parts are added. Parts are appended to
    ''' oAssembly in the order the steps below run. The steps after the loop find parts again by
    ''' searching oAssembly.Parts descriptions, so renaming a part changes what those steps pick up.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_Teutonic_SlidingPatio_Sash(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs As CompSegment())
        '---------------------------------------------------------------------------------------
        '   Description :   Creates the parts list for the frame sash assembly
        '   Arguments   :   ByVal oWindow As WeltaRia.AWindow - The Window
        '                   ByVal oAssembly As MultilevelBom - The assembly object being built
        '---------------------------------------------------------------------------------------

        Dim oInstructionListGlass As New MultilevelBomInstructionList
        Dim sName As String, sNewPartNum As String
        Dim sCompDescr As String, sPartNum As String

        'Variables for Color
        Dim sDisplayColor_UnitGrid As String
        Dim sPartNumColor As String
        Dim sColorSuffix As String
        Dim sBeadColor As String
        Dim sCompColor As String
        Dim sGlassShimColor As String
        Dim sRebarColor As String
        Dim sAstragalColor As String
        Dim sInteriorColorFinish As String
        Dim sExteriorColorFinish As String
        Dim sCallWidth As String
        Dim sSegmentDirection As String

        'Care Comp Variables
        Dim iLenCnt As Integer
        Dim oPanel As WeltaRia.AWindow
        ' The panel search below runs only when one of these three flags is true; if none is set,
        ' oPanel stays Nothing and reading its glass fails before any part is added.
        Dim bIsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(oWindow)
        Dim bIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(oWindow)
        Dim bIsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(oWindow)
        Dim oResultSegs As CompSegment()
        Dim oSegment As CompSegment, oCompSettings As CompSettings
        Dim oBom As TormeVex.MultilevelBom
        Dim oSubBomPart As TormeVex.MultilevelBomPart
        Dim sHPRTubeType As String
        Dim sCompType As String
        Dim sDivider As String
        ' dGlassShimDepth ends up holding the panel count (2, 3 or 4) and serves as the divisor of
        ' the unit width; dRebarDepth is added to rail lengths.
        Dim dGlassShimDepth As Single, dRebarDepth As Single
        ' Holds the cut length of whichever part is being added and is reassigned before every Cut
        ' Length instruction, so its value belongs only to the part that follows.
        Dim dWeatherstripLength As Single
        Dim dColorWidth As Single, dHeaderStile As Single
        Dim sPanel As String
        ' Subtracted from the per-panel width for head and sill rebar; set per width inside the
        ' loop.
        Dim dLockedLeg As Single
        ' Carries the 4 or 5 passed for both glass shim parts, chosen by whether the edge is
        ' horizontal or vertical.
        Dim dADJUSTMENT_LENGTH As Single
        'Variables to account for Rebar Insert Color per Species
        Dim sFilmCompColor As String

        ' Product sequence code from the shared CustomString helper; it is passed unchanged as the
        ' style argument of every CreatePartByLookup call in this method.
        Dim compStyle As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        'Variables for single panel As String result
        Dim sCompPartPanel As String
        Dim sHardwareType As String
        'Any Remove Instruction
        Dim oRemovePartFromReport As MultilevelBomInstruction
        Dim oRemovePartFromReportList As MultilevelBomPartList


        'Determine Unit Type for if Complete Unit or just Glass
        Dim sCompUnitType As String
        Dim sCompType2 As String
        Dim sCompComponentPart As String


        '  Declarations for Panel

        Dim bLft As Boolean, bCtrlt As Boolean, bCtrct As Boolean, bRt As Boolean, bCtr As Boolean

        'Color Definition declarations -DEP
        Dim sAstInterColor As String, sStileColor As String, sInterlockColor As String, sGlazingBeadColor As String
        Dim sPartNumHardwareColor As String
        'Created for use with the impact resistant color logic
        Dim oPanelFinishColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oFilmFinishColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        'Calls for Color Variables------------------------------------------------------------
        sPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        'Call for Color---------------------------------------------------------------------
        oPanelFinishColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True)
        oFilmFinishColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True)

        'Call for Color-Vinyl/Bead-------------------------------------------------------
        sCompColor = oPanelFinishColor.ColorCode
        sDisplayColor_UnitGrid = oPanelFinishColor.ColorAbbreviation
        sBeadColor = oPanelFinishColor.Color_QA

        'Call for Glass
        sDivider = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")

        'Calls for Color---------------------------------------------------------------------
        sGlassShimColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True, "")
        sFilmCompColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).Finish
        sRebarColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        sAstragalColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        ' Interior film frame color; used only in the glazing bead fallback, and ignored there
        ' when empty or "None".
        sAstInterColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True, "")

        'Identify when we have an Teutonic HPR
        sCompUnitType = ""
        sInteriorColorFinish = oFilmFinishColor.ColorFinish
        sExteriorColorFinish = oPanelFinishColor.ColorFinish

        'Sets Colors as empty string and then fills Varibles for use in BOM
        sNewPartNum = ""
        sName = ""
        sPartNum = ""
        sCallWidth = ""
        sCompDescr = ""
        sSegmentDirection = ""
        dWeatherstripLength = 0
        dADJUSTMENT_LENGTH = 0

        'Get Performance attribute
        sHPRTubeType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        'Gets The Component Part Type and puts it in a variable to determine if Cladded or not
        sCompType2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")

        'Gets The Component part and puts it in a variable for Box Beam mullions
        sCompComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")

        'Pulls back what is in the Glazing Bead Value
        sCompPartPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")

        ' Color Definition Values----------------------------------------------------------------------------------
        sPartNumColor = CreateBOMParts_ForgentColor_LookUp(oPanelFinishColor, oFilmFinishColor, "Film | Base Color | Film")   'Sill_CapColor
        sPartNumHardwareColor = CreateBOMParts_ForgentColor_LookUp(oPanelFinishColor, oFilmFinishColor, "Film | Base Color | No Film")  'Hardware color - INTERIOR color

        'here we determine stile color in part number format
        Dim sStileColorinPart As String
        ' Stays empty unless the interior record has a color. Equal color and base color give the
        ' base color alone; otherwise the result is "Color | BaseColor", so color "Bronze" on base
        ' "Sahara" gives "Bronze | Sahara". It colors the non-impact active interlocks.
        sStileColorinPart = ""
        If oFilmFinishColor.Color <> "" AndAlso oFilmFinishColor.Color <> "" Then
            If oFilmFinishColor.Color = oFilmFinishColor.BaseColor Then
                sStileColorinPart = oFilmFinishColor.BaseColor
            End If
            If oFilmFinishColor.Color <> oFilmFinishColor.BaseColor Then
                sStileColorinPart = oFilmFinishColor.Color & " | " & oFilmFinishColor.BaseColor
            End If
        End If

        'Stile and interlock colors only for an impact product
        sStileColor = ""
        sInterlockColor = ""
        If sHPRTubeType.Contains("Impact") Then
            sStileColor = oPanelFinishColor.Color
            sInterlockColor = oFilmFinishColor.Color
        End If


        'Glazing bead color Definition
        sGlazingBeadColor = CreateBOMParts_ForgentColor_LookUp(oPanelFinishColor, oFilmFinishColor, "Base Color | Film")

        ' Fallback when the lookup is empty. An interior film frame color other than "None" wraps
        ' the base color on both sides, so "Midnight" over "Cloud" gives "Midnight | Cloud |
        ' Midnight". Otherwise the plain base color is used.
        If sGlazingBeadColor = "" Then
            If sAstInterColor <> "" And sAstInterColor <> "None" Then
                sGlazingBeadColor = sAstInterColor & " | " & sGlassShimColor & " | " & sAstInterColor
            Else
                sGlazingBeadColor = sGlassShimColor
            End If
        End If

        'Call Width of the unit
        If oWindow.Dimensions("Call Width") IsNot Nothing AndAlso oWindow.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
            sCallWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If

        ' Overall unit width. Every horizontal cut length below divides it by the panel count held
        ' in dGlassShimDepth, so rails, head rebar and head bead are sized per panel rather than
        ' for the whole unit.
        dColorWidth = oWindow.Width

        'Information for 2-3-4 Wide Units for Panels and Instructions
        oPanel = Nothing
        ' Panel search: iLenCnt counts panel sub-units in the order GetByType returns them, and
        ' the loop stops when the count equals the number in oAssembly.Name, so "Panel 2" takes
        ' the second one. A name above the unit's width, any other name, or too few sub-units
        ' leaves oPanel as Nothing.
        iLenCnt = 0

        'Find the panel that belongs to this assembly
        If bIsTwoWide Then
            ' Two-wide units accept only "Panel 1" and "Panel 2"; the counter climbs on every
            ' sub-unit, so the match is positional.
            For Each oSubUnit As WeltaRia.AWindow In oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Panel)
                iLenCnt += 1
                Select Case oAssembly.Name
                    Case "Panel 1"
                        If iLenCnt = 1 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 2"
                        If iLenCnt = 2 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                End Select
            Next
        ElseIf bIsThreeWide Then
            ' Three-wide units accept "Panel 1" to "Panel 3" by the same positional count.
            For Each oSubUnit As WeltaRia.AWindow In oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Panel)
                iLenCnt += 1
                Select Case oAssembly.Name
                    Case "Panel 1"
                        If iLenCnt = 1 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 2"
                        If iLenCnt = 2 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 3"
                        If iLenCnt = 3 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                End Select
            Next
        ElseIf bIsFourWide Then
            ' Four-wide units accept "Panel 1" to "Panel 4"; "Panel 4" can only be found here,
            ' which the Panel 4 branches in the loop depend on.
            For Each oSubUnit As WeltaRia.AWindow In oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Panel)
                iLenCnt += 1
                Select Case oAssembly.Name
                    Case "Panel 1"
                        If iLenCnt = 1 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 2"
                        If iLenCnt = 2 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 3"
                        If iLenCnt = 3 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Case "Panel 4"
                        If iLenCnt = 4 Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                End Select
            Next
        End If

        'Build variables for Glass
        oResultSegs = CalcComLengthHelpers.CalcCompLengths(CalcComLengthHelpers.GetCompSegments(oPanel.glass(0).GlassSegments, oPanel.WindowType, oPanel.Facing), New CompSettings)
        oCompSettings = New CompSettings

        'Find width glass and Height glass
        oResultSegs = CSSharedFunctions.RotateCompSegments(oResultSegs)
        ' Each pass handles one edge of the panel glass and appends that edge's parts: rail or
        ' stile, rebar where the panel and hinging call for it, glazing bead, glass shim support,
        ' glass shim, then interlock, weatherpile and astragal parts where they apply.
        For Each oSegment In oResultSegs
            Select Case oSegment.Orientation.ToString
                Case "Head", "Sill" : sSegmentDirection = "Horizontal"
                Case "LeftSide", "RightSide" : sSegmentDirection = "Vertical"
            End Select

            'Part number suffix for the color
            sColorSuffix = ""
            Select Case sPartNumColor
                Case "Cloud" : sColorSuffix = "3"
                Case "Midnight | Cloud" : sColorSuffix = "3M0"
                Case "Silver | Cloud" : sColorSuffix = "3S0"
                Case "Bronze | Cloud" : sColorSuffix = "3Z0"
                Case "Sahara" : sColorSuffix = "6"
                Case "Midnight | Sahara" : sColorSuffix = "6M0"
                Case "Silver | Sahara" : sColorSuffix = "6S0"
                Case "Bronze | Sahara" : sColorSuffix = "6Z0"
                Case "Midnight | Sahara | Midnight" : sColorSuffix = "6MM"
            End Select

            ' Per-width constants are reset on every pass. With no width flag set they would stay
            ' 0, but that case cannot reach the loop because oPanel would already be Nothing at
            ' the segment call.
            dGlassShimDepth = 0
            dRebarDepth = 0
            dLockedLeg = 0

            'This is 2 Wide
            If bIsTwoWide = True Then
                ' Two-wide example at width 72: rail 72 / 2 + 0.75 = 36.75, head rebar 72 / 2 -
                ' 5.1875 = 30.8125, head bead 72 / 2 - 4.6875 = 31.3125.
                dGlassShimDepth = 2
                dRebarDepth = 0.75
                dLockedLeg = 5.1875
            End If

            'This is 3 Wide
            If bIsThreeWide = True Then
                ' Three-wide example at width 108: rail 108 / 3 + 0.375 = 36.375, head rebar 36 -
                ' 5.5625 = 30.4375, head bead 36 - 5.09375 = 30.90625.
                dGlassShimDepth = 3
                dRebarDepth = 0.375
                dLockedLeg = 5.5625
            End If

            'This is 4 Wide
            If bIsFourWide = True Then
                ' Four-wide example at width 144: rail 144 / 4 + 1.156 = 37.156, head rebar 36 -
                ' 4.75 = 31.25, head bead 36 - 4.3125 = 31.6875.
                dGlassShimDepth = 4
                dRebarDepth = 1.156
                dLockedLeg = 4.75
            End If

            ' Head and sill become a rail and the sides a stile, both using the same extrusion
            ' part. Rails are cut to the per-panel width plus dRebarDepth. Stiles are cut to the
            ' unit height less 3.5625, so an 80 high unit gives 76.4375.
            Select Case oSegment.Orientation.ToString
                Case "Head", "Sill"
                    sName = "Rail"
                    sNewPartNum = "MW078"
                    dWeatherstripLength = dColorWidth / dGlassShimDepth + dRebarDepth

                Case "LeftSide", "RightSide"
                    sName = "Stile"
                    sNewPartNum = "MW078"
                    dWeatherstripLength = oWindow.Height - 3.5625
            End Select

            ' Color and cut length are appended just before the call, so this rail or stile lookup
            ' finds them as the latest entries of the shared list.
            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumColor))

            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))

            ' The description is built from name, color and orientation. Every part below uses the
            ' same helper pattern, passing an empty color for uncolored parts and an empty
            ' orientation for sill block parts.
            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumColor, oSegment.Orientation.ToString, False)
            'Width 4 Fix- 041915
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumColor, sName, compStyle, oInstructionListGlass, Nothing)

            'Check For Rebar in Head
            If oAssembly.Name = "Panel 1" AndAlso (sPanel = "AF" Or sPanel = "FA" Or sPanel = "FAFR" Or sPanel = "FAFL" Or sPanel = "AFFR" Or sPanel = "FFAL" Or sPanel = "FAAFL" Or sPanel = "FAAFR") Then
                If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                    sName = "27.5mm Rebar"
                    sNewPartNum = "MW054"
                    ' Head rebar is shorter than the rail by dRebarDepth plus dLockedLeg. For a 72
                    ' wide two-wide unit that is 36.75 - 30.8125 = 5.9375.
                    dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg

                    'Setting 4 Wide Length
                    oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                    sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                    CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                ElseIf oSegment.Orientation.ToString = "LeftSide" Then
                    sName = "27.5mm Rebar"
                    sNewPartNum = "MW054"
                    ' Side rebar depends only on height: 9.531 less than the unit height whatever
                    ' the width, so 86.469 for a 96 high unit.
                    dWeatherstripLength = oWindow.Height - 9.531

                    oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                    sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                    'Width 4 Fix 041915
                    CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                Else
                    sName = "28mm Rebar"
                    sNewPartNum = "MW055"
                    dWeatherstripLength = oWindow.Height - 9.531

                    oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                    sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                    'Fix for Width 4 Call
                    CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    'Tube Rebar Add for larger units 4/23/2014
                    If oWindow.Height >= 95.5 Then
                        ' The tube is an extra piece, not a replacement. At height 95.5 or more
                        ' this edge carries both the 28mm rebar and the tube, each cut to height
                        ' less 9.531; at 95.4 only the 28mm rebar is added.
                        sName = "Tube Rebar"
                        sNewPartNum = "MW053"
                        dWeatherstripLength = oWindow.Height - 9.531

                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                End If
                'Rebars for 2 and 3 (4 Wides are shown through if statement)
            Else
                ' Reached for Panels 2 to 4 and for Panel 1 with an unlisted hinging code. iNum2
                ' flags Panel 2 and iNum3 flags Panel 3 when the hinging code is in their lists.
                ' Either flag selects the first group of rebar rules; otherwise the branches below
                ' test the panel name and width.
                Dim iNum2 As Integer
                Dim iNum3 As Integer

                iNum2 = 0
                ' Panel 2 flag list; "FFAR" is not in it, while the Panel 3 list below has it and
                ' leaves out "AF" and "FA".
                If oAssembly.Name = "Panel 2" Then
                    If sPanel = "AF" Or sPanel = "FA" Or sPanel = "FAFR" Or sPanel = "FAFL" Or sPanel = "AFFR" Or sPanel = "FFAL" Then
                        iNum2 = 1

                    End If
                End If

                iNum3 = 0
                If oAssembly.Name = "Panel 3" Then
                    If sPanel = "FAFR" Or sPanel = "FAFL" Or sPanel = "FFAR" Or sPanel = "FFAL" Or sPanel = "AFFR" Then
                        iNum3 = 1

                    End If
                End If

                ' Flagged panel rules: head and sill take 27.5mm rebar on width, and the left side
                ' takes 28mm rebar plus the tube on tall units. Panel 2's right side with "FAFR",
                ' "FAFL", "AFFR" or "FFAL" also takes 28mm plus tube. Any other edge, including
                ' each flagged Panel 3 right side and Panel 2 with "AF" or "FA", takes 27.5mm
                ' rebar on height with no tube.
                If iNum2 = 1 Or iNum3 = 1 Then
                    If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg

                        'Setting 4 Wide Length
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    ElseIf oSegment.Orientation.ToString = "LeftSide" Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If
                        'Logic to grab the right hand panel rebar
                    ElseIf oAssembly.Name = "Panel 2" AndAlso (sPanel = "FAFR" Or sPanel = "FAFL" Or sPanel = "AFFR" Or sPanel = "FFAL") Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                    Else
                        ' Edges reaching here get 27.5mm rebar cut on height, not width, so a 96
                        ' high unit gives 86.469 whatever its width.
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                ElseIf oAssembly.Name = "Panel 3" AndAlso bIsFourWide AndAlso (sPanel = "AFFR" Or sPanel = "FFAL") Then
                    'Determine if its a head
                    If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                        ' Four-wide Panel 3 with "AFFR" or "FFAL": head and sill 27.5mm on width,
                        ' both sides 28mm on height, plus the tube on units 95.5 or taller.
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg

                        'Setting 4 Wide Length
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                    End If
                    'Width 4 sets the last two pieces
                ElseIf oAssembly.Name = "Panel 2" AndAlso bIsFourWide Then
                    ' Four-wide Panel 2 whose hinging code did not set iNum2. Head and sill take
                    ' 27.5mm rebar on width, 144 / 4 - 4.75 = 31.25 for a 144 wide unit. Both
                    ' sides take 28mm rebar on height, plus the tube at 95.5 or taller.
                    If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg


                        'Setting 4 Wide Length
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Sill Approved for PF Only
                    ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531



                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                    End If
                    'Width 4 sets the 3 pieces
                ElseIf oAssembly.Name = "Panel 3" AndAlso bIsFourWide Then
                    'Determine if its a head
                    If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                        ' Four-wide Panel 3 whose hinging code did not set iNum3 follows the same
                        ' rules as four-wide Panel 2: width-based 27.5mm on head and sill, 28mm
                        ' plus optional tube on both sides.
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg


                        'Setting 4 Wide Length
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Then determine the tube is long
                    ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                    End If
                ElseIf oAssembly.Name = "Panel 4" Then
                    'If 4 wide and a head
                    If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                        ' Panel 4 can only exist on a four-wide unit, since the panel search fails
                        ' otherwise. Head and sill take 27.5mm rebar on width, and the left side
                        ' 28mm plus the tube on tall units. The remaining edge takes 27.5mm on
                        ' height with no tube.
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = dColorWidth / dGlassShimDepth - dLockedLeg


                        'Setting 4 Wide Length
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'U shaped rebar
                    ElseIf oSegment.Orientation.ToString = "LeftSide" Then
                        sName = "28mm Rebar"
                        sNewPartNum = "MW055"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        'Tube Rebar Add for larger units 4/23/2014
                        If oWindow.Height >= 95.5 Then
                            sName = "Tube Rebar"
                            sNewPartNum = "MW053"
                            dWeatherstripLength = oWindow.Height - 9.531

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            'Fix for Width 4 Call
                            CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If
                    Else
                        sName = "27.5mm Rebar"
                        sNewPartNum = "MW054"
                        dWeatherstripLength = oWindow.Height - 9.531


                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        'Fix for Width 4 Call
                        CreatePartByLookup(oAssembly, "Rebar", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                End If
            End If

            ' A glazing bead is added to every edge of every panel. dHeaderStile follows the panel
            ' count held in dGlassShimDepth. Head and sill beads are the per-panel width less that
            ' value; side beads are the unit height less 9.063, so 70.937 for an 80 high unit.
            sName = "Glazing Bead"
            sNewPartNum = "MW044"
            'Adjust this for width 4 tubing that sticks out
            dHeaderStile = 0
            Select Case dGlassShimDepth
                Case 2 : dHeaderStile = 4.6875
                Case 3 : dHeaderStile = 5.09375
                Case 4 : dHeaderStile = 4.3125
            End Select

            If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then
                dWeatherstripLength = dColorWidth / dGlassShimDepth - dHeaderStile
            ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then
                dWeatherstripLength = oWindow.Height - 9.063
            End If

            ' The bead color goes in as a new Color entry after all earlier ones, followed by the
            ' cut length, so the bead lookup sees both as the newest entries.
            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sGlazingBeadColor))
            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sGlazingBeadColor, oSegment.Orientation.ToString, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sGlazingBeadColor, sName, compStyle, oInstructionListGlass, Nothing)

            '-------------------------------------------------------------------------------------------------------------------------------------------------

            If sCompType2 = "" Then
                sCompType2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
            End If

            ' For a Glazing Bead component type whose component part contains "Left", the last
            ' entry of oAssembly.Parts is passed on for component instructions. This sits directly
            ' after the bead lookup call, so the newest part is the one that call appended, if it
            ' appended one. An empty part list makes Count - 1 equal -1 and the index fails.
            If sCompType2 = "Glazing Bead" AndAlso sCompComponentPart.Contains("Left") Then
                oSubBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                AddComponentPartsInstructions_GlazingBead(oSubBomPart, oAssembly)
            End If
            '-------------------------------------------------------------------------------------------------------------------------------------------------

            'Puts in pieces that mount under the glass
            sName = "Glass Shim Support"
            ' The glass shim support passes 4 for head and sill and 5 for sides in the argument
            ' position where the other calls pass 1. No instruction is added for it, so it
            ' receives the shared list exactly as left by the bead step.
            sNewPartNum = "351164"
            If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then

                dADJUSTMENT_LENGTH = 4
            ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then

                dADJUSTMENT_LENGTH = 5
            End If
            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
            CreatePartByLookup(oAssembly, "Vinyl Component", sNewPartNum, sNewPartNum, sCompDescr, dADJUSTMENT_LENGTH, "", sName, compStyle, oInstructionListGlass, Nothing)

            'Puts 1 1/8" Shim under the glass
            sName = "Glass Shim"

            ' Triple glazed units use one shim part and every other thickness answer uses the
            ' other. Unlike the other calls, the part number goes only in the fourth argument,
            ' with the third left empty.
            If sDivider = "Triple Glazed" Then
                sPartNum = "920300"

            Else

                sPartNum = "1100000516"
            End If
            If oSegment.Orientation.ToString = "Head" Or oSegment.Orientation.ToString = "Sill" Then

                dADJUSTMENT_LENGTH = 4
            ElseIf oSegment.Orientation.ToString = "LeftSide" Or oSegment.Orientation.ToString = "RightSide" Then

                dADJUSTMENT_LENGTH = 5
            End If
            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
            CreatePartByLookup(oAssembly, "Vinyl Component", "", sPartNum, sCompDescr, dADJUSTMENT_LENGTH, "", sName, compStyle, oInstructionListGlass, Nothing)

            ' On Panel 1, interlock and weatherpile go only on the right side. "AF" and "AFFR"
            ' give the active pair, and "FA", "FAFR", "FAAFL" and "FAAFR" give the fixed pair. Any
            ' other code adds neither.
            If oAssembly.Name = "Panel 1" Then
                If oSegment.Orientation.ToString = "RightSide" Then
                    If sPanel = "AF" Or sPanel = "AFFR" Then
                        'Frame Insulate------------------------------
                        If sHPRTubeType.Contains("Impact") Then
                            ' Impact units take the aluminum interlock colored with the interior
                            ' film color. Other units take the vinyl interlock colored with
                            ' sStileColorinPart, plus a Hinging entry carrying the code. Both are
                            ' cut to height less 3.8, so 76.2 for an 80 high unit.
                            sName = "Active Interlock"
                            sNewPartNum = "MW058"
                            dWeatherstripLength = oWindow.Height - 3.8

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sInterlockColor))

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sInterlockColor, oSegment.Orientation.ToString, False)

                            CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sInterlockColor, sName, compStyle, oInstructionListGlass, Nothing)
                        Else
                            sName = "Active Interlock"
                            sNewPartNum = "MW069"
                            dWeatherstripLength = oWindow.Height - 3.8

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColorinPart))

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColorinPart, oSegment.Orientation.ToString, False)


                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColorinPart, sName, compStyle, oInstructionListGlass, Nothing)
                        End If


                        ' The active weatherpile is added after either interlock kind, cut to
                        ' height less 3.875, so 76.125 for an 80 high unit.
                        sName = "Active Weatherpile"
                        sNewPartNum = "R17083"
                        dWeatherstripLength = oWindow.Height - 3.875

                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)

                        'Frame to Frame-------------------------------------
                    ElseIf sPanel = "FA" Or sPanel = "FAFR" Or sPanel = "FAAFL" Or sPanel = "FAAFR" Then
                        'Frame Insulate------------------------------
                        If sHPRTubeType.Contains("Impact") Then
                            ' The fixed aluminum interlock is cut to height less 3.063 and colored
                            ' with the exterior color. The vinyl one is cut to height less 3.094
                            ' and colored with the hardware color. For an 80 high unit that is
                            ' 76.937 and 76.906.
                            sName = "Fixed Interlock"
                            sNewPartNum = "MW058"
                            dWeatherstripLength = oWindow.Height - 3.063

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColor))

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))

                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColor, oSegment.Orientation.ToString, False)

                            CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColor, sName, compStyle, oInstructionListGlass, Nothing)
                        Else
                            sName = "Fixed Interlock"
                            sNewPartNum = "MW069"
                            dWeatherstripLength = oWindow.Height - 3.094


                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumHardwareColor))

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumHardwareColor, oSegment.Orientation.ToString, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumHardwareColor, sName, compStyle, oInstructionListGlass, Nothing)
                        End If


                        ' The fixed weatherpile is cut to height less 2.75, so 77.25 for an 80
                        ' high unit, and it follows either fixed interlock.
                        sName = "Fixed Weatherpile"
                        sNewPartNum = "R17083"
                        dWeatherstripLength = oWindow.Height - 2.75

                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                End If
            Else
                ' The last panel of a two- or three-wide unit mirrors Panel 1 on its left side.
                ' "FA" and "FFAL" give the active pair, and "AF", "FAFL", "FAAFL" and "FAAFR" give
                ' the fixed pair. Cut lengths and colors match the Panel 1 branch.
                If (oAssembly.Name = "Panel 2" AndAlso bIsTwoWide) Or (oAssembly.Name = "Panel 3" AndAlso bIsThreeWide) Then
                    If oSegment.Orientation.ToString = "LeftSide" Then
                        If sPanel = "FA" Or sPanel = "FFAL" Then
                            'Frame Insulate------------------------------
                            If sHPRTubeType.Contains("Impact") Then
                                sName = "Active Interlock"
                                sNewPartNum = "MW058"
                                dWeatherstripLength = oWindow.Height - 3.8

                                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sInterlockColor))
                                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sInterlockColor, oSegment.Orientation.ToString, False)

                                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sInterlockColor, sName, compStyle, oInstructionListGlass, Nothing)
                            Else
                                sName = "Active Interlock"
                                sNewPartNum = "MW069"
                                dWeatherstripLength = oWindow.Height - 3.8

                                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColorinPart))
                                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                                oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColorinPart, oSegment.Orientation.ToString, False)
                                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColorinPart, sName, compStyle, oInstructionListGlass, Nothing)
                            End If
                            sName = "Active Weatherpile"
                            sNewPartNum = "R17083"
                            dWeatherstripLength = oWindow.Height - 3.875

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)

                        ElseIf sPanel = "AF" Or sPanel = "FAFL" Or sPanel = "FAAFL" Or sPanel = "FAAFR" Then
                            'Frame Insulate------------------------------
                            If sHPRTubeType.Contains("Impact") Then
                                sName = "Fixed Interlock"
                                sNewPartNum = "MW058"
                                dWeatherstripLength = oWindow.Height - 3.063

                                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColor))


                                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColor, oSegment.Orientation.ToString, False)
                                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColor, sName, compStyle, oInstructionListGlass, Nothing)
                            Else
                                sName = "Fixed Interlock"
                                sNewPartNum = "MW069"
                                dWeatherstripLength = oWindow.Height - 3.094


                                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumHardwareColor))


                                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                                oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumHardwareColor, oSegment.Orientation.ToString, False)
                                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumHardwareColor, sName, compStyle, oInstructionListGlass, Nothing)
                            End If
                            sName = "Fixed Weatherpile"
                            sNewPartNum = "R17083"
                            dWeatherstripLength = oWindow.Height - 2.75

                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                        End If
                    End If
                ElseIf oAssembly.Name = "Panel 2" AndAlso bIsThreeWide = True Then
                    ' For the middle panel of a three-wide unit, side and code decide together.
                    ' Left with "FAFR" or right with "FAFL" gives the active pair; left with
                    ' "AFFR" or right with "FFAL" gives the fixed pair. Any other pairing adds no
                    ' interlock.
                    If (oSegment.Orientation.ToString = "LeftSide" AndAlso sPanel = "FAFR") Or (oSegment.Orientation.ToString = "RightSide" AndAlso sPanel = "FAFL") Then
                        'Frame Insulate------------------------------
                        If sHPRTubeType.Contains("Impact") Then
                            sName = "Active Interlock"
                            sNewPartNum = "MW058"
                            dWeatherstripLength = oWindow.Height - 3.8
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sInterlockColor))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sInterlockColor, oSegment.Orientation.ToString, False)

                            CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sInterlockColor, sName, compStyle, oInstructionListGlass, Nothing)
                        Else
                            sName = "Active Interlock"
                            sNewPartNum = "MW069"
                            dWeatherstripLength = oWindow.Height - 3.8
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColorinPart))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColorinPart, oSegment.Orientation.ToString, False)


                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColorinPart, sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                        sName = "Active Weatherpile"
                        sNewPartNum = "R17083"
                        dWeatherstripLength = oWindow.Height - 3.875
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    ElseIf (oSegment.Orientation.ToString = "LeftSide" AndAlso sPanel = "AFFR") Or (oSegment.Orientation.ToString = "RightSide" AndAlso sPanel = "FFAL") Then
                        'Frame Insulate------------------------------
                        If sHPRTubeType.Contains("Impact") Then
                            sName = "Fixed Interlock"
                            sNewPartNum = "MW058"
                            dWeatherstripLength = oWindow.Height - 3.063
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColor))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColor, oSegment.Orientation.ToString, False)
                            CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColor, sName, compStyle, oInstructionListGlass, Nothing)
                        Else
                            sName = "Fixed Interlock"
                            sNewPartNum = "619745" & sColorSuffix
                            sNewPartNum = "MW069"
                            dWeatherstripLength = oWindow.Height - 3.094
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumHardwareColor))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                            oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                            sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumHardwareColor, oSegment.Orientation.ToString, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumHardwareColor, sName, compStyle, oInstructionListGlass, Nothing)
                        End If

                        sName = "Fixed Weatherpile"
                        sNewPartNum = "R17083"
                        dWeatherstripLength = oWindow.Height - 2.75
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                ElseIf (oAssembly.Name = "Panel 3" AndAlso bIsFourWide AndAlso oSegment.Orientation.ToString = "RightSide") Or (oAssembly.Name = "Panel 2" AndAlso bIsFourWide AndAlso oSegment.Orientation.ToString = "LeftSide") Then
                    'Frame Insulate------------------------------
                    If sHPRTubeType.Contains("Impact") Then
                        ' On a four-wide unit, Panel 3's right side and Panel 2's left side take
                        ' the active interlock and active weatherpile whatever the hinging code;
                        ' only the impact test changes the interlock kind.
                        sName = "Active Interlock"
                        sNewPartNum = "MW058"
                        dWeatherstripLength = oWindow.Height - 3.8
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sInterlockColor))
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sInterlockColor, oSegment.Orientation.ToString, False)

                        CreatePartByLookup(oAssembly, "Aluminum Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sInterlockColor, sName, compStyle, oInstructionListGlass, Nothing)
                    Else
                        sName = "Active Interlock"
                        sNewPartNum = "MW069"
                        dWeatherstripLength = oWindow.Height - 3.8
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sStileColorinPart))
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sStileColorinPart, oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sStileColorinPart, sName, compStyle, oInstructionListGlass, Nothing)
                    End If

                    sName = "Active Weatherpile"
                    sNewPartNum = "R17083"
                    dWeatherstripLength = oWindow.Height - 3.875

                    oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                    sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)

                ElseIf oAssembly.Name = "Panel 4" Then
                    'Here we have the fixed panel for teutonic type unit
                    If bIsFourWide AndAlso oSegment.Orientation.ToString = "LeftSide" Then

                        ' Panel 4's left side on a four-wide unit takes the vinyl fixed interlock,
                        ' with the hardware color and a Hinging entry, and the fixed weatherpile,
                        ' on impact and non-impact units alike.
                        sName = "Fixed Interlock"
                        sNewPartNum = "619745" & sColorSuffix
                        sNewPartNum = "MW069"
                        dWeatherstripLength = oWindow.Height - 3.094

                        oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumHardwareColor))
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        oInstructionListGlass.Add(New MultilevelBomInstruction("Hinging", sPanel))

                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumHardwareColor, oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumHardwareColor, sName, compStyle, oInstructionListGlass, Nothing)


                        sName = "Fixed Weatherpile"
                        sNewPartNum = "R17083"
                        dWeatherstripLength = oWindow.Height - 2.75

                        oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                        sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
                    End If
                End If
            End If


            'Do Bombardier Astragal

            If (oAssembly.Name = "Panel 3" AndAlso bIsFourWide AndAlso oSegment.Orientation.ToString = "LeftSide" AndAlso sPanel = "FAAFL") Or (oAssembly.Name = "Panel 2" AndAlso bIsFourWide AndAlso oSegment.Orientation.ToString = "RightSide" AndAlso sPanel = "FAAFR") Then
                ' Astragal parts go on the four-wide meeting edge: Panel 3's left side for "FAAFL"
                ' or Panel 2's right side for "FAAFR". The H-Mullion is cut to height less 3.8 and
                ' carries the rail color and two CNC program entries.
                sName = "H-Mullion"
                sNewPartNum = "MW067"
                dWeatherstripLength = oWindow.Height - 3.8
                'get the keeper type
                Dim sKeeper As String = ""
                ' The keeper program comes from the door hardware answer. "Dual" is tested before
                ' "3 Point". With neither, the CNC Program 1 entry is still added, with an empty
                ' value.
                sHardwareType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
                'Keepers for Safron or Brite Gear
                If sHardwareType.Contains("Dual") = True Then
                    sKeeper = "Astragal 4 Wide Sill - 2pt Keeper"
                ElseIf sHardwareType.Contains("3 Point") = True Then
                    sKeeper = "Astragal 4 Wide Sill - 3pt Keeper"
                End If

                'Color Instructions for Stile
                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", sPartNumColor))


                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))

                'Add CNC Used for H-Mullion Sometimes
                oInstructionListGlass.Add(New MultilevelBomInstruction("CNC Program 1", sKeeper))
                oInstructionListGlass.Add(New MultilevelBomInstruction("CNC Program 2", "Astragal Head"))

                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", sPartNumColor, oSegment.Orientation.ToString, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, sPartNumColor, sName, compStyle, oInstructionListGlass, Nothing)

                'Add in both Values
                sName = "H-Mullion Reinforcement"
                ' The reinforcement is 4 shorter than the mullion (height less 7.8, so 72.2 for an
                ' 80 high unit), and an empty Color entry is appended before its lookup.
                sNewPartNum = "MW057"
                dWeatherstripLength = oWindow.Height - 7.8
                oInstructionListGlass.Add(New MultilevelBomInstruction("Color", ""))


                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", oSegment.Orientation.ToString, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)

                ' The sill block and its pad use a fixed cut length of 3.236 whatever the unit
                ' size, and their descriptions carry no orientation.
                sName = "H-Mullion Sill Block"
                sNewPartNum = "638014"
                dWeatherstripLength = 3.236
                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", "", False)

                ' Color Instructions for Glass Shim
                If sPartNumColor.Contains("Cloud") Then
                    sPartNum = sNewPartNum & "3"
                ElseIf sPartNumColor.Contains("Sahara") Then
                    sPartNum = sNewPartNum & "6"
                Else
                    sPartNum = sNewPartNum
                End If

                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sNewPartNum, sPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)

                sName = "H-Mullion Sill Block Pad"
                sNewPartNum = "619555"
                dWeatherstripLength = 3.236
                oInstructionListGlass.Add(New MultilevelBomInstruction("Cut Length", dWeatherstripLength))
                sCompDescr = CSSharedFunctions.BOM_CreatePartDescription(sName, "", "", "", False)

                CreatePartByLookup(oAssembly, "Foam - Pad", sNewPartNum, sNewPartNum, sCompDescr, 1, "", sName, compStyle, oInstructionListGlass, Nothing)
            End If
        Next
        'Add Panel Label Instruction to all the Assemblies------------
        If oAssembly.Name.Contains("Panel") Then
            ' After all edges, every assembly whose name contains "Panel" receives a Panel Label
            ' instruction carrying its own name.
            AddNewAssembyInstruction(oAssembly, "Panel Label", oAssembly.Name)
        End If
        'Get Unit Type and Sub Unit Type
        sCompType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim sRemovePartsFromUnit As String = ""
        Dim sRemoveComp As String = ""
        ' For field service orders, the unit type read above is replaced by the Replacement Item
        ' answer. The replacement component type and part are also read here for the bead branch
        ' at the end.
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            sCompType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
            sRemovePartsFromUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
            sRemoveComp = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part", True, "")
        End If
        ' The sub type is read for every order; the tests below give it meaning only for Sash Only
        ' and Glass Only orders.
        Dim sCompSubType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")

        'Makes Cut List Only For Rebar, Rail and Stile
        bRt = False
        bCtrct = False
        bCtrlt = False
        bLft = False
        bCtr = False

        ' Sash Only orders set at most one position flag from the sub type. The flag combines with
        ' the panel name and width in the test below, so only the panel at that position is split
        ' out. Sub type "All" is tested directly there instead.
        If sCompType = "Sash Only" And sCompSubType = "Right" Then
            bRt = True
        ElseIf sCompType = "Sash Only" And sCompSubType = "Left" Then
            bLft = True
        ElseIf sCompType = "Sash Only" And sCompSubType = "Center" Then
            bCtr = True
        ElseIf sCompType = "Sash Only" And sCompSubType = "Left Center" Then
            bCtrlt = True
        ElseIf sCompType = "Sash Only" And sCompSubType = "Right Center" Then
            bCtrct = True
        End If

        'Add Remove Assembly and Part Instruction
        oRemovePartFromReport = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' One RemoveAssembly instruction with a fixed marker value is created here, and the same
        ' instance is added to each original part copied into a child BOM below. The list collects
        ' the bead parts chosen in the two bead branches.
        oRemovePartFromReportList = New MultilevelBomPartList()
        'Find Out If the Assembly Is a 2 wide Assembly

        If sCompType = "Complete Unit" _
        OrElse (bRt = True AndAlso (oAssembly.Name = "Panel 2" AndAlso bIsTwoWide)) _
        OrElse (bRt = True AndAlso (oAssembly.Name = "Panel 4" AndAlso bIsFourWide)) _
        OrElse (bLft = True AndAlso (oAssembly.Name = "Panel 1" AndAlso bIsTwoWide)) _
        OrElse (bLft = True AndAlso (oAssembly.Name = "Panel 1" AndAlso bIsFourWide)) _
        OrElse (bCtr = True AndAlso (oAssembly.Name = "Panel 2" AndAlso bIsThreeWide)) _
        OrElse (bCtrlt = True AndAlso (oAssembly.Name = "Panel 2" AndAlso bIsFourWide)) _
        OrElse (bCtrct = True AndAlso (oAssembly.Name = "Panel 3" AndAlso bIsFourWide)) _
        OrElse (sCompType = "Sash Only" AndAlso sCompSubType = "All") Then
            ' A panel matches for Complete Unit, for Sash Only with "All", or for a position flag
            ' paired with a panel and width. Right pairs with Panel 2 of two or Panel 4 of four,
            ' and Left with Panel 1 of two or four. Center pairs with Panel 2 of three, Left
            ' Center with Panel 2 of four, and Right Center with Panel 3 of four. Other pairings
            ' fall to the later branches.
            oBom = New MultilevelBom("Panel Cut Parts", 1)

            ' Any part whose description contains "Glass Shim", "Bead", "Weatherpile" or
            ' "Interlock" is copied into the Panel Cut Parts child. The copy gets
            ' BOM_AddAssemblyForPart, and the original gets the remove instruction.
            For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                If oPart.Description.Contains("Glass Shim") Or oPart.Description.Contains("Bead") Or oPart.Description.Contains("Weatherpile") Or oPart.Description.Contains("Interlock") Then
                    oSubBomPart = New MultilevelBomPart
                    ' CopyBOMParts receives a fresh part and its return value is kept, so the
                    ' child holds the returned part rather than the original.
                    oSubBomPart = CopyBOMParts(oSubBomPart, oPart)

                    oBom.Parts.Add(oSubBomPart)

                    oPart.Instructions.Add(oRemovePartFromReport)

                    oSubBomPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", True))

                End If
            Next

            'Add Parts to Instructions Only if Something was added
            If oBom.Parts.Count > 0 Then
                ' An empty Panel Cut Parts BOM is not attached, so panels without matching parts
                ' gain no empty child.
                oAssembly.Add(oBom)
            End If

            'Makes Single Assemblies for H-Mullion For Bombardier
            Dim oH_mullionBOM As MultilevelBom

            ' One Astragal BOM is created before the loops. For each sub-BOM named "Frame" under
            ' the window's top-level BOMs, this assembly's H-Mullion parts are copied into it, and
            ' their originals get the remove instruction. The BOM is attached there when it holds
            ' any part; with several Frame sub-BOMs, the same instance is refilled and attached to
            ' each.
            oH_mullionBOM = New MultilevelBom("Astragal", 1)
            Dim oCompPart As TormeVex.MultilevelBomPart


            For Each oFrameBOM As TormeVex.MultilevelBom In oWindow.MultiLevelBOM
                For Each oSubBom As TormeVex.MultilevelBom In oFrameBOM
                    ' Only sub-BOMs named exactly "Frame" receive the Astragal child; the panel
                    ' assembly itself keeps the marked originals.
                    If oSubBom.Name = "Frame" Then
                        For Each oCompPart In oAssembly.Parts
                            If oCompPart.Description.Contains("H-Mullion") Then
                                'Copy Part into Sub Assembly to Report H-Mullion Only
                                oSubBomPart = New MultilevelBomPart
                                oSubBomPart = CopyBOMParts(oSubBomPart, oCompPart)

                                oH_mullionBOM.Parts.Add(oSubBomPart)

                                'Add Remove Part from Report Assembly Instruction
                                oCompPart.Instructions.Add(oRemovePartFromReport)
                            End If
                        Next

                        'Add Parts to Instructions Only if Something was added
                        If oH_mullionBOM.Parts.Count > 0 Then
                            oSubBom.Add(oH_mullionBOM)
                        End If
                    End If
                Next
            Next


        ElseIf sCompType = "Glass Only" AndAlso sCompPartPanel = "Included" Then
            'Pulls out the glass bead if Glass only is Whats ordered
            'Panel 1
            'LEFT


            If sCompSubType = "Left" Then

                ' Glass Only orders with the bead included collect the bead parts of the panel at
                ' the ordered position. Left uses Panel 1, Left Center Panel 2, Center and Right
                ' Center Panel 3, and Right the last panel for the unit's width. Any other sub
                ' type takes every panel. A panel at another position collects nothing.
                If oAssembly.Name = "Panel 1" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'LEFT_CENTER
            ElseIf sCompSubType = "Left Center" Then
                If oAssembly.Name = "Panel 2" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'CENTER ONLY
            ElseIf sCompSubType = "Center" Then
                If oAssembly.Name = "Panel 3" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If


                'RIGHT_CENTER
            ElseIf sCompSubType = "Right Center" Then
                If oAssembly.Name = "Panel 3" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'RIGHT
            ElseIf sCompSubType = "Right" Then

                ' Right picks whichever panel is last for the unit's width: Panel 2, 3 or 4 of a
                ' two-, three- or four-wide unit.
                If (oAssembly.Name = "Panel 2" AndAlso bIsTwoWide) _
                OrElse (oAssembly.Name = "Panel 3" AndAlso bIsThreeWide) _
                OrElse (oAssembly.Name = "Panel 4" AndAlso bIsFourWide) Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If


                'All Glass
            Else
                ' Any other sub type, including "All" and an empty answer, takes the glazing beads
                ' of the current panel, so every panel contributes its beads.
                For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                    If oPart.Description.Contains("Glazing Bead") Then
                        oRemovePartFromReportList.Add(oPart)
                    End If
                Next


            End If
            ' Each collected bead is copied into a Glazing Bead child BOM. The copy gets the bead
            ' color and a Loose Glazing Bead entry, the original gets the remove instruction, and
            ' the child is attached only when it holds a part.
            Dim oGlassBeadBom As MultilevelBom = New MultilevelBom("Glazing Bead", 1)
            Dim oBeadPart As MultilevelBomPart

            For Each oBeadPart In oRemovePartFromReportList
                'Do bead
                oSubBomPart = New MultilevelBomPart
                oSubBomPart = CopyBOMParts(oSubBomPart, oBeadPart)

                oGlassBeadBom.Parts.Add(oSubBomPart)

                oBeadPart.Instructions.Add(oRemovePartFromReport)


                ' Color Instructions for glazing bead
                AddNewPartInstruction(oSubBomPart, "Color", sGlazingBeadColor)
                AddNewPartInstruction(oSubBomPart, "Loose Glazing Bead", "Yes")

            Next

            'Add Parts to Instructions Only if Something was added
            If oGlassBeadBom.Parts.Count > 0 Then
                oAssembly.Add(oGlassBeadBom)
            End If

        ElseIf CSSharedFunctions.CC_IsFieldService(oWindow) AndAlso sRemovePartsFromUnit = "Glazing Bead" Then
            'Check Field Serice Item
            'Pulls out the glass bead from if GBead is the Replacement Item
            'Panel 1
            'LEFT
            If sRemoveComp = "Bead for Left Panel" Then
                ' Field service glazing bead replacement is reached only when neither branch above
                ' applied. The replacement part answer maps to a panel the same way the Glass Only
                ' sub types do, "Bead for Left Panel" to Panel 1 and so on. Any other value takes
                ' every panel's beads.
                If oAssembly.Name = "Panel 1" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'LEFT_CENTER
            ElseIf sRemoveComp = "Bead for Left Center Panel" Then
                If oAssembly.Name = "Panel 2" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'CENTER ONLY
            ElseIf sRemoveComp = "Bead for Center Panel" Then
                If oAssembly.Name = "Panel 3" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts

                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'RIGHT_CENTER
            ElseIf sRemoveComp = "Bead for Right Center Panel" Then
                If oAssembly.Name = "Panel 3" Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts

                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If

                'RIGHT
            ElseIf sRemoveComp = "Bead for Right Panel" Then

                ' "Bead for Right Panel" picks whichever panel is last for the unit's width, as in
                ' the Glass Only branch.
                If (oAssembly.Name = "Panel 2" AndAlso bIsTwoWide) _
                OrElse (oAssembly.Name = "Panel 3" AndAlso bIsThreeWide) _
                OrElse (oAssembly.Name = "Panel 4" AndAlso bIsFourWide) Then
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If oPart.Description.Contains("Glazing Bead") Then
                            oRemovePartFromReportList.Add(oPart)
                        End If
                    Next
                End If


                'All Glass
            Else
                For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                    If oPart.Description.Contains("Glazing Bead") Then
                        oRemovePartFromReportList.Add(oPart)
                    End If
                Next

            End If
            ' The same copy-and-mark steps as the Glass Only branch build a Glazing Bead child
            ' carrying the bead color and a loose bead entry, attached only when non-empty.
            Dim oGlassBeadBom As MultilevelBom = New MultilevelBom("Glazing Bead", 1)
            Dim oBeadPart As MultilevelBomPart

            For Each oBeadPart In oRemovePartFromReportList
                'Do bead
                oSubBomPart = New MultilevelBomPart
                oSubBomPart = CopyBOMParts(oSubBomPart, oBeadPart)

                oGlassBeadBom.Parts.Add(oSubBomPart)

                oBeadPart.Instructions.Add(oRemovePartFromReport)


                ' Color Instructions for glazing bead
                AddNewPartInstruction(oSubBomPart, "Color", sGlazingBeadColor)
                AddNewPartInstruction(oSubBomPart, "Loose Glazing Bead", "Yes")

            Next

            'Add Parts to Instructions Only if Something was added
            If oGlassBeadBom.Parts.Count > 0 Then
                oAssembly.Add(oGlassBeadBom)
            End If

        End If
    End Sub
End Class
