' Adds shared checks on a window's configured answers and placement to CSSharedFunctions, plus one
' size-limit calculation. The Boolean checks read answers through GetQuestionCurrentBackEndValue
' using a section name and a question name. They return True when any listed answer matches, and
' False for a Nothing window. The tempering check climbs to the top-level window, gathers every
' window in its group, and compares the window's extents with each door's. GetMaxTestReportSize
' gets size ranges from a library call, writes exceeded flags onto each range, and returns one
' figure chosen by a string key.
Imports System.Collections.ObjectModel
Imports PK2
Imports PK3
Imports System.Math
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.Currency_Functions
Imports System.IO
Imports ZALDETIA.VSADAQLib.DAQSQLFunctions
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports ZALDETIA.PriceShared
Imports ZALDETIA.VSADAQLib
Imports ZALDETIA.ProgressForm
Imports WeltaRia.PKLibrary.NewWindowFunctions
Imports WeltaRia.PKLibrary.Constants
Imports WeltaRia.PKLibrary.XMLFunctions
Imports WeltaRia.PKLibrary.CoatingFunctions
Imports WeltaRia.PKLibrary.MergeWindows
Imports WeltaRia.PKLibrary.PricingInterface.Factory
Imports WeltaRia.PKLibrary.PricingInterface.PriceCalculationInterface
Imports WeltaRia.PKLibrary.ZALDETIASecurity
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Web

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <remarks>
    ''' Identical to existing function except object type of oWindow changed from 
    ''' PK1.Window2 to Window so it can access all properties not just those
    ''' from the old PK1 class
    ''' Existing Function in Functions.vb file
    ''' </remarks>
    Public Shared Function CC_IsCopperUnit(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            ' Or is not short-circuiting, so all five lookups run even after one matches. Frame,
            ' sash and bar finishes must equal "Solid Copper", while screen color and mesh type
            ' must equal "Copper", so "Copper" on a frame finish does not count.
            Return (GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish") = "Solid Copper" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish") = "Solid Copper" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish") = "Solid Copper" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color") = "Copper" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type") = "Copper")
        Else
            ' A Nothing window counts as not copper, and no lookup is made.
            Return False
        End If
    End Function

    ''' <remarks>
    ''' Determines if tempered glass is needed in the unit based on it's placement in the 
    ''' project. If there is a door with the top in the bottom 18" of the new window, or
    ''' if there is a door with the top below the bottom of the new window, then any door
    ''' that is either ON the same wall or within (24") of the new window must be tempered.
    ''' </remarks>
    Public Shared Function CC_IsTemperedNeededDueToWindowPlacement(ByVal oWindow As Window) As Boolean
        ' A Nothing window, and every failed precondition below, falls through to the final Return
        ' False.
        If oWindow IsNot Nothing Then
            'Get parent Window entity
            Dim oParentWindow As Window = oWindow
            ' Walk up ParentWindow links to the outermost window, so a nested sub-unit is judged
            ' by the coordinates and size of the top-level opening that contains it.
            Do While oParentWindow.ParentWindow IsNot Nothing 'i.e. Not top level window
                oParentWindow = oParentWindow.ParentWindow
            Loop

            ' An outermost window with zero or negative width or height is never tempered by
            ' placement.
            If oParentWindow.Width > 0 AndAlso oParentWindow.Height > 0 Then
                If oParentWindow.ParentCommon IsNot Nothing Then
                    ' When the outermost window is itself a door, this placement rule does not
                    ' apply, so the result is False.
                    If Not CC_IsDoor(oParentWindow) Then
                        ' The window must belong to a windowset that belongs to a window group.
                        ' Without both links there is nothing to compare against.
                        If oParentWindow.ParentWindowset IsNot Nothing Then
                            If oParentWindow.ParentWindowset.ParentWindowGroup IsNot Nothing Then
                                'Get group
                                Dim oGroup As AWindowGroup = oParentWindow.ParentWindowset.ParentWindowGroup
                                'Build one "windows" collection the entire group
                                Dim oListOfWindows As WindowList = New WindowList()
                                ' Flatten every window of every windowset in the group into one
                                ' list. This includes oParentWindow itself, which the reference
                                ' check below skips.
                                For Each oWindowSet As AWindowset In oGroup.WindowSets
                                    For Each oWindow2 As Window In oWindowSet.Windows
                                        oListOfWindows.Add(oWindow2)
                                    Next
                                Next
                                'Walk through windows, compare to new window
                                For Each oMyWindow As AWindow In oListOfWindows
                                    ' IsNot compares references, so only the window's own object
                                    ' is excluded. Other windows with identical dimensions are
                                    ' still examined.
                                    If oMyWindow IsNot oParentWindow Then
                                        ' Units without a positive size, or without ParentCommon,
                                        ' are ignored as possible doors.
                                        If oMyWindow.Width > 0 AndAlso oMyWindow.Height > 0 Then
                                            If oMyWindow.ParentCommon IsNot Nothing Then
                                                'Found a door in the group
                                                'Note: oParentWindow.StartX <= oMyWindow.EndX AndAlso oParentWindow.EndX >= oMyWindow.StartX 
                                                'would handle door stacked one on top of another and large openning on top of a door, but this 
                                                'seems like a very unusual configruation to handle
                                                If CC_IsDoor(oMyWindow) Then
                                                    ' The vertical test passes whenever the window's
                                                    ' StartY is at most 18 more than the door's StartY,
                                                    ' with no horizontal check. For example, door StartY
                                                    ' 0 and window StartY 12 gives 12 <= 18, so True.
                                                    ' Any window starting at or below the door's StartY
                                                    ' also passes. Otherwise the ElseIf needs the two
                                                    ' vertical ranges to overlap strictly before the
                                                    ' side distances are checked.
                                                    If oParentWindow.StartY <= (oMyWindow.StartY + 18) Then
                                                        'This door is in the bottom 18" of the group, new window needs to be tempered
                                                        Return True
                                                    ElseIf oParentWindow.StartY < oMyWindow.EndY And oParentWindow.EndY > oMyWindow.StartY Then
                                                        'The door is to the side of the opening. The pocket is ON or within oneself of the door
                                                        If oParentWindow.EndX <= oMyWindow.StartX Then
                                                            ' The window lies wholly left of the door, and the
                                                            ' gap from its right edge to the door's left edge is
                                                            ' at most 24. For example, EndX 30 and door StartX
                                                            ' 50 give a gap of 20, so True. A door StartX of 60
                                                            ' gives 30, and the loop moves on. A window that
                                                            ' overlaps the door horizontally matches neither
                                                            ' side branch.
                                                            If oMyWindow.StartX - oParentWindow.EndX <= 24 Then
                                                                'In this configration of a pocket window to the left of a door, tempering is reuqired on the opening if part or all of the 
                                                                'opening is within 24" of the door measured from the right of the pocket opening to the left of the door
                                                                Return True
                                                            End If
                                                        ElseIf oParentWindow.StartX >= oMyWindow.EndX Then
                                                            ' This mirrors the left-side test. For example,
                                                            ' window StartX 100 and door EndX 80 give a gap of
                                                            ' 20 (<= 24), so True.
                                                            If oParentWindow.StartX - oMyWindow.EndX <= 24 Then
                                                                'In this configration of a pocket window to the right of a door, tempering is reuqired on the opening if part or all of the 
                                                                'opening is within 24" of the door measured from the left of the pocket opening to the right of the door
                                                                Return True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached when no door in the group met the 18 or 24 rules, or when any precondition above
        ' failed.
        Return False
    End Function

    ''' <remarks>
    ''' Identical to existing function except this file espectd AVSACommon
    ''' and PK1.Common expected in other file. The two functions are overloads
    ''' of the same function name and must have unique signature.
    ''' Existing Function in Functions.vb file
    ''' </remarks>
    Public Shared Function GetMaxTestReportSize(ByVal Common As AVSACommon, ByVal SourceWindow As AWindow, ByVal strReturn As String) As Single
        ' These flags are declared outside the loop. The width and height flags are cleared
        ' at the start of each size range, so each range is judged on its own.
        Dim blnWidthExceeded As Boolean = False
        ' Set by the glass-height check only for double- and single-hung units. It is never
        ' cleared inside the loop, so once set it stays True for all later ranges.
        Dim blnHeightExceeded As Boolean = False
        Dim blnSizeExceeded As Boolean = False
        'SOME INVERTED TESTING GOING ON HERE
        Dim strGroupType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")

        ' Holds each range's limits after rounding. The range width is stored in fltLengthOne.
        Dim fltLengthOne As Single = 0
        Dim fltHeightOne As Single = 0
        ' Initialised once outside the loop. A hung unit whose series matches no branch keeps the
        ' previous range's value (0 on the first range). Non-hung units leave it at 0.
        Dim fltSofitDiff As Single = 0
        ' The unit's own width and height, rounded the same way as the range limits so both sides
        ' of each comparison are treated alike.
        Dim fltHHGWidth As Single = 0
        Dim fltHHGHeight As Single = 0
        Dim sngMaxHeight As Single

        ' The size ranges come from this object. Its SizeRange entries get their WidthExceeded and
        ' HeightExceeded flags written by the loop.
        Dim oMaxRatingProperties As MaxRatingProperties = Nothing
        ' Ends up holding a copy of the last range the unit exceeded.
        Dim tSizeRange As SizeRange = Nothing
        ' Starts True and turns False as soon as any range fits on both axes. Nothing sets it back
        ' to True.
        Dim blnUsingTestSize As Boolean = True
        ' Computed once. Decides whether the range limits may also be compared with width and
        ' height swapped.
        Dim blnFlipDims As Boolean = CC_IsFlipDims(CType(SourceWindow, Window))
        ' The "best size" record. While fltBSWidth is 0 the first range is always taken (see the
        ' selection test below). When no ranges exist, all three keyed results are 0.
        Dim fltBSWidth As Single = 0
        Dim fltBSHeight As Single = 0
        Dim fltDHGSHDiff As Single = 0

        ' Runs the library class function numbered 225 by class name "CalcLimitations" and method
        ' "GetMaxTestReportSizes", passing the window, and casts the result. A Nothing result
        ' skips the whole loop.
        oMaxRatingProperties = CType(SourceWindow.LibraryObject.RunPKLibraryClassFunction(225, "CalcLimitations", "GetMaxTestReportSizes", New Object() {SourceWindow}), MaxRatingProperties)
        If oMaxRatingProperties IsNot Nothing Then
            For Each oSizeRange As SizeRange In oMaxRatingProperties.SizeRangeCombinations
                ' Clear the per-range flags so each range is judged without carrying over a
                ' previous range's result.
                blnWidthExceeded = False
                blnHeightExceeded = False
                fltLengthOne = oSizeRange.Width
                fltHeightOne = oSizeRange.Height
                ' Both limits pass through MathHelpers.Round with 0.015625 (1/64). The unit
                ' dimensions below get the same step.
                fltLengthOne = MathHelpers.Round(fltLengthOne, 0.015625) : fltHeightOne = MathHelpers.Round(fltHeightOne, 0.015625)
                fltHHGWidth = MathHelpers.Round(SourceWindow.Width, 0.015625)
                fltHHGHeight = MathHelpers.Round(SourceWindow.Height, 0.015625)

                ' These unit-type and series flags depend only on the window, yet they are
                ' evaluated again on every range.
                Dim blnDoubleHung As Boolean = CC_IsDoubleHung(CType(SourceWindow, Window))
                Dim blnSingleHung As Boolean = CC_IsSingleHung(CType(SourceWindow, Window))
                Dim blnLatitude As Boolean = CC_IsLatitude(CType(SourceWindow, Window))
                Dim blnWindquest As Boolean = CC_IsWindquest(CType(SourceWindow, Window))
                Dim blnForgent As Boolean = CC_IsForgent(CType(SourceWindow, Window))
                Dim blnForgent2 As Boolean = CC_IsForgent2_0(CType(SourceWindow, Window))
                Dim SeriesType As String

                ' Only double- and single-hung units get a half-height figure: (range height -
                ' series deduction) / 2. Its result later becomes the "DHGSH" return value.
                If (blnDoubleHung Or blnSingleHung) Then
                    SeriesType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                    If blnLatitude Then
                        If blnDoubleHung Then
                            If SeriesType = "Replacement : 3 1/4"" Frame" Then
                                ' For example, range height 60 with the replacement frame gives
                                ' (60 - 5.4375) / 2 = 27.28125. Other double-hung models use 5,
                                ' giving 27.5.
                                fltSofitDiff = CSng(fltHeightOne - 5.4375) / 2
                            Else
                                fltSofitDiff = CSng(fltHeightOne - 5) / 2
                            End If
                        Else
                            ' Single-hung units in the first branch always deduct 5, whatever the
                            ' model.
                            fltSofitDiff = CSng(fltHeightOne - 5) / 2
                        End If
                    ElseIf blnWindquest Then
                        If blnDoubleHung Then
                            ' The double-hung deduction is 5.375. The single-hung deduction is
                            ' 4.75, giving (60 - 4.75) / 2 = 27.625 for a 60 range.
                            fltSofitDiff = CSng(fltHeightOne - 5.375) / 2
                        Else
                            fltSofitDiff = CSng(fltHeightOne - 4.75) / 2
                        End If

                    ElseIf blnForgent Then
                        ' This check is only reached for units the Forgent test already matched.
                        ' It picks 6.84375 over 7.625.
                        If blnForgent2 Then
                            fltSofitDiff = CSng(fltHeightOne - 6.84375) / 2
                        Else
                            fltSofitDiff = CSng(fltHeightOne - 7.625) / 2
                        End If
                    Else
                        ' Model names must match these strings exactly. An unlisted model leaves
                        ' fltSofitDiff unchanged from the previous range.
                        If SeriesType = "Sterling" Or SeriesType = "XL Sterling" Or SeriesType = "Traditional" Or SeriesType = "Royal" Or SeriesType = "Elite" Then
                            fltSofitDiff = CSng(fltHeightOne - 8.4375) / 2
                        ElseIf SeriesType = "Majesta" Then
                            fltSofitDiff = CSng(fltHeightOne - 10.625) / 2
                        ElseIf SeriesType = "Magnum" Then
                            fltSofitDiff = CSng(fltHeightOne - 10.0625) / 2
                        ElseIf SeriesType = "Old World Classic" Then
                            fltSofitDiff = CSng(fltHeightOne - 10.046875) / 2
                        End If
                    End If
                    ' Only a positive figure is tested. Just the first two glass entries are
                    ' compared with it, and any further glass is not examined.
                    If fltSofitDiff > 0 Then
                        If SourceWindow.glass.Count > 0 Then
                            If SourceWindow.glass(0).Height > fltSofitDiff Then
                                blnSizeExceeded = True
                            End If
                            If SourceWindow.glass.Count > 1 Then
                                If SourceWindow.glass(1).Height > fltSofitDiff Then
                                    blnSizeExceeded = True
                                End If
                            End If
                        End If
                    End If

                End If

                ' In the unflipped case, unit width is compared with range width and unit height
                ' with range height. A limit of 0 means that axis is never exceeded.
                If Not blnFlipDims Then
                    If fltHHGWidth > fltLengthOne And fltLengthOne <> 0 Then
                        blnWidthExceeded = True
                    End If
                    If fltHHGHeight > fltHeightOne And fltHeightOne <> 0 Then
                        blnHeightExceeded = True
                    End If
                Else
                    ' In the flipped case, each unit dimension is compared against both limits so
                    ' that a rotated fit still counts as fitting.
                    Dim blnSwitchWidthFound As Boolean = False
                    Dim blnSwitchHeightFound As Boolean = False
                    Dim blnWidthFound As Boolean = False
                    Dim blnHeightFound As Boolean = False


                    ' The "Switch" flags test the unit as oriented. The other two test it rotated:
                    ' width against range height, and height against range width.
                    If fltHHGWidth > fltLengthOne And fltLengthOne <> 0 Then
                        blnSwitchWidthFound = True
                    End If
                    If fltHHGHeight > fltHeightOne And fltHeightOne <> 0 Then
                        blnSwitchHeightFound = True
                    End If
                    If fltHHGWidth > fltHeightOne And fltHeightOne <> 0 Then
                        blnWidthFound = True
                    End If
                    If fltHHGHeight > fltLengthOne And fltLengthOne <> 0 Then
                        blnHeightFound = True
                    End If
                    ' A single axis is flagged only when it is over both limits, that is, over the
                    ' larger of the two.
                    If blnWidthFound And blnSwitchWidthFound Then
                        blnWidthExceeded = True
                    End If
                    If blnHeightFound And blnSwitchHeightFound Then
                        blnHeightExceeded = True
                    End If
                    ' And binds tighter than Or, so this flags both axes whenever the unit fails
                    ' in both orientations. For example, range 36x60 with unit 50x40: 50 > 36 and
                    ' 40 > 36 fail as oriented and rotated, so both are flagged. Unit 50x30 only
                    ' trips 50 > 36, since it fits rotated, so neither is flagged.
                    If blnWidthFound And blnHeightFound Or blnSwitchHeightFound And blnSwitchWidthFound Or blnWidthFound And blnSwitchHeightFound Or blnSwitchWidthFound And blnHeightFound Then
                        blnWidthExceeded = True
                        blnHeightExceeded = True
                    End If

                End If
                ' The flags are stored on the range objects inside oMaxRatingProperties, so the
                ' library object keeps each range's result.
                oSizeRange.WidthExceeded = blnWidthExceeded
                oSizeRange.HeightExceeded = blnHeightExceeded
                ' Each exceeded range replaces tSizeRange, so after the loop it describes the last
                ' exceeded range.
                If blnWidthExceeded Or blnHeightExceeded Then
                    tSizeRange = New SizeRange(fltLengthOne, fltHeightOne)
                    tSizeRange.WidthExceeded = blnWidthExceeded : tSizeRange.HeightExceeded = blnHeightExceeded
                ElseIf Not blnWidthExceeded AndAlso Not blnHeightExceeded Then
                    blnUsingTestSize = False
                End If
                ' The first range is always taken. A later range replaces the best one if it is
                ' wider and the unit height is below the current best height. It also replaces it
                ' if it is not wider, still holds the unit width, and is taller. For example, best
                ' 36x60, then 48x50 with unit height 40 (< 60), so the best becomes 48x50.
                If (fltBSWidth = 0 Or (fltLengthOne > fltBSWidth And fltHHGHeight < fltBSHeight) Or (fltLengthOne <= fltBSWidth And fltHHGWidth <= fltLengthOne And fltHeightOne > fltBSHeight)) Then
                    fltBSWidth = fltLengthOne
                    fltBSHeight = fltHeightOne
                    ' The half-height figure is saved together with the best range it was computed
                    ' for.
                    fltDHGSHDiff = fltSofitDiff
                End If
            Next
        End If

        ' Old Routine
        If (blnUsingTestSize AndAlso tSizeRange IsNot Nothing) Then
            ' Only when no range fitted on both axes are the last exceeded range's dimensions
            ' reloaded.
            fltLengthOne = tSizeRange.width
            fltHeightOne = tSizeRange.Height
        End If

        'In case of flip Dims, it gets the record with the largest width
        If strReturn = "BSWidth" Then
            ' The return is chosen by exact, case-sensitive key: "BSWidth", "BSHeight" or "DHGSH".
            ' Any other key takes the final branch.
            Return fltBSWidth
        ElseIf strReturn = "BSHeight" Then
            Return fltBSHeight
        ElseIf strReturn = "DHGSH" Then
            Return fltDHGSHDiff
        Else
            Return sngMaxHeight
        End If

    End Function

    ''' <summary>
    ''' Or makes every lookup run. Most questions are in "Species-Finish-Color", but the last four
    ''' read component-part sections. The final one tests a bead profile rather than a color. Any
    ''' one "Undecided" answer makes the result True.
    ''' </summary>
    Public Shared Function CC_IsUndecidedSelected(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            Return (GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Pocket Filler Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Casing/Accessories Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Unit Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Sash Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Frame Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Casing/Accessories Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Divided Lite Bar Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Casing Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Aluminum Astragal Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Margin Cover Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Track Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Combination Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Vinyls Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Euro Hinge Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Grids In Airspace Bar Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Color") = "Undecided" _
                    Or GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Insert Bead Profile") = "Undecided")

        Else
            ' A Nothing window is treated as having nothing undecided.
            Return False
        End If
    End Function

    Public Shared Function CC_IsUndecidedSelected2(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            ' Tests only the Unit section's Panel Style answer, so callers can react to this
            ' question separately from the color checks.
            Return (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style") = "Undecided")
        Else
            Return False
        End If
    End Function

    Public Shared Function CC_IsUndecidedSelected3(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            ' Tests only the Unit section's Vintage answer, kept apart like the Panel Style check.
            Return (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage") = "Undecided")
        Else
            Return False
        End If
    End Function

    Public Shared Function CC_IsUndecidedSelected4(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            ' Each sub-unit that FindSubUnits returns for "Glass" is checked. The first
            ' "Undecided" thickness returns True, and no glass sub-units means False.
            For Each oGlass As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                If GetQuestionCurrentBackEndValue(oGlass, "Glass", "Custom Glass Type Thickness - need for bead sizing") = "Undecided" Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Shared Function CC_IsUndecidedSelected5(ByVal oWindow As Window) As Boolean
        'Built for WindowCalcs only
        If oWindow IsNot Nothing Then
            ' The window's own Performance Notes are checked first.
            If GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance Notes") = "Undecided" Then
                Return True
            End If
            If oWindow.ParentWrapping IsNot Nothing Then
                ' The parent wrapping is checked next, under its "Overall Performance" section. It
                ' is cast to VSAWrapping for the lookup. A window with no wrapping returns False
                ' here.
                If GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Overall Performance", "Performance Notes") = "Undecided" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

End Class
