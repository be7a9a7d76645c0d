' Builds the frame bill of materials for a sliding window. It reads the unit, glass, wrapping and
' finish answers once and derives series and slider-type flags from them. It then walks the
' rotated frame segments and adds parts by each segment's orientation: jambs, extension jambs,
' stops, sill and head track parts, nosing, fillers and screen channels. Geometric parts go
' through a CreatePartGeoBOM_GetCompSettings call followed by CreatePartGeoBOM_CreatePart, while
' cut-to-length covers and hardware go through CreatePartByLookup with a computed "Cut Length"
' instruction. One instruction list and one settings variable are shared by every part call, and
' the assembly's parts are sorted once, after all segments are done.
Option Strict Off
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PK1.CustomCodeEngine


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' oSegs is ByVal, so when it is reassigned to the rotated array below, the caller's variable
    ''' is unchanged. The rotated array is what every part call in the loop receives as the full
    ''' segment set.
    ''' </summary>
    Private Sub CreateBOMParts_SlidingWindow_Frame(ByVal oWindow As AWindow,
                                                      ByVal oAssembly As MultilevelBom,
                                                      ByVal oSegs() As CompSegment)
        ' LOCAL VARIABLES
        Dim vCommon As VSACommon = oWindow.ParentCommon
        Dim bIsHeritage As Boolean
        Dim bIsUltra As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsVistaLuxeSliding As Boolean
        Dim tCSettings As CompSettings
        Dim oLI As MultilevelBomInstructionList
        Dim sGlassSquare As String
        Dim sHingingSquare As String
        Dim sGlassThickness As String
        Dim fGlassThickness As Single
        Dim sFourth As String
        Dim sUnitModel As String
        Dim sCladProfile As String
        Dim lSillNosing As String
        Dim sSillNosingLocator As String
        Dim sFrameSpecies As String
        Dim sInteriorSpecies As String
        Dim sExteriorSpecies As String
        Dim sChangeSpecies As String
        Dim sPartName As String
        Dim sStoolPrep As String
        Dim sExteriorColor As String
        Dim sFinishType As String
        Dim sExteriorFinishType As String
        Dim sAccessorie As String
        Dim sProductType As String
        Dim sColorCode As String
        Dim sColorAbbreviation As String
        Dim sColorQA As String
        Dim sFinishI As String
        Dim sFinishE As String
        Dim sProd As String
        Dim fJambDepth As Single
        Dim sPartNumber As String
        Dim sPartDescription As String
        Dim sColor As String
        Dim sSplit As String
        Dim sScreen As String
        Dim sInSideQuestion As String
        Dim iStopQty As Single
        Dim fTrimLength As Single
        Dim sSpeciesFinish As String
        Dim sPerformance As String
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        ' SETUP LOCAL VARIABLES
        'Initialize the series and whether the window is a slider
        bIsHeritage = (oWindow.SeriesName.ToString() = "Heritage Series")
        ' Series flags are exact string matches against SeriesName, so any series text other than
        ' these literals leaves every series flag False.
        bIsUltra = (oWindow.SeriesName.ToString() = "Ultra Series")

        ' The four slider flags come from separate checks. Every length branch below tests them in
        ' the order Single, Double, Triple, Quad, so if more than one were True, the first in that
        ' order decides the cut length.
        bIsSingleSliding = CC_IsSingleSliding(oWindow)
        bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
        bIsTripleSliding = CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CC_IsQuadSliding(oWindow)
        bIsVistaLuxe = (oWindow.SeriesName.ToString() = "VistaLuxe Collection")


        ' VistaLuxe units get the Ultra treatment (jambs and exterior nosing) only when they are
        ' also one of the four slider types. VB's Or and And evaluate every operand here.
        bIsVistaLuxeSliding = (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) And bIsVistaLuxe

        sProductType = CustomString("ReturnWindowProductName", Nothing, oWindow)

        'Get question values from the front end
        sCladProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "")
        sUnitModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        sChangeSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")
        ' Only the values "SAAS" and "ASSA" are tested below. They change quad-slider quantities
        ' and cut lengths, the interior stop, the inner jamb filler and the screen channel count.
        ' Any other value leaves a quad slider on the non-matching branch of each test.
        sHingingSquare = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        sFourth = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        fGlassThickness = Frac2Num(sFourth)
        sGlassSquare = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        lSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        sSillNosingLocator = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing Locator", True, "")
        fJambDepth = Frac2Num(GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, ""))
        ' sStoolPrep is tested against "Yes" for the filler, extension jamb number and trims, but
        ' against "No" for the sill weatherseal. An answer that is neither, such as an empty one,
        ' gets the non-stool-prep jamb parts and no weatherseal.
        sStoolPrep = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Stool Prep", True, "")
        sAccessorie = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        sSplit = ""
        ' The split dimension may be missing or unanswered. sSplit then stays "", and every
        ' triple-slider formula below takes its unequal-split branch, since only the exact text
        ' "1/3 - 1/3 - 1/3" selects the equal-thirds formulas.
        If oWindow.Dimensions("Sash Split") IsNot Nothing AndAlso oWindow.Dimensions("Sash Split").CurrentAnswer IsNot Nothing Then
            sSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.ToString()
        End If

        ' This one list is handed to every part-creation call in the loop, across all segments.
        ' The method itself never clears or recreates it, so what each part ends up with depends
        ' on how the called methods consume the list.
        oLI = New MultilevelBomInstructionList()

        ' sProd is passed only to the CreatePartByLookup calls. The geometric CreatePart calls do
        ' not receive it.
        sProd = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' The species, finish and color values read just below come from oAssembly.Instructions.
        ' This call is handed oAssembly first, so it must stay ahead of those reads.
        Call AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        'Fiberglass Only color items
        sFrameSpecies = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        sInSideQuestion = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        sExteriorSpecies = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        sColor = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        sExteriorFinishType = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        ' The exterior info supplies the color code, abbreviation and QA values that every
        ' aluminum part below repeats in its instructions. Both records supply the interior and
        ' exterior finish strings.
        Dim oInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim oExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        'color_code
        sColorCode = oExterior.ColorCode
        'Color_Abbrivation
        sColorAbbreviation = oExterior.ColorAbbreviation
        'color_qa
        sColorQA = oExterior.Color_QA
        'IntFinish
        sFinishI = oInterior.ColorFinish
        ' sFinishE
        sFinishE = oExterior.ColorFinish
        ' Wood parts take their "Color" instruction from sFinishType. For Heritage with a
        ' non-empty exterior finish it becomes "interior/exterior", for example "A" and "B" give
        ' "A/B". Otherwise it is the interior finish alone.
        sFinishType = sFinishI
        'Special bob for heritage
        If bIsHeritage And Not sFinishE = "" Then
            sFinishType = sFinishType & "/" & sFinishE
        End If

        ' This overwrites the wrapping accessory answer read earlier. The sill cover color choices
        ' below test this species-finish answer.
        sAccessorie = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sill Track Cover", True, "")

        'rotate the comp segs so the top is always segment 1
        oSegs = RotateCompSegments(oSegs)
        ' These are reset once, before the loop. Inside the loop sPartNumber, fTrimLength and
        ' iStopQty are reassigned part by part, and wherever a branch does not set them they keep
        ' the last value assigned, possibly from an earlier segment.
        sPartNumber = ""
        sPartName = ""
        sPartDescription = ""
        sInteriorSpecies = ""
        sSpeciesFinish = ""
        tCSettings = Nothing
        fTrimLength = 0
        iStopQty = 0

        'segment level parts, start of BOM

        Dim iIndex As Integer
        Dim iPrev As Integer
        Dim iNext As Integer
        Dim oSeg As CompSegment
        Dim oSegPrev As CompSegment
        Dim oSegNext As CompSegment
        Dim sOrient As String
        Dim sOrientPrev As String
        Dim sOrientNext As String
        Dim fMiterStart As Single
        Dim fMiterEnd As Single
        Dim fTrim As Single
        Dim fTrimAngle As Single
        Dim fTrimXform As Single
        Dim fOBTrim As Single
        Dim fOBTrimAngle As Single
        Dim fIBTrim As Single
        Dim fIBTrimAngle As Single
        Dim fBUTrim As Single
        Dim fICTrim As Single
        Dim stopQty As Object
        Dim fI As Single
        Dim fO As Single

        Dim sMullType As String
        Dim offLoc As String
        Dim sExteriorColor2 As String = Nothing
        Dim sColorFinal As String

        ' With an empty segment array the loop body never runs, and only the final sort happens.
        For iIndex = 0 To oSegs.Length - 1
            'init
            oSeg = oSegs(iIndex)

            sOrient = oSeg.Orientation.ToString
            ' Neighbours wrap around the ring of segments. With four segments, index 0 gets
            ' previous index 3, and index 3 gets next index 0.
            iPrev = iIndex - 1

            If iPrev < 0 Then
                iPrev = oSegs.Length - 1
            End If
            oSegPrev = oSegs(iPrev)
            sOrientPrev = oSegPrev.Orientation.ToString
            iNext = iIndex + 1

            If iNext > oSegs.Length - 1 Then
                iNext = 0
            End If
            oSegNext = oSegs(iNext)
            sOrientNext = oSegNext.Orientation.ToString

            'init mitering
            fMiterStart = 0
            fMiterEnd = 0

            'init trims
            fTrimAngle = 0
            fTrimXform = 0
            fOBTrimAngle = 0
            fTrim = 0
            fOBTrim = 0
            fIBTrim = 0
            fBUTrim = 0
            fIBTrimAngle = 0
            fICTrim = 0
            ' stopQty is an Object holding 5. It is converted to Single when copied into fI or fO,
            ' which Option Strict Off allows without a cast.
            stopQty = 5
            fI = 0
            fO = 0

            If sOrient = "LeftSide" Then
                ' LeftSide gives fI = 5, fO = 0; RightSide gives fI = 0, fO = 5; Head, Sill and
                ' any other orientation give 0 and 0. Only the exterior nosing's bevel and edge
                ' angle instructions use these.
                fI = stopQty
                fO = 0
            ElseIf sOrient = "RightSide" Then
                fI = 0
                fO = stopQty
            Else
                fI = 0
                fO = 0
            End If

            'jambs
            sPartName = "Jamb"

            sPartDescription = BOM_CreatePartDescription(sPartName, sInSideQuestion, "", sOrient, False)

            'Mulls
            sMullType = GetMullType(oWindow, sOrient)

            ' Ultra and VistaLuxe sliders get a Jamb part on every non-sill segment, and Sill gets
            ' none here. The Select has no case for orientations other than Head, LeftSide and
            ' RightSide, so such a segment would reuse whatever sPartNumber last held.
            If bIsUltra Or bIsVistaLuxeSliding Then
                If Not sOrient = "Sill" Then

                    Select Case sOrient
                        Case "Head"
                            sPartNumber = "2483"
                        Case "LeftSide", "RightSide"
                            sPartNumber = "2485"
                    End Select

                    fTrim = 0
                    fOBTrim = -0.4375
                    fIBTrim = -0.84375
                    fBUTrim = -0.4375

                    oLI.Add(New MultilevelBomInstruction("Interior Species", sInSideQuestion))
                    oLI.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                    oLI.Add(New MultilevelBomInstruction("Color", sFinishType))

                    ' GetCompSettings takes the four trims in its fifth to eighth arguments, plus
                    ' a row of codes, and leaves its result in tCSettings. The next CreatePart
                    ' call consumes that result. Every part built this way uses the two calls as a
                    ' pair, in this order.
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fTrim, fOBTrim, fIBTrim, fBUTrim,
                                        "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", tCSettings)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sOrient & sPartName, 0, tCSettings,
                                                vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)
                End If
            End If

            ' Every sill gets the fiberglass sill and an extension jamb filler, whatever the
            ' series.
            If sOrient = "Sill" Then
                sPartName = "Fiberglass Sill"
                sPartNumber = "B0213"

                oLI.Add(New MultilevelBomInstruction("Quantity", 1))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, True)

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0,
                                        "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Fiberglass", sPartName, 0, tCSettings,
                                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                sPartName = "Extension Jamb Filler"
                ' The filler's part number follows the stool prep answer. Its species is Pine
                ' unless Change Species is exactly "Visible and Non Visible", in which case it
                ' follows the interior species.
                If (sStoolPrep = "Yes") Then
                    sPartNumber = "2487"
                Else
                    sPartNumber = "4423"
                End If
                offLoc = "Pine"
                If sChangeSpecies = "Visible and Non Visible" Then
                    offLoc = sInSideQuestion
                End If

                oLI.Add(New MultilevelBomInstruction("Interior Species", offLoc))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, True)

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0,
                                        "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartName, 0, tCSettings,
                                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)
            End If

            'Extension Jamb
            sPartName = "Extension Jamb"

            sPartDescription = BOM_CreatePartDescription(sPartName, sInSideQuestion, "", sOrient, False)

            ' Each segment gets an extension jamb. The sill number switches to the stool-prep
            ' variant when sStoolPrep is "Yes".
            Select Case sOrient
                Case "Head"
                    sPartNumber = "4400"
                Case "LeftSide", "RightSide"
                    sPartNumber = "4401"
                Case "Sill"
                    sPartNumber = "4479"
                    If (sStoolPrep = "Yes") Then
                        sPartNumber = "4482"
                    End If
            End Select

            ' With stool prep, every orientation takes fTrim -1.71875 and fIBTrim -0.34375. Only
            ' the sill takes 0 for fOBTrim and fBUTrim, while the other sides take -1.1875 for
            ' both. Without stool prep, every orientation uses -0.34375 / -1.1875 / -0.34375 /
            ' -1.1875.
            If sStoolPrep = "Yes" Then
                If sOrient = "Sill" Then
                    fTrim = -1.71875
                    fOBTrim = 0
                    fIBTrim = -0.34375
                    fBUTrim = 0
                Else
                    fTrim = -1.71875
                    fOBTrim = -1.1875
                    fIBTrim = -0.34375
                    fBUTrim = -1.1875
                End If

            Else
                fTrim = -0.34375
                fOBTrim = -1.1875
                fIBTrim = -0.34375
                fBUTrim = -1.1875
            End If

            oLI.Add(New MultilevelBomInstruction("Interior Species", sInSideQuestion))
            oLI.Add(New MultilevelBomInstruction("Exterior Species", ""))
            oLI.Add(New MultilevelBomInstruction("Color", sFinishType))

            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, fTrim, fOBTrim, fIBTrim, fBUTrim,
                                    "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", tCSettings)
            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sOrient & sPartName, 0, tCSettings,
                                        vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)


            'Interior stop 

            If (
                sOrient = "LeftSide" And (bIsSingleSliding Or bIsDoubleSliding Or bIsQuadSliding And sHingingSquare = "SAAS") Or
                sOrient = "RightSide" And bIsQuadSliding And sHingingSquare = "SAAS"
                ) Then

                ' Reached for LeftSide on single, double or "SAAS" quad sliders, and for RightSide
                ' on "SAAS" quad sliders only. And binds tighter than Or in VB, so the "SAAS" test
                ' applies to the quad flag alone.
                sPartName = "Interior Stop"
                sPartNumber = "4417"

                sPartDescription = BOM_CreatePartDescription(sPartName, sInSideQuestion, "", sOrient, False)

                oLI.Add(New MultilevelBomInstruction("Interior Species", sInSideQuestion))
                oLI.Add(New MultilevelBomInstruction("Exterior Species", ""))
                oLI.Add(New MultilevelBomInstruction("Color", sFinishType))

                ' The stop uses fixed trims of -2.046875 and -1.6875 in the fifth and seventh
                ' arguments, whatever the stool prep.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -2.046875, 0, -1.6875, 0,
                                        "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartName, 0, tCSettings,
                                        vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                'Stop holders by the cut length of the stop
                Dim oBI As MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                ' This takes the last part in the assembly, relying on the CreatePart call just
                ' above having appended the Interior Stop. The parts are only sorted after the
                ' loop, so the last entry is still the newest one here.
                If (Not oBI Is Nothing) Then

                    Dim CutLength As Single = GetInstructionValues_Numeric(oBI.Instructions("Cut Length"))
                    Dim StopHolderWidth As Single = 1.625
                    ' FirstStopLen is 1 + 1.625/2 = 1.8125 and the minimum spacing is 12 + 1.625 =
                    ' 13.625, so at most 17.25 of cut length gets 2 holders. For example, a 40
                    ' stop gives ceiling((40 - 3.625) / 13.625) = 3, minus 1 is 2 extra, for 4
                    ' holders. A 30 stop gives 3 holders.
                    Dim FirstStopLen As Single = 1 + (StopHolderWidth / 2)
                    Dim MinimumStopLength As Single = 12 + StopHolderWidth
                    iStopQty = 2
                    If (CutLength > FirstStopLen * 2 + MinimumStopLength) Then
                        iStopQty = iStopQty + (Math.Ceiling((CutLength - (FirstStopLen * 2)) / MinimumStopLength) - 1)
                    End If

                    ' The holder's own cut length is fixed at the holder width of 1.625. The
                    ' computed count goes in as the lookup quantity.
                    oLI.Add(New MultilevelBomInstruction("Cut Length", 1.625))
                    oLI.Add(New MultilevelBomInstruction("Cut Length (Rounded)", 1.625))
                    oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartByLookup(oAssembly, "Hardware", "B5337", "5172730",
                                       "Stop Holder", iStopQty, "", "Stop Holder", "", oLI, Nothing)
                End If
            End If

            'Sill Track Inner Cover
            If sOrient = "Sill" Then
                ' The inner cover color is Black only when the accessory answer is exactly
                ' "Black", and White otherwise. When the answer is "Painted to Match Frame
                ' Interior", the description color becomes the K-Kron2 text instead.
                sExteriorColor = "Black"
                If sAccessorie <> "Black" Then
                    sExteriorColor = "White"
                End If

                sColorFinal = sExteriorColor
                If sAccessorie = "Painted to Match Frame Interior" Then
                    sColorFinal = "K-Kron2 to Match Frame Interior"
                End If

                ' The sill connector uses -1.25 trims in the sixth and eighth arguments. The head
                ' connector later in the loop uses the same values.
                sPartName = "Extension Jamb Connector"
                sPartNumber = "B5211"

                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.25, 0, -1.25,
                                        "", "", "", "", "", "", "", "", "", "SD", "", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                                        vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                sPartName = "Sill Track Inner Cover"
                sPartNumber = "B0218"

                ' The "Color" instruction stays White or Black even when painted; the painted case
                ' adds a Finish Type and a Fiberglass part class on top.
                oLI.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                oLI.Add(New MultilevelBomInstruction("Quantity", 1))
                If sAccessorie = "Painted to Match Frame Interior" Then
                    oLI.Add(New MultilevelBomInstruction("Finish Type", sColorFinal))
                    oLI.Add(New MultilevelBomInstruction("Part Class", "Fiberglass"))
                End If
                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColorFinal, sOrient, False)

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.8125, 0, -0.8125,
                                        "", "", "", "", "", "", "", "", "", "", "SD", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber,
                                            "Fiberglass", sPartName, 0, tCSettings,
                                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)
                ' The weatherseal is added only for an exact "No" stool prep answer.
                If sStoolPrep = "No" Then
                    sPartName = "Sill Weatherseal HP"
                    sPartNumber = "B0212"
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)

                    oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.25, 0, -1.25,
                                            "", "", "", "", "", "", "", "", "", "SD", "", "", "", "", tCSettings)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                                    vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)
                End If

                ' Vinyl track cover lengths split the sill run by slider type. The double slider
                ' also switches to its own part number.
                sPartName = "Vinyl Track Cover"
                sPartNumber = "B0214"
                iStopQty = 1

                oLI.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                If sAccessorie = "Painted to Match Frame Interior" Then
                    oLI.Add(New MultilevelBomInstruction("Finish Type", sColorFinal))
                    oLI.Add(New MultilevelBomInstruction("Part Class", "Fiberglass"))
                End If
                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColorFinal, sOrient, False)

                ' Single and double sliders take (L - 1.625) / 2. For L = 60 this gives 29.1875.
                If (bIsSingleSliding) Then
                    fTrimLength = (oSeg.CompLength - 1.625) / 2
                ElseIf (bIsDoubleSliding) Then
                    sPartNumber = "B0207"
                    fTrimLength = (oSeg.CompLength - 1.625) / 2
                ElseIf (bIsTripleSliding) Then
                    ' Equal thirds take L/3 - 1.010342, so L = 90 gives 28.989658. Otherwise the
                    ' length is L/2 + 0.25.
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 1.010342
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25
                    End If
                ElseIf bIsQuadSliding Then
                    ' "SAAS" quads take L/4 + 0.0625 with quantity 2; other quads take L/2 - 1.75
                    ' with quantity 1.
                    If (sHingingSquare = "SAAS") Then
                        fTrimLength = (oSeg.CompLength / 4) + 0.0625
                        iStopQty = 2
                    Else
                        fTrimLength = (oSeg.CompLength / 2) - 1.75
                    End If
                End If
                ' If none of the four slider flags is set, no branch above runs, and this cut
                ' length is whatever fTrimLength last held.
                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Fiberglass", sPartNumber, sPartNumber, sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                ' The aluminum sill cover carries the full exterior color set. Triple sliders
                ' always order 2 pieces. Quads order 2 only when the hinging is not "SAAS".
                sPartNumber = "BU208"
                sPartName = "Aluminum Track Cover"
                iStopQty = 1

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Color", sColor))
                oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                If (bIsSingleSliding) Then
                    fTrimLength = (oSeg.CompLength - 1.625) / 2
                ElseIf (bIsDoubleSliding) Then
                    sPartNumber = "BU216"
                    fTrimLength = (oSeg.CompLength - 1.625) / 2
                ElseIf (bIsTripleSliding) Then
                    ' Equal thirds take L/3 - 0.3073. Other triple splits take L/4 - 0.9375, so L
                    ' = 100 gives 24.0625.
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 0.3073
                    Else
                        fTrimLength = (oSeg.CompLength / 4) - 0.9375
                    End If
                    iStopQty = 2
                ElseIf bIsQuadSliding Then
                    If sHingingSquare = "SAAS" Then
                        fTrimLength = (oSeg.CompLength / 2) - 1.75
                    Else
                        fTrimLength = (oSeg.CompLength / 4) - 0.9375
                        iStopQty = 2
                    End If
                End If
                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                ' Each holder length is a base length minus 4. For a single or double slider with
                ' L = 60 that is 29.1875 - 4 = 25.1875.
                sPartName = "Interior Center Cover Holder"

                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                sPartNumber = "B0205"
                iStopQty = 1

                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

                If (bIsSingleSliding Or bIsDoubleSliding) Then
                    fTrimLength = ((oSeg.CompLength - 1.625) / 2) - 4
                ElseIf (bIsTripleSliding) Then
                    ' The equal-thirds holder uses 1.026042 where the vinyl cover uses 1.010342,
                    ' so here the two do not differ by exactly 4.
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 1.026042 - 4
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25 - 4
                    End If

                ElseIf (bIsQuadSliding) Then
                    If (sHingingSquare = "SAAS") Then
                        fTrimLength = (oSeg.CompLength / 4) + 0.0625 - 4
                        iStopQty = 2
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25 - 4
                    End If

                End If

                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Vinyl Component", sPartNumber, sPartNumber, sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                'OK Keeping it simple Cover mid run aluminum joints for everything but traditional slider..
                If (bIsSingleSliding Or bIsTripleSliding Or bIsQuadSliding) Then
                    ' The filler is ordered Black and Anodized, with "Black" also passed as a
                    ' lookup argument, regardless of the frame's exterior color. Its lengths reuse
                    ' the holder base formulas without the 4 deduction.
                    sPartNumber = "BU206"
                    sPartName = "Stat Sill Filler"
                    iStopQty = 1

                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                    oLI.Add(New MultilevelBomInstruction("Color", "Black"))
                    oLI.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))

                    If (bIsSingleSliding) Then
                        fTrimLength = (oSeg.CompLength - 1.625) / 2
                    ElseIf (bIsTripleSliding) Then
                        If sSplit = "1/3 - 1/3 - 1/3" Then
                            fTrimLength = (oSeg.CompLength / 3) - 1.026042
                        Else
                            fTrimLength = (oSeg.CompLength / 2) + 0.25
                        End If
                    ElseIf (bIsQuadSliding) Then
                        If sHingingSquare = "SAAS" Then
                            fTrimLength = (oSeg.CompLength / 4) + 0.0625
                            iStopQty = 2
                        Else
                            fTrimLength = (oSeg.CompLength / 2) + 0.25
                        End If
                    End If

                    oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, iStopQty, "Black", sPartName, sProd, oLI, Nothing)
                End If

                If sPerformance <> "High Performance" Then
                    Dim iNewNumber As Single = "9999"

                    sPartNumber = "BFMSL"
                    ' Non-high-performance sills get three divider plugs, each 2 per sill for
                    ' triple or quad sliders and 1 otherwise. All three share the lookup part
                    ' number and differ in the catalog number and name passed.
                    If (bIsTripleSliding Or bIsQuadSliding) Then
                        iStopQty = 2
                    Else
                        iStopQty = 1
                    End If

                    sPartName = "Plug 1 Sill Track Divider"
                    iNewNumber = "5175730"
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                    CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sPartNumber, "5175730", sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                    sPartName = "Plug 2 Sill Track Divider"
                    iNewNumber = "5176820"
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                    CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sPartNumber, "5176820", sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                    sPartName = "Plug 3 Sill Track Divider"
                    iNewNumber = "5177070"
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                    CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sPartNumber, "5177070", sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)
                End If
            End If

            ' Head segments get the wood track filler and an extension jamb connector, plus the
            ' track covers and channels further down.
            If sOrient = "Head" Then

                sPartName = "Head Track Filler"
                sPartNumber = "4420"

                sPartDescription = BOM_CreatePartDescription(sPartName, sInSideQuestion, "", sOrient, False)

                oLI.Add(New MultilevelBomInstruction("Interior Species", sInSideQuestion))
                oLI.Add(New MultilevelBomInstruction("Color", sFinishType))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.75, 0, -0.75,
                                        "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartName, 0, tCSettings,
                                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                sPartName = "Extension Jamb Connector"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)
                sPartNumber = "B5211"

                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' Only the head connector adds a "Component Part Name" instruction. The sill
                ' connector above does not.
                oLI.Add(New MultilevelBomInstruction("Component Part Name", "Extension Jamb Connector"))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.25, 0, -1.25,
                                        "", "", "", "", "", "", "", "", "", "SD", "", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

            End If

            'HIC frames

            If (bIsUltra Or bIsVistaLuxeSliding) Then

                ' "9999" is set before the Select, so an orientation outside the four cases gets
                ' that number rather than the previous part's.
                sPartName = "Exterior Nosing"
                sPartNumber = "9999"
                Select Case sOrient
                    Case "Head"
                        sPartNumber = "BU200"
                    Case "LeftSide", "RightSide"
                        sPartNumber = "BU201"
                    Case "Sill"
                        sPartNumber = "BU203"
                End Select

                fTrim = -0.65625
                fOBTrim = 0
                fIBTrim = 0
                fBUTrim = 0

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Color", sColor))
                oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                ' The bevel and edge angle instructions come from the fI/fO pair set at the top of
                ' the loop, so only side segments get non-zero values.
                oLI.AddRange(AddBevelAndEdgeAngleInstructions(fI, fO))

                ' The nosing is the only part here with non-zero values in the second to fourth
                ' settings arguments (1.34375 each). It also passes oWindow rather than
                ' vCommon.Windows(0).
                CreatePartGeoBOM_GetCompSettings(0, 1.34375, 1.34375, 1.34375, fTrim, fOBTrim, fIBTrim, fBUTrim,
                                        "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, tCSettings,
                    oWindow, oAssembly, oSegs, oSeg, oLI)
            End If

            'Inner Jamb filler and holder for sliding windows
            If ((sOrient = "LeftSide" And (bIsSingleSliding Or bIsDoubleSliding)) Or
            (sOrient = "LeftSide" Or sOrient = "RightSide") And (bIsTripleSliding Or bIsQuadSliding And sHingingSquare = "ASSA")) Then

                ' The block runs for LeftSide on single or double sliders, and for both sides on
                ' triple sliders or "ASSA" quads. Triple and "ASSA" quads get quantity 2, which
                ' goes into the "Quantity" instruction below.
                iStopQty = 1
                If bIsTripleSliding Or bIsQuadSliding And sHingingSquare = "ASSA" Then
                    iStopQty = 2
                End If

                sPartName = "Inner Jamb Filler"
                sPartNumber = "BU207"

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Quantity", iStopQty))
                oLI.Add(New MultilevelBomInstruction("Color", sColor))
                oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.8671875, 0, -1.8671875, 0,
                                        "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, tCSettings,
                    vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                ' The holder and the weatherstrip reuse the filler's -1.8671875 trims, so all
                ' three come out the same length.
                sPartNumber = "B0206"
                sPartName = "Inner Jamb Filler Holder"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)

                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.8671875, 0, -1.8671875, 0,
                                        "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                    vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)


                sPartNumber = "B5099"
                sPartName = "Inner Jamb Filler Wstp"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)

                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oLI.Add(New MultilevelBomInstruction("Color", "Black"))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.8671875, 0, -1.8671875, 0,
                                        "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                    vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

            End If

            'track Covers
            If (sOrient = "Head") Then
                ' The head track base uses -0.75 trims, matching the head track filler above.
                sPartNumber = "B0204"
                sPartName = "Head Track Base"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", "", sOrient, False)

                oLI.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.75, 0, -0.75,
                                        "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Component", sPartName, 0, tCSettings,
                            vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                sPartNumber = "BU205"
                sPartName = "Aluminum Track Cover"
                iStopQty = 1

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Color", sColor))
                oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                ' Head cover lengths deduct 1.5 where the sill deducts 1.625. For L = 60, (60 -
                ' 1.5) / 2 = 29.25.
                If (bIsSingleSliding) Then
                    fTrimLength = (oSeg.CompLength - 1.5) / 2
                ElseIf (bIsDoubleSliding) Then
                    sPartNumber = "BU215"
                    fTrimLength = (oSeg.CompLength - 1.5) / 2
                ElseIf (bIsTripleSliding) Then
                    iStopQty = 2
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 0.2448
                    Else
                        ' Triple sliders always order 2 head covers, at L/3 - 0.2448 for equal
                        ' thirds or L/4 - 0.875 otherwise. Quads order 2 only when the hinging is
                        ' not "SAAS".
                        fTrimLength = (oSeg.CompLength / 4) - 0.875
                    End If
                ElseIf (bIsQuadSliding) Then
                    If (sHingingSquare = "SAAS") Then
                        fTrimLength = (oSeg.CompLength / 2) - 1.75
                    Else
                        iStopQty = 2
                        fTrimLength = (oSeg.CompLength / 4) - 0.875
                    End If
                End If
                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                sPartName = "Wood Track Cover"
                sPartNumber = "4421"
                iStopQty = 1

                sPartDescription = BOM_CreatePartDescription(sPartName, sInSideQuestion, "", sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Interior Species", sInSideQuestion))
                oLI.Add(New MultilevelBomInstruction("Color", sFinishType))

                ' The wood cover mirrors the vinyl sill cover formulas with a 1.5 base and 0.125
                ' for "SAAS" quads. For example, a "SAAS" quad with L = 80 gives 20.125 with
                ' quantity 2.
                If (bIsSingleSliding Or bIsDoubleSliding) Then
                    fTrimLength = ((oSeg.CompLength - 1.5) / 2)
                ElseIf (bIsTripleSliding) Then
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 1.0103
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25
                    End If
                ElseIf (bIsQuadSliding) Then
                    If (sHingingSquare = "SAAS") Then
                        iStopQty = 2
                        fTrimLength = (oSeg.CompLength / 4) + 0.125
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25
                    End If
                End If
                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, iStopQty, "", sPartName, sProd, oLI, Nothing)

                sPartNumber = "BU211"
                sPartName = "Head Channel Inner Sash"

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Color", "Black"))
                oLI.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))


                ' The inner-sash channel is built from segment geometry with fixed -0.75 trims,
                ' not from a computed cut length.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -0.75, 0, -0.75,
                                        "", "", "", "SD", "", "", "", "", "", "", "", "", "", "", tCSettings)
                CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, tCSettings,
                    vCommon.Windows(0), oAssembly, oSegs, oSeg, oLI)

                sPartNumber = "BU211"
                sPartName = "Head Channel Outer Sash"

                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                oLI.Add(New MultilevelBomInstruction("Color", "Black"))
                oLI.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))

                ' iStopQty is not reset before this part, so it carries the wood track cover's
                ' quantity unless the "SAAS" quad branch sets 2. The double slider uses the full L
                ' - 1.5 here rather than half.
                If (bIsSingleSliding) Then
                    fTrimLength = ((oSeg.CompLength - 1.5) / 2)
                ElseIf (bIsDoubleSliding) Then
                    fTrimLength = (oSeg.CompLength - 1.5)
                ElseIf (bIsTripleSliding) Then
                    If sSplit = "1/3 - 1/3 - 1/3" Then
                        fTrimLength = (oSeg.CompLength / 3) - 1.026042
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25
                    End If
                ElseIf (bIsQuadSliding) Then
                    If (sHingingSquare = "SAAS") Then
                        iStopQty = 2
                        fTrimLength = (oSeg.CompLength / 4) + 0.125
                    Else
                        fTrimLength = (oSeg.CompLength / 2) + 0.25
                    End If
                End If
                oLI.Add(New MultilevelBomInstruction("Cut Length", fTrimLength))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, iStopQty, "Black", sPartName, sProd, oLI, Nothing)


            End If

            'screen channel
            If (sOrient = "LeftSide" Or sOrient = "RightSide") Then
                ' Both sides get a screen channel unless the answer is "No Screen - No Prep". The
                ' quantity is 2 only for a "Half" screen on a triple slider or an "ASSA" quad.
                sPartNumber = "9999"
                sPartName = "Screen Channel"
                iStopQty = 1

                If sScreen.Contains("Half") And (bIsTripleSliding Or bIsQuadSliding And sHingingSquare = "ASSA") Then
                    iStopQty = 2
                End If

                If sScreen <> "No Screen - No Prep" Then
                    ' A double slider, or any answer containing "Full", takes the BU213 channel
                    ' with -1.0390625 trims. Other screens take B1315 with -1.8671875 trims,
                    ' except a retractable screen, which adds no channel.
                    If (bIsDoubleSliding) Or sScreen.Contains("Full") Then
                        sPartNumber = "BU213"

                        sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                        oLI.Add(New MultilevelBomInstruction("Quantity", iStopQty))
                        oLI.Add(New MultilevelBomInstruction("Color", sColor))
                        oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                        oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                        oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                        oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.0390625, 0, -1.0390625, 0,
                                                "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", tCSettings)

                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, tCSettings,
                                    oWindow, oAssembly, oSegs, oSeg, oLI)
                    ElseIf sScreen <> "Retractable Screen" Then
                        sPartNumber = "B1315"

                        sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrient, False)
                        oLI.Add(New MultilevelBomInstruction("Quantity", iStopQty))
                        oLI.Add(New MultilevelBomInstruction("Color", sColor))
                        oLI.Add(New MultilevelBomInstruction("Finish Type", sExteriorFinishType))
                        oLI.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
                        oLI.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
                        oLI.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -1.8671875, 0, -1.8671875, 0,
                                                "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCSettings)
                        CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, tCSettings,
                        oWindow, oAssembly, oSegs, oSeg, oLI)
                    End If

                End If

            End If

        Next iIndex

        ' Sorting runs only after every segment is done, which keeps the last-part lookup for the
        ' stop holders valid inside the loop.
        oAssembly.Parts.Sort()

    End Sub

End Class
