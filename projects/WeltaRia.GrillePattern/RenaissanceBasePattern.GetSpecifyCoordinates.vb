' Builds the centerline positions of custom-specified grille bars for one glass. It fills
' BarXCoords for vertical bars and BarYCoords for horizontal bars from the glass's question
' answers. It may first switch the joinery info to a true daylight opening with zero offsets. It
' then measures the daylight opening and bar counts through the library helpers and converts each
' answer by the chosen specify type: offsets from the unit or glass edge, running distances
' between bars, clear daylight gaps, or symmetric hub spans about the window center. An axis with
' no "Changed" flag set comes back as Nothing, and both arrays are sorted before the saved joinery
' values are written back.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.GlassLibrary.GlassModules
Imports WeltaRia.Library.Enumerations
Imports WeltaRia.Profile
Imports WeltaRia.Library

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Both arrays are re-dimensioned here, so any contents the caller passes in are discarded.
    ''' Entries that no specify-type case reaches stay at zero.
    ''' </summary>
    Public Overridable Sub GetSpecifyCoordinates(ByVal oGlass As Glass, ByRef BarXCoords() As Single, ByRef BarYCoords() As Single)
        Dim StartofDOHeight As Single
        Dim StartofDOWidth As Single
        Dim TotalDOHeight As Single
        Dim TotalDOWidth As Single
        Dim BarThickness As Single
        Dim AddedBarsThickness As Single
        Dim NumVisBarsHorizontal As Integer
        Dim NumVisBarsVertical As Integer
        Dim NumDOBarsHorizontal As Integer
        Dim NumDOBarsVertical As Integer
        Dim SpecifyType As String
        Dim i As Integer
        Dim SpecifyDirection As String
        Dim q1 As Question
        Dim SpecifyTypeDefault As String
        Dim NumberOfSpokes As Integer
        Dim NumberOfRadialBars As Single
        Dim JoineryInfo As JoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)
        ' The original start point and the four offsets are copied before any override, so the
        ' restore block at the end can put them back.
        Dim TrueDLO As BasePatternLibrary.DivisionStartPointEnum = JoineryInfo.DivisionStartPoint
        Dim LSHead As Single = JoineryInfo.LightSpeed_HeadOffset
        Dim LSLeft As Single = JoineryInfo.LightSpeed_LeftOffset
        Dim LSSill As Single = JoineryInfo.LightSpeed_SillOffset
        Dim LSRight As Single = JoineryInfo.LightSpeed_RightOffset
        Dim bNeedToSwitchToTrueDLO As Boolean = False

        ' For some custom-specify DLO types, the measurements below must be taken from the true
        ' daylight opening. So the start point is forced to DaylightOpening and every LightSpeed
        ' offset is zeroed for the duration of this method.
        If Me.ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, JoineryInfo) Then
            JoineryInfo.DivisionStartPoint = DivisionStartPointEnum.DaylightOpening
            JoineryInfo.LightSpeed_HeadOffset = 0
            JoineryInfo.LightSpeed_LeftOffset = 0
            JoineryInfo.LightSpeed_SillOffset = 0
            JoineryInfo.LightSpeed_RightOffset = 0
            bNeedToSwitchToTrueDLO = True
        End If

        ' The daylight-opening start and extent used by the "Daylight Opening" cases and by the
        ' top-to-bottom mirroring come only from these two calls, so they must run after the
        ' override above.
        Me.GetDOWidth(oGlass, Me.window, StartofDOWidth, TotalDOWidth, JoineryInfo)
        Me.GetDOHeight(oGlass, Me.window, StartofDOHeight, TotalDOHeight, JoineryInfo)
        ' The visible bar counts set how many "Changed" flags are checked for each axis.
        GetCSNumVis(oGlass, NumVisBarsVertical, NumVisBarsHorizontal, JoineryInfo, False)
        Try
            ' If reading either question throws, NumberOfRadialBars falls back to 1. That fallback
            ' is later used for radial bar spacing when the window type matches none of the radial
            ' cases.
            NumberOfSpokes = CInt(oGlass.Questions("Number of Spokes").CurrentFloatValue)
            NumberOfRadialBars = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue
        Catch
            NumberOfRadialBars = 1
        End Try
        ' The daylight-opening bar counts size the output arrays: a count of N gives N-1 slots,
        ' which run from index 0 to N-2.
        GetCSNumDOs(oGlass, NumDOBarsVertical, NumDOBarsHorizontal, JoineryInfo)
        ' The count is clamped to at least 2 so BarYCoords always gets at least one slot (upper
        ' bound 0).
        If NumDOBarsHorizontal < 2 Then NumDOBarsHorizontal = 2
        ' When NumDOBarsVertical is 1, this gives an empty array with UBound -1, and the UBound
        ' check further down then skips the X block.
        ReDim BarXCoords(NumDOBarsVertical - 2)
        ReDim BarYCoords(NumDOBarsHorizontal - 2)
        BarThickness = Grilleapp.BarThickness
        ' SpecifyTypeDefault keeps the main custom type, which drives the vertical bars.
        ' SpecifyType may be replaced below and drives the horizontal bars.
        SpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
        SpecifyTypeDefault = SpecifyType
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            SpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
            SpecifyTypeDefault = SpecifyType
            ' With a "Specify" division type, a visible "Lower Rectangle Specify Type" question
            ' overrides the type used for horizontal bars only.
            q1 = oGlass.Questions("Lower Rectangle Specify Type")
            If Not IsNothing(q1) Then
                If q1.Visible Then SpecifyType = q1.CurrentAnswer.StringValue
            End If

        End If
        If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
            SpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
        Else
            '# WC-808
            SpecifyDirection = "Left to Right, Bottom to Top"
            ' With no direction question, "Left to Right, Bottom to Top" is assumed. The exception
            ' is the daylight-opening type whose name states Top to Bottom, which is mirrored
            ' below.
            If SpecifyTypeDefault = "Daylight Opening (Left to Right, Top to Bottom)" Then
                SpecifyDirection = "Left to Right, Top to Bottom"
            End If
        End If

        If Not BarYCoords Is Nothing Then
            If UBound(BarYCoords) >= 0 Then
                Dim VerticalBarChanged As Boolean = False
                ' The loop runs inclusively to NumVisBarsHorizontal, so it reads one more flag
                ' than there are visible bars. Any single "TRUE" answer, in any letter case,
                ' switches the axis to custom positions.
                For i = 0 To NumVisBarsHorizontal
                    If UCase(oGlass.Questions("Horizontal Changed " & i + 1).CurrentStringValue) = "TRUE" Then
                        VerticalBarChanged = True
                    End If
                Next

                ' With no flag set, the array is dropped to Nothing, so the sort at the end skips
                ' it.
                If VerticalBarChanged = False Then
                    BarYCoords = Nothing
                Else
                    Select Case SpecifyType
                        ' Each answer is an absolute centerline offset from the unit's bottom edge
                        ' (window.StartY).
                        Case "CL Coordinates from OS Unit"
                            For i = 0 To UBound(BarYCoords)
                                BarYCoords(i) = oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + window.StartY
                            Next
                        ' Each answer is an absolute offset from the glass's own StartY instead of
                        ' the unit's.
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For i = 0 To UBound(BarYCoords)
                                BarYCoords(i) = oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + oGlass.StartY
                            Next
                        ' In the Continuous variants, only the first answer is measured from the
                        ' edge. Each later answer is the distance from the previous bar's
                        ' centerline, so positions accumulate.
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BarYCoords(0) = oGlass.StartY + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarYCoords(0) = window.StartY + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                            ' Daylight answers are clear gaps between bar edges, so half a bar
                            ' thickness is added on each side of every gap. Example: start 10,
                            ' thickness 0.75, gaps 12 and 12 give 22.375, then 22.375 + 0.375 + 12
                            ' + 0.375 = 35.125.
                            BarYCoords(0) = StartofDOHeight + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue + BarThickness / 2
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + BarThickness / 2 + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + BarThickness / 2
                            Next i
                    End Select

                    ' Top-to-bottom answers are mirrored inside the reference span: new = start +
                    ' height - (y - start). Example: unit StartY 0 and Height 60 turn 20 into 40.
                    ' The mirroring reverses the order of the bars, which the sort below undoes.
                    If InStr(SpecifyDirection, "Top to Bottom") > 0 Then
                        For i = 0 To UBound(BarYCoords)
                            ' Entries still at zero were never filled and are left unmirrored.
                            If BarYCoords(i) > 0 Then
                                ' "OS Unit" is tested first, so the unit-based types never fall
                                ' through to the glass test. Glass types contain "Glass", and
                                ' daylight types are matched last.
                                If InStr(SpecifyType, "OS Unit") > 0 Then
                                    BarYCoords(i) = window.StartY + window.Height - (BarYCoords(i) - window.StartY)
                                ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                    BarYCoords(i) = (oGlass.StartY + oGlass.Height) - (BarYCoords(i) - oGlass.StartY)
                                ElseIf InStr(SpecifyType, "Daylight Opening") > 0 Then
                                    BarYCoords(i) = StartofDOHeight + TotalDOHeight - (BarYCoords(i) - StartofDOHeight)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If Not BarXCoords Is Nothing Then
            If UBound(BarXCoords) >= 0 Then
                Dim VerticalBarChanged As Boolean = False
                For i = 0 To NumVisBarsVertical
                    If UCase(oGlass.Questions("Vertical Changed " & i + 1).CurrentStringValue) = "TRUE" Then
                        VerticalBarChanged = True
                    End If
                Next

                If VerticalBarChanged = False Then
                    BarXCoords = Nothing
                Else
                    ' Vertical bars always use the main type, never the lower-rectangle override,
                    ' and their answers are never mirrored.
                    Select Case SpecifyTypeDefault
                        Case "CL Coordinates from OS Unit"
                            ' The two non-continuous cases fill indices 0 to NumVisBarsVertical -
                            ' 2, which is based on the visible count rather than on
                            ' UBound(BarXCoords).
                            For i = 0 To NumVisBarsVertical - 2
                                BarXCoords(i) = oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + window.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For i = 0 To NumVisBarsVertical - 2
                                BarXCoords(i) = oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + oGlass.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BarXCoords(0) = oGlass.StartX + oGlass.Questions("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarXCoords(0) = window.StartX + oGlass.Questions("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                            BarXCoords(0) = StartofDOWidth + oGlass.Questions("Vertical Specify 1").CurrentFloatValue + BarThickness / 2
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + BarThickness / 2 + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + BarThickness / 2
                            Next i
                        ' Hub answers are spans centered on the window. Each answer fills a
                        ' mirrored pair of slots, index i-1 from the left and UBound-(i-1) from
                        ' the right.
                        Case "Hub(s) Width", "Outside to Outside"
                            ' At least two slots are needed to hold a left and right pair,
                            ' otherwise the case does nothing.
                            If UBound(BarXCoords) >= 1 Then
                                AddedBarsThickness = 0
                                ' Outside to Outside spans include one full bar thickness (half on
                                ' each side), which is subtracted to get a
                                ' centerline-to-centerline span.
                                If SpecifyTypeDefault = "Outside to Outside" Then AddedBarsThickness = BarThickness
                                Dim bUseRadialBars As Boolean = False
                                ' The shape that is tested is the glass's own shape. Radius shapes
                                ' take their pair count from the "Number Of Radius Bars" answer,
                                ' and the two header shapes compute it further down.
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.TrapezoidWithRadius, WindowTypes.RadiusWHeader, WindowTypes.SpecialWithRadius4, WindowTypes.Octagon, WindowTypes.RadiusRectangle
                                        '                            ***** we are assuming that there are radius bars on the both the sides of radial bars and that
                                        '                            the number of total radial bars are even in number *****
                                        For i = 1 To oGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                                            ' The left bar sits half the span left of center and
                                            ' the right bar half the span right of it, both then
                                            ' made relative to window.StartX. Example: Width 40,
                                            ' answer 10.75, thickness 0.75 give 15 and 25.
                                            BarXCoords(i - 1) = (window.StartX + (window.Width / 2)) - ((oGlass.Questions("Vertical Specify " & (i)).CurrentFloatValue - AddedBarsThickness) / 2)
                                            BarXCoords(i - 1) -= window.StartX
                                            BarXCoords(UBound(BarXCoords) - (i - 1)) = (window.StartX + (window.Width / 2)) + ((oGlass.Questions("Vertical Specify " & (i)).CurrentFloatValue - AddedBarsThickness) / 2)
                                            BarXCoords(UBound(BarXCoords) - (i - 1)) -= window.StartX
                                        Next
                                    Case WindowTypes.TriangleWithHeader
                                        '                            ***** we are assuming that there is only on radial bars on the both the sides of window *****
                                        bUseRadialBars = True
                                    Case WindowTypes.TrapezoidWithHeader
                                        '                            ***** we are assuming that there is only on radial bars on the both the sides of window *****
                                        bUseRadialBars = True
                                End Select

                                If bUseRadialBars Then
                                    Select Case window.WindowType
                                        Case WindowTypes.TrapezoidWithRadius, WindowTypes.RadiusWHeader, WindowTypes.TriangleWithHeader, WindowTypes.TrapezoidWithHeader, WindowTypes.SpecialWithRadius4, WindowTypes.Octagon, WindowTypes.RadiusRectangle, WindowTypes.SpecialWithHeader2, WindowTypes.SpecialWithHeader3
                                            ' Pair count from the daylight count N: if N-1 is odd,
                                            ' (N-2)/2, otherwise (N-1)/2. Example: N=6 gives 2,
                                            ' and N=5 also gives 2. HalfRound uses N-1, and other
                                            ' window types keep the value read earlier.
                                            If (NumDOBarsVertical - 1) Mod 2 = 1 Then
                                                NumberOfRadialBars = CInt((NumDOBarsVertical - 2) / 2)
                                            Else
                                                NumberOfRadialBars = CInt((NumDOBarsVertical - 1) / 2)
                                            End If
                                        Case WindowTypes.HalfRound
                                            NumberOfRadialBars = NumDOBarsVertical - 1
                                    End Select

                                    ' The pairs are placed the same way as for the radius shapes
                                    ' above, but with the computed count.
                                    For i = 1 To NumberOfRadialBars
                                        BarXCoords(i - 1) = (window.StartX + (window.Width / 2)) - ((oGlass.Questions("Vertical Specify " & (i)).CurrentFloatValue - AddedBarsThickness) / 2)
                                        BarXCoords(i - 1) -= window.StartX
                                        BarXCoords(UBound(BarXCoords) - (i - 1)) = (window.StartX + (window.Width / 2)) + ((oGlass.Questions("Vertical Specify " & (i)).CurrentFloatValue - AddedBarsThickness) / 2)
                                        BarXCoords(UBound(BarXCoords) - (i - 1)) -= window.StartX
                                    Next i

                                    ' Any slot from index 1 up that is still zero or negative is
                                    ' put at the window's horizontal center. Index 0 is never
                                    ' checked.
                                    For i = 1 To UBound(BarXCoords)
                                        If BarXCoords(i) <= 0 Then
                                            BarXCoords(i) = window.Width / 2
                                        End If
                                    Next
                                End If

                            End If
                    End Select
                End If

            End If
        End If

        If Not BarXCoords Is Nothing Then
            ' The arrays are sorted ascending because hub pairs fill from both ends and mirrored Y
            ' values come out reversed.
            Array.Sort(BarXCoords)
        End If
        If Not BarYCoords Is Nothing Then
            Array.Sort(BarYCoords)
        End If

        ' restore values if needed for special DLO types
        If bNeedToSwitchToTrueDLO Then
            ' The saved start point and offsets are put back, so the override applies only while
            ' this method measures the opening.
            JoineryInfo.DivisionStartPoint = TrueDLO
            JoineryInfo.LightSpeed_HeadOffset = LSHead
            JoineryInfo.LightSpeed_LeftOffset = LSLeft
            JoineryInfo.LightSpeed_SillOffset = LSSill
            JoineryInfo.LightSpeed_RightOffset = LSRight
        End If

    End Sub

End Class
