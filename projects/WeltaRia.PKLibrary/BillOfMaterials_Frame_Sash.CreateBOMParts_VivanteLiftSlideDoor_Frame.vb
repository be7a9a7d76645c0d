' Builds the frame part list for a lift-and-slide door unit, and separately works out a nominal
' panel width from a slab. The BOM routine first reads the unit's configuration answers and
' reduces the operation string to an operating-panel count. It then walks every frame segment in
' rotated order. Each jamb side or head gets profile parts picked by that count, plus an interior
' stop and, for most hingings, a weatherstrip; a lift-and-slide sill instead gets a set of sill
' parts when the door sill answer is bronze. Each part is added through CSSharedFunctions after a
' settings object is built for it, and the assembly's parts are sorted at the end. The width
' function climbs to the top-level window and shifts the slab width by small fixed amounts chosen
' from sidelite operation, swing, a looked-up attribute and panel count.
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Math
Imports ZALDETIA.VisualBasic6
Imports ZALDETIA.Logging
Imports WeltaRia
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Vivante Lift and Slide Door Frame BOM"

    ''' <summary>
    ''' Adds parts straight into oAssembly.Parts and returns nothing; oSegs must hold the frame's
    ''' segments in a form RotateCompSegments accepts.
    ''' </summary>
    Private Sub CreateBOMParts_VivanteLiftSlideDoor_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
        ' Only used to pass the product's first window, Windows(0), to every CreatePart call
        ' below.
        Dim oProduct As VSACommon = oWindow.ParentCommon

        '' Return the number of panels.
        Dim iNumberOfPanels As Single
        ' The panel count stays 0 when there is no parent windowset or the layout question is
        ' missing; it is a Single because it comes from CurrentFloatValue.
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            iNumberOfPanels = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'Panel Options
        Dim sWindowSettingHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' The pocket answer decides the left and right pocket detail, and the stacking answer is
        ' used only when every panel slides.
        Dim sPocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True)
        Dim sWindowSettingStacking As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stacking Direction", True)
        Dim sOperation As String = ""
        Dim dOperc As Integer = 0

        ' With "Specify Other", the ten per-sash answers are joined in sash order; for example,
        ' "S" and "L" for the first two sashes with the rest blank give "SL".
        If sWindowSettingHinging = "Specify Other" Then
            Dim Panel1Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "1st Sash Operation", True)
            Dim Panel2Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "2nd Sash Operation", True)
            Dim Panel3Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "3rd Sash Operation", True)
            Dim Panel4Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "4th Sash Operation", True)
            Dim Panel5Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "5th Sash Operation", True)
            Dim Panel6Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "6th Sash Operation", True)
            Dim Panel7Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "7th Sash Operation", True)
            Dim Panel8Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "8th Sash Operation", True)
            Dim Panel9Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "9th Sash Operation", True)
            Dim Panel10Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "10th Sash Operation", True)

            sOperation = Panel1Operation & Panel2Operation & Panel3Operation & Panel4Operation & Panel5Operation & Panel6Operation & Panel7Operation & Panel8Operation & Panel9Operation & Panel10Operation
        Else
            ' Otherwise the hinging answer itself is treated as the per-panel operation code
            ' string.
            sOperation = sWindowSettingHinging
        End If

        Dim lft As Integer = 0
        Dim rht As Integer = 0
        Dim sld As Integer = 0

        Dim ch As Char

        ' Counts left, right and sliding letters; the match is case-sensitive and any other
        ' character is ignored.
        For Each ch In sOperation
            If ch = "L" Then
                lft += 1
            ElseIf ch = "R" Then
                rht += 1
            ElseIf ch = "S" Then
                sld += 1
            End If
        Next

        ' A leading S followed by L counts that L a second time; "SL" ends with lft = 2 and sld =
        ' 1. Mid is 1-based, so on a one-character string it returns an empty string and adds
        ' nothing.
        If sOperation.StartsWith("S") Then
            If Mid(sOperation, 2, 1) = "L" Then
                lft += 1
            End If
        End If

        ' The L > 1 guard keeps Mid from being called with start position 0, which would throw for
        ' a one-character string such as "S".
        If sOperation.EndsWith("S") Then
            Dim L As Integer = Len(sOperation)
            If L > 1 AndAlso Mid(sOperation, L - 1, 1) = "R" Then
                rht += 1
            End If
        End If

        ' When every panel slides, the count comes from stacking: either ISV direction uses the
        ' panel count, and "Stack to Center" uses (n - 1) / 2 + 1 passed through CInt's
        ' round-half-to-even. So n = 4 gives CInt(2.5) = 2 and n = 5 gives 3. Any other stacking
        ' answer leaves dOperc at 0.
        If sld = iNumberOfPanels Then
            If sWindowSettingStacking = "Stack Left to Right - ISV" Or sWindowSettingStacking = "Stack Right to Left - ISV" Then
                dOperc = CInt(iNumberOfPanels)
            ElseIf sWindowSettingStacking = "Stack to Center" Then
                dOperc = CInt((iNumberOfPanels - 1) / 2 + 1)
            End If
        ElseIf lft + rht > 0 Then
            ' Otherwise the larger of the left and right counts wins, and a tie takes lft. For
            ' example, "SLRS" counts L = 1, R = 1, S = 2, then gains one L from the start rule and
            ' one R from the end rule, giving 2 and 2, so dOperc = 2.
            If lft > rht Then
                dOperc = lft
            ElseIf rht > lft Then
                dOperc = rht
            ElseIf lft = rht Then
                dOperc = lft
            End If
        End If

        ' Decides below whether the sill segment gets jamb-style parts or the separate sill part
        ' set.
        Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(oWindow)

        ' A single list is created once before the loop. Every Add below appends to this same
        ' list, and it is handed to every CreatePart call.
        Dim oInstructionList As New CommonLibrary.MultilevelBomInstructionList
        Dim sSequenceCode As String
        sSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' Must run before the next lines, because they read the species and finish instructions it
        ' places on oAssembly.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        Dim sFrameSpeciesNew As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim sInteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        ' These interior and exterior frame colors feed the Color instructions of the jamb, stop
        ' and sill cover parts.
        Dim sInteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish
        Dim sExteriorColor1 As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).ColorFinish
        ' The loop walks this rotated order; reassigning the ByVal parameter changes only the
        ' local array reference, not the caller's.
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

        '' Init some variables.
        Dim sPartName As String = ""
        ' These are declared outside the loop, so part numbers and names carry over between
        ' segments unless a branch assigns them again.
        Dim sBomName As String = ""
        Dim sPartNo As String = ""
        Dim sBomNumber As String = ""
        Dim sPartNumber As String = ""
        Dim sPartOrientation As String = ""
        Dim oCompSettings As CompSettings = Nothing
        Dim dScalarValue As Single = 0
        Dim iLenPart As Single = 0

        ' Handles one frame segment per pass, adding all of that segment's parts before moving to
        ' the next.
        For i As Integer = 0 To oSegs.Length - 1
            '' Examine the ith component segment.
            Dim oCurrentSegment As CompSegment = oSegs(i)
            Dim sCurrentOrientation As String = oCurrentSegment.Orientation.ToString                    ' What leg are we looking at currently?
            ' The previous index wraps from the first segment to the last; with four segments, i =
            ' 0 looks back at index 3.
            Dim iPreviousIndex As Integer = i - 1                                                       ' Grab the previous segment.
            If iPreviousIndex < 0 Then                                                                   ' This handles the 0th segment.
                iPreviousIndex = oSegs.Length - 1                                                         ' Essentially a wrap-around.
            End If
            Dim oPreviousSegment As CompSegment = oSegs(iPreviousIndex)
            Dim sPreviousOrientation As String = oPreviousSegment.Orientation.ToString              ' What direction did the previous leg exit to.

            ' The next index wraps from the last segment to the first; with four segments, i = 3
            ' looks ahead to index 0.
            Dim iNextIndex As Integer = i + 1                                                       ' Grab the next segment.
            If iNextIndex > oSegs.Length - 1 Then                                                    ' This handles the nth segment.
                iNextIndex = 0                                                                            ' Essetially a wrap-around.
            End If
            Dim oNextSegment As CompSegment = oSegs(iNextIndex)
            Dim sNextOrientation As String = oNextSegment.Orientation.ToString                      ' Which way is this current leg exiting into.

            Dim txtProfileCutYOffset As Single = 0
            Dim txtProfileCutZOffset As Single = 0
            Dim txtCopeCutYOffset As Single = 0
            Dim txtCopeCutZOffset As Single = 0
            Dim txtMiterCutYOffset As Single = 0
            Dim txtMiterCutZOffset As Single = 0
            Dim txtLineCutYOffset As Single = 0
            Dim txtLineCutZOffset As Single = 0
            Dim txtSectionCutYOffset As Single = 0
            Dim txtSectionCutZOffset As Single = 0
            Dim txtCutLengthOffsetTSP As Single = 0

            ' Every segment takes this jamb, stop and weatherstrip path except the sill of a
            ' lift-and-slide unit, which goes to the Else branch.
            If Not (bIsLiftandSlide = True And sCurrentOrientation = "Sill") Then
                sPartName = "Jamb"
                ' One piece by default; operating counts 3 and 4 split the profile into an
                ' exterior and an interior piece.
                Dim numberofparts As Integer = 1
                ' The returned description is compared literally below against "Jamb Left Side",
                ' "Jamb Head" and "Jamb Right Side".
                sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)

                Dim sPocketDetailLeft As String = "Standard"
                Dim sPocketDetailRight As String = "Standard"

                ' "Pocket on Both Sides" matches both tests, so both sides are marked as pockets.
                If sPocket = "Pocket on Left - ISV" Or sPocket = "Pocket on Both Sides" Then
                    sPocketDetailLeft = "Pocket"
                End If
                If sPocket = "Pocket on Right - ISV" Or sPocket = "Pocket on Both Sides" Then
                    sPocketDetailRight = "Pocket"
                End If

                ' Only dOperc values 1 to 4 assign a part number here, and the Standard and Pocket
                ' branches give identical numbers.
                If sPartOrientation = "Jamb Left Side" Then

                    If sPocketDetailLeft = "Standard" Then
                        If dOperc = 1 Then
                            sPartNo = "7259"
                        ElseIf dOperc = 2 Then
                            sPartNo = "7257"
                        ElseIf dOperc = 3 Then
                            sPartNo = "7231"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7236"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        ElseIf dOperc = 4 Then
                            sPartNo = "7240"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7237"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        End If
                    ElseIf sPocketDetailLeft = "Pocket" Then

                        If dOperc = 1 Then
                            sPartNo = "7259"
                        ElseIf dOperc = 2 Then
                            sPartNo = "7257"
                        ElseIf dOperc = 3 Then
                            sPartNo = "7231"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7236"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        ElseIf dOperc = 4 Then
                            sPartNo = "7240"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7237"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        End If
                    End If
                ElseIf sPartOrientation = "Jamb Head" Then

                    ' The head uses its own part numbers but follows the same one-piece versus
                    ' two-piece split as the sides.
                    If dOperc = 1 Then
                        sPartNo = "7247"
                    ElseIf dOperc = 2 Then
                        sPartNo = "7258"
                    ElseIf dOperc = 3 Then
                        sPartNo = "7249"
                        sPartName = "Jamb Exterior"
                        sBomNumber = "7248"
                        sBomName = "Jamb Interior"
                        numberofparts = 2

                    ElseIf dOperc = 4 Then
                        sPartNo = "7251"
                        sPartName = "Jamb Exterior"
                        sBomNumber = "7250"
                        sBomName = "Jamb Interior"
                        numberofparts = 2

                    End If

                ElseIf sPartOrientation = "Jamb Right Side" Then

                    ' As on the left side, Standard and Pocket take the same part numbers.
                    If sPocketDetailRight = "Standard" Or sPocketDetailRight = "Pocket" Then
                        If dOperc = 1 Then
                            sPartNo = "7259"
                        ElseIf dOperc = 2 Then
                            sPartNo = "7257"
                        ElseIf dOperc = 3 Then
                            sPartNo = "7231"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7236"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        ElseIf dOperc = 4 Then
                            sPartNo = "7240"
                            sPartName = "Jamb Exterior"
                            sBomNumber = "7237"
                            sBomName = "Jamb Interior"
                            numberofparts = 2

                        End If
                    End If

                End If

                ' sPocketDetail joins the two frame colors with a slash; an interior color "A" and
                ' exterior "B" give "A/B", which becomes the jamb's Color instruction.
                Dim sInteriorDetail As String = sInteriorColor
                Dim sExteriorDetail As String = sExteriorColor1
                Dim sPocketDetail As String = sInteriorColor
                sPocketDetail += "/" & sExteriorColor1
                sExteriorDetail = sExteriorColor1

                '''adding part instructions
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sPocketDetail))

                ' Builds the settings for the jamb profile, which the CreatePart calls below
                ' receive; the numeric arguments are cut offsets and the "SD" entries are codes
                ' passed through as given.
                Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, -0.75, -1.75, 0,
                                                                    -1.75, "", "", "", "SD", "SD", "SD",
                                                                    "SD", "SD", "SD", "SD", "SD", "SD",
                                                                    "SD", "", oCompSettings)


                ' numberofparts is only ever 1 or 2. In the two-piece case, the exterior piece
                ' (sPartNo, sPartName) and the interior piece (sBomNumber, sBomName) are both
                ' created on the same segment with the same settings.
                Select Case numberofparts
                    Case 1
                        Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "Wood Part", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                    Case 2
                        Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "Wood Part", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                        Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sBomNumber, "Wood Part", sBomName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                End Select


                'Vista interior stop
                '-----------------------------------------------------------------------------------------------------------------
                sPartName = "Interior Stop"
                ' The interior stop is created with an empty part number; its description carries
                ' the interior species instead.
                sPartNo = ""
                Dim dStopMiterCutYOffset As Single = 0
                Dim dStopMiterCutZOffset As Single = -2.0625
                Dim dStopLineCutZOffset As Single = -1.765625
                sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sInteriorSpecies, "", sCurrentOrientation, False)

                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sInteriorColor))

                ' Settings are rebuilt with the stop's own line and miter offsets before the stop
                ' part is created.
                Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, dStopLineCutZOffset, dStopMiterCutYOffset, dStopMiterCutZOffset, dStopMiterCutYOffset, "", "", "", "", "", "",
                                                                    "", "", "", "", "", "", "", "", oCompSettings)

                Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "Wood Part", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                '---------------------------------------------------------------------------------------------------------------
                If sWindowSettingHinging <> "S" And sWindowSettingHinging <> "SS" Then
                    sPartNo = "B5068"
                    sPartName = "Interior Frame Weatherstrip"
                    ' The orientation strings are the segment enum names. Every side shares part
                    ' B5068 and only the name differs; "Sill" is reached here only on units that
                    ' are not lift-and-slide.
                    If sCurrentOrientation = "Head" Then
                        sPartName = "Head Interior Frame Weatherstrip"
                    ElseIf sCurrentOrientation = "Sill" Then
                        sPartName = "Sill Interior Frame Weatherstrip"
                    ElseIf sCurrentOrientation = "LeftSide" Then
                        sPartName = "Left Interior Frame Weatherstrip"
                    ElseIf sCurrentOrientation = "RightSide" Then
                        sPartName = "Right Interior Frame Weatherstrip"
                    End If
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip"))
                    ' The weatherstrip uses the same offset in all four numeric positions that
                    ' vary between parts.
                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, -2.21875, -2.21875, _
                                                                        -2.21875, -2.21875, "", "", "", "", "", _
                                                                        "", "", "", "", "", "", "", _
                                                                        "", "", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "Weatherstrip", sPartName, 0, oCompSettings, _
                                                                   oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, _
                                                                   oInstructionList)
                End If
            Else
                'Sill Bronze Extrusions
                Dim sSillTrim As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

                ' Only the "Bronze" answer produces sill parts; any other answer leaves the
                ' lift-and-slide sill segment with no parts from this routine.
                If sSillTrim = "Bronze" Then
                    ' Five sill parts follow in order, each tagged with "Sill" as its parent
                    ' assembly and each built with "SL" setting codes.
                    sPartNo = "7211"
                    sPartName = "Interior Sill Cover"
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)

                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sInteriorColor))

                    ' All offsets are zero for the sill cover, so the part follows the segment
                    ' without extra offset.
                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "Wood Part", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)

                    ' The extrusion numbers go through sPartNumber and the others through sPartNo;
                    ' either way the value lands in CreatePart's part-number argument.
                    sPartNumber = "6865000"
                    sPartName = "Fiberglass Sill Base Extrusion"
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))

                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNumber, "Fiberglass Extrusion", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                    '-----------------------------------------------------------------------------------------------------------------
                    sPartNo = "PE021"
                    sPartName = "Brake Formed Exterior Bronze Sill Cover"
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)

                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))

                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNo, "In House Bronze Part", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)

                    sPartNumber = "6850064"
                    sPartName = "Bronze Sill Cover"
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)

                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))

                    ' Among the sill parts, only this one and the drip pass nonzero offsets: -1.75
                    ' here and -2.0625 for the drip.
                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.75, 0, -1.75, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNumber, "Bronze Extrusion", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)

                    sPartNumber = "6850063"
                    sPartName = "Bronze Sill Drip"
                    sPartOrientation = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sCurrentOrientation, False)

                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))

                    Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -2.0625, 0, -2.0625, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "SL", "", "SL", oCompSettings)
                    Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartOrientation, sPartNumber, "Bronze Extrusion", sPartName, 0, oCompSettings, oProduct.Windows(0), oAssembly, oSegs, oCurrentSegment, oInstructionList)
                End If
            End If
        Next

        ' Sorts the collected parts once, after every segment has added its pieces.
        oAssembly.Parts.Sort()
    End Sub

    ''' <summary>
    ''' Returns the slab's width adjusted by a small offset, judged from the top-level unit's
    ''' answers rather than the slab's own.
    ''' </summary>
    Private Function GetVistaLuxeNominalPanelWidthFromSlab(ByVal oSlab As AWindow) As Single
        Dim dNominalPanelWidthSlab As Single = oSlab.Width
        ' Climbs ParentWindow links to the top-level window, so every question below is read from
        ' it.
        Dim oLiteHoldingWindow As ParadigmPlus.Window = oSlab
        While Not oLiteHoldingWindow.ParentWindow Is Nothing
            oLiteHoldingWindow = oLiteHoldingWindow.ParentWindow
        End While

        Dim sWindowSettingHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oLiteHoldingWindow, "Unit", "Hinging", True)
        Dim sSashOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oLiteHoldingWindow, "Unit", "Operation", True)
        Dim sSidelite_Operation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oLiteHoldingWindow, "Unit", "Sidelite Operation", True)
        Dim sHingeCode As String
        Dim iNumberOfPanels As Single
        Dim bIsComplementaryProduct As Boolean = CSSharedFunctions.CC_IsComplementaryProducts(oLiteHoldingWindow)
        Dim sInOrOutSwing As String

        '' Return the number of panels.
        iNumberOfPanels = 0
        ' As in the BOM routine, the panel count stays 0 when there is no windowset or the layout
        ' question is missing.
        If Not oLiteHoldingWindow.ParentWindowset Is Nothing AndAlso Not oLiteHoldingWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            iNumberOfPanels = oLiteHoldingWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        ' An inswing unit with a fixed direct-set sidelite is looked up as outswing.
        If sSashOperation = "Inswing" And sSidelite_Operation = "Fixed - Direct Set" Then
            sSashOperation = "Outswing"
        End If

        ' Venting sidelites append a hinge side to the code; hinging "SL" with "Venting - Hinge
        ' Left" becomes "SL-L".
        sHingeCode = sWindowSettingHinging

        Select Case sSidelite_Operation
            Case "Venting - Hinge Left"
                sHingeCode = sHingeCode & "-L"
            Case "Venting - Hinge Right"
                sHingeCode = sHingeCode & "-R"
        End Select

        ' The looked-up value is keyed by the hinge code, the slab's sub-unit name and the
        ' operation, and it is only compared against "S" below.
        sInOrOutSwing = CommonConstants.PK_LookupAttribute(oLiteHoldingWindow, "202", sHingeCode, oSlab.SubUnitName, sSashOperation)

        ' The fixed direct-set test comes first, so such slabs always lose 0.25 even though the
        ' operation was switched to outswing above; a width of 36 gives 35.75.
        If sSidelite_Operation = "Fixed - Direct Set" Then
            dNominalPanelWidthSlab = dNominalPanelWidthSlab - 0.25
        ElseIf sSashOperation = "Inswing" And sInOrOutSwing <> "S" Then
            ' For complementary products, two panels add 0.1875 (36 becomes 36.1875), and any
            ' other count, including 0, adds 0.125; other inswing products add 0.0625.
            If bIsComplementaryProduct Then
                If iNumberOfPanels = 2 Then
                    dNominalPanelWidthSlab = dNominalPanelWidthSlab + 0.1875
                Else
                    dNominalPanelWidthSlab = dNominalPanelWidthSlab + 0.125
                End If
            Else
                dNominalPanelWidthSlab = dNominalPanelWidthSlab + 0.0625
            End If
        ElseIf sSashOperation = "Outswing" And sInOrOutSwing = "S" Then
            dNominalPanelWidthSlab = dNominalPanelWidthSlab + 0.0625
        ElseIf sSashOperation = "Outswing" Then
            dNominalPanelWidthSlab = dNominalPanelWidthSlab + 0
        End If

        Return dNominalPanelWidthSlab
    End Function

#End Region

End Class
