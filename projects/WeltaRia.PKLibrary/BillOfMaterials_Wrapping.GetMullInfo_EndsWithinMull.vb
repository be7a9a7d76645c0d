Option Strict Off
Option Explicit On

Imports System.Drawing
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.BusinessLayer
Imports System.Math
Imports ZALDETIA.StructureModule
Imports ZALDETIA.BusinessLayer.PricingEngine
Imports ZALDETIA.CAD
Imports ZALDETIA.DataAccess
Imports ZALDETIA.ClassLibrary


Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Check if a mull is at the end of a mull structure. Also calculate if we have an individual unit or a bank of similar units.
    ''' </summary>
    ''' <param name="oMull"></param>
    ''' <param name="bTopOrLeft">Is the mull at the top/left end of the structure?</param>
    ''' <param name="bBottomOrRight">Is the mull at the bottom/right end of the structure?</param>
    ''' <remarks></remarks>
    Public Sub GetMullInfo_EndsWithinMull(ByVal oMull As Mull, ByRef bTopOrLeft As Boolean, ByRef bBottomOrRight As Boolean)

        ' Initialize values for the output variables.
        bTopOrLeft = False
        ' Both outputs start False, so every early exit and every unmatched case reports that
        ' the mull is at neither end.
        bBottomOrRight = False

        ' oMull should be a real mull.
        If oMull.MullType = MullTypes.None Then Exit Sub


        ' Orientations other than Horizontal and Vertical fall through with both outputs
        ' False.
        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                ' A mull without windows on both sides skips the whole test and leaves both
                ' outputs False.
                If oMull.TopWindows.Count > 0 And oMull.BottomWindows.Count > 0 Then
                    ' Must have windows/attached window lists

                    '1. Find the left -most AW at the top of the mull and the right-most AW at the bottom of the mull
                    '2. Get a list of all AWs connected to the left mulls of this left-most AW (Left MullBookend).
                    '3. Get a list of all AWs connected to the right mulls of this right-most AW (Right MullBookend).
                    '4. Narrow down the Left and Right Mull Bookend AWs until either:
                    '   a. The common AW from the 2 lists = Single Unit, or
                    '   b. There are no common mull bookend AWs - Eliminate one of the sets and 'step-in' to 
                    '      another mull bookend. Eliminating one set is due to the assertion that a. 1 unit is wider 
                    '      than the width of 2 mulls.
                    '      Since the numbers are growing larger, we are sure to converge to a single unit that has  
                    '      2 mull bookends. (We will get a situation 1a ultimately)


                    '1. Get the left -most AW at the top of the mull 
                    Dim oTopLeftMostAW As AWindow = Nothing
                    Dim oTopRightMostAW As AWindow = Nothing
                    For Each oTopWindow As AWindow In oMull.TopWindows
                        ' The first window seeds both extremes. The strict comparisons keep
                        ' the earlier window on a tie in StartX.
                        If oTopLeftMostAW Is Nothing Then
                            oTopLeftMostAW = oTopWindow
                        Else
                            If oTopLeftMostAW.StartX > oTopWindow.StartX Then oTopLeftMostAW = oTopWindow
                        End If

                        If oTopRightMostAW Is Nothing Then
                            oTopRightMostAW = oTopWindow
                        Else
                            If oTopRightMostAW.StartX < oTopWindow.StartX Then oTopRightMostAW = oTopWindow
                        End If
                    Next

                    '2. Get the right- most AW at the Bottom of the mull 
                    Dim oBottomLeftMostAW As AWindow = Nothing
                    Dim oBottomRightMostAW As AWindow = Nothing
                    For Each oBottomWindow As AWindow In oMull.BottomWindows
                        If oBottomLeftMostAW Is Nothing Then
                            oBottomLeftMostAW = oBottomWindow
                        Else
                            If oBottomLeftMostAW.StartX > oBottomWindow.StartX Then oBottomLeftMostAW = oBottomWindow
                        End If

                        If oBottomRightMostAW Is Nothing Then
                            oBottomRightMostAW = oBottomWindow
                        Else
                            If oBottomRightMostAW.StartX < oBottomWindow.StartX Then oBottomRightMostAW = oBottomWindow
                        End If
                    Next

                    ' Due to a mistake earlier, we don't have the top/bottom of window lists for the l/r sides of the top/bottom headers.
                    ' This is confirmed from looking at AssignConnectedWindowstoHelperMulls()
                    ' Which only deals with the left and right headers of the top/bottom helper mulls
                    ' Need to manually get these lists now
                    ' Get a list of all AWs connected to the left mulls of this left-most AW (Left MullBookend) 
                    Dim oTopLeftSideHelperMullConnWindows As New WindowList
                    ' None of the four extreme windows can be Nothing here, because both of
                    ' the mull's window lists were checked as non-empty above.
                    If oTopLeftMostAW.LeftMulls.Count > 0 Then
                        For Each oTopLeftMull As Mull In oTopLeftMostAW.LeftMulls
                            ' Windows hanging off None-type mulls never enter the bookend
                            ' lists.
                            If oTopLeftMull.MullType = MullTypes.None Then Continue For
                            oTopLeftSideHelperMullConnWindows.AddRange(oTopLeftMull.LeftWindows)
                        Next
                    End If

                    ' Get a list of all AWs connected to the right mulls of this Right-most AW (Right MullBookend).
                    Dim oTopRightSideHelperMullConnWindows As New WindowList
                    If oTopRightMostAW.RightMulls.Count > 0 Then
                        For Each oTopRightMull As Mull In oTopRightMostAW.RightMulls
                            If oTopRightMull.MullType = MullTypes.None Then Continue For
                            oTopRightSideHelperMullConnWindows.AddRange(oTopRightMull.RightWindows)
                        Next
                    End If

                    ' The same is true for the bottom headers
                    ' Get a list of all AWs connected to the left mulls of this left-most AW (Left MullBookend).
                    Dim oBottomLeftSideHelperMullConnWindows As New WindowList
                    If oBottomLeftMostAW.LeftMulls.Count > 0 Then
                        For Each oTopLeftMull As Mull In oBottomLeftMostAW.LeftMulls
                            If oTopLeftMull.MullType = MullTypes.None Then Continue For
                            oBottomLeftSideHelperMullConnWindows.AddRange(oTopLeftMull.LeftWindows)
                        Next
                    End If

                    ' Get a list of all AWs connected to the right mulls of this Right-most AW (Right MullBookend).
                    Dim oBottomRightSideHelperMullConnWindows As New WindowList
                    If oBottomRightMostAW.RightMulls.Count > 0 Then
                        For Each oTopRightMull As Mull In oBottomRightMostAW.RightMulls
                            If oTopRightMull.MullType = MullTypes.None Then Continue For
                            oBottomRightSideHelperMullConnWindows.AddRange(oTopRightMull.RightWindows)
                        Next
                    End If

                    ' Now, test for conditions 4a and 4b
                    If (oTopLeftSideHelperMullConnWindows.Count > 0 Or oBottomLeftSideHelperMullConnWindows.Count > 0 _
                    Or oTopRightSideHelperMullConnWindows.Count > 0 Or oBottomRightSideHelperMullConnWindows.Count > 0) Then
                        ' Do the test six times: for the left bookend and the right bookend, each alone and against the mull's own windows
                        For i As Integer = 1 To 6
                            ' The lists are rebuilt on each pass so windows from one pairing
                            ' do not carry into the next.
                            Dim oTopWindowsList As New WindowList
                            Dim oBottomWindowsList As New WindowList
                            Select Case i
                                Case 1 ' Left bookend
                                    oTopWindowsList.AddRange(oTopLeftSideHelperMullConnWindows)
                                    oBottomWindowsList.AddRange(oBottomLeftSideHelperMullConnWindows)
                                Case 2 ' Left bookend for top and the mull's windows for bottom
                                    oTopWindowsList.AddRange(oTopLeftSideHelperMullConnWindows)
                                    oBottomWindowsList.AddRange(oMull.BottomWindows)
                                Case 3 ' The mull's windows for top and left bookend for bottom
                                    oTopWindowsList.AddRange(oMull.TopWindows)
                                    oBottomWindowsList.AddRange(oBottomLeftSideHelperMullConnWindows)
                                Case 4 ' Right bookend
                                    oTopWindowsList.AddRange(oTopRightSideHelperMullConnWindows)
                                    oBottomWindowsList.AddRange(oBottomRightSideHelperMullConnWindows)
                                Case 5 ' Right bookend for top and the mull's windows for bottom
                                    oTopWindowsList.AddRange(oTopRightSideHelperMullConnWindows)
                                    oBottomWindowsList.AddRange(oMull.BottomWindows)
                                Case 6 ' The mull's windows for top and right bookend for bottom
                                    oTopWindowsList.AddRange(oMull.TopWindows)
                                    oBottomWindowsList.AddRange(oBottomRightSideHelperMullConnWindows)
                            End Select
                            ' The flag is reset on every pass, but the ByRef outputs are only
                            ' ever set to True. One matching pass among 1-3 (or 4-6) is
                            ' therefore enough, and a later pass cannot clear it.
                            Dim bIsCommonWindowInMulls As Boolean = False
                            ' A pairing with an empty side cannot match and leaves the flag
                            ' False for that pass.
                            If oTopWindowsList.Count > 0 And oBottomWindowsList.Count > 0 Then
                                For Each oTopWindow As AWindow In oTopWindowsList
                                    For Each oBottomWindow As AWindow In oBottomWindowsList
                                        ' If there is a common AW in the 2 lists, then this is a single unit as in condition 4a
                                        If oTopWindow Is oBottomWindow Then
                                            '<4a>
                                            bIsCommonWindowInMulls = True
                                            ' But if they are the same 2 mulls --> this is a single unit as well. (In this condition, the mull is the only mull between 2 windows and not mull bookend
                                        ElseIf oTopWindow.BottomMulls.Count > 0 And oBottomWindow.TopMulls.Count > 0 Then
                                            ' Two different windows still count as one unit when
                                            ' a real mull is both the top window's bottom mull
                                            ' and the bottom window's top mull. The loops keep
                                            ' running after a match, which only sets the flag
                                            ' again.
                                            For Each oBottomMull As Mull In oTopWindow.BottomMulls
                                                For Each oTopMull As Mull In oBottomWindow.TopMulls
                                                    If oBottomMull Is oTopMull Then
                                                        ' Continue For moves on to the next oTopMull, so a
                                                        ' shared mull of type None never marks a match.
                                                        If oBottomMull.MullType = MullTypes.None Then Continue For
                                                        '<4a.1>
                                                        bIsCommonWindowInMulls = True
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next
                                Next
                            End If

                            ' For the left bookend calculations, we set the left and top bools to mean that we are at the start of a unit.
                            If i = 1 Or i = 2 Or i = 3 Then
                                If bIsCommonWindowInMulls = True Then bTopOrLeft = True

                                ' For the right bookend calculations, we set the bottom and right bools to mean that we are at the end of a unit.
                            ElseIf i = 4 Or i = 5 Or i = 6 Then
                                If bIsCommonWindowInMulls = True Then bBottomOrRight = True
                            End If
                        Next
                    End If
                End If

                ' No statements follow the Select, so jumping to the label has the same effect
                ' as ending the case.
                GoTo FinishedInspection

            Case MullOrientations.Vertical
                ' A vertical mull needs windows on both its left and right sides, or both
                ' outputs stay False.
                If oMull.LeftWindows.Count > 0 And oMull.RightWindows.Count > 0 Then
                    ' Must have windows/attached window lists
                    '1. Find the top -most AW at the left of the mull and the Bottom-most AW at the right of the mull
                    '2. Get a list of all AWs connected to the top mulls of this top-most AW (Top MullBookend).
                    '3. Get a list of all AWs connected to the Bottom mulls of this Bottom-most AW (Bottom MullBookend).
                    '4. Narrow down the Top and Bottom Mull Bookend AWs until either:
                    '   a. The common AW from the 2 lists = Single Unit, or
                    '   b. There are no common mull bookend AWs - Eliminate one of the sets and 'step-in' to 
                    '      another mull bookend. Eliminating one set is due to the assertion that a. 1 unit is taller 
                    '      than the height of 2 mulls.
                    '      Since the numbers are growing larger, we are sure to converge to a single unit that has  
                    '      2 mull bookends. (We will get a situation 1a ultimately)            

                    '1. Get the top -most AW at the left of the mull 
                    Dim oTopWindow As AWindow = Nothing
                    Dim oBottonWindow As AWindow = Nothing
                    For Each oLeftWindow As AWindow In oMull.LeftWindows
                        If oTopWindow Is Nothing Then
                            oTopWindow = oLeftWindow
                        Else
                            ' Top is the largest StartY and bottom the smallest, so Y grows
                            ' upward here. The horizontal case picks left as the smallest
                            ' StartX. On a tie in StartY, the strict comparisons keep the
                            ' earlier window.
                            If oTopWindow.StartY < oLeftWindow.StartY Then oTopWindow = oLeftWindow
                        End If

                        If oBottonWindow Is Nothing Then
                            oBottonWindow = oLeftWindow
                        Else
                            If oBottonWindow.StartY > oLeftWindow.StartY Then oBottonWindow = oLeftWindow
                        End If
                    Next

                    '2. Get the Bottom -most AW at the right of the mull 
                    Dim oTopMostAW As AWindow = Nothing
                    Dim oBottomMostAW As AWindow = Nothing
                    For Each oRightWindow As AWindow In oMull.RightWindows
                        If oTopMostAW Is Nothing Then
                            oTopMostAW = oRightWindow
                        Else
                            If oTopMostAW.StartY < oRightWindow.StartY Then oTopMostAW = oRightWindow
                        End If

                        If oBottomMostAW Is Nothing Then
                            oBottomMostAW = oRightWindow
                        Else
                            If oBottomMostAW.StartY > oRightWindow.StartY Then oBottomMostAW = oRightWindow
                        End If
                    Next

                    ' Due to a mistake earlier, we don't have the top/bottom of window lists for the l/r sides of the left/right headers.
                    ' This is confirmed from looking at AssignConnectedWindowstoHelperMulls()
                    ' Which only deals with the left and right headers of the top/bottom helper mulls
                    ' Need to manually get these lists now

                    ' Get a list of all AWs connected to the top mulls of this top-most AW (Top MullBookend).
                    Dim oLeftTopSideHelperMullConnWindows As New WindowList
                    ' oTopWindow and oBottonWindow come from the left side, and oTopMostAW and
                    ' oBottomMostAW from the right. None of them can be Nothing, since both
                    ' sides were checked as non-empty above.
                    If oTopWindow.TopMulls.Count > 0 Then
                        For Each oTopLeftMull As Mull In oTopWindow.TopMulls
                            If oTopLeftMull.MullType = MullTypes.None Then Continue For
                            oLeftTopSideHelperMullConnWindows.AddRange(oTopLeftMull.TopWindows)
                        Next
                    End If

                    ' Get a list of all AWs connected to the Bottom mulls of this Bottom-most AW (Bottom MullBookend).
                    Dim oLeftBottomSideHelperMullConnWindows As New WindowList
                    If oBottonWindow.BottomMulls.Count > 0 Then
                        For Each oBotLeftMull As Mull In oBottonWindow.BottomMulls
                            If oBotLeftMull.MullType = MullTypes.None Then Continue For
                            oLeftBottomSideHelperMullConnWindows.AddRange(oBotLeftMull.BottomWindows)
                        Next
                    End If

                    ' The same is true for the right side
                    ' Get a list of all AWs connected to the Top mulls of this Top-most AW (Top MullBookend).
                    Dim oRightTopSideHelperMullConnWindows As New WindowList
                    If oTopMostAW.TopMulls.Count > 0 Then
                        For Each oTopRightMull As Mull In oTopMostAW.TopMulls
                            If oTopRightMull.MullType = MullTypes.None Then Continue For
                            oRightTopSideHelperMullConnWindows.AddRange(oTopRightMull.TopWindows)
                        Next
                    End If

                    ' Get a list of all AWs connected to the Bottom mulls of this Bottom-most AW (Bottom MullBookend).
                    Dim oRightBottomSideHelperMullConnWindows As New WindowList
                    If oBottomMostAW.BottomMulls.Count > 0 Then
                        For Each oBotRightMull As Mull In oBottomMostAW.BottomMulls
                            If oBotRightMull.MullType = MullTypes.None Then Continue For
                            oRightBottomSideHelperMullConnWindows.AddRange(oBotRightMull.BottomWindows)
                        Next
                    End If

                    ' Now, test for conditions 4a and 4b
                    If (oLeftTopSideHelperMullConnWindows.Count > 0 Or oRightTopSideHelperMullConnWindows.Count > 0 _
                    Or oLeftBottomSideHelperMullConnWindows.Count > 0 Or oRightBottomSideHelperMullConnWindows.Count > 0) Then
                        ' Do the test six times: for the top bookend and the bottom bookend, each alone and against the mull's own windows
                        For i As Integer = 1 To 6
                            Dim oLeftWindowsList As New WindowList
                            Dim oRightWindowsList As New WindowList
                            Select Case i
                                Case 1 ' Top bookend
                                    oLeftWindowsList.AddRange(oLeftTopSideHelperMullConnWindows)
                                    oRightWindowsList.AddRange(oRightTopSideHelperMullConnWindows)
                                Case 2 ' Top bookend for left and the mull's windows for right
                                    oLeftWindowsList.AddRange(oLeftTopSideHelperMullConnWindows)
                                    oRightWindowsList.AddRange(oMull.RightWindows)
                                Case 3 ' The mull's windows for left and top bookend for right
                                    oLeftWindowsList.AddRange(oMull.LeftWindows)
                                    oRightWindowsList.AddRange(oRightTopSideHelperMullConnWindows)
                                Case 4 ' Bottom bookend
                                    oLeftWindowsList.AddRange(oLeftBottomSideHelperMullConnWindows)
                                    oRightWindowsList.AddRange(oRightBottomSideHelperMullConnWindows)
                                Case 5 ' Bottom bookend for left and the mull's windows for right
                                    oLeftWindowsList.AddRange(oLeftBottomSideHelperMullConnWindows)
                                    oRightWindowsList.AddRange(oMull.RightWindows)
                                Case 6 ' The mull's windows for left and bottom bookend for right
                                    oLeftWindowsList.AddRange(oMull.LeftWindows)
                                    oRightWindowsList.AddRange(oRightBottomSideHelperMullConnWindows)
                            End Select
                            Dim bIsCommonWindowInMulls As Boolean = False
                            ' As in the horizontal case, a pairing with an empty side leaves
                            ' the flag False for that pass.
                            If oLeftWindowsList.Count > 0 And oRightWindowsList.Count > 0 Then
                                For Each oLeftWindow As AWindow In oLeftWindowsList
                                    For Each oRightWindow As AWindow In oRightWindowsList
                                        ' If there is a common AW in the 2 lists, then this is a single unit as in condition 4a
                                        If oLeftWindow Is oRightWindow Then
                                            '<4a>
                                            bIsCommonWindowInMulls = True
                                            ' But if they are the same 2 mulls --> this is a single unit as well. (In this condition, the mull is the only mull between 2 windows and not mull bookend
                                        ElseIf oLeftWindow.RightMulls.Count > 0 And oRightWindow.LeftMulls.Count > 0 Then
                                            ' This is the same shared-mull test as the
                                            ' horizontal case, run across the left window's
                                            ' right mulls and the right window's left mulls.
                                            ' None-type mulls never count.
                                            For Each oLeftMull As Mull In oLeftWindow.RightMulls
                                                For Each oRightMull As Mull In oRightWindow.LeftMulls
                                                    If oLeftMull Is oRightMull Then
                                                        If oLeftMull.MullType = MullTypes.None Then Continue For
                                                        '<4a.1>
                                                        bIsCommonWindowInMulls = True
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Next
                                Next
                            End If

                            ' For the top bookend calculations, we set the top/left bool to mean that we are at the start of a unit.
                            If i = 1 Or i = 2 Or i = 3 Then
                                If bIsCommonWindowInMulls = True Then bTopOrLeft = True

                                ' For the bottom bookend calculations, we set the bottom/right bool to mean that we are at the end of a unit.
                            ElseIf i = 4 Or i = 5 Or i = 6 Then
                                If bIsCommonWindowInMulls = True Then bBottomOrRight = True
                            End If
                        Next
                    End If
                End If
        End Select

' This is the shared exit point for both orientations.
FinishedInspection:
    End Sub

    ' Function that will calculate and return the Width for interior mulls
    Private Function GetInteriorMullCoverWidthThickness(Common As VSACommon, oMullAssembly As CommonLibrary.MultilevelBom, ByVal oMull As Mull, strReturn As String) As Single
        Dim fValue As Single = 0

        ' Set calculation variables
        'Get the Size and Thickness
        Dim MullThickness As Single = 0
        Dim LeftJambThickness As Single = 0
        Dim RightJambThickness As Single = 0
        Dim fMullSize As Single = oMull.Width
        ' The mull size is its extent across the mull: Height for a horizontal mull, Width for
        ' a vertical one.
        If oMull.MullOrientation = MullOrientations.Horizontal Then fMullSize = oMull.Height

        ' Check if the mull is at the ends of a unit
        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                ' Top glazing bead
                RightJambThickness = GetInteriorMullCoverWidthThickness2(New WindowList(oMull.BottomWindows), "Head")
                ' Bottom glazing bead
                LeftJambThickness = GetInteriorMullCoverWidthThickness2(New WindowList(oMull.TopWindows), "Sill")
            Case MullOrientations.Vertical
                ' Right glazing bead
                RightJambThickness = GetInteriorMullCoverWidthThickness2(New WindowList(oMull.LeftWindows), "Right")
                ' Left glazing bead
                LeftJambThickness = GetInteriorMullCoverWidthThickness2(New WindowList(oMull.RightWindows), "Left")
        End Select

        Dim finteriorCasingSizeToSubtract As Single
        ' This is the total before deductions: the size from each side plus the mull itself.
        Dim fSizeInclVertHeaders As Single = RightJambThickness + LeftJambThickness + fMullSize

        ' The default deduction per side is 0.34375 (11/32). It is taken twice when fValue is
        ' worked out.
        finteriorCasingSizeToSubtract = 0.34375
        ' The sub mull group comes from the first window in Common.Windows, not from oMull, so
        ' Common.Windows must hold at least one window.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        Dim d_MullInteriorCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)
        ' A mull with no entry in the dictionary is treated as YES_AtAllAvailableLocations.
        Dim eInteriorMullCoverInfo As CommonConstants.MilenixInteriorMullCasingInfo = CommonConstants.MilenixInteriorMullCasingInfo.YES_AtAllAvailableLocations
        If d_MullInteriorCasingInfo.ContainsKey(oMull) Then
            eInteriorMullCoverInfo = d_MullInteriorCasingInfo(oMull)
        End If

        ' Or and And do not short-circuit, so all four checks always run. Only casement,
        ' awning or casement-transom mulls that are not inswing door mulls change the
        ' deduction.
        If (CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull)) _
        And CheckIfInswingDoorMull_InteriorCovers(oMull) = False Then
            ' Matches Labels
            If eInteriorMullCoverInfo.ToString.StartsWith("Full") Then
                finteriorCasingSizeToSubtract = 0.25
            Else
                finteriorCasingSizeToSubtract = 0
                ' Without a full cover nothing is deducted, and 0.03125 (1/32) is added to the
                ' total instead.
                fSizeInclVertHeaders += 0.03125
            End If
        End If

        ' Worked example: a mull size of 1.5 with 0.75 on each side gives 3.0. The default
        ' deduction leaves 3.0 - 2 * 0.34375 = 2.3125. A "Full" casement cover leaves 3.0 - 2
        ' * 0.25 = 2.5, and a non-full one leaves 3.03125.
        fValue = fSizeInclVertHeaders - (finteriorCasingSizeToSubtract * 2)

        ' Any value other than "Thickness" returns the width.
        Select Case strReturn
            Case "Width"
                Return fValue
            Case "Thickness"
                Return MullThickness
            Case Else
                Return fValue
        End Select
    End Function


    ' Function that will loop through all the windows for the same side of the mull, and return the minimum thickness
    ' This is done for interior mull covers
    Private Function GetInteriorMullCoverWidthThickness2(ByVal oWindowList As WindowList, strWhichSide As String) As Single
        ' An empty list returns this starting 0. Otherwise the first window replaces it.
        Dim fValue As Single = 0
        For Each oWindow As AWindow In oWindowList
            Dim fJambSize As Single = 0
            Dim fHeaderExtension As Single = 0
            Dim fSillExtension As Single = 0
            ' The three sizes start at 0 and are read back after this call, so the call is
            ' expected to fill them. Any size it leaves untouched counts as 0.
            WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oWindow, fJambSize, fSillExtension, fHeaderExtension, "")

            ' Account for exterior door with an inswing setting for the operation Q
            ' (Use Header/Sill extension as jamb extension size)
            If CSSharedFunctions.CC_IsExteriorDoor(oWindow) And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "") = "Inswing" Then
                ' This override comes after the size lookup, so for inswing exterior doors it
                ' replaces the looked-up header and sill extensions. The jamb size keeps its
                ' looked-up value.
                fHeaderExtension = 0.75
                fSillExtension = 0.75
            End If
            Dim fTempVal As Single = 0
            ' Each side name picks one of the three sizes looked up above. Any other name
            ' gives 0 for every window.
            Select Case strWhichSide
                Case "Sill"
                    fTempVal = fJambSize
                Case "Head"
                    fTempVal = fHeaderExtension
                Case "Left"
                    fTempVal = fSillExtension
                Case "Right"
                    fTempVal = fSillExtension
            End Select
            ' The first window seeds the minimum. Without that seed, fValue would stay at its
            ' starting 0 for any positive size.
            If oWindow Is oWindowList(0) OrElse fTempVal < fValue Then
                fValue = fTempVal
            End If
        Next
        Return fValue
    End Function


End Class
