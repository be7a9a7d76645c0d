' Builds assembly instructions for window units: nail-fin removal for each frame edge, saw, welder
' and color codes for frame and sash assemblies, and two helper checks.
' NailFinRemovalInstructions_VistaLuxe_OLD reads the nailing-fin answer and the window's mull
' lists. It measures how much of each edge the mulls cover and appends four nail-fin instructions,
' plus a floor-sill routing one when needed, through AddNewAssemblyInstruction.
' AddForgent_Saw_Welding_ColorCodeInstructions derives codes from the window's answers, dimensions
' and finishes, then writes them on the assembly and again on each of its parts.
' CheckIfHeadSillsCombinedOnReports pairs a head or sill part with its opposite piece by part ID,
' and CheckIfRadiusWrapping tests a mull group for a radius-head window.
Imports System.Math
Imports WeltaRia.ProductLibrary
Imports TormeVex
Imports WeltaRia
Imports System.Text.RegularExpressions

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    Private Sub NailFinRemovalInstructions_VistaLuxe_OLD(ByVal oWindow As AWindow, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oUnitAssembly As MultilevelBom)
        ' Each of the four edge results keeps "No Removal" unless the fin is not built, mulls
        ' cover that edge, or, for the sill only, a floor-sill offset applies.
        Dim sHeadRemovalInstructions As String = "No Removal"
        Dim sSillRemovalInstructions As String = "No Removal"
        Dim sLeftSideRemovalInstructions As String = "No Removal"
        Dim sRightSideRemovalInstructions As String = "No Removal"
        Dim sBuildNailFin As String = ""
        ' Despite its prefix this holds a Single; any value above zero read from the custom value
        ' forces sill removal further down.
        Dim sReturnFloorSill As Single
        '***Do we need to remove the nailing flange?
        Dim oVSAWrapping As VSAWrapping = oWindow.ParentWrapping
        Dim sREQARStrings(1) As String
        sREQARStrings(0) = "Casing-Jambs-Trim"
        sREQARStrings(1) = "Nailing Fin"
        ' Reads the current back-end answer to the Nailing Fin question on the window's parent
        ' wrapping. Only the exact string "No" strips all four fins; every other answer goes on to
        ' the mull coverage checks.
        sBuildNailFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oVSAWrapping, sREQARStrings(0), sREQARStrings(1), True)
        If sBuildNailFin = "No" Then
            sLeftSideRemovalInstructions = "Remove"
            sRightSideRemovalInstructions = "Remove"
            sHeadRemovalInstructions = "Remove"
            sSillRemovalInstructions = "Remove"
        Else
            Dim fPartialRemoved As Single = 0
            ' The left edge runs vertically from StartY to EndY, so its coverage is measured in Y.
            Dim lLStartEdge As Single = oWindow.StartY
            Dim lLEndEdge As Single = oWindow.EndY
            ' On a left-facing window that has a Frame Short Side dimension, the edge end is
            ' pulled in by full height minus short side. For example, StartY 0, EndY 60, Height 60
            ' and short side 40 make the left edge run from 0 to 40.
            If oWindow.Facing = FacingTypes.Left Then
                Dim oShortSide As Dimension = oWindow.Dimensions.Item("Frame Short Side")
                If Not oShortSide Is Nothing Then
                    '***Remove futile Shortside
                    lLEndEdge -= oWindow.Height - oShortSide.Value
                End If
            End If
            '***Check for Partials on LB
            For Each oMull As Mull In oWindow.LeftMulls
                '**Get Mulls in unit to remove side-flange
                Dim bMullIsCombination As Boolean = False
                ' Every mull type other than BuildOut counts toward fin removal; build-out mulls
                ' never change the result.
                If oMull.MullType <> MullTypes.BuildOut Then bMullIsCombination = True
                If bMullIsCombination Then
                    '***Get Start & End Point of Operable Mull
                    Dim lMullStart As Single = lLStartEdge
                    ' Each mull is clipped to the edge range. With an edge from 0 to 40 and a mull
                    ' from 30 to 55, the counted span is 30 to 40, giving 10.
                    If oMull.StartY > lLStartEdge Then
                        lMullStart = oMull.StartY
                    End If
                    Dim lMullEnd As Single = lLEndEdge
                    If oMull.EndY < lLEndEdge Then
                        lMullEnd = oMull.EndY
                    End If
                    Dim lDiff As Single = lMullEnd - lMullStart
                    ' Mulls lying wholly outside the edge give a zero or negative span and are
                    ' skipped. Spans from separate mulls are added, so overlapping mulls can push
                    ' the total past the edge length.
                    If lDiff > 0 Then fPartialRemoved += lDiff
                End If
            Next
            '***Set Instructions Based on Results
            If fPartialRemoved > 0 Then
                ' Full removal applies when coverage equals the edge length within
                ' SinglesAreEqual's tolerance, or exceeds it. Otherwise the covered length is
                ' written: an edge from 0 to 48 with one mull from 10 to 30 gives "Partial Removal
                ' (20")".
                If CommonConstants.SinglesAreEqual(fPartialRemoved, lLEndEdge - lLStartEdge) Or fPartialRemoved > lLEndEdge - lLStartEdge Then
                    sLeftSideRemovalInstructions = "Remove"
                Else
                    ' The doubled quote inside the literal emits one double-quote character after
                    ' the number. The Single uses VB's default string conversion, so fractional
                    ' lengths keep their decimals, e.g. 12.5.
                    sLeftSideRemovalInstructions = "Partial Removal (" & fPartialRemoved & """)"
                End If
            End If
            ' Reset before the right edge so that left coverage is not carried over.
            fPartialRemoved = 0
            Dim lRStartEdge As Single = oWindow.StartY
            Dim lREndEdge As Single = oWindow.EndY
            ' Mirrors the left side; the short-side trim applies only when the window faces right.
            If oWindow.Facing = FacingTypes.Right Then
                Dim oShortSide As Dimension = oWindow.Dimensions.Item("Frame Short Side")
                If Not oShortSide Is Nothing Then
                    '***Remove futile Shortside
                    lREndEdge -= oWindow.Height - oShortSide.Value
                End If
            End If
            '***Check for Partials on RB
            For Each oMull As Mull In oWindow.RightMulls
                '**Get Mulls in unit to remove side-flange
                Dim bMullIsCombination As Boolean = False
                ' Same BuildOut exclusion and clipping as the left edge, now against the possibly
                ' trimmed right edge range.
                If oMull.MullType <> MullTypes.BuildOut Then bMullIsCombination = True

                If bMullIsCombination Then
                    '***Get Start & End Point of Operable Mull
                    Dim lMullStart As Single = lRStartEdge
                    If oMull.StartY > lRStartEdge Then
                        lMullStart = oMull.StartY
                    End If
                    Dim lMullEnd As Single = lREndEdge
                    If oMull.EndY < lREndEdge Then
                        lMullEnd = oMull.EndY
                    End If
                    Dim lDiff As Single = lMullEnd - lMullStart
                    If lDiff > 0 Then fPartialRemoved += lDiff
                End If
            Next
            '***Set Instructions Based on Results
            If fPartialRemoved > 0 Then
                ' Same full-versus-partial test as the left side, using the right edge's own span.
                If CommonConstants.SinglesAreEqual(fPartialRemoved, lREndEdge - lRStartEdge) Or fPartialRemoved > lREndEdge - lRStartEdge Then
                    sRightSideRemovalInstructions = "Remove"
                Else
                    sRightSideRemovalInstructions = "Partial Removal (" & fPartialRemoved & """)"
                End If
            End If
            fPartialRemoved = 0
            ' Head coverage is measured horizontally from StartX to EndX with no short-side trim.
            ' With no top mulls the whole block is skipped and the head stays "No Removal".
            If oWindow.TopMulls.Count > 0 Then
                For Each oMull As Mull In oWindow.TopMulls
                    Dim bMullIsCombination As Boolean = False
                    If oMull.MullType <> MullTypes.BuildOut Then bMullIsCombination = True
                    '**Get Mulls in unit to remove side-flange
                    If bMullIsCombination Then

                        '***Get Start & End Point of Operable Mull
                        Dim lMullStart As Single = oWindow.StartX
                        ' Mull X extents are clipped to the window's X range in the same way as
                        ' the side edges are clipped in Y.
                        If oMull.StartX > oWindow.StartX Then
                            lMullStart = oMull.StartX
                        End If
                        Dim lMullEnd As Single = oWindow.EndX
                        If oMull.EndX < oWindow.EndX Then
                            lMullEnd = oMull.EndX
                        End If
                        Dim lDiff As Single = lMullEnd - lMullStart
                        If lDiff > 0 Then fPartialRemoved += lDiff
                    End If
                Next
                '***Set Instructions Based on Results
                If fPartialRemoved > 0 Then
                    ' Coverage is compared with oWindow.Width, not with EndX minus StartX. With
                    ' Width 36, top mulls covering 36 give "Remove" and covering 18 give "Partial
                    ' Removal (18")".
                    If CommonConstants.SinglesAreEqual(fPartialRemoved, oWindow.Width) Or fPartialRemoved > oWindow.Width Then
                        sHeadRemovalInstructions = "Remove"
                    Else
                        sHeadRemovalInstructions = "Partial Removal (" & fPartialRemoved & """)"
                    End If
                End If
                ' Reset so that sill coverage starts from zero.
                fPartialRemoved = 0
            End If
            ' The sill uses the same horizontal clipping and Width comparison as the head, over
            ' BottomMulls.
            If oWindow.BottomMulls.Count > 0 Then
                For Each oMull As Mull In oWindow.BottomMulls
                    Dim bMullIsCombination As Boolean = False
                    If oMull.MullType <> MullTypes.BuildOut Then bMullIsCombination = True
                    '**Get Mulls in unit to remove side-flange
                    If bMullIsCombination Then

                        '***Get Start & End Point of Operable Mull
                        Dim lMullStart As Single = oWindow.StartX
                        If oMull.StartX > oWindow.StartX Then
                            lMullStart = oMull.StartX
                        End If
                        Dim lMullEnd As Single = oWindow.EndX
                        If oMull.EndX < oWindow.EndX Then
                            lMullEnd = oMull.EndX
                        End If
                        Dim lDiff As Single = lMullEnd - lMullStart
                        If lDiff > 0 Then fPartialRemoved += lDiff
                    End If
                Next
                '***Set Instructions Based on Results
                If fPartialRemoved > 0 Then
                    If CommonConstants.SinglesAreEqual(fPartialRemoved, oWindow.Width) Or fPartialRemoved > oWindow.Width Then
                        sSillRemovalInstructions = "Remove"
                    Else
                        sSillRemovalInstructions = "Partial Removal (" & fPartialRemoved & """)"
                    End If
                End If
                fPartialRemoved = 0
            End If
        End If
        '***Combine Sills and send Floor Sill Seat Length Info to Production
        sReturnFloorSill = CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
        If sReturnFloorSill > 0 Then
            sSillRemovalInstructions = "Remove"
            ' Appended before the four nail-fin instructions, so it comes first in the assembly's
            ' instruction order.
            AddNewAssemblyInstruction(oUnitAssembly, "Route for Floor Sill", "Yes")
        End If
        ' The four edge results are always written, in head, sill, left, right order, once all
        ' overrides are settled.
        AddNewAssemblyInstruction(oUnitAssembly, "Nailfin Head", sHeadRemovalInstructions)
        AddNewAssemblyInstruction(oUnitAssembly, "Nailfin Sill", sSillRemovalInstructions)
        AddNewAssemblyInstruction(oUnitAssembly, "Nailfin Left Side", sLeftSideRemovalInstructions)
        AddNewAssemblyInstruction(oUnitAssembly, "Nailfin Right Side", sRightSideRemovalInstructions)
    End Sub


    ''' <summary>
    ''' Returns False for a part that is neither head nor sill. For the first assembly part that is
    ''' the opposite piece, the Hung, Casement and Patio lines return whether the two part IDs
    ''' match. On other production lines the loop keeps going, and when nothing decides, the result
    ''' is True.
    ''' </summary>
    Private Function CheckIfHeadSillsCombinedOnReports(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, _
                                                      ByVal oPart1 As MultilevelBomPart) As Boolean

        Dim oPart2 As MultilevelBomPart
        ' Default answer when no opposite piece exists or the production line has no rule; a head
        ' part in an assembly with no sill part returns True.
        Dim bCombined As Boolean = True
        Dim bDescriptionMatch As Boolean
        ' The production line is looked up before the description test, so it is fetched even for
        ' parts that return False at once.
        Dim sProductionLine As String = Me.GetProductionLine_Units_Vinyl(oWindow)
        ' Matching is by case-sensitive substring, so "Head" anywhere in a longer description
        ' qualifies.
        If Not oPart1.Description.Contains("Head") And Not oPart1.Description.Contains("Sill") Then Return False
        For Each oPart2 In oAssembly.Parts
            ' And binds tighter than Or, so this reads as head-with-sill or sill-with-head. These
            ' VB operators evaluate both sides without short-circuiting.
            If oPart1.Description.Contains("Head") And oPart2.Description.Contains("Sill") Or _
                oPart1.Description.Contains("Sill") And oPart2.Description.Contains("Head") Then

                ' On the listed lines only the first opposite piece reached decides; later parts
                ' are never examined.
                Select Case sProductionLine
                    Case "Hung Line"
                        '***Need to Match PartIDs
                        bDescriptionMatch = (oPart1.ID = oPart2.ID)
                        Return bDescriptionMatch
                    ' Casement and Patio lines use the same ID rule as the Hung line.
                    Case "Casement Line", "Patio Line"
                        '***Need to Match PartIDs
                        bDescriptionMatch = (oPart1.ID = oPart2.ID)
                        Return bDescriptionMatch
                End Select
            End If
        Next

        Return bCombined
    End Function

    ''' <summary>
    ''' Derives saw, welder, process and color codes for one frame or sash assembly. It records them
    ''' twice: six instructions on the assembly and six EDI instructions on each of its parts. An
    ''' assembly whose name contains neither "Frame" nor "Sash" receives nothing.
    ''' </summary>
    Private Sub AddForgent_Saw_Welding_ColorCodeInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        '***Get ProductLine
        Dim sProductLine As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sSawCode, sWelderCode, sSawProcessCode, _
            sWelderProcessCode As String
        ' All four codes start empty, so any branch that matches nothing still writes an
        ' instruction, with an empty value.
        sSawCode = ""
        sWelderCode = ""
        sSawProcessCode = ""
        sWelderProcessCode = ""

        Dim sWindowType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", _
                                            "Model", True)
        Dim sUnittype As String
        Dim sHinging As String

        ' Unit type selects the Frame Only overrides for frames and the Complete Unit or Sash Only
        ' paths for sashes. Any other unit type leaves the sash welder process code empty.
        sUnittype = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' Hinging is read only for Sliding Window sashes, where "AF" picks the STD codes and any
        ' other value the REV codes.
        sHinging = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' Each call reads one member and side. Only the frame exterior feeds the color code, while
        ' all four finishes feed the film flags.
        Dim sExtSalesLine As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
        Dim sExtColorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        Dim sSashColorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish
        Dim sExtMemberSpecies As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
        Dim sIntColorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        Dim sSashIntColorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
        Dim sSalesLine As String = ""
        Dim sColorCodeBarrier As String = ""
        Dim sSubUnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", _
                                                    "Sub Unit Type", True)
        Dim sAssemblyName As String = oAssembly.Name
        Dim bForgent2_0 As Boolean = False
        ' The Forgent 2.0 flag changes only frame welder codes, and only for the double hung and
        ' sliding lines, e.g. DHF10 becomes DHF20.
        If CSSharedFunctions.CC_IsForgent2_0(oWindow) Then bForgent2_0 = True
        '***Determine if Sash Split and its evenness
        Dim bSashSplitUneven As Boolean = False
        ' A missing Dimensions collection or Sash Split dimension leaves the split treated as
        ' even; any answer text other than "Even" marks it uneven.
        If Not oWindow.Dimensions Is Nothing Then
            If Not oWindow.Dimensions.Item("Sash Split") Is Nothing Then
                Dim sDimAnswer As Object = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
                If sDimAnswer <> "Even" Then
                    bSashSplitUneven = True
                End If
            End If

        End If
        ' Interior finishes set bHasFilm and exterior finishes set bHasFilmonSashorFrame. Every
        ' later use ORs the two, so Film on any of the four finishes selects the film variant of a
        ' sash welder code.
        Dim bHasFilm As Boolean = False
        Dim bHasFilmonSashorFrame As Boolean = False
        If sIntColorFinish = "Film" Then bHasFilm = True
        If sSashIntColorFinish = "Film" Then bHasFilm = True
        If sExtColorFinish = "Film" Then bHasFilmonSashorFrame = True
        If sSashColorFinish = "Film" Then bHasFilmonSashorFrame = True
        ' The sales-line key is the base color alone when the exterior finish is "None". Otherwise
        ' it is the color, then " | ", then the base color: Color "Bronze" with base "Cloud" gives
        ' "Bronze | Cloud" and barrier code "7B".
        If sExtColorFinish = "None" Then
            sSalesLine = sExtSalesLine
        Else
            sSalesLine = sExtMemberSpecies & " | " & sExtSalesLine
        End If
        ' Keys not listed leave the barrier code empty, and that empty value is still written to
        ' every part.
        Select Case sSalesLine
            Case "Cloud"
                sColorCodeBarrier = "07"
            Case "Sahara"
                sColorCodeBarrier = "08"
            Case "Bronze | Cloud"
                sColorCodeBarrier = "7B"
            Case "Midnight | Cloud"
                sColorCodeBarrier = "7M"
            Case "Bronze | Sahara"
                sColorCodeBarrier = "8B"
            Case "Midnight | Sahara"
                sColorCodeBarrier = "8M"
        End Select


        '***Determine if MainFrame
        If oAssembly.Name.Contains("Frame") Then
            ' Only the local copy used in the welding schedule message becomes "Frame";
            ' oAssembly.Name itself is unchanged.
            sAssemblyName = "Frame"
            sSawCode = "S1"
            ' Each Direct Set line gets its own saw process code, while the sliding lines reuse
            ' the double hung code FORDH.
            Select Case sProductLine
                Case "Casement", "Awnings"
                    sSawProcessCode = "FORCA"
                Case "Casement/Awning Picture Sash Set"
                    sSawProcessCode = "FORCA"
                Case "Casement/Awning Direct Set"
                    sSawProcessCode = "FORDS"
                Case "Double Hung"
                    sSawProcessCode = "FORDH"
                Case "Double Hung Studio Sash Set"
                    sSawProcessCode = "FORDH"
                Case "Double Hung Direct Set"
                    sSawProcessCode = "FODDS"
                Case "Sliding Window", "Triple Sliding Window"
                    sSawProcessCode = "FORDH"
            End Select
            sWelderCode = "W5"
            ' Base welder process codes end in 10 or 20. The Frame Only block below replaces them
            ' with their 11 or 21 counterparts, so it must run after this selection.
            Select Case sProductLine
                Case "Casement", "Awnings"
                    sWelderProcessCode = "CAF10"
                Case "Casement/Awning Picture Sash Set"
                    sWelderProcessCode = "CAF10"
                Case "Casement/Awning Direct Set"
                    sWelderProcessCode = "CDR10"
                Case "Double Hung"
                    If bForgent2_0 Then
                        sWelderProcessCode = "DHF20"
                    Else
                        sWelderProcessCode = "DHF10"
                    End If
                Case "Double Hung Studio Sash Set"
                    If bForgent2_0 Then
                        sWelderProcessCode = "DHF20"
                    Else
                        sWelderProcessCode = "DHF10"
                    End If
                Case "Double Hung Direct Set"
                    If bForgent2_0 Then
                        sWelderProcessCode = "DDR20"
                    Else
                        sWelderProcessCode = "DDR10"
                    End If
                Case "Sliding Window", "Triple Sliding Window"
                    If bForgent2_0 Then
                        sWelderProcessCode = "DHF20"
                    Else
                        sWelderProcessCode = "DHF10"
                    End If
            End Select
            ' Overwrites the base code only for the listed product lines; a Frame Only Double Hung
            ' on Forgent 2.0 ends with DHF21 instead of DHF20.
            If sUnittype = "Frame Only" Then
                Select Case sProductLine
                    Case "Casement", "Awnings"
                        sWelderProcessCode = "CAF11"
                    Case "Casement/Awning Picture Sash Set"
                        sWelderProcessCode = "CAF11"
                    Case "Casement/Awning Direct Set"
                        sWelderProcessCode = "CDR11"
                    Case "Double Hung"
                        If bForgent2_0 Then
                            sWelderProcessCode = "DHF21"
                        Else
                            sWelderProcessCode = "DHF11"
                        End If
                    Case "Double Hung Studio Sash Set"
                        If bForgent2_0 Then
                            sWelderProcessCode = "DHF21"
                        Else
                            sWelderProcessCode = "DHF11"
                        End If
                    Case "Double Hung Direct Set"
                        If bForgent2_0 Then
                            sWelderProcessCode = "DDR21"
                        Else
                            sWelderProcessCode = "DDR11"
                        End If
                    Case "Sliding Window", "Triple Sliding Window"
                        If bForgent2_0 Then
                            sWelderProcessCode = "DHF21"
                        Else
                            sWelderProcessCode = "DHF11"
                        End If
                End Select
            End If
            '***Set Instructions for EDI
            Dim oWeldingSchedulingMsg As New MultilevelBomInstruction("1153M - Welding Schedule", sAssemblyName)
            oAssembly.Instructions.Add(oWeldingSchedulingMsg)
            '***Add 1154M Label Message
            Dim oWeldingLabelMsg As New MultilevelBomInstruction("1154M - Move Label", sWelderCode)
            oAssembly.Instructions.Add(oWeldingLabelMsg)
            Dim oSawCodeInstruction As New MultilevelBomInstruction("Saw Code", sSawCode)
            oAssembly.Instructions.Add(oSawCodeInstruction)
            Dim oWelderCodeInstruction As New MultilevelBomInstruction("Welder Code", sWelderCode)
            oAssembly.Instructions.Add(oWelderCodeInstruction)
            Dim oSawProcessCodeInstruction As New MultilevelBomInstruction("Saw ProcessCode", sSawProcessCode)
            oAssembly.Instructions.Add(oSawProcessCodeInstruction)
            Dim oWelderProcessCodeInstruction As New MultilevelBomInstruction("Welder Process Code", sWelderProcessCode)
            oAssembly.Instructions.Add(oWelderProcessCodeInstruction)
        ElseIf oAssembly.Name.Contains("Sash") Then
            ' The sash path uses saw S4 and welder W2. The Direct Set lines have no sash saw case,
            ' so their saw process code stays empty.
            sAssemblyName = "Sash"
            sSawCode = "S4"
            Select Case sProductLine
                Case "Casement", "Awnings"
                    sSawProcessCode = "CAS001"
                Case "Casement/Awning Picture Sash Set"
                    sSawProcessCode = "CAS001"
                Case "Double Hung"
                    sSawProcessCode = "DHS004"
                Case "Double Hung Studio Sash Set"
                    sSawProcessCode = "DHS004"
                Case "Sliding Window", "Triple Sliding Window"
                    sSawProcessCode = "DHS004"
            End Select
            sWelderCode = "W2"
            ' The welder process code depends on product line, unit type and film, and for some
            ' lines also on the sash split and on the words Top, Left, Right or Center in the
            ' assembly name.
            Select Case sProductLine
                Case "Casement", "Awnings"
                    ' Casement and awning sashes: Complete Unit gives CAS02, or LCAS2 with film;
                    ' Sash Only gives CAS01, or LCAS1 with film.
                    If sUnittype = "Complete Unit" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LCAS2"
                        Else
                            sWelderProcessCode = "CAS02"
                        End If
                    ElseIf sUnittype = "Sash Only" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LCAS1"
                        Else
                            sWelderProcessCode = "CAS01"
                        End If
                    End If
                Case "Casement/Awning Picture Sash Set"
                    If sUnittype = "Complete Unit" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LCAS2"
                        Else
                            sWelderProcessCode = "CAS02"
                        End If
                    ElseIf sUnittype = "Sash Only" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LCAS1"
                        Else
                            sWelderProcessCode = "CAS01"
                        End If
                    End If
                Case "Double Hung"
                    ' For a complete double hung unit, an uneven split picks CK for a Top sash and
                    ' CL for the other, and an even split picks 02. Film swaps the F prefix for L,
                    ' so uneven, film and Top give LDHCK.
                    If sUnittype = "Complete Unit" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            If bSashSplitUneven Then
                                If oAssembly.Name.Contains("Top") Then
                                    sWelderProcessCode = "LDHCK"
                                Else
                                    sWelderProcessCode = "LDHCL"
                                End If
                            Else
                                sWelderProcessCode = "LDH02"
                            End If

                        Else
                            If bSashSplitUneven Then
                                If oAssembly.Name.Contains("Top") Then
                                    sWelderProcessCode = "FDHCK"
                                Else
                                    sWelderProcessCode = "FDHCL"
                                End If
                            Else
                                sWelderProcessCode = "FDH02"
                            End If

                        End If

                    ElseIf sUnittype = "Sash Only" Then
                        ' Sash Only with Sub Unit Type "All" follows the same split and Top rules
                        ' as a complete unit.
                        If sSubUnitType = "All" Then
                            If bSashSplitUneven Then

                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    If oAssembly.Name.Contains("Top") Then
                                        sWelderProcessCode = "LDHCK"
                                    Else
                                        sWelderProcessCode = "LDHCL"
                                    End If
                                Else
                                    If oAssembly.Name.Contains("Top") Then
                                        sWelderProcessCode = "FDHCK"
                                    Else
                                        sWelderProcessCode = "FDHCL"
                                    End If
                                End If
                            Else
                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    sWelderProcessCode = "LDH02"
                                Else
                                    sWelderProcessCode = "FDH02"
                                End If
                            End If


                        Else
                            ' Any other sub unit type chooses by Top alone: Top gets 01 and the
                            ' rest 03. Both split arms assign identical codes, so the split does
                            ' not affect this result.
                            If oAssembly.Name.Contains("Top") Then
                                If bSashSplitUneven Then

                                    If bHasFilm Or bHasFilmonSashorFrame Then
                                        sWelderProcessCode = "LDH01"
                                    Else
                                        sWelderProcessCode = "FDH01"
                                    End If
                                Else
                                    If bHasFilm Or bHasFilmonSashorFrame Then
                                        sWelderProcessCode = "LDH01"
                                    Else
                                        sWelderProcessCode = "FDH01"
                                    End If
                                End If

                            Else
                                If bSashSplitUneven Then

                                    If bHasFilm Or bHasFilmonSashorFrame Then
                                        sWelderProcessCode = "LDH03"
                                    Else
                                        sWelderProcessCode = "FDH03"
                                    End If
                                Else
                                    If bHasFilm Or bHasFilmonSashorFrame Then
                                        sWelderProcessCode = "LDH03"
                                    Else
                                        sWelderProcessCode = "FDH03"
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "Double Hung Studio Sash Set"
                    ' Studio sash sets ignore the split and the assembly name: complete units get
                    ' 1, sash-only gets 2, and film selects the L variant.
                    If sUnittype = "Complete Unit" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LSTU1"
                        Else
                            sWelderProcessCode = "STUD1"
                        End If

                    ElseIf sUnittype = "Sash Only" Then
                        If bHasFilm Or bHasFilmonSashorFrame Then
                            sWelderProcessCode = "LSTU2"
                        Else
                            sWelderProcessCode = "STUD2"
                        End If
                    End If
                Case "Sliding Window"
                    If sUnittype = "Complete Unit" Then
                        ' Complete-unit sliders choose by hinging only; sash-only sliders also
                        ' check whether the assembly name contains Left.
                        If sHinging = "AF" Then
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LSTD2"
                            Else
                                sWelderProcessCode = "STDS2"
                            End If
                        Else
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LREV2"
                            Else
                                sWelderProcessCode = "REVS2"
                            End If
                        End If
                    ElseIf sUnittype = "Sash Only" Then
                        ' A Left sash gets STDS3 with AF hinging and REVSK without it; other
                        ' sashes get STDSK with AF and REVS3 without. Film selects the L-prefixed
                        ' code in each case.
                        If oAssembly.Name.Contains("Left") Then
                            If sHinging = "AF" Then
                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    sWelderProcessCode = "LSTD3"
                                Else
                                    sWelderProcessCode = "STDS3"
                                End If
                            Else
                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    sWelderProcessCode = "LREVK"
                                Else
                                    sWelderProcessCode = "REVSK"
                                End If
                            End If

                        Else
                            If sHinging = "AF" Then
                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    sWelderProcessCode = "LSTDK"
                                Else
                                    sWelderProcessCode = "STDSK"
                                End If

                            Else
                                If bHasFilm Or bHasFilmonSashorFrame Then
                                    sWelderProcessCode = "LREV3"
                                Else
                                    sWelderProcessCode = "REVS3"
                                End If
                            End If
                        End If
                    End If
                Case "Triple Sliding Window"
                    If sUnittype = "Complete Unit" Then
                        ' Triple-slider name checks run in the order Center, Left, Right, so a
                        ' name containing several of these words takes the first match. Complete
                        ' units distinguish only Center from the rest.
                        If oAssembly.Name.Contains("Center") Then
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LTRI3"
                            Else
                                sWelderProcessCode = "TRIP3"
                            End If

                        Else
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LTRI2"
                            Else
                                sWelderProcessCode = "TRIP2"
                            End If
                        End If
                    ElseIf sUnittype = "Sash Only" Then
                        If oAssembly.Name.Contains("Center") Then
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LTRI1"
                            Else
                                sWelderProcessCode = "TRIP1"
                            End If
                        ElseIf oAssembly.Name.Contains("Left") Then
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LSTD3"
                            Else
                                sWelderProcessCode = "STDS3"
                            End If
                        ElseIf oAssembly.Name.Contains("Right") Then
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LREV3"
                            Else
                                sWelderProcessCode = "REVS3"
                            End If
                        Else
                            ' Sash Only names containing none of the three words fall back to
                            ' TRIP2 or LTRI2, the same codes complete units use for non-center
                            ' sashes.
                            If bHasFilm Or bHasFilmonSashorFrame Then
                                sWelderProcessCode = "LTRI2"
                            Else
                                sWelderProcessCode = "TRIP2"
                            End If
                        End If
                    End If
            End Select
            '***Set Instructions for EDI
            Dim oWeldingSchedulingMsg As New MultilevelBomInstruction("1153M - Welding Schedule", sAssemblyName)
            ' The same six assembly instructions as the frame path, now carrying the sash values.
            oAssembly.Instructions.Add(oWeldingSchedulingMsg)
            '***Add 1154M Label Message
            Dim oWeldingLabelMsg As New MultilevelBomInstruction("1154M - Move Label", sWelderCode)
            oAssembly.Instructions.Add(oWeldingLabelMsg)
            Dim oSawCodeInstruction As New MultilevelBomInstruction("Saw Code", sSawCode)
            oAssembly.Instructions.Add(oSawCodeInstruction)
            Dim oWelderCodeInstruction As New MultilevelBomInstruction("Welder Code", sWelderCode)
            oAssembly.Instructions.Add(oWelderCodeInstruction)
            Dim oSawProcessCodeInstruction As New MultilevelBomInstruction("Saw ProcessCode", sSawProcessCode)
            oAssembly.Instructions.Add(oSawProcessCodeInstruction)
            Dim oWelderProcessCodeInstruction As New MultilevelBomInstruction("Welder Process Code", sWelderProcessCode)
            oAssembly.Instructions.Add(oWelderProcessCodeInstruction)
        End If
        ' Same name test as above, so every part of a frame or sash assembly gets the six EDI
        ' instructions below, reusing the codes chosen for the assembly.
        If oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Sash") Then
            Dim oPart As MultilevelBomPart
            For Each oPart In oAssembly.Parts
                Dim oSawProcessCodeInstruction As New MultilevelBomInstruction("EDI Saw Process Code", sSawProcessCode)
                oPart.Instructions.Add(oSawProcessCodeInstruction)
                '***Set Saw/Welder Code
                Dim oAddToSashInstruction As New MultilevelBomInstruction("EDI Saw/Welder Code", sSawCode & " | " & sWelderCode)
                oPart.Instructions.Add(oAddToSashInstruction)
                '***Set Welder Color Code
                Dim oWelderColorCodeInstruction As New MultilevelBomInstruction("EDI Saw/Welder Color Code", sColorCodeBarrier)
                oPart.Instructions.Add(oWelderColorCodeInstruction)
                ' Both piece-code instructions are written with the fixed text "???" on every
                ' part.
                Dim oSawWelderPieceCodeInstruction As New MultilevelBomInstruction("EDI Saw/Welder Piece Code", "???")
                oPart.Instructions.Add(oSawWelderPieceCodeInstruction)
                Dim oSawWelderPieceCodeExtInstruction As New MultilevelBomInstruction("EDI Saw/Welder Piece Code Ext.", "???")
                oPart.Instructions.Add(oSawWelderPieceCodeExtInstruction)
                Dim oWelderProcessCodeInstruction As New MultilevelBomInstruction("EDI Welder Process Code", sWelderProcessCode)
                oPart.Instructions.Add(oWelderProcessCodeInstruction)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any window in the group has a radius head. If none does, including
    ''' for an empty group, control reaches End Function and VB returns the Boolean default, False.
    ''' </summary>
    Private Function CheckIfRadiusWrapping(ByVal oSMG As MullHelpers.SubMullGroup) As Boolean
        For Each oWindow As AWindow In oSMG.WIDs
            If CSSharedFunctions.CC_IsRadiusHead(oWindow) Then Return True
        Next
    End Function
End Class
