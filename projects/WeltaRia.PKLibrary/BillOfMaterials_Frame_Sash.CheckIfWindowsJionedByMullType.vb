' Builds frame-assembly bill-of-materials entries for integral mulls, and checks whether two
' windows are joined by a mull. The allocation sub takes one window, its frame assembly, the mulls
' to process and the other windows in the same frame. It finds the frame's outer bounds, sorts
' each mull by whether its ends meet those bounds, and collects extrusions, reinforcement,
' fasteners and a door sill shim in a local part list. A final pass over that list adds color,
' length, weight and value instructions, then moves each part into the assembly. The two helper
' functions compare windows by reference, and the allocation sub does not call them.
Imports ZALDETIA.Tools
Imports ZALDETIA.DataTools
Imports ZALDETIA.Languages.VBScript
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Utilities
Imports System.Data.Odbc
Imports System.Reflection


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Vinyl BOM Allocation Subs Enhanced/Extended version"

#Region "Vinyl Replacement BOM Allocation Enhanced"
#Region "Vinyl Double AHW BOM 1 Allocation"
#End Region
#Region "Vinyl Standard Double AHW BOM 1 Allocation"

#End Region
#Region "Vinyl Trim Standard Double AHW BOM 1 Allocation"

#End Region
#End Region
#Region "Vinyl Enhanced Replacement Frame Assembly Allocation functions and Subs"
#Region "Vinyl Double AHW Frame Assembly Allocation"
#End Region
#Region "Vinyl Trim Double AHW Frame Assembly Allocation"
#End Region
#Region "Vinyl Trim Double AHW Sash Assembly Allocation"
#End Region
#End Region

#End Region
#Region "Vinyl Helper"
    ''' <summary>
    ''' Scans the mulls of oWindow.ParentCommon for one whose selected option name contains
    ''' strMullType and which has oWindow on one side and oWindow2 on the other. On a match it adds
    ''' oWindow2 to oMulledWindowList as a side effect and returns True at once. With no match it
    ''' returns False and leaves the list unchanged. This function does not check for duplicates, so
    ''' a caller that runs it more than once for the same pair can add oWindow2 twice.
    ''' </summary>
    Private Function CheckIfWindowsJionedByMullType(ByVal oWindow As AWindow, ByVal oWindow2 As AWindow, ByVal oMulledWindowList As WindowList, ByVal strMullType As String) As Boolean
        Dim bReturn As Boolean = False
        ' The first pass clears this flag as soon as any mull's option name lacks strMullType. For
        ' example, with three mulls where only two match, the flag ends up False, and the
        ' left/right test below then searches every window pair instead of only the first pair.
        Dim bAllMullsSameBackendName As Boolean = True
        For Each oMull As Mull In oWindow.ParentCommon.Mulls
            If oMull.SelectedMullOption.BackendName.Contains(strMullType) = False Then
                bAllMullsSameBackendName = False
            End If
        Next

        'Determine Mulled Windows for integral mulls
        For Each oMull As Mull In oWindow.ParentCommon.Mulls
            ' Mulls whose option does not contain strMullType are skipped, so windows joined only
            ' by other mull kinds never count as joined.
            If oMull.SelectedMullOption.BackendName.Contains(strMullType) Then
                ' Top/bottom adjacency is tested first and compares only the first window on each
                ' side, in either order. The count guards keep the index-0 lookups from running on
                ' an empty side.
                If oMull.TopWindows.Count > 0 And oMull.BottomWindows.Count > 0 Then
                    If (oMull.TopWindows(0) Is oWindow And oMull.BottomWindows(0) Is oWindow2) Or
                       (oMull.TopWindows(0) Is oWindow2 And oMull.BottomWindows(0) Is oWindow) Then
                        oMulledWindowList.Add(oWindow2)
                        Return True
                    End If
                ElseIf oMull.LeftWindows.Count > 0 And oMull.RightWindows.Count > 0 Then
                    ' When the mull kinds are mixed, one mull may border several windows on each
                    ' side. In that case the search accepts any left/right pair that starts at the
                    ' same StartY and matches the two windows in either order.
                    If bAllMullsSameBackendName = False Then

                        For Each RightOne As AWindow In oMull.RightWindows
                            For Each LeftOne As AWindow In oMull.LeftWindows
                                ' StartY must be equal exactly, so windows on opposite sides that
                                ' are offset vertically are not treated as joined, even when both
                                ' touch this mull.
                                If LeftOne.StartY = RightOne.StartY Then
                                    If (LeftOne Is oWindow2 And RightOne Is oWindow) Or
                                     (LeftOne Is oWindow And RightOne Is oWindow2) Then
                                        oMulledWindowList.Add(oWindow2)
                                        Return True
                                    End If
                                End If
                            Next
                        Next
                    ElseIf (oMull.LeftWindows(0) Is oWindow2 And oMull.RightWindows(0) Is oWindow) Or _
                        (oMull.LeftWindows(0) Is oWindow And oMull.RightWindows(0) Is oWindow2) Then
                        oMulledWindowList.Add(oWindow2)
                        Return True
                    End If
                End If
            End If
        Next

        ' Reached only when no mull links the two windows, so bReturn is still False.
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True if the list holds this same window object. The test is reference identity
    ''' ("Is"), so a different AWindow instance with equal values is not found. An empty list
    ''' returns False.
    ''' </summary>
    Private Function CheckIfWindowAlreadyExistsInWindowlist(ByVal oWindow As AWindow, ByVal oWindowList As WindowList) As Boolean
        Dim bReturn As Boolean = False

        For Each win As AWindow In oWindowList
            If win Is oWindow Then
                Return True
            End If
        Next

        Return bReturn
    End Function

