' Builds the bill-of-materials parts for the frame of one direct-set casement/awning unit and adds
' them to the given multilevel assembly. It first turns the unit's answers into local flags and
' values: glass, frame style, stop profile, hinging, bar profile, colors and astragal mulls. It
' then rotates the segments and walks each one, adding a sub-frame extrusion, optional exterior
' nosing, a filler block, then either operator covers and sash fillers or a Part B stop, then the
' Part A interior stop and its holder, and at the sill a modified threshold or the separate sill
' routine. Every part follows the same two steps: CreatePartGeoBOM_GetCompSettings fills a
' CompSettings with widths, offsets and end codes, then CreatePartGeoBOM_CreatePart adds the part
' using those settings and the shared instruction list. Barb and clip quantities are summed across
' segments and become lookup parts after the loop, followed by core instructions and a sort of the
' assembly parts.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.Comp
Imports WeltaRia.ParadigmPlusErrorCode
Imports TormeVex.VersionSensitiveValue
Imports TormeVex.LogFunctions
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAWrapping
Imports WeltaRia.VSALinearFeet
Imports TormeVex.ExtrusionTypes
Imports WeltaRia.CompSection
Imports System
Imports System.Data.OleDb
Imports WeltaRia.Window
Imports TormeVex.MultilevelBomFunctions
Imports TormeVex.CutList
Imports TormeVex.BomFile
Imports Microsoft.VisualBasic
Imports WeltaRia.PKLibrary.BillOfMaterials_Frame_Sash.TimberBeadStyles
Imports TormeVex


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " VistaLuxe - Casement Awning Direct Set Structure "


