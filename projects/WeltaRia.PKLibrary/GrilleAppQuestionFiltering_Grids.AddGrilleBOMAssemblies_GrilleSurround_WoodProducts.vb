' Builds the grille surround parts of a grille bill of materials for wood interior products.
' AddGrilleBOMAssemblies_GrilleSurround_WoodProducts finds the sub-unit that holds the given glass
' and gets segment lengths from CalcComLengthHelpers, using offsets from
' GetCompSettings_GrilleSurround. It then adds one mitred wood part per segment to the BOM and
' records the opening width and height and a label summary as assembly instructions.
' GetCompSettings_GrilleSurround chooses one inward offset, applied equally to all four sides,
' from frame type, sticking width, impact rating and product line.
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.PKLibrary
Imports ZALDETIA.CommonData
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.VSAProfilesDataSetTableAdapters
Imports ZALDETIA.CommonData.CommonDataSetTableAdapters

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "Grille Specific Functions"

    ' 2.683 - CSDEV-16427 New Grille that incorporates and wraps the grille surround 'AutoGrid'.  This is specifically for wood interior products - Gympel 3000 and LH99 require a different support and fit
    Public Sub AddGrilleBOMAssemblies_GrilleSurround_WoodProducts(ByVal oWindow As Window, ByVal oGlass As Glass, ByVal GrilleBOM As MultilevelBom)
        ' Holds the sub-unit whose first glass is the exact Glass object passed in; the match is
        ' by reference (Is), not by value, and the first match wins.
        Dim oGHOSM As AWindow = Nothing

        'Find the OSM
        Dim colSubUnits As New WindowList
        colSubUnits.AddRange(GetSubUnits(oWindow, "Glass"))
        For Each oTmpWin As AWindow In colSubUnits
            If oTmpWin.glass IsNot Nothing AndAlso oTmpWin.glass.Count > 0 AndAlso oTmpWin.glass(0) Is oGlass Then
                oGHOSM = oTmpWin
                Exit For
            End If
        Next oTmpWin

        ' With no matching sub-unit the BOM is left untouched and nothing is reported.
        If oGHOSM Is Nothing Then
            Exit Sub
        End If

        Dim sCutLength As String
        ' Segments come from the sub-unit's own glass outline, and CalcCompLengths turns them into
        ' cut lengths shifted by the negative offsets from GetCompSettings_GrilleSurround. The
        ' loop below uses the rotated array in its returned order.
        Dim colSegments As CompSegment() = CalcComLengthHelpers.GetCompSegments(oGHOSM.glass(0).GlassSegments, oGHOSM.WindowType, oGHOSM.Facing)
        Dim arLengths As CompSegment() = CalcComLengthHelpers.CalcCompLengths(colSegments, GetCompSettings_GrilleSurround(oGHOSM))
        arLengths = RotateCompSegments(arLengths)

        ' Start as the sub-unit size and are overwritten segment by segment, so the values left
        ' after the loop come from the last segments that touch them.
        Dim dblOSM_Width As Single = oGHOSM.Width
        Dim dblOSM_Height As Single = oGHOSM.Height
        Dim oPart As MultilevelBomPart
        Dim sProfile As String = GetGrilleSurroundProfile_WoodProducts(oWindow)

        ' Read once and used both for the arched-head deduction and as the final Frame Type
        ' instruction.
        Dim sAQMAFOS_FrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")

        For Each Seg As CompSegment In arLengths
            oPart = New MultilevelBomPart(sProfile, 1)
            AddNewPartInstruction(oPart, "Profile", sProfile)

            Dim sOrientation As String = "Horizontal"
            ' Only Left and Right segments count as vertical; every other orientation, arched
            ' heads included, is treated as horizontal.
            If Seg.Orientation = Orientation.Left Or Seg.Orientation = Orientation.Right Then
                sOrientation = "Vertical"
            End If
            AddNewPartInstruction(oPart, "Part Orientation", sOrientation)
            oPart.Description = "Grille Surround " & sOrientation

            AddNewPartInstruction(oPart, "Quantity", 1)
            AddNewPartInstruction(oPart, "Part Type", "Grille Surround")
            AddNewPartInstruction(oPart, "Part Class", "Wood Part")

            ' Snaps the length to the 0.015625 (1/64 inch) step, nearest direction; for example
            ' 23.41 becomes 23.40625 (1498 steps).
            Dim dblLength As Single = GeneralMath.Round(Seg.CompLength, 0.015625, GeneralMath.RoundDirection.Nearest)
            sCutLength = dblLength
            AddNewPartInstruction(oPart, "Cut Length", sCutLength)
            ' Both ends are cut at 45 degrees so the four pieces mitre into a frame.
            AddNewPartInstruction(oPart, "Cut Angle 1", 45)
            AddNewPartInstruction(oPart, "Cut Angle 2", 45)
            ' A radius is only recorded when positive, and its presence is what marks a horizontal
            ' piece as arched in the checks below.
            If Seg.OSRadius > 0 Then
                AddNewPartInstruction(oPart, "Radius", Seg.OSRadius)
            End If

            'set OSM width and height
            'Find if there is a Radius
            If sOrientation = "Horizontal" And oPart.Instructions("Radius") Is Nothing Then
                ' A straight horizontal piece sets the width outright, replacing any earlier
                ' deduction.
                dblOSM_Width = dblLength
            End If
            If sOrientation = "Vertical" Then
                dblOSM_Height = dblLength
            End If
            'Find if there is a Radius
            If sOrientation = "Horizontal" And oPart.Instructions("Radius") IsNot Nothing Then
                ' An arched head shrinks the running width and height instead of setting them.
                ' With Direct Set, a 30 by 40 opening becomes 28.75 by 39.5; otherwise it becomes
                ' 29.5 by 39.5. A later straight horizontal or vertical piece overwrites these
                ' values, so segment order decides the result. Contains matches any frame type
                ' text that includes "Direct Set".
                Dim sngWidth As Single = 1.25
                Dim sngHeight As Single = 0.5
                If sAQMAFOS_FrameType.Contains("Direct Set") Then
                    dblOSM_Width -= sngWidth
                    dblOSM_Height -= sngHeight
                Else
                    dblOSM_Width -= sngHeight
                    dblOSM_Height -= sngHeight
                End If
            End If

            ' Species answers are read again for every segment, but each pass yields the same
            ' values. The species stays Pine unless Change Species is one of the two Visible
            ' Interior choices.
            Dim sSpecies As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")
            Dim sColor As String
            Dim sSpeciesOrCustom As String = "Pine"
            Dim sCustomSpecies As String = ""
            Dim sTmpSpecies As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", False, "")
            If sSpecies = "Visible Interior" Then
                sSpeciesOrCustom = sTmpSpecies
            ElseIf sSpecies = "Visible Interior and Exterior" Then
                sSpeciesOrCustom = sTmpSpecies
            End If
            ' sCustomSpecies is still empty here on every pass, so only the visibility and text of
            ' the Custom Species question decide this.
            If oWindow.QuestionGroups("Species-Finish-Color") IsNot Nothing AndAlso _
            oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Species") IsNot Nothing AndAlso _
            oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Species").Visible = True AndAlso _
            oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue.Length > 0 AndAlso _
            sCustomSpecies.Length = 0 Then
                sCustomSpecies = oWindow.QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue
            End If
            ' Custom text is added only when the chosen species is exactly "Custom", giving
            ' "Custom " followed by the typed text.
            If sCustomSpecies.Length > 0 AndAlso sSpeciesOrCustom = "Custom" Then
                sSpeciesOrCustom = sSpeciesOrCustom & " " & sCustomSpecies
            End If
            AddNewPartInstruction(oPart, "Species", sSpeciesOrCustom)
            ' Assembly-level species and color are written only on the first segment; later
            ' segments only set their own part instructions.
            If GrilleBOM.Instructions("Interior Species") Is Nothing Then
                AddNewAssemblyInstruction(GrilleBOM, "Interior Species", sSpeciesOrCustom)
            End If

            ' Color comes from the interior finish description for the "Wood Removable" category.
            sColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).ColorFinish
            AddNewPartInstruction(oPart, "Color", sColor)
            If GrilleBOM.Instructions("Interior Color") Is Nothing Then
                AddNewAssemblyInstruction(GrilleBOM, "Interior Color", sColor)
            End If

            GrilleBOM.Parts.Add(oPart)
        Next Seg

        'Remember the final values for the labels
        Dim sFinalWidth As String
        Dim sFinalHeight As String
        ' Single values are converted to strings with VB's default number formatting, with no
        ' fraction rounding.
        sFinalWidth = dblOSM_Width
        sFinalHeight = dblOSM_Height

        'OSM Size
        AddNewAssemblyInstruction(GrilleBOM, "Grille OSM Width", sFinalWidth)
        AddNewAssemblyInstruction(GrilleBOM, "Grille OSM Height", sFinalHeight)

        'Inst to show on label
        'AQMAFOS->FrameType
        '3-13/16 x 79-15/16 Full Lite w/ D-Style, 6-Star Extruded Aluminum, Bronze Color, Pine, Clear Finish
        Dim newInst As New MultilevelBomInstruction("Group Grilles", "")
        ' Taken from visible, answered questions on the glass; if a question name repeats, the
        ' last one wins.
        Dim sWide As String = ""
        Dim sHigh As String = ""
        For Each oQuestion As Question In oGHOSM.glass(0).Questions
            If oQuestion.CurrentAnswer Is Nothing = False And oQuestion.Visible = True Then
                Select Case oQuestion.BackendName
                    Case "Number Wide"
                        sWide = oQuestion.CurrentAnswer.DisplayName
                    Case "Number High"
                        sHigh = oQuestion.CurrentAnswer.DisplayName
                End Select
            End If
        Next
        Dim sSpaceinDivSelected As String = ""
        If oWindow.Grillepattern IsNot Nothing Then
            sSpaceinDivSelected = oWindow.Grillepattern.DisplayName
        End If
        ' Fractional size texts are used only when the BOM already carries them; otherwise the
        ' summary starts with just " x ".
        If GrilleBOM.Instructions("Grille OSM Width (Fractional Inches)") IsNot Nothing Then
            newInst.Value += GrilleBOM.Instructions("Grille OSM Width (Fractional Inches)").Value
        End If
        newInst.Value += " x "
        If GrilleBOM.Instructions("Grille OSM Height (Fractional Inches)") IsNot Nothing Then
            newInst.Value += GrilleBOM.Instructions("Grille OSM Height (Fractional Inches)").Value
        End If
        newInst.Value += ", " & sSpaceinDivSelected
        If sWide <> "" Then
            newInst.Value += ", " & sWide & " Wide"
        End If
        If sHigh <> "" Then
            newInst.Value += " x " & sHigh & " High"
        End If
        ' The instruction is added to the BOM before species and color are appended to its value.
        GrilleBOM.Instructions.Add(newInst)
        If GrilleBOM.Instructions("Interior Species") IsNot Nothing Then
            newInst.Value += ", " & GrilleBOM.Instructions("Interior Species").Value
        End If
        If GrilleBOM.Instructions("Interior Color") IsNot Nothing Then
            newInst.Value += ", " & GrilleBOM.Instructions("Interior Color").Value
        End If
        ' Written after the loop, so one Frame Type instruction is added per call, not one per
        ' segment.
        AddNewAssemblyInstruction(GrilleBOM, "Frame Type", sAQMAFOS_FrameType)

    End Sub

    ''' <summary>
    ''' Walks up to the top-level window so that product line, frame type and impact questions are
    ''' read at unit level, while sticking width is read from the glass sub-unit.
    ''' </summary>
    Public Function GetCompSettings_GrilleSurround(ByRef oGlass As AWindow) As CompSettings
        'We need to find the window level so we can use the ReturnWindowProductName to have specific logic for each product line
        Dim oMainUnit As Window = oGlass
        Do While oMainUnit.ParentWindow IsNot Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        ' Every combination below sets all four offsets, so none stays at its default.
        Dim tmp As CompSettings = New CompSettings()

        Dim sProductLine As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oMainUnit)
        Dim dblStickingWidth As Single = CSSharedFunctions.GetSRPanelStickingWidth(oGlass)
        Dim sFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainUnit, "Unit", "Frame Type", True, "")
        Dim is_Impact As Boolean = CSSharedFunctions.CC_IsImpact(oMainUnit)
        ' An empty or missing frame type takes the non-Direct-Set branch. Impact units get
        ' -0.4609375 whatever the sticking width, and non-impact units get -0.15625 only at an
        ' exact 0.4375 sticking width.
        If sFrameType <> "Direct Set" Then
            If dblStickingWidth <> 0.4375 And is_Impact = False Then
                'Offset glass from 1/2" VSB
                tmp.HeadO = -0.28125
                tmp.SillO = -0.28125
                tmp.LeftSideO = -0.28125
                tmp.RightSideO = -0.28125
            ElseIf dblStickingWidth = 0.4375 And is_Impact = False Then
                'Offset glass from 9/16" VSB
                tmp.HeadO = -0.15625
                tmp.SillO = -0.15625
                tmp.LeftSideO = -0.15625
                tmp.RightSideO = -0.15625
            ElseIf is_Impact = True Then
                'Offset glass from 1/2" VSB
                'Testing indicates that we experience breakage when the glass is as close to the glass pocket wall as for the 
                'standard strippable vinyl set. To avoid this, make the glass 3/32" smaller for the impact product
                tmp.HeadO = -0.4609375
                tmp.SillO = -0.4609375
                tmp.LeftSideO = -0.4609375
                tmp.RightSideO = -0.4609375
            End If
        ElseIf sFrameType = "Direct Set" Then
            ' Direct Set uses the product name: any name containing "Hung" gets -0.53125, and
            ' every other product gets -0.65625.
            If sProductLine.Contains("Hung") = True Then
                'Offset glass from 1-1/16" VSB
                tmp.HeadO = -0.53125
                tmp.SillO = -0.53125
                tmp.LeftSideO = -0.53125
                tmp.RightSideO = -0.53125
            Else
                'Offset glass from 1-5/16" VSB
                tmp.HeadO = -0.65625
                tmp.SillO = -0.65625
                tmp.LeftSideO = -0.65625
                tmp.RightSideO = -0.65625
            End If
        End If

        ' Thickness values are zeroed and every shape construction type is left NotSet, so only
        ' the offsets affect the computed lengths.
        tmp.HeadT = 0
        tmp.LeftSideT = 0
        tmp.RightSideT = 0
        tmp.SillT = 0
        tmp.RectHead = ConstructionType.NotSet
        tmp.RectSill = ConstructionType.NotSet
        tmp.RadExtEyeSide = ConstructionType.NotSet
        tmp.RadEyeSill = ConstructionType.NotSet
        tmp.RadQEyeTSide = ConstructionType.NotSet
        tmp.RadGothicHead = ConstructionType.NotSet
        tmp.PolyTrapSSide = ConstructionType.NotSet
        tmp.PolyTrapTSide = ConstructionType.NotSet
        tmp.PolyClipHead = ConstructionType.NotSet
        tmp.PolyPointHead = ConstructionType.NotSet
        tmp.PolyPointSill = ConstructionType.NotSet

        ' The result is assigned to the function name and then returned; a plain Return tmp would
        ' behave the same.
        GetCompSettings_GrilleSurround = tmp
        Return GetCompSettings_GrilleSurround
    End Function
#End Region
End Class
