' Builds the "1018M - Move Labels" instruction for one window assembly and attaches it, together
' with a set of "Move Label Info-…" instructions, to that assembly's bill of materials. It first
' reads the window's configuration answers and returns early for excluded units. It then picks a
' station code from the product name and assembly name, or "2 Point" for oversized units. For sash
' and frame assemblies only, it adds further label instructions from several sources: divided-lite
' and bar-profile instructions already on the assembly, colours, unit type, performance, casing
' and jambs, mulls and exterior coating. A tape-glazed flag may also be written to the window's
' top-level "Unit" assembly.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Partial Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "1000M Assembly"

#Region "Youngstown"
#Region "Modifications to Existing Processes"
    ''' <summary>
    ''' Adds the instructions straight to oAssembly.Instructions, so the assembly must already carry
    ''' any "Divided Lites", "Interior Bar Profile" or "Paint Before Glass" instructions it needs
    ''' before this method is called.
    ''' </summary>
    Private Sub Add_1018M_MoveLabelsInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim oInstruction As New MultilevelBomInstruction("1018M - Move Labels", "")
        Dim strWindowProductName, strExtInstSelect, strExtColorSelect, strIntInstSelect, strSashPerformance, strUnitType, strReplacementItem, strProductTreeName, strHinging As String
        Dim blnIsFenTech, blnIsCasement, blnIsProductTransomPicture, blnIsSingleHung As Boolean

        ' Every configuration value is read before the exit checks below, so each question is
        ' looked up even when the method returns early.
        strWindowProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        strProductTreeName = CustomString("ReturnProductTreeName", Nothing, oWindow)

        strExtInstSelect = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating")
        strExtColorSelect = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color")

        strIntInstSelect = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
        strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        strReplacementItem = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item")
        strSashPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        blnIsFenTech = CC_IsFenTechUnit(oWindow)
        blnIsSingleHung = CC_IsSingleHung(oWindow)
        ' Matches by substring on the product tree name, so any tree name containing "Transom" or
        ' "Picture" counts.
        blnIsProductTransomPicture = strProductTreeName.Contains("Transom") Or strProductTreeName.Contains("Picture")

        ' These exits run before the replacement-item override below, so they test the unit type
        ' as answered, not as overridden.
        If strUnitType = "Glass Only" Then Exit Sub
        If CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub
        If strWindowProductName = "Casement" And (strHinging = "L" Or strHinging = "R") And blnIsFenTech Then Exit Sub

        ' If a replacement item type is selected use it over the drop down value.  This overrides the replacement setting
        ' on the Unit.
        If strReplacementItem.Length > 0 Then
            strUnitType = strReplacementItem
        End If

        ' Uses an exact match on "Frame", so assemblies whose names only contain "Frame" still go
        ' on.
        If oWindow.SeriesName = "Windquest Series" And strWindowProductName = "Single Hung" And Not oWindow.Shape = WindowTypes.Circle And oAssembly.Name = "Frame" Then Exit Sub

        Select Case strWindowProductName
            ' In this group only assemblies whose names contain "Sash" (W2) or "Frame" (W1) get a
            ' code; any other assembly keeps the value the instruction was built with.
            Case "Double Hung", "Double Slider", "Single Hung", "Single Slider", "Triple Sliders", "Picture Sliders", "Double Hung Bay", "Basement", "Double Hung-Replacement : 3 1/4"" Frame", "Triple Sliders-Replacement : 3 1/4"" Frame", "Double Slider-Replacement : 3 1/4"" Frame", "Double Hung Studio-Replacement : 1 7/16"" Sash"

                If oAssembly.Name.Contains("Sash") Then
                    oInstruction.Value = "W2"
                ElseIf oAssembly.Name.Contains("Frame") Then
                    oInstruction.Value = "W1"
                End If

            Case "Casement", "Awnings", "Casement Bow", "Casement Bay"
                oInstruction.Value = "W4"

            Case "SingleSlidingDoor", "DoubleSlidingDoor", "QuadSlidingDoor"
                oInstruction.Value = "W3"

            Case "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Double Hung Transom-Replacement : 3 1/4"" Frame", "Casement/Awning Transom", "Sliding Door Transom", "Casement/Awning Picture", "Double Hung Studio-Replacement : 3 1/4"" Frame"
                ' Windquest Series units and the four product names listed here get W4. Other
                ' studio and transom units get W1.
                If oWindow.SeriesName.ToString = "Windquest Series" Or strWindowProductName = "Casement/Awning Transom" Or strWindowProductName = "Casement/Awning Picture" Or strWindowProductName = "Double Hung Studio-Replacement : 3 1/4"" Frame" Or strWindowProductName = "Double Hung Transom-Replacement : 3 1/4"" Frame" Then
                    oInstruction.Value = "W4"
                Else
                    oInstruction.Value = "W1"
                End If

            ' Products not listed fall back to W4, except names containing "Door", which get W3,
            ' e.g. "Sliding Door Transom-X" becomes W3.
            Case Else
                oInstruction.Value = "W4"
                If strWindowProductName.Contains("Door") Then
                    oInstruction.Value = "W3"
                End If

        End Select


        ' Overrides every code chosen above when either side is over 96, e.g. a 100 x 60 unit
        ' becomes "2 Point" whatever its product type.
        If oWindow.Width > 96 Or oWindow.Height > 96 Then
            oInstruction.Value = "2 Point"
        End If

        oAssembly.Instructions.Add(oInstruction)
        ' Runs after the size override, so the "Welder Name" value always matches the final 1018M
        ' value.
        AddNewAssemblyInstruction(oAssembly, "Welder Name", oInstruction.Value)

        Dim vsaParent As VSACommon = oWindow.ParentCommon

        ' Everything from here on applies only to sash and frame assemblies; other assemblies get
        ' just the 1018M and Welder Name instructions.
        If oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Frame") Then
            'Handle PIA RIA Inst
            If Not oAssembly.Instructions("Divided Lites") Is Nothing Then
                If oAssembly.Instructions("Divided Lites").Value = "Performance Divided Lites" Then
                    ' Yields "PDL", or "PDL-LP" when the existing bar profile instruction is "Low
                    ' Profile".
                    Dim instMain As New MultilevelBomInstruction("Move Label Info-PDL", "PDL")
                    If Not oAssembly.Instructions("Interior Bar Profile") Is Nothing Then
                        If oAssembly.Instructions("Interior Bar Profile").Value = "Low Profile" Then
                            instMain.Value += "-LP"
                        End If
                    End If
                    oAssembly.Instructions.Add(instMain)
                End If
            End If

            Dim inst As New MultilevelBomInstruction("Move Label Info-Specials", "Specials")

            ' And binds tighter than Or, so this reads as (Bow/Bay tree and not a sash) or (not a
            ' circle and not a Single Hung sash). Every non-circle frame therefore passes here.
            If (strProductTreeName.Contains("Bow") Or strProductTreeName.Contains("Bay")) And Not oAssembly.Name.Contains("Sash") Or (Not oWindow.Shape = WindowTypes.Circle And Not (strProductTreeName = "Single Hung" And oAssembly.Name.Contains("Sash"))) Then
                oAssembly.Instructions.Add(inst)
            ElseIf oAssembly.Name = "Frame" AndAlso (oWindow.Width > 96 Or oWindow.Height > 96 And Not strWindowProductName.EndsWith("SlidingDoor")) Then
                oAssembly.Instructions.Add(inst)
            End If

            Dim strColorInst As String = ""
            ' Only White and Beige exteriors produce a code, e.g. White with "Dark Oak Laminate"
            ' gives "3D". Any other combination leaves the code blank, yet the colour instruction
            ' is still added below.
            Select Case strExtColorSelect
                Case "White"
                    Select Case strIntInstSelect
                        Case Is = ""
                            strColorInst = "03"
                        Case "Natural Cherry Laminate"
                            strColorInst = "3C"
                        Case "Dark Oak Laminate"
                            strColorInst = "3D"
                        Case "Natural Oak Laminate"
                            strColorInst = "3L"
                    End Select
                Case "Beige"
                    Select Case strIntInstSelect
                        Case Is = ""
                            strColorInst = "05"
                        Case "Natural Cherry Laminate"
                            strColorInst = "5C"
                        Case "Dark Oak Laminate"
                            strColorInst = "5D"
                        Case "Natural Oak Laminate"
                            strColorInst = "5L"
                        Case "White Ash Laminate"
                            strColorInst = "5W"
                    End Select
            End Select

            Dim instColor As New MultilevelBomInstruction("Move Label Info-Color", strColorInst)
            oAssembly.Instructions.Add(instColor)

            ' strUnitType may hold the replacement item here, so a replacement item of "Sash Only"
            ' also triggers this label.
            If strUnitType = "Sash Only" Then
                Dim instSash As New MultilevelBomInstruction("Move Label Info-Sash Only", "Sash Only")
                oAssembly.Instructions.Add(instSash)
            End If

            If strUnitType = "Frame Only" Then
                Dim instSash As New MultilevelBomInstruction("Move Label Info-Frame Only", "Frame Only")
                oAssembly.Instructions.Add(instSash)
            End If

            ' Sashes always qualify on assembly type. Frames qualify only for single hung, transom
            ' or picture units, and then only with one of the listed performance answers.
            If (oAssembly.Name.Contains("Sash") Or ((blnIsSingleHung Or blnIsProductTransomPicture) And oAssembly.Name.Contains("Frame"))) _
                AndAlso (strSashPerformance.Contains("Energy Performance") Or strSashPerformance = "Non-Impact" Or strSashPerformance.Contains("High Performance")) Then
                Dim instTape As New MultilevelBomInstruction("Move Label Info-Tape", "TAPE")
                oAssembly.Instructions.Add(instTape)
                ' The tape-glazed flag goes on the window's first BOM entry, and only when that
                ' entry is named "Unit". If "Tape Glazed" is already there it is left unchanged,
                ' so repeated calls for sash and frame add it once.
                Dim oUnitAssy As MultilevelBom = Nothing
                If Not oWindow.MultiLevelBOM Is Nothing Then
                    If oWindow.MultiLevelBOM.Count > 0 Then
                        If oWindow.MultiLevelBOM(0).Name = "Unit" Then oUnitAssy = oWindow.MultiLevelBOM(0)
                    End If
                End If
                If Not oUnitAssy Is Nothing Then
                    If oUnitAssy.Instructions("Tape Glazed") Is Nothing Then
                        AddNewAssemblyInstruction(oUnitAssy, "Tape Glazed", "Yes")
                    End If
                End If
            End If

            ' Casing, jamb and mull labels are for frames outside bow and bay product trees.
            If oAssembly.Name.Contains("Frame") AndAlso (Not strProductTreeName.Contains("Bow") And Not strProductTreeName.Contains("Bay")) Then

                ' These answers come from the wrapping of the parent's first window, not from
                ' oWindow.
                Dim strCasingJambsApllied As String = GetQuestionCurrentBackEndValue(vsaParent.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
                Dim strInteriorCasingJambsApllied As String = GetQuestionCurrentBackEndValue(vsaParent.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
                Dim strJambsApplied As String = GetQuestionCurrentBackEndValue(vsaParent.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")

                Dim blnCasingJambsApllied As Boolean = strCasingJambsApllied = "Yes"
                ' Interior counts as applied when either interior casing or jambs are "Yes".
                Dim blnInteriorCasingJambsApllied As Boolean = strInteriorCasingJambsApllied = "Yes" Or strJambsApplied = "Yes"

                Dim blnWrappedAndCased As Boolean = blnInteriorCasingJambsApllied And blnCasingJambsApllied

                ' Both sides applied gives "Applied X 2". One side gives "Applied". Neither side
                ' clears the value, so no instruction is added.
                Dim strWrappedValue As String = "Applied"
                If blnWrappedAndCased Then
                    strWrappedValue = "Applied X 2"
                End If

                If Not blnCasingJambsApllied And Not blnInteriorCasingJambsApllied Then strWrappedValue = ""

                If Not strWrappedValue = "" Then
                    Dim instApplied As New MultilevelBomInstruction("Move Label Info-Applied", strWrappedValue)
                    oAssembly.Instructions.Add(instApplied)
                End If

                Dim blnFactoryMulls As Boolean = False
                ' Checks every mull on the parent, so one factory mull anywhere labels every
                ' qualifying frame with "Mull".
                For Each oMull As Mull In vsaParent.Mulls
                    If oMull.MullType.ToString = "FactoryMull" Then
                        blnFactoryMulls = True
                        Exit For
                    End If
                Next

                If blnFactoryMulls Then
                    Dim instMull As New MultilevelBomInstruction("Move Label Info-Mull", "Mull")
                    oAssembly.Instructions.Add(instMull)
                End If

                Dim oCurrentSMG As MullHelpers.SubMullGroup

                oCurrentSMG = MullHelpers.GetSMGFromWindow(oWindow)
                Dim blnFieldMulls As Boolean = False
                ' Field mulls, by contrast, count only within this window's sub-mull group, and
                ' only when the mull lists this window on a side or is the window's first mull on
                ' that side.
                For Each oMull As Mull In oCurrentSMG.Mulls
                    If oMull.MullType.ToString = "FieldMull" Then
                        If oMull.LeftWindows.Contains(oWindow) Or oMull.RightWindows.Contains(oWindow) Or oMull.TopWindows.Contains(oWindow) Or oMull.BottomWindows.Contains(oWindow) _
                            Or (oWindow.LeftMulls.Count > 0 AndAlso oMull Is oWindow.LeftMulls(0)) _
                            Or (oWindow.RightMulls.Count > 0 AndAlso oMull Is oWindow.RightMulls(0)) _
                            Or (oWindow.TopMulls.Count > 0 AndAlso oMull Is oWindow.TopMulls(0)) _
                            Or (oWindow.BottomMulls.Count > 0 AndAlso oMull Is oWindow.BottomMulls(0)) Then
                            blnFieldMulls = True
                            Exit For
                        End If
                    End If
                Next

                If blnFieldMulls Then
                    Dim instFieldMull As New MultilevelBomInstruction("Move Label Info-Field Mull", "Field Mull")
                    oAssembly.Instructions.Add(instFieldMull)
                End If

            End If


            ' Triggered by the "Exterior Coating" answer read at the start; the coating colour
            ' itself is read from the parent's first window.
            If strExtInstSelect = "Yes" Then
                Dim strRutExInstructionsSelect As String = GetQuestionCurrentBackEndValue(vsaParent.Windows(0), "Species-Finish-Color", "Exterior Coating Color")

                ' Check for past orders just in case.
                If strRutExInstructionsSelect = "" Then
                    If oAssembly.Name.Contains("Frame") Then
                        strRutExInstructionsSelect = GetQuestionCurrentBackEndValue(vsaParent.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color")
                    ElseIf oAssembly.Name.Contains("Sash") Then
                        strRutExInstructionsSelect = GetQuestionCurrentBackEndValue(vsaParent.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color")
                    End If

                End If


                If Not strRutExInstructionsSelect = "None" And Not strRutExInstructionsSelect = "" Then
                    Dim strPaintBeforeGlass As String = ""
                    ' An existing "Paint Before Glass" instruction is reused. Otherwise
                    ' AddPaintBeforeGlassInstruction is called and the instruction is looked up
                    ' again, since it may still be absent.
                    If Not oAssembly.Instructions("Paint Before Glass") Is Nothing Then
                        strPaintBeforeGlass = oAssembly.Instructions("Paint Before Glass").Value
                    Else
                        AddPaintBeforeGlassInstruction(oWindow, oAssembly)
                        If Not oAssembly.Instructions("Paint Before Glass") Is Nothing Then
                            strPaintBeforeGlass = oAssembly.Instructions("Paint Before Glass").Value
                        End If
                    End If
                    ' Only the exact text "True" gives "Paint First"; any other value, including a
                    ' missing instruction, gives "Paint".
                    If strPaintBeforeGlass = "True" Then
                        Dim instPaintFirst As New MultilevelBomInstruction("Move Label Info-Paint First", "Paint First")
                        oAssembly.Instructions.Add(instPaintFirst)
                    ElseIf strPaintBeforeGlass <> "True" Then
                        Dim instPaint As New MultilevelBomInstruction("Move Label Info-Paint", "Paint")
                        oAssembly.Instructions.Add(instPaint)
                    End If
                End If
            End If

        End If

    End Sub
#End Region
#End Region

#End Region

End Class
