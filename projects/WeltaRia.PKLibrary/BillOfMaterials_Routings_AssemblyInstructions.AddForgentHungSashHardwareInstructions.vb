' Writes assembly and part instructions onto window bill-of-materials nodes. It covers sash rebar
' locations, hardware quantities and handle positions, trim set-up lengths, head and seat board
' dimensions for bow and bay sets, and rebate sizes in inches and millimetres. Each private Sub
' reads existing instructions, question answers and window dimensions, derives values, and writes
' them back through the AddNew*Instruction helpers or by adding instructions directly. The Subs
' share no state and do not call one another, so they can run in any order.
Imports System
Imports System.Data.OleDb
Imports System.Math
Imports System.String
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " AddForgentHungSashHardwareInstructions "

    ''' <summary>
    ''' Sorts one sash assembly into a keeper-side group or a lock-side group using its name and the
    ''' unit's Hinging answer. It then labels rebar parts, records hardware quantities and, for the
    ''' lock side, handle positions. Top and bottom sashes pair with Double Hung, and Left/Right
    ''' sashes with Sliding Window.
    ''' </summary>
    Private Sub AddForgentHungSashHardwareInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        ' Only "AF" and "FA" are compared, so a Left or Right sash with any other hinging answer
        ' matches neither group and gets no instructions at all.
        Dim sHingingQuestionValue As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", False, "")
        Dim sKeeperQuantity As Single
        Dim sLockQuantity As Single
        Dim sQuantity As String
        Dim sSashCutLength As Single
        Dim sHandleQuantity As Single
        Dim sWindowHeight As Single = oWindow.Height
        Dim sWindowWidth As Single = oWindow.Width
        ' Only "Double Hung" and "Sliding Window" trigger orientation renaming; any other product
        ' keeps a rebar part's raw orientation as its Rebar Location.
        Dim sProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sHandleLocation As Single
        Dim sHandleLocation1 As Single
        Dim sHandleLocation2 As Single
        ' Reused across parts, but reassigned from each Rebar part before it is tested, so no
        ' value leaks from one part to the next.
        Dim sPartOrientation As String = ""

        'TOP SASH AF, BOTTOM SASH AF, RIGHT SASH AF, LEFT SASH FA

        If oAssembly.Name.Contains("Top") Or (oAssembly.Name.Contains("Right") And sHingingQuestionValue = "AF") Or (oAssembly.Name.Contains("Left") And sHingingQuestionValue = "FA") Then
            For Each oSashCutParts As MultilevelBom In oAssembly
                ' Only child BOMs named exactly "Sash Cut Parts" or "Sash Hardware" are looked at.
                ' Cut parts sit one level deeper, under each unit-of-measure child, while hardware
                ' parts hang directly on the hardware node.
                If oSashCutParts.Name = "Sash Cut Parts" Then
                    For Each oUom As MultilevelBom In oSashCutParts
                        For Each oPart As MultilevelBomPart In oUom.Parts

                            If oPart.Description.Contains("Rebar") Then
                                ' Rebar parts with a missing or empty Part Orientation get no
                                ' Rebar Location. Those whose orientation lacks the checked word
                                ' keep it unchanged.
                                sPartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))
                                If sPartOrientation IsNot Nothing AndAlso sPartOrientation <> "" Then
                                    ' For Double Hung on the keeper side, an orientation
                                    ' containing "Sill" becomes "Keeper Rail", while "Head" or
                                    ' anything else is passed through as is.
                                    If sProductName = "Double Hung" Then
                                        If sPartOrientation.Contains("Sill") Then
                                            sPartOrientation = "Keeper Rail"
                                        End If
                                    ElseIf sProductName = "Sliding Window" Then
                                        ' For sliding windows the keeper stile is the left one
                                        ' under AF and the right one under FA, the mirror of the
                                        ' lock-side rule further down.
                                        If sHingingQuestionValue = "AF" Then
                                            If sPartOrientation.Contains("Left") Then
                                                sPartOrientation = "Keeper Stile"
                                            End If
                                        ElseIf sHingingQuestionValue = "FA" Then
                                            If sPartOrientation.Contains("Right") Then
                                                sPartOrientation = "Keeper Stile"
                                            End If
                                        End If
                                    End If
                                    AddNewPartInstruction(oPart, "Rebar Location", sPartOrientation)
                                End If
                            End If

                        Next
                    Next
                ElseIf oSashCutParts.Name = "Sash Hardware" Then
                    For Each oPart As MultilevelBomPart In oSashCutParts.Parts
                        If oPart.Description.Contains("Keeper") Then
                            ' One Keeper Quantity instruction is added per matching hardware part,
                            ' so two keeper parts mean two calls. CSng raises an exception if the
                            ' quantity text is not numeric.
                            sKeeperQuantity = CSng(GetInstructionValues(oPart.Instructions("Quantity")))
                            AddNewAssemblyInstruction(oAssembly, "Keeper Quantity", sKeeperQuantity)
                        End If
                    Next
                End If
            Next


        ElseIf oAssembly.Name.Contains("Bottom") Or (oAssembly.Name.Contains("Right") And sHingingQuestionValue = "FA") Or (oAssembly.Name.Contains("Left") And sHingingQuestionValue = "AF") Then
            ' Lock-side group: Bottom, Right with FA, or Left with AF. These are exactly the
            ' combinations left over from the keeper-side test above.
            For Each oSashCutParts As MultilevelBom In oAssembly
                If oSashCutParts.Name = "Sash Cut Parts" Then
                    For Each oUom As MultilevelBom In oSashCutParts
                        For Each oPart As MultilevelBomPart In oUom.Parts

                            If oPart.Description.Contains("Rebar") Then
                                sPartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))
                                If sPartOrientation IsNot Nothing AndAlso sPartOrientation <> "" Then
                                    If sProductName = "Double Hung" Then
                                        ' For Double Hung on the lock side, an orientation
                                        ' containing "Head" becomes "Lock Rail". Sliding windows
                                        ' use the right stile under AF and the left stile under
                                        ' FA.
                                        If sPartOrientation.Contains("Head") Then
                                            sPartOrientation = "Lock Rail"
                                        End If
                                    ElseIf sProductName = "Sliding Window" Then
                                        If sHingingQuestionValue = "AF" Then
                                            If sPartOrientation.Contains("Right") Then
                                                sPartOrientation = "Lock Stile"
                                            End If
                                        ElseIf sHingingQuestionValue = "FA" Then
                                            If sPartOrientation.Contains("Left") Then
                                                sPartOrientation = "Lock Stile"
                                            End If
                                        End If
                                    End If
                                    AddNewPartInstruction(oPart, "Rebar Location", sPartOrientation)
                                End If
                            End If

                        Next
                    Next
                ElseIf oSashCutParts.Name = "Sash Hardware" Then
                    For Each oPart As MultilevelBomPart In oSashCutParts.Parts
                        ' "Lock" is tested before "Handle", so a description containing both words
                        ' is counted only as a lock.
                        If oPart.Description.Contains("Lock") Then
                            sLockQuantity = CSng(GetInstructionValues(oPart.Instructions("Quantity")))
                            AddNewAssemblyInstruction(oAssembly, "Lock Quantity", sLockQuantity)
                        ElseIf oPart.Description.Contains("Handle") Then
                            sHandleQuantity = CSng(GetInstructionValues(oPart.Instructions("Quantity")))
                            AddNewAssemblyInstruction(oAssembly, "Handle Quantity", sHandleQuantity)
                        End If
                    Next
                End If
            Next

            ' Handle positions come from the Rail Sill among the assembly's own parts, not its
            ' child BOMs, and only for Double Hung. The 30 threshold is compared to the window
            ' width, not the cut length.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                If oPart.Description.Contains("Rail Sill") Then
                    sSashCutLength = CSng(GetInstructionValues(oPart.Instructions("Cut Length")))
                    If sProductName = "Double Hung" Then
                        If sWindowWidth < 30 Then
                            ' Single centred handle: for a cut length of 27.75, 27.75 / 2 + 0.125
                            ' = 14.
                            sHandleLocation = CSng(sSashCutLength / 2 + 1 / 8)
                            AddNewAssemblyInstruction(oAssembly, "Handle Location", sHandleLocation)
                        Else
                            ' Two handles at a fixed 8.125 from each end: for a cut length of 40
                            ' the locations are 8.125 and 31.875.
                            sHandleLocation1 = 8.125
                            sHandleLocation2 = CSng(sSashCutLength - 8.125)
                            AddNewAssemblyInstruction(oAssembly, "Handle Location 1", sHandleLocation1)
                            AddNewAssemblyInstruction(oAssembly, "Handle Location 2", sHandleLocation2)
                        End If

                    End If
                End If
            Next

        End If

        ' Reset so a Rail Sill length found above cannot feed the stile handle calculation.
        sSashCutLength = 0
        If oAssembly.Name.Contains("Top") Or oAssembly.Name.Contains("Bottom") Then
            ' Double hung sashes take no stile handle location.
        ElseIf oAssembly.Name.Contains("Left") Then
            ' Left sashes get a stile handle only under AF and Right sashes only under FA. These
            ' are the lock-side pairings, so keeper-side side sashes get none.
            If sHingingQuestionValue = "AF" Then
                ' If several parts match, the last one wins. If none matches, the length stays 0
                ' and the Handle Location written is 5/32 = 0.15625.
                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    If oPart.Description.Contains("Stile Right") Then
                        sSashCutLength = CSng(GetInstructionValues(oPart.Instructions("Cut Length")))
                    End If
                Next
                ' For a stile cut length of 50, 50 / 2 + 5/32 = 25.15625.
                sHandleLocation = CSng(sSashCutLength / 2 + 5 / 32)
                AddNewAssemblyInstruction(oAssembly, "Handle Location", sHandleLocation)
            End If

        ElseIf oAssembly.Name.Contains("Right") Then
            If sHingingQuestionValue = "FA" Then

                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    If oPart.Description.Contains("Stile Left") Then
                        sSashCutLength = CSng(GetInstructionValues(oPart.Instructions("Cut Length")))
                    End If
                Next
                sHandleLocation = CSng(sSashCutLength / 2 + 5 / 32)
                AddNewAssemblyInstruction(oAssembly, "Handle Location", sHandleLocation)

            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Adds a "Set Up Length" to a trim part, starting from its numeric Cut Length. It adjusts by
    ''' part type, the first window's series and the casing answer, and sliding doors get their own
    ''' override for vertical parts.
    ''' </summary>
    Private Sub AddSetupLengthInstruction(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart)
        ' Both lookups use Common.Windows(0), so the common object must hold at least one window.
        Dim sCurrent As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
        Dim sSlidingDoorRule As Boolean = CC_IsSlidingDoor(Common.Windows(0))
        Dim sCutLength As Single, sCutLength2 As Single

        ' These three values are read before the null checks below. sNum and the two strings are
        ' only used by the sliding-door override.
        Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
        Dim sNum As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))

        Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

        ' All three instructions must exist and Cut Length must be numeric, or no Set Up Length is
        ' added. And (not AndAlso) evaluates every operand, which is harmless here since each is
        ' only a null test.
        If oPart.Instructions("Cut Length") IsNot Nothing And oPart.Instructions("Part Type") IsNot Nothing And oPart.Instructions("Part Orientation") IsNot Nothing Then
            If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                sCutLength = CSng(oPart.Instructions("Cut Length").Value)

                ' The literal is an exact match for a part type written as J in double quotes
                ' followed by Channel. A cut length of 60 becomes 59.125.
                If oPart.Instructions("Part Type").Value = """J"" Channel" Then
                    sCutLength = CSng(sCutLength - 0.875)
                ElseIf (oPart.Instructions("Part Type").Value.Contains("Brickmould") Or oPart.Instructions("Part Type").Value.Contains("Casing")) And oPart.Instructions("Part Type").Value.Contains("Baltimore") = False Then

                    ' For the first series, 1/16 is taken off Head or Right parts, and off every
                    ' part of these types when casing on all four sides is "Yes".
                    If (oPart.Description.Contains("Head") Or oPart.Description.Contains("Right") Or sCurrent = "Yes") And Common.Windows(0).SeriesName = "Latitude Series" Then
                        sCutLength = CSng(sCutLength - 0.0625)
                    ElseIf oPart.Description.Contains("Right") And Common.Windows(0).SeriesName = "Windquest Series" Then
                        sCutLength = CSng(sCutLength + 0.0625)
                    End If

                ElseIf oPart.Instructions("Part Type").Value.Contains("Brickmould") And oPart.Instructions("Part Type").Value.Contains("Baltimore") Then
                    ' Brickmould parts with that style keyword are shortened by 1.3125, but only
                    ' when vertical and on a sliding door.
                    If oPart.Instructions("Part Orientation").Value = "Vertical" And sSlidingDoorRule = True Then
                        sCutLength = CSng(sCutLength - 1.3125)
                    End If
                End If

                ' The sliding-door override restarts from sNum rather than sCutLength, so when it
                ' matches, every earlier adjustment is discarded. A vertical part typed "3 1/2"
                ' with Cut Length 80 gives 80 - 3 - 0.5625 = 76.4375.
                If sSlidingDoorRule = True Then
                    If sPartType.Contains("3 1/2") And sPartOrientation = "Vertical" Then
                        sCutLength = CSng(sNum - 3 - 9 / 16)
                    ElseIf sPartType.Contains("2"" Brickmould") And sPartOrientation = "Vertical" Then
                        ' A vertical 2-inch Brickmould part with Cut Length 80 gives 80 - 1 -
                        ' 0.875 = 78.125.
                        sCutLength = CSng(sNum - 1 - 7 / 8)
                    End If
                End If
                ' Written for every qualifying part, even when no rule changed the cut length.
                AddNewPartInstruction(oPart, "Set Up Length", sCutLength)
            End If
        End If

    End Sub

#Region " AddBihBayHeadSeatBoardDimensionInstructions "

    ''' <summary>
    ''' Derives the head and seat board dimensions (depths D1–D3, widths W1–W7, offset F1) for a bay
    ''' or bow window set. It writes them onto the first head-and-seat-board part and then copies
    ''' them to the parent window assembly instructions.
    ''' </summary>
    Private Sub AddBowBayHeadSeatBoardDimensionInstructions(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)

        'PARAMETER VALUES FOR HEAD AND SEAT BOARDS (BOW AND BAY)
        'Dim_D2 = Bay projection + Jamb Depth
        'Dim_W1 = 3/4

        'declarations
        Dim sDim_D1 As Single = 0
        ' Every dimension starts at 0, and 0 means "not computed". The rounding and output blocks
        ' skip zeros, so a dimension that works out to exactly 0 is also left out.
        Dim sDim_D2 As Single = 0
        Dim sDim_D3 As Single = 0
        Dim sDim_F1 As Single = 0
        Dim sDim_W1 As Single = 0
        Dim sDim_W2 As Single = 0
        Dim sDim_W3 As Single = 0
        Dim sDim_W4 As Single = 0
        Dim sDim_W5 As Single = 0
        Dim sDim_W6 As Single = 0
        Dim sDim_W7 As Single = 0

        'BAY
        Dim sHeadSeatBoardPart As MultilevelBomPart
        Dim sNearMullionOverall As Single
        Dim sExteriorOverall As Single
        Dim sWidth As Single
        Dim sFarMullionOverall As Single
        Dim sFrameWidth As Single
        Dim sProjection As Single
        Dim sProjection_Angled As Single
        Dim sJambDepth As Single

        'BOW
        Dim sStile1 As Single
        Dim sStile2 As Single
        Dim sStile3 As Single

        Dim sMullion1 As Single
        Dim sMullion2 As Single


        'BOTH BOW AND BAY
        Dim nHead As Single
        Dim nSeat As Single
        Dim nDim_D2 As Single
        Dim sMullionWidth As Single
        Dim sDifferenceInProjection As Single
        Dim sLength As Single
        Dim sWidth2 As Single
        Dim sAngleOfDeflection As String
        Dim sAngleOfDeflectionValue As Single

        ' Only the first part whose Part Type is "Head and Seat Board" is processed (see Exit For
        ' below). With no such part, every dimension stays 0 and nothing is written to the parent
        ' either.
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.Instructions("Part Type") IsNot Nothing Then
                If oPart.Instructions("Part Type").Value = "Head and Seat Board" Then

                    'Near Mullion Overall
                    sNearMullionOverall = Common.Windows(0).Width

                    'Far Mullion Overall
                    sFarMullionOverall = Common.Windows(1).Width

                    'Set Frame Width
                    sFrameWidth = 0
                    ' A missing or non-numeric Overall Frame Width leaves the frame width at 0,
                    ' which zeroes every width derived from it.
                    If oAssembly.Instructions("Overall Frame Width") IsNot Nothing Then
                        If IsNumeric(oAssembly.Instructions("Overall Frame Width").Value) Then
                            sFrameWidth = GeneralMath.Round(CSng(oAssembly.Instructions("Overall Frame Width").Value), 0.0625)
                        End If
                    End If

                    'Window Count
                    Dim nWindowCount As Integer
                    ' The count selects the bow formulas: exactly 3, 4 or 5 windows. The reads of
                    ' Windows(0) and Windows(1) above need at least two windows.
                    nWindowCount = Common.Windows.Count

                    'ANGLE OF DEFLECTION VARIABLE
                    'STRING
                    sAngleOfDeflection = ""
                    'SINGLE VALUE
                    sAngleOfDeflectionValue = 0
                    ' The angle is kept as its display text, and the branches below compare that
                    ' text to "90" and "45". A missing answer leaves "", which takes the non-90
                    ' path.
                    If Common.WindowSets(0).Dimensions("Angle Of Deflection") IsNot Nothing Then
                        If Common.WindowSets(0).Dimensions("Angle Of Deflection").CurrentAnswer IsNot Nothing Then
                            sAngleOfDeflection = Common.WindowSets(0).Dimensions("Angle Of Deflection").CurrentAnswer.DisplayName.ToString
                            If IsNumeric(sAngleOfDeflection) Then
                                sAngleOfDeflectionValue = CSng(sAngleOfDeflection)
                            End If
                        End If
                    End If


                    'PROJECTION VARIABLE
                    sProjection = 0
                    If Common.WindowSets(0).Dimensions("Projection") IsNot Nothing Then
                        sProjection = Common.WindowSets(0).Dimensions("Projection").Value
                    End If

                    'Jamb Depth   
                    sJambDepth = 0
                    ' Jamb depth is parsed only when the answer contains an inch mark. Otherwise
                    ' it stays 0 and D1 stays 0, so D1 is not emitted. A jamb depth that parses to
                    ' 4.5 gives D1 = 4.5 + 1.28125 = 5.78125.
                    Dim sJambDepthString As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                    If sJambDepthString.Contains("""") = True Then
                        sJambDepthString = sJambDepthString.Replace("""", "")
                        sJambDepth = CSng(Frac2Num(sJambDepthString))
                        sDim_D1 = CSng(sJambDepth + 1.28125)
                    End If

                    'Dim_D2 
                    If Common.Windows(0).ParentWindowset.Name.Contains("Bay") Then
                        ' Bay: D2 is projection plus jamb depth, rounded with a 0.0625 step. For
                        ' example, 12 + 4.5 = 16.5.
                        sDim_D2 = GeneralMath.Round(CSng(sProjection + sJambDepth), 0.0625)
                        'ELSEIF BOW
                    ElseIf nWindowCount = 3 And Common.Windows(0).ParentWindowset.Name.Contains("Bow") Then
                        Dim sTempDifference As Single
                        sTempDifference = GeneralMath.Round(CSng(sProjection + sJambDepth), 0.0625)
                        sDim_D2 = CSng(sTempDifference - 1 / 16)
                    End If

                    'Dim_D3
                    If nWindowCount >= 4 And Common.Windows(0).ParentWindowset.Name.Contains("Bow") Then
                        sDim_D3 = GeneralMath.Round(CSng(sProjection + sJambDepth), 0.0625)
                        sDim_D3 = CSng(sDim_D3 - 1 / 16)
                        If nWindowCount = 4 Then
                            sDim_D2 = CSng(sDim_D3 - (sDim_D3 - sDim_D1) / 4)
                        ElseIf nWindowCount = 5 Then
                            sDim_D2 = CSng(sDim_D3 - (sDim_D3 - sDim_D1) / 3 - 3 / 64)
                        End If
                    End If

                    'Dim_W1
                    sDim_W1 = 3 / 4

                    'BAY
                    If Common.Windows(0).ParentWindowset.Name.Contains("Bow") = False Then
                        ' For a non-90 angle, W2 comes from a right triangle. The hypotenuse is
                        ' the first window's width plus 1 (1.46875 at 45), and the other leg is D2
                        ' - D1. Width 36, D2 - D1 = 12: sqrt(37² - 12²) = 35, so W2 = 35.75.
                        If sAngleOfDeflection <> "90" Then
                            Dim sSQR1 As Single
                            sSQR1 = 1
                            If sAngleOfDeflection = "45" Then
                                sSQR1 = 1.46875
                            End If
                            Dim sSQR2 As Single
                            Dim sSQRLen1 As Single
                            Dim sSQRLen2 As Single
                            sSQR2 = sDim_D2 - sDim_D1
                            sSQRLen2 = Common.Windows(0).Width + sSQR1
                            sSQRLen1 = CSng(Math.Sqrt((sSQRLen2 ^ 2) - (sSQR2 ^ 2)))

                            'Dim_W2
                            sDim_W2 = GeneralMath.Round(CSng(sSQRLen1 + sDim_W1), 0.0625)
                        ElseIf sAngleOfDeflection = "90" Then
                            ' At 90 degrees W2 is half the frame and W3 the full frame. W4 and W5
                            ' stay 0 and are not emitted.
                            sDim_W2 = sFrameWidth / 2
                        End If

                        'Dim_W3
                        If sAngleOfDeflection <> "90" Then
                            ' Non-90 bay widths: W3 is half the frame, W4 the frame less W2, and
                            ' W5 the full frame. A 72 frame with W2 = 35.75 gives 36, 36.25 and
                            ' 72.
                            sDim_W3 = sFrameWidth / 2
                        ElseIf sAngleOfDeflection = "90" Then
                            sDim_W3 = sFrameWidth
                        End If


                        'Dim_W4
                        If sAngleOfDeflection <> "90" Then
                            sDim_W4 = sFrameWidth - sDim_W2
                        End If

                        'Dim_W5
                        If sAngleOfDeflection <> "90" Then
                            sDim_W5 = sFrameWidth
                        End If

                        'BOW
                    ElseIf Common.Windows(0).ParentWindowset.Name.Contains("Bow") Then
                        If nWindowCount = 3 Then
                            ' Three-window bow, frame 60: W5 = 60.0625 and W3 = 30. The offset is
                            ' (60.0625 - 0.9375) / 6 ≈ 9.854, giving W2 ≈ 20.146, W4 ≈ 39.854 and
                            ' F1 ≈ 9.854.
                            sDim_W5 = CSng(sFrameWidth + 1 / 16)
                            sDim_W3 = sFrameWidth / 2
                            sDim_W2 = CSng(sDim_W3 - (sDim_W5 - 15 / 16) / 6)
                            sDim_W4 = CSng(sDim_W3 + (sDim_W5 - 15 / 16) / 6)
                            sDim_F1 = CSng(sDim_W3 - sDim_W2)

                        ElseIf nWindowCount = 4 Then
                            ' Four-window bow, frame 60: W3 = 30, W2 = 15, W4 = 45, W5 = 60.
                            sDim_W3 = sFrameWidth / 2
                            sDim_W2 = sDim_W3 / 2
                            sDim_W4 = sDim_W3 + sDim_W2
                            sDim_W5 = sFrameWidth

                        ElseIf nWindowCount = 5 Then
                            ' Five-window bow, frame 51.0625: W7 = 51, W4 = 25.5, W2 = (51 - 1) /
                            ' 5 = 10, W3 = 20.25, W5 = 30.75, W6 = 41.
                            sDim_W4 = CSng((sFrameWidth - 1 / 16) / 2)
                            sDim_W7 = CSng(sFrameWidth - 1 / 16)
                            sDim_W2 = (sDim_W7 - 1) / 5
                            sDim_W3 = CSng(sDim_W2 * 2 + 1 / 4)
                            sDim_W5 = CSng(sDim_W2 + sDim_W3 + 1 / 2)
                            sDim_W6 = CSng(sDim_W2 + sDim_W5 + 1 / 4)

                        End If
                    End If


                    'Dim_F1 
                    If Not (Common.Windows(0).ParentWindowset.Name.Contains("Bow") And nWindowCount > 3) Then
                        If sAngleOfDeflection <> "90" Then
                            sDim_F1 = sFrameWidth / 2 - sDim_W2
                        ElseIf sAngleOfDeflection = "90" Then
                            sDim_F1 = sFrameWidth / 2 - sDim_W1
                        End If
                    End If

                    'Round all values
                    'Dim_D1
                    If sDim_D1 <> 0 Then
                        ' Each non-zero dimension is rounded down with a 0.0625 step only after
                        ' all derivations, so intermediate maths keeps full precision. D2 and W2
                        ' also passed through the default-direction Round earlier.
                        sDim_D1 = GeneralMath.Round(sDim_D1, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_D2
                    If sDim_D2 <> 0 Then
                        sDim_D2 = GeneralMath.Round(sDim_D2, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_D3
                    If sDim_D3 <> 0 Then
                        sDim_D3 = GeneralMath.Round(sDim_D3, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W1
                    If sDim_W1 <> 0 Then
                        sDim_W1 = GeneralMath.Round(sDim_W1, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W2
                    If sDim_W2 <> 0 Then
                        sDim_W2 = GeneralMath.Round(sDim_W2, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W3
                    If sDim_W3 <> 0 Then
                        sDim_W3 = GeneralMath.Round(sDim_W3, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W4
                    If sDim_W4 <> 0 Then
                        sDim_W4 = GeneralMath.Round(sDim_W4, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W5
                    If sDim_W5 <> 0 Then
                        sDim_W5 = GeneralMath.Round(sDim_W5, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W6 
                    If sDim_W6 <> 0 Then
                        sDim_W6 = GeneralMath.Round(sDim_W6, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    'Dim_W7
                    If sDim_W7 <> 0 Then
                        sDim_W7 = GeneralMath.Round(sDim_W7, 0.0625, GeneralMath.RoundDirection.Down)
                    End If


                    'Dim_F1
                    If sDim_F1 <> 0 Then
                        sDim_F1 = GeneralMath.Round(sDim_F1, 0.0625, GeneralMath.RoundDirection.Down)
                    End If

                    ' The part gets only the non-zero dimensions, as fractional instructions, in
                    ' the same order the parent receives them below.
                    If sDim_D1 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_D1", sDim_D1)
                    End If
                    If sDim_D2 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_D2", sDim_D2)
                    End If
                    If sDim_D3 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_D3", sDim_D3)
                    End If
                    If sDim_W1 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W1", sDim_W1)
                    End If
                    If sDim_W2 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W2", sDim_W2)
                    End If
                    If sDim_W3 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W3", sDim_W3)
                    End If
                    If sDim_W4 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W4", sDim_W4)
                    End If
                    If sDim_W5 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W5", sDim_W5)
                    End If
                    If sDim_W6 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W6", sDim_W6)
                    End If
                    If sDim_W7 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_W7", sDim_W7)
                    End If

                    If sDim_F1 <> 0 Then
                        AddNewFractionalPartInstruction(oPart, "Dim_F1", sDim_F1)
                    End If

                    ' Stops after the first head-and-seat-board part, so later matching parts are
                    ' ignored.
                    Exit For
                End If
            End If

        Next

        ' The dimensions are copied to the first top-level BOM named "Parent Window Assembly
        ' Instructions". If no board part was found, all values are 0 and nothing is added.
        For Each oParentAssembly As MultilevelBom In Common.MultiLevelBOM
            If oParentAssembly.Name = "Parent Window Assembly Instructions" Then

                If sDim_D1 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_D1", sDim_D1)
                End If
                If sDim_D2 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_D2", sDim_D2)
                End If

                If sDim_D3 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_D3", sDim_D3)
                End If

                If sDim_W1 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W1", sDim_W1)
                End If

                If sDim_W2 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W2", sDim_W2)
                End If

                If sDim_W3 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W3", sDim_W3)
                End If

                If sDim_W4 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W4", sDim_W4)
                End If

                If sDim_W5 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W5", sDim_W5)
                End If

                If sDim_W6 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W6", sDim_W6)
                End If

                If sDim_W7 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_W7", sDim_W7)
                End If

                If sDim_F1 <> 0 Then
                    AddNewFractionalAssemblyInstruction(oParentAssembly, "Dim_F1", sDim_F1)
                End If
                Exit For
            End If
        Next

    End Sub

#End Region

#Region "AddRebateDimensionInstructions_4500Series"

    ''' <summary>
    ''' Fetches the rebate width and height through CustomValue for the window. It records them in
    ''' inches through the helper, and in millimetres as instructions built and added directly to
    ''' the assembly.
    ''' </summary>
    Private Sub AddRebateDimensionInstructions_4500Series(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim oInstruction As MultilevelBomInstruction
        Dim oMetricInstruction As MultilevelBomInstruction
        Dim sRebateWidth As Single
        Dim sRebateHeight As Single

        sRebateWidth = CustomValue("ReturnRebateWidth", oWindow.ParentCommon, oWindow)
        sRebateHeight = CustomValue("ReturnRebateHeight", oWindow.ParentCommon, oWindow)

        AddNewAssemblyInstruction(oAssembly, "Rebate Width", sRebateWidth)
        AddNewAssemblyInstruction(oAssembly, "Rebate Height", sRebateHeight)

        Dim nNumRebateWidth_Metric As Single
        Dim nNumRebateHeight_Metric As Single

        ' Millimetres are inches times 25.4, rounded up with a step of 1. A rebate width of 20.5
        ' gives 520.7 before rounding up.
        nNumRebateWidth_Metric = GeneralMath.Round(sRebateWidth * 25.4, 1, GeneralMath.RoundDirection.Up)
        nNumRebateHeight_Metric = GeneralMath.Round(sRebateHeight * 25.4, 1, GeneralMath.RoundDirection.Up)

        ' These metric instructions bypass AddNewAssemblyInstruction and go straight into the
        ' assembly's Instructions collection.
        oMetricInstruction = New MultilevelBomInstruction("Rebate Width (Millimeters)", nNumRebateWidth_Metric)
        oAssembly.Instructions.Add(oMetricInstruction)
        oInstruction = New MultilevelBomInstruction("Rebate Height (Millimeters)", nNumRebateHeight_Metric)
        oAssembly.Instructions.Add(oInstruction)

    End Sub

#End Region

End Class
