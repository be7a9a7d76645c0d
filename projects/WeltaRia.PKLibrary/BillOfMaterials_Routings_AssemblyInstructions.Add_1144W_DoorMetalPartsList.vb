' Decides, for one door sash part in a multilevel bill of materials, whether it goes on the metal
' door sash parts list, and if so attaches routing and machining instructions to it. The routine
' reads the part's own instructions, the parent assembly's instructions, the window's
' configuration answers and the geometry of its sash subunits. It writes every result back onto
' the part through AddNewPartInstruction or Instructions.Add. In order, it picks machine or manual
' cut, adds a cart label and a color description, and classifies the part for the saw. It then
' computes punch, intermediate rail and lock positions for stiles, or intermediate stile positions
' for rails. The part is changed in place and nothing is returned.
Imports WeltaRia

Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Parts Lists "
    ''' <summary>
    ''' Parts that are meeting stiles, or whose Part Class is not exactly "Aluminum Extrusion",
    ''' leave without any instruction added. strWorkCenter becomes the value of both the saw file
    ''' instruction and the cart label instruction.
    ''' </summary>
    Private Sub Add_1144W_DoorMetalPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strWorkCenter As String)
        '
        ' Handles both Entrance Door & Patio Door Metal Sash (pre-formed and extruded aluminum parts)

        Const k_PartsListFile As String = "1144W - Door Sash Metal Parts List"
        ' Used as the instruction name of the cart label, paired with the work center passed in.
        Const k_CartLabelFile As String = "1143W - Door Sash Metal Cart Label"
        Dim strPartClass As String
        Dim strPartDesc As String
        Dim strProfile As String
        Dim strColorFinish As String
        Dim blnMultiSlide As Boolean
        Dim blnSlidingDoor As Boolean
        Dim blnAddPartsList As Boolean
        Dim strLockPosition As String
        Dim strLockHeight As String
        Dim strLockType As String
        Dim strVintage As String
        Dim strFinishType As String
        Dim strStileLoc As String
        Dim sngCutLength As Single
        Dim strPartOrientation As String
        Dim strLoc_2ClipAngle As String
        Dim sngLoc_TopPunch As Single
        Dim sngLoc_BottomPunch As Single
        Dim strPartTypeDesc As String
        Dim strPanelStyle As String
        Dim strPanelHinging As String
        Dim blnIsFolding As Boolean
        Dim blnIsExterior As Boolean
        Dim blnIsSwingingTransom As Boolean
        Dim blnRadiusHead As Boolean
        Dim blnLockActionAt90 As Boolean
        Dim strBackset As String
        Dim sngTopRailW As Single
        Dim sngBottomRailW As Single
        Dim strPartCode As String
        Dim strSawPartType As String
        Dim sngCutAngle1 As Single
        Dim sngCutAngle2 As Single
        Dim sngSawTopPunch As Single
        Dim sngSawBottomPunch As Single
        Dim strSawTopPunch As String
        Dim strSawBottomPunch As String
        Dim strInstName As String
        Dim sngModuleOffset As Single
        Dim oInstruction As CommonLibrary.MultilevelBomInstruction
        ' Filled by GetAllSlabSubUnits and reused by both the stile branch and the rail branch
        ' further down.
        Dim arSlabSubUnits As WindowList
        Dim sngRailStartY As Single
        Dim sngRailEndY As Single

        ' The check is a plain substring test on the description, so any part whose description
        ' contains "Meeting Stile" is skipped, whatever its class.
        If oPart.Description.Contains("Meeting Stile") Then
            ' No Parts list for Entry Meeting Stile
            Return
        End If

        ' GET PART CLASS - ONLY ALUMINUM EXTRUSIONS
        strPartClass = GetInstructionValues(oPart.Instructions("Part Class"))
        ' The comparison is an exact, case-sensitive string match on the Part Class instruction
        ' value.
        If strPartClass <> "Aluminum Extrusion" Then
            Return
        End If

        ' strPartDesc is read here but is not used by any later step of this routine.
        strPartDesc = GetInstructionValues(oPart.Instructions("Part Type"))
        strProfile = GetInstructionValues(oPart.Instructions("Profile"))

        ' GET CUT LENGTH
        sngCutLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))

        ' IS THIS A SLIDING DOOR OR A MULTI SLIDE DOOR?
        blnSlidingDoor = CC_IsSlidingDoor(oWindow)
        ' Both flags are computed once. blnSlidingDoor later chooses between the sliding lock
        ' section and the folding/exterior lock section.
        blnMultiSlide = CC_IsMultiSlide(oWindow)

        ' GET LOCK POSITION
        strLockPosition = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)

        ' GET LOCK HEIGHT
        strLockHeight = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Lock Height", True)

        '***************************************************************************************
        ' FLAG THIS PART FOR PART LIST EXCEPT FOR SPECIAL PARTS LIKE NON-STANDARD PROFILES, CHANNELS, PROFILES WITH RADIUS
        blnAddPartsList = False
        ' A part qualifies only if its description contains "Extrusion" and also "Stile" or
        ' "Rail". Or evaluates both sides, which is harmless here because Contains has no side
        ' effects.
        If oPart.Description.Contains("Extrusion") AndAlso (oPart.Description.Contains("Stile") Or oPart.Description.Contains("Rail")) Then
            blnAddPartsList = True
        End If
        ' These two profiles are always left off the list, even if the description test above
        ' matched.
        If strProfile = "BU117" Or strProfile = "BU316" Then
            blnAddPartsList = False
        End If
        ' Only the presence of a "Radius" instruction matters, not its value, and it overrides the
        ' earlier flag.
        If oPart.Instructions("Radius") IsNot Nothing Then
            blnAddPartsList = False
        End If

        ' Everything up to the end of the routine runs only for flagged parts. Unflagged parts get
        ' no instruction at all.
        If blnAddPartsList Then
            Select Case strProfile
                ' The condition below relies on VB precedence, where And binds tighter than Or. It
                ' reads as (length ≤ 120 and height neither 54" nor 16") or (height 54" and
                ' sliding door). For example, a 130" part with a 54" lock on a sliding door is
                ' machine cut. A 130" part with any other height is manually cut, and so is a 100"
                ' part with a 16" lock.
                Case "BU611", "BU612", "BU615", "BU616", "BU619", "BU622"
                    ' DON'T ADD MACHINE CUT IF CUT LENGTH > 120" EXCEPT FOR SPECIAL LOCK LOCATIONS
                    If sngCutLength <= 120 And Not strLockHeight = "54"" Lock Height" And Not strLockHeight = "16"" Lock Height" _
                    Or strLockHeight = "54"" Lock Height" And blnSlidingDoor Then
                        AddNewPartInstruction(oPart, k_PartsListFile, "20-Machine Cut")
                        ' This instruction carries the work center as its value. Its presence is
                        ' tested later to decide whether the coded saw part type is written.
                        AddNewPartInstruction(oPart, "4000W - Door Sash Metal Saw File", strWorkCenter)
                    Else
                        AddNewPartInstruction(oPart, k_PartsListFile, "10-Manual Cut")
                    End If
                ' Profiles outside the machine-cut list are always manually cut; only the label
                ' text changes when the lock position mentions Madison.
                Case Else
                    If Not strLockPosition.Contains("Madison") Then
                        AddNewPartInstruction(oPart, k_PartsListFile, "10-Manual Cut")
                    Else
                        AddNewPartInstruction(oPart, k_PartsListFile, "10-Manual Cut - Madison Handle")
                    End If
            End Select

            ' Cart Label Instruction
            oInstruction = New CommonLibrary.MultilevelBomInstruction(k_CartLabelFile, strWorkCenter)
            ' The cart label is added for every flagged part, whichever cut type was chosen above.
            oPart.Instructions.Add(oInstruction)

            '***************************************************************************************
            strColorFinish = GetInstructionValues(oPart.Instructions("Color"))
            ' Anodized finishes get the finish type as a prefix. For example, Finish Type
            ' "Anodized" with Color "Bronze" gives "Anodized Bronze".
            strFinishType = GetInstructionValues(oPart.Instructions("Finish Type"))
            If strFinishType = "Anodized" Then
                strColorFinish = strFinishType & " " & strColorFinish
            End If

            ' IF COLOR IS CUSTOM THEN STRIP OUT "Custom" and REPLACE WITH ACTUAL COLOR
            If strColorFinish.Contains("Custom") Then
                ' strCustomString stays empty when the question group, the question or its answer
                ' is missing, so each lookup step is guarded against Nothing.
                Dim strCustomString As String = ""
                Dim strCustomColor As String
                Dim objQG As QuestionGroup
                Dim objQuestion As Question
                objQG = oWindow.QuestionGroups("Species-Finish-Color")
                If objQG IsNot Nothing Then
                    objQuestion = objQG.Questions("Custom Exterior Color Code - Sash")
                    If (objQuestion IsNot Nothing) Then
                        ' Length is an Integer used as a condition, so any nonzero length counts
                        ' as True and an empty answer counts as False.
                        If (objQuestion.CurrentStringValue.Length) Then
                            strCustomString = objQuestion.CurrentStringValue
                        End If
                    End If
                End If

                ' DW_Color holds the exterior sash color text. A leading "Custom " is removed so
                ' the word is not repeated in the final string.
                strCustomColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).DW_Color

                ' SEARCH FOR EXTERIOR COLOR IN COLOR DESCRIPTION FIELD
                If strCustomColor.StartsWith("Custom ") Then
                    strCustomColor = strCustomColor.Replace("Custom ", "")
                End If

                ' The result is "Custom ", then the color code, a space, then the color. With no
                ' code answered, it contains two spaces in a row.
                strColorFinish = "Custom " & strCustomString & " " & strCustomColor
            End If

            ' Color delimited with brackets
            AddNewPartInstruction(oPart, "Color Description", strColorFinish)

            strLoc_2ClipAngle = ""
            sngLoc_TopPunch = 0
            sngLoc_BottomPunch = 0

            ' Later, a value starting with "Lock Stile" marks this part as the lock stile for the
            ' sliding door lock punches.
            strPartTypeDesc = GetInstructionValues(oPart.Instructions("Part Type Description"))
            ' NEED TO VERIFY STILE LOCATION, I.E. HINGE /LATCH SIDE
            strStileLoc = GetInstructionValues(oAssembly.Instructions("Astragal Location"))
            ' strStileLoc holds the astragal location. It is compared with the part orientation to
            ' decide which stile carries the lock.
            strPartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))
            strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
            ' A value of "Stat" on an exterior door sets blnLockActionAt90, which keeps the stile
            ' from being treated as a lock stile. A value starting with "S" also affects the
            ' exterior punch test.
            strPanelHinging = GetInstructionValues(oAssembly.Instructions("Panel Hinging"))
            blnIsFolding = CC_IsFoldingDoor(oWindow)
            blnIsExterior = CC_IsExteriorDoor(oWindow)
            blnIsSwingingTransom = CC_IsSwingingDoorTransom(oWindow)
            blnRadiusHead = CC_IsRadiusHead(oWindow)

            strVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
            strLockType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)
            ' Only backsets of "35 mm" and "60 mm" are tested below; any other backset value
            ' leaves the punch decision to the other conditions.
            strBackset = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Backset", True)

            ' STATIONARY PANEL OF AN EXTERIOR DOOR
            blnLockActionAt90 = blnIsExterior And strPanelHinging = "Stat"

            ' Rail widths start at zero, and zero means not found. They drive the top and bottom
            ' punch locations.
            Dim arBottomRail As WindowList
            Dim objSU As WeltaRia.AWindow
            sngTopRailW = 0
            sngBottomRailW = 0
            ' Every sash subunit of the window is scanned, not only the slab of this assembly, so
            ' the last Head Rail and Sill Rail found across all slabs set the widths.
            For Each objSU In oWindow.SubUnits.GetByType(SubUnitTypes.Sash) ' GET SASH SUBUNITS
                arBottomRail = GetAllSlabSubUnits(objSU)  ' GET Bottom Rail for each slab
                For Each oSubUnit As WeltaRia.AWindow In arBottomRail
                    If oSubUnit.SubUnitType = SubUnitTypes.Rail Then 'Will always get the overall rail width from the subunit
                        If oSubUnit.SubUnitName = "Head Rail" Then ' only adding top rail width
                            sngTopRailW = GetSubunitDimensionFloatValue(oSubUnit, "Overall Rail Width")
                        ElseIf oSubUnit.SubUnitName = "Sill Rail" Then
                            sngBottomRailW = GetSubunitDimensionFloatValue(oSubUnit, "Overall Rail Width")
                        End If
                    End If
                Next
            Next
            ' get height of top rail, and bottom rail from the parts of the assembly
            If sngTopRailW = 0 And sngBottomRailW = 0 Then
                ' This fallback runs only when neither width was found from subunits. If one width
                ' was found, the other stays zero. The width comes from the Head or Sill aluminum
                ' extrusion part of this assembly, and the last such part wins.
                Dim oPartX As CommonLibrary.MultilevelBomPart
                For Each oPartX In oAssembly.Parts
                    If GetInstructionValues(oPartX.Instructions("Part Orientation")) = "Head" And GetInstructionValues(oPartX.Instructions("Part Class")) = "Aluminum Extrusion" Then
                        ' GET PROFILE WIDTH
                        sngTopRailW = GetExtrusionProfileWidth(GetInstructionValues(oPartX.Instructions("Profile")))
                    ElseIf GetInstructionValues(oPartX.Instructions("Part Orientation")) = "Sill" And GetInstructionValues(oPartX.Instructions("Part Class")) = "Aluminum Extrusion" Then
                        ' GET PROFILE WIDTH
                        sngBottomRailW = GetExtrusionProfileWidth(GetInstructionValues(oPartX.Instructions("Profile")))
                    Else
                        ' NOP
                    End If
                Next
            End If
            '*****************************************************************************************************
            ' SAW PART TYPES
            strSawPartType = "" : strPartCode = ""
            ' The description is tested before the orientation, so a Top Rail or Bottom Rail part
            ' is classed as a rail whatever its orientation says.
            If oPart.Description.Contains("Top Rail") Then
                strSawPartType = "Top Rail" : strPartCode = "1"
            ElseIf oPart.Description.Contains("Bottom Rail") Then
                strSawPartType = "Bottom Rail" : strPartCode = "2"
            ElseIf strPartOrientation = "Left Stile" Or strPartOrientation = "LeftSide" Then
                ' By precedence this reads as (lock stile location is Left Stile) or (astragal is
                ' Left Stile and not blnLockActionAt90). The lock stile location alone is enough,
                ' while the astragal only counts when the part is not on the stationary panel of
                ' an exterior door.
                If GetInstructionValues(oAssembly.Instructions("Lock Stile Location")) = "Left Stile" Or strStileLoc = "Left Stile" And Not blnLockActionAt90 Then
                    strSawPartType = "Lock Stile Left" : strPartCode = "7"
                Else
                    strSawPartType = "Non Lock Stile Left" : strPartCode = "8"
                End If
            ElseIf strPartOrientation = "Right Stile" Or strPartOrientation = "RightSide" Then
                ' This mirrors the left-side test: the lock stile gets code 3 and the other stile
                ' gets code 4.
                If GetInstructionValues(oAssembly.Instructions("Lock Stile Location")) = "Right Stile" Or strStileLoc = "Right Stile" And Not blnLockActionAt90 Then
                    strSawPartType = "Lock Stile Right" : strPartCode = "3"
                Else
                    strSawPartType = "Non Lock Stile Right" : strPartCode = "4"
                End If
            ElseIf strPartOrientation.StartsWith("Intermediate Rail") Then
                ' Intermediate rails and intermediate stiles share code 6.
                strSawPartType = "Intermediate Rail" : strPartCode = "6"
            ElseIf strPartOrientation.StartsWith("Intermediate Stile") Then
                strSawPartType = "Intermediate Stile" : strPartCode = "6"
            Else
                ' Parts matching none of the tests, including rail types other than top and
                ' bottom, are recorded as "None" with code 0.
                strSawPartType = "None" : strPartCode = "0"
            End If
            AddNewPartInstruction(oPart, "Saw Part Type", strSawPartType)
            ' The coded value is added only for machine-cut parts, since only they received the
            ' saw file instruction earlier.
            If Not oPart.Instructions("4000W - Door Sash Metal Saw File") Is Nothing Then
                AddNewPartInstruction(oPart, "Saw Part Type (Coded)", strPartCode)
            End If

            ' Stiles get punch, intermediate rail and lock locations. Rails and intermediate
            ' members take the ElseIf branch at the end for intermediate stile locations.
            If oPart.Description.Contains("Left Stile") Or oPart.Description.Contains("Right Stile") Then
                sngCutAngle1 = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 1"))
                sngCutAngle2 = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 2"))
                ' A stile mitred 45° at both ends gets no top or bottom punch; any other pair of
                ' angles gets them.
                If Not (sngCutAngle1 = 45 And sngCutAngle2 = 45) Then
                    '***************************************************************************************
                    ' TOP PUNCH LOCATION
                    If Not blnRadiusHead Then
                        ' Radius-head units skip the top punch. The location is the rail width
                        ' minus 0.5625, rounded to the nearest 0.001. For example, a 2.5 rail
                        ' width gives 1.938, which is coded "1".
                        sngSawTopPunch = MathHelpers.Round(sngTopRailW - ((1 / 2) + 0.0625), 0.001, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                        AddNewPartInstruction(oPart, "Top Punch", CStr(sngSawTopPunch))
                        ' CODED PUNCH LOCATION FOR THE SAW OPERATOR
                        strSawTopPunch = ""
                        ' Thresholds are tested in ascending order and the first match wins, so
                        ' the code grows with the distance, and anything over 7 is coded "0". For
                        ' example, a 4.75 rail width gives 4.188, which is coded "4".
                        Select Case sngSawTopPunch
                            Case Is <= 2.063
                                strSawTopPunch = "1" ' 1.75" Depth Punch
                            Case Is <= 2.265625
                                strSawTopPunch = "1" ' 1.75" Depth Punch
                            Case Is <= 2.438
                                strSawTopPunch = "6" ' 2.5" Dept Punch
                            Case Is <= 2.828
                                strSawTopPunch = "6" ' 1.75" Depth Punch
                            Case Is <= 4.1
                                strSawTopPunch = "3" ' 1.75" Depth Punch
                            Case Is <= 5.438 ' It is currently assuming a 5" Profile for the Unit Height - 5.5625
                                strSawTopPunch = "4" ' 1.75" Depth Punch
                            Case Is <= 7
                                strSawTopPunch = "5" ' 1.75" Depth Punch
                            Case Else
                                strSawTopPunch = "0" ' No Punch
                        End Select
                        AddNewPartInstruction(oPart, "Top Punch (Coded)", strSawTopPunch)
                    End If
                    '*****************************************************************************************************************
                    ' BOTTOM PUNCH LOCATION
                    sngSawBottomPunch = MathHelpers.Round(sngBottomRailW - ((1 / 2) + 0.0625), 0.001, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                    ' This is the same formula as the top punch. If no sill width was found,
                    ' sngBottomRailW stays 0, the punch becomes -0.563, and the first case codes
                    ' it "1".
                    AddNewPartInstruction(oPart, "Bottom Punch", CStr(sngSawBottomPunch))
                    ' CODED PUNCH LOCATION FOR THE SAW OPERATOR
                    strSawBottomPunch = ""
                    ' The bands match the top punch except the third one ends at 4 instead of 4.1.
                    ' So 4.05 is coded "3" for a top punch but "4" for a bottom punch.
                    Select Case sngSawBottomPunch
                        Case Is <= 2.063
                            strSawBottomPunch = "1" ' 1.75" Depth Punch
                        Case Is <= 2.265625
                            strSawBottomPunch = "1" ' 1.75" Depth Punch
                        Case Is <= 2.438
                            strSawBottomPunch = "6" ' 2.5" Dept Punch
                        Case Is <= 2.828
                            strSawBottomPunch = "6" ' 1.75" Depth Punch
                        Case Is <= 4
                            strSawBottomPunch = "3" ' 1.75" Depth Punch
                        Case Is <= 5.438
                            strSawBottomPunch = "4" ' 1.75" Depth Punch
                        Case Is <= 7
                            strSawBottomPunch = "5" ' 1.75" Depth Punch
                        Case Else
                            strSawBottomPunch = "0" ' No Punch
                    End Select
                    AddNewPartInstruction(oPart, "Bottom Punch (Coded)", strSawBottomPunch)
                End If
                '***************************************************************************************
                ' INTERMEDIATE RAIL LOCATIONS FOR THE SAW

                Dim intCountSlabNum As Integer = 0

                ' intCountSlabNum counts every sash subunit in order, whether or not it matches,
                ' so it gives the slab's position among all sash subunits.
                For Each oSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                    intCountSlabNum = intCountSlabNum + 1

                    ' A slab matches in three ways. Its number can equal the assembly's number, as
                    ' with "Panel 2" and "Slab 2", which both reduce to "2". It can be the single
                    ' slab named "Slab". Or its position can equal the assembly's number.
                    If oAssembly.Name.Replace("Panel ", "") = oSubUnit.SubUnitName.Replace("Slab ", "") Or oSubUnit.SubUnitName = "Slab" _
                    Or oAssembly.Name.Replace("Panel ", "") = CStr(intCountSlabNum) Then ' GET SASH SUBUNITS
                        Dim intCountSubunit As Integer = 0
                        ' Intermediate rails are numbered in the order GetAllSlabSubUnits returns
                        ' them, and the count restarts for each matching slab.
                        arSlabSubUnits = GetAllSlabSubUnits(oSubUnit)
                        For Each oSubunit2 As AWindow In arSlabSubUnits
                            If oSubunit2.SubUnitType = SubUnitTypes.IntermediateRail Then
                                intCountSubunit = intCountSubunit + 1
                                Dim sngOrigSawHorzRailWidth As Single = GetSubunitDimensionFloatValue(oSubunit2, "Overall Intermediate Rail Width")
                                ' The counter has already advanced, so a rail with no location
                                ' dimension is skipped but still uses up a number. The next rail
                                ' therefore gets the following suffix.
                                If oSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab") IsNot Nothing Then
                                    Dim sngOrigSawHorzRailLoc As Single = oSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab").Value
                                    ' The location is measured from the slab bottom, minus the
                                    ' rail width, plus 0.5625, and rounded to 0.001. For example,
                                    ' a location of 30 with width 2 gives 28.563.
                                    Dim sngOrigSawHorzRailSecondLoc As Single = MathHelpers.Round(sngOrigSawHorzRailLoc - sngOrigSawHorzRailWidth + 0.5625, 0.001, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                                    strInstName = "Intermediate Rail Location"
                                    ' The first rail writes "Intermediate Rail Location", and
                                    ' later ones add a suffix such as "Intermediate Rail Location
                                    ' 2".
                                    If intCountSubunit > 1 Then
                                        strInstName = strInstName & " " & CStr(intCountSubunit)
                                    End If
                                    AddNewPartInstruction(oPart, strInstName, CStr(sngOrigSawHorzRailSecondLoc))
                                End If
                            End If
                        Next
                    End If
                Next

                '*******************************************************************************************************************************
                ' LOCK PUNCH LOCATION
                If blnSlidingDoor Then
                    ' For sliding doors, only the lock stile gets lock machining. That is the
                    ' stile whose part type description starts with "Lock Stile" or whose
                    ' orientation equals the astragal location. This branch covers every lock
                    ' height except 54" and excludes Dallas handles; 54" cases go to the ElseIf
                    ' below.
                    If (strPartTypeDesc.StartsWith("Lock Stile") Or strStileLoc = strPartOrientation) _
                    And Not strLockHeight = "54"" Lock Height" _
                    And Not (strLockType.Contains("Dallas") Or strLockPosition.Contains("Dallas")) Then
                        ' The lock position text picks the branch, and the first Contains match
                        ' wins. For all branches here, profile BU622 gets the punch but no coded
                        ' punch.
                        If strLockPosition.Contains("Multi-Point") Then
                            ' THE UNIT HAS 4 POINT LOCKS
                            AddNewPartInstruction(oPart, "Lock Punch", "9.634 @ 1.281")
                            If strProfile = "BU622" Then
                            Else
                                AddNewPartInstruction(oPart, "Lock Punch (Coded)", "4")
                            End If
                            ' Only the 16" lock height lowers the multi-point lock location; every
                            ' other height in this branch uses 29.857.
                            If strLockHeight = "16"" Lock Height" Then
                                AddNewPartInstruction(oPart, "Lock Location", "7.857")
                            Else
                                AddNewPartInstruction(oPart, "Lock Location", "29.857")
                            End If
                        ElseIf strLockPosition.Contains("Pre-404") Then
                            ' PRE-404 1 POINT SINGLE POINT LOCK
                            AddNewPartInstruction(oPart, "Lock Punch", "8.425 @ 1.281")
                            If strProfile = "BU622" Then
                            Else
                                AddNewPartInstruction(oPart, "Lock Punch (Coded)", "2")
                            End If
                            ' The Pre-404 location is fixed regardless of lock height and is also
                            ' written as its coded form.
                            AddNewPartInstruction(oPart, "Lock Location", "29.857")
                            AddNewPartInstruction(oPart, "Lock Location (Coded)", "29.857")
                        ElseIf (strLockPosition.Contains("Single Point") Or strLockPosition.Contains("Dual Point")) _
                                                 And Not (strLockPosition.Contains("Flush Pull") Or strLockPosition.Contains("Allure") Or strLockPosition.Contains("Square")) Then
                            ' Madison handles get no punch here, but they still fall through to
                            ' the lock location choice below.
                            If strLockPosition.Contains("Madison") Then
                                ' Because Madison has a dual point single point bar with meeting rail Stock stile.  This one is very special.
                            Else
                                AddNewPartInstruction(oPart, "Lock Punch", "6.000 @ 1.281")
                                If strProfile = "BU622" Then
                                Else
                                    AddNewPartInstruction(oPart, "Lock Punch (Coded)", "1")
                                End If
                            End If

                            ' Lock location choice: without C Handle or Dual Point, it depends on
                            ' lock height. C Handle without Dual Point gets 36.125, and so does
                            ' Dual Point without Madison. Only a Dual Point Madison reaches the
                            ' last branch.
                            If Not (strLockPosition.Contains("C Handle") Or strLockPosition.Contains("Dual Point")) Then
                                If strLockHeight = "16"" Lock Height" Then
                                    AddNewPartInstruction(oPart, "Lock Location", "13.468")
                                Else
                                    AddNewPartInstruction(oPart, "Lock Location", "35.468")
                                End If
                            ElseIf strLockPosition.Contains("C Handle") And Not strLockPosition.Contains("Dual Point") Then
                                AddNewPartInstruction(oPart, "Lock Location", "36.125")
                            ElseIf strLockPosition.Contains("Dual Point") And Not strLockPosition.Contains("Madison") Then
                                AddNewPartInstruction(oPart, "Lock Location", "36.125")
                            ElseIf strLockPosition.Contains("Dual Point") Then
                                If strLockHeight = "16"" Lock Height" Then
                                    AddNewPartInstruction(oPart, "Lock Location", "11.125")
                                Else
                                    ' Vintages containing "#218" get a different location, plus an
                                    ' instruction recording the vintage itself.
                                    If strVintage.Contains("#218") Then
                                        ' #218 VINTAGE PATIO DOOR - EXTRA LOCATION ON THE SASH CAM LOCK SIDE LOCK STILE
                                        AddNewPartInstruction(oPart, "Lock Location", "39.125")
                                        AddNewPartInstruction(oPart, "Lock Location Vintage", strVintage)
                                    Else
                                        AddNewPartInstruction(oPart, "Lock Location", "33.125")
                                    End If
                                End If
                            End If
                        ElseIf strLockPosition.Contains("Dual Point") And strLockPosition.Contains("Flush Pull") Then
                            ' Dual Point Flush Pull ends up here because the previous branch
                            ' excludes Flush Pull. The "#218" vintage shifts the location unless
                            ' the lock height is 16".
                            If strVintage.Contains("#218") And Not strLockHeight = "16"" Lock Height" Then
                                ' Location moved due to pre-pattern of this vintage hinge
                                AddNewPartInstruction(oPart, "Lock Location", "35.8125")
                                AddNewPartInstruction(oPart, "Lock Location Vintage", strVintage)
                            Else
                                ' Each profile has its own location and punch. BU650 has a
                                ' location that depends on height, BU622 has a fixed one, and
                                ' BU612 gets only a punch. Other profiles get only the machine ID.
                                If strProfile = "BU650" Then
                                    If strLockHeight = "16"" Lock Height" Then
                                        AddNewPartInstruction(oPart, "Lock Location", "7.805")
                                    Else
                                        AddNewPartInstruction(oPart, "Lock Location", "29.805")
                                    End If
                                    If blnSlidingDoor Then
                                        AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .828")
                                    ElseIf blnMultiSlide Then
                                        AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .438")
                                    End If
                                ElseIf strProfile = "BU622" Then
                                    If blnSlidingDoor Then
                                        AddNewPartInstruction(oPart, "Lock Location", "29.805")
                                        AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .792")
                                    End If
                                ElseIf strProfile = "BU612" Then
                                    If blnSlidingDoor Then
                                        AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .859")
                                    End If
                                End If
                            End If
                            ' The machine ID is added for every Dual Point Flush Pull part,
                            ' whether or not a punch was written.
                            AddNewPartInstruction(oPart, "Machine ID", "#2311")
                        ElseIf strLockPosition.Contains("Allure") Or strLockPosition.Contains("Square") Then
                            ' Allure and Square handles get a lock location only at the 16"
                            ' height; at other heights only the punch is added.
                            If strLockHeight = "16"" Lock Height" Then
                                AddNewPartInstruction(oPart, "Lock Location", "12.106")
                            End If
                            ' The punch size depends on the profile, and profiles outside these
                            ' four get no punch.
                            Select Case strProfile
                                Case "BU651", "BU650"
                                    ' Punch size specific to Allure Door
                                    AddNewPartInstruction(oPart, "Lock Punch", "3.94 @ 1.235")
                                Case "BU612", "BU622"
                                    ' Punch size specific to Allure Door (BU612 and BU622)
                                    AddNewPartInstruction(oPart, "Lock Punch", "3.94 @ 1.209")
                                Case Else
                                    ' No instruction added.
                            End Select
                        ElseIf strLockPosition.Contains("Dallas") Then
                            If strLockHeight = "16"" Lock Height" Then
                                AddNewPartInstruction(oPart, "Lock Location", "10.029")
                            End If
                            ' Punches to fit Dallas Door
                            Select Case strProfile
                                Case "BU612", "BU622", "BU615", "BU651", "BU650"
                                    AddNewPartInstruction(oPart, "Lock Punch", "11.866 @ 1.25")
                                Case Else
                            End Select
                        End If

                    ElseIf (strPartTypeDesc.StartsWith("Lock Stile") Or strStileLoc = strPartOrientation) _
                                                     And strLockHeight = "54"" Lock Height" _
                                                     And strLockPosition.Contains("Dual Point") _
                                                     And (strLockPosition.Contains("Flush Pull") Or strLockPosition.Contains("Madison")) Then
                        ' At the 54" height, only Dual Point Flush Pull and Dual Point Madison
                        ' locks are machined. Each gets a fixed location and a machine ID, and its
                        ' punch depends on the profile.
                        If strLockPosition.Contains("Dual Point") And strLockPosition.Contains("Flush Pull") Then
                            AddNewPartInstruction(oPart, "Lock Location", "45.805")
                            If strProfile = "BU650" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .828")
                                ElseIf blnMultiSlide Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .438")
                                End If
                            ElseIf strProfile = "BU622" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .792")
                                End If
                            ElseIf strProfile = "BU612" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "9.665 @ .859")
                                End If
                            End If

                            AddNewPartInstruction(oPart, "Machine ID", "#2311")
                        ElseIf strLockPosition.Contains("Dual Point") And strLockPosition.Contains("Madison") Then
                            '*******************************************************************************
                            ' Madison Door Lock
                            AddNewPartInstruction(oPart, "Lock Location", "49.125")
                            ' Madison punch sizes match across the listed profiles; profiles
                            ' outside BU650, BU622 and BU612 get only the location and machine ID.
                            If strProfile = "BU650" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "7.281 @ 1.453")
                                End If
                            ElseIf strProfile = "BU622" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "7.280 @ 1.453")
                                End If
                                If blnMultiSlide Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "7.280 @ 1.453")
                                End If
                            ElseIf strProfile = "BU612" Then
                                If blnSlidingDoor Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "7.280 @ 1.453")
                                End If
                            End If
                            ' This machine ID differs from the Flush Pull one, so the two lock
                            ' types are routed to different machines.
                            AddNewPartInstruction(oPart, "Machine ID", "#2092")
                        End If
                    End If

                ElseIf blnIsFolding Or blnIsExterior Then

                    ' We exclude electronic vertical rod hinged doors and handles without prep
                    If (Not (strLockType = "" Or strLockPosition = "Concealed Shoot Bolts") _
                    Or strLockPosition.Contains("Point Prep")) _
                    And Not strLockPosition.Contains("Electronic") _
                    And Not strLockType = "No Handle - Guts Only - No Prep - Stat. Appearance" Then
                        ' Non-sliding doors are machined only when they are folding or exterior
                        ' and the handle setup has a prep, meaning not electronic and not "guts
                        ' only". Even then, only the stile whose description contains the
                        ' assembly's lock stile location is machined, and not on a stationary
                        ' exterior panel.
                        If oPart.Description.Contains("Stile") And oPart.Description.Contains(GetInstructionValues(oAssembly.Instructions("Lock Stile Location"))) _
                        And Not blnLockActionAt90 Then
                            If Not (((strBackset = "35 mm" _
                            And Not (strProfile = "BU622" Or strProfile = "BU672")) _
                            Or strBackset = "60 mm") _
                            Or (blnIsExterior AndAlso (strPanelHinging.StartsWith("S") Or (Not strStileLoc = "" _
                                                                    And strStileLoc = GetInstructionValues(oAssembly.Instructions("Lock Stile Location")) _
                                                                    And (strLockPosition.Contains("w/ 2 Point Flush Bolt") Or strLockPosition = "Single Point Lock"))))) Then
                                ' The Not skips the punch in three cases. The first is a 35 mm
                                ' backset on profiles other than BU622/BU672. The second is any 60
                                ' mm backset. The third is an exterior door whose hinging starts
                                ' with "S", or whose astragal sits on the lock stile with a flush
                                ' bolt or single point lock.
                                If strProfile = "BU622" Or strProfile = "BU672" Then
                                    AddNewPartInstruction(oPart, "Lock Punch", "8.425 @ 0.828")
                                Else
                                    ' Hardware Pocket Prep with 4 Sided Cut
                                    AddNewPartInstruction(oPart, "Lock Punch", "8.425 @ 1.75")
                                    AddNewPartInstruction(oPart, "Lock Punch (Coded)", "3")
                                End If
                                ' A standard height gets 30.113 and 54" gets 48.613. A 16" lock
                                ' height gets the punch but no lock location.
                                If (strLockHeight <> "54"" Lock Height" And strLockHeight <> "16"" Lock Height") Then
                                    AddNewPartInstruction(oPart, "Lock Location", "30.113")
                                ElseIf strLockHeight = "54"" Lock Height" Then
                                    AddNewPartInstruction(oPart, "Lock Location", "48.613")
                                End If
                            End If
                        End If
                    End If
                End If
                '***************************************************************************************
                ' INTERMEDIATE STILE LOCATIONS FOR RAILS
                '***************************************************************************************
            ElseIf oPart.Description.Contains("Top Rail") Or oPart.Description.Contains("Bottom Rail") Or oPart.Description.Contains("Intermediate") Then
                Dim strSubunitName As String
                For Each objSU In oWindow.SubUnits.GetByType(SubUnitTypes.Sash) ' GET SASH SUBUNITS
                    ' The names are stripped without the space, so "Panel 2" and "Slab 2" both
                    ' become " 2" and still match. A single slab named "Slab" always matches.
                    If oAssembly.Name.Replace("Panel", "") = objSU.SubUnitName.Replace("Slab", "") Or objSU.SubUnitName = "Slab" Then
                        Dim intCountSubunit As Integer = 0
                        ' GET ALL SLAB SUBUNITS
                        arSlabSubUnits = GetAllSlabSubUnits(objSU)
                        ' The Y span is reset for each matching slab. If no matching rail is
                        ' found, both ends stay 0.
                        sngRailStartY = 0
                        sngRailEndY = 0
                        ' GET RAIL
                        For Each oSubUnit As AWindow In arSlabSubUnits
                            ' The description decides which rail kind is wanted. When several
                            ' subunits match, such as several intermediate rails, the last one
                            ' sets the span.
                            If oSubUnit.SubUnitName = "Head Rail" And oPart.Description.Contains("Top Rail") Then
                                sngRailStartY = oSubUnit.StartY
                                sngRailEndY = oSubUnit.EndY
                            ElseIf oSubUnit.SubUnitName = "Sill Rail" And oPart.Description.Contains("Bottom Rail") Then
                                sngRailStartY = oSubUnit.StartY
                                sngRailEndY = oSubUnit.EndY
                            ElseIf oSubUnit.SubUnitType = SubUnitTypes.IntermediateRail And oPart.Description.Contains("Intermediate Rail") Then
                                sngRailStartY = oSubUnit.StartY
                                sngRailEndY = oSubUnit.EndY
                            End If
                        Next
                        ' GET INTERMEDIATE STILES ON THE RAIL
                        For Each oSubUnit As AWindow In arSlabSubUnits
                            ' An intermediate post counts when it starts exactly where the rail
                            ' ends or ends exactly where the rail starts, so only posts touching
                            ' the rail's edges are picked up.
                            If oSubUnit.SubUnitType = SubUnitTypes.IntermediatePost _
                            AndAlso (oSubUnit.StartY = sngRailEndY Or oSubUnit.EndY = sngRailStartY) Then
                                intCountSubunit = intCountSubunit + 1
                                Dim sngIMWidth As Single = GetSubunitDimensionFloatValue(oSubUnit, "Overall Intermediate Stile Width")
                                ' The offset is the post's StartX plus half its width plus 0.5625,
                                ' rounded to 0.001. For example, StartX 20 with width 1.5 gives
                                ' 21.313.
                                sngModuleOffset = MathHelpers.Round(oSubUnit.StartX + ((sngIMWidth) / 2) + 0.5625, 0.001, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                                strSubunitName = "Intermediate Stile Location"
                                ' The first stile writes "Intermediate Stile Location", and later
                                ' ones add a suffix such as "Intermediate Stile Location 2".
                                If intCountSubunit > 1 Then
                                    strSubunitName = strSubunitName & " " & CStr(intCountSubunit)
                                End If
                                AddNewPartInstruction(oPart, strSubunitName, CStr(sngModuleOffset))
                            End If
                        Next
                    End If
                Next
            End If  ' Bottom Ifs
        End If
    End Sub
#End Region

End Class