#End Region
#Region "Vinyl Integral Mull Allocation"
    ''' <summary>
    ''' Allocates integral mull parts for one frame. The loop over oMullList fills oPartList and
    ''' adds up joint, screw and fixture counts. After the loop, each count above zero becomes one
    ''' fastener part, and door products get a sill shim. The last loop enriches each part's
    ''' instructions and adds it to oFrameAssembly.Parts. Any part list or instruction the assembly
    ''' already holds is added to, not replaced.
    ''' </summary>
    Private Sub VinylAllocateIntegralMullFrameParts_Teutonic(ByVal oWindow As AWindow, ByVal oFrameAssembly As MultilevelBom, ByVal oMullList As MullList, ByVal oWindowsInSameFrame As WindowList)
        Dim oPartList As MultilevelBomPartList
        Dim oPart As MultilevelBomPart = Nothing
        oPartList = New MultilevelBomPartList()

        Dim fFrameJointCount, fMullJointCount, fFrameScrewCount, fJointScrewCount, fMullPostScrewCount As Single
        Dim strColorInfo, strDoorSill, strExteriorColor, strPerformance, strProductName, strWindowProductName, strProfile, strProfileWeight As String
        Dim fFixtureCount, fMaxX, fMaxY, fMinX, fMinY As Single
        Dim fMullLength, fMullHeight, fMullWidth As Single
        Dim strMullConnection, strMullPosition, strMullType, strMullWidthOption As String
        Dim fCutLength As Single
        Dim strPartType As String
        Dim oQuestion As Question
        Dim strAnswer, strCustomExteriorColor, strCustomInteriorColor, strExteriorFeatureColor, strInteriorColor, strInteriorFinish As String
        Dim fTotalPartWeight As Single

        ' These backend values are read once and used for every mull. strExteriorColor also goes
        ' into part descriptions and later seeds the T Mull Post color text.
        strExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        strWindowProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        'Determine the outer bounds of the frame
        fMinX = oWindow.StartX
        ' The bounds start from oWindow itself and grow to cover every window in
        ' oWindowsInSameFrame. If that list is empty, the bounds are just the window's own
        ' rectangle.
        fMinY = oWindow.StartY
        fMaxX = oWindow.EndX
        fMaxY = oWindow.EndY
        For Each oWin As AWindow In oWindowsInSameFrame
            If oWin.StartX < fMinX Then
                fMinX = oWin.StartX
            End If
            If oWin.StartY < fMinY Then
                fMinY = oWin.StartY
            End If
            If oWin.EndX > fMaxX Then
                fMaxX = oWin.EndX
            End If
            If oWin.EndY > fMaxY Then
                fMaxY = oWin.EndY
            End If
        Next

        ' These running totals are shared by all mulls in the loop. Fasteners are emitted once per
        ' frame as combined quantities, not once per mull.
        fFrameJointCount = 0
        fMullJointCount = 0
        fFixtureCount = 0
        fFrameScrewCount = 0
        fMullPostScrewCount = 0
        fJointScrewCount = 0

        For Each oMull As Mull In oMullList
            ' The mull width option and the connection fall back to empty strings when the mull
            ' has no current answer or no selected option.
            strMullType = oMull.MullType.ToString()
            strMullWidthOption = ""
            If oMull.CurrentAnswer IsNot Nothing Then
                strMullWidthOption = oMull.CurrentAnswer.BackendName
            End If
            strMullConnection = ""
            If oMull.SelectedMullOption IsNot Nothing Then
                strMullConnection = oMull.SelectedMullOption.BackendName
            End If

            fMullLength = 0
            fMullWidth = oMull.Width
            fMullHeight = oMull.Height
            ' The length along the mull is its width when it is horizontal and its height when it
            ' is vertical. Any other orientation leaves the length at 0.
            If oMull.MullOrientation.ToString() = "Horizontal" Then
                fMullLength = fMullWidth
            ElseIf oMull.MullOrientation.ToString() = "Vertical" Then
                fMullLength = fMullHeight
            End If

            'Assembly instructions
            If oFrameAssembly.Instructions("Mull Type") Is Nothing Then
                AddNewAssembyInstruction(oFrameAssembly, "Mull Type", oMull.MullType.ToString())
            ElseIf Not oFrameAssembly.Instructions("Mull Type").Value.Contains(oMull.MullType.ToString()) Then
                oFrameAssembly.Instructions("Mull Type").Value &= "/" & oMull.MullType.ToString()
            End If
            If oFrameAssembly.Instructions("Mull Connection Type") Is Nothing Then
                AddNewAssembyInstruction(oFrameAssembly, "Mull Connection Type", strMullConnection)
            ElseIf Not oFrameAssembly.Instructions("Mull Connection Type").Value.Contains(strMullConnection) Then
                oFrameAssembly.Instructions("Mull Connection Type").Value &= "/" & strMullConnection
            End If
            If oFrameAssembly.Instructions("Mull Width") Is Nothing Then
                AddNewAssembyInstruction(oFrameAssembly, "Mull Width", CStr(oMull.Value))
            ElseIf Not oFrameAssembly.Instructions("Mull Width").Value.Contains(CStr(oMull.Value)) Then
                oFrameAssembly.Instructions("Mull Width").Value &= "/" & CStr(oMull.Value)
            End If
            If oFrameAssembly.Instructions("Mull Orientation") Is Nothing Then
                AddNewAssembyInstruction(oFrameAssembly, "Mull Orientation", oMull.MullOrientation.ToString())
            ElseIf Not oFrameAssembly.Instructions("Mull Orientation").Value.Contains(oMull.MullOrientation.ToString()) Then
                oFrameAssembly.Instructions("Mull Orientation").Value &= "/" & oMull.MullOrientation.ToString()
            End If
            If oFrameAssembly.Instructions("Mull Width Option") Is Nothing Then
                AddNewAssembyInstruction(oFrameAssembly, "Mull Width Option", strMullWidthOption)
            ElseIf Not oFrameAssembly.Instructions("Mull Width Option").Value.Contains(strMullWidthOption) Then
                oFrameAssembly.Instructions("Mull Width Option").Value &= "/" & strMullWidthOption
            End If

            'Determine what the mull connects to
            strMullPosition = ""
            ' Sorts the mull by where its ends meet the frame bounds. Example with frame X bounds
            ' 0 to 100: a horizontal mull from 0 to 100 is "Frame to Frame", one from 0 to 50 is
            ' "Frame to Mull", and one from 30 to 70 is "Mull to Mull". Any other orientation
            ' leaves the position empty.
            Select Case oMull.MullOrientation.ToString()
                Case "Horizontal"
                    If fMinX = oMull.StartX And fMaxX > oMull.EndX Then
                        strMullPosition = "Frame to Mull"
                    ElseIf fMinX < oMull.StartX And fMaxX = oMull.EndX Then
                        strMullPosition = "Frame to Mull"
                    ElseIf fMinX = oMull.StartX And fMaxX = oMull.EndX Then
                        strMullPosition = "Frame to Frame"
                    Else
                        strMullPosition = "Mull to Mull"
                    End If
                Case "Vertical"
                    If fMinY = oMull.StartY And fMaxY > oMull.EndY Then
                        strMullPosition = "Frame to Mull"
                    ElseIf fMinY < oMull.StartY And fMaxY = oMull.EndY Then
                        strMullPosition = "Frame to Mull"
                    ElseIf fMinY = oMull.StartY And fMaxY = oMull.EndY Then
                        strMullPosition = "Frame to Frame"
                    Else
                        strMullPosition = "Mull to Mull"
                    End If
            End Select

            ' Only the "Integral Mull" and "Integral Mull - Reinforced" options produce parts or
            ' change any count. Other options still add assembly instructions above but nothing
            ' else.
            Select Case oMull.SelectedMullOption.BackendName
                Case "Integral Mull", "Integral Mull - Reinforced"
                    'T Mull Post
                    oPart = New MultilevelBomPart("Mull Post", 1)
                    ' The part ID depends on the two listed width options. Any other width option
                    ' leaves the ID as the constructor set it.
                    Select Case strMullWidthOption
                        Case "3 3/8"" (86mm)"
                            oPart.ID = "554091"
                        Case "4 5/8"" (118mm)"
                            oPart.ID = "541150"
                    End Select
                    oPart.Description = "T Mull Post " & strMullWidthOption & " " & oMull.MullOrientation.ToString() & " " & strExteriorColor
                    AddNewPartInstruction(oPart, "Quantity", CStr(1))
                    fCutLength = 0
                    ' The cut length is the mull length minus an allowance that depends on the
                    ' position. For a 60 mull length, "Frame to Frame" gives 56.21875, "Frame to
                    ' Mull" gives 57.209375 and "Mull to Mull" gives 58.1875. An empty position
                    ' keeps a cut length of 0.
                    Select Case strMullPosition
                        Case "Frame to Frame"
                            fCutLength = fMullLength - 3.78125
                        Case "Frame to Mull"
                            fCutLength = fMullLength - 2.790625
                        Case "Mull to Mull"
                            fCutLength = fMullLength - 1.8125
                    End Select
                    AddNewPartInstruction(oPart, "Cut Length", CStr(fCutLength))
                    AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Orientation", oMull.MullOrientation.ToString())
                    AddNewPartInstruction(oPart, "Color Orientation", "Interior/Exterior")
                    AddNewPartInstruction(oPart, "Color", strExteriorColor)
                    ' The part type is "T Mull Post" followed directly by the width option. The
                    ' final loop matches it with Contains("T Mull Post") for that reason, not with
                    ' equality.
                    AddNewPartInstruction(oPart, "Part Type", "T Mull Post" & strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")
                    AddNewPartInstruction(oPart, "Parts for Mull", oMull.VisualIndicator)
                    oPartList.Add(oPart)

                    'Mull Reinforcement
                    oPart = New MultilevelBomPart("Rebar", 1)
                    Select Case strMullWidthOption
                        Case "3 3/8"" (86mm)"
                            oPart.ID = "244536"
                        Case "4 5/8"" (118mm)"
                            oPart.ID = "253157"
                    End Select
                    ' For a Tilt-Slide Door with High or Standard Performance, this ID replaces
                    ' the width-based reinforcement ID.
                    If (strPerformance = "High Performance" Or strPerformance = "Standard Performance") And strWindowProductName = "Tilt-Slide Door" Then
                        oPart.ID = "256172"
                    End If
                    oPart.Description = "Mull Reinforcement " & oMull.MullOrientation.ToString()
                    AddNewPartInstruction(oPart, "Quantity", CStr(1))
                    ' The reinforcement is shorter than the post by a fixed amount. With the
                    ' 56.21875 post above, it is cut to 51.1875.
                    AddNewPartInstruction(oPart, "Cut Length", CStr(fCutLength - 5.03125))
                    AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Orientation", oMull.MullOrientation.ToString())
                    AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement")
                    AddNewPartInstruction(oPart, "Part Class", "Rebar")
                    oPartList.Add(oPart)

                    ' A commercial-performance Tilt-Slide Door gets, in addition to the
                    ' reinforcement above, a cover and a second reinforcement, both cut to the
                    ' full mull length rather than the reduced post length.
                    If strWindowProductName = "Tilt-Slide Door" And strPerformance = "Commercial Performance" Then
                        oPart = New MultilevelBomPart("560015", 1)
                        oPart.Description = "Mull Reinforcement Cover " & strExteriorColor
                        AddNewPartInstruction(oPart, "Quantity", CStr(1))
                        AddNewPartInstruction(oPart, "Cut Length", CStr(fMullLength))
                        AddNewPartInstruction(oPart, "Part Orientation", oMull.MullOrientation.ToString())
                        AddNewPartInstruction(oPart, "Color Orientation", "Exterior")
                        AddNewPartInstruction(oPart, "Color", strExteriorColor)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement Cover")
                        AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")
                        oPartList.Add(oPart)

                        oPart = New MultilevelBomPart("253157", 1)
                        oPart.Description = "Mull Reinforcement " & oMull.MullOrientation.ToString()
                        AddNewPartInstruction(oPart, "Quantity", CStr(1))
                        AddNewPartInstruction(oPart, "Cut Length", CStr(fMullLength))
                        AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                        AddNewPartInstruction(oPart, "Part Orientation", oMull.MullOrientation.ToString())
                        AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement")
                        AddNewPartInstruction(oPart, "Part Class", "Rebar")
                        oPartList.Add(oPart)
                    End If

                    'Count joints and screws
                    Select Case strMullPosition
                        Case "Frame to Frame"
                            fFrameJointCount += 2
                            fFrameScrewCount += 2
                            fMullPostScrewCount += 8
                        Case "Frame to Mull"
                            fFrameJointCount += 1
                            fMullJointCount += 1
                            fFrameScrewCount += 1
                            fMullPostScrewCount += 8
                            fJointScrewCount += 4
                        Case "Mull to Mull"
                            fMullJointCount += 2
                            fMullPostScrewCount += 8
                            fJointScrewCount += 8
                    End Select
                    fFixtureCount += 4
            End Select
        Next

        ' Each fastener part is created only when its total is above zero. A frame with no
        ' integral mulls therefore gets none of these parts.
        If fFixtureCount > 0 Then
            oPart = New MultilevelBomPart("268381", fFixtureCount)
            oPart.Description = "Universal Fixture"
            AddNewPartInstruction(oPart, "Quantity", CStr(fFixtureCount))
            AddNewPartInstruction(oPart, "Part Type", "Universal Fixture")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If
        If fFrameJointCount > 0 Then
            oPart = New MultilevelBomPart("247608", fFrameJointCount)
            oPart.Description = "Mechanical Joint for T Mull Post to Frame"
            AddNewPartInstruction(oPart, "Quantity", CStr(fFrameJointCount))
            AddNewPartInstruction(oPart, "Part Type", "Mechanical Joint")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If
        If fMullJointCount > 0 Then
            oPart = New MultilevelBomPart("261758", fMullJointCount)
            oPart.Description = "Mechanical Joint for T Mull Post to Mull Post"
            AddNewPartInstruction(oPart, "Quantity", CStr(fMullJointCount))
            AddNewPartInstruction(oPart, "Part Type", "Mechanical Joint")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If
        If fFrameScrewCount > 0 Then
            oPart = New MultilevelBomPart("935070", fFrameScrewCount)
            oPart.Description = "Screws for Frame to Mechanical Joint"
            AddNewPartInstruction(oPart, "Quantity", CStr(fFrameScrewCount))
            AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If
        If fMullPostScrewCount > 0 Then
            oPart = New MultilevelBomPart("935020", fMullPostScrewCount)
            oPart.Description = "Screws for Mull Post to Mechanical Joint"
            AddNewPartInstruction(oPart, "Quantity", CStr(fMullPostScrewCount))
            AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If
        If fJointScrewCount > 0 Then
            oPart = New MultilevelBomPart("935030", fJointScrewCount)
            oPart.Description = "Screws for Mechanical Joint"
            AddNewPartInstruction(oPart, "Quantity", CStr(fJointScrewCount))
            AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
            AddNewPartInstruction(oPart, "Part Class", "Fasteners")
            oPartList.Add(oPart)
        End If

        'Sill glazing shim for doors
        strProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        strDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        strProfile = ""
        strProfileWeight = ""
        strColorInfo = ""
        ' The sill glazing shim is added only for the three door product names. Its ID, weight and
        ' color text come from the profile lookup, and its cut length is the window width minus
        ' 3.543.
        If strProductName = "Swinging Door" Or strProductName = "Entrance Door" Or strProductName = "Tilt-Slide Door" Then
            strProfile = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Profile")
            strProfileWeight = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Weight")
            strColorInfo = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Color Information")
            oPart = New MultilevelBomPart(strProfile, 1)
            oPart.Description = "Slopped Glazing Shim"
            AddNewPartInstruction(oPart, "Part Type", "Slopped Glazing Shim")
            AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")
            AddNewPartInstruction(oPart, "Color Information", strColorInfo)
            AddNewPartInstruction(oPart, "Profile Weight", strProfileWeight)
            AddNewPartInstruction(oPart, "Profile", strProfile)
            AddNewPartInstruction(oPart, "Cut length", CStr(oWindow.Width - 3.543))
            oPartList.Add(oPart)
        End If

        ' The order of steps inside this loop matters. The color answers copied first become the
        ' instructions that the T Mull Post color text reads, and the length instructions must
        ' exist before the part value is computed.
        For Each oPart In oPartList
            'Color instructions
            If oWindow.QuestionGroups("Species-Finish-Color") IsNot Nothing AndAlso oPart.Instructions("Color Orientation") IsNot Nothing Then
                For Each oQuestion In oWindow.QuestionGroups("Species-Finish-Color").Questions.VisibleQuestions
                    strAnswer = ""
                    ' The answer text depends on the question type. An unanswered multiple-choice
                    ' question, an empty text question or any other type produces an empty answer,
                    ' which is still added as an instruction for matching parts.
                    If oQuestion.QuestionType = QuestionTypes.MultipleChoice And oQuestion.CurrentAnswer IsNot Nothing Then
                        strAnswer = oQuestion.CurrentAnswer.DisplayName
                    ElseIf oQuestion.QuestionType = QuestionTypes.Text And oQuestion.CurrentStringValue.Length > 0 Then
                        strAnswer = oQuestion.CurrentStringValue
                    ElseIf oQuestion.QuestionType = QuestionTypes.Numeric Then
                        strAnswer = CStr(oQuestion.CurrentFloatValue)
                    End If

                    Select Case oPart.Instructions("Color Orientation").Value
                        Case "Interior/Exterior"
                            AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
                        Case "Exterior"
                            If oQuestion.DisplayName.Contains("Exterior") Then
                                AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
                            End If
                        Case "Interior"
                            If oQuestion.DisplayName.Contains("Interior") Then
                                AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
                            End If
                    End Select
                Next
            End If

            ' Builds a readable color summary from the exterior color and the instructions copied
            ' above. For example, exterior "White", feature color "Black" and interior color
            ' "Beige" give "White with Black Exterior and Beige Interior ". A "Custom" choice
            ' inserts the matching custom color name after the word Custom.
            strPartType = GetInstructionValues(oPart.Instructions("Part Type"))
            If strPartType.Contains("T Mull Post") Then
                strCustomExteriorColor = GetInstructionValues(oPart.Instructions("Custom Exterior Color"))
                strExteriorFeatureColor = GetInstructionValues(oPart.Instructions("Exterior Feature Color"))
                strInteriorColor = GetInstructionValues(oPart.Instructions("Interior Color"))
                strCustomInteriorColor = GetInstructionValues(oPart.Instructions("Custom Interior Color"))
                strInteriorFinish = GetInstructionValues(oPart.Instructions("Interior Finish"))
                If strExteriorColor IsNot Nothing Then
                    strColorInfo = strExteriorColor
                End If
                If strExteriorFeatureColor IsNot Nothing And strExteriorFeatureColor <> "" Then
                    If strExteriorFeatureColor = "Custom" Then
                        strColorInfo = strColorInfo & " with " & strExteriorFeatureColor & " " & strCustomExteriorColor & " Exterior "
                    Else
                        strColorInfo = strColorInfo & " with " & strExteriorFeatureColor & " Exterior "
                    End If
                End If
                If strInteriorColor IsNot Nothing And strInteriorColor <> "" Then
                    If strInteriorColor = "Custom" Then
                        strColorInfo = strColorInfo & "and " & strInteriorColor & " " & strCustomInteriorColor & " Interior "
                    Else
                        strColorInfo = strColorInfo & "and " & strInteriorColor & " Interior "
                    End If
                End If
                ' "No Interior Laminate" is appended after a slash. Other interior finishes add
                ' nothing to the summary.
                If strInteriorFinish = "No Interior Laminate" Then
                    strColorInfo = strColorInfo & "/" & strInteriorFinish
                End If
                AddNewPartInstruction(oPart, "Color Information", strColorInfo)
            End If

            'Profile, length and weight
            If oPart.Instructions("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cut Length").Value) Then
                AddNewPartInstruction(oPart, "Profile", oPart.ID)
                AddNewPartInstruction(oPart, "Part Length", oPart.Instructions("Cut Length").Value)
                If oPart.Instructions("Profile Weight") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Profile Weight").Value) Then
                    fTotalPartWeight = CSng(oPart.Instructions("Cut Length").Value) / 12 * CSng(oPart.Instructions("Profile Weight").Value)
                    AddNewPartInstruction(oPart, "Total Part Weight", CStr(fTotalPartWeight))
                End If
            End If

            ' Part value is computed only when both lengths are present and numeric, so it can
            ' rely on the instructions added just above. The value itself comes from
            ' VinylGetPartInstructionInfo.
            If (oPart.Instructions("Part Length") IsNot Nothing And oPart.Instructions("Cut Length") IsNot Nothing) AndAlso (IsNumeric(oPart.Instructions("Part Length").Value) And IsNumeric(oPart.Instructions("Cut Length").Value)) Then
                oPart.Value = CSng(Me.VinylGetPartInstructionInfo(oWindow, oPart, oFrameAssembly, "Part Value"))
            End If

            ' Every collected part is added to the assembly, whether or not it received a value,
            ' color or length instructions.
            oFrameAssembly.Parts.Add(oPart)
        Next
    End Sub
#End Region
End Class
