' Checks a mulled assembly of windows and doors and adds soft mulling-limitation messages
' recommending a steel stiffener or a spread mull, returning True when at least one message was
' added. The single function finds the sub mull group of the first window in oCommon. It goes on
' only when every window in that group carries the required series name and is neither a
' complementary product nor a display unit. It then walks every mull returned by
' ValidateApproval_GetAllFactoryFieldMulls, collects per-mull flags (corner units, doors hinged
' against the mull, glass limits, jamb depth, jambs straddling neighbouring mulls and a size
' product), and turns them into at most one message per mull. The horizontal and vertical mull
' counts taken from the group before that loop are used only to decide whether a tip is appended
' to each message.
#Region "Imports"

Imports ZALDETIA.Data
Imports System.Data.OleDb
Imports System.Math
Imports WeltaRia


Imports ZALDETIA.LimitationsData
Imports ZALDETIA.Languages


#End Region

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Validate Approval"

#Region "VistaLuxe Steel Stiffener"

    ''' <summary>
    ''' Returns False without adding anything when the first window has no sub mull group or when
    ''' any grouped window fails the series test. Otherwise it returns True once any mull has
    ''' produced a message. oCommon.Windows(0) is read without a count check, so the caller must
    ''' supply at least one window.
    ''' </summary>
    Private Function ValidateApproval_VistaLuxeSteelStiffener(ByRef oCommon As AVSACommon) As Boolean
        ' Set only at the point where a message is handed to AddWindowLimitation_Soft, and
        ' returned as the function's result.
        Dim blnValidationMsgsExist As Boolean = False
        ' True here means every window in the group passed the series test. The first failing
        ' window clears it and ends the scan, and an empty WIDs list leaves it True.
        Dim blnOneOrMoreWindowsMissingSeries As Boolean = True


        ' Get Sub Mull group from the window
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))

        ' If there is a Sub Mull group
        If Not (oSMG Is Nothing) Then

            '***Check for Series***
            For Each oWindow As AWindow In oSMG.WIDs
                ' The empty Then branch keeps the flag for windows with the exact series name that
                ' are neither complementary products nor display units. Any other window,
                ' including one whose name differs only in case, falls into Else.
                If oWindow.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow) AndAlso Not CSSharedFunctions.CC_IsDisplayUnit(oWindow) Then

                Else
                    ' One failing window is enough to skip the whole validation, so there is no
                    ' point scanning the rest of the group.
                    blnOneOrMoreWindowsMissingSeries = False
                    Exit For
                End If
            Next


            ' Find out whether the Mull Group has horizontal mulls, vertical mulls or both
            ' and the total number of those mulls.
            Dim intCountHorizontalMulls As Integer = 0
            ' These counts cover only the group's own Mulls list, not the list walked later, and
            ' skip NoMull entries. A mull whose orientation is neither horizontal nor vertical is
            ' counted in neither.
            Dim intCountVerticalMulls As Integer = 0

            ' Guards against a missing or empty mull list. Both counts then stay 0, and no mull
            ' checked later ever gets the tip.
            If Not (oSMG.Mulls Is Nothing) AndAlso oSMG.Mulls.Count > 0 Then

                For Each oMull As Mull In oSMG.Mulls
                    ' NoMull entries are positions without a real mull, so they must not make a
                    ' single mull look like several.
                    If Not (oMull.MullType = MullTypes.NoMull) Then
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal
                                intCountHorizontalMulls += 1
                            Case MullOrientations.Vertical
                                intCountVerticalMulls += 1
                        End Select
                    End If
                Next

            End If

            ' Everything below runs only when the series scan passed. Otherwise the function falls
            ' through and returns False.
            If blnOneOrMoreWindowsMissingSeries Then

                ' The mulls checked here come from ValidateApproval_GetAllFactoryFieldMulls, while
                ' the tip counts came from the group's own Mulls list, so the two lists need not
                ' contain the same mulls.
                Dim oMulls As MullList = ValidateApproval_GetAllFactoryFieldMulls(oCommon)
                ' Go through each mull available for this window
                For Each oMull As Mull In oMulls


                    ' Holds at most one message for this mull. Each branch below either sets it
                    ' once or leaves it empty, and an empty string means nothing is reported for
                    ' the mull.
                    Dim strMullLimitation As String = "" ' To store the Mull limitation

                    ' Appended unchanged to whichever message is built. It begins with two spaces
                    ' because it is concatenated directly onto the end of the message sentence.
                    Dim strExtraTipMessage As String = ""

                    ' Check how many mulls the current mull group has
                    ' If we have two or more mulls of the same orientation then add extra in the msg
                    Dim blnSMGHasTwoOrMoreMullsOfCurrentMullType As Boolean = False
                    ' Example: a group with two vertical mulls and one horizontal mull gives
                    ' counts 2 and 1, so only vertical mulls get the tip. A mull with any other
                    ' orientation never gets it.
                    Select Case oMull.MullOrientation
                        Case MullOrientations.Horizontal
                            If intCountHorizontalMulls > 1 Then
                                blnSMGHasTwoOrMoreMullsOfCurrentMullType = True
                            End If
                        Case MullOrientations.Vertical
                            If intCountVerticalMulls > 1 Then
                                blnSMGHasTwoOrMoreMullsOfCurrentMullType = True
                            End If
                    End Select

                    ' The tip is the same text for every orientation. Only whether it is appended
                    ' depends on the count for the current mull's orientation.
                    If blnSMGHasTwoOrMoreMullsOfCurrentMullType Then
                        strExtraTipMessage = "  Tip: Select the 'Differs' button on the mull 'Connection' to show the individual mulls before making changes to avoid affecting mulls that do not require this change."

                    End If

                    ' Corner detection runs only for horizontal mulls. For vertical mulls this
                    ' flag stays False, and its only later effect is to choose which
                    ' steel-stiffener message text is used.
                    Dim blnHasCornerBlanket As Boolean = False
                    Select Case oMull.MullOrientation
                        Case MullOrientations.Horizontal
                            ' A horizontal mull without windows both above and below jumps to the
                            ' label, skipping the corner scan and leaving blnHasCornerBlanket
                            ' False.
                            If Not (oMull.TopWindows.Count > 0 And oMull.BottomWindows.Count > 0) Then
                                GoTo FinalizeDoorDepthcheck
                            End If
                            ' Top and bottom windows are merged so that one loop checks both
                            ' sides. The first window with a corner on its left or right side sets
                            ' the flag and stops the scan.
                            Dim oWindows As New WindowList
                            oWindows.AddRange(oMull.TopWindows)
                            oWindows.AddRange(oMull.BottomWindows)

                            For Each oWin As AWindow In oWindows
                                If CSSharedFunctions.CC_IsCornerOnLeftSide(oWin) Or CSSharedFunctions.CC_IsCornerOnRightSide(oWin) Then
                                    blnHasCornerBlanket = True
                                    Exit For
                                End If
                            Next
                    End Select


