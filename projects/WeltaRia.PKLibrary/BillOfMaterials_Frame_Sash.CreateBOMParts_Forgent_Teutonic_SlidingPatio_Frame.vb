' Builds the bill of materials for a sliding patio door frame. The method walks the frame's
' segments and adds parts for each head, sill and jamb: extrusions, weatherpile, pocket covers and
' clips. Their part numbers, quantities and cut lengths depend on the unit width and height, the
' two-, three- or four-wide flags, and the hinging code. Three-wide units then get H-mullion
' parts, and FAFR/FAFL units also get a screen post. For Complete Unit and Frame Only types the
' parts are regrouped into Frame Cut Parts, Astragal and nested Rebar sub-assemblies, and the
' assembly's parts are sorted. Every part goes through CreatePartByLookup with one shared
' instruction list.
Imports System.Math
Imports TormeVex
Imports WeltaRia
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary
    '***************************FORGENT***************************
    Private Sub CreateBOMParts_Forgent_Teutonic_SlidingPatio_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)


        ' boolIs3wide alone gates the H-mullion and screen-post parts after the loop, while all
        ' three flags together set the per-segment cut quantity.
        Dim boolIs2wide As Boolean = CC_IsTwoWide(oWindow)
        Dim boolIs3wide As Boolean = CC_IsThreeWide(oWindow)
        Dim boolIs4wide As Boolean = CC_IsFourWide(oWindow)
        ' Shared by every CreatePartByLookup call in this method. The method only appends to it
        ' and never removes entries, so each call is handed every instruction added earlier, in
        ' the order added.
        Dim insListSegs As New CommonLibrary.MultilevelBomInstructionList
        Dim insRemoveAssembly As CommonLibrary.MultilevelBomInstruction

        ' Computed once and passed unchanged to every part created below.
        Dim strProductSequence As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        ' The hinging code (AF, FA, AFFR, FAFL, FAAFR and so on) decides the head sash-support
        ' length, the aluminum sill and roller-rail lengths, which jamb gets which pocket cover,
        ' and the H-mullion lengths and keeper program.
        Dim strProvia As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' Each descriptor is fetched once and feeds the color lookups and the pocket-cover color
        ' built below.
        Dim sfcExterior As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim sfcInterior As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim strExtColCode As String = sfcExterior.ColorCode
        Dim strExtColAbbrev As String = sfcExterior.ColorAbbreviation
        Dim strExtColQA As String = sfcExterior.Color_QA
        Dim strExtFinish As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        Dim strIntFinish As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        Dim strCutInstructions As String = ""
        Dim strIntColor As String = sfcInterior.ColorFinish
        Dim strExtColor As String = sfcExterior.ColorFinish
        ' Read from the wrapping rather than the window, then reduced inside the segment loop to
        ' one of three sill finishes.
        Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True, "")

        Dim strPartNumber As Object = ""
        Dim strPartText As String = ""
        Dim strExtrusion As Object = ""
        Dim varCutLen As String = ""
        Dim strDescription As String = ""
        Dim strOrientation As String = ""
        Dim sngCutLen As Single = 0
        Dim sngInstEndCutFrame As Single = 0
        ' Used only to exclude Impact units from the H-mullion flat bar.
        Dim strPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim strColorCode As String = ""

        '-----------------------------------
        'Frame Color Lookup
        '-----------------------------------

        Dim strFrameExtColor As String = CreateBOMParts_ForgentColor_LookUp(sfcExterior, sfcInterior, "Film | Base Color | Film")
        ' Both pocket-cover colors come from the same lookup, but only strVinColor gets the Sahara
        ' substitution below. As a result strIntPocketCoverColor, which colors the screen post,
        ' can still carry a Sahara value.
        Dim strVinColor As String = CreateBOMParts_ForgentColor_LookUp(sfcExterior, sfcInterior, "Film | Base Color | No Film")
        Dim strIntPocketCoverColor As String = CreateBOMParts_ForgentColor_LookUp(sfcExterior, sfcInterior, "Film | Base Color | No Film")

        ' Only a pipe-separated Sahara matches. A lookup result of plain Sahara is kept, while a
        ' result such as Bronze | Sahara becomes the exterior Color followed by | Cloud.
        If strVinColor.Contains("| Sahara") Then
            strVinColor = sfcExterior.Color & " | Cloud"
        End If

        'get interior color if on pocket cover

        Dim strExtPocketCoverColor As String = ""
        ' Built from the interior finish and used for the interior pocket cover; it stays empty
        ' when the interior has no color. Example: Color Midnight over BaseColor Sahara gives
        ' Midnight | Sahara, which the check below replaces with the exterior Color plus | Cloud.
        If Not sfcInterior.Color = "" Then
            If sfcInterior.Color = sfcInterior.BaseColor Then strExtPocketCoverColor = sfcInterior.BaseColor
            If Not sfcInterior.Color = sfcInterior.BaseColor Then strExtPocketCoverColor = sfcInterior.Color & " | " & sfcInterior.BaseColor
            If strExtPocketCoverColor.Contains("| Sahara") Then

                strExtPocketCoverColor = sfcExterior.Color & " | Cloud"
            End If
        End If


        Dim strPlyCutInstr As String = ""

        ' Both the dimension and its current answer are tested, so a missing Call Width simply
        ' leaves varCutLen empty.
        If oWindow.Dimensions("Call Width") IsNot Nothing AndAlso oWindow.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
            varCutLen = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If
        ' Read once; every cut length below is one of these two values, a fraction of the width,
        ' or either less a fixed allowance.
        Dim sngUnitWidth As Single = oWindow.Width
        Dim sngUnitHeight As Single = oWindow.Height
        ' The part variables declared above are reused across iterations. Any branch that does not
        ' assign one of them keeps the value left by the previous part.
        For i As Integer = 0 To oSegs.Length - 1
            Dim oSeg As CompSegment = oSegs(i)
            Dim strSeg As String = oSeg.Orientation.ToString
            ' Neighbour indexes wrap around the segment ring. With four segments, i = 0 gives
            ' previous 3 and next 1, and i = 3 gives next 0.
            Dim intPrev As Integer = i - 1
            If intPrev < 0 Then intPrev = oSegs.Length - 1
            Dim oPrevSeg As CompSegment = oSegs(intPrev)
            Dim strPrevSeg As String = oPrevSeg.Orientation.ToString
            Dim intNext As Integer = i + 1
            If intNext > oSegs.Length - 1 Then intNext = 0
            Dim oNextSeg As CompSegment = oSegs(intNext)
            Dim strNextSeg As String = oNextSeg.Orientation.ToString


            Dim varInstEndCut As Object = 5


            Dim sngEndCutTop As Single = 0
            Dim sngEndCutBottom As Single = 0

            If strSeg = "LeftSide" Then

                sngEndCutTop = varInstEndCut
                sngEndCutBottom = 0

            ElseIf strSeg = "RightSide" Then
                sngEndCutTop = 0
                sngEndCutBottom = varInstEndCut
            Else
                sngEndCutTop = 0
                sngEndCutBottom = 0
            End If

            'jambs
            Dim sngCutQty As Single = 0

            ' The assignments run 2, 3, 4, so the last true flag wins. If none is true the
            ' quantity stays 0, and the weep-slot division below then yields an infinite or NaN
            ' Single rather than an error.
            If boolIs2wide Then sngCutQty = 2
            If boolIs3wide Then sngCutQty = 3
            If boolIs4wide Then sngCutQty = 4


            Select Case strSeg
                Case "Head", "Sill"
                    strOrientation = "Horizontal"

                Case "LeftSide", "RightSide"
                    strOrientation = "Vertical"

            End Select

            Select Case strFrameExtColor
                Case "Cloud"
                    strColorCode = "3"

                Case "Midnight | Cloud"
                    strColorCode = "3M0"

                Case "Silver | Cloud"
                    strColorCode = "3S0"

                Case "Bronze | Cloud"
                    strColorCode = "3Z0"

                Case "Sahara"
                    strColorCode = "6"

                Case "Midnight | Sahara"
                    strColorCode = "6M0"

                Case "Silver | Sahara"
                    strColorCode = "6S0"

                Case "Bronze | Sahara"
                    strColorCode = "6Z0"

                Case "Midnight | Sahara | Midnight"
                    strColorCode = "6MM"

            End Select

            'set Sill color to Dark Bronze, Champagne or brushed aluminum
            If strDoorSill.Contains("Dark Bronze") Then
                ' This runs on every segment but settles after the first pass. Each result maps
                ' back to itself (Brushed Aluminum still contains Aluminum), so later passes leave
                ' the value unchanged.
                strDoorSill = "Dark Bronze"
            ElseIf strDoorSill.Contains("Aluminum") Then
                strDoorSill = "Brushed Aluminum"
            Else 'default to champagne
                strDoorSill = "Champagne"
            End If

            'Frame Parts 
            strExtrusion = "Frame"
            ' Head and sill are cut to the width less 2.125 and the jambs to the full height. For
            ' example, a 72 by 80 unit gives 69.875 for head and sill and 80 for each jamb. Any
            ' other orientation keeps the previous part number and length.
            If strSeg = "Sill" Then
                strPartNumber = "MW065"
                sngCutLen = sngUnitWidth - 2.125
            ElseIf strSeg = "LeftSide" Or strSeg = "RightSide" Then
                strPartNumber = "MW066"
                sngCutLen = sngUnitHeight
            ElseIf strSeg = "Head" Then
                strPartNumber = "MW064"
                sngCutLen = sngUnitWidth - 2.125
            End If

            Dim sngWeepSlotLocation As Single = 0

            ' The frame width less 2.125, divided by the panel count. For example, a 72 wide
            ' two-wide unit gives 69.875 / 2 = 34.9375. The value is the same for every segment.
            sngWeepSlotLocation = (sngUnitWidth - 2.125) / sngCutQty


            ' Every segment's frame piece takes the film lookup color, whatever its orientation.
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strFrameExtColor))

            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Weep Slot Location", sngWeepSlotLocation))
            ' Only the first segment creates the assembly-level instruction. Later segments find
            ' it present and skip it, and every segment computes the same value anyway.
            If oAssembly.Instructions("Weep Slot Location") Is Nothing Then
                AddNewAssembyInstruction(oAssembly, "Weep Slot Location", sngWeepSlotLocation)
            End If

            strDescription = BOM_CreatePartDescription(strextrusion, "", strFrameExtColor, strSeg, False)
            ' Each segment yields exactly one frame piece, so the quantity is 1.
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strFrameExtColor, strExtrusion, strProductSequence, insListSegs, Nothing)


            '---------------------------------------------
            'rail and screen
            'TOP AND SILL ASSEMBLY ONLY 
            '---------------------------------------------

            If strSeg = "Head" Or strSeg = "Sill" Then

                '---------------------------------------------
                'screen and jamb support 
                '---------------------------------------------
                If strSeg = "Head" Then
                    ' Head only. A hinging code not listed below keeps sngCutLen from the head
                    ' frame piece, which is the width less 2.125.
                    strExtrusion = "Sash Support"
                    strPartNumber = "MW072"

                    ' Worked values: width 72 with AF gives 36.438; width 108 with AFFL gives
                    ' 72.875; width 108 with FAFL gives 36.125; width 144 with FAAFL gives 36.875.
                    Select Case strProvia
                        Case "AF", "FA"
                            sngCutLen = (sngUnitWidth / 2) + 0.438
                        Case "AFFL", "FFAR", "AFFR", "FFAL"
                            sngCutLen = ((sngUnitWidth * 2) / 3) + 0.875
                        Case "FAFL", "FAFR"
                            sngCutLen = (sngUnitWidth / 3) + 0.125
                        Case "FAAFL", "FAAFR"
                            sngCutLen = (sngUnitWidth / 4) + 0.875
                    End Select

                    ' Three- and four-wide units get two sash supports, others one.
                    ' sngInstEndCutFrame serves as the quantity here, and the fixed sash clips
                    ' below set it to 3.
                    If boolIs4wide Or boolIs3wide Then
                        sngInstEndCutFrame = 2
                    Else
                        sngInstEndCutFrame = 1
                    End If
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strExtrusion, "", "", strSeg, False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, sngInstEndCutFrame, strFrameExtColor, strExtrusion, strProductSequence, insListSegs, Nothing)

                ElseIf strSeg = "Sill" Then
                    ' Sill only. The screen track is aluminum in the normalised door-sill finish,
                    ' cut to the width less 3.75, for example 68.25 on a 72 wide unit.
                    strExtrusion = "Screen Track"
                    strPartNumber = "MW075"
                    sngCutLen = sngUnitWidth - 3.75
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strDoorSill))
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strExtrusion, "", strDoorSill, strSeg, False)
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, strDescription, 1, strDoorSill, strExtrusion, strProductSequence, insListSegs, Nothing)


                End If

                ' Head and sill each get one weatherpile strip at the frame length, the width less
                ' 2.125.
                strExtrusion = "Weatherpile"
                strPartNumber = "R12381"
                sngCutLen = sngUnitWidth - 2.125
                insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                CreatePartByLookup(oAssembly, "Weather Stripping", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)

                If strSeg = "Sill" Then

                    strExtrusion = "Aluminum Sill"
                    strPartNumber = "MW068"

                    ' Aluminum sill length by panel count. Two-wide is W/2 - 2.719 (72 gives
                    ' 33.281). Three-wide with AFF or FFA in the code is W/3 - 3.1875 (108 gives
                    ' 32.8125); other three-wide codes use 2W/3 - 2.34375 (108 gives 69.65625).
                    ' Four-wide is W/2 - 3.96875 (144 gives 68.03125). With a count of 0 the
                    ' weatherpile length is kept.
                    If sngCutQty = 2 Then
                        sngCutLen = sngUnitWidth / sngCutQty - 2.719
                    ElseIf sngCutQty = 3 Then
                        If strProvia.Contains("AFF") Or strProvia.Contains("FFA") Then
                            sngCutLen = sngUnitWidth / sngCutQty - 3.1875
                        Else
                            sngCutLen = 2 * sngUnitWidth / 3 - 2.34375
                        End If

                    ElseIf sngCutQty = 4 Then

                        sngCutLen = sngUnitWidth / 2 - 3.96875

                    End If

                    ' The door-sill finish goes into the Color instruction and the description,
                    ' while the color argument passed to CreatePartByLookup is empty for both
                    ' aluminum sill parts.
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strDoorSill))
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strextrusion, "", strDoorSill, strSeg, False)
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)

                    strExtrusion = "Aluminum Roller Rail"
                    strPartNumber = "MW074"

                    ' Roller rail length. Three-wide codes containing FAF use 2W/3 - 3.78125 (108
                    ' gives 68.21875). Three-wide AFF/FFA codes and every other count use the
                    ' width less 3 (72 gives 69). A three-wide code matching neither keeps the
                    ' aluminum sill length.
                    If sngCutQty = 3 Then
                        If strProvia.Contains("FAF") Then
                            sngCutLen = 2 * sngUnitWidth / 3 - 3.78125
                        ElseIf strProvia.Contains("FFA") Or strProvia.Contains("AFF") Then
                            sngCutLen = sngUnitWidth - 3
                        End If
                    Else
                        sngCutLen = sngUnitWidth - 3
                    End If

                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strDoorSill))
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strextrusion, "", strDoorSill, strSeg, False)
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)
                    

                End If

            Else
                '-----------------------------------------------
                'JAMBS AND INTERIOR AND EXTERIOR POCKET COVER
                '-----------------------------------------------

                If strSeg = "LeftSide" Or strSeg = "RightSide" Then

                    ' AF, AFFR and FAFR put the exterior pocket cover on the left jamb, and the
                    ' interior cover plus the sash clips on the right. The FA group mirrors this.
                    ' FAAFR/FAAFL put interior covers and clips on both jambs. Any other code,
                    ' such as AFFL or FFAR, gets only the jamb weatherpile.
                    If strProvia = "AF" Or strProvia = "AFFR" Or strProvia = "FAFR" Then

                        If strSeg = "LeftSide" Then
                            strExtrusion = "Exterior Pocket Cover"
                            strPartNumber = "MW073"
                            ' The exterior cover is the height less 2.25 in the Sahara-adjusted
                            ' vinyl color. The interior cover is the height less 2.375 in the
                            ' interior-based color. On an 80 high unit these give 77.75 and
                            ' 77.625.
                            sngCutLen = sngUnitHeight - 2.25
                            strPlyCutInstr = strVinColor

                        ElseIf strSeg = "RightSide" Then
                            strExtrusion = "Interior Pocket Cover"
                            strPartNumber = "MW073"
                            sngCutLen = sngUnitHeight - 2.375
                            strPlyCutInstr = strExtPocketCoverColor
                        End If
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strPlyCutInstr))

                        strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strPlyCutInstr, strExtrusion, strProductSequence, insListSegs, Nothing)

                        ' Three clips, each 1.5 long and always Cloud, go on the same jamb as the
                        ' interior pocket cover.
                        If strSeg = "RightSide" Then
                            strExtrusion = "Fixed Sash Clip"
                            strPartNumber = "MW076"
                            sngCutLen = 1.5
                            sngInstEndCutFrame = 3

                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Cloud"))

                            strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, sngInstEndCutFrame, "Cloud", strExtrusion, strProductSequence, insListSegs, Nothing)

                        End If

                    ElseIf strProvia = "FA" Or strProvia = "FFAL" Or strProvia = "FAFL" Then


                        ' Mirror of the group above: the exterior cover goes on the right jamb,
                        ' and the interior cover and clips go on the left.
                        If strSeg = "RightSide" Then
                            strExtrusion = "Exterior Pocket Cover"
                            strPartNumber = "MW073"
                            sngCutLen = sngUnitHeight - 2.25
                            strPlyCutInstr = strVinColor

                        ElseIf strSeg = "LeftSide" Then
                            strExtrusion = "Interior Pocket Cover"
                            strPartNumber = "MW073"
                            sngCutLen = sngUnitHeight - 2.375
                            strPlyCutInstr = strExtPocketCoverColor
                        End If
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strPlyCutInstr))
                        strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strPlyCutInstr, strExtrusion, strProductSequence, insListSegs, Nothing)

                        If strSeg = "LeftSide" Then
                            strExtrusion = "Fixed Sash Clip"
                            strPartNumber = "MW076"
                            sngCutLen = 1.5
                            sngInstEndCutFrame = 3
                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Cloud"))

                            strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, sngInstEndCutFrame, "Cloud", strExtrusion, strProductSequence, insListSegs, Nothing)
                        End If


                    ElseIf strProvia = "FAAFR" Or strProvia = "FAAFL" Then

                        ' Both jambs take an interior cover and three clips, so a frame with both
                        ' jambs ends up with two covers and six clips.
                        If strSeg = "RightSide" Then
                            strExtrusion = "Interior Pocket Cover"
                            strPartNumber = "MW073"
                            sngCutLen = sngUnitHeight - 2.375
                            strPlyCutInstr = strExtPocketCoverColor

                        ElseIf strSeg = "LeftSide" Then
                            strExtrusion = "Interior Pocket Cover"
                            strPartNumber = "MW073"
                            sngCutLen = sngUnitHeight - 2.375
                            strPlyCutInstr = strExtPocketCoverColor

                        End If
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                        insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strPlyCutInstr))
                        strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strPlyCutInstr, strExtrusion, strProductSequence, insListSegs, Nothing)

                        If strSeg = "LeftSide" Or strSeg = "RightSide" Then
                            strExtrusion = "Fixed Sash Clip"
                            strPartNumber = "MW076"
                            sngCutLen = 1.5
                            sngInstEndCutFrame = 3
                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Cloud"))
                            strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, sngInstEndCutFrame, "Cloud", strExtrusion, strProductSequence, insListSegs, Nothing)
                        End If

                    End If

                    'WeatherPile (two strips on the jambs)

                    strExtrusion = "Weatherpile"
                    ' One full-height strip per jamb, the same weatherpile part as the H-mullion
                    ' .18 strips.
                    strPartNumber = "R10762"
                    sngCutLen = sngUnitHeight

                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strextrusion, "", "", strSeg, False)
                    CreatePartByLookup(oAssembly, "Weather Stripping", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)

                End If

            End If

        Next
        '***************************************************************************
        '--------------------------
        '5/16 rebar at H-mullion between Keeper Strike and sash ledge
        '--------------------------
        If boolIs3wide Then
            ' The flat bar needs a three-wide unit, a performance value without Impact, and a
            ' height of at least 95.5.
            If Not strPerformance.Contains("Impact") Then
                'only add for performance seals that have J-H Mullions.
                'scenarios...300, 308, 6016, 6020
                'and only at the 3rd wides
                'Recalculate length because front H-Mullions is always cut to Call Height regardless of head height.
                'The height of the body of Rebar is determined to calculate length.  Rebar is CLI height - Height of Astragal.
                'Because all the corner types are not the same height it must be figured on a door by door basis.
                If sngUnitHeight >= 95.5 Then
                    strExtrusion = "H-Mullion Reinforcement Flat Bar"
                    strPartNumber = "MW056"
                    'Corner types: AF, AFFR, FAFR   TheCorner Height is AFF Height
                    If boolIs3wide Then
                        ' AFFR/FFAL give the height less 7.719 (96 gives 88.281), and FAFL/FAFR
                        ' give the height less 4.875 (96 gives 91.125). Any other code keeps
                        ' whatever length the previous part set.
                        If strProvia = "AFFR" Or strProvia = "FFAL" Then
                            sngCutLen = sngUnitHeight - 7.719
                        ElseIf strProvia = "FAFL" Or strProvia = "FAFR" Then
                            sngCutLen = sngUnitHeight - 4.875
                        End If
                    ElseIf boolIs4wide Then
                        sngCutLen = sngUnitHeight - 8.8125
                    End If
                    insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
                    strDescription = BOM_CreatePartDescription(strextrusion, "", "", "", False)
                    CreatePartByLookup(oAssembly, "Rebar", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)
                End If
            End If

            'Cut List

            '------------------------------------------------------------------------

            '-Hmullion Part-
            '

            '-----------------------------------------------------------------------


            strExtrusion = "H-Mullion"
            ' The mullion is the height less 3.875, for example 76.125 on an 80 high unit. It
            ' travels with two CNC program instructions chosen below.
            strPartNumber = "MW067"
            sngCutLen = sngUnitHeight - 3.875
            Dim sillInstruction As String = ""
            Dim varDoorHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
            ' FAFR/FAFL pick the keeper program from the door-hardware answer, with Dual tested
            ' before 3 Point. If neither matches, CNC Program 1 is sent empty. Every other
            ' three-wide code gets the no-keeper program.
            If strProvia = "FAFR" Or strProvia = "FAFL" Then
                If varDoorHardware.Contains("Dual") Then
                    sillInstruction = "Astragal 3 Wide Sill - 2pt Keeper"
                ElseIf varDoorHardware.Contains("3 Point") Then
                    sillInstruction = "Astragal 3 Wide Sill - 3pt Keeper"
                End If
            Else
                sillInstruction = "Astragal Sill - No Keeper"
            End If

            ' Colored with the frame film lookup, like the frame pieces.
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strFrameExtColor))
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))

            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("CNC Program 1", sillInstruction))
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("CNC Program 2", "Astragal Head"))

            strDescription = BOM_CreatePartDescription(strextrusion, "", strFrameExtColor, "", False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strFrameExtColor, strExtrusion, strProductSequence, insListSegs, Nothing)

            '------------------------------------------------------------------------
            '
            'metal H-Mullion header and sill reinforcement
            '
            '------------------------------------------------------------------------

            strExtrusion = "H-Mullion Reinforcement"
            strPartNumber = "MW057"
            '
            'corner types: A AF, AFFR, FAFR   Corner Height is AFF Height
            '
            If boolIs3wide Then
                ' Every listed code gives the height less 7.875 (96 gives 88.125). Other
                ' three-wide codes keep the H-mullion length set above.
                If strProvia = "AFFR" Or strProvia = "FFAL" Then
                    sngCutLen = sngUnitHeight - 7.875
                ElseIf strProvia = "FAFL" Or strProvia = "FAFR" Then
                    sngCutLen = sngUnitHeight - 7.875
                End If
            ElseIf boolIs4wide Then
                sngCutLen = sngUnitHeight - 7.875
            End If
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            strDescription = BOM_CreatePartDescription(strextrusion, "", "", "", False)
            CreatePartByLookup(oAssembly, "Rebar", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)
            '
            'weatherstripping for H-Mullion between 3 wide sash
            '
            strExtrusion = "H-Mullion .18 Weatherpile"
            ' Two strips each of the .18 and .23 weatherpile, both at the mullion length of the
            ' height less 3.875.
            strPartNumber = "R10762"
            sngCutLen = sngUnitHeight - 3.875
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            strDescription = BOM_CreatePartDescription(strextrusion, "", "", "", False)
            CreatePartByLookup(oAssembly, "Weather Stripping", strPartNumber, strPartNumber, strDescription, 2, "", strExtrusion, strProductSequence, insListSegs, Nothing)
            strExtrusion = "H-Mullion .23 Weatherpile"
            strPartNumber = "R10783" ' WAS C0116 '
            sngCutLen = sngUnitHeight - 3.875
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            strDescription = BOM_CreatePartDescription(strextrusion, "", "", "", False)
            CreatePartByLookup(oAssembly, "Weather Stripping", strPartNumber, strPartNumber, strDescription, 2, "", strExtrusion, strProductSequence, insListSegs, Nothing)
        End If
        '
        'screen post
        '
        '
        If boolIs3wide And (strProvia = "FAFR" Or strProvia = "FAFL") Then
            ' The post is the height less 2.78125, colored with the pocket-cover color that skips
            ' the Sahara substitution. The clip is the height less 5.1875. On an 80 high unit
            ' these give 77.21875 and 74.8125.
            strExtrusion = "Screen Post"
            strPartNumber = "MW071"
            sngCutLen = sngUnitHeight - 2.78125

            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Color", strIntPocketCoverColor))
            strDescription = BOM_CreatePartDescription(strextrusion, "", strIntPocketCoverColor, "", False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", strPartNumber, strPartNumber, strDescription, 1, strIntPocketCoverColor, strExtrusion, strProductSequence, insListSegs, Nothing)

            strExtrusion = "Screen Post Clip"
            strPartNumber = "MW127"
            sngCutLen = sngUnitHeight - 5.1875

            insListSegs.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", sngCutLen))
            strDescription = BOM_CreatePartDescription(strextrusion, "", "", "", False)
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", strPartNumber, strPartNumber, strDescription, 1, "", strExtrusion, strProductSequence, insListSegs, Nothing)
        End If

        'Pull the frame cut parts into a new BOM

        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        '30100 - Pull frame Cut Parts BOM group and astragal into a new BOM group where the frame cut parts go into a"Frame Cut Part" sub assembly.
        insRemoveAssembly = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Regrouping runs only for these two unit types; other types leave the parts as created. A
        ' single RemoveAssembly instruction object is attached to every part that is moved, and
        ' the original part stays in its list.
        If strUnitType = "Complete Unit" Or strUnitType = "Frame Only" Then
            Dim newFrameBOM As New MultilevelBom("Frame Cut Parts", 1)
            Dim bomCurrent As MultilevelBomPart
            Dim newBOMPart As MultilevelBomPart

            ' First pass: each part whose description contains neither Frame nor Mullion is copied
            ' into Frame Cut Parts. The original is flagged with RemoveAssembly and the copy with
            ' BOM_AddAssemblyForPart.
            For Each bomCurrent In oAssembly.Parts
                If Not (bomCurrent.Description.Contains("Frame") OrElse bomCurrent.Description.Contains("Mullion")) Then
                    newBOMPart = New MultilevelBomPart
                    newBOMPart = CopyBOMParts(newBOMPart, bomCurrent)
                    newFrameBOM.Parts.Add(newBOMPart)
                    bomCurrent.Instructions.Add(insRemoveAssembly)
                    newBOMPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next

            ' The group is attached only if it received parts. It copies the parent's Is Subunit
            ' Included value when the parent has one.
            If newFrameBOM.Parts.Count > 0 Then
                oAssembly.Add(newFrameBOM)
                If oAssembly.Instructions("Is Subunit Included") IsNot Nothing Then
                    AddNewAssembyInstruction(newFrameBOM, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If

            'Pull Astragal, Reinforement, and Rebar Parts into separate BOMs
            Dim newAstragalBOM As New MultilevelBom("Astragal", 1)
            Dim bomAstragalCurrent As MultilevelBomPart
            Dim newBOMPartAstragal As MultilevelBomPart


            ' Second pass: parts mentioning Mullion but not Frame. The first pass skipped every
            ' Mullion part, so no part lands in both groups, and parts mentioning Frame go to
            ' neither.
            For Each bomAstragalCurrent In oAssembly.Parts
                If Not (bomAstragalCurrent.Description.Contains("Frame")) AndAlso bomAstragalCurrent.Description.Contains("Mullion") Then
                    newBOMPartAstragal = New MultilevelBomPart
                    newBOMPartAstragal = CopyBOMParts(newBOMPartAstragal, bomAstragalCurrent)
                    newAstragalBOM.Parts.Add(newBOMPartAstragal)
                    bomAstragalCurrent.Instructions.Add(insRemoveAssembly)
                    newBOMPartAstragal.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' Attached beside Frame Cut Parts only when non-empty, without copying Is Subunit
            ' Included.
            If newAstragalBOM.Parts.Count > 0 Then
                oAssembly.Add(newAstragalBOM)
            End If


            Dim newRebarBOM As New MultilevelBom("Rebar", 1)
            Dim bomRebarCurrent As MultilevelBomPart
            Dim newBOMPartRebar As MultilevelBomPart

            ' Third pass walks the copies in Frame Cut Parts rather than oAssembly, so rebar and
            ' reinforcement end up nested inside the frame group. Matching copies are flagged for
            ' removal there. If the frame group received nothing, there is nothing to walk.
            For Each bomRebarCurrent In newFrameBOM.Parts
                If bomRebarCurrent.Description.Contains("Rebar") Or bomRebarCurrent.Description.Contains("Reinforcement") Then
                    newBOMPartRebar = New MultilevelBomPart
                    newBOMPartRebar = CopyBOMParts(newBOMPartRebar, bomRebarCurrent)
                    newRebarBOM.Parts.Add(newBOMPartRebar)
                    bomRebarCurrent.Instructions.Add(insRemoveAssembly)
                End If
            Next

            ' Added under Frame Cut Parts only when at least one part matched.
            If newRebarBOM.Parts.Count > 0 Then
                newFrameBOM.Add(newRebarBOM)
            End If
        End If

        'Reorder Parts
        oAssembly.Parts.Sort()

    End Sub
    '***************************END FORGENT***************************
End Class