#Region " VistaLuxe Casement Awning Direct Set Frame BOM Functions "

    ''' <summary>
    ''' Create the BOM parts for VistaLuxe CasementDire Frame
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <param name="oAssembly"></param>
    ''' <param name="oSegs"></param>
    ''' <remarks></remarks>
    Private Sub CreateBOMParts_VistaLuxeCasementAwningDirectSet_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)

        ' oCommon supplies the first window, oCommon.Windows(0), which several parts below are
        ' created against instead of oWindow.
        Dim oCommon As VSACommon = oWindow.ParentCommon
        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        ' This mull casing info is used only at the sill, to decide the threshold's notch offsets
        ' next to stationary mulls.
        Dim interiorMullInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(smg)

        'get the part offset needed for vistaluxe units
        Dim dVLxPartOffset As Single = -CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oCommon, oWindow)

        Dim sGlass As String
        ' The glass thickness answer and the glass answer below together decide bTGUnit.
        sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness")
        Dim sGlassAddition As String
        sGlassAddition = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass")


        Dim bTGUnit As Boolean = False

        ' Triple glazing is detected either when the thickness answer is exactly "Triple Glazed"
        ' or when the glass answer contains "Triple". The flag later selects the filler block,
        ' operator cover, sash filler and stop parts.
        If sGlass = "Triple Glazed" Or sGlassAddition.Contains("Triple") Then
            bTGUnit = True
        End If

        ' bTE becomes True if any glass sub-unit has one of the four glass types listed below. One
        ' match is enough, and later sub-units cannot clear it.
        Dim bTE As Boolean = False
        Dim sGType As String
        For Each oSubWindow As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
            sGType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSubWindow, "Glass", "Glass Type")
            Select Case sGType
                Case "Lami43", _
                "Lami43-TE", _
                "Lami56", _
                "Lami56-TE"
                    bTE = True
            End Select
        Next
        ' One instruction list is shared by every part created in this method. Instructions are
        ' added just before each CreatePart call that uses them.
        Dim mbomInstList As MultilevelBomInstructionList
        mbomInstList = New MultilevelBomInstructionList

        'Get the product sequence code. we can search the product code to get the value 
        Dim sProductSequenceCode As String
        ' Used only for the barb and clip lookup parts added after the segment loop.
        sProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oCommon, oWindow)

        'Add all the species/finish color information for the swing operator assembly
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)


        ' These five values come from the assembly's instructions, so they are read only after the
        ' species/finish call above has run on oAssembly.
        Dim sFrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim sInteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFT As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))


        'Get the window height/width etc

        Dim sFrameStyle As String
        ' Frame style drives the nosing, operator cover, sash filler and stop choices. Styles not
        ' named in those Select Case blocks leave each default part number in place.
        sFrameStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style")
        Dim sStopCode As String
        ' The stop profile sets bOperator, which switches the sill from a plain stop to operator
        ' covers and fillers.
        sStopCode = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile")
        'check if there is stationary transom for sidelite
        Dim sHinging As String
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim bSStyle As Boolean = False
        ' Only the exact hinging value "S" sets bSStyle. It matters solely for the Part A stop
        ' choice on triple glazed units.
        If sHinging = "S" Then
            bSStyle = True
        End If
        'bar profile first
        Dim sBarStyle As String = ""
        ' sBarStyle stays empty unless the interior bar profile is answered. Later code only
        ' tests it for "Triangular".
        If (Not oWindow.Grilleapp.Questions.Item("Bar Profile - Interior") Is Nothing) AndAlso (Not oWindow.Grilleapp.Questions.Item("Bar Profile - Interior").CurrentAnswer Is Nothing) Then
            sBarStyle = CStr(oWindow.Grilleapp.Questions.Item("Bar Profile - Interior").CurrentAnswer.DisplayName)
        End If
        Dim sVintage As String
        sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")

        Dim bIsVistaLuxe2Core As Boolean
        ' The core check picks the sub-frame extrusion part number. It also chooses between adding
        ' rounding-group instructions and applying the older core offsets.
        bIsVistaLuxe2Core = IsVistaLuxe2Core(oWindow)

        'Get the color info
        Dim tInfoEX As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")
        ' The exterior info supplies the color code, abbreviation and QA color for the aluminum
        ' parts. The interior info supplies the finish color used on the wood stops, covers and
        ' fillers.
        Dim tInfoFR As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior")

        Dim sFrameColor As String = tInfoEX.ColorCode
        Dim sFrameColorAbbrev As String = tInfoEX.ColorAbbreviation
        Dim sFrameColor_QA As String = tInfoEX.Color_QA
        Dim sNailStopColor As String = tInfoFR.ColorFinish
        Dim sNailStopColorName As String = tInfoEX.ColorFinish
        Dim bOperator As Boolean = False

        ' This is an exact match against the stop profile answer; any other profile leaves
        ' bOperator False.
        If sStopCode = "Square (Match Marvel Operator)" Then
            bOperator = True
        End If
        Dim bMF As Boolean = False
        Dim bSF As Boolean = False

        Dim lMulls As MullList = New MullList
        lMulls.AddRange(oWindow.TopMulls)
        lMulls.AddRange(oWindow.BottomMulls)
        lMulls.AddRange(oWindow.LeftMulls)
        lMulls.AddRange(oWindow.RightMulls)
        ' Scans the mulls on all four sides: bMF is set by any master astragal and bSF by any
        ' slave astragal. Where both exist, the flag checks below test bMF first, so those parts
        ' are flagged "Field".
        For Each oMull As Mull In lMulls
            If oMull.MullType = MullTypes.MasterAstragal Then
                bMF = True
            End If
            If oMull.MullType = MullTypes.SlaveAstragal Then
                bSF = True
            End If
        Next

        'Vinyl Extrusion quantity calculations are now different than those when using swing operator
        Dim iPt119 As Integer = 0
        ' These counters add up fastener quantities per segment and become lookup parts only after
        ' the loop. iPt119 counts sill connection barbs for operator units, iPt120X and iPt120Y
        ' count clips for the normal and single stops, and iPt700 counts holders for every other
        ' Part B stop.
        Dim iPt120X As Integer = 0
        Dim iPt120Y As Integer = 0
        Dim iPt700 As Integer = 0

        'Rotate the segments - keeping in alignment with what we did to the parts on the frame.
        oSegs = RotateCompSegments(oSegs)


        ' Part number, name and description are reused by every part; each block overwrites them
        ' before its CreatePart call.
        Dim sBOMPartNo As String = ""
        Dim sBOMPart As String = ""
        Dim sBOMPartDesc As String = ""
        Dim sCutLength As String = ""
        Dim dLength As Single = 0
        ' dLowLimit is set only after the loop, where it becomes the cut length instruction of the
        ' connection barb part.
        Dim dLowLimit As Single = 0

        'Loop through the segments
        For Each oSeg As CompSegment In oSegs

            'Get the orientation, the description of that orientation
            Dim sSegOrientation As String = oSeg.Orientation.ToString()
            ' A fresh settings object is made per segment and refilled by each GetCompSettings
            ' call below. Every CreatePart call therefore depends on the settings call just before
            ' it.
            Dim oSetting As New CompSettings()

            'set up the part dimensions/offsets to zero - we are going to determine it as we go
            Dim dLeftS As Single = 0
            ' Widths and offsets are declared inside the loop, so each segment starts from zero.
            ' The core branch and each part block overwrite only the values they need.
            Dim dLeftO As Single = 0
            Dim dTopS As Single = 0
            Dim dTopO As Single = 0
            Dim dRightS As Single = 0
            Dim dRightO As Single = 0
            Dim dBottomS As Single = 0
            Dim dBottomO As Single = 0
            Dim dLeftIG1 As Single = 0
            Dim dTopIG1 As Single = 0
            Dim dRightIG1 As Single = 0
            Dim dBottomIG1 As Single = 0
            Dim dLeftIG2 As Single = 0
            Dim dTopIG2 As Single = 0
            Dim dRightIG2 As Single = 0
            Dim dBottomIG2 As Single = 0

            'set the initial part and the part description to the orientation
            sBOMPart = "Sub Frame"
            ' Every segment starts with the sub-frame, described by orientation only.
            sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, "", "", sSegOrientation)

            'setting the length for this vinyl extrusion
            If bIsVistaLuxe2Core Then
                'set to the single cavity minimum
                sBOMPartNo = "B5336"
                ' The newer core adds a length rounding group instruction derived from the segment
                ' and leaves the four offsets at zero.
                mbomInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg)))

            Else
                ' The older core takes its offsets from GetVistaLuxeCorePartOffsets_Old, which is
                ' given the four offset locals that the next settings call reads.
                sBOMPartNo = "B5334"

                GetVistaLuxeCorePartOffsets_Old(oWindow, dLeftO, dTopO, dRightO, dBottomO)
            End If

            ' The sub-frame is 0.875 wide on all four sides. dVLxPartOffset, the negated
            ' "ReturnFloorSillOffset" custom value, is added only to the left offset, here and in
            ' every later part. For example, a custom value of 0.5 makes this left offset dLeftO -
            ' 0.5.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875F, 0.875F, 0.875F, 0.875F, dLeftO + dVLxPartOffset, dTopO, dRightO, dBottomO, _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", _
                                       "", oSetting)

            ' add the rectangular extrusion for the VistaLuxe 2.0
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, _
                                                          "Vinyl Extrusion", sBOMPart, 0, oSetting, _
                                                          oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                                                          mbomInstList)

            ' Exterior nosing is added only for the frame styles listed below. Any other style
            ' leaves the part number empty, and the block is skipped.
            sBOMPart = "Exterior Nosing"
            sBOMPartNo = ""
            Select Case sFrameStyle
                Case "Flush"
                    'create a part in here for Flush
                    sBOMPartNo = "BU937"
                Case "Accent"
                    sBOMPartNo = "BU939"
                Case "Accent Plus", "Accent 2.0"
                    sBOMPartNo = "BU938"
            End Select
            If sBOMPartNo <> "" Then
                'Get the description
                sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, "", sExteriorColor, sSegOrientation)

                ' Aluminum parts carry the exterior color set, while the wood parts carry the
                ' interior species and finish color.
                mbomInstList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                mbomInstList.Add(New MultilevelBomInstruction("Finish Type", sFT))
                mbomInstList.Add(New MultilevelBomInstruction("Milenix Color Code", sFrameColor))
                mbomInstList.Add(New MultilevelBomInstruction("Color Abbreviation", sFrameColorAbbrev))
                mbomInstList.Add(New MultilevelBomInstruction("Color_QA", sFrameColor_QA))
                If bIsVistaLuxe2Core Then
                    mbomInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg)))
                End If
                ' The nosing is 2.21875 wide on every side, with no offset other than the shared
                ' left shift.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(2.21875F, 2.21875F, 2.21875F, 2.21875F, 0 + dVLxPartOffset, 0, 0, 0, _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", oSetting)

                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Aluminum Extrusion", sBOMPart, 0, oSetting, _
                                                              oCommon.Windows(0), oAssembly, oSegs, oSeg, mbomInstList)
            End If

            '----------------------------------
            'Add the filler block
            '----------------------------------
            sBOMPart = "Frame Filler Block"
            sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, "Pine", "", sSegOrientation)
            sBOMPartNo = "9803"

            ' Laminated glass wins over triple glazing, so a unit with both gets 9807. The part
            ' stays 9803 only when neither flag is set.
            If bTE Then
                sBOMPartNo = "9807"
            ElseIf bTGUnit Then
                sBOMPartNo = "9805"
            End If

            mbomInstList.Add(New MultilevelBomInstruction("Species", "Pine"))
            mbomInstList.Add(New MultilevelBomInstruction("Color", "Unfinished"))

            ' Worked numbers: dTopO is -0.78125, so dTopIG1 is 2.5 - 0.78125 = 1.71875.
            dTopO = -0.78125! 'offset from sub-frame
            dTopIG1 = 2.5 + dTopO
            ' Head and sill pieces get 0.703125 in the first and third width positions and 1.71875
            ' in the second and fourth. Side pieces swap these and use their own end codes. Any
            ' other orientation string leaves oSetting as the previous part filled it.
            Select Case sSegOrientation
                Case "Head", "Sill"
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.703125F, dTopIG1, 0.703125F, dTopIG1, _
                                                   dTopO + dVLxPartOffset, dTopO, dTopO, dTopO, _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "SD", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "SD", _
                                                   "", _
                                                   "", _
                                                   "", oSetting)
                Case "LeftSide", "RightSide"
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dTopIG1, 0.703125F, dTopIG1, 0.703125F, _
                                                   dTopO + dVLxPartOffset, dTopO, dTopO, dTopO, _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "HD", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "", _
                                                   "SL", _
                                                   "", _
                                                   "", _
                                                   "", oSetting)
            End Select

            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, 0, oSetting, _
                                          oWindow, oAssembly, oSegs, oSeg, mbomInstList)

            ' Only the sill of an operator unit gets the operator covers, sash fillers and
            ' connection barbs. Every other segment, and every segment of a non-operator unit,
            ' takes the Part B stop branch instead.
            If bOperator And sSegOrientation = "Sill" Then

                ' if window has an operator, then add the bottom operator covert as a vy-bb from the parts list
                sBOMPart = "Operator Cover (Bottom Half)"
                sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, sInteriorSpecies, "", sSegOrientation)
                sBOMPartNo = "2109"

                mbomInstList.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))

                ' A master astragal anywhere on the unit flags the part "Field"; otherwise a slave
                ' astragal flags it "Factory". With neither, no flag instruction is added.
                If bMF = True Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
                ElseIf bSF Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))
                End If

                ' The bottom half cover is 1.0625 wide in the first position only and set 0.875 in
                ' from the sub-frame on all sides.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.0625F, 0, 0, 0, -0.875 + dVLxPartOffset, -0.875F, -0.875F, -0.875F, _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "SL", _
                                               "", _
                                               "", _
                                               "", oSetting)

                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, 0, oSetting, _
                                              oWindow, oAssembly, oSegs, oSeg, mbomInstList)


                sBOMPart = "Operator Cover"
                sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, sInteriorSpecies, "", sSegOrientation)
                ' The part number stays 9999 for unlisted frame styles. It also stays 9999 for
                ' Accent when both triple glazing and laminated glass are set, because that branch
                ' is empty.
                sBOMPartNo = "9999"
                ' pick the operator cover by frame style
                Select Case sFrameStyle

                    Case "Accent"
                        If bTGUnit And bTE Then

                        Else
                            ' accent operator stops
                            sBOMPartNo = "2117"
                        End If
                    Case "Accent Plus", "Accent 2.0", "Flush"
                        ' For these styles laminated glass is checked before triple glazing, so a
                        ' unit with both gets 2108.
                        If bTE Then
                            ' accent operator stops
                            sBOMPartNo = "2108"
                        ElseIf bTGUnit Then
                            ' accent operator stops
                            sBOMPartNo = "2117"
                        Else
                            ' accent operator stops
                            sBOMPartNo = "2116"

                        End If
                End Select

                mbomInstList.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))

                If bMF = True Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
                ElseIf bSF Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))
                End If

                ' This cover sits further in than the bottom half: its left offset is -1.9375
                ' instead of -0.875, with width 1 in the first position.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1, 0, 0, 0, -1.9375 + dVLxPartOffset, -0.875F, -0.875F, -0.875F, _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "SL", _
                                               "", _
                                               "", _
                                               "", oSetting)

                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, 0, oSetting, _
                                              oCommon.Windows(0), oAssembly, oSegs, oSeg, mbomInstList)

                ' if window has an operator, then add the inner operator frame filler as a vy-bb from the parts list
                sBOMPart = "Interior Sash Filler"
                sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, sInteriorSpecies, "", sSegOrientation, True)

                ' The same defaulting applies as for the operator cover: 9999 stays for unlisted
                ' styles and for the empty Accent branch. The other styles get 1099 whenever
                ' either glass flag is set, and 1097 otherwise.
                sBOMPartNo = "9999"
                ' pick the sash filler by frame style
                Select Case sFrameStyle

                    Case "Accent"
                        If bTGUnit And bTE Then

                        Else
                            ' accent operator stops
                            sBOMPartNo = "1097"
                        End If
                    Case "Accent Plus", "Accent 2.0", "Flush"
                        If bTE Then
                            ' accent operator stops
                            sBOMPartNo = "1099"
                        ElseIf bTGUnit Then
                            ' accent operator stops
                            sBOMPartNo = "1099"
                        Else
                            ' accent operator stops
                            sBOMPartNo = "1097"

                        End If
                End Select
                mbomInstList.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))
                ' The interior and exterior sash fillers share a width of 0.625 and a left offset
                ' of -2.21875, with the third offset position left at zero.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.625, 0, 0, 0, -2.21875 + dVLxPartOffset, -2.21875F, 0, -2.21875F, _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "SL", _
                                               "", _
                                               "", _
                                               "", oSetting)

                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, 0, oSetting, _
                                              oWindow, oAssembly, oSegs, oSeg, mbomInstList)

                ' if window has an operator, then add the exterior operator frame filler as a vy-bb from the parts list
                sBOMPart = "Exterior Sash Filler"
                sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, "", sExteriorColor, sSegOrientation, True)
                sBOMPartNo = "B8819"

                mbomInstList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                mbomInstList.Add(New MultilevelBomInstruction("Finish Type", sFT))
                mbomInstList.Add(New MultilevelBomInstruction("Milenix Color Code", sFrameColor))
                mbomInstList.Add(New MultilevelBomInstruction("Color Abbreviation", sFrameColorAbbrev))
                mbomInstList.Add(New MultilevelBomInstruction("Color_QA", sFrameColor_QA))

                ' The exterior filler differs from the interior one only in its second and fourth
                ' offsets: -2.234375 instead of -2.21875.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.625, 0, 0, 0, -2.21875 + dVLxPartOffset, -2.234375F, 0, -2.234375F, _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "", _
                                               "SL", _
                                               "", _
                                               "", _
                                               "", oSetting)

                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Aluminum Extrusion", sBOMPart, 0, oSetting, _
                                              oWindow, oAssembly, oSegs, oSeg, mbomInstList)

                ' The barb count comes from the full sill component length and is added to iPt119.
                ' With no operator, iPt119 stays zero and no barb part is added after the loop.
                dLength = oSeg.CompLength
                iPt119 += GetVistaLuxeConnectionBarbQuantity(dLength)

            Else
                sBOMPart = "Interior Stop"

                ' Part B of the interior stop, used for non-operator segments and for the head and
                ' sides of operator units.
                sBOMPartDesc = BOM_CreatePartDescription(String.Concat(sBOMPart, " (Part B)"), sInteriorSpecies, "", sSegOrientation)
                sBOMPartNo = "9999"
                ' These flags choose which counter receives this segment's holder quantity. When
                ' neither is set (Accent, laminated glass or an unlisted style), the quantity goes
                ' to iPt700.
                Dim bNormalStop As Boolean = False
                Dim bSingleStop As Boolean = False
                ' pick the stop by frame style
                Select Case sFrameStyle
                    Case "Accent"
                        If bTGUnit And bTE Then

                        Else
                            ' accent stop
                            sBOMPartNo = "4699"
                        End If


                    Case "Accent Plus", "Accent 2.0", "Flush"
                        ' Laminated glass takes 4699. Triple glazing alone takes 4717 and counts
                        ' as a single stop. The plain case takes 4718, or 4723 with triangular
                        ' interior bars, and counts as a normal stop.
                        If bTE Then
                            ' accent based sbs stop
                            sBOMPartNo = "4699"
                        ElseIf bTGUnit Then
                            ' accent based sbs stop
                            sBOMPartNo = "4717"
                            bSingleStop = True
                        Else
                            ' accent based sbs stop
                            sBOMPartNo = "4718"
                            bNormalStop = True

                            If sBarStyle = "Triangular" Then
                                sBOMPartNo = "4723"
                            End If
                        End If
                End Select

                mbomInstList.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))
                mbomInstList.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
                mbomInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Stops/Operator Cover"))

                If bMF = True Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
                ElseIf bSF Then
                    ' add part flag
                    mbomInstList.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))

                End If

                ' On operator units this branch sees only head and side segments. Their stop has
                ' zero width in the first position, a left offset of -2.84375 and the "SL" end
                ' code. Non-operator units use 0.6875 on all sides, -0.875 and "SD".
                If bOperator Then
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.6875F, 0.6875F, 0.6875F, -2.84375 + dVLxPartOffset, -0.875F, -0.875F, -0.875F, _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "HD", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "SL", _
                                                  "", _
                                                  "", _
                                                  "", oSetting)
                Else
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.6875F, 0.6875F, 0.6875F, 0.6875F, -0.875 + dVLxPartOffset, -0.875F, -0.875F, -0.875F, _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "HD", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "", _
                                                  "SD", _
                                                  "", _
                                                  "", _
                                                  "", oSetting)

                End If

                ' dLeftIG1 is still zero here, because it is declared per segment and not set
                ' before this call.
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, dLeftIG1, _
                                              oSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, mbomInstList)
                Dim dLCLength As Single = oSeg.CompLength  'this gives the length on the concat length on the hinged stile

                ' Side lengths get the same shift as the left offset: a 40 component length with
                ' an offset of -0.5 gives a holder count based on 39.5. Head and sill use the raw
                ' length.
                If sSegOrientation.Contains("Side") Then 'Not a sill or head orientation and the stop is concat!
                    dLCLength = dLCLength + dVLxPartOffset
                End If


                If bSingleStop Then
                    iPt120Y += GetVistaLuxeConnectionBarbQuantity_StopHolder(dLCLength)

                ElseIf bNormalStop Then
                    iPt120X += GetVistaLuxeConnectionBarbQuantity_StopHolder(dLCLength)

                Else
                    iPt700 += GetVistaLuxeConnectionBarbQuantity_StopHolder(dLCLength)

                End If

            End If

            'create a bol 
            'We always have the concreate stop, and we always have a variable stop orientation which is concrete stop

            sBOMPart = "Interior Stop"

            ' Part A is added for every segment, whatever the operator setting or frame style.
            sBOMPartDesc = BOM_CreatePartDescription(String.Concat(sBOMPart, " (Part A)"), sInteriorSpecies, "", sSegOrientation)
            sBOMPartNo = "4708"

            ' Worked choices: Flush with plain glass and rectangular bars gives 4709, and with
            ' triangular bars 4722. Triple glazed or laminated units, Accent and unlisted styles
            ' keep 4708. The check after this one still sets 4709 for these three styles when the
            ' unit is triple glazed with hinging "S", even if laminated glass is also present.
            If (sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Or sFrameStyle = "Flush") And Not (bTGUnit Or bTE) Then
                sBOMPartNo = "4709"
                If sBarStyle = "Triangular" Then
                    sBOMPartNo = "4722"
                End If
            End If
            'add stop for transomale unit
            If (sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Or sFrameStyle = "Flush") And bTGUnit And bSStyle Then
                'Issue 10656
                sBOMPartNo = "4709"
            End If


            mbomInstList.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
            mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))
            mbomInstList.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
            mbomInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Stops/Operator Cover"))


            ' Part A is 1.317 wide on all sides and offset -0.90175 from the sub-frame. Of the
            ' four trailing arguments, the first is 0.02675 and the other three start at -1.317.
            dTopS = 1.317!
            dTopO = -0.90175! 'offset from sub-frame
            dTopIG1 = 0.02675 'negative stop/sash gap
            dRightIG1 = dTopIG1
            dLeftS = -dTopS
            dRightS = -dTopS
            dBottomS = -dTopS

            'fix for issue 12963 for transomale on the head. got to change direction
            If (sSegOrientation = "Head") Then
                ' On the head only, the second and fourth trailing values switch from -1.317 to
                ' +0.02675.
                dLeftS = dTopIG1
                dBottomS = dTopIG1
            End If

            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dTopS, dTopS, dTopS, dTopS, dTopO + dVLxPartOffset, dTopO, dTopO, dTopO, _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "T", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "T", _
                                                                    "", _
                                                                    "", _
                                                                    "", oSetting, _
                                                                     dRightIG1, dLeftS, dRightS, dBottomS)

            ' dLeftIG1 is passed as zero here as well.
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, dLeftIG1, _
                                                          oSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, mbomInstList)

            sBOMPart = "Interior Stop Holder"

            sBOMPartDesc = BOM_CreatePartDescription(sBOMPart, "", "", sSegOrientation)
            sBOMPartNo = "B5249"

            ' Holder values: width 1.59375, offset -0.622, first trailing value -0.1905, and
            ' -(1.59375 + 0.003) = -1.59675 for the other three.
            dTopS = 1.59375
            dTopO = -0.622 'offset from sub-frame
            dTopIG1 = -0.1905 'negative stop/sash gap
            dRightIG1 = dTopIG1
            dLeftS = -(dTopS + 0.003)
            dRightS = -(dTopS + 0.003)
            dBottomS = -(dTopS + 0.003)

            'fix for issue 12963 for transomale on the head. got to change direction
            If (sSegOrientation = "Head") Then
                ' The same head-only change as for Part A: the second and fourth trailing values
                ' become -0.1905.
                dLeftS = dTopIG1
                dBottomS = dTopIG1
            End If

            ' The holder gets only the component part name instructions, with no species or color.
            mbomInstList.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
            mbomInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Stops/Operator Cover"))

            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dTopS, dTopS, dTopS, dTopS, dTopO + dVLxPartOffset, dTopO, dTopO, dTopO, _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "T", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "", _
                                                                    "T", _
                                                                    "", _
                                                                    "", _
                                                                    "", oSetting, _
                                                                     dRightIG1, dLeftS, dRightS, dBottomS)

            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Vinyl Component", sBOMPart, dLeftIG1, _
                                                          oSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, mbomInstList)


            ' add at sill/ egg crate
            ' straignt rectangular frame if sill is aligined with egg crate and already xtruded
            If sSegOrientation = "Sill" Then
                ' The threshold path runs only when the floor sill offset is zero. Any nonzero
                ' shift sends the sill to CreateBOMParts_VistaLuxe_Sill instead.
                If dVLxPartOffset = 0 Then
                    ' These start empty, Nothing or False and are filled by
                    ' GetAlignedAtSillPartInfo. If the list stays empty, no threshold is added.
                    Dim oEggCrates As WindowList = New WindowList()
                    Dim oStationaryLeft As Mull = Nothing
                    Dim oStationaryRight As Mull = Nothing
                    Dim bLeftAligned As Boolean = False
                    Dim bRightAligned As Boolean = False
                    ' get the the left and right aligned egg crate
                    GetAlignedAtSillPartInfo(oWindow, "Threshold", oEggCrates, oStationaryLeft, oStationaryRight, bLeftAligned, bRightAligned)
                    ' found something to be aligned in the sill thenbuild the modified part to have a new left side offset
                    If oEggCrates.Count > 0 Then
                        ' Resets the offsets so only the values set below reach the threshold
                        ' settings. The trailing arguments are not passed to this settings call.
                        dLeftO = 0
                        dLeftS = 0
                        dLeftIG1 = 0
                        dTopS = 0
                        dTopO = 0
                        dTopIG1 = 0
                        dRightO = 0
                        dBottomO = 0
                        dRightIG1 = 0
                        Dim sAtSillSpecies As String = sInteriorSpecies
                        ' Fir and pine interiors (matched by Contains) and exactly "Oak" get an
                        ' oak threshold; any other species is used as is.
                        If sInteriorSpecies.Contains("Fir") Or sInteriorSpecies.Contains("Pine") Or sInteriorSpecies = "Oak" Then sAtSillSpecies = "Oak" Else sAtSillSpecies = sInteriorSpecies
                        sBOMPart = "Threshold"
                        sBOMPartNo = "2603"
                        sBOMPartDesc = BOM_CreatePartDescription(String.Concat(sBOMPart, "(Modified)"), sAtSillSpecies, "", sSegOrientation)
                        mbomInstList.Add(New MultilevelBomInstruction("Species", sAtSillSpecies))
                        mbomInstList.Add(New MultilevelBomInstruction("Color", sNailStopColor))
                        'if window is having no jamb, then ship the part lose.
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied") = "No" Then
                            ' "Ship Loose" is added only when the wrapping's jambs applied answer
                            ' is exactly "No".
                            mbomInstList.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                        End If

                        'added notching into the sill based on the stile trim type
                        dLeftO = -0.875!
                        ' Both ends are notched 0.875 by default. An end changes only when a
                        ' stationary mull is found there and its interior casing info text starts
                        ' with "Basic".
                        dRightO = -0.875!

                        'If not quarter round added due to frame cut or trim barb unit, don't worry about this
                        If Not oStationaryLeft Is Nothing AndAlso interiorMullInfo.ContainsKey(oStationaryLeft) AndAlso interiorMullInfo(oStationaryLeft).ToString.StartsWith("Basic") Then
                            If bLeftAligned Then
                                ' For an aligned mull the offset is half its width, so a 1.5 wide
                                ' mull gives 0.75. An unaligned mull gets 0.
                                dLeftO = oStationaryLeft.Width / 2
                            Else
                                dLeftO = 0
                            End If
                        End If

                        If Not oStationaryRight Is Nothing AndAlso interiorMullInfo.ContainsKey(oStationaryRight) AndAlso interiorMullInfo(oStationaryRight).ToString.StartsWith("Basic") Then
                            If bRightAligned Then
                                dRightO = oStationaryRight.Width / 2
                            Else
                                dRightO = 0
                            End If
                        End If


                        ' The threshold is 0.625 wide in the first position, with the two end
                        ' offsets from above in the second and fourth offset positions.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.625, 0, 0, 0, -0.875 + dVLxPartOffset, dLeftO, 0, dRightO, _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "", _
                                                                  "SL", _
                                                                  "SL", _
                                                                  "", _
                                                                  "", _
                                                                  "", oSetting)

                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sBOMPartDesc, sBOMPartNo, "Wood Part", sBOMPart, 0, oSetting, _
                                                      oWindow, oAssembly, oSegs, oSeg, mbomInstList)
                    End If
                Else
                    ' add the vy-bb based on the sill egg crate
                    CreateBOMParts_VistaLuxe_Sill(oWindow, oAssembly, oSegs, oSeg)
                End If

            End If

        Next

        ' Barbs come only from operator sills. A cut length of 2 is added as an instruction before
        ' the lookup part is created.
        If iPt119 > 0 Then
            dLowLimit = 2

            mbomInstList.Add(New MultilevelBomInstruction("Cut Length", dLowLimit))
            CreatePartByLookup(oAssembly, "Vinyl Component", "B5211", "B5211", "Connection Barb", iPt119, "", "Connection Barb", sProductSequenceCode, mbomInstList)
        End If

        'These parts are no longer seperately added...this is ok for the 1.0, but is prone to break when we add recycled stuff...
        If iPt700 > 0 Then
            'create the clip used instead of the barbs for spanish vinyl
            CreatePartByLookup(oAssembly, "Hardware", "", "5158770", "Interior Stop Holder CS 1-5/8""", iPt700, "", "Interior Stop Holder Connection Barb", sProductSequenceCode, mbomInstList)
        End If

        ' Each hardware lookup is added only when its counter is positive, and all of them use the
        ' product sequence code read before the loop.
        If iPt120X > 0 Then
            CreatePartByLookup(oAssembly, "Hardware", "", "5163720", "Interior Stop Holder Clip VL 1-5/8""", iPt120X, "", "Interior Stop Holder Clip", sProductSequenceCode, mbomInstList)
        End If

        If iPt120Y > 0 Then
            CreatePartByLookup(oAssembly, "Hardware", "", "5167450", "Interior Stop Holder Clip VL Triple 1-5/8""", iPt120Y, "", "Interior Stop Holder Clip", sProductSequenceCode, mbomInstList)
        End If

        'vistaluxe 2.0
        AddVistaLuxeCoreInstructions(oWindow, oAssembly)

        'Needed to sort the parts.
        oAssembly.Parts.Sort()
        Exit Sub
    End Sub
#End Region

#End Region

End Class
