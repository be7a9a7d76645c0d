' Builds exterior casing BOM data for wood windows. WoodGetCompSettings turns a part's
' orientation, thickness, offset and tenon instructions into a CompSettings. WoodGetPartLength
' passes those settings and the frame segments to CalcCompLengths, finds the computed segment that
' matches the given one, tags its connection types, evaluates the geo BOM formulas and adds the
' part to the assembly. WoodPopulateGeoBomInstructionValues_ExteriorCasing then walks the
' assembly's parts and adds class, finish, color, species, fingerjoint, ratio, name and
' custom-casing instructions taken from the first window's answers.
' RemoveLengthCalculationPartInstructions strips the length-calculation inputs from an instruction
' list, working from a copy made by CloneMultiLevelBOMInstructionList.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex.StringParsing
Imports ZALDETIA.DataAccess.com.zaldetia.darwin
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wood Methods"

#Region "Exterior Casing Methods"

    ''' <summary>
    ''' Reads the eight length-calculation instructions from oPart and returns a CompSettings for
    ''' CalcCompLengths. If any of the eight is missing, the Exit Function at 45 returns Nothing,
    ''' because ocomp is only assigned to the result at the end. Numeric fields are filled straight
    ''' from string instruction values, which compiles only because Option Strict is Off.
    ''' </summary>
    Private Function WoodGetCompSettings(ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart) As CompSettings

        Dim ocomp As New CompSettings

        Dim sHTenon As String, sSTenon As String
        Dim oInst_Orient As TormeVex.MultilevelBomInstruction, oInst_Thick As TormeVex.MultilevelBomInstruction
        Dim oInst_Tenon1 As TormeVex.MultilevelBomInstruction, oInst_Tenon2 As TormeVex.MultilevelBomInstruction
        Dim oInst_Sill As TormeVex.MultilevelBomInstruction, oInst_LeftSide As TormeVex.MultilevelBomInstruction
        Dim oInst_Head As TormeVex.MultilevelBomInstruction, oInst_RightSide As TormeVex.MultilevelBomInstruction

        Dim sAssy As String = oAssembly.Name

        sHTenon = "Miter"
        sSTenon = "Miter"

        oInst_Orient = oPart.Instructions.Item("Part Orientation")
        oInst_Thick = oPart.Instructions.Item("Part Thickness")
        oInst_Tenon1 = oPart.Instructions.Item("Tenon Type 1")
        oInst_Tenon2 = oPart.Instructions.Item("Tenon Type 2")

        oInst_Sill = oPart.Instructions.Item("Offset Sill")
        oInst_LeftSide = oPart.Instructions.Item("Offset LeftSide")
        oInst_Head = oPart.Instructions.Item("Offset Head")
        oInst_RightSide = oPart.Instructions.Item("Offset RightSide")

        ' Or evaluates every test, which is harmless here because each test is only an Is Nothing
        ' check.
        If oInst_Orient Is Nothing Or oInst_Thick Is Nothing Or oInst_Sill Is Nothing Or oInst_LeftSide Is Nothing Or _
            oInst_Head Is Nothing Or oInst_RightSide Is Nothing Or oInst_Tenon1 Is Nothing Or oInst_Tenon2 Is Nothing Then
            Exit Function
        End If

        ' Only the thickness field for the part's own side is set, so a "Sill" part fills SillT
        ' and leaves the other three thicknesses at their CompSettings defaults. An orientation
        ' outside the four names, or a non-numeric thickness, sets no thickness at all.
        Select Case oInst_Orient.Value
            Case "Head"
                If IsNumeric(oInst_Thick.Value) = True Then ocomp.HeadT = oInst_Thick.Value
            Case "Sill"
                If IsNumeric(oInst_Thick.Value) = True Then ocomp.SillT = oInst_Thick.Value
            Case "LeftSide"
                If IsNumeric(oInst_Thick.Value) = True Then ocomp.LeftSideT = oInst_Thick.Value
            Case "RightSide"
                If IsNumeric(oInst_Thick.Value) = True Then ocomp.RightSideT = oInst_Thick.Value
        End Select

        ' All four offsets are read whatever the orientation, and each one is skipped on its own
        ' when its value is not numeric.
        If IsNumeric(oInst_Sill.Value) = True Then ocomp.SillO = oInst_Sill.Value
        If IsNumeric(oInst_LeftSide.Value) = True Then ocomp.LeftSideO = oInst_LeftSide.Value
        If IsNumeric(oInst_Head.Value) = True Then ocomp.HeadO = oInst_Head.Value
        If IsNumeric(oInst_RightSide.Value) = True Then ocomp.RightSideO = oInst_RightSide.Value

        sHTenon = oInst_Tenon1.Value
        sSTenon = oInst_Tenon2.Value

        ' Tenon Type 1 picks the head corner joint for rectangular shapes. Any value not listed,
        ' such as an empty string, falls back to LapHT, so "LapSideThrough" gives LapTT and "Foo"
        ' gives LapHT.
        Select Case sHTenon
            Case "LapHeadThrough"
                ocomp.RectHead = ConstructionType.LapHT
            Case "LapSideThrough"
                ocomp.RectHead = ConstructionType.LapTT
            Case "Miter"
                ocomp.RectHead = ConstructionType.Miter
            Case Else
                ocomp.RectHead = ConstructionType.LapHT
        End Select

        ' Tenon Type 2 sets the same joint on the rectangular, radius-eye and poly-point sill
        ' corners. Unknown values fall back to LapST.
        Select Case sSTenon
            Case "LapSillThrough"
                ocomp.RectSill = ConstructionType.LapST
                ocomp.RadEyeSill = ConstructionType.LapST
                ocomp.PolyPointSill = ConstructionType.LapST
            Case "LapSideThrough"
                ocomp.RectSill = ConstructionType.LapTT
                ocomp.RadEyeSill = ConstructionType.LapTT
                ocomp.PolyPointSill = ConstructionType.LapTT
            Case "Miter"
                ocomp.RectSill = ConstructionType.Miter
                ocomp.RadEyeSill = ConstructionType.Miter
                ocomp.PolyPointSill = ConstructionType.Miter
            Case Else
                ocomp.RectSill = ConstructionType.LapST
                ocomp.RadEyeSill = ConstructionType.LapST
                ocomp.PolyPointSill = ConstructionType.LapST
        End Select
        ' The remaining shape corners are fixed as Miter and take no notice of either tenon
        ' instruction.
        ocomp.RadExtEyeSide = ConstructionType.Miter
        ocomp.RadQEyeTSide = ConstructionType.Miter
        ocomp.RadGothicHead = ConstructionType.Miter
        ocomp.PolyTrapSSide = ConstructionType.Miter
        ocomp.PolyTrapTSide = ConstructionType.Miter
        ocomp.PolyClipHead = ConstructionType.Miter
        ocomp.PolyPointHead = ConstructionType.Miter

        WoodGetCompSettings = ocomp
    End Function

    ''' <summary>
    ''' Returns True only when a segment from CalcCompLengths matches oSeg. In that case the
    ''' connection and geo instructions are written onto oPart and the part is added to oAssembly.
    ''' When nothing matches, the call returns False and neither the part nor the assembly is
    ''' changed.
    ''' </summary>
    Private Function WoodGetPartLength(ByVal oPart As TormeVex.MultilevelBomPart, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment, ByVal oSeg As CompSegment) As Boolean
        Dim bFound As Boolean
        Dim ocomp As CompSettings
        Dim oCalcCompSegs() As CompSegment
        Dim dPartCutLength As Single = 0.0

        WoodGetPartLength = False
        ocomp = WoodGetCompSettings(oAssembly, oPart)
        ' The segments used for the comparison and the formulas below are the computed copies, not
        ' the oSegs passed in.
        oCalcCompSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(oSegs, ocomp)

        bFound = False

        ' A line matches on both endpoints and an arc on centre, radius and both angles, all
        ' compared with SinglesAreEqual. bFound is not reset between passes, but the Exit For at
        ' 209 ends the loop on the first match.
        For iter As Integer = 0 To oCalcCompSegs.Length - 1
            If oCalcCompSegs(iter).LineSeg IsNot Nothing Then
                If oSeg.LineSeg IsNot Nothing Then 'make sure we're not trying to compare a line to an arc
                    If SinglesAreEqual(oSeg.LineSeg.StartX, oCalcCompSegs(iter).LineSeg.StartX) AndAlso _
                        SinglesAreEqual(oSeg.LineSeg.StartY, oCalcCompSegs(iter).LineSeg.StartY) AndAlso _
                        SinglesAreEqual(oSeg.LineSeg.EndX, oCalcCompSegs(iter).LineSeg.EndX) AndAlso _
                        SinglesAreEqual(oSeg.LineSeg.EndY, oCalcCompSegs(iter).LineSeg.EndY) Then
                        bFound = True
                    End If
                End If
            ElseIf oCalcCompSegs(iter).RadSeg IsNot Nothing Then
                If oSeg.RadSeg IsNot Nothing Then 'make sure we're not trying to compare an arc to a line
                    If SinglesAreEqual(oSeg.RadSeg.CenterX, oCalcCompSegs(iter).RadSeg.CenterX) _
                        AndAlso SinglesAreEqual(oSeg.RadSeg.CenterY, oCalcCompSegs(iter).RadSeg.CenterY) _
                        AndAlso SinglesAreEqual(oSeg.RadSeg.Radius, oCalcCompSegs(iter).RadSeg.Radius) _
                        AndAlso SinglesAreEqual(oSeg.RadSeg.StartAngle, oCalcCompSegs(iter).RadSeg.StartAngle) _
                        AndAlso SinglesAreEqual(oSeg.RadSeg.EndAngle, oCalcCompSegs(iter).RadSeg.EndAngle) Then
                        bFound = True
                    End If
                End If
            End If
            If bFound Then
                Dim strConnection1, strConnection2 As String
                strConnection1 = "Rectangular"
                strConnection2 = "Rectangular"
                ' A computed line whose ends share neither X nor Y is slanted and becomes
                ' "Geometric". For example (0,0)-(0,20) stays "Rectangular" and (0,0)-(10,5)
                ' becomes "Geometric". Any arc gives "Radius".
                If oCalcCompSegs(iter).LineSeg IsNot Nothing Then
                    If Not (SinglesAreEqual(oCalcCompSegs(iter).LineSeg.StartX, oCalcCompSegs(iter).LineSeg.EndX) _
                        Or SinglesAreEqual(oCalcCompSegs(iter).LineSeg.StartY, oCalcCompSegs(iter).LineSeg.EndY)) Then
                        strConnection1 = "Geometric"
                        strConnection2 = "Geometric"
                    End If
                ElseIf oCalcCompSegs(iter).RadSeg IsNot Nothing Then
                    strConnection1 = "Radius"
                    strConnection2 = "Radius"
                End If

                ' Connection 1 looks at the previous segment and Connection 2 at the next,
                ' wrapping around the closed shape. With four segments, index 0's previous is 3
                ' and index 3's next is 0. A neighbour can only change the value to "Geometric" or
                ' "Radius", so a rectangular segment next to an arc gets "Radius" on that side. An
                ' arc segment, or a shape with a single segment, keeps its own type on both sides.
                If oCalcCompSegs.Length > 1 And strConnection1 <> "Radius" Then
                    'if the previous segment is different from the current segment then check to see if it's geometric, arc, or rectangular
                    Dim iPrev = iter - 1
                    If iPrev < 0 Then iPrev = oCalcCompSegs.Length - 1
                    Dim oPreviousSeg = oCalcCompSegs(iPrev)
                    If oPreviousSeg.LineSeg IsNot Nothing Then
                        If Not (SinglesAreEqual(oPreviousSeg.LineSeg.StartX, oPreviousSeg.LineSeg.EndX) _
                            Or SinglesAreEqual(oPreviousSeg.LineSeg.StartY, oPreviousSeg.LineSeg.EndY)) Then
                            strConnection1 = "Geometric"
                        End If
                    ElseIf oPreviousSeg.RadSeg IsNot Nothing Then
                        strConnection1 = "Radius"
                    End If
                    'this part checks to see what is connected to the "front" (i.e. the next segment clockwise)
                    Dim iNext = iter + 1
                    'if it's the last segment then the next segment is the first segment (index 0)
                    If iNext > oCalcCompSegs.Length - 1 Then iNext = 0
                    Dim oNextSeg = oCalcCompSegs(iNext)
                    If oNextSeg.LineSeg IsNot Nothing Then
                        If Not (SinglesAreEqual(oNextSeg.LineSeg.StartX, oNextSeg.LineSeg.EndX) _
                            Or SinglesAreEqual(oNextSeg.LineSeg.StartY, oNextSeg.LineSeg.EndY)) Then
                            strConnection2 = "Geometric"
                        End If
                    ElseIf oNextSeg.RadSeg IsNot Nothing Then
                        strConnection2 = "Radius"
                    End If
                End If

                ' Both connection instructions are added to oPart before
                ' BOM_GetGeoBomPartInstructions(oPart) is called and before the formula loop runs.
                oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Connection 1", strConnection1))
                oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Connection 2", strConnection2))
                Dim GeoBomInstructions As List(Of GeoBomInstruction) = BOM_GetGeoBomPartInstructions(oPart)

                For Each oInst As GeoBomInstruction In GeoBomInstructions
                    ' Each formula is evaluated against the matched computed segment. Results of
                    ' Nothing or "0" are skipped, so those instructions are never added to the
                    ' part.
                    Dim instValue As String = oInst.Formula.Invoke(oCalcCompSegs(iter))
                    If IsNothing(instValue) = False AndAlso instValue IsNot String.Empty AndAlso instValue <> "0" Then

                        ' The instruction is first added with its default value so that the Item
                        ' lookup on the next line finds it. That lookup then overwrites the
                        ' default with the computed value.
                        AddBomPartInstruction(oPart, oAssembly, oInst.Name, oInst.DefaultValue)

                        oPart.Instructions.Item(oInst.Name).Value = instValue

                        'For WrapInteriorCasing:
                        If oInst.Name = "Cut Length" And IsNumeric(oPart.Instructions.Item(oInst.Name).Value) = True Then
                            If dPartCutLength <> 0.0 Then
                                oPart.Instructions.Item(oInst.Name).Value = CStr(CSng(oPart.Instructions.Item(oInst.Name).Value) + dPartCutLength)
                            End If

                            AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions.Item(oInst.Name).Value)
                        End If

                    End If
                Next

                ' The part is added at most once per call, because the loop exits right after the
                ' first matching segment.
                oAssembly.Parts.Add(oPart)
                WoodGetPartLength = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Uses only Common.Windows(0) and its parent wrapping for answers, then fills instructions on
    ''' every part already in oAssembly. Some steps run only while
    ''' WoodAddExteriorCasingParts_RunNewLogic() returns False.
    ''' </summary>
    Private Sub WoodPopulateGeoBomInstructionValues_ExteriorCasing(ByVal Common As WeltaRia.AVSACommon, ByVal oAssembly As TormeVex.MultilevelBom)
        Dim sAssy As String = oAssembly.Name
        Dim bIsVinyl As Boolean
        Dim oWindow As WeltaRia.AWindow

        oWindow = Common.Windows(0)

        Dim sSelSeries As String = oWindow.SeriesName.ToString()

        ' bIsVinyl suppresses the finish, color, species and fingerjoint instructions further
        ' down.
        bIsVinyl = CC_IsVinyl(oWindow)

        Dim sCasingType As String
        Dim sSillType As String
        Dim sCasingSide As String
        Dim sSpeciesColor As String
        Dim sFingerjoints As String
        Dim sExtColor As String
        Dim sExtFin As String
        Dim sExtFrameColor As String
        Dim sFrameSpecies As String
        Dim sFrameFingerjoints As String

        Dim oQG As WeltaRia.VSAWrapping
        oQG = CType(Common.Windows(0).ParentWrapping, WeltaRia.VSAWrapping)
        sCasingType = GetQuestionCurrentBackEndValue(oQG, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)

        oQG = CType(Common.Windows(0).ParentWrapping, WeltaRia.VSAWrapping)
        sSillType = GetQuestionCurrentBackEndValue(oQG, "Casing-Jambs-Trim", "Sill Nosing", True)

        oQG = CType(Common.Windows(0).ParentWrapping, WeltaRia.VSAWrapping)
        sCasingSide = GetQuestionCurrentBackEndValue(oQG, "Casing-Jambs-Trim", "Back Bevel", True)

        sSpeciesColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
        sSpeciesColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True)

        sFrameSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Frame Species", True)
        sFrameFingerjoints = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True)
        sExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
        sExtFrameColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True)

        ' An empty Exterior Frame Color answer falls back to the Exterior Color answer.
        If sExtFrameColor = "" Then
            sExtFrameColor = sExtColor
        End If


        ' The casing's finish, color, codes and species come from GetSpeciesFinishColorDescription
        ' for the exterior casing section. sExtColor and sFrameSpecies, read from questions above,
        ' are overwritten here with values from this description.
        sExtFin = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").ColorFinish
        sExtColor = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").Color
        Dim sExtFinish As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").Finish
        Dim sExtColorCode As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").ColorCode
        Dim sExtColorAbbr As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").ColorAbbreviation
        Dim sExtColor_QA As String = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").Color_QA
        sFrameSpecies = GetSpeciesFinishColorDescription(Common.Windows(0), "Exterior Casing/Accessories", "Exterior").Species
        sFingerjoints = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Exterior Casing/Accessories", True)
        Dim sExtFingerjointsFrame As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Frame", True)
        ' For Heritage Series with no casing fingerjoint answer, the frame answer "Entire Unit No
        ' Fingerjoints (visible parts)" gives "No". Any other frame answer is taken over from
        ' "Fingerjoint Frame".
        If sSelSeries = "Heritage Series" AndAlso sFingerjoints = "" Then
            If sFrameFingerjoints = "Entire Unit No Fingerjoints (visible parts)" Then
                sFingerjoints = "No"
            Else
                sFingerjoints = sExtFingerjointsFrame
            End If

        End If

        ' Heritage Series only: species and fingerjoints are also recorded once at assembly level.
        If sSelSeries = "Heritage Series" Then
            AddNewAssembyInstruction(oAssembly, "Exterior Casing/Accessories Species", sFrameSpecies)
            AddNewAssembyInstruction(oAssembly, "Exterior Casing/Accessories Fingerjoints", sFingerjoints)
        End If

        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts

            Dim sSpecies As String = oPart.Description
            Dim sInstVal As String = ""
            Dim sPartClass As String = ""
            ' Old logic classifies only parts that carry a Cut Length. Ultra Series and VistaLuxe
            ' Collection parts become "Aluminum Extrusion" and every other series becomes "Wood
            ' Part". Parts without Cut Length get no class here.
            If Not WoodAddExteriorCasingParts_RunNewLogic() Then

                sInstVal = ""
                If (sSelSeries = "Ultra Series" Or sSelSeries = "VistaLuxe Collection") And Not oPart.Instructions.Item("Cut Length") Is Nothing Then
                    sInstVal = "Aluminum Extrusion"
                ElseIf Not oPart.Instructions.Item("Cut Length") Is Nothing Then
                    sInstVal = "Wood Part"
                End If

                If sInstVal <> "" Then
                    'even thought the instructions are added with the profile distlib IDs
                    'still add the part class to pass it on to the RM with the BOM
                    AddBomPartInstruction(oPart, oAssembly, "Part Class", sInstVal)
                End If

            End If

            ' Part Class is read back from the part whether it was just added or already present,
            ' and every branch below depends on it.
            sPartClass = GetInstructionValues(oPart.Instructions.Item("Part Class"))

            ' Vinyl windows get no Finish Type or Color. Otherwise aluminum takes the
            ' description's Color and wood takes its ColorFinish as the "Color" instruction.
            If sPartClass = "Wood Part" Or sPartClass = "Aluminum Extrusion" Then
                sInstVal = ""
                If bIsVinyl Then
                    'do nothing
                Else
                    sInstVal = sExtFinish
                End If
                If sInstVal <> "" Then AddBomPartInstruction(oPart, oAssembly, "Finish Type", sInstVal)

                sInstVal = ""
                If bIsVinyl Then
                    'do nothing
                Else

                    If sPartClass = "Aluminum Extrusion" Then
                        sInstVal = sExtColor
                    End If
                    If sPartClass = "Wood Part" Then
                        sInstVal = sExtFin
                    End If
                End If

                If sInstVal <> "" Then AddBomPartInstruction(oPart, oAssembly, "Color", sInstVal)
            End If


            ' Old logic gives every part, whatever its class, a Quantity of "1".
            If Not WoodAddExteriorCasingParts_RunNewLogic() Then
                sInstVal = "1"
                If sInstVal <> "" Then AddBomPartInstruction(oPart, oAssembly, "Quantity", sInstVal)
            End If

            ' Species is set only for non-vinyl Heritage wood parts. The part-level trio is
            ' skipped when the part already has Species, and the assembly-level pair is added only
            ' while absent, so the first wood part's value is kept for the assembly.
            If sPartClass = "Wood Part" Then
                sInstVal = ""
                If bIsVinyl Then
                    'do nothing
                Else

                    If sSelSeries = "Heritage Series" Then
                        sInstVal = sFrameSpecies
                    End If


                End If
                If sInstVal <> "" Then
                    If oPart.Instructions.Item("Species") Is Nothing Then
                        AddBomPartInstruction(oPart, oAssembly, "Species", sInstVal)
                        AddBomPartInstruction(oPart, oAssembly, "Exterior Species", sInstVal)
                        AddBomPartInstruction(oPart, oAssembly, "Interior Species", "-")
                    End If

                    If oAssembly.Instructions.Item("Exterior Species") Is Nothing Then
                        AddNewAssembyInstruction(oAssembly, "Exterior Species", sInstVal)
                    End If
                    If oAssembly.Instructions.Item("Interior Species") Is Nothing Then
                        AddNewAssembyInstruction(oAssembly, "Interior Species", "-")
                    End If
                End If

                ' A Fingerjoints instruction is written only for non-vinyl Heritage wood parts
                ' whose resolved answer is exactly "No".
                sInstVal = ""
                If bIsVinyl Then
                    'nothing
                ElseIf sFingerjoints = "No" And sSelSeries = "Heritage Series" Then
                    sInstVal = sFingerjoints

                End If

                If sInstVal <> "" Then AddBomPartInstruction(oPart, oAssembly, "Fingerjoints", sInstVal)
            End If

            ' Aluminum extrusions also get the color code, abbreviation and QA color from the
            ' exterior description.
            If sPartClass = "Aluminum Extrusion" Then
                AddNewPartInstruction(oPart, oAssembly, "Milenix Color Code", sExtColorCode)
                AddNewPartInstruction(oPart, oAssembly, "Color Abbreviation", sExtColorAbbr)
                AddNewPartInstruction(oPart, oAssembly, "Color_QA", sExtColor_QA)
            End If


            Dim dRatio As String = ""
            Dim cutLength As Single
            Dim partLength As Single
            Dim ratio As Single

            ' The ratio is cut length over part length. For example, a cut of 36 over a part of 24
            ' stores 1.5 in oPart.Value. A zero part length makes the ratio infinite, and the
            ' "Infinity" text check keeps that from being stored. The ratio uses the lengths as
            ' they stand here, before the Custom Casing step below adds 12.
            If Not oPart.Instructions.Item("Cut Length") Is Nothing And Not oPart.Instructions.Item("Part Length") Is Nothing _
            AndAlso (IsNumeric(oPart.Instructions.Item("Part Length").Value) And IsNumeric(oPart.Instructions.Item("Cut Length").Value)) Then
                cutLength = oPart.Instructions.Item("Cut Length").Value
                partLength = oPart.Instructions.Item("Part Length").Value
                ratio = cutLength / partLength
                dRatio = CStr(ratio)
            End If
            If Not oPart.Instructions.Item("Part Length") Is Nothing And Not oPart.Instructions.Item("Cut Length") Is Nothing _
            AndAlso (IsNumeric(oPart.Instructions.Item("Part Length").Value) And IsNumeric(oPart.Instructions.Item("Cut Length").Value)) AndAlso dRatio <> "Infinity" Then

                oPart.Value = CSng(dRatio)

            End If

            ' Every part gets the set-level component name, and parts with a known orientation
            ' also get a side-specific second name.
            AddNewPartInstruction(oPart, oAssembly, "Component Part Name", "Exterior Casing/Accessories-Complete Set")
            If Not oPart.Instructions.Item("Part Orientation") Is Nothing Then
                Select Case oPart.Instructions.Item("Part Orientation").Value
                    Case "Head"
                        AddNewPartInstruction(oPart, oAssembly, "Component Part Name 2", "Exterior Casing/Accessories-Head")
                    Case "LeftSide"
                        AddNewPartInstruction(oPart, oAssembly, "Component Part Name 2", "Exterior Casing/Accessories-Left")
                    Case "RightSide"
                        AddNewPartInstruction(oPart, oAssembly, "Component Part Name 2", "Exterior Casing/Accessories-Right")
                    Case "Sill"
                        AddNewPartInstruction(oPart, oAssembly, "Component Part Name 2", "Exterior Casing/Accessories-Sill")
                End Select
            End If
            ' Old logic for Heritage Series copies Part Thickness into Part Width.
            If Not WoodAddExteriorCasingParts_RunNewLogic() AndAlso Common.Windows(0).SeriesName = "Heritage Series" AndAlso Not oPart.Instructions.Item("Part Thickness") Is Nothing Then
                AddNewPartInstruction(oPart, oAssembly, "Part Width", oPart.Instructions.Item("Part Thickness").Value)
            End If

            ' Old logic for "Custom Casing" adds 12 to a numeric Cut Length, so 30.5 becomes 42.5.
            ' The fractional text is rounded to 1/64 inch, and Part Length is set to the same
            ' value. The fractional instructions are updated only when they already exist, while a
            ' missing Part Length is added.
            If Not WoodAddExteriorCasingParts_RunNewLogic() AndAlso sCasingType = "Custom Casing" Then
                If Not oPart.Instructions.Item("Cut Length") Is Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length").Value) Then
                    oPart.Instructions.Item("Cut Length").Value = CStr(CDbl(oPart.Instructions.Item("Cut Length").Value) + 12)
                    Dim sFrac As String
                    sFrac = GeneralMath.ConvertDecimalToFraction(CSng(oPart.Instructions.Item("Cut Length").Value), 1.0 / 64.0) & """"
                    If Not oPart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                        oPart.Instructions.Item("Cut Length (Fractional Inches)").Value = sFrac
                    End If

                    If Not oPart.Instructions.Item("Part Length") Is Nothing Then
                        oPart.Instructions.Item("Part Length").Value = oPart.Instructions.Item("Cut Length").Value
                        If Not oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing Then
                            oPart.Instructions.Item("Part Length (Fractional Inches)").Value = sFrac
                        End If
                    Else
                        AddNewPartInstruction(oPart, oAssembly, "Part Length", oPart.Instructions.Item("Cut Length").Value)
                    End If

                End If

                ' For Heritage Series, a visible, non-empty custom exterior casing profile answer
                ' adds a Profile instruction and changes the part ID to "MakeToOrderWoodPart".
                If Common.Windows(0).SeriesName = "Heritage Series" Then
                    Dim strCustomCasingProfile As String = ""
                    If Not Common.WrappingQuestionGroups("Casing-Jambs-Trim") Is Nothing Then
                        If Not Common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile") Is Nothing Then
                            If Common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile").Visible And Common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile").CurrentStringValue.Length > 0 Then
                                strCustomCasingProfile = Common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile").CurrentStringValue
                                AddNewPartInstruction(oPart, oAssembly, "Profile", strCustomCasingProfile)
                                oPart.ID = "MakeToOrderWoodPart"
                            End If
                        End If
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Removes eight instructions by name: Part Thickness, both tenon types, the four offsets and
    ''' Part Identifier. The loop walks a copy, so removals from oList do not shift the loop index.
    ''' removalCount converts copy positions into current oList positions. For example, in [A, Part
    ''' Thickness, Offset Sill, B], i=1 removes index 1, and then i=2 removes index 2-1=1, where
    ''' Offset Sill now sits.
    ''' </summary>
    Private Sub RemoveLengthCalculationPartInstructions(ByRef oList As TormeVex.MultilevelBomInstructionList)
        ' copy over the oList and remove the Part Thickness, Tenon Type 1, Tenon Type 2, Offset Sill, Offset LeftSide, Offest RightSide, Offset Head from the copy
        ' reassign back the copy on to the oList afterwards

        Dim oListCopy As TormeVex.MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oList)
        Dim removalCount = 0

        If Not oListCopy Is Nothing Then
            If oListCopy.Count > 0 Then
                For i As Integer = 0 To oListCopy.Count - 1
                    Select Case oListCopy.Item(i).Name
                        Case "Part Thickness"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Tenon Type 1"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Tenon Type 2"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Offset Sill"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Offset LeftSide"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Offset RightSide"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Offset Head"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                        Case "Part Identifier"
                            oList.RemoveAt(i - removalCount)
                            removalCount = removalCount + 1
                    End Select
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a new list of new instruction objects that copy Name, Value and InstructionType. A
    ''' Nothing or empty input gives an empty list rather than Nothing.
    ''' </summary>
    Private Function CloneMultiLevelBOMInstructionList(ByVal oList As TormeVex.MultilevelBomInstructionList) As TormeVex.MultilevelBomInstructionList
        ' Assigning to the function name sets the return value, and oResultList refers to that
        ' same list, so every Add below lands in the returned list.
        CloneMultiLevelBOMInstructionList = New TormeVex.MultilevelBomInstructionList
        Dim oResultList As TormeVex.MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList

        If Not oList Is Nothing Then
            If oList.Count > 0 Then
                For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oList
                    oResultList.Add(New CommonLibrary.MultilevelBomInstruction(oInstruction.Name, oInstruction.Value, oInstruction.InstructionType))
                Next
            End If
        End If
    End Function


#End Region

#End Region

End Class
