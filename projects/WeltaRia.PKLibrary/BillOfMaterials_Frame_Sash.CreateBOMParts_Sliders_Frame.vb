' Builds the frame portion of a slider window's multilevel bill of materials. It reads
' configuration answers from the window and its wrapping, adds species and finish instructions to
' the assembly, then reads those instructions back as the frame's species and colours. The frame
' segments are rotated into a fixed order, and each segment is walked in turn, choosing part
' numbers and trim values from the series, orientation and options. Each part follows the same
' sequence: pick the number and trims, append instructions to one shared list, fill one shared
' CompSettings object, then create the part. The assembly's parts are sorted once at the end.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CSSharedFunctions


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds every frame part for each segment of oWindow to oAssembly. oSegs is ByVal, so
    ''' reassigning it to the rotated array below leaves the caller's variable unchanged. An empty
    ''' segment array creates no parts but still reaches the final sort.
    ''' </summary>
    Private Sub CreateBOMParts_Sliders_Frame(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment)
        ' DirectCast raises InvalidCastException if ParentCommon is not a VSACommon. Wood and
        ' vinyl parts are created against this owner's first window, while the aluminium parts
        ' below pass oWindow itself.
        Dim oVSACommonFrameOwner = DirectCast(oWindow.ParentCommon, VSACommon)
        Dim oPartGeoBomCompSettings As CompSettings

        'Assembly Scope Variables -----------------------------------------------------------------
        Dim bJambStockIsCLR As Boolean
        Dim bHingeStileCLR As Boolean
        Dim bSFHIsRHLKnown As Boolean
        Dim bSFHIsRHL As Boolean
        Dim bSFHIsHJX As Boolean
        Dim bSFHIsNotHJX As Boolean
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)


        Dim bIsHSFrame As Boolean
        Dim bIsClassicFrame As Boolean
        Dim bIsUltraFrame As Boolean
        Dim bHasJambLiners As Boolean

        ' Exact string matches, so at most one of the three flags is true. A series matching none
        ' of them falls into the Else branches, which use the default jamb numbering.
        bIsHSFrame = (oWindow.SeriesName.ToString = "Heritage Series")
        bIsClassicFrame = (oWindow.SeriesName.ToString = "Classic Series")
        bIsUltraFrame = (oWindow.SeriesName.ToString = "Ultra Series")

        bHasJambLiners = False

        'Frame Geo variables
        Dim fWindowWidth As Single
        Dim fWindowHeight As Single
        Dim fWindowDepth As Single
        Dim fRailDepth As Single
        Dim fParallelJambStock As Single

        'CC Settings
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sSillNosingConfig As String
        Dim sCurrentArch As String
        Dim sHingeStileConfig As String
        Dim sFrameJambStyle As String
        Dim sLeftSillProfile As String
        Dim sParting As String
        Dim sExtJambConfig As String
        Dim sExtJambStyle As String
        Dim sPerformance As String
        Dim sStoolPrep As String
        Dim sJambLinerConfig As String
        Dim sVintage As String
        Dim sScreenConfig As String

        'Milenix color code
        Dim sMilenixColorCode As String
        Dim sColorAbbrev As String
        Dim sColor_QA As String

        'Used for cladding
        Dim sCladdingFinish As String
        Dim sCladdingDescription As String

        'Frame Color
        Dim sFrameColorDescription As String
        Dim sFrameColorFinish As String
        Dim sFrameColorCode As String
        Dim sFrameColorAbbrev As String
        Dim sExteriorSpecies As String
        Dim sSpeciesColorize As String
        Dim sInteriorColorDescription As String
        Dim sExteriorColorDescription As String
        Dim sInteriorColorFinish As String
        Dim sInteriorColorCode As String
        Dim sInteriorColorAbbrev As String

        'Species
        Dim sFrameSpecies As String
        Dim sFrameInteriorSpecies As String


        Dim bHasClad As Boolean
        Dim sFrneoid As String
        Dim bIsRadHead As Boolean

        'Part level variables --------------------------------------------------------------------
        Dim oMasterInstructionList As CommonLibrary.MultilevelBomInstructionList
        Dim oMullList As MullList
        Dim bHasVertMull As Boolean
        Dim bHasHorzMull As Boolean
        Dim oSegInstructionList As CommonLibrary.MultilevelBomInstructionList
        Dim oOtherSegInstructionList As CommonLibrary.MultilevelBomInstructionList
        Dim ssegObjID As List(Of String)
        Dim oSegsList As List(Of String)
        Dim oFrameMassCenterInfo As FrameMassCenterInfo


        Dim oExteriorSpeciesDescriptor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oExteriorColorDescription As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oInteriorSpeciesDescriptor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim iLeftSilllengthToUse As Integer
        'assembly level methods
        Dim sFrameProductNameForCheck As String
        Dim sExteriorScreenConfig As String
        Dim sInteriorGlassCode As String
        Dim sInteriorGlassDescription As String
        Dim sInteriorGlassSpacerCode As String
        Dim bHasOriel As Boolean
        Dim sFrameExteriorColorFinish As String
        Dim sFrameInteriorColorFinish As String
        Dim sProductSeq As String
        Dim fParallelJambOffset As Single

        Dim sTilt As String
        Dim iNumSills As Integer
        Dim sThreshold As String

#Region "Check Spec"

        'Assembly level values-----------------------------------------------------------------

        sCurrentArch = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "")
        ' Later blocks compare this answer to "Traditional" to decide whether the Classic
        ' cladding, the Ultra jambliner adaptor and the screen post are created.
        sTilt = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "") 'Historically, Model info

        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        sFrameJambStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sHingeStileConfig = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Basic Jamb Profile", True, "")
        sJambLinerConfig = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner", True, "")
        sInteriorGlassCode = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        sInteriorGlassDescription = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        ' Converts the fractional glass-thickness answer text into a numeric value.
        fWindowDepth = CommonConstants.Frac2Num(sInteriorGlassDescription)
        sInteriorGlassSpacerCode = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        sSillNosingConfig = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        sParting = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
        sThreshold = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing Locator", True, "")
        ' When the "Casing All 4 Sides" answer is "Yes", the locator answer is forced to "No".
        ' That later selects sill jamb 2374 on default-series units and adds the " W/ No Locator"
        ' suffix.
        If (sParting = "Yes") Then
            sThreshold = "No"
        End If
        sExtJambStyle = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        sStoolPrep = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Stool Prep", True, "")
        sExtJambConfig = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        sVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
        sVintage = "904"

        sExteriorScreenConfig = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        bIsRadHead = CC_IsRadiusHead(oWindow)

        'Instantiate the master instruction list-------------------------------------------------------
        oMasterInstructionList = New CommonLibrary.MultilevelBomInstructionList

        Dim sProductSeq_CPD_USED As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        'Add assembly level instructions---------------------------------------------------------------

        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        ' These values are read back from instructions that
        ' AddSpeciesFinishAssemblyInstructions_Frames_All placed on oAssembly, so that call must
        ' run before these reads.
        sFrameSpecies = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
        sFrameInteriorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        sExteriorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        sFrameColorCode = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
        sFrameColorFinish = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))
        ' Only the exact answer "Visible and Non Visible" keeps distinct interior and exterior
        ' species on the jamb parts. Any other value, including "", makes each jamb use a single
        ' species.
        sSpeciesColorize = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")

        'Additional description text needed for parts
        oExteriorSpeciesDescriptor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oInteriorSpeciesDescriptor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        ' The exterior descriptor supplies the colour code, abbreviation and QA value that every
        ' aluminium part below attaches as instructions.
        sMilenixColorCode = oExteriorSpeciesDescriptor.ColorCode
        sFrameColorAbbrev = oExteriorSpeciesDescriptor.ColorAbbreviation
        sColor_QA = oExteriorSpeciesDescriptor.Color_QA

        sInteriorColorFinish = oInteriorSpeciesDescriptor.ColorFinish

        sFrameColorDescription = oExteriorSpeciesDescriptor.ColorFinish
        ' The jamb colour text starts as the interior finish. Heritage units with a non-empty
        ' exterior finish also get "/" plus that finish, so "White" and "Bronze" give
        ' "White/Bronze". Other series keep only the interior finish.
        sExteriorColorDescription = sInteriorColorFinish
        If bIsHSFrame And Not sFrameColorDescription = "" Then
            sExteriorColorDescription += "/" + sFrameColorDescription
        End If
#End Region
#Region "Get mull list and geo bom info"
        'Frame Geo Info -------------------------------------------------------------------------------
        fWindowHeight = oWindow.Height
        fWindowWidth = oWindow.Width
        bHasVertMull = False
        bHasHorzMull = False
        oMullList = New MullList
        ' Mulls from all four sides go into one list, so the flags below reflect a matching mull
        ' on any side.
        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)
        ' A sunroom mull sets the vertical flag and a floor mull sets the horizontal flag. Other
        ' mull types change neither flag.
        For Each oMull As Mull In oMullList
            If oMull.MullType = MullTypes.MullTypeSunRoom Then bHasVertMull = True
            If oMull.MullType = MullTypes.MullTypeFloor Then bHasHorzMull = True
        Next

        'Rotate the segments so that they are always ordered Head > Left jamb > Sill > Right jamb.
        'See ticket 15746 for why this was necessary.
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

        ssegObjID = New List(Of String)
        oSegsList = New List(Of String)
        ' The two empty lists are passed in to be filled by the call from the rotated segments.
        CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, ssegObjID, oSegsList)
#End Region

        'Assembly Scope Variables-not shared with other 'Assemblies 
        Dim sPartDescription As String
        Dim sPartNumber As String
        Dim sCategory As String
        Dim sOrientation As String
        Dim sLastOrientation As String
        Dim sNextOrientation As String
        Dim sPartInteriorSpecies As String
        Dim sPartExteriorSpecies As String


        Dim oCurrentSeg As CompSegment
        Dim oPrevSeg As CompSegment
        Dim oNextSeg As CompSegment

        Dim ctr As Integer
        Dim lSegOffset As Long
        Dim nextCtr As Integer

        'Reset all informational variables-them equal to "" AFTER last part is created
        sPartNumber = ""
        ' Clearing this is harmless to the colour text because its value was already copied into
        ' sExteriorColorDescription.
        sInteriorColorFinish = ""
        sCategory = ""
        sPartDescription = ""

        ' One CompSettings instance is reused for every part. Each part must call
        ' CreatePartGeoBOM_GetCompSettings immediately before CreatePartGeoBOM_CreatePart so that
        ' the create call sees that part's settings.
        oPartGeoBomCompSettings = New CompSettings

        fRailDepth = 0
        fParallelJambStock = 0

        ' Per segment, parts are created in a fixed order. Trim, angle and part-number variables
        ' carry over from one part to the next unless a block assigns them again.
        For ctr = 0 To oSegs.Length - 1
            oCurrentSeg = oSegs(ctr)
            sOrientation = oCurrentSeg.Orientation.ToString

            'Previous Orientation
            nextCtr = ctr - 1
            ' Wraps to the last segment, so with the rotated order Head, LeftSide, Sill,
            ' RightSide, the Head's previous segment is RightSide.
            If nextCtr < 0 Then
                nextCtr = oSegs.Length - 1
            End If
            oPrevSeg = oSegs(nextCtr)
            sLastOrientation = oPrevSeg.Orientation.ToString


            'Next Orientation
            nextCtr = ctr + 1
            ' Wraps to index 0, so RightSide's next segment is Head.
            If nextCtr > oSegs.Length - 1 Then
                nextCtr = 0
            End If
            oNextSeg = oSegs(nextCtr)
            sNextOrientation = oNextSeg.Orientation.ToString


            'Reset other informational variables
            Dim fExtJambTopFudge As Single
            Dim fClassic_HHTopPartWidthFudge As Single
            Dim fClassic_HSillIDHBottomPartWidthFudge As Single
            Dim fExtJambBottomFudge As Single
            Dim fClassic_HSideAndSillIDHTopPartWidthFudge As Single
            Dim fClassic_HHBottomPartWidthFudge As Single

            ' A VB local declared inside a loop without an initializer keeps its value across
            ' iterations. These explicit resets are what stop one segment's trims from reaching
            ' the next.
            fExtJambTopFudge = 0
            fClassic_HHTopPartWidthFudge = 0
            fClassic_HSillIDHBottomPartWidthFudge = 0
            fExtJambBottomFudge = 0
            fClassic_HSideAndSillIDHTopPartWidthFudge = 0
            fClassic_HHBottomPartWidthFudge = 0

            'Ultra Oriel should appear as Unassigned angle 
            Dim fTopBeveledAngle As Single
            Dim fBottomBeveledAngle As Single
            Dim lEdgeAngleAZero As Object


            fTopBeveledAngle = 0
            fBottomBeveledAngle = 0
            ' The 5 goes to edge angle A on LeftSide and to edge angle B on RightSide, while Head
            ' and Sill keep both at 0. Only the Ultra nosing and the jambliner adaptor turn these
            ' into instructions.
            lEdgeAngleAZero = 5

            Dim fEdgeAngleA As Single
            Dim fEdgeAngleB As Single

            fEdgeAngleA = 0
            fEdgeAngleB = 0

            Select Case sOrientation
                Case "LeftSide"
                    fEdgeAngleA = lEdgeAngleAZero
                    fEdgeAngleB = 0
                Case "RightSide"
                    fEdgeAngleA = 0
                    fEdgeAngleB = lEdgeAngleAZero
                Case Else
                    fEdgeAngleA = 0
                    fEdgeAngleB = 0
            End Select


            'PART 1: Jamb-------------------------------------------------------
            sCategory = "Jamb"
            ' Side jambs take the exterior colour text, while Head and Sill are "Unfinished".
            ' Unless colourize is "Visible and Non Visible", sides use the interior species on
            ' both faces and Head/Sill use the exterior species on both. With colourize "", a Head
            ' gets the exterior species twice.
            sPartInteriorSpecies = sFrameInteriorSpecies
            sPartExteriorSpecies = sExteriorSpecies
            sFrameExteriorColorFinish = "Unfinished"
            If sOrientation.Contains("Side") Then
                sFrameExteriorColorFinish = sExteriorColorDescription
            End If
            If sOrientation.Contains("Side") And (sSpeciesColorize <> "Visible and Non Visible") Then
                sPartExteriorSpecies = sFrameInteriorSpecies
            End If
            If Not sOrientation.Contains("Side") And (sSpeciesColorize <> "Visible and Non Visible") Then
                sPartInteriorSpecies = sExteriorSpecies
            End If
            ' The description is built after the species overrides, so it names the interior
            ' species the part will actually carry.
            sPartDescription = BOM_CreatePartDescription(sCategory, sPartInteriorSpecies, "", sOrientation, False)

            ' Head and Sill get matching beveled-angle trims at both ends, while sides get
            ' matching width trims. Any value a case leaves unset keeps its per-segment reset of
            ' 0.
            If bIsUltraFrame = True Then
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "2339"
                        fBottomBeveledAngle = -0.4375
                        fTopBeveledAngle = -0.4375
                    Case "LeftSide", "RightSide"
                        sPartNumber = "2331"
                        fClassic_HSideAndSillIDHTopPartWidthFudge = -0.0490025
                        fClassic_HHBottomPartWidthFudge = -0.0490025
                    Case "Sill"
                        sPartNumber = "2330"
                        fBottomBeveledAngle = -0.4375
                        fTopBeveledAngle = -0.4375
                End Select
            ElseIf bIsClassicFrame = True Then
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "2313"
                        fBottomBeveledAngle = -0.4375
                        fTopBeveledAngle = -0.4375
                    Case "LeftSide", "RightSide"
                        sPartNumber = "2300"
                        fClassic_HSideAndSillIDHTopPartWidthFudge = -0.0078125
                        fClassic_HHBottomPartWidthFudge = -0.0078125
                    Case "Sill"
                        sPartNumber = "2302"
                        fBottomBeveledAngle = -0.0625
                        fTopBeveledAngle = -0.0625
                End Select
            Else
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "2313"
                        fBottomBeveledAngle = -0.4375
                        fTopBeveledAngle = -0.4375
                    Case "LeftSide", "RightSide"
                        sPartNumber = "2300"
                        fClassic_HSideAndSillIDHTopPartWidthFudge = 0.0
                        fClassic_HHBottomPartWidthFudge = 0.0
                    Case "Sill"
                        ' Default-series sill numbering: 2304 normally, 2374 when the locator is
                        ' "No", and 2302 with -0.0625 angles when the clad profile is "Yes",
                        ' whatever the locator says.
                        sPartNumber = "2304"
                        If sThreshold = "No" Then sPartNumber = "2374"
                        fBottomBeveledAngle = -0.4375
                        fTopBeveledAngle = -0.4375
                        If sCurrentArch = "Yes" Then
                            sPartNumber = "2302"
                            fBottomBeveledAngle = -0.0625
                            fTopBeveledAngle = -0.0625
                        End If
                End Select

            End If
            ' This list is only ever appended to in this method. Each part therefore receives
            ' every instruction added so far, including those from earlier parts and earlier
            ' segments.
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sPartInteriorSpecies))
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", sPartExteriorSpecies))
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorColorFinish))


            ' This check does not test the series, so a sill of any series gets the suffix and the
            ' locator instruction when the locator is "No".
            If sThreshold = "No" And sOrientation = "Sill" Then
                sPartDescription = sPartDescription & " W/ No Locator"
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Sill Nosing Locator", sThreshold))
            End If

            'Set partGeoBOM
            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, _
                                             fClassic_HHBottomPartWidthFudge, _
                                             fTopBeveledAngle, "", "", "", _
                                              "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", oPartGeoBomCompSettings)
            'Create part
            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            'PART 1B-BlindStop -----------------------------------------------------------------------
            If bIsHSFrame = True And (sCurrentArch <> "Yes") And (sOrientation <> "Sill") Then
                ' Created only for Heritage units whose clad profile is not "Yes", and only on
                ' Head and side segments. All of these use 2306 with -0.59375 width trims and
                ' -1.34375 angle trims.
                sCategory = "Blindstop"
                sPartDescription = BOM_CreatePartDescription(sCategory, sExteriorSpecies, "", sOrientation, False)
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "2306"
                    Case "LeftSide", "RightSide"
                        sPartNumber = "2306"
                End Select

                fClassic_HSideAndSillIDHTopPartWidthFudge = -0.59375
                fBottomBeveledAngle = -1.34375
                fClassic_HHBottomPartWidthFudge = -0.59375
                fTopBeveledAngle = -1.34375
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))

                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sExteriorColorDescription))

                'Set PartGeoBOM
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, "", "", "", _
                                                 "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", oPartGeoBomCompSettings)
                'Create part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            End If

            'Part 2: Extension Jambs (4450 or 4302, 4374, 4364, 4339)---------------------------------
            sCategory = "Extension Jamb"

            sPartDescription = BOM_CreatePartDescription(sCategory, sFrameInteriorSpecies, "", sOrientation, False)

            ' "Square" selects 4450 for Head and sides and 4464 for the sill. Any other answer
            ' selects 4302 and 4375 with smaller top and sill trims.
            If sHingeStileConfig = "Square" Then
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "4450"
                    Case "LeftSide", "RightSide"
                        sPartNumber = "4450"
                    Case "Sill"
                        sPartNumber = "4464"
                End Select
                fExtJambTopFudge = 1.625

                fClassic_HHTopPartWidthFudge = 1.3125

                fClassic_HSillIDHBottomPartWidthFudge = 1.3125

                fExtJambBottomFudge = 1.3125
                fClassic_HSideAndSillIDHTopPartWidthFudge = -1.271
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = 0
                fTopBeveledAngle = 0


            Else
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "4302"
                    Case "LeftSide", "RightSide"
                        sPartNumber = "4302"
                    Case "Sill"
                        sPartNumber = "4375"
                End Select
                fExtJambTopFudge = 1.375

                fClassic_HHTopPartWidthFudge = 1.3125

                fClassic_HSillIDHBottomPartWidthFudge = 1.0625

                fExtJambBottomFudge = 1.3125

                fClassic_HSideAndSillIDHTopPartWidthFudge = -1.271
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = 0
                fTopBeveledAngle = 0
            End If


            ' Stool prep overrides the part number for every orientation, not just the sill. With
            ' High performance and stool prep "Yes", this sets 4374 and the block at 486 then
            ' replaces it with 4339 and -3.640625.
            If sStoolPrep = "Yes" Then

                sPartNumber = "4374"
                fClassic_HSideAndSillIDHTopPartWidthFudge = -3.03125
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = -1.0625
                fTopBeveledAngle = 0
            End If

            ' If stool prep is neither "Yes" nor "No", a High-performance unit matches neither
            ' performance block and keeps the part chosen above.
            If sPerformance.Contains("High") And sStoolPrep = "No" Then
                sPartNumber = "4364"
                fClassic_HSideAndSillIDHTopPartWidthFudge = -3.40625
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = -1.0625
                fTopBeveledAngle = 0

            End If
            If sPerformance.Contains("High") And sStoolPrep = "Yes" Then
                sPartNumber = "4339"
                fClassic_HSideAndSillIDHTopPartWidthFudge = -3.640625
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = -1.0625
                fTopBeveledAngle = 0

            End If

            ' The extension jamb carries the interior species with an empty exterior species.
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sFrameInteriorSpecies))
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", ""))
            oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sExteriorColorDescription))

            'Set PartGeoBOM
            CreatePartGeoBOM_GetCompSettings(fExtJambTopFudge, fClassic_HHTopPartWidthFudge, fClassic_HSillIDHBottomPartWidthFudge, fExtJambBottomFudge, _
                                             fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, "HD", "HD", "HD", _
                                             "HD", "HD", "HD", "HD", "HD", "SL", "SL", "SL", "SL", "HD", "SL", oPartGeoBomCompSettings)

            'Create part
            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            'PART 3A-Exterior Cladding (Clad Roam-1713 for Magic Frame) (5301)-------------------------------------
            If bIsClassicFrame = True And sTilt = "Traditional" Then
                'Set up parts, parts geo-bom info, etc ----
                sCategory = "Frame Cladding"

                ' Classic units whose Model answer is "Traditional" get aluminium cladding. Head
                ' and Sill set only the beveled angles, so their width trims are whatever the
                ' extension jamb block left, for example -1.271.
                sCladdingFinish = sFrameColorFinish
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "B0020"
                        fBottomBeveledAngle = 0.4825
                        fTopBeveledAngle = 0.4825
                    Case "Sill"
                        sPartNumber = "B0021"
                        fBottomBeveledAngle = 0.3125
                        fTopBeveledAngle = 0.3125
                    Case "LeftSide", "RightSide"
                        sPartNumber = "B0020"
                        fClassic_HSideAndSillIDHTopPartWidthFudge = -0.03125
                        fClassic_HHBottomPartWidthFudge = -0.03125
                End Select

                ' The finish substitution needs a part number starting with "B0", a "Polyester"
                ' finish and the exterior colour "HARTFORD GREEN" in any letter case. Then "Baked
                ' Enamel" is recorded instead of "Polyester".
                sFrneoid = sCladdingFinish
                If sPartNumber.StartsWith("B0") And (sCladdingFinish = "Polyester") And (sFrameColorCode.ToUpper = "HARTFORD GREEN") Then
                    sFrneoid = "Baked Enamel"
                End If
                sPartDescription = BOM_CreatePartDescription("Cladding", "", sFrameColorCode, sOrientation, False)
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColorCode))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFrneoid))

                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sFrameColorAbbrev))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA))

                'Set PartGeoBOM
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, _
                                                 "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oPartGeoBomCompSettings)
                'Create part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCategory, 0, oPartGeoBomCompSettings, oWindow, oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)
            End If

            ' Every Ultra unit gets a nosing. The "9999" placeholder remains only for an
            ' orientation outside the four listed.
            If bIsUltraFrame Then
                'PART 3B-EXTERIOR NOSING  (5321/5346/4999)-------------------------------------------------------
                sCategory = "Exterior Nosing"
                sPartNumber = "9999"

                Select Case sOrientation
                    Case "Sill"
                        sPartNumber = "BU302"
                    Case "Head", "LeftSide", "RightSide"
                        sPartNumber = "BU346"
                End Select


                fClassic_HSideAndSillIDHTopPartWidthFudge = -0.3046875
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = -0.3046875
                fTopBeveledAngle = 0

                ' The sill replaces the -0.3046875 trims set just above with a -0.625 width trim
                ' and zero angles. It then applies -0.125 angle deductions driven by the helper
                ' flags.
                If sOrientation = "Sill" Then
                    ' The flags start False and only the helper call can set them, so a unit the
                    ' helper reports nothing for gets a sill with no angle deductions.
                    Dim bHasSillDeduct As Boolean = False
                    Dim bHasMohawk As Boolean = False
                    Dim bHasSFH As Boolean = False
                    Dim bHasLOLeft As Boolean = False
                    Dim bHasLORight As Boolean = False
                    GetUltraDHBeveledSillHelpers(oWindow, bHasSillDeduct, bHasMohawk, bHasSFH, bHasLOLeft, bHasLORight)

                    fClassic_HSideAndSillIDHTopPartWidthFudge = -0.625
                    fBottomBeveledAngle = 0
                    fClassic_HHBottomPartWidthFudge = 0
                    fTopBeveledAngle = 0

                    ' A sill deduct affects both ends. Mohawk or a left lock-out affects only the
                    ' bottom angle, and SFH or a right lock-out only the top. With only SFH set,
                    ' the bottom angle stays 0 and the top becomes -0.125.
                    If bHasSillDeduct Or bHasMohawk Or bHasLOLeft Then
                        fBottomBeveledAngle = -0.125
                    End If
                    If bHasSillDeduct Or bHasSFH Or bHasLORight Then
                        fTopBeveledAngle = -0.125
                    End If
                End If

                sPartDescription = BOM_CreatePartDescription(sCategory, "", sFrameColorCode, sOrientation, False)
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColorCode))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFrameColorFinish))

                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sFrameColorAbbrev))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA))
                oMasterInstructionList.AddRange(AddBevelAndEdgeAngleInstructions(fEdgeAngleA, fEdgeAngleB))
                ' The three 1.34375 values are passed as literals rather than through the trim
                ' variables, so they apply to every nosing orientation.
                CreatePartGeoBOM_GetCompSettings(0, 1.34375, 1.34375, 1.34375, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, _
                                                   "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oPartGeoBomCompSettings)
                'Create PartGeoBOM part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCategory, 0, oPartGeoBomCompSettings, oWindow, oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            End If
            'Part 4: Jamb Nosing (ID 2308)--------------
            If (bIsClassicFrame Or sCurrentArch = "Yes") And (sOrientation <> "Sill") Then
                ' Classic units, and any unit whose clad profile is "Yes", get jamb nosing on Head
                ' and sides. A Heritage unit with that profile therefore gets jamb nosing instead
                ' of the blindstop.
                sCategory = "Jamb Nosing"

                sPartDescription = BOM_CreatePartDescription(sCategory, "", sExteriorSpecies, sOrientation, False)
                Select Case sOrientation
                    Case "Head"
                        sPartNumber = "2308"
                        fBottomBeveledAngle = -0.703125
                        fTopBeveledAngle = -0.703125
                    Case "LeftSide", "RightSide"
                        sPartNumber = "2308"
                        fClassic_HSideAndSillIDHTopPartWidthFudge = -0.359375
                        fClassic_HHBottomPartWidthFudge = -0.359375

                End Select

                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sFrameInteriorSpecies))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                ' Classic units mark jamb nosing "Unfinished". Other series use the exterior
                ' finish from the descriptor.
                If oWindow.SeriesName = "Classic Series" Then
                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Unfinished"))
                Else
                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColorDescription))
                End If

                'Set PartGeoBOM
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, _
                                                "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", oPartGeoBomCompSettings)

                'Create part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            End If

            'Part 5-1 Jambliner Adaptor (BU317)		-----------------------------------
            If bIsUltraFrame = True And sTilt = "Traditional" Then
                ' Ultra units whose Model answer is "Traditional" get this adaptor on Head and
                ' sides only. It uses fixed -1.03125 width trims and -1.375 angle trims.
                sCategory = "Jambliner Adaptor"
                sPartNumber = "BU317"

                If sOrientation = "Head" Or sOrientation = "LeftSide" Or _
                        sOrientation = "RightSide" Then
                    sPartDescription = BOM_CreatePartDescription(sCategory, "", sFrameColorCode, sOrientation, False)

                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColorCode))
                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFrameColorFinish))

                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode))
                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sFrameColorAbbrev))
                    oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA))
                    oMasterInstructionList.AddRange(AddBevelAndEdgeAngleInstructions(fEdgeAngleA, fEdgeAngleB))

                    'Set PartGeoBOM
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.03125, -1.375, -1.03125, -1.375, "", "", "", _
                                                       "HD", "", "", "", "", "", "", "", "", "", "", oPartGeoBomCompSettings)
                    'Create part
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCategory, 0, oPartGeoBomCompSettings, oWindow, oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

                End If
            End If

            'Part 6: Parting Stop (B5324) ----------------------------------------
            If sOrientation = "RightSide" Or sOrientation = "LeftSide" Then
                ' Every series gets a beige vinyl parting stop on each side segment. Its -1.859375
                ' width trims are literals and do not touch the trim variables.
                sPartNumber = "B5324"
                sCategory = "Parting Stop"
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Beige"))

                sPartDescription = BOM_CreatePartDescription(sCategory, "", "Beige", sOrientation, False)
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Parting Stop"))
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.859375, 0, -1.859375, 0, "", "", "", _
                                                   "SD", "", "", "", "", "", "", "SD", "", "", "", oPartGeoBomCompSettings)
                'Create part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)
            End If

            'Part 8: Waterseal (B5120 or B5078)	-----------------------------------
            If sOrientation = "Sill" Then
                ' Each sill gets a waterseal: B5120 normally, or B5078 when the performance answer
                ' contains "High". Its -0.46875 angles are applied at both ends.
                sPartNumber = "B5120"
                If sPerformance.Contains("High") Then
                    sPartNumber = "B5078"
                End If

                fClassic_HSideAndSillIDHTopPartWidthFudge = 0
                fBottomBeveledAngle = -0.46875

                fClassic_HHBottomPartWidthFudge = 0
                fTopBeveledAngle = -0.46875

                sCategory = "Waterseal"
                sPartDescription = BOM_CreatePartDescription(sCategory, "", "", sOrientation, False)
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Waterseal"))
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, _
                                                 "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oPartGeoBomCompSettings)

                'Create part
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)

            End If
            ' A screen post is added to each side only when the screen answer mentions a half or
            ' full screen, the Model answer is "Traditional", and the product name is exactly
            ' "Triple Sliding Window".
            If (sExteriorScreenConfig.Contains("Half Screen") Or sExteriorScreenConfig.Contains("Full Screen")) And
                      (sTilt = "Traditional") And (sProductName = "Triple Sliding Window") And
                      ((sOrientation = "LeftSide") Or (sOrientation = "RightSide")) Then

                sCategory = "Screen Post"
                sPartNumber = "2309"
                ' The orientation is passed as "" and the species is fixed to Maple, so both
                ' screen posts get the same description.
                sPartDescription = BOM_CreatePartDescription(sCategory, "Maple", "", "", False)

                fClassic_HSideAndSillIDHTopPartWidthFudge = -0.75
                fBottomBeveledAngle = 0
                fClassic_HHBottomPartWidthFudge = -0.75
                fTopBeveledAngle = 0
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Maple"))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "Maple"))
                oMasterInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColorCode))
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fClassic_HSideAndSillIDHTopPartWidthFudge, fBottomBeveledAngle, fClassic_HHBottomPartWidthFudge, fTopBeveledAngle, _
                                                "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oPartGeoBomCompSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCategory, 0, oPartGeoBomCompSettings, oVSACommonFrameOwner.Windows.Item(0), oAssembly, oSegs, oCurrentSeg, oMasterInstructionList)
            End If

        Next
        ' Runs once, after all segments, so the assembly's parts end in sorted order rather than
        ' in creation order.
        oAssembly.Parts.Sort()
    End Sub
End Class
