' Helpers that turn a window's configuration into bill-of-materials instructions for sliding patio
' units. Two lookups support them: one maps an extrusion profile code to a fixed width, and one
' reads a named dimension from a subunit. A tree walk collects the panel subunits of a slab.
' Add_1103W_SlidingPatioPanelAssembly reads a part's own "Part Class", "Part Type" and "Profile"
' instructions, rewrites the assembly's "Panel Hinging" value, and then adds routing, sort and
' assembly instructions in place. Because the hinging rewrite happens first in that method, its
' later checks see the rewritten value. Add_1309M_Teutonic_ForgentSlidingDoorCNCSchedule picks one
' CNC schedule value from hinging code, door hardware, panel label and part description, and adds
' it to the part only when a value was chosen.
Imports TormeVex
Imports WeltaRia.PKLibrary.Calculations


Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Fixed lookup from profile code to width as a Single. The match is exact, so a code that is
    ''' not listed, including an empty string, falls through to the 0.0 returned at the end. Callers
    ''' therefore cannot tell an unknown profile from a zero width.
    ''' </summary>
    Private Function GetExtrusionProfileWidth(ByVal strProfile As String) As Single
        Dim WidthValue As Single = 0.0
        Select Case strProfile
            Case "BU610"
                Return 1.125
            Case "BU611"
                Return 2.625
            Case "BU622"
                Return 2.828125
            Case "BU672"
                Return 2.908
            Case "BU612"
                Return 4.531
            Case "BU615"
                Return 6.0
            Case "BU613"
                Return 7.5625
            Case "BU621"
                Return 12.625
            Case "BU650"
                Return 3.0
            Case "BU651"
                Return 5.0
            Case "BU652"
                Return 10.625
            Case "BU677"
                Return 3.0
            Case "BU614"
                Return 4.625
            Case "BU620"
                Return 8.0
        End Select
        Return WidthValue
    End Function

    ''' <summary>
    ''' Scans the subunit's dimensions for the first one whose BackendName equals the given name and
    ''' returns its value. If the name occurs twice, the first match wins; if it is absent, the
    ''' result is 0.0, the same as a real zero dimension.
    ''' </summary>
    Private Function GetSubunitDimensionFloatValue(ByVal oSubunit As AWindow, ByVal strDimensionName As String) As Single
        Dim DimensionValue As Single = 0.0
        For Each oDimension As Dimension In oSubunit.Dimensions
            If oDimension.BackendName = strDimensionName Then
                DimensionValue = oDimension.Value
                Exit For
            End If
        Next
        Return DimensionValue
    End Function

    ''' <summary>
    ''' Collects panel subunits from up to four nesting levels under the slab. At each level a node
    ''' whose type is one of the panel types listed there is added, and its own children are not
    ''' searched. Any other node is treated as a frame and its children are examined. At the fourth
    ''' level only matching panels are added and nothing deeper is visited. The result keeps the
    ''' tree's traversal order.
    ''' </summary>
    Private Function GetAllSlabSubUnits(ByVal oParentSlab As AWindow) As WindowList
        Dim colAllSubunits As New WindowList
        For Each oSubunit1 As AWindow In oParentSlab.SubUnits
            If oSubunit1.SubUnitType = SubUnitTypes.PanelInSlidingPatioDoor _
            Or oSubunit1.SubUnitType = SubUnitTypes.PanelInSlidingPatioWindow Then
                '' 1st level Subunit is the actual panel
                colAllSubunits.Add(oSubunit1)
            Else
                '' 1st Level SubUnit is a frame
                For Each oSubunit2 As AWindow In oSubunit1.SubUnits
                    ' At this level only SlidingPatioDoorPanel counts as a panel; the window-panel
                    ' types are tested one level down.
                    If oSubunit2.SubUnitType = SubUnitTypes.SlidingPatioDoorPanel Then
                        '' Frame has dropped all but the outside jamb 
                        colAllSubunits.Add(oSubunit2)
                    Else
                        '' Check second level of sub units
                        For Each oSubunit3 As AWindow In oSubunit2.SubUnits
                            If oSubunit3.SubUnitType = SubUnitTypes.SlidingPatioWindowPanel _
                            Or oSubunit3.SubUnitType = SubUnitTypes.SlidingPatioPanel Then
                                '' Panels are 2nd level Subunits
                                colAllSubunits.Add(oSubunit3)
                            Else
                                '' Frames with divided lites or triple up inserts are third level
                                For Each oSubunit4 As AWindow In oSubunit3.SubUnits
                                    ' Deepest level searched; non-panel nodes here are dropped
                                    ' rather than descended into.
                                    If oSubunit4.SubUnitType = SubUnitTypes.SlidingPatioWindowPanel _
                                    Or oSubunit4.SubUnitType = SubUnitTypes.SlidingPatioPanel Then
                                        colAllSubunits.Add(oSubunit4)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return colAllSubunits
    End Function

    ''' <summary>
    ''' Decides which instructions a part gets inside a sliding patio panel assembly. Parts with
    ''' profile B1711 take a separate routing and return early. All other parts get the 1103W
    ''' instruction plus sort keys unless their part type, a mill colour, or a specific part ID
    ''' turns options off.
    ''' </summary>
    Private Sub Add_1103W_SlidingPatioPanelAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        Dim strPartType As String = ""
        Dim strPartClass As String = ""
        Dim strProfile As String = ""

        ' Each lookup is guarded because a missing instruction returns Nothing; the three strings
        ' stay "" in that case, which matches no Case below.
        If Not oPart.Instructions("Part Class") Is Nothing Then
            strPartClass = oPart.Instructions("Part Class").Value
        End If
        If Not oPart.Instructions("Part Type") Is Nothing Then
            strPartType = oPart.Instructions("Part Type").Value
        End If
        If Not oPart.Instructions("Profile") Is Nothing Then
            strProfile = oPart.Instructions("Profile").Value
        End If

        Dim blnAddOptions As Boolean = True
        If strPartClass = "Wood Part" Or strPartClass = "Aluminum Extrusion" Then
            blnAddOptions = True
        End If
        Select Case strPartType
            ' These part types never receive the 1103W instruction or any sort keys from this
            ' method.
            Case "Sash Weatherstrip", "Foam Corner Support", "Panel Rollers", "Mortise Latch", "Aluminum Stationary Sash Bracket", "Interlock Weatherstrip", "Astragal Weatherstrip", "Door Panel Extrusion", "Door Panel Cladding", "Paint"
                blnAddOptions = False
        End Select


        ''*********************************************** Add Instructions ********************************************************''

        '' Encapsulate the sash boxes for single slider types
        If oAssembly.Name = "Sash - Center/Left" Or oAssembly.Name = "Sash - Center/Right" Then
            ' For centre sashes the "Active" hinging value is extended with a primary or secondary
            ' side. That side comes from the last letter of the unit's Hinging answer compared
            ' with the sash's side. For example, a Hinging value ending in "L" on "Sash -
            ' Center/Left" turns "Active" into "Active Primary Left". If the value ends in neither
            ' L nor R, it stays unchanged.
            If Not oAssembly.Instructions("Panel Hinging") Is Nothing Then
                If oAssembly.Instructions("Panel Hinging").Value = "Active" Then
                    Dim strPanelHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                    If oAssembly.Name = "Sash - Center/Left" And strPanelHinging.EndsWith("L") Then
                        oAssembly.Instructions("Panel Hinging").Value += " Primary Left"
                    ElseIf oAssembly.Name = "Sash - Center/Left" And strPanelHinging.EndsWith("R") Then
                        oAssembly.Instructions("Panel Hinging").Value += " Secondary Left"
                    ElseIf oAssembly.Name = "Sash - Center/Right" And strPanelHinging.EndsWith("R") Then
                        oAssembly.Instructions("Panel Hinging").Value += " Primary Right"
                    ElseIf oAssembly.Name = "Sash - Center/Right" And strPanelHinging.EndsWith("L") Then
                        oAssembly.Instructions("Panel Hinging").Value += " Secondary Right"
                    End If
                End If
            End If
        ElseIf oAssembly.Name = "Sash" Or oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Right" Then
            ' On plain or single-sided sashes "Stat" is renamed "Sidelite". The Panel Installation
            ' check further down tests for "Sidelite", so this rename must stay ahead of it.
            If Not oAssembly.Instructions("Panel Hinging") Is Nothing Then
                If oAssembly.Instructions("Panel Hinging").Value = "Stat" Then
                    oAssembly.Instructions("Panel Hinging").Value = "Sidelite"
                End If
            End If
        End If



        ' Only profiles beginning with "BU" are checked for a mill colour or this part ID; either
        ' one suppresses the 1103W instruction.
        If strProfile.StartsWith("BU") Then
            If Not oPart.Instructions("Color") Is Nothing Then
                If oPart.Instructions("Color").Value = "Mill" Then
                    blnAddOptions = False
                End If
            End If
            If oPart.ID = "Anodized-Linetec" Then
                blnAddOptions = False
            End If
        End If

        '' Test for a specific profile for the Fixed Panel Assembly Jamb
        If strProfile = "B1711" Then
            ' The unit's Frame Assembly answer selects between the stationary filler list and the
            ' unfinished frame schedule.
            Dim strRouteOption As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly", True, "")
            '' A filler panel is added when the stationary panels are installed
            If strRouteOption.Contains("Stationary Panel(s) Installed") Then
                Dim oFixedPanelInstruction As New MultilevelBomInstruction("1132W - Stationary Filler Cut Parts List", strProfile)
                oPart.Instructions.Add(oFixedPanelInstruction)

                ' Add the panel length to the part description.
                If Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                    ' The fractional length is appended to the description only when that
                    ' instruction exists; otherwise the description is left as it was.
                    oPart.Description += " " & oPart.Instructions("Part Length (Fractional Inches)").Value
                End If
            Else
                Dim oFrameRouting As New MultilevelBomInstruction("1104W - Sliding Patio Frame Assembly Schedule", "Unfinished")
                oPart.Instructions.Add(oFrameRouting)
                ' "F" and "999" give these frame parts their own sort group.
                AddNewPartInstruction(oPart, "Part Type Sort", "F")
                AddNewPartInstruction(oPart, "Sort Parts", "999")
            End If
            ' Returning here means a B1711 part never receives the 1103W instruction or the
            ' assembly-level instructions added below, whatever blnAddOptions holds.
            Exit Sub
        End If

        If blnAddOptions = True Then
            Dim oInstruction As New MultilevelBomInstruction("1103W - Sliding Patio Panel Assembly", strPartType)

            ' The instruction is keyed by name, so a repeat call for the same part does not add a
            ' second copy.
            If oPart.Instructions(oInstruction.Name) Is Nothing Then
                oPart.Instructions.Add(oInstruction)
            End If
            'Add part sort instructions based on the part type
            Select Case strPartType

                ' Sort Parts values run in steps of ten by position: rails 10 to 20, stiles 30 to
                ' 40, glazing bead 100 to 140, interlock and astragal pieces 150 to 190. Unlisted
                ' types get 1000 so they sort last. The generic "Rail" and "Stile" types are
                ' labelled as bottom rail and right stile.
                Case Is = "Top Rail"
                    AddNewPartInstruction(oPart, "Sort Parts", 10)
                    AddNewPartInstruction(oPart, "Part Type Sort", "Top Rail")
                Case "Bottom Rail", "Rail"
                    AddNewPartInstruction(oPart, "Sort Parts", 20)
                    AddNewPartInstruction(oPart, "Part Type Sort", "Bottom Rail")
                Case Is = "Left Stile"
                    AddNewPartInstruction(oPart, "Sort Parts", 30)
                    AddNewPartInstruction(oPart, "Part Type Sort", "Left Stile")
                Case "Right Stile", "Stile"
                    AddNewPartInstruction(oPart, "Sort Parts", 40)
                    AddNewPartInstruction(oPart, "Part Type Sort", "Right Stile")
                Case "Door Panel Extrusion", "Door Panel Cladding"
                    If oPart.Description.Contains("Left") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 50)
                    ElseIf oPart.Description.Contains("Right") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 60)
                    ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 70)
                    ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 80)
                    Else
                        AddNewPartInstruction(oPart, "Sort Parts", 90)
                    End If
                Case Is = "Glazing Bead"
                    ' Glazing bead position comes from the description text in a fixed order. Left
                    ' is tested before Right, then Head/Top, then Sill/Bottom. A description
                    ' containing both "Left" and "Top" therefore gets 100.
                    If oPart.Description.Contains("Left") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 100)
                    ElseIf oPart.Description.Contains("Right") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 110)
                    ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 120)
                    ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                        AddNewPartInstruction(oPart, "Sort Parts", 130)
                    Else
                        AddNewPartInstruction(oPart, "Sort Parts", 140)
                    End If
                    AddNewPartInstruction(oPart, "Part Type Sort", strPartType)

                Case Is = "Sash Interlock"
                    AddNewPartInstruction(oPart, "Sort Parts", 150)
                Case Is = "Sash Interlock Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", 160)
                Case Is = "Extruded Meeting Stile Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", 170)
                Case Is = "Astragal"
                    AddNewPartInstruction(oPart, "Sort Parts", 180)
                Case Is = "Astragal Margin Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", 190)
                Case Else
                    AddNewPartInstruction(oPart, "Sort Parts", 1000)
            End Select

            ' Types whose Case set no Part Type Sort, such as the interlock and astragal pieces
            ' and the Case Else types, fall back to their own part type here.
            If oPart.Instructions("Part Type Sort") Is Nothing Then
                AddNewPartInstruction(oPart, "Part Type Sort", strPartType)
            End If

            If Not oAssembly.Instructions("Panel Hinging") Is Nothing Then
                If Not oAssembly.Instructions("Frame Assembly") Is Nothing Then
                    If oAssembly.Instructions("Frame Assembly").Value = "Frame Setup and Stationary Panel(s) Installed" Then
                        ' Adds "Stationary Panel Installed" once per assembly, only when the frame
                        ' is set up with stationary panels and this sash is a sidelite or fixed
                        ' panel.
                        If oAssembly.Instructions("Panel Installation") Is Nothing And (oAssembly.Instructions("Panel Hinging").Value = "Sidelite" Or oAssembly.Instructions("Panel Hinging").Value = "Fixed") Then
                            AddNewAssemblyInstruction(oAssembly, "Panel Installation", "Stationary Panel Installed")
                        End If
                    End If
                End If

                If Not oAssembly.Instructions("Door Hardware") Is Nothing Then
                    ' Contains is used because centre sashes may already have been rewritten to
                    ' values such as "Active Primary Left". The door hardware value is copied into
                    ' Panel Hardware only once, while that instruction is still absent.
                    If oAssembly.Instructions("Panel Hinging").Value.Contains("Active") And oAssembly.Instructions("Panel Hardware") Is Nothing Then
                        AddNewAssemblyInstruction(oAssembly, "Panel Hardware", oAssembly.Instructions("Door Hardware").Value)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Chooses a CNC schedule value for a frame jamb or a lock stile. Frame jambs get a keeper only
    ''' on the hinging side that locks. Lock stiles are picked by panel label and hinging code.
    ''' "Dual" in the door hardware answer selects 2pt, and any other answer selects 3pt.
    ''' </summary>
    Private Sub Add_1309M_Teutonic_ForgentSlidingDoorCNCSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        Dim blnSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        'Only Teutonic/Forgent Series and sliding doors get this instruction.
        Dim oInstruction As MultilevelBomInstruction
        Dim strValue As String = ""
        Dim keepertype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Dim hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' The panel label ("Panel 1", "Panel 2" or "Panel 3") selects which stile rules apply
        ' further down.
        Dim assembly As String = CSSharedFunctions.GetInstructionValues(oAssembly.Instructions("Panel Label"))

        ' Execution continues when the series is one of the two named series, or when the window
        ' is a sliding door.
        If Not (oWindow.SeriesName = "Teutonic Series" Or oWindow.SeriesName = "Forgent Series") Then
            If blnSlidingDoor = False Then Exit Sub
        End If

        ' "Frame" is tested before "Panel", so an assembly name containing both takes the frame
        ' rules.
        If oAssembly.Name.Contains("Frame") Then
            ' Example: hinging "AF" with door hardware containing "Dual" gives a "Frame Left Side"
            ' part the value "Frame Jamb Left 2pt Keeper". Under any other hinging code the left
            ' jamb gets "No Keeper".
            If oPart.Description.Contains("Frame Left Side") Then
                If hinging = "AF" Or hinging = "AFFR" Then
                    If keepertype.Contains("Dual") Then
                        strValue = "Frame Jamb Left 2pt Keeper"
                    Else
                        strValue = "Frame Jamb Left 3pt Keeper"
                    End If
                Else
                    strValue = "Frame Jamb Left No Keeper"
                End If
            ElseIf oPart.Description.Contains("Frame Right Side") Then
                If hinging = "FA" Or hinging = "FFAL" Then
                    If keepertype.Contains("Dual") Then
                        strValue = "Frame Jamb Right 2pt Keeper"
                    Else
                        strValue = "Frame Jamb Right 3pt Keeper"
                    End If
                Else
                    strValue = "Frame Jamb Right No Keeper"
                End If
            End If

        ElseIf oAssembly.Name.Contains("Panel") Then
            ' Panel 1 receives a value only for AF or AFFR hinging, and only on its left stile.
            If assembly = "Panel 1" Then
                If hinging = "AF" Or hinging = "AFFR" Then
                    If oPart.Description.Contains("Stile Left Side") Then
                        If keepertype.Contains("Dual") Then
                            strValue = "Lock Stile Left 2pt"
                        Else
                            strValue = "Lock Stile Left 3pt"
                        End If
                    End If
                End If
            ElseIf assembly = "Panel 2" Then
                ' On panel 2 the lock stile is the right one for FA, FAFL and FAAFL hinging, and
                ' the left one for FAFR.
                If hinging = "FA" Or hinging = "FAFL" Or hinging = "FAAFL" Then
                    If oPart.Description.Contains("Stile Right Side") Then
                        If keepertype.Contains("Dual") Then
                            strValue = "Lock Stile Right 2pt"
                        Else
                            strValue = "Lock Stile Right 3pt"
                        End If
                    End If
                ElseIf hinging = "FAFR" Then
                    If oPart.Description.Contains("Stile Left Side") Then
                        If keepertype.Contains("Dual") Then
                            strValue = "Lock Stile Left 2pt"
                        Else
                            strValue = "Lock Stile Left 3pt"
                        End If
                    End If
                End If
            ElseIf assembly = "Panel 3" Then
                ' On panel 3 the lock stile is the left one for FFAR and FAAFR hinging, and the
                ' right one for FFAL.
                If hinging = "FFAR" Or hinging = "FAAFR" Then
                    If oPart.Description.Contains("Stile Left Side") Then
                        If keepertype.Contains("Dual") Then
                            strValue = "Lock Stile Left 2pt"
                        Else
                            strValue = "Lock Stile Left 3pt"
                        End If
                    End If
                ElseIf hinging = "FFAL" Then
                    If oPart.Description.Contains("Stile Right Side") Then
                        If keepertype.Contains("Dual") Then
                            strValue = "Lock Stile Right 2pt"
                        Else
                            strValue = "Lock Stile Right 3pt"
                        End If
                    End If
                End If
            End If
        End If
        ' The instruction name is a fixed string that includes its trailing spaces.
        oInstruction = New MultilevelBomInstruction("1309M - Sliding Door CNC Schedule  ", strValue)
        ' When no rule matched, strValue stays "" and nothing is added. The part then carries no
        ' 1309M instruction.
        If strValue IsNot Nothing And strValue <> "" Then
            oPart.Instructions.Add(oInstruction)
        End If

    End Sub

End Class
