' Adds purchased parts flagged as special order to each window's multilevel bill of materials,
' based on the window's family, series and question answers. A partial class method walks every
' window in Common, reads the family tests and the question answers once per window, and then
' visits each of that window's top-level multilevels. Levels named "Unit" get door, window or
' accessory parts from the family branches, plus the custom colour laminate and the sliding-door
' assembly parts. Custom hardware parts are checked on every level, whatever its name. Field mull
' parts go onto mull levels held on Common itself, not on the window.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports TormeVex
Imports WeltaRia.PKLibrary.MullHelpers
Imports ZALDETIA.WindowClassLibrary
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Custom Rules"

#Region "Flag Complete Units as Special Order"
    ''' <summary>
    ''' Common is declared with no type, so Windows, MultiLevelBom and the other members are
    ''' resolved late-bound at run time. The method has no return value and only appends parts,
    ''' levels and instructions. Running it twice on the same Common adds every part again.
    ''' </summary>
    Private Sub FlagSpecialOrderUnits(ByVal Common)
        '-----------------------------------------
        'Written: 2/19/2012
        '-----------------------------------------
        Dim lUnit As Integer = 0
        '---------------------------------------------------------------
        'Loop through all the Units in the MLV
        '--------------------------------------------------------------
        For lUnit = lUnit To Common.Windows.Count - 1
            'Headers for determining Family
            Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(Common.Windows(lUnit))
            ' This vendor flag can be forced to True below, which moves the unit from the
            ' accessory-only branch into the window-part branch.
            Dim isFentech As Boolean = CSSharedFunctions.CC_IsFenTechUnit(Common.Windows(lUnit))
            Dim isSlidingPatio As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(Common.Windows(lUnit))
            Dim isTransomForPatio As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(Common.Windows(lUnit))
            Dim isExternalVendorUnit As Boolean = CSSharedFunctions.CC_IsExternalVendorUnit(Common.Windows(lUnit))
            Dim isSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(lUnit))
            Dim isSwingingDoor As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(Common.Windows(lUnit))
            Dim isRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(Common.Windows(lUnit))
            Dim isFieldMull As Boolean = CSSharedFunctions.CC_IsFieldMull(Common.Windows(lUnit))
            Dim isGeo As Boolean = CSSharedFunctions.CC_IsGeometric(Common.Windows(lUnit))
            Dim isExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(Common.Windows(lUnit))
            Dim isSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(Common.Windows(lUnit))
            ' Most of the branches below compare this text exactly, so a series name with
            ' different case or spacing matches none of them.
            Dim sSeriesName As String = Common.Windows(lUnit).SeriesName.ToString
            'Questions for determining action
            Dim sFentechCompleteUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Unit", "Unit Type", True)
            ' The hinging answer matters only together with the sliding patio flag, where the
            ' value "SDLT" selects the no-glass part ID.
            Dim sSlidingPatioHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.windows(lUnit), "Unit", "Hinging", True)
            Dim sComponetPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Unit", "Component Part Type", True)
            Dim sHandleShipped As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Hardware-Accessories", "Handle(s) Shipped Loose", True)
            Dim sComponentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Unit", "Component Part", True)
            ' The casing answer is read from the wrapping of the first window, not the current
            ' one, so every unit in the loop sees the same casing value.
            Dim sExteriorCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
            Dim sGlazingBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Glass", "Glazing Bead", True)
            Dim sDoorHarwareIncluded As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Hardware-Accessories", "Door Hardware", True)
            Dim sHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Hardware-Accessories", "Hardware", True)
            Dim sHardwareColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Hardware-Accessories", "Hardware Color", True)
            Dim sScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(lUnit), "Hardware-Accessories", "Screen", True)
            ' The product name feeds only the hardware branches at the end, where "Casement" is a
            ' substring match and "Awning" must match exactly.
            Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, Common.Windows(lUnit))
            Dim isRP As Boolean = CSSharedFunctions.CC_IsRoyalPlastSlidingDoor(Common.Windows(lUnit))
            Dim isRSB As Boolean = CSSharedFunctions.CC_IsRehauSlidingPatio(Common.Windows(lUnit))
            '-------------------------------------------------------------------------------------------------------
            'Teutonic radius heads are handled as Fentech units
            '-------------------------------------------------------------------------------------------------------
            If sSeriesName = "Teutonic Series" And isRadiusHead = True Then
                isFentech = True
            End If

            ' An unanswered unit type counts as a complete unit. Both Select blocks and the screen
            ' test then take their "Complete Unit" paths for it.
            If sFentechCompleteUnit = "" Then
                sFentechCompleteUnit = "Complete Unit"
            End If
            Dim Multis As Integer = 0
            '-------------------------------------------------
            'Loop Through all the Multilevels of the Unit
            '-------------------------------------------------
            For Multis = Multis To Common.Windows(lUnit).MultiLevelBOM.Count - 1
                ' Only the level named exactly "Unit" gets the family-specific parts. Sub-levels
                ' are reached only through the screen, mull and sliding-door code below.
                If Common.Windows(lUnit).MultiLevelBOM(Multis).Name = "Unit" Then
                    ' The door test comes before the vendor test, so a door in this series takes
                    ' the door branch even when the vendor flag is also set.
                    If (isExteriorDoor Or isSwingingDoor) And sSeriesName = "Latitude Series" Then
                        ' Each answer adds one part directly to the Unit level. Any other answer,
                        ' including "Component Part Kit", adds nothing in this Select.
                        Select Case sFentechCompleteUnit 'Determine if the MLV is complete and OS. This will pick Door Related or Window Related objects
                            Case Is = "Complete Unit"
                                Dim cpt As New MultilevelBomPart("DoorUnit-Fentech", 1)
                                cpt.Description = "Door and complementary units purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(cpt)
                                cpt.SpecialOrder = True
                            Case Is = "Frame Only"
                                Dim frame As New MultilevelBomPart("DoorComponent-Fentech", 1)
                                frame.Description = "Door frames purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(frame)
                                frame.SpecialOrder = True
                            Case Is = "Sash Only"
                                Dim Sash As New MultilevelBomPart("DoorComponent-Fentech", 1)
                                Sash.Description = "Door Panels purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(Sash)
                                Sash.SpecialOrder = True
                            Case Is = "Screen Only"
                                Dim Screen As New MultilevelBomPart("DoorComponent-Fentech", 1)
                                Screen.Description = "Door Screens purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(Screen)
                                Screen.SpecialOrder = True
                            Case Is = "Glass Only"
                                Dim Glass As New MultilevelBomPart("DoorComponent-Fentech", 1)
                                Glass.Description = "Door Glass purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(Glass)
                                Glass.SpecialOrder = True
                                ' Glass-only doors with an included glazing bead also get a bead
                                ' part. It uses the window-component ID, not the door-component
                                ' ID.
                                If sGlazingBead = "Included" Then
                                    Dim RadBead As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    RadBead.Description = "Radius Bead purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(RadBead)
                                    RadBead.SpecialOrder = True
                                End If
                        End Select
                        '------------------------------------------------------------------------------------------------------
                        'Complete units with a screen get a Screen level with a screen part
                        '----------------------------------------------------------------------------------------------------------
                        If sScreen <> "No Screen" And sScreen <> "" And sFentechCompleteUnit = "Complete Unit" Then
                            Dim scrnCpt As New MultilevelBomPart("DoorComponent-Fentech", 1)
                            scrnCpt.Description = "Screen for hinged doors purchased from Fentech"
                            scrnCpt.SpecialOrder = True
                            Dim scrnMultiLv As New MultilevelBOM("Screen", 1)
                            Common.Windows(lUnit).MultiLevelBOM(Multis).Add(scrnMultiLv)
                            scrnMultiLv.Parts.Add(scrnCpt)
                        End If
                        '-----------------------------------------------------------------------------------
                        'FLAG MULL COMPONENTS
                        '-----------------------------------------------------------------------------------
                        If isFieldMull = True Then
                            Dim smg As SubMullGroup = GetSMGFromWindow(Common.Windows(0))
                            Dim iMull As Integer = 0
                            ' iMull counts mulls from 1 in group order. The third mull in the
                            ' group is matched to a child level named "Mull 3" under any top-level
                            ' "Mull Components" level. A mull with no level of that name gets no
                            ' part.
                            For Each mullItem As Mull In smg.Mulls
                                iMull += 1
                                If Common.MultiLevelBom.count > 0 Then
                                    For Each multi As MultilevelBom In Common.MultiLevelBom
                                        If multi.Name = "Mull Components" Then
                                            For Each ml As MultilevelBom In multi
                                                If ml.Name = "Mull " & iMull Then
                                                    Dim frp As New MultilevelBomPart("DoorComponent-Fentech", 1)
                                                    frp.Description = "Mull Components for hinged doors and complementary units purchased from Fentech"
                                                    frp.SpecialOrder = True
                                                    ' The part carries the name/value pair "Field Mull
                                                    ' Hardware" and "True" through the shared
                                                    ' instruction helper.
                                                    AddNewPartInstruction(frp, "Field Mull Hardware", "True")
                                                    ml.Parts.Add(frp)
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        '-----------------------------------------------------------------------------------
                        'FLAG EXTERIOR CASING/ACCESSORIES
                        '-----------------------------------------------------------------------------------
                        If sExteriorCasing <> "No Casing" And sExteriorCasing <> "" Then
                            Dim acc As New MultilevelBomPart("DoorComponent-Fentech", 1)
                            acc.Description = "Accessories for hinged doors and complementary units purchased from Fentech"
                            Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(acc)
                            acc.SpecialOrder = True
                        End If
                    ElseIf isFentech Then
                        ' Vendor window units: each unit-type answer adds its own parts to the
                        ' Unit level, and an answer that matches no case adds nothing here.
                        Select Case sFentechCompleteUnit
                            Case Is = "Complete Unit"

                                Dim cpt As New MultilevelBomPart("WindowUnit-Fentech", 1)
                                ' The ID starts as the regular complete-unit ID. Either of the two
                                ' series here, or the patio test just below, switches it to the
                                ' no-glass ID. The result is the same whichever condition matched.
                                If sSeriesName = "Windquest Series" Or sSeriesName = "Teutonic Series" Then
                                    cpt.ID = "NoGlassWindowUnit-Fentech"
                                End If
                                ' A sliding patio counts here only when its hinging is "SDLT",
                                ' while a patio transom always counts. A sliding patio with any
                                ' other hinging keeps the regular ID unless the series test above
                                ' already changed it.
                                If (isSlidingPatio = True AndAlso sSlidingPatioHinging = "SDLT") Or isTransomForPatio = True Then
                                    'apparently if it is a patio frame, all of the extra glass and Exterior Glazing beads are in the frame
                                    'and are already going to ship
                                    cpt.ID = "NoGlassWindowUnit-Fentech"
                                End If
                                cpt.Description = "Radius/Geo units purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(cpt)
                                cpt.SpecialOrder = True

                            Case Is = "Frame Only"

                                ' Frame-only parts start with the component ID. A matching patio
                                ' frame or transom switches to the no-glass unit ID instead, for
                                ' the same reason given in the existing comment.
                                Dim frame As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                If (isSlidingPatio = True AndAlso sSlidingPatioHinging = "SDLT") Or isTransomForPatio = True Then
                                    'apparently if it is a patio frame, all of the extra glass and Exterior Glazing beads are in the frame
                                    'and are already going to ship
                                    frame.ID = "NoGlassWindowUnit-Fentech"
                                End If
                                frame.Description = "Frames purchased from Fentech"
                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(frame)
                                frame.SpecialOrder = True
                                If sGlazingBead = "Included" Then
                                    Dim mlc As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    mlc.Description = "Radius Bead purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(mlc)
                                    mlc.SpecialOrder = True
                                End If
                                ' In this series, radius-head frames also get a glazing bead part.
                                ' When the first window's model contains "Wood" and the shared
                                ' vendor-BOM test passes, they also get a wood glazing stop. The
                                ' Contains check is case-sensitive.
                                If sSeriesName = "Forgent Series" Then
                                    If isRadiusHead Then
                                        Dim shaft1 As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                        shaft1.Description = "Glazing Bead purchased from Fentech"
                                        Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(shaft1)
                                        shaft1.SpecialOrder = True
                                        Dim sBuildOrderLine As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", True)
                                        If sBuildOrderLine.Contains("Wood") Then
                                            If CSSharedFunctions.CC_RunFentechBOM(Common.Windows(0)) Then
                                                Dim glazingstop As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                                glazingstop.Description = "Wood Glazing Stop purchased from Fentech"
                                                Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(glazingstop)
                                                glazingstop.SpecialOrder = True
                                            End If
                                        End If
                                    End If
                                End If

                            Case Is = "Sash Only"

                                ' Single-hung units get nothing for "Sash Only", not even the
                                ' radius bead, because the bead test is nested inside this check.
                                If Not (isSingleHung) Then
                                    Dim mlc1 As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    mlc1.Description = "Sash purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(mlc1)
                                    mlc1.SpecialOrder = True
                                    If sGlazingBead = "Included" Then
                                        Dim mlc As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                        mlc.Description = "Radius Bead purchased from Fentech"
                                        Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(mlc)
                                        mlc.SpecialOrder = True
                                    End If
                                End If

                            Case Is = "Glass Only"

                                ' The glass part is skipped for this one series, but the radius
                                ' bead test below still runs. A unit in that series with an
                                ' included bead gets only the bead part.
                                If sSeriesName <> "Windquest Series" Then
                                    Dim shaft1 As New MultilevelBomPart("Glass-Fentech", 1)
                                    shaft1.Description = "Glass purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(shaft1)
                                    shaft1.SpecialOrder = True
                                End If
                                If sGlazingBead = "Included" Then
                                    Dim shaft1 As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    shaft1.Description = "Radius Bead purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(shaft1)
                                    shaft1.SpecialOrder = True
                                End If

                            Case Is = "Screen Only"

                                ' Single-hung units get no screen part from this case.
                                If Not isSingleHung Then
                                    Dim mlc As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    mlc.Description = "Screen purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(mlc)
                                    mlc.SpecialOrder = True
                                End If
                            ' A component kit adds parts only when its part type is "Glazing
                            ' Bead". It then follows the same wood glazing-stop rule as the frame
                            ' case, using the first window's model. Any other kit type adds
                            ' nothing.
                            Case Is = "Component Part Kit"
                                If sComponetPartType = "Glazing Bead" Then
                                    Dim shaft1 As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                    shaft1.Description = "Glazing Bead purchased from Fentech"
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(shaft1)
                                    shaft1.SpecialOrder = True
                                    Dim sBuildOrderLine As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", True)
                                    If sBuildOrderLine.Contains("Wood") Then
                                        If CSSharedFunctions.CC_RunFentechBOM(Common.Windows(0)) Then
                                            Dim glazingstop As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                            glazingstop.Description = "Wood Glazing Stop purchased from Fentech"
                                            Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(glazingstop)
                                            glazingstop.SpecialOrder = True
                                        End If
                                    End If

                                End If
                        End Select
                    Else 'Set Accessories for radiusgeo and circles for fentech
                        ' This runs only for windows that took neither the door branch nor the
                        ' vendor branch. Of these, only radius heads whose shared casing answer is
                        ' one of these two values get an accessory part. The doubled quotes put a
                        ' literal inch mark inside each string.
                        If Not isFentech And isRadiusHead And (sExteriorCasing = "3 1/2"" Brickmould" Or sExteriorCasing = "3 1/2"" Flat Casing") Then
                            Dim acc1 As New MultilevelBomPart("WindowComponent-Fentech", 1)
                            acc1.Description = "Accessories for radius/geo purchased from Fentech"
                            Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(acc1)
                            acc1.SpecialOrder = True
                        End If
                    End If
                    '========================================================================================================
                    'Series always have Int Color. This rule must be hardcoded until we have a way to capture this info
                    '========================================================================================================
                    If sSeriesName = "Teutonic Series" Then
                        '--------------------------------
                        'Set Instruction for Paint Color
                        '--------------------------------
                        Dim sPaint As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Color", True)
                        If sPaint.Contains("Custom") Then
                            Dim CustLaminateCpt As New MultilevelBomPart("CustomColorLaminate", 1)
                            CustLaminateCpt.Description = "Custom Color Laminate"
                            Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(CustLaminateCpt)
                            CustLaminateCpt.SpecialOrder = True
                            ' A window without this question group keeps the laminate part but
                            ' gets no colour instructions.
                            If Common.Windows(lUnit).QuestionGroups("Species-Finish-Color") IsNot Nothing Then
                                For Each defaultQuest As Question In Common.Windows(lUnit).QuestionGroups("Species-Finish-Color").Questions
                                    ' Each visible Defaults question whose display name starts
                                    ' with "Custom Interior Color" becomes one instruction on the
                                    ' laminate, named by the display name and holding the current
                                    ' answer. Three such questions would give three instructions.
                                    If defaultQuest.Visible And defaultQuest.QuestionType = QuestionTypes.Defaults Then
                                        If defaultQuest.DisplayName.StartsWith("Custom Interior Color") Then
                                            AddNewPartInstruction(CustLaminateCpt, defaultQuest.DisplayName, defaultQuest.CurrentStringValue)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    '=================================================================================================================
                    'Special Hardware is Always called Royal Plast. As such this portion will always remain hardcoded
                    '=================================================================================================================
                    If sSeriesName = "Windquest Series" And isSlidingDoor Then
                        ' Only complete units add the door-unit part at the Unit level. The frame,
                        ' sash and screen scan below runs for every unit-type answer.
                        If isRP = True Then '-IF Hardware is RP, FLAG the from/to ML as OS
                            Select Case sFentechCompleteUnit 'Determine if the MLV is complete and OS. This will pick Door Related or Window Related objects
                                Case Is = "Complete Unit"
                                    Dim rp As New MultilevelBomPart("DoorUnit-Energi", 1)
                                    rp.Description = "Door Units purchased from Energi"
                                    rp.SpecialOrder = True
                                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(rp)
                            End Select
                            ' Each child level is matched by substring, in the order Frame, Sash,
                            ' Screen. A level whose name contains both "Frame" and "Sash" gets
                            ' only the frame assembly part.
                            For Each mlevel As MultilevelBom In Common.Windows(lUnit).MultiLevelBOM(Multis)
                                If mlevel.Name.Contains("Frame") Then
                                    Dim frp As New MultilevelBomPart("FrameAssembly-Energi", 1)
                                    frp.Description = "Frame Assembly purchased from Energi"
                                    frp.SpecialOrder = True
                                    mlevel.Parts.Add(frp)
                                    ' Hardware is added when the component part type is "Hardware"
                                    ' or handles ship loose. The part carries the component part
                                    ' name and a "Loose Handle" instruction holding the raw handle
                                    ' answer, so a kit can carry "No" here.
                                    If sComponetPartType = "Hardware" Or sHandleShipped = "Yes" Then
                                        Dim cpt As New MultilevelBomPart("Hardware-Energi", 1)
                                        cpt.Description = "Hardware purchased from Energi"
                                        cpt.SpecialOrder = True
                                        mlevel.Parts.Add(cpt)
                                        AddNewPartInstruction(cpt, "Component Part Name", sComponentPart)
                                        Dim inst As New MultilevelBomInstruction("Loose Handle", sHandleShipped)
                                        cpt.Instructions.Add(inst)
                                    End If
                                ElseIf mlevel.Name.Contains("Sash") Then
                                    Dim Sash As New MultilevelBomPart("SashAssembly-Energi", 1)
                                    Sash.Description = "Sash Assembly purchased from Energi"
                                    Sash.SpecialOrder = True
                                    mlevel.Parts.Add(Sash)
                                ElseIf mlevel.Name.Contains("Screen") Then
                                    Dim Screen As New MultilevelBomPart("ScreenAssembly-Energi", 1)
                                    Screen.Description = "Screen Assembly purchased from Energi"
                                    Screen.SpecialOrder = True
                                    mlevel.Parts.Add(Screen)
                                End If
                            Next
                        End If
                    End If
                End If


                '=================================================================================================================
                'Custom hardware is flagged as special order by supplier
                '=================================================================================================================
                If sSeriesName = "Latitude Series" And isSlidingDoor And sDoorHarwareIncluded = "Custom" Then '-IF CUS FLAG sliding door as OS
                    Dim cpt As New MultilevelBomPart("Hardware-BSIDoorHardware", 1)
                    cpt.Description = "VSDR Hardware purchased from BSI Door Hardware"
                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(cpt)
                    cpt.SpecialOrder = True
                ElseIf sSeriesName = "Latitude Series" And sDoorHarwareIncluded = "Custom" And (sProductName.Contains("Casement") Or sProductName = "Awning") Then
                    Dim cpt As New MultilevelBomPart("Hardware-Truth", 1)
                    cpt.Description = "Hardware purchased from Truth"
                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(cpt)
                    cpt.SpecialOrder = True
                ElseIf sDoorHarwareIncluded = "Custom" Or sHardwareColor = "Custom" Then 'Flag Special Hardware as Special Order
                    Dim cpt As New MultilevelBomPart("Hardware", 1)
                    cpt.Description = "Special hardware purchased from various suppliers"
                    Common.Windows(lUnit).MultiLevelBOM(Multis).Parts.add(cpt)
                    cpt.SpecialOrder = True
                End If
            Next
        Next

    End Sub

#End Region

#End Region

End Class
