' Builds the parts list for one sash assembly of a sliding window and sorts it at the end. The
' assembly's name ("Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left" or "Sash -
' Center/Right") selects one glass sub-unit. That sub-unit's glass segments become rotated
' component segments, one per side. Each segment then gets up to three groups of parts: a wood
' rail or stile (Ultra Series, or VistaLuxe Collection units that are sliders), one aluminium sash
' cover, and weatherstrip, filler, support-channel or interlock parts. Each part goes through the
' same pair of calls, CreatePartGeoBOM_GetCompSettings and then CreatePartGeoBOM_CreatePart. Every
' one of those calls shares one instruction list and one CompSettings object.
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "CREATE BOM PARTS"

    ' SLIDING WINDOW SASH BOM LOGIC
    Private Sub CreateBOMParts_SlidingWindow_Sash(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
        ' Only used to reach Windows(0), the first window of the parent common object; several
        ' side weatherstrip, head filler and center-sash parts are created against that window
        ' instead of oWindow.
        Dim oVSACommon As VSACommon = oWindow.ParentCommon
        ' One instruction list serves every part in this method. Entries are added to it just
        ' before each CreatePartGeoBOM_CreatePart call, and the same list object is passed to all
        ' of those calls.
        Dim oInstructions As New CommonLibrary.MultilevelBomInstructionList()

        Dim sequenceCode As String
        ' Add part instructions based on species
        Dim oFlankerSpeciesColor As MilenixSpeciesFinishColorInfo
        Dim oCenterSpeciesColor As MilenixSpeciesFinishColorInfo


        Dim CenterSashOSMHeight As Single
        Dim CenterSashOSMWidth As Single
        Dim FlankerSashOSMHeight As Single
        Dim FlankerSashOSMWidth As Single

        sequenceCode = CustomString("ReturnProductSequenceCode", oWindow.ParentCommon, oWindow)

        ' The series flags are exact, case-sensitive comparisons of the series name's ToString
        ' against fixed display strings. Ultra and the VistaLuxe flag v3 decide whether wood rails
        ' and stiles are emitted. v3 also forces the non-extruded cover part family.
        Dim heritage As Boolean = (oWindow.SeriesName.ToString = "Heritage Series")
        Dim classic As Boolean = (oWindow.SeriesName.ToString = "Classic Series")
        Dim ultra As Boolean = (oWindow.SeriesName.ToString = "Ultra Series")
        Dim v3 As Boolean = (oWindow.SeriesName.ToString = "VistaLuxe Collection")

        Dim [single] As Boolean
        Dim [double] As Boolean
        Dim triple As Boolean
        Dim quad As Boolean
        Dim multi As Boolean

        Dim sassModel As String

        Dim primaryExtrusions As String
        Dim secondaryExtrusions As String

        Dim sashCoverInstruction As String
        Dim hinging As String
        Dim reverse As String

        Dim unit_PRESENTATION_ORDER As Integer

        sassModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        ' "Extruded" picks the BU209–BU214 cover family, unless the unit is a VistaLuxe slider.
        ' Any other answer, including an empty one, falls to the BU217–BU220 family.
        secondaryExtrusions = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

        sashCoverInstruction = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        ' These four flags drive nearly every part-number choice below. Each arm tests a specific
        ' combination of them, so a unit for which none is true matches few of the branches.
        [single] = (CC_IsSingleSliding(oWindow))
        [double] = (CC_IsDoubleSliding(oWindow))
        triple = (CC_IsTripleSliding(oWindow))
        quad = (CC_IsQuadSliding(oWindow))

        hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        ' A blank answer is normalised to "No", so every later test can compare against just "Yes"
        ' or "No".
        reverse = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True, "")
        If reverse = "" Then reverse = "No"

        ' Hinging "FA" or "AR" overrides the question's answer. For example, hinging "AR" with
        ' Reverse Operation answered "No" still ends up with reverse = "Yes", which sends the left
        ' and right sashes down the reverse-operation branches.
        If hinging = "FA" Or hinging = "AR" Then reverse = "Yes"

        ' multi is true when the unit is any of the four sliding types.
        multi = [single] Or [double] Or triple Or quad

        ' The VistaLuxe flag survives only for sliding units. A VistaLuxe unit that is none of
        ' single, double, triple or quad therefore gets neither wood parts nor the forced
        ' non-extruded cover.
        v3 = (v3 And multi)

        FlankerSashOSMWidth = CustomValue("CalculateFlankerSashOSMWidth", oWindow.ParentCommon, oWindow)
        FlankerSashOSMHeight = CustomValue("CalculateFlankerSashOSMHeight", oWindow.ParentCommon, oWindow)
        CenterSashOSMWidth = CustomValue("CalculateCenterSashOSMWidth", oWindow.ParentCommon, oWindow)
        CenterSashOSMHeight = CustomValue("CalculateCenterSashOSMHeight", oWindow.ParentCommon, oWindow)

        ' Both the dimension and its current answer are checked before reading DisplayName. When
        ' either is missing, SashSplit stays "", and the center head filler then takes its
        ' non-"1/3 - 1/3 - 1/3" offsets.
        Dim SashSplit As String = ""
        If Not (oWindow.Dimensions("Sash Split") Is Nothing) _
            AndAlso Not (oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing) Then
            SashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.ToString
        End If

        Dim oSash As AWindow = Nothing

        ' Glass sub-units are counted in the order FindSubUnits returns them. The assembly name
        ' picks which position in that order is this sash.
        Dim glassCount As Integer = 0
        For Each oGlass As AWindow In FindSubUnits(oWindow, "Glass")
            glassCount += 1
            ' Position map. Left is always the 1st glass. Center and Center/Left are the 2nd, and
            ' Center/Right is the 3rd. Right is the 2nd for single or double, the 3rd for triple
            ' and the 4th for quad. Worked example: a triple unit with assembly "Sash - Right"
            ' skips glasses 1 and 2 and stops at glass 3.
            Select Case oAssembly.Name
                Case "Sash - Left"
                    If glassCount = 1 Then
                        oSash = oGlass
                        Exit For
                    End If
                Case "Sash - Right"
                    ' Each alternative pairs a count with one slider flag. A quad "Sash - Right"
                    ' therefore skips glass 2 and glass 3 and only matches when glassCount reaches
                    ' 4.
                    If (glassCount = 2 And [single]) Or
                       (glassCount = 2 And [double]) Or
                       (glassCount = 3 And triple) Or
                       (glassCount = 4 And quad) Then
                        oSash = oGlass
                        Exit For
                    End If
                Case "Sash - Center"
                    If glassCount = 2 Then
                        oSash = oGlass
                        Exit For
                    End If
                Case "Sash - Center/Left"
                    If glassCount = 2 Then
                        oSash = oGlass
                        Exit For
                    End If
                Case "Sash - Center/Right"
                    If glassCount = 3 Then
                        oSash = oGlass
                        Exit For
                    End If
            End Select
        Next

        ' Precondition: the loop above must have matched a glass sub-unit. If the assembly name or
        ' slider flags match no position, oSash is still Nothing here and reading Width fails.
        ' Width feeds the support-channel threshold below.
        Dim Width As Single = oSash.Width

        ' The segments come from the first glass entry of the selected sash, using its window type
        ' and facing. Their lengths are computed with no extra settings, and these segments, not
        ' the oSegs parameter, drive the part loop.
        Dim oCompSeg() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(oSash.glass(0).GlassSegments, oSash.WindowType, oSash.Facing), Nothing)

        ' This runs before the four lookups below, which read named entries from
        ' oAssembly.Instructions. Moving it after them changes what those lookups see.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oSash, oAssembly)

        Dim sectionText As String = ""
        Dim instructionText As String = ""

        ' interiorSpecies goes on the wood parts. exteriorSpecies, exteriorColor and finishType go
        ' on the wood part instructions and the cover parts.
        Dim interiorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        Dim exteriorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        Dim exteriorColor = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
        Dim finishType = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))

        Dim HardID As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")

        ' The exterior sash lookup supplies the cover color code, abbreviation and QA value. The
        ' interior lookup's ColorFinish becomes the "Color" instruction on wood parts.
        oFlankerSpeciesColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        oCenterSpeciesColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)

        Dim ColorCode As String = oFlankerSpeciesColor.ColorCode
        Dim ColorAbbv As String = oFlankerSpeciesColor.ColorAbbreviation
        Dim ColorQA As String = oFlankerSpeciesColor.Color_QA
        Dim centerSashColor As String = oCenterSpeciesColor.ColorFinish
        Dim color As String = oFlankerSpeciesColor.ColorFinish

        Dim partNumber As String = ""
        Dim partDescription As String = ""
        Dim partName As String = ""
        Dim lastPartName As String = ""
        Dim X As Single = 0
        Dim material As String = ""
        ' d_Qty is reassigned to 2 right before its only use, so no value carries over from an
        ' earlier segment.
        Dim d_Qty As Single = 1

        ' One CompSettings object is reused. Every part passes it first to
        ' CreatePartGeoBOM_GetCompSettings and then to CreatePartGeoBOM_CreatePart, so each
        ' GetCompSettings call must stay directly before its CreatePart call.
        Dim oCompSetting As New CompSettings()

        ' Rotation happens once, before the loop. Both the per-segment Orientation values and the
        ' full array passed to every CreatePart call are the rotated ones.
        oCompSeg = CSSharedFunctions.RotateCompSegments(oCompSeg)

        ' Each rotated segment is one side of the sash. Its Orientation text is matched against
        ' "Head", "Sill", "LeftSide" and "RightSide" throughout. A segment with any other
        ' orientation matches none of those cases.
        For Each oAssySeg As CompSegment In oCompSeg
            sectionText = oAssySeg.Orientation.ToString()
            Dim _l As Single = 0
            Dim _L1 As Single = 0
            Dim _c As Single = 0
            Dim _C1 As Single = 0
            Dim _r As Single = 0
            Dim _r1 As Single = 0
            Dim _X1 As Single = 0
            Dim _Y As Single = 0
            Dim _Y1 As Single = 0
            ' The wood profile defaults are reset on every segment. _Z, _Z1 and _depth start at
            ' 1.188 and _Rad at 0.08598, so a Head-only change such as _Rad = 1.188 never leaks
            ' into the next side.
            Dim _Z As Single = 1.188
            Dim _Z1 As Single = 1.188
            Dim _depth As Single = 1.188
            Dim _Rad As Single = 0.08598
            Dim _partWidth As Single = _Z
            ' "9998" is the fallback part number for a wood part whose assembly and configuration
            ' match no arm below. The whole wood block runs only for Ultra Series or VistaLuxe
            ' sliders.
            partNumber = "9998"
            ' REFER TO MILENIX PART SIZES SCREEN TO RECONFIRM DIMENSION

            If ultra Or v3 Then
                If oAssembly.Name = "Sash - Left" And reverse = "No" Then
                    ' And binds tighter than Or, so this test is single Or double Or triple Or
                    ' (quad And hinging = "ASSA"). Worked example: a triple unit with hinging
                    ' "SAAS" still takes this arm and gets 6307 on its right stile. The quad-SAAS
                    ' arm below is reached only by quad units whose hinging is not "ASSA".
                    If [single] Or [double] Or triple Or quad And hinging = "ASSA" Then
                        _Z1 = 1.188
                        _depth = 1.188
                        Select Case sectionText
                            Case "Head" : partNumber = "6313"
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6313"
                            Case "RightSide" : partNumber = "6307"
                        End Select
                    ElseIf quad And hinging = "SAAS" Then
                        ' Quad SAAS left sash. The right stile becomes 6309 instead of 6307, and
                        ' the head rail widens _Rad to 1.188, which later raises its _C1, _Y1, _l
                        ' and _c.
                        Select Case sectionText
                            Case "Head" : partNumber = "6313" : _Rad = 1.188
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6313"
                            Case "RightSide" : partNumber = "6309"
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Left" And reverse = "Yes" Then
                    ' In reverse operation the left sash takes the same head, sill and left-stile
                    ' part 6313 for any slider count, with 6309 on the right stile.
                    _Z1 = 1.188
                    _depth = 1.188
                    Select Case sectionText
                        Case "Head" : partNumber = "6313"
                        Case "Sill" : partNumber = "6313"
                        Case "LeftSide" : partNumber = "6313"
                        Case "RightSide" : partNumber = "6309"
                    End Select
                ElseIf oAssembly.Name = "Sash - Center" And triple And Not (quad) Then
                    ' Only a triple unit reaches this arm for "Sash - Center"; both stiles are
                    ' 6309 and the head rail gets _Rad = 1.188.
                    Select Case sectionText
                        Case "Head" : partNumber = "6313" : _Rad = 1.188
                        Case "Sill" : partNumber = "6313"
                        Case "LeftSide" : partNumber = "6309"
                        Case "RightSide" : partNumber = "6309"
                    End Select
                ElseIf oAssembly.Name = "Sash - Center/Left" And quad Then
                    If hinging = "SAAS" Then
                        ' Quad center/left sash. The right stile is always 6319, and hinging only
                        ' changes the left stile: 6307 for SAAS, 6309 otherwise.
                        Select Case sectionText
                            Case "Head" : partNumber = "6313" : _Rad = 1.188
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6307"
                            Case "RightSide" : partNumber = "6319"
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "6313" : _Rad = 1.188
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6309"
                            Case "RightSide" : partNumber = "6319"
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Center/Right" And quad Then
                    If hinging = "SAAS" Then
                        ' Quad center/right sash. The left stile is always 6315, and hinging only
                        ' changes the right stile: 6307 for SAAS, 6309 otherwise.
                        Select Case sectionText
                            Case "Head" : partNumber = "6313" : _Rad = 1.188
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6315"
                            Case "RightSide" : partNumber = "6307"
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "6313" : _Rad = 1.188
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6315"
                            Case "RightSide" : partNumber = "6309"
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "No" Then
                    _Z1 = 1.188
                    _depth = 1.188
                    ' Read with And binding first, this is single Or double Or (quad And SAAS).
                    ' The ElseIf below is triple Or (quad And ASSA). A quad whose hinging is
                    ' neither value matches neither arm and keeps part number 9998.
                    If [single] Or [double] Or quad And hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "6313"
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6309"
                            Case "RightSide" : partNumber = "6313"
                        End Select
                    ElseIf triple Or quad And hinging = "ASSA" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "6313"
                            Case "Sill" : partNumber = "6313"
                            Case "LeftSide" : partNumber = "6307"
                            Case "RightSide" : partNumber = "6313"
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "Yes" Then
                    _Z1 = 1.188
                    _depth = 1.188
                    ' A reverse-operation right sash mirrors the left: 6307 on the left stile,
                    ' 6313 elsewhere, for any slider count.
                    Select Case sectionText
                        Case "Head" : partNumber = "6313"
                        Case "Sill" : partNumber = "6313"
                        Case "LeftSide" : partNumber = "6307"
                        Case "RightSide" : partNumber = "6313"
                    End Select
                End If

                ' Rails and stiles share one set of offsets and differ only in part width. Worked
                ' example with the defaults: _X1 = 1.188 + 0.125 = 1.313, _Y = 1.188 + 0.125 =
                ' 1.313, and _l = _c = 0.08598 + 0.125 = 0.21098. On a Head whose arm set _Rad =
                ' 1.188, _l and _c become 1.313 and _C1 and _Y1 become 1.188.
                Select Case sectionText
                    Case "Head", "Sill"
                        partName = "Rail"
                        _partWidth = _Z
                        _L1 = _depth
                        _C1 = _Rad
                        _r1 = _Z1
                        _Y1 = _Rad
                        _X1 = _depth + 0.125
                        _l = _Rad + 0.125
                        _Y = _Z1 + 0.125
                        _c = _Rad + 0.125
                    Case "LeftSide", "RightSide"
                        partName = "Stile"
                        ' Every _Rad = 1.188 assignment above sits on a Head case. Stiles
                        ' therefore always get part width 0.08598, and rails always get _Z =
                        ' 1.188.
                        _partWidth = _Rad
                        _L1 = _depth
                        _C1 = _Rad
                        _r1 = _Z1
                        _Y1 = _Rad
                        _X1 = _depth + 0.125
                        _l = _Rad + 0.125
                        _Y = _Z1 + 0.125
                        _c = _Rad + 0.125
                End Select

                ' The interior species goes into the wood part description; the exterior color
                ' argument is left empty.
                partDescription = BOM_CreatePartDescription(partName, interiorSpecies, "", sectionText, True)

                ' Four instructions are added before this wood part is created: its part width as
                ' text, both species, and the interior ColorFinish under the name "Color".
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", CStr(_partWidth)))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", interiorSpecies))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", exteriorSpecies))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", centerSashColor))

                ' Head and sill rails pass "HD" and "SL" in two of the code slots, and stiles pass
                ' "SD" in both. The first four offsets are passed negated.
                If sectionText = "Head" Or sectionText = "Sill" Then
                    If triple And oAssembly.Name = "Sash - Center" Then
                        ' For a triple center sash or any quad sash, the rail's _l and _c are
                        ' pinned to 0.2109375. This undoes the 1.313 a widened head _Rad would
                        ' give and sits just below the default 0.21098. All three calls are
                        ' otherwise identical.
                        _l = 0.2109375
                        _c = 0.2109375
                        CreatePartGeoBOM_GetCompSettings(-_L1, -_C1, -_r1, -_Y1, _X1, _l, _Y, _c, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    ElseIf quad Then
                        _l = 0.2109375
                        _c = 0.2109375
                        CreatePartGeoBOM_GetCompSettings(-_L1, -_C1, -_r1, -_Y1, _X1, _l, _Y, _c, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    Else
                        CreatePartGeoBOM_GetCompSettings(-_L1, -_C1, -_r1, -_Y1, _X1, _l, _Y, _c, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    End If
                Else
                    CreatePartGeoBOM_GetCompSettings(-_L1, -_C1, -_r1, -_Y1, _X1, _l, _Y, _c, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)

                End If
                ' The wood part is created against oWindow, with the full rotated segment array
                ' plus the current segment, so its geometry is computed for this side.
                CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Wood Part", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
            End If

            ' Exactly one sash cover is emitted per segment. The extruded family is used when the
            ' material answer is "Extruded" and the unit is not a VistaLuxe slider. Every other
            ' case, including all VistaLuxe sliders, takes the Else family.
            If secondaryExtrusions = "Extruded" And Not (v3) Then

                partName = "Sash Cover"
                material = "Aluminum Extrusion"
                ' The cover's finish is the assembly's Finish Type instruction value, read earlier
                ' from oAssembly.Instructions.
                Dim endSplineFinishInstruction As String = finishType
                ' Every extruded cover starts from these four offsets. The Select below picks
                ' the part number and may give the head and sill their own offsets.
                _X1 = 1.3125
                _Y = 1.3125
                _l = -0.25
                _c = -0.25

                ' Sides always keep _X1 = _Y = 1.3125. Only some head/sill cases change _l and _c
                ' from -0.25 to 0.
                If oAssembly.Name = "Sash - Left" And reverse = "No" Then
                    _Z1 = 0.984375
                    _depth = 1.046875
                    ' Same And-before-Or grouping as the wood block. Single, double and triple
                    ' left sashes take this arm for any hinging, and only quads are split by ASSA
                    ' or SAAS.
                    If [single] Or [double] Or triple Or quad And hinging = "ASSA" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU209" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    ElseIf quad And hinging = "SAAS" Then
                        Select Case sectionText
                            ' A quad SAAS left sash is one of the cases whose head and sill covers
                            ' use zero _l and _c offsets instead of -0.25.
                            Case "Head" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "Sill" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "LeftSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Left" And reverse = "Yes" Then
                    _Z1 = 0.984375
                    _depth = 1.046875
                    Select Case sectionText
                        Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                        Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                        Case "LeftSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                        Case "RightSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                    End Select
                ElseIf oAssembly.Name = "Sash - Center" And triple And Not (quad) Then
                    ' A triple center sash gets BU210 on both stiles and BU212 on the rails.
                    Select Case sectionText
                        Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                        Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                        Case "LeftSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                        Case "RightSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                    End Select
                ElseIf oAssembly.Name = "Sash - Center/Left" And quad Then
                    If hinging = "SAAS" Then
                        Select Case sectionText
                            ' Quad center/left: the right side is always BU214, and the left side
                            ' is BU209 for SAAS, BU210 otherwise.
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU209" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU214" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU214" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Center/Right" And quad Then
                    If hinging = "SAAS" Then
                        Select Case sectionText
                            ' Quad center/right with SAAS is the one center arm whose rails get
                            ' zero _l and _c offsets; BU214 stays on its left side.
                            Case "Head" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "Sill" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "LeftSide" : partNumber = "BU214" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU209" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU214" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "No" Then
                    ' Right sash, reverse "No". The single/double arm does not look at hinging and
                    ' uses zero rail offsets. Quads are split by hinging into the two later arms.
                    _Z1 = 0.875
                    _depth = 2.5625
                    If [single] Or [double] Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "Sill" : partNumber = "BU212" : _l = 0 : _c = 0
                            Case "LeftSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    ElseIf triple Or quad And hinging = "ASSA" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU209" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    ElseIf quad And hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "Sill" : partNumber = "BU212" : _l = -0.25 : _c = -0.25
                            Case "LeftSide" : partNumber = "BU210" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "Yes" Then
                    _Z1 = 0.875
                    _depth = 2.5625
                    Select Case sectionText
                        ' A reverse-operation right sash uses zero rail offsets and BU209 on its
                        ' left side.
                        Case "Head" : partNumber = "BU212" : _l = 0 : _c = 0
                        Case "Sill" : partNumber = "BU212" : _l = 0 : _c = 0
                        Case "LeftSide" : partNumber = "BU209" : _X1 = 1.3125 : _Y = 1.3125
                        Case "RightSide" : partNumber = "BU212" : _X1 = 1.3125 : _Y = 1.3125
                    End Select
                End If


                ' The cover description carries the exterior color and no species.
                partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, True)

                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", endSplineFinishInstruction))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", ColorCode))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", ColorAbbv))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", ColorQA))
                ' The first four offsets are zero for every cover. Only _X1, _l, _Y and _c reach
                ' the settings, so the _Z1 and _depth values set in the arms above are not part of
                ' the cover geometry.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _X1, _l, _Y, _c, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)

                CreatePartGeoBOM_CreatePart(partDescription, partNumber, material, partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

            Else
                ' The non-extruded family, BU217–BU220. Unlike the extruded branch, the four
                ' offsets are not reset first. Head and sill cases set only _l and _c, and side
                ' cases set only _X1 and _Y.
                partName = "Sash Cover"
                material = "Aluminum Extrusion"
                Dim mill As String = finishType

                ' Rails here always get _l = _c = -0.4921875 and sides always _X1 = _Y = 1.3125.
                ' Only the part numbers vary between arms.
                If oAssembly.Name = "Sash - Left" And reverse = "No" Then
                    _Z1 = 0.984375
                    _depth = 1.046875
                    If [single] Or [double] Or triple Or quad And hinging = "ASSA" Then
                        Select Case sectionText
                            ' Read as single Or double Or triple Or (quad And "ASSA"), as in the
                            ' blocks above.
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU218" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    ElseIf quad And hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Left" And reverse = "Yes" Then
                    _Z1 = 0.984375
                    _depth = 1.046875
                    Select Case sectionText
                        Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                        Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                        Case "LeftSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                        Case "RightSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                    End Select
                ElseIf oAssembly.Name = "Sash - Center" Then
                    ' Only a triple unit gets a center cover part number assigned here. Any other
                    ' slider count keeps whatever partNumber the wood block left, or "9998".
                    If triple And Not (quad) Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Center/Left" Then
                    ' In this family the Center/Left and Center/Right arms match on assembly name
                    ' alone and do not require the quad flag. Hinging "SAAS" puts BU218 on the
                    ' outer side; anything else gives BU217.
                    If hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU218" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU220" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU220" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Center/Right" Then
                    If hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU220" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU218" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    Else
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU220" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "No" Then
                    _Z1 = 0.875
                    _depth = 2.5625
                    ' And binds first: single Or double Or (quad And "SAAS") takes BU217 on the
                    ' left side. The ElseIf catches triple Or (quad And "ASSA") with BU218.
                    If [single] Or [double] Or quad And hinging = "SAAS" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU217" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    ElseIf triple Or quad And hinging = "ASSA" Then
                        Select Case sectionText
                            Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                            Case "LeftSide" : partNumber = "BU218" : _X1 = 1.3125 : _Y = 1.3125
                            Case "RightSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                        End Select
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And reverse = "Yes" Then
                    _Z1 = 0.875
                    _depth = 2.5625
                    Select Case sectionText
                        Case "Head" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                        Case "Sill" : partNumber = "BU219" : _l = -0.4921875 : _c = -0.4921875
                        Case "LeftSide" : partNumber = "BU218" : _X1 = 1.3125 : _Y = 1.3125
                        Case "RightSide" : partNumber = "BU219" : _X1 = 1.3125 : _Y = 1.3125
                    End Select
                End If

                partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, True)

                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", mill))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", ColorCode))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", ColorAbbv))
                oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", ColorQA))
                ' For a Head or Sill here, _X1 and _Y are whatever the wood block computed (1.313
                ' with default profiles) or 0 when that block was skipped. _l and _c are the
                ' -0.4921875 set above.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _X1, _l, _Y, _c, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)
                CreatePartGeoBOM_CreatePart(partDescription, partNumber, material, partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
            End If

            ' Sash WSTP
            If oAssembly.Name = "Sash - Left" And reverse = "No" And Not (quad And hinging = "SAAS") _
            Or oAssembly.Name = "Sash - Right" And (triple Or quad And hinging = "ASSA") _
            Or oAssembly.Name = "Sash - Right" And reverse = "Yes" Then
                ' Hinge Sash
                If sectionText = "Head" Then       ' Top Inner Sash WSTP
                    ' Reached when the first group condition holds: a left sash not in reverse and
                    ' not quad SAAS, a right sash on a triple or quad ASSA unit, or any reverse
                    ' right sash. Worked example: a triple unit, "Sash - Right", reverse "No"
                    ' lands here. The head gets two inner bulbs, B0211 and B0220, one each, both
                    ' offset 1.4375.
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                ElseIf sectionText = "Sill" Then    ' Bottom Inner Sash Weatherstrip Bulb/Support Channel
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    ' The sill gets a single B0211 bulb line with quantity 2, in place of the
                    ' head's two different bulbs.
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    ' The support channel is added only when the selected sash Width is at least
                    ' 12.
                    If Width >= 12 Then
                        partName = "Bottom Rail Support Channel"
                        partNumber = "BU221"
                        partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, True)
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Anodized"))
                        ' The channel passes empty strings in every code slot, unlike the
                        ' weatherstrip parts, and uses a negative -1.546875 offset.
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.546875, 0, -1.546875, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    End If
                ElseIf sectionText = "LeftSide" And oAssembly.Name = "Sash - Left" And reverse = "No" _
                Or sectionText = "RightSide" And oAssembly.Name = "Sash - Right" Then    ' LeftSide/RightSide weatherstrip
                    ' The side bulb goes on the left stile of a non-reverse left sash, or on the
                    ' right stile of any right sash reaching this group. It is created against the
                    ' first window of the parent common, not oWindow.
                    partName = "Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.57031, 0, 1.57031, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                End If
            ElseIf oAssembly.Name = "Sash - Right" And reverse = "No" And ([single] Or [double] Or quad And hinging = "SAAS") _
            Or oAssembly.Name = "Sash - Left" And (quad And hinging = "SAAS") _
            Or oAssembly.Name = "Sash - Left" And reverse = "Yes" Then
                ' Hinge Sash
                If sectionText = "Head" Then       ' Top Outer Sash Weatherstrip Bulb/HO Filler
                    ' Second group. This covers a non-reverse right sash on single, double or quad
                    ' SAAS units, a quad SAAS left sash, and any reverse left sash. Its head bulbs
                    ' sit at 1.546875, where the inner group uses 1.4375.
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.546875, 0, 1.546875, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.546875, 0, 1.546875, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)


                    ' The stationary head filler is added only for single units or quad SAAS, with
                    ' "Mill" as both color and finish. It is created against the first window of
                    ' the parent common.
                    If [single] Or quad And hinging = "SAAS" Then
                        partName = "Stationary Head Filler"
                        partNumber = "BU224"
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))
                        partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.7890625, 0, -0.7890625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                    End If
                ElseIf sectionText = "Sill" Then    ' Bottom Outer Sash Weatherstrip Bulb/Support Channel
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    ' Worked example: a double unit keeps 2 sill bulbs, while a single or quad
                    ' SAAS unit drops to 1.
                    d_Qty = 2
                    If [single] Or quad And hinging = "SAAS" Then
                        d_Qty = 1
                    End If
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", d_Qty))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.546875, 0, 1.546875, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    ' Single and quad SAAS units get no support channel here even when Width is 12
                    ' or more. Other units in this group get one at that width.
                    If (Width >= 12) And Not ([single]) And Not (quad And hinging = "SAAS") Then
                        partName = "Bottom Rail Support Channel"
                        partNumber = "BU221"
                        partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, True)
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Anodized"))
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.546875, 0, -1.546875, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    End If
                ElseIf oAssembly.Name = "Sash - Right" And sectionText = "LeftSide" And reverse = "No" _
                Or sectionText = "RightSide" And (reverse = "Yes" _
                Or oAssembly.Name = "Sash - Left" And (quad And hinging = "SAAS")) Then    ' Strike/Lift Side Inter-Lock
                    ' Interlock condition, with And binding first. Either a non-reverse right
                    ' sash's LeftSide, or a RightSide where reverse is "Yes" or the assembly is a
                    ' quad SAAS left sash. Worked example: a reverse left sash's RightSide gets
                    ' the interlock.
                    partName = "Outer Sash Interlock Cover"
                    partNumber = "B0208"
                    partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "K-Kron2"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Fiberglass", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    ' The part just created is read back as the last entry of oAssembly.Parts and
                    ' its ID overwritten. This must stay directly after that CreatePart call, and
                    ' the Parts.Sort at the end must stay after the loop, or a different part
                    ' would be picked.
                    Dim oInterlockPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    oInterlockPart.ID = "5160200"


                    ' The interlock weatherstrip adds no instructions of its own before creation.
                    ' It goes to CreatePart with the list as the cover call left it.
                    partName = "Outer Sash Interlock Wstp"
                    partNumber = "B0209"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                ElseIf oAssembly.Name = "Sash - Right" And sectionText = "RightSide" And reverse = "No" _
                Or sectionText = "LeftSide" And (reverse = "Yes" _
                Or oAssembly.Name = "Sash - Left" And (quad And hinging = "SAAS")) Then    ' LeftSide/RightSide weatherstrip
                    ' Opposite sides to the interlock test: a non-reverse right sash's RightSide,
                    ' or a LeftSide where reverse is "Yes" or the sash is a quad SAAS left sash.
                    ' Those sides get the two side bulbs.
                    partName = "Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.57031, 0, 1.57031, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                End If
            ElseIf oAssembly.Name = "Sash - Center" Then
                ' Center Sash
                If sectionText = "Head" Then       ' Top Outer Sash Weatherstrip Bulb/HO Filler
                    ' Center sash (triple, or any unit so named). Head bulbs sit at 1.515625,
                    ' between the inner 1.4375 and outer 1.546875 offsets, and the head always
                    ' gets the stationary filler.
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.515625, 0, 1.515625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.515625, 0, 1.515625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Stationary Head Filler"
                    partNumber = "BU224"
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    ' An exact "1/3 - 1/3 - 1/3" split answer gives the filler a negative -0.78905
                    ' offset. Any other answer, including an empty SashSplit, uses 1.015625.
                    If SashSplit = "1/3 - 1/3 - 1/3" Then
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.78905, 0, -0.78905, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    Else
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.015625, 0, 1.015625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    End If
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "Sill" Then    ' Bottom Outer Sash Weatherstrip Bulb/Support Channel
                    ' The center sill gets two bulbs and never a support channel, whatever the
                    ' width.
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.515625, 0, 1.515625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "LeftSide" Or sectionText = "RightSide" Then  ' Strike/Lift Side Inter-Lock

                    ' Both stiles of a center sash get an interlock cover and interlock
                    ' weatherstrip. Both parts are created against the first window of the parent
                    ' common.
                    partName = "Outer Sash Interlock Cover"
                    partNumber = "B0208"
                    partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "K-Kron2"))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Fiberglass", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)

                    ' As with the other interlocks, the cover's ID is overwritten on the last part
                    ' in the list, so nothing may be created between the CreatePart call and this
                    ' read.
                    Dim oInterlockPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    oInterlockPart.ID = "5160200"

                    partName = "Outer Sash Interlok Wstp"
                    partNumber = "B0209"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)

                End If
            ElseIf oAssembly.Name = "Sash - Center/Left" And (quad And hinging = "ASSA") Then
                ' Center Left Sash
                If sectionText = "Head" Then       ' Top Outer Sash Weatherstrip Bulb/HO Filler
                    ' Quad center/left with ASSA hinging. The head gets outer bulbs at 1.4375 plus
                    ' the stationary filler, and the sill one "Arloc" bulb.
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Stationary Head Filler"
                    partNumber = "BU224"
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.015625, 0, 1.015625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                ElseIf sectionText = "Sill" Then    ' Bottom Arloc Sash Weatherstrip Bulb/Support Channel
                    partName = "Outer Sash Wstp Bulb Arloc"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "LeftSide" Then  ' Strike/Lift Side Inter-Lock

                    ' Only the LeftSide gets the interlock pair here; the RightSide gets no part
                    ' from this block.
                    partName = "Outer Sash Interlock Cover"
                    partNumber = "B0208"
                    partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "K-Kron2"))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Fiberglass", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    Dim oInterlockPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    oInterlockPart.ID = "5160200"

                    partName = "Outer Sash Interlok Wstp"
                    partNumber = "B0209"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                End If
            ElseIf oAssembly.Name = "Sash - Center/Right" And (quad And hinging = "ASSA") Then
                ' Center Right Sash
                If sectionText = "Head" Then       ' Top Outer Sash Weatherstrip Bulb/HO Filler
                    ' Quad center/right with ASSA mirrors center/left. Its interlock moves to the
                    ' RightSide and its LeftSide gets the side bulbs.
                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Outer Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Stationary Head Filler"
                    partNumber = "BU224"
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.015625, 0, 1.015625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                ElseIf sectionText = "Sill" Then    ' Bottom Arloc Sash Weatherstrip Bulb/Support Channel
                    partName = "Outer Sash Wstp Bulb Arloc"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "LeftSide" Then    ' LeftSide/RightSide weatherstrip
                    ' The two side bulbs on the left stile are created against the first window of
                    ' the parent common, like the other side bulbs.
                    partName = "Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.57031, 0, 1.57031, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                ElseIf sectionText = "RightSide" Then  ' Strike/Lift Side Inter-Lock
                    ' The interlock cover here passes "SD" in both code slots, as the center/left
                    ' ASSA one does, while the center sash's interlock cover passes "HD" and "SL".
                    partName = "Outer Sash Interlock Cover"
                    partNumber = "B0208"
                    partDescription = BOM_CreatePartDescription(partName, "", exteriorColor, sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "K-Kron2"))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Fiberglass", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    Dim oInterlockPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    oInterlockPart.ID = "5160200"

                    partName = "Outer Sash Interlok Wstp"
                    partNumber = "B0209"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.3125, 0, 1.3125, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                End If
            ElseIf oAssembly.Name = "Sash - Center/Left" And (quad And hinging = "SAAS") Then
                ' Center Left Sash
                If sectionText = "Head" Then       ' Top Inner Sash WSTP/HO Filler
                    ' Quad center/left with SAAS hinging. Only the head and sill get parts, inner
                    ' bulbs plus a support channel when Width is 12 or more; neither stile gets
                    ' any part from this block.
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "Sill" Then    ' Bottom Inner Sash Weatherstrip Bulb/Support Channel
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    ' Same width threshold as the inner-group sill. This sash's own Width decides
                    ' it, not the whole unit's.
                    If Width >= 12 Then
                        partName = "Bottom Rail Support Channel"
                        partNumber = "BU221"
                        partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, True)
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Anodized"))
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.546875, 0, -1.546875, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    End If
                End If
            ElseIf oAssembly.Name = "Sash - Center/Right" And (quad And hinging = "SAAS") Then
                ' Center Right Sash
                If sectionText = "Head" Then       ' Top Inner Sash WSTP/HO Filler
                    ' Quad center/right with SAAS matches center/left SAAS on head and sill, and
                    ' also puts two side bulbs on its LeftSide.
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0220"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                ElseIf sectionText = "Sill" Then    ' Bottom Inner Sash Weatherstrip Bulb/Support Channel
                    partName = "Inner Sash Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 1.4375, 0, 1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)

                    If Width >= 12 Then
                        partName = "Bottom Rail Support Channel"
                        partNumber = "BU221"
                        partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, True)
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Anodized"))
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.546875, 0, -1.546875, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Aluminum Extrusion", partName, 0, oCompSetting, oWindow, oAssembly, oCompSeg, oAssySeg, oInstructions)
                    End If
                ElseIf sectionText = "LeftSide" Then    ' LeftSide/RightSide weatherstrip
                    partName = "Wstp Bulb"
                    partNumber = "B0211"
                    partDescription = BOM_CreatePartDescription(partName, "", "", sectionText, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Black"))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 1.57031, 0, 1.57031, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CreatePartGeoBOM_CreatePart(partDescription, partNumber, "Weatherstrip", partName, 0, oCompSetting, oVSACommon.Windows(0), oAssembly, oCompSeg, oAssySeg, oInstructions)
                End If
            End If
        Next

        ' Sorting happens once, after every segment has added its parts. The interlock ID
        ' assignments depend on Parts keeping creation order until this point.
        oAssembly.Parts.Sort()

    End Sub

#End Region


End Class
