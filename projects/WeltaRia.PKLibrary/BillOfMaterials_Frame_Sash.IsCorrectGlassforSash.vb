' Private helpers used while building the bill of materials for frame and sash assemblies. They
' decide which glass sub-unit belongs to which sash, panel or frame, and work out signed offsets
' from the frame edges to the glass edges. They also describe and orient frame, sash and glazing
' bead parts, and add or read named instructions on BOM parts and assemblies. Most helpers read
' the unit's answers through GetQuestionCurrentBackEndValue and the CC_Is product tests, then
' choose a result by exact string comparison on assembly, sash, glass, product and hinging names.
' Renaming any of those strings changes the results without any error.
Imports WeltaRia.VSAPKLibrary
Imports TormeVex
Imports WeltaRia
Imports WC = WindowClassLibrary
Imports WCF = WindowClassLibrary.ClassLibrary
Imports CD = ClassLibrary.ClassLibrary
Imports CDF = ClassLibrary.ClassLibrary
Imports WeltaRia.PKLibrary.Dimensions


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works as a single first-match ElseIf chain that starts at False. The generic name pairs are
    ''' tested before the product-specific ones, so a pair such as "Frame"/"Glass" is accepted for
    ''' any window type.
    ''' </summary>
    Private Function IsCorrectGlassforSash(ByVal oWindow As AWindow, ByVal strSashName As String, ByVal strGlassName As String) As Boolean
        ' Returns True if the Glass and Sash belongs together
        Dim bPict1 As Boolean
        Dim bSingleHung As Boolean
        Dim bVinyl As Boolean
        Dim bSliderF As Boolean
        Dim ReverseOpertion As String
        Dim NumberSash As String
        Dim bTwo As Boolean
        Dim bThree As Boolean
        Dim bFour As Boolean
        Dim bResult As Boolean = False

        ' Every product flag and question answer is read up front, although each one is used only
        ' by some of the branches below.
        bSliderF = CC_IsSingleSlider(oWindow)
        bSingleHung = CC_IsSingleHung(oWindow)
        bPict1 = CC_IsPictureSlider(oWindow)
        bVinyl = CC_IsVinyl(oWindow)

        ReverseOpertion = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
        NumberSash = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash In Transom Frame", True)

        bTwo = CC_IsTwoWide(oWindow)
        bThree = CC_IsThreeWide(oWindow)
        bFour = CC_IsFourWide(oWindow)

        If strSashName = "Sash" And strGlassName = "Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Top" And strGlassName = "Upper Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Bottom" And strGlassName = "Lower Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Left" And strGlassName = "Left Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Right" And strGlassName = "Right Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Center" And strGlassName = "Center Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Center/Left" And strGlassName = "Left Center Glass" Then
            bResult = True
        ElseIf strSashName = "Sash - Center/Right" And strGlassName = "Right Center Glass" Then
            bResult = True
        ElseIf strSashName = "Panel 1" And strGlassName = "Glass" Then
            bResult = True
        ElseIf strSashName = "Panel 1" And strGlassName = "Left Glass" Then
            bResult = True
        ElseIf ((bTwo And strSashName = "Panel 2") Or (bThree And strSashName = "Panel 3")) And strGlassName = "Right Glass" Then
            bResult = True
        ElseIf (bFour And strSashName = "Panel 4") And strGlassName = "Right Glass" Then
            bResult = True
        ElseIf strSashName = "Panel 2" And strGlassName = "Center Glass" Then
            bResult = True
        ElseIf strSashName = "Panel 2" And strGlassName = "Left Center Glass" Then
            bResult = True
        ElseIf strSashName = "Panel 3" And strGlassName = "Right Center Glass" Then
            bResult = True

        ElseIf strSashName = "Frame" And strGlassName = "Glass" Then
            bResult = True
        ElseIf bVinyl And (bSingleHung Or bSliderF Or bPict1) Then
            If bSingleHung And (strSashName = "Frame" And strGlassName = "Upper Glass") Then
                bResult = True
            ElseIf bPict1 And (strSashName = "Frame" And strGlassName = "Center Glass") Then
                bResult = True
            ElseIf bSliderF And strSashName = "Frame" And strGlassName = "Left Glass" And ReverseOpertion = "Yes" Then
                bResult = True
            ElseIf bSliderF And strSashName = "Frame" And strGlassName = "Right Glass" And ReverseOpertion = "No" Then
                bResult = True
            End If
        ElseIf NumberSash = "2 Sash in 1 Frame" Then
            If (strSashName = "Sash - Left" Or strSashName = "Sash 1") And strGlassName = "Glass 1" Then
                bResult = True
            ElseIf (strSashName = "Sash - Right" Or strSashName = "Sash 2") And strGlassName = "Glass 2" Then
                bResult = True
            End If
        ElseIf NumberSash = "3 Sash in 1 Frame" Then
            If (strSashName = "Sash - Left" Or strSashName = "Sash 1") And strGlassName = "Glass 1" Then
                bResult = True
            ElseIf (strSashName = "Sash - Center" Or strSashName = "Sash 2") And strGlassName = "Glass 2" Then
                bResult = True
            ElseIf (strSashName = "Sash - Right" Or strSashName = "Sash 3") And strGlassName = "Glass 3" Then
                bResult = True
            End If
        ElseIf NumberSash = "4 Sash in 1 Frame" Then
            If (strSashName = "Sash - Left" Or strSashName = "Sash 1") And strGlassName = "Glass 1" Then
                bResult = True
            ElseIf (strSashName = "Sash - Center/Left" Or strSashName = "Sash 2") And strGlassName = "Glass 2" Then
                bResult = True
            ElseIf (strSashName = "Sash - Center/Right" Or strSashName = "Sash 3") And strGlassName = "Glass 3" Then
                bResult = True
            ElseIf (strSashName = "Sash - Right" Or strSashName = "Sash 4") And strGlassName = "Glass 4" Then
                bResult = True
            End If

        End If

        ' False unless one of the pairs above matched.
        Return bResult
    End Function

    'Request#2252458 - Lock Stile Location instruction for EDD - Start
    Private Sub AddLockStileLocationTeutonic(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        ' Finds the stile or rail that carries the lock for this assembly from the product name
        ' and the Hinging answer. The value starts as "N/A" and stays that way when no case below
        ' applies.
        Dim strProduct As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim strHinging As String
        Dim strlockValue As String = "N/A"
        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

        Select Case strProduct

            Case "Tilt-Turn"
                ' For Tilt-Turn, any hinging value ending in L gives the right stile and one
                ' ending in R gives the left stile. "VH" is tested last; it ends in neither
                ' letter, so it is still reached.
                If strHinging.EndsWith("L") Then
                    strlockValue = "Right Stile"
                ElseIf strHinging.EndsWith("R") Then
                    strlockValue = "Left Stile"
                ElseIf strHinging = "VH" Then
                    strlockValue = "Top Rail"
                End If
            Case "Tilt-Slide Door"
                ' For Tilt-Slide doors only the one assembly named for each hinging code gets a
                ' stile. For example, with "FAAFR", "Sash - Center/Right" gets "Left Stile", while
                ' "Sash - Left" on the same unit keeps "N/A".
                Select Case strHinging
                    Case "FAAFR"
                        If (oAssembly.Name = "Sash - Center/Right") Then
                            strlockValue = "Left Stile"
                        End If
                    Case "FAAFL"
                        If (oAssembly.Name = "Sash - Center/Left") Then
                            strlockValue = "Right Stile"
                        End If
                    Case "FAFR"
                        If (oAssembly.Name = "Sash - Center") Then
                            strlockValue = "Left Stile"
                        End If
                    Case "FAFL"
                        If (oAssembly.Name = "Sash - Center") Then
                            strlockValue = "Right Stile"
                        End If
                    Case "AFFR"
                        If (oAssembly.Name = "Sash - Left") Then
                            strlockValue = "Left Stile"
                        End If
                    Case "FFAL"
                        If (oAssembly.Name = "Sash - Right") Then
                            strlockValue = "Right Stile"
                        End If
                    Case "AF"
                        If (oAssembly.Name = "Sash - Left") Then
                            strlockValue = "Left Stile"
                        End If
                    Case "FA"
                        If (oAssembly.Name = "Sash - Right") Then
                            strlockValue = "Right Stile"
                        End If
                End Select
            Case "Swinging Door", "Entrance Door"
                ' "L" and "R" set the stile on every assembly of the door, whereas "AL" and "AR"
                ' set it only on Panel 1 or Panel 2 respectively.
                Select Case strHinging
                    Case "L"
                        strlockValue = "Right Stile"
                    Case "R"
                        strlockValue = "Left Stile"
                    Case "AL"
                        If (oAssembly.Name = "Panel 1") Then
                            strlockValue = "Right Stile"
                        End If
                    Case "AR"
                        If (oAssembly.Name = "Panel 2") Then
                            strlockValue = "Left Stile"
                        End If
                End Select
        End Select
        ' The instruction is added on every call, including the "N/A" case.
        AddNewAssembyInstruction(oAssembly, "Lock Stile Location", strlockValue)
    End Sub
    'Request#2252458 - Lock Stile Location instruction for EDD -END
    Private Function GetPartOrientationDesc(ByVal owindow As AWindow, ByVal Orientaion As String, ByVal strAssemblyDescription As String) As String
        ' Turns an orientation keyword ("Head", "Sill", "LeftSide", "RightSide") into the label
        ' used for the given assembly type. An unknown keyword gives "" for frame, sash and bead
        ' assemblies.
        Dim strOrientationDesc As String = ""
        Dim strProduct As String = CustomString("ReturnWindowProductName", Nothing, owindow)
        Dim bSSlider As Boolean
        Dim bPict1 As Boolean
        Dim bDSlider As Boolean
        Dim bTSlider As Boolean
        Dim ReverseOpertion As String
        Dim bVinyl As Boolean
        bSSlider = CC_IsSingleSlider(owindow)
        bPict1 = CC_IsPictureSlider(owindow)
        bDSlider = CC_IsDoubleSlider(owindow)
        bTSlider = CC_IsTripleSlider(owindow)
        bVinyl = CC_IsVinyl(owindow)
        ReverseOpertion = GetQuestionCurrentBackEndValue(owindow, "Unit", "Reverse Operation", True)

        ' The order of these tests matters: a description containing both "Frame" and "Sash" is
        ' treated as a frame. "Astragal" must match exactly.
        If strAssemblyDescription.Contains("Frame") Or (strAssemblyDescription = "Astragal") Then
            Select Case Orientaion
                Case "Head"
                    strOrientationDesc = "Head"
                Case "Sill"
                    strOrientationDesc = "Sill"
                Case "LeftSide"
                    strOrientationDesc = "Left Side"
                Case "RightSide"
                    strOrientationDesc = "Right Side"
            End Select
        ElseIf strAssemblyDescription.Contains("Sash") Then
            Select Case Orientaion
                Case "Head"
                    strOrientationDesc = "Rail Top"
                    ' On vinyl hung products the bottom sash's top rail is the check rail. The top
                    ' sash's bottom rail is relabelled only for the double hung products, not for
                    ' Single Hung.
                    If bVinyl And (strProduct = "Double Hung" Or strProduct = "Single Hung" Or strProduct = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Bottom" Then
                        strOrientationDesc = "Check Rail"
                    End If
                Case "Sill"
                    strOrientationDesc = "Rail Bottom"
                    If bVinyl And (strProduct = "Double Hung" Or strProduct = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Top" Then
                        strOrientationDesc = "Check Rail"
                    End If
                Case "LeftSide"
                    strOrientationDesc = "Stile Left"
                    ' On vinyl single or double sliders the right sash's left stile is the meeting
                    ' stile, and its state follows Reverse Operation. For example, "No" gives
                    ' "Meeting Stile-Inactive" and "Yes" gives "Meeting Stile-Active". Any other
                    ' answer keeps "Stile Left".
                    If bVinyl And (bSSlider Or bDSlider) Then
                        If ReverseOpertion = "No" And strAssemblyDescription = "Sash - Right" Then
                            strOrientationDesc = "Meeting Stile-Inactive"
                        ElseIf ReverseOpertion = "Yes" And strAssemblyDescription = "Sash - Right" Then
                            strOrientationDesc = "Meeting Stile-Active"
                        End If
                    ElseIf bVinyl And (bPict1 Or bTSlider) Then
                        If strAssemblyDescription = "Sash - Right" Then
                            strOrientationDesc = "Meeting Stile-Active"
                        ElseIf strAssemblyDescription = "Sash - Center" Then
                            strOrientationDesc = "Meeting Stile-Inactive"
                        End If
                    End If

                Case "RightSide"
                    strOrientationDesc = "Stile Right"

                    ' This mirrors the left-side case for the left sash's right stile, with the
                    ' states swapped: "No" gives Active and "Yes" gives Inactive.
                    If bVinyl And (bSSlider Or bDSlider) Then
                        If ReverseOpertion = "No" And strAssemblyDescription = "Sash - Left" Then
                            strOrientationDesc = "Meeting Stile-Active"
                        ElseIf ReverseOpertion = "Yes" And strAssemblyDescription = "Sash - Left" Then
                            strOrientationDesc = "Meeting Stile-Inactive"
                        End If

                    ElseIf bVinyl And (bPict1 Or bTSlider) Then
                        ' With the left-side case, this makes both meeting stiles of "Sash -
                        ' Center" inactive on picture and triple sliders.
                        If strAssemblyDescription = "Sash - Left" Then
                            strOrientationDesc = "Meeting Stile-Active"
                        ElseIf strAssemblyDescription = "Sash - Center" Then
                            strOrientationDesc = "Meeting Stile-Inactive"
                        End If
                    End If
            End Select


        ElseIf strAssemblyDescription.Contains("Glazing Bead") Then
            ' Glazing bead pieces are labelled by direction and side instead of head, sill and
            ' stile names.
            Select Case Orientaion
                Case "Head"
                    strOrientationDesc = "Horz.-Top"
                Case "Sill"
                    strOrientationDesc = "Horz.-Bottom"
                Case "LeftSide"
                    strOrientationDesc = "Vert.-Left"
                Case "RightSide"
                    strOrientationDesc = "Vert.-Right"
            End Select
        Else
            ' Any other assembly gets the raw keyword back unchanged.
            strOrientationDesc = Orientaion
        End If

        Return strOrientationDesc

    End Function

    ''' <summary>
    ''' The value comes from the text of the segment's orientation. "Head" or "Sill" anywhere in it
    ''' gives Horizontal, "Side" gives Vertical, and anything else adds no instruction.
    ''' </summary>
    Private Sub AddPartOrientaionInstruction(ByVal oPart As MultilevelBomPart, ByVal segment As CompSegment)
        '======================================================================================================
        '   PURPOSE:    Add bom instruction for sash/frame parts based on its location or orientaion
        '   INPUT:  
        '   	oPart   - Part to which this instruction is added
        '       segment - part info from the DLL file
        ' 	NOTES:  added per 2.0 DC - AI Rule# 30113, part 6.8
        '           4/29/2015 - VDC-568 - updated value to display from "Vertical" to "Horizontal" 

        '--- SCR# 831 - Added Part Orientation instruction

        Dim strPartPosition As String = ""
        ' The instruction is built before its value is known and is added only when a position was
        ' found. Nothing here checks whether the part already has a "Part Orientation" entry.
        Dim aInstruction As New MultilevelBomInstruction("Part Orientation", "")

        If segment.Orientation.ToString.Contains("Head") _
        Or segment.Orientation.ToString.Contains("Sill") Then

            strPartPosition = "Horizontal"

        ElseIf segment.Orientation.ToString.Contains("Side") Then
            strPartPosition = "Vertical"

        End If

        If strPartPosition <> "" Then
            aInstruction.Value = strPartPosition
            oPart.Instructions.Add(aInstruction)
        End If

    End Sub

    ''' <summary>
    ''' Returns signed distances from each frame edge to the matching glass edge. The frame's
    ''' bottom-left corner is at 0,0 and the glass is given by its StartX/StartY/EndX/EndY. Every
    ''' case reduces to the same four formulas: Top = EndY - Height, Bottom = -StartY, Left =
    ''' -StartX, Right = EndX - Width. For example, a 36 x 60 frame with glass from (2,3) to (34,58)
    ''' gives Top -2, Bottom -3, Left -2, Right -2.
    ''' </summary>
    Private Shared Function GetFrametoGlassOffsets(ByVal oWindow As AWindow, ByVal oGlass As AWindow, ByVal strPartName As String) As OffsetSettings

        Dim oOffset As New OffsetSettings
        Dim fGlassWidth As Single
        Dim fGlassHeight As Single
        Dim fFrameWidth As Single
        Dim fFrameHeight As Single
        Dim fFrameLeftOffset As Single
        Dim fFrameBottomOffset As Single
        Dim fFrameRightOffset As Single
        Dim fFrameTopOffset As Single

        ' The glass name is consulted only for the top and bottom sash cases.
        Dim strGlassName As String = oGlass.SubUnitName

        'Get the starting and ending coords of the frame (Default at 0, 0 for frame bottom, left)
        fFrameWidth = oWindow.Width
        fFrameHeight = oWindow.Height
        'Get the height and Width of the glass
        fGlassWidth = oGlass.Width
        fGlassHeight = oGlass.Height
        'Get Starting and ending coords of Glass
        fFrameLeftOffset = oGlass.StartX
        fFrameBottomOffset = oGlass.StartY
        fFrameRightOffset = oGlass.EndX
        fFrameTopOffset = oGlass.EndY


        ' A part name not listed here returns the OffsetSettings just as it was constructed.
        Select Case strPartName
            Case "Sash", "Glazing Bead", "Frame"
                '-------Change as per size rule #1775-------------'
                oOffset.TopOffset = CDbl(fFrameTopOffset - fFrameHeight)
                ' fFrameHeight - (fFrameHeight + StartY) is simply -StartY. The same pattern on
                ' the width gives -StartX.
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = CDbl(fFrameWidth - (fFrameWidth + fFrameLeftOffset))
                oOffset.RightSideOffset = CDbl(fFrameRightOffset - fFrameWidth)

            ' The offsets are filled only when the glass is "Upper Glass"; any other glass leaves
            ' them as constructed. "Sash - Bottom" below does the same with "Lower Glass".
            Case "Sash - Top"
                If strGlassName = "Upper Glass" Then
                    oOffset.TopOffset = CDbl(fFrameTopOffset - fFrameHeight)
                    oOffset.BottomOffset = fFrameBottomOffset * -1
                    oOffset.LeftSideOffset = CDbl(fFrameWidth - (fFrameWidth + fFrameLeftOffset))
                    oOffset.RightSideOffset = fFrameRightOffset - fFrameWidth

                End If

            Case "Sash - Bottom"
                If strGlassName = "Lower Glass" Then
                    oOffset.TopOffset = CDbl(fFrameTopOffset - fFrameHeight)
                    oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                    oOffset.LeftSideOffset = CDbl(fFrameWidth - (fFrameWidth + fFrameLeftOffset))
                    oOffset.RightSideOffset = fFrameRightOffset - fFrameWidth
                End If
            Case "Sash - Left"
                oOffset.TopOffset = fFrameTopOffset - fFrameHeight
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = CDbl(fFrameWidth - (fFrameWidth + fFrameLeftOffset))
                ' (Width - EndX) * -1 equals EndX - Width, so this gives the same value as the
                ' whole-unit case.
                oOffset.RightSideOffset = (fFrameWidth - fFrameRightOffset) * -1

            Case "Sash - Right"
                oOffset.TopOffset = fFrameTopOffset - fFrameHeight
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = fFrameLeftOffset * -1
                oOffset.RightSideOffset = (fFrameWidth - fFrameRightOffset) * -1

            Case "Sash - Center"
                oOffset.TopOffset = fFrameTopOffset - fFrameHeight
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = fFrameLeftOffset * -1
                oOffset.RightSideOffset = (fFrameWidth - fFrameRightOffset) * -1
            '-------Change as per size rule #1724-------------'
            Case "Sash - Center/Left"
                oOffset.TopOffset = fFrameTopOffset - fFrameHeight
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = fFrameLeftOffset * -1
                oOffset.RightSideOffset = (fFrameWidth - fFrameRightOffset) * -1


            Case "Sash - Center/Right"
                oOffset.TopOffset = fFrameTopOffset - fFrameHeight
                oOffset.BottomOffset = CDbl(fFrameHeight - (fFrameHeight + fFrameBottomOffset))
                oOffset.LeftSideOffset = fFrameLeftOffset * -1
                oOffset.RightSideOffset = (fFrameWidth - fFrameRightOffset) * -1


        End Select
        Return oOffset

    End Function

    ''' <summary>
    ''' Same as the four-argument overload with an empty default, so a new instruction is created
    ''' empty and an existing one is never changed.
    ''' </summary>
    Private Function AddBomPartInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String) As MultilevelBomInstruction
        '=====================================================
        '   PURPOSE:    Returns Instruction
        '=====================================================
        Return AddBomPartInstruction(part, oAssembly, instruction, "")
    End Function

    ''' <summary>
    ''' Looks up the instruction by name on the part. When it is missing, a new one is created with
    ''' the default value. When it exists but is empty, the default is written only if the default
    ''' is not empty. A non-empty value is never overwritten. The stored object is returned so
    ''' callers can set its Value afterwards.
    ''' </summary>
    Private Function AddBomPartInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal defaultValue As String) As MultilevelBomInstruction
        '===============================================================================
        '   PURPOSE:    Add instruction if it doesn't exist.  Return instruction object
        '===============================================================================
        'Add instruction if it doesn't exist.  Return instruction object.
        If part.Instructions(instruction) Is Nothing Then
            part.Instructions.Add(New MultilevelBomInstruction(instruction, defaultValue))
        Else
            If part.Instructions(instruction).Value = "" Then
                If Not defaultValue = String.Empty Then
                    part.Instructions(instruction).Value = defaultValue
                End If
            End If
        End If
        Return part.Instructions(instruction)

    End Function

    ''' <summary>
    ''' Returns 0 both when the instruction is missing and when its text does not parse as a Double,
    ''' so callers cannot tell those cases from a stored zero.
    ''' </summary>
    Private Shared Function GetBomPartInstructionValue(ByVal part As MultilevelBomPart, ByVal instruction As String) As Double
        '===============================================================================
        '   PURPOSE:    Returns the bom part value
        '===============================================================================
        Dim val As Double

        If part.Instructions(instruction) IsNot Nothing AndAlso Double.TryParse(part.Instructions(instruction).Value, val) Then
            Return val
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Value must convert to Single, or CType throws. The number is rounded to the nearest 1/64 and
    ''' an inch mark (a double quote) is appended. For example, 1.51 is 96.64 sixty-fourths, which
    ''' rounds to 97/64, or 1 33/64. A new instruction is added without checking for an existing one
    ''' of the same name.
    ''' </summary>
    Private Sub AddBomFractionalInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal Value As String)
        '===============================================================================
        '   PURPOSE:    Add instruction to the part after fraction conversion
        '   INPUT:      Value = decimal value to convert to a fraction
        '               instruction = part instruction to to display
        '===============================================================================
        Dim oInstruction As MultilevelBomInstruction
        Dim NewValue As String
        Dim Fraction As Single = CType(Value, Single)

        NewValue = TormeVex.GeneralMath.ConvertDecimalToFraction(Fraction, 1 / 64, GeneralMath.RoundDirection.Nearest) + Chr(34)
        oInstruction = New MultilevelBomInstruction(instruction, NewValue)
        part.Instructions.Add(oInstruction)

    End Sub

    ''' <summary>
    ''' Only parts whose description begins with "Frame Part" count as geometry parts.
    ''' </summary>
    Private Shared Function IsGeoBomPart(ByVal part As MultilevelBomPart) As Boolean
        If part.Description.StartsWith("Frame Part") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Picks the sill, head, left or right thickness from the offset settings by the segment's
    ''' orientation. Any other orientation leaves 0. The Single result is returned as text because
    ''' the function is declared As String.
    ''' </summary>
    Private Function GetPartThicknessByPartOrienation(ByVal LineSegment As CompSegment, ByVal oPartOffsetList As CompSettings) As String
        '===============================================================================
        '   PURPOSE:   To find the right Size and therefore GeoThickness for frame parts (Frame Part 1-10)
        '              based on the Location of the Head, Sill and left and Right side of the Frames
        '   INPUT:      LineSegment = part info from the DLL file
        '               oPartoffsetList = Frames to Glass offsets
        '===============================================================================
        Dim TemplateThickness As Single = 0
        Select Case LineSegment.Orientation
            Case Orientation.Bottom
                TemplateThickness = oPartOffsetList.SillT

            Case Orientation.Top
                TemplateThickness = oPartOffsetList.HeadT

            Case Orientation.Left
                TemplateThickness = oPartOffsetList.LeftSideT

            Case Orientation.Right
                TemplateThickness = oPartOffsetList.RightSideT

        End Select

        Return TemplateThickness

    End Function


End Class
