' Writes assembly instructions onto multilevel BOM assemblies for door astragals, window sashes
' and frames, using questionnaire answers and the species, finish and color info for each side of
' the sash and frame. Every instruction goes through AddNewAssembyInstruction, which drops empty
' values and names already on the assembly, so the first write of a name wins; numeric values also
' get a fractional-inch twin. Small helpers read dimensions by backend name and gather subunits up
' to four levels deep. The casement frame routine rotates the frame segments, creates jamb and
' weatherstrip parts, then fills geometry on any part that still lacks a cut length.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports ZALDETIA.Instrumentation
Imports System.Reflection
Imports ZALDETIA.Utilities
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.UDFSystem
Imports WeltaRia.PKLibrary.SharedLibrary.PartsList
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WindowClassLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Assembly Instructions (Common)"
    ''' <summary>
    ''' Sash values take priority and frame values fill in where the sash is empty. The "Finish
    ''' Type" written in the exterior block is the only one for this assembly, because later writes
    ''' of the same name are ignored.
    ''' </summary>
    Private Sub AddSpeciesFinishAssemblyInstructions_DoorAstragal(ByVal oWindow As AWindow, ByVal oAstragalAssembly As TormeVex.MultilevelBom)
        ''Get Match Frames
        Dim FrameMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Type")
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        Dim PanelGrain As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Grain")

        ' An unanswered astragal type is treated as aluminum, so it takes the aluminum branches:
        ' Primed is forced and the two species are never combined.
        If FrameMaterial = "" Then FrameMaterial = "Aluminum"

        'Get Window Material Options
        Dim InteriorFrameMaterialInfo As MilenixSpeciesFinishColorInfo
        Dim ExteriorFrameMaterialInfo As MilenixSpeciesFinishColorInfo
        Dim InteriorSashMaterialInfo As MilenixSpeciesFinishColorInfo
        Dim ExteriorSashMaterialInfo As MilenixSpeciesFinishColorInfo

        InteriorFrameMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior")
        ExteriorFrameMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")
        InteriorSashMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior")
        ExteriorSashMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")

        Dim FrameExtFin As String = ExteriorFrameMaterialInfo.Finish
        Dim FrameExtColor As String = ExteriorFrameMaterialInfo.DW_Color
        Dim SashExtFin As String = ExteriorSashMaterialInfo.Finish
        Dim SashExtColor As String = ExteriorSashMaterialInfo.DW_Color
        ' Exterior starts from the sash. If the sash finish is empty, the frame finish is used,
        ' and the frame color is used only when the sash color is also empty. Example: sash finish
        ' "" and color "", frame "Anodized"/"Bronze", gives ExtFin "Anodized" and ExtColor
        ' "Bronze".
        Dim ExtFin As String = SashExtFin
        Dim ExtColor As String = SashExtColor

        ''///Make decision
        If ExtFin <> "" Then
            If ExtColor = "" Then ExtColor = SashExtColor
        Else
            ExtFin = FrameExtFin
            If ExtColor = "" Then ExtColor = FrameExtColor
        End If

        Dim ExteriorColorDescription As String = ""
        ' Branch order matters, because each aluminum test comes before the general test for the
        ' same finish. Any finish matched by none of the branches leaves the description empty, so
        ' no "Exterior Color" instruction is added.
        If (ExtFin.Contains("Primed") Or ExtFin = "Unfinished") And FrameMaterial.Contains("Aluminum") Then ''If Unfinished and Aluminum
            ExtFin = "Primed" ''There are no options for just "Paint" color
            ExteriorColorDescription = ExtFin
            AddNewAssembyInstruction(oAstragalAssembly, "Finish Type", ExtFin)
        ElseIf ExtFin.Contains("Primed") Or ExtFin = "Unfinished" Then
            ExteriorColorDescription = ExtFin
        ElseIf ExtFin = "K-Kron2" And FrameMaterial.Contains("Aluminum") Then
            ExtFin = "70% Fluoropolymer"
            ExteriorColorDescription = ExtColor
            AddNewAssembyInstruction(oAstragalAssembly, "Finish Type", ExtFin)
        ElseIf ExtFin = "K-Kron2" Then
            ExteriorColorDescription = ExtColor & " " & ExtFin
        ElseIf ExtFin.Contains("70% Fluoropolymer") Or ExtFin = "Anodized" Then
            ExteriorColorDescription = ExtColor
            AddNewAssembyInstruction(oAstragalAssembly, "Finish Type", ExtFin)
        End If
        AddNewAssembyInstruction(oAstragalAssembly, "Exterior Color", ExteriorColorDescription)

        ' The interior side reads Color, while the exterior read DW_Color, and it uses the same
        ' sash-first fallback.
        Dim FrameIntFin As String = InteriorFrameMaterialInfo.Finish
        Dim FrameIntColor As String = InteriorFrameMaterialInfo.Color
        Dim SashIntFin As String = InteriorSashMaterialInfo.Finish
        Dim SashIntColor As String = InteriorSashMaterialInfo.Color
        Dim IntFin As String = SashIntFin
        Dim IntColor As String = SashIntColor

        ''///Make decision
        If IntFin <> "" Then
            If IntColor = "" Then IntColor = SashIntColor
        Else
            IntFin = FrameIntFin
            If IntColor = "" Then IntColor = FrameIntColor
        End If

        ' Color and finish are joined with a space only when both are present. "White" and
        ' "Painted" give "White Painted"; "" and "Stained" give "Stained".
        Dim InteriorColorDescription As String = IntColor
        If InteriorColorDescription <> "" And IntFin <> "" Then InteriorColorDescription &= " "
        InteriorColorDescription &= IntFin
        AddNewAssembyInstruction(oAstragalAssembly, "Interior Color", InteriorColorDescription)

        ''Assemble Species 
        Dim ExteriorSpecies As String = ExteriorSashMaterialInfo.Species
        Dim InteriorSpecies As String = InteriorSashMaterialInfo.Species
        If ExteriorSpecies = "" Then ExteriorSpecies = ExteriorFrameMaterialInfo.Species
        If InteriorSpecies = "" Then InteriorSpecies = InteriorFrameMaterialInfo.Species

        ' A fiberglass sash takes both species from the panel grain. "Smooth" gives Pine, "Fir"
        ' gives Vertical Grain Fir, and any other non-empty grain is used as given. An empty grain
        ' keeps the sash/frame species.
        If SashMaterial = "Fiberglass" Then
            If PanelGrain = "Smooth" Then
                ExteriorSpecies = "Pine"
                InteriorSpecies = "Pine"
            ElseIf PanelGrain = "Fir" Then
                ExteriorSpecies = "Vertical Grain Fir"
                InteriorSpecies = "Vertical Grain Fir"
            ElseIf PanelGrain <> "" Then
                ExteriorSpecies = PanelGrain
                InteriorSpecies = PanelGrain
            End If
        End If

        ' Non-aluminum astragals with differing sides get "Interior/Exterior", e.g. "Oak/Pine".
        ' Aluminum astragals show the interior species alone.
        Dim AstragalSpecies As String = InteriorSpecies
        If FrameMaterial.Contains("Aluminum") = False And AstragalSpecies <> ExteriorSpecies Then
            AstragalSpecies &= "/" & ExteriorSpecies
        End If

        AddNewAssembyInstruction(oAstragalAssembly, "Astragal Species", AstragalSpecies)
        AddNewAssembyInstruction(oAstragalAssembly, "Interior Species", InteriorSpecies)
        AddNewAssembyInstruction(oAstragalAssembly, "Exterior Species", ExteriorSpecies)

        ''Assemble Astragal Fingerjoint Options
        Dim AstragalFingerJointsYesNo As String = ""
        Dim sFingerjoints As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints")
        ' "Specify" reads the astragal-specific answer. Only the "(visible parts)" wording maps to
        ' "No", and any other answer passes through as given. An empty result adds no instruction,
        ' since there is no default here.
        Select Case sFingerjoints
            Case "Specify Fingerjoint Options"
                AstragalFingerJointsYesNo = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Astragal")
            Case "Entire Unit No Fingerjoints (visible parts)"
                AstragalFingerJointsYesNo = "No"
            Case Else
                AstragalFingerJointsYesNo = sFingerjoints
        End Select

        AddNewAssembyInstruction(oAstragalAssembly, "Astragal Fingerjoints", AstragalFingerJointsYesNo)
    End Sub
    ''' <summary>
    ''' Builds the sash instructions. Every answer comes from the slab's ParentWindow, not from the
    ''' slab itself.
    ''' </summary>
    Private Sub AddSpeciesFinishAssemblyInstructions_WindowSash(ByVal oSlab As AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        'Get Window or Door Sash Material
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Unit", "Sash Material")

        'Is it impact
        Dim IsImpact As Boolean = CC_IsImpact(oSlab.ParentWindow)

        'Get Window Material Options
        Dim InteriorSashMaterialInfo As MilenixSpeciesFinishColorInfo
        Dim ExteriorSashMaterialInfo As MilenixSpeciesFinishColorInfo
        InteriorSashMaterialInfo = GetSpeciesFinishColorDescription(oSlab.ParentWindow, "Sash", "Interior")
        ExteriorSashMaterialInfo = GetSpeciesFinishColorDescription(oSlab.ParentWindow, "Sash", "Exterior")


        'Assemble Interior/Exterior Sash Species
        Dim ExteriorSashSpecies As String = ExteriorSashMaterialInfo.Species
        Dim InteriorSashSpecies As String = InteriorSashMaterialInfo.Species
        Dim ExteriorSashColor As String = ExteriorSashMaterialInfo.DW_Color
        ' A wood sash uses the full ColorFinish text for its exterior color in place of DW_Color.
        If SashMaterial = "Wood" Then ExteriorSashColor = ExteriorSashMaterialInfo.ColorFinish ''Get whole description since interior and exterior could be veneer/laminate different

        ' A wood sash always gets "Interior/Exterior", even when both sides match, e.g.
        ' "Pine/Pine". Other materials show the interior species only.
        Dim InteriorSashSpecies_VL As String = InteriorSashMaterialInfo.Species ''Will be interior unless sash is wood. then append exterior
        If SashMaterial = "Wood" Then InteriorSashSpecies_VL &= "/" & ExteriorSashMaterialInfo.Species
        Dim InteriorSashColor As String = InteriorSashMaterialInfo.ColorFinish
        Dim ExteriorFinishType As String = ExteriorSashMaterialInfo.Finish

        ''Make oak/maple decision
        If oSlab.ParentWindow.SeriesName <> "Vivante Windows and Doors" Then
            If ExteriorSashSpecies = InteriorSashSpecies And ExteriorSashSpecies <> "Pine" Then
                Dim PineSeries As Boolean = IsImpact
                If PineSeries = True Then ExteriorSashSpecies = "Maple"
            End If
        End If

        ' Instructions are written in this order, and any empty value is skipped by the helper.
        AddNewAssembyInstruction(oAssembly, "Finish Type", ExteriorFinishType)
        AddNewAssembyInstruction(oAssembly, "Sash Species", InteriorSashSpecies_VL)
        AddNewAssembyInstruction(oAssembly, "Interior Species", InteriorSashSpecies)
        AddNewAssembyInstruction(oAssembly, "Exterior Species", ExteriorSashSpecies)
        AddNewAssembyInstruction(oAssembly, "Exterior Color", ExteriorSashColor)
        AddNewAssembyInstruction(oAssembly, "Interior Color", InteriorSashColor)

        ''Assemble Fingerjoint Options
        Dim StileFingerJointsYesNo As String = ""
        Dim sFingerjoints As String = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Species-Finish-Color", "Fingerjoints")
        ' "Specify" reads the stile answer and falls back to the sash answer when that is empty.
        ' Both "Entire Unit" wordings give "No", and other answers pass through as given.
        Select Case sFingerjoints
            Case "Specify Fingerjoint Options"
                StileFingerJointsYesNo = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Species-Finish-Color", "Fingerjoint Stiles")
                If StileFingerJointsYesNo = "" Then
                    StileFingerJointsYesNo = GetQuestionCurrentBackEndValue(oSlab.ParentWindow, "Species-Finish-Color", "Fingerjoint Sash")
                End If
            Case "Entire Unit No Fingerjoints (visible parts)", "Entire Unit No Fingerjoints"
                StileFingerJointsYesNo = "No"
            Case Else
                StileFingerJointsYesNo = sFingerjoints
        End Select
        ' An unanswered choice defaults to "Yes", so both fingerjoint instructions below always
        ' carry a value.
        If StileFingerJointsYesNo = "" Then StileFingerJointsYesNo = "Yes"

        AddNewAssembyInstruction(oAssembly, "Stile Fingerjoints", StileFingerJointsYesNo)
        AddNewAssembyInstruction(oAssembly, "Fingerjoint Sash", StileFingerJointsYesNo)

    End Sub
    ''' <summary>
    ''' Builds the frame instructions. The color and finish variables named exterior and interior
    ''' start from the interior frame info, while both frame-color variables start from the exterior
    ''' DW_Color.
    ''' </summary>
    Private Sub AddSpeciesFinishAssemblyInstructions_Frames_All(ByVal oWindow As AWindow, ByVal oFrameAssembly As TormeVex.MultilevelBom)
        Dim FrameFingerJointsYesNo As String

        ''Get Window Material Options
        Dim InteriorFrameMaterialInfo As MilenixSpeciesFinishColorInfo
        Dim ExteriorFrameMaterialInfo As MilenixSpeciesFinishColorInfo
        InteriorFrameMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior")
        ExteriorFrameMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")


        'Assemble Interior/Exterior Frame Species (only returns 1 value irrespective method
        Dim ExteriorColor As String = InteriorFrameMaterialInfo.Color
        Dim InteriorColor As String = InteriorFrameMaterialInfo.Color

        Dim ExteriorFinishType As String = InteriorFrameMaterialInfo.Finish ''specifically call this the finish_type because further up there is a value called that which is used for astragals
        Dim InteriorFinishType As String = InteriorFrameMaterialInfo.Finish

        Dim ExteriorFrameColor As String = ExteriorFrameMaterialInfo.DW_Color
        Dim InteriorFrameColor As String = ExteriorFrameMaterialInfo.DW_Color
        Dim ExteriorFrameFinishType As String = ExteriorFrameMaterialInfo.Finish

        Dim ExteriorFrameSpecies As String = ExteriorFrameMaterialInfo.Species
        Dim InteriorFrameSpecies As String = InteriorFrameMaterialInfo.Species

        ' Only the value written as "Exterior Color" switches to the full ColorFinish for K-Kron2.
        ' "Exterior Frame Color" keeps the DW_Color.
        If ExteriorFrameFinishType = "K-Kron2" Then ExteriorFrameColor = ExteriorFrameMaterialInfo.ColorFinish ''Get whole description since interior and exterior could be veneer/laminate different
        AddNewAssembyInstruction(oFrameAssembly, "Finish Type", ExteriorFrameFinishType)

        ''CustomBevels
        '12-12-18: Check If Window has custom bevel
        If CC_IsEvoOperatorKit(oWindow) Then
            Dim TempStopMaterialInfo As MilenixSpeciesFinishColorInfo
            TempStopMaterialInfo = GetSpeciesFinishColorDescription(oWindow, "Stops", "Interior")

            ExteriorColor = TempStopMaterialInfo.Color
            InteriorColor = TempStopMaterialInfo.Color
            ExteriorFinishType = TempStopMaterialInfo.Finish
            InteriorFinishType = TempStopMaterialInfo.Finish
            Dim CustomBevelSpecies As String = TempStopMaterialInfo.DW_Material
            InteriorFrameSpecies = CustomBevelSpecies
        End If

        ' The two color sources always hold the same values here. "White" with "Painted" gives
        ' "White Painted", "" with "Stained" gives "Stained", and a color that equals the finish
        ' gives the color alone. "Natural" with no finish gives "Natural " with a trailing space.
        Dim ExteriorColorDescription As String = InteriorColor & " " & InteriorFinishType
        If InteriorColor = InteriorFinishType Then ExteriorColorDescription = InteriorColor
        If ExteriorFinishType <> "" Then ExteriorColorDescription = ExteriorFinishType
        If ExteriorColor <> "" And ExteriorColor <> ExteriorFinishType Then ExteriorColorDescription = ExteriorColor & " " & ExteriorFinishType

        ''One bom part that will define 1 type, either trim, stop, etc
        ''Frames
        Dim FrameSpeciesDescription As String = InteriorFrameSpecies
        ' The exterior species is appended only when the interior text does not already contain
        ' it. "Oak" and "Pine" give "Oak/Pine"; "Pine" and "Pine" give "Pine". An empty exterior
        ' species appends nothing, since every string contains "".
        If FrameSpeciesDescription.Contains(ExteriorFrameSpecies) = False Then FrameSpeciesDescription &= "/" & ExteriorFrameSpecies

        '8-8-18: FingerJoint options (Entire Unit No Fingerjoints, Add to Frames, Add to Sashes, Add Only to Exterior Of Exterior)
        FrameFingerJointsYesNo = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints")
        If FrameFingerJointsYesNo = "" Then
            FrameFingerJointsYesNo = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Frame")
        End If
        Select Case FrameFingerJointsYesNo
            Case "Specify Fingerjoint Options"
                FrameFingerJointsYesNo = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Frame")
            Case "Entire Unit No Fingerjoints (visible parts)", "Entire Unit No Fingerjoints"
                FrameFingerJointsYesNo = "No"
        End Select
        If FrameFingerJointsYesNo = "" Then FrameFingerJointsYesNo = "Standard Fingerjoints"


        ''Exterior casing and accessories
        Dim ExteriorCasingAccessoriesFingerJoints As String = ""
        ' Only the Heritage Series gets a value here: the frame result, overridden by its own
        ' casing/accessories answer when that is non-empty. Other series leave it empty, so no
        ' instruction is written.
        If oWindow.SeriesName = "Heritage Series" Then
            ''7-10-20: Note: "Pine Joinery Heritage Series does not fingerjoint casings"
            ExteriorCasingAccessoriesFingerJoints = FrameFingerJointsYesNo
            Dim TempExteriorCasingAccessoriesFingerJoints As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Exterior Casing/Accessories")
            If TempExteriorCasingAccessoriesFingerJoints <> "" Then ExteriorCasingAccessoriesFingerJoints = TempExteriorCasingAccessoriesFingerJoints
        End If


        ' "Exterior Frame Color" receives the exterior DW_Color. "Interior Color" receives the
        ' description built from the interior or stop values.
        AddNewAssembyInstruction(oFrameAssembly, "Frame Species", FrameSpeciesDescription)
        AddNewAssembyInstruction(oFrameAssembly, "Interior Species", InteriorFrameSpecies)
        AddNewAssembyInstruction(oFrameAssembly, "Exterior Species", ExteriorFrameSpecies)
        AddNewAssembyInstruction(oFrameAssembly, "Exterior Color", ExteriorFrameColor)
        AddNewAssembyInstruction(oFrameAssembly, "Exterior Frame Color", InteriorFrameColor)
        AddNewAssembyInstruction(oFrameAssembly, "Interior Color", ExteriorColorDescription)
        AddNewAssembyInstruction(oFrameAssembly, "Frame Fingerjoints", FrameFingerJointsYesNo)
        ''Only for heritage windows
        AddNewAssembyInstruction(oFrameAssembly, "Exterior Casing/Accessories Fingerjoints", ExteriorCasingAccessoriesFingerJoints)
    End Sub
    ''' <summary>
    ''' Returns the value of the first dimension whose backend name matches. It returns 0 when none
    ''' match, so a missing dimension looks the same as a zero one.
    ''' </summary>
    Private Function GetSubunitDimensionFloatValue(ByVal oSubunit As AWindow, ByVal strDimensionName As String) As Single
        For Each oDimension As Dimension In oSubunit.Dimensions
            If oDimension.BackendName = strDimensionName Then Return oDimension.Value
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns the display name of the current answer of the first matching dimension, or "" when
    ''' none match.
    ''' </summary>
    Private Function GetSubunitDimensionCurrentAnswer(ByVal oSubunit As AWindow, ByVal strDimensionName As String) As String
        For Each oDimension As Dimension In oSubunit.Dimensions
            If oDimension.BackendName = strDimensionName Then Return oDimension.CurrentAnswer.DisplayName
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Searches each branch top-down. A subunit whose type code is accepted at its level is
    ''' collected and its children are not searched; any other subunit is searched further. The
    ''' accepted codes differ by level. Non-matching subunits at the fourth level are dropped, and
    ''' deeper levels are never reached.
    ''' </summary>
    Private Function GetAllSlabSubUnits(ByVal oParentSlab As AWindow) As WindowList
        Dim slist As New WindowList

        ''4 levels deep so that subunits of subunits of subunits of subunits are found!
        For Each oSubUnit1 As AWindow In oParentSlab.SubUnits
            If oSubUnit1.SubUnitType = 6 Or oSubUnit1.SubUnitType = 5 Then
                slist.Add(oSubUnit1)
            Else
                For Each oSubUnit2 As AWindow In oSubUnit1.SubUnits
                    If oSubUnit2.SubUnitType = 8 Or oSubUnit2.SubUnitType = 4 Then
                        slist.Add(oSubUnit2)
                    Else
                        For Each oSubUnit3 As AWindow In oSubUnit2.SubUnits
                            If oSubUnit3.SubUnitType = 9 Or oSubUnit3.SubUnitType = 4 Then
                                slist.Add(oSubUnit3)
                            Else
                                For Each oSubUnit4 As AWindow In oSubUnit3.SubUnits
                                    If oSubUnit4.SubUnitType = 9 Or oSubUnit4.SubUnitType = 4 Then
                                        slist.Add(oSubUnit4)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Return slist
    End Function

    ''' <summary>
    ''' Uses the same four-level walk as GetAllSlabSubUnits, but with one requested type at every
    ''' level. A matching subunit is not searched further, so matches nested under it are not
    ''' returned.
    ''' </summary>
    Private Function GetAllSubUnitsInSlabByType(ByVal oParentSlab As AWindow, ByVal SubUnitType As SubUnitTypes) As WindowList
        Dim slist As New WindowList

        ''4 levels deep so that subunits of subunits of subunits of subunits are found!
        For Each oSubUnit1 As AWindow In oParentSlab.SubUnits
            If oSubUnit1.SubUnitType = SubUnitType Then
                slist.Add(oSubUnit1)
            Else
                For Each oSubUnit2 As AWindow In oSubUnit1.SubUnits
                    If oSubUnit2.SubUnitType = SubUnitType Then
                        slist.Add(oSubUnit2)
                    Else
                        For Each oSubUnit3 As AWindow In oSubUnit2.SubUnits
                            If oSubUnit3.SubUnitType = SubUnitType Then
                                slist.Add(oSubUnit3)
                            Else
                                For Each oSubUnit4 As AWindow In oSubUnit3.SubUnits
                                    If oSubUnit4.SubUnitType = SubUnitType Then
                                        slist.Add(oSubUnit4)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Return slist
    End Function

    ''' <summary>
    ''' Adds an instruction only when the value is non-empty and the name is not already present, so
    ''' the first caller wins and later values are ignored. Numeric values also get a
    ''' fractional-inch twin, unless the name mentions Weight, Bevel or Angle.
    ''' </summary>
    Private Sub AddNewAssembyInstruction(ByVal oAssembly As TormeVex.MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)
        If strValue <> "" And oAssembly.Instructions(strInstructionName) Is Nothing Then
            oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
            If IsNumeric(strValue) And strInstructionName.Contains("Weight") = False And strInstructionName.Contains("Bevel") = False And strInstructionName.Contains("Angle") = False Then AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, strValue)
        End If
    End Sub

    ''' <summary>
    ''' The string value is converted to Single on the call, rounded to 1/64-inch steps (0.015625),
    ''' and followed by an inch mark, Chr(34). The new name adds " (Fractional Inches)", and this
    ''' add does not check for an existing entry.
    ''' </summary>
    Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As TormeVex.MultilevelBom, ByVal strInstructionName As String, ByVal sValue As Single)
        ' One leading space from the conversion is removed so the text starts with its first
        ' digit.
        Dim strFracIn As String = ConvertDecimalToFraction(sValue, 0.015625) & Chr(34)
        If strFracIn.StartsWith(" ") Then strFracIn = strFracIn.Remove(0, 1)
        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFracIn))
    End Sub
#End Region

#Region "Bom Part Creation"
    ''' <summary>
    ''' Builds casement frame parts. Each segment is rotated and becomes a jamb part with a running
    ''' "Part Identifier". Four weatherstrip foam parts follow, and a last pass adds geometry, the
    ''' parent assembly and the part class to parts without a cut length.
    ''' </summary>
    Private Sub CreateBOMParts_CasementFrame_OLD(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal FrameSegments As CompSegment())
        Dim vsa As VSACommon = oWindow.ParentCommon
        ''Create Frame Parts - Vary based on frame type(Timber vs Door)

        ''Assume do a US window for wood (4 compincrements), then later adapt to door)
        Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        '4-9-18: Rotate
        FrameSegments = RotateCompSegments(FrameSegments)
        'Loop thr the  comp segments and create Bom Parts
        Dim InstructionList As New MultilevelBomInstructionList

        Dim iFrameCounter As Integer = 0
        ' Each jamb's profile and offsets come from the wood casement lookups keyed by the
        ' segment's orientation.
        For Each oStrMember As CompSegment In FrameSegments
            Dim strProfileName As String = "Frame " & oStrMember.Orientation.ToString & " Jamb"
            Dim strProfile As String = GetPartProfile_Frame_WoodCasement(oWindow, "Frame " & oStrMember.Orientation.ToString & " Jamb")
            Dim CWOffsets As CompSettings = GetOffsets_Frame_WoodCasement(vsa, oStrMember.Orientation.ToString, strProfile)
            Dim fThickness As Single = 0
            Dim fCutLengthAdjust As Single = 0
            Dim fTopOutsideOffset As Single = CWOffsets.SillO
            Dim fBottomOutsideOffset As Single = CWOffsets.HeadO
            Dim fLeftOutsideOffset As Single = CWOffsets.LeftSideO
            Dim fRightOutsideOffset As Single = CWOffsets.RightSideO
            Dim strHeadSillMiterType As String = CWOffsets.RectHead.ToString
            Dim strRightLeftMiterType As String = CWOffsets.RectSill.ToString
            ' The thickness is chosen by orientation. Any orientation other than these four leaves
            ' it 0.
            Select Case oStrMember.Orientation
                Case Orientation.Bottom
                    fThickness = CWOffsets.SillT
                Case Orientation.Top
                    fThickness = CWOffsets.HeadT
                Case Orientation.Left
                    fThickness = CWOffsets.LeftSideT
                Case Orientation.Right
                    fThickness = CWOffsets.RightSideT
            End Select


            CreatePartsWithDimensions(strProfileName, strProfile, oStrMember.Orientation.ToString, fThickness, fCutLengthAdjust, fLeftOutsideOffset, fBottomOutsideOffset, fRightOutsideOffset,
                                      strRightLeftMiterType, strHeadSillMiterType, "Frame " & oStrMember.Orientation.ToString & " Jamb", oWindow, oAssembly, InstructionList)

            iFrameCounter += 1
            ' The identifier goes on whichever part is last in oAssembly.Parts after the call.
            ' Numbering starts at 1, in the order of the rotated segments.
            AddBomPartInstruction(CType(oAssembly.Parts(oAssembly.Parts.Count - 1), MultilevelBomPart), oAssembly, "Part Identifier", iFrameCounter)

        Next

        ' The foam parts use fixed profiles and dimensions and get no "Part Identifier".
        CreatePartsWithDimensions("Weatherstrip Foam Head", "B5048", "Head", 0.1875, 1.21875, -1.5625, 0, -1.5625,
                      "LapSideThrough", "LapSideThrough", "Head Jamb", oWindow, oAssembly, InstructionList)


        CreatePartsWithDimensions("Weatherstrip Foam Left Side", "B5048", "LeftSide", 0.1875, -1.046875, 0, -1.046875, 0,
                      "LapSideThrough", "LapSideThrough", "Head Jamb", oWindow, oAssembly, InstructionList)
        CreatePartsWithDimensions("Weatherstrip Foam Right Side", "B5048", "RightSide", 0.1875, -1.046875, 0, -1.046875, 0,
                      "LapSideThrough", "LapSideThrough", "Head Jamb", oWindow, oAssembly, InstructionList)
        CreatePartsWithDimensions("Weatherstrip Foam Sill", "B5047", "Sill", 0.1875, 0, -1.5625, -1.5625, -1.5625,
                      "LapSideThrough", "LapSideThrough", "Head Jamb", oWindow, oAssembly, InstructionList)

        'Now loop thr the bom parts of the itemassembly one more time to add in all the instructions for that haven't been applied yet (or different) because of rotation
        For Each oPart As MultilevelBomPart In oAssembly.Parts

            ' Only parts without a "Cut Length" are filled here. Each one reassigns FrameSegments,
            ' so the next part's calculation starts from the segments left by the previous part.
            If oPart.Instructions("Cut Length") Is Nothing Then
                Dim segments = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, oPart))
                FrameSegments = RotateCompSegments(segments)

                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oPart, FrameSegments)
                ''Finally add a Parent Assembly Instruction
                Dim ParentAssemblyInstruction As New MultilevelBomInstruction("Parent Assembly", "Frame")
                oPart.Instructions.Add(ParentAssemblyInstruction)
                ''Now add a part class based off of its profile and some smarts
                If oPart.Instructions("Part Class") Is Nothing And oPart.Instructions("Profile") IsNot Nothing Then
                    Dim strPartClass = "Aluminum Extrusion"
                    If oPart.Instructions("Profile").Value = "B5048" Then strPartClass = "Weatherstrip"
                    If IsNumeric(oPart.Instructions("Profile").Value.Substring(0, 1)) Then strPartClass = "Wood Part"
                    AddNewPartInstruction(oPart, "Part Class", strPartClass)
                End If

            End If
        Next
    End Sub

#End Region

End Class