' Both the jump above and the normal path arrive here. Every flag declared below is fresh for each
' mull, so nothing carries over from the previous mull.
FinalizeDoorDepthcheck:

                    ' Initialize the Spread and Steel Stiffener Variables
                    Dim blnWarningSpread As Boolean = False
                    ' The three stiffener-depth flags are set only by the jamb-depth tiers further
                    ' down. Several can be True at once when different doors on the mull fall into
                    ' different tiers.
                    Dim blnErrorSS45 As Boolean = False
                    Dim blnErrorSS55 As Boolean = False
                    Dim blnErrorSS65 As Boolean = False
                    ' Set for every qualifying inswing door whose hinge code is on the mull side,
                    ' before any glass test. Later, this flag alone is enough to produce the
                    ' steel-stiffener recommendation when another mull option is selected.
                    Dim blnMissingColor As Boolean = False

                    ' Find out if a Hinged Door Panel is top or bottom End Mull of a Mull Group and
                    ' If yes, find out whether a Rotatable Spread or Steel Stiffener is attached to this mull


                    Select Case oMull.MullOrientation
                        ' Door checks run only on vertical mulls. On horizontal mulls the spread
                        ' warning, blnMissingColor and the three depth flags all stay False.
                        Case MullOrientations.Vertical
                            ' Loop Through All Left and Right Windows
                            For intOuterLoop As Integer = 1 To 2
                                ' A fresh list on each pass keeps the left and right windows from
                                ' mixing.
                                Dim alWindows As New WindowList
                                Select Case intOuterLoop
                                    Case 1 ' Left Windows
                                        alWindows.AddRange(oMull.LeftWindows)
                                    Case 2 ' Right Windows
                                        alWindows.AddRange(oMull.RightWindows)
                                End Select
                                ' Loop through Left or Right Windows and find out if they are Exterior Door Panels
                                For Each oWin As AWindow In alWindows
                                    ' Only exterior doors that are neither all-stat nor
                                    ' complementary products are examined. Their hinge and
                                    ' operation answers are then read as back-end values, with an
                                    ' empty default.
                                    If CSSharedFunctions.CC_IsExteriorDoor(oWin) AndAlso Not CSSharedFunctions.CC_IsAllStat(oWin) AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWin) Then

                                        'Get the Hinging value for the window
                                        Dim strDoorHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Hinging", True, "")

                                        'Get the Operation value for the window
                                        Dim strDoorOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Operation", True, "")

                                        ' The variable will be true if it qualifies for an error
                                        ' ** Some conditions qualify for a warning message (not an error)

                                        If (strDoorOperation = "Outswing") And ((intOuterLoop = 1 And (strDoorHinging = "R" Or strDoorHinging = "SAR" Or strDoorHinging = "AL" Or strDoorHinging = "AR")) Or (intOuterLoop = 2 And (strDoorHinging = "L" Or strDoorHinging = "ASL" Or strDoorHinging = "AL" Or strDoorHinging = "AR"))) Then
                                            ' Outswing doors qualify with codes R, SAR, AL or AR
                                            ' on the left side (pass 1) and L, ASL, AL or AR on
                                            ' the right side (pass 2). They only raise the spread
                                            ' warning, which is reported solely when no stiffener
                                            ' reason applies.
                                            blnWarningSpread = True
                                        ElseIf (strDoorOperation = "Inswing") And ((intOuterLoop = 1 And (strDoorHinging = "L" Or strDoorHinging = "ASL" Or strDoorHinging = "AL" Or strDoorHinging = "AR")) Or (intOuterLoop = 2 And (strDoorHinging = "R" Or strDoorHinging = "SAR" Or strDoorHinging = "AL" Or strDoorHinging = "AR"))) Then

                                            ' Errors
                                            blnMissingColor = True

                                            ' Inswing doors use the mirrored code sets: L, ASL, AL
                                            ' or AR on the left and R, SAR, AL or AR on the right.
                                            ' blnError gathers the glass conditions that decide
                                            ' whether a stiffener depth tier is recorded.
                                            Dim blnError As Boolean = False
                                            Dim clsSubUnits As WindowList

                                            ' Only Glass-type sub-units of the door are
                                            ' considered. With none, blnError stays False and no
                                            ' depth flag is set, although blnMissingColor is
                                            ' already True.
                                            clsSubUnits = oWin.SubUnits.GetByType(SubUnitTypes.Glass)

                                            'If it has a Hinged Panel, only operable ones should be considered.
                                            Dim oGlass As AWindow = Nothing
                                            ' The pass number picks the last glass sub-unit for a
                                            ' door left of the mull and the first for a door right
                                            ' of it. Only that one sub-unit is measured for size.
                                            If Not clsSubUnits Is Nothing AndAlso clsSubUnits.Count > 0 Then
                                                Select Case intOuterLoop
                                                    Case 1 ' Left Windows
                                                        oGlass = clsSubUnits(clsSubUnits.Count - 1)
                                                    Case 2 ' Right Windows
                                                        oGlass = clsSubUnits(0)
                                                End Select
                                                If Not (oGlass Is Nothing) Then
                                                    ' Either limit alone triggers the error. A 36 x 80
                                                    ' glass errors because 36 > 35.9375, and so does a
                                                    ' 30 x 97 glass. A glass of exactly 35.9375 x 96
                                                    ' does not.
                                                    If oGlass.Width > 35.9375 Or oGlass.Height > 96 Then
                                                        blnError = True
                                                    End If
                                                End If

                                                ' Thickness is read from the door itself rather than
                                                ' the chosen glass, so a triple-glazed door errors
                                                ' whatever its glass size.
                                                Dim strGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Glass", "Glass Thickness", True, "")

                                                If strGlassThickness = "Triple Glazed" Then
                                                    blnError = True
                                                End If

                                                Dim oGlassAux As AWindow
                                                ' Glass sub-units found under the chosen glass are
                                                ' scanned. Any whose glass-type answer contains
                                                ' Lami, compared case-sensitively, sets the error.
                                                For Each oGlassAux In CommonConstants.FindSubUnits(oGlass, "Glass")
                                                    Dim strGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassAux, "Glass", "Glass Type", True, "")

                                                    If strGlassType.Contains("Lami") Then
                                                        blnError = True
                                                    End If
                                                Next
                                            End If

                                            ' Only doors with a glass error get a stiffener depth
                                            ' tier. The depth comes from the jamb of the
                                            ' surrounding wrapping, while the frame thickness
                                            ' comes from the door.
                                            If blnError Then

                                                'Get the Interior Jamb depth
                                                Dim strFrameDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Frame Thickness", True, "")
                                                Dim strJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                                                ' Frac2Num converts the fractional jamb-depth answer
                                                ' into a number, which becomes the starting mull
                                                ' depth.
                                                Dim dblJambDepth As Single = CommonConstants.Frac2Num(strJambDepth)
                                                Dim dblActualMullDepth As Single = dblJambDepth
                                                Dim strFlushInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True, "")


                                                If strFlushInterior = "Yes" Then
                                                    ' A flush interior look takes 5/16 (0.3125) off the
                                                    ' depth before tiering. Example: a jamb of 6 9/16,
                                                    ' which is 6.5625, becomes 6.25.
                                                    dblActualMullDepth -= (5 / 16)
                                                End If

                                                Dim blnSmallCornerBlanketMissingColor As Boolean = False
                                                Dim blnMediumCornerBlanketMissingColor As Boolean = False
                                                Dim blnLargeCornerBlanketMissingColor As Boolean = False

                                                ' The frame-thickness text is compared exactly,
                                                ' including the inch mark. Any other value,
                                                ' including an empty answer, uses the lower bounds.
                                                ' For 2 1/8 frames, depths below 5.9375 are small,
                                                ' below 6.9375 medium, and the rest large.
                                                If strFrameDepth = "2 1/8""" Then
                                                    Select Case CSng(dblActualMullDepth)
                                                        Case Is < 5.9375
                                                            blnSmallCornerBlanketMissingColor = True
                                                        Case Is < 6.9375
                                                            blnMediumCornerBlanketMissingColor = True
                                                        Case Else
                                                            blnLargeCornerBlanketMissingColor = True
                                                    End Select
                                                Else
                                                    ' Other frames move each bound down by 0.375: below
                                                    ' 5.5625 is small, below 6.5625 medium, else large.
                                                    ' Example: 6.25 is medium under both sets of bounds,
                                                    ' but an unflushed 6.5625 is large here and medium
                                                    ' for a 2 1/8 frame.
                                                    Select Case CSng(dblActualMullDepth)
                                                        Case Is < 5.5625
                                                            blnSmallCornerBlanketMissingColor = True
                                                        Case Is < 6.5625
                                                            blnMediumCornerBlanketMissingColor = True
                                                        Case Else
                                                            blnLargeCornerBlanketMissingColor = True
                                                    End Select
                                                End If

                                                ' Each door lands in exactly one tier, mapped small
                                                ' to SS45, medium to SS55 and large to SS65. Tiers
                                                ' from earlier doors on the same mull are never
                                                ' cleared.
                                                If blnSmallCornerBlanketMissingColor Then
                                                    blnErrorSS45 = True
                                                End If
                                                If blnMediumCornerBlanketMissingColor Then
                                                    blnErrorSS55 = True
                                                End If
                                                If blnLargeCornerBlanketMissingColor Then
                                                    blnErrorSS65 = True
                                                End If

                                            End If

                                        End If

                                    End If

                                Next

                            Next
                    End Select


                    ' A selected option other than Steel Stiffener or Mitered Corner goes through
                    ' the full assessment below. A Steel Stiffener option only checks the depth
                    ' flags, and Mitered Corner or no option produces no message at all.
                    If Not (oMull.SelectedMullOption Is Nothing) AndAlso Not (oMull.SelectedMullOption.BackendName = "Steel Stiffener" Or oMull.SelectedMullOption.BackendName = "Mitered Corner") Then

                        ' sgHeight is the mull's long dimension: Width for a horizontal mull,
                        ' Height for a vertical one. Any other orientation leaves it 0, so the
                        ' size product below is 0 and cannot exceed either limit.
                        Dim sgHeight As Single = 0
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal
                                sgHeight = oMull.Width
                            Case MullOrientations.Vertical
                                sgHeight = oMull.Height
                        End Select

                        ' Set when either side of the mull carries more than one window. This
                        ' alone forces the steel-stiffener message.
                        Dim blnHasHingedPanels As Boolean = False

                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal
                                If oMull.TopWindows.Count > 1 Or oMull.BottomWindows.Count > 1 Then
                                    blnHasHingedPanels = True
                                End If
                            Case MullOrientations.Vertical
                                If oMull.LeftWindows.Count > 1 Or oMull.RightWindows.Count > 1 Then
                                    blnHasHingedPanels = True
                                End If
                        End Select

                        ' Set by the jamb-pairing scan below whenever a pairing of windows beyond
                        ' the outermost windows fails its shared-mull test. It also forces the
                        ' steel-stiffener message on its own.
                        Dim blnHasCornerBlanketStraddleBody As Boolean = False
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal
                                If oMull.TopWindows.Count > 0 And oMull.BottomWindows.Count > 0 Then
                                    ' For a horizontal mull, the leftmost and rightmost windows
                                    ' above it are found by StartX. The comparisons are strict, so
                                    ' on a tie the window seen first is kept.
                                    Dim oLeftTopJamb As AWindow = Nothing
                                    Dim oRightTopJamb As AWindow = Nothing

                                    For Each oWin As AWindow In oMull.TopWindows
                                        If oLeftTopJamb Is Nothing Then
                                            oLeftTopJamb = oWin
                                        Else
                                            If oLeftTopJamb.StartX > oWin.StartX Then
                                                oLeftTopJamb = oWin
                                            End If
                                        End If

                                        If oRightTopJamb Is Nothing Then
                                            oRightTopJamb = oWin
                                        Else
                                            If oRightTopJamb.StartX < oWin.StartX Then
                                                oRightTopJamb = oWin
                                            End If
                                        End If

                                    Next

                                    ' The same two extremes are found among the windows below the
                                    ' mull. Because both sides are non-empty here, none of the
                                    ' four extremes is Nothing.
                                    Dim oLeftBottomJamb As AWindow = Nothing
                                    Dim oRightBottomJamb As AWindow = Nothing

                                    For Each oWin As AWindow In oMull.BottomWindows
                                        If oLeftBottomJamb Is Nothing Then
                                            oLeftBottomJamb = oWin
                                        Else
                                            If oLeftBottomJamb.StartX > oWin.StartX Then
                                                oLeftBottomJamb = oWin
                                            End If
                                        End If

                                        If oRightBottomJamb Is Nothing Then
                                            oRightBottomJamb = oWin
                                        Else
                                            If oRightBottomJamb.StartX < oWin.StartX Then
                                                oRightBottomJamb = oWin
                                            End If
                                        End If
                                    Next

                                    ' Windows beyond the leftmost top window are collected from
                                    ' the LeftWindows of each real mull on its left. A window
                                    ' reached through several mulls is added once per mull.
                                    Dim alLeftTopJambMulls As New WindowList
                                    If oLeftTopJamb.LeftMulls.Count > 0 Then
                                        For Each oMul As Mull In oLeftTopJamb.LeftMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alLeftTopJambMulls.AddRange(oMul.LeftWindows)
                                            End If
                                        Next
                                    End If

                                    ' The remaining three lists mirror this one: the right side of
                                    ' the rightmost top window, then the left and right sides of
                                    ' the extreme bottom windows.
                                    Dim alRightTopJambMulls As New WindowList
                                    If oRightTopJamb.RightMulls.Count > 0 Then
                                        For Each oMul As Mull In oRightTopJamb.RightMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alRightTopJambMulls.AddRange(oMul.RightWindows)
                                            End If
                                        Next
                                    End If


                                    Dim alLeftBottomJambMulls As New WindowList
                                    If oLeftBottomJamb.LeftMulls.Count > 0 Then
                                        For Each oMul As Mull In oLeftBottomJamb.LeftMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alLeftBottomJambMulls.AddRange(oMul.LeftWindows)
                                            End If
                                        Next
                                    End If

                                    Dim alRightBottomJambMulls As New WindowList
                                    If oRightBottomJamb.RightMulls.Count > 0 Then
                                        For Each oMul As Mull In oRightBottomJamb.RightMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alRightBottomJambMulls.AddRange(oMul.RightWindows)
                                            End If
                                        Next
                                    End If


                                    ' With no neighbours beyond any of the four extreme windows
                                    ' there is nothing to pair, so the whole scan is skipped and
                                    ' the flag stays False.
                                    If alLeftTopJambMulls.Count > 0 Or alLeftBottomJambMulls.Count > 0 Or alRightTopJambMulls.Count > 0 Or alRightBottomJambMulls.Count > 0 Then

                                        ' Six pairings compare an upper group with a lower group.
                                        ' Cases 1-3 cover the left end (both neighbour lists;
                                        ' upper neighbours with the mull's bottom windows; the
                                        ' mull's top windows with lower neighbours), and cases 4-6
                                        ' do the same at the right end.
                                        For intOuterLoop As Integer = 1 To 6

                                            Dim oWinGrp1 As New WindowList
                                            Dim oWinGrp2 As New WindowList

                                            Select Case intOuterLoop
                                                Case 1
                                                    oWinGrp1.AddRange(alLeftTopJambMulls)
                                                    oWinGrp2.AddRange(alLeftBottomJambMulls)
                                                Case 2
                                                    oWinGrp1.AddRange(alLeftTopJambMulls)
                                                    oWinGrp2.AddRange(oMull.BottomWindows)
                                                Case 3
                                                    oWinGrp1.AddRange(oMull.TopWindows)
                                                    oWinGrp2.AddRange(alLeftBottomJambMulls)
                                                Case 4
                                                    oWinGrp1.AddRange(alRightTopJambMulls)
                                                    oWinGrp2.AddRange(alRightBottomJambMulls)
                                                Case 5
                                                    oWinGrp1.AddRange(alRightTopJambMulls)
                                                    oWinGrp2.AddRange(oMull.BottomWindows)
                                                Case 6
                                                    oWinGrp1.AddRange(oMull.TopWindows)
                                                    oWinGrp2.AddRange(alRightBottomJambMulls)
                                            End Select

                                            ' A pairing with an empty group is skipped. Otherwise
                                            ' every window of the upper group is paired with every
                                            ' window of the lower group.
                                            If oWinGrp1.Count > 0 And oWinGrp2.Count > 0 Then

                                                For Each oWin1 As AWindow In oWinGrp1

                                                    For Each oWin2 As AWindow In oWinGrp2

                                                        Dim alMullGrp1 As New MullList
                                                        Dim alMullGrp2 As New MullList

                                                        ' Left-end pairings collect each window's RightMulls
                                                        ' and right-end pairings its LeftMulls. These two
                                                        ' lists drive both tests below.
                                                        Select Case intOuterLoop
                                                            Case 1, 2, 3
                                                                alMullGrp1.AddRange(oWin1.RightMulls)
                                                                alMullGrp2.AddRange(oWin2.RightMulls)
                                                            Case 4, 5, 6
                                                                alMullGrp1.AddRange(oWin1.LeftMulls)
                                                                alMullGrp2.AddRange(oWin2.LeftMulls)
                                                        End Select

                                                        ' The same window in both groups means one neighbour
                                                        ' spans both sides of the mull. If it has more than
                                                        ' one inner mull, it passes only when one of those
                                                        ' real mulls has windows that list this mull both as
                                                        ' a top mull and as a bottom mull.
                                                        If oWin1 Is oWin2 Then

                                                            If alMullGrp1.Count > 1 Then

                                                                Dim blnFoundExteriorJamb = False
                                                                For Each oMul As Mull In alMullGrp1

                                                                    If Not (oMul.MullType = MullTypes.NoMull) Then

                                                                        Dim oMullWins As New WindowList

                                                                        Select Case intOuterLoop
                                                                            Case 1, 2, 3
                                                                                oMullWins.AddRange(oMul.RightWindows)
                                                                            Case 4, 5, 6
                                                                                oMullWins.AddRange(oMul.LeftWindows)
                                                                        End Select

                                                                        Dim blnFoundAtTop As Boolean = False
                                                                        Dim blnFoundAtBottom As Boolean = False

                                                                        ' The two flags are accumulated across all of the
                                                                        ' candidate mull's windows, so one window may supply
                                                                        ' the top match and another the bottom match.
                                                                        For Each omullWin As AWindow In oMullWins

                                                                            If omullWin.TopMulls.Count > 0 Then
                                                                                If omullWin.TopMulls.Contains(oMull) Then
                                                                                    blnFoundAtTop = True
                                                                                End If
                                                                            End If

                                                                            If omullWin.BottomMulls.Count > 0 Then
                                                                                If omullWin.BottomMulls.Contains(oMull) Then
                                                                                    blnFoundAtBottom = True
                                                                                End If
                                                                            End If

                                                                        Next

                                                                        If blnFoundAtTop And blnFoundAtBottom Then
                                                                            ' If in all these cases the jambs stasddle the mull
                                                                            '  And they all attached to it, it is fine
                                                                            blnFoundExteriorJamb = True
                                                                            Exit For
                                                                        End If

                                                                    End If
                                                                Next

                                                                ' No inner mull met the test, so the spanning
                                                                ' neighbour is flagged. With only one inner mull the
                                                                ' test is not run and nothing is flagged.
                                                                If Not blnFoundExteriorJamb Then
                                                                    blnHasCornerBlanketStraddleBody = True
                                                                End If

                                                            End If
                                                        Else
                                                            ' Desasociated jambs 
                                                            If oWin1.BottomMulls.Count > 0 And oWin2.TopMulls.Count > 0 Then

                                                                ' For distinct windows, take each real mull other
                                                                ' than this one that is both below the upper window
                                                                ' and above the lower window. For each such mull,
                                                                ' the two windows must also share a mull on their
                                                                ' inner side, or the pairing is flagged.
                                                                For Each oMul1 As Mull In oWin1.BottomMulls
                                                                    If Not (oMul1 Is oMull) Then
                                                                        For Each oMul2 As Mull In oWin2.TopMulls

                                                                            If oMul1 Is oMul2 AndAlso Not (oMul1.MullType = MullTypes.NoMull) Then

                                                                                Dim blnFound As Boolean = False
                                                                                For Each oMul3 As Mull In alMullGrp1
                                                                                    ' One shared inner mull is enough, so the search
                                                                                    ' stops at the first match.
                                                                                    If alMullGrp2.Contains(oMul3) Then
                                                                                        blnFound = True
                                                                                        Exit For
                                                                                    End If
                                                                                Next

                                                                                If Not blnFound Then
                                                                                    blnHasCornerBlanketStraddleBody = True
                                                                                End If

                                                                            End If
                                                                        Next
                                                                    End If
                                                                Next

                                                            End If
                                                        End If

                                                    Next
                                                Next

                                            End If
                                        Next

                                    End If
                                End If
                            ' Vertical mulls repeat the horizontal scan with the axes swapped.
                            ' Windows left and right of the mull are ranked by StartY, and top and
                            ' bottom mulls take the place of left and right mulls.
                            Case MullOrientations.Vertical
                                If oMull.LeftWindows.Count > 0 And oMull.RightWindows.Count > 0 Then
                                    ' In this ranking, oLeftLeftJamb keeps the largest StartY and
                                    ' oRightLeftJamb the smallest. Because the comparisons are
                                    ' strict, the first window wins on ties.
                                    Dim oLeftLeftJamb As AWindow = Nothing
                                    Dim oRightLeftJamb As AWindow = Nothing

                                    For Each oWin As AWindow In oMull.LeftWindows
                                        If oLeftLeftJamb Is Nothing Then
                                            oLeftLeftJamb = oWin
                                        Else
                                            If oLeftLeftJamb.StartY < oWin.StartY Then
                                                oLeftLeftJamb = oWin
                                            End If
                                        End If

                                        If oRightLeftJamb Is Nothing Then
                                            oRightLeftJamb = oWin
                                        Else
                                            If oRightLeftJamb.StartY > oWin.StartY Then
                                                oRightLeftJamb = oWin
                                            End If
                                        End If

                                    Next

                                    ' The same largest and smallest StartY windows are found among
                                    ' the windows right of the mull.
                                    Dim oLeftRightJamb As AWindow = Nothing
                                    Dim oRightRightJamb As AWindow = Nothing

                                    For Each oWin As AWindow In oMull.RightWindows
                                        If oLeftRightJamb Is Nothing Then
                                            oLeftRightJamb = oWin
                                        Else
                                            If oLeftRightJamb.StartY < oWin.StartY Then
                                                oLeftRightJamb = oWin
                                            End If
                                        End If

                                        If oRightRightJamb Is Nothing Then
                                            oRightRightJamb = oWin
                                        Else
                                            If oRightRightJamb.StartY > oWin.StartY Then
                                                oRightRightJamb = oWin
                                            End If
                                        End If
                                    Next

                                    ' The largest-StartY windows contribute neighbours through
                                    ' their TopMulls and the smallest-StartY windows through their
                                    ' BottomMulls, on both sides of the mull.
                                    Dim alLeftLeftJambMulls As New WindowList
                                    If oLeftLeftJamb.TopMulls.Count > 0 Then
                                        For Each oMul As Mull In oLeftLeftJamb.TopMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alLeftLeftJambMulls.AddRange(oMul.TopWindows)
                                            End If
                                        Next
                                    End If

                                    Dim alRightLeftJambMulls As New WindowList
                                    If oRightLeftJamb.BottomMulls.Count > 0 Then
                                        For Each oMul As Mull In oRightLeftJamb.BottomMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alRightLeftJambMulls.AddRange(oMul.BottomWindows)
                                            End If
                                        Next
                                    End If


                                    Dim alLeftRightJambMulls As New WindowList
                                    If oLeftRightJamb.TopMulls.Count > 0 Then
                                        For Each oMul As Mull In oLeftRightJamb.TopMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alLeftRightJambMulls.AddRange(oMul.TopWindows)
                                            End If
                                        Next
                                    End If

                                    Dim alRightRightJambMulls As New WindowList
                                    If oRightRightJamb.BottomMulls.Count > 0 Then
                                        For Each oMul As Mull In oRightRightJamb.BottomMulls
                                            If Not (oMul.MullType = MullTypes.NoMull) Then
                                                alRightRightJambMulls.AddRange(oMul.BottomWindows)
                                            End If
                                        Next
                                    End If

                                    ' With no neighbours beyond any of the four extreme windows,
                                    ' the pairing scan is skipped.
                                    If alLeftLeftJambMulls.Count > 0 Or alLeftRightJambMulls.Count > 0 Or alRightLeftJambMulls.Count > 0 Or alRightRightJambMulls.Count > 0 Then

                                        ' These are the same six pairings as in the horizontal
                                        ' case, with the left-side groups in oWinGrp1 and the
                                        ' right-side groups in oWinGrp2.
                                        For intOuterLoop As Integer = 1 To 6

                                            Dim oWinGrp1 As New WindowList
                                            Dim oWinGrp2 As New WindowList

                                            Select Case intOuterLoop
                                                Case 1
                                                    oWinGrp1.AddRange(alLeftLeftJambMulls)
                                                    oWinGrp2.AddRange(alLeftRightJambMulls)
                                                Case 2
                                                    oWinGrp1.AddRange(alLeftLeftJambMulls)
                                                    oWinGrp2.AddRange(oMull.RightWindows)
                                                Case 3
                                                    oWinGrp1.AddRange(oMull.LeftWindows)
                                                    oWinGrp2.AddRange(alLeftRightJambMulls)
                                                Case 4
                                                    oWinGrp1.AddRange(alRightLeftJambMulls)
                                                    oWinGrp2.AddRange(alRightRightJambMulls)
                                                Case 5
                                                    oWinGrp1.AddRange(alRightLeftJambMulls)
                                                    oWinGrp2.AddRange(oMull.RightWindows)
                                                Case 6
                                                    oWinGrp1.AddRange(oMull.LeftWindows)
                                                    oWinGrp2.AddRange(alRightRightJambMulls)
                                            End Select

                                            If oWinGrp1.Count > 0 And oWinGrp2.Count > 0 Then

                                                For Each oWin1 As AWindow In oWinGrp1

                                                    For Each oWin2 As AWindow In oWinGrp2

                                                        Dim aMullGrp1 As New MullList
                                                        Dim aMullGrp2 As New MullList

                                                        ' Cases 1-3 use BottomMulls and cases 4-6 use
                                                        ' TopMulls, matching the side each neighbour list
                                                        ' was built from.
                                                        Select Case intOuterLoop
                                                            Case 1, 2, 3
                                                                aMullGrp1.AddRange(oWin1.BottomMulls)
                                                                aMullGrp2.AddRange(oWin2.BottomMulls)
                                                            Case 4, 5, 6
                                                                aMullGrp1.AddRange(oWin1.TopMulls)
                                                                aMullGrp2.AddRange(oWin2.TopMulls)
                                                        End Select

                                                        ' A spanning neighbour with more than one inner mull
                                                        ' passes only if one real inner mull has windows
                                                        ' listing this mull among both their RightMulls and
                                                        ' their LeftMulls.
                                                        If oWin1 Is oWin2 Then

                                                            If aMullGrp1.Count > 1 Then

                                                                Dim blnFoundExteriorJamb As Boolean = False
                                                                For Each oMul As Mull In aMullGrp1

                                                                    If Not (oMul.MullType = MullTypes.NoMull) Then

                                                                        Dim oMullWins As New WindowList

                                                                        Select Case intOuterLoop
                                                                            Case 1, 2, 3
                                                                                oMullWins.AddRange(oMul.BottomWindows)
                                                                            Case 4, 5, 6
                                                                                oMullWins.AddRange(oMul.TopWindows)
                                                                        End Select

                                                                        ' In this vertical version, blnFoundAtTop records a
                                                                        ' match in a window's RightMulls and
                                                                        ' blnFoundAtBottom a match in its LeftMulls.
                                                                        Dim blnFoundAtTop As Boolean = False
                                                                        Dim blnFoundAtBottom As Boolean = False

                                                                        For Each omullWin As AWindow In oMullWins

                                                                            If omullWin.RightMulls.Count > 0 Then
                                                                                If omullWin.RightMulls.Contains(oMull) Then
                                                                                    blnFoundAtTop = True
                                                                                End If
                                                                            End If

                                                                            If omullWin.LeftMulls.Count > 0 Then
                                                                                If omullWin.LeftMulls.Contains(oMull) Then
                                                                                    blnFoundAtBottom = True
                                                                                End If
                                                                            End If

                                                                        Next

                                                                        If blnFoundAtTop And blnFoundAtBottom Then
                                                                            ' If in all these cases the jambs stasddle the mull
                                                                            '  And they all attached to it, it is fine
                                                                            blnFoundExteriorJamb = True
                                                                            Exit For
                                                                        End If

                                                                    End If
                                                                Next

                                                                ' Failing the test, or lacking a passing inner mull,
                                                                ' flags the straddle exactly as in the horizontal
                                                                ' branch.
                                                                If Not blnFoundExteriorJamb Then
                                                                    blnHasCornerBlanketStraddleBody = True
                                                                End If

                                                            End If
                                                        Else
                                                            ' Desasociated jambs 

                                                            If oWin1.RightMulls.Count > 0 And oWin2.LeftMulls.Count > 0 Then

                                                                ' For distinct windows, take each real mull other
                                                                ' than this one that is a right mull of the first
                                                                ' window and a left mull of the second. For each
                                                                ' such mull, aMullGrp1 and aMullGrp2 must share a
                                                                ' mull, or the pairing is flagged.
                                                                For Each oMul1 As Mull In oWin1.RightMulls
                                                                    If Not (oMul1 Is oMull) Then
                                                                        For Each oMul2 As Mull In oWin2.LeftMulls

                                                                            If oMul1 Is oMul2 AndAlso Not (oMul1.MullType = MullTypes.NoMull) Then

                                                                                Dim blnFound As Boolean = False
                                                                                For Each oMul3 As Mull In aMullGrp1
                                                                                    If aMullGrp2.Contains(oMul3) Then
                                                                                        blnFound = True
                                                                                        Exit For
                                                                                    End If
                                                                                Next

                                                                                If Not blnFound Then
                                                                                    blnHasCornerBlanketStraddleBody = True
                                                                                End If

                                                                            End If
                                                                        Next
                                                                    End If
                                                                Next

                                                            End If
                                                        End If

                                                    Next
                                                Next

                                            End If
                                        Next

                                    End If
                                End If
                        End Select

                        ' sgminA and sgminB start at 0 and end up holding the largest per-window
                        ' value on each side of the mull. They are summed into sgminWidth for the
                        ' size test.
                        Dim sgminA As Single = 0
                        Dim sgminB As Single = 0
                        Dim sgTempDim As Single = 0
                        Dim sgminWidth As Single = 0

                        Dim blnHasExteriorDoor As Boolean = False

                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal

                                If oMull.TopWindows.Count > 0 Then
                                    For Each oWin As AWindow In oMull.TopWindows

                                        ' Each window's value is half its width, or half its
                                        ' height when it is wider than tall, which is half its
                                        ' smaller dimension. Example: 36 x 80 gives 18 and 60 x 40
                                        ' gives 20.
                                        sgTempDim = oWin.Width / 2

                                        If oWin.Width > oWin.Height Then
                                            sgTempDim = oWin.Height / 2
                                        End If

                                        If sgTempDim > sgminA Then
                                            sgminA = sgTempDim
                                        End If

                                        ' Any exterior door on either side switches the size test
                                        ' to the higher limit. This check does not apply the
                                        ' all-stat or complementary filters used by the hinge
                                        ' checks.
                                        If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                                            blnHasExteriorDoor = True
                                        End If
                                    Next
                                End If

                                If oMull.BottomWindows.Count > 0 Then
                                    For Each oWin As AWindow In oMull.BottomWindows

                                        sgTempDim = oWin.Width / 2

                                        If oWin.Width > oWin.Height Then
                                            sgTempDim = oWin.Height / 2
                                        End If

                                        If sgTempDim > sgminB Then
                                            sgminB = sgTempDim
                                        End If
                                        If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                                            blnHasExteriorDoor = True
                                        End If
                                    Next
                                End If

                            ' Same computation for a vertical mull: windows on the left feed
                            ' sgminA and windows on the right feed sgminB.
                            Case MullOrientations.Vertical

                                If oMull.LeftWindows.Count > 0 Then
                                    For Each oWin As AWindow In oMull.LeftWindows
                                        sgTempDim = oWin.Width / 2

                                        If oWin.Width > oWin.Height Then
                                            sgTempDim = oWin.Height / 2
                                        End If

                                        If sgTempDim > sgminA Then
                                            sgminA = sgTempDim
                                        End If

                                        If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                                            blnHasExteriorDoor = True
                                        End If
                                    Next
                                End If
                                If oMull.RightWindows.Count > 0 Then
                                    For Each oWin As AWindow In oMull.RightWindows

                                        sgTempDim = oWin.Width / 2

                                        If oWin.Width > oWin.Height Then
                                            sgTempDim = oWin.Height / 2
                                        End If

                                        If sgTempDim > sgminB Then
                                            sgminB = sgTempDim
                                        End If

                                        If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                                            blnHasExteriorDoor = True
                                        End If

                                    Next
                                End If

                        End Select

                        ' An empty side contributes 0, so a mull with windows on only one side is
                        ' measured by that side alone.
                        sgminWidth = sgminA + sgminB

                        Dim blnHasPendingApproval As Boolean = True
                        ' The mull length squared, times the combined width, divided by 1728, is
                        ' compared with 212.1 when there is an exterior door and 162 otherwise.
                        ' Exceeding the limit clears blnHasPendingApproval and forces the
                        ' stiffener message. Example: length 80 and sides 18 and 15 give 6400 x 33
                        ' / 1728 = 122.2, under both limits.
                        If blnHasExteriorDoor Then
                            If sgHeight ^ 2 * sgminWidth / 1728 > 212.1 Then
                                blnHasPendingApproval = False
                            End If
                        Else
                            ' Example: length 96 and sides 18 and 18 give 9216 x 36 / 1728 = 192.
                            ' That exceeds 162 without a door but stays under 212.1 with one, so
                            ' only the no-door case loses approval.
                            If sgHeight ^ 2 * sgminWidth / 1728 > 162 Then
                                blnHasPendingApproval = False
                            End If

                        End If

                        ' Any of the four stiffener reasons takes precedence over the spread
                        ' warning. The corner flag only swaps in a text explaining that an
                        ' attached corner unit prevents the usual stiffener.
                        If blnMissingColor Or blnHasHingedPanels Or blnHasCornerBlanketStraddleBody Or Not blnHasPendingApproval Then
                            If blnHasCornerBlanket Then
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix normally recommends the use of a steel stiffener based on the mull assembly, but cannot due to an attached Corner Unit.  The availability and price of this assembly with or without a steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            Else
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix recommends the use of a steel stiffener based on the mull assembly.  The availability and price of this assembly without a steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            End If

                        ElseIf blnWarningSpread Then
                            ' The spread warning is dropped when a Spread Mull at least 1 thick is
                            ' already selected, using Width for vertical mulls and Height for
                            ' horizontal ones. AndAlso binds tighter than OrElse, so each
                            ' orientation is paired with its own dimension.
                            If Not (oMull.SelectedMullOption.BackendName = "Spread Mull" AndAlso (oMull.MullOrientation = MullOrientations.Vertical AndAlso oMull.Width >= 1 OrElse oMull.MullOrientation = MullOrientations.Horizontal AndAlso oMull.Height >= 1)) Then
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix recommends the use of a spread mull at least 1"" in width or a steel stiffener due to being attached to the hinge side of a door.  The availability and price of this assembly without a spread or steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            End If
                        End If


                    ElseIf Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOption.BackendName = "Steel Stiffener" Then
                        ' Reached only when Steel Stiffener is selected. strMullLimitation is
                        ' still empty for each mull at this point, so the depth checks always run.
                        If (strMullLimitation = "") Then
                            ' Deeper tiers are tested first, and each test is skipped when the
                            ' current answer already names that depth. Example: with SS65 and SS55
                            ' both set and an answer containing 6-1/2 Depth, the first test fails
                            ' and the 5 1/2 message is produced unless the answer also contains
                            ' 5-1/2 Depth.
                            If blnErrorSS65 And Not (oMull.CurrentAnswer IsNot Nothing AndAlso oMull.CurrentAnswer.BackendName.Contains("6-1/2"" Depth")) Then
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix recommends the use of a 6 1/2"" steel stiffener based on a hinged door panel on the mull assembly.  The availability and price of this assembly without this steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            ElseIf blnErrorSS55 And Not (oMull.CurrentAnswer IsNot Nothing AndAlso oMull.CurrentAnswer.BackendName.Contains("5-1/2"" Depth")) Then
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix recommends the use of a 5 1/2"" steel stiffener based on a hinged door panel on the mull assembly.  The availability and price of this assembly without this steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            ElseIf blnErrorSS45 And Not (oMull.CurrentAnswer IsNot Nothing AndAlso oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth")) Then
                                strMullLimitation = "Mulling Limitation: Mull " + oMull.VisualIndicator + ": Milenix recommends the use of a 4 1/2"" steel stiffener based on a hinged door panel on the mull assembly.  The availability and price of this assembly without this steel stiffener at Mull " + oMull.VisualIndicator + " will not be guaranteed until reviewed and approved by Milenix." + strExtraTipMessage
                            End If
                        End If
                    End If

                    ' At most one soft limitation is added per mull, and adding any message sets
                    ' the return flag.
                    If strMullLimitation <> "" Then
                        ' Flag
                        blnValidationMsgsExist = True
                        ' Add Message - can be warning or error
                        Me.AddWindowLimitation_Soft(strMullLimitation, oCommon)
                    End If
                Next
            End If

        End If

        ' Return Value
        Return blnValidationMsgsExist
    End Function

#End Region

#End Region

End Class
