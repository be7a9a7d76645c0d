' Places the intermediate rails of a panel-style slab as heights measured from the bottom of the
' slab, and runs the panel-style question and dimension change filters. The location function
' picks, in order, a user-entered location, an even split when the style is configured, or a
' per-style preset or formula. The second location function turns that height into the panel
' opening below the rail by removing the sticking width, the sill rail and the rail itself. Every
' method walks ParentWindow up to the top-level unit, whose Panel Style and other answers drive
' the result. Both filter routines call DefineCustom_PanelStyle before copying sub-unit answers
' and call ClearPanelDefaultValues after the copy.
Imports System.Math
Imports WeltaRia.BaseClassObjects
Imports WeltaRia.EnumerationsStructures
Imports TormeVex
Imports WeltaRia.ParadigmPlusServices.Core
Imports WeltaRia.Compat
Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary
#Region "Intermediate Rails General"
#Region "Intermediate Rail - Location from Bottom of Slab"
    ''' <summary>
    ''' Returns the height of the named intermediate rail above the bottom of the slab. It returns 0
    ''' when the slab has no sub-unit of that name, or when no branch below matches the rail and
    ''' panel style. Rail heights come from GetSubUnitHeight on oSlab, while style and option
    ''' answers are read from the top-level unit and from oParent.
    ''' </summary>
    Private Function zOffsetsIntermediateRailLocationsFromBottomOfSlab(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal oSlab As AWindow, ByVal WhichIntermediateRail As String) As Single

        ' Climbs ParentWindow links until none is left, so SourceUnit is the top-level unit whose
        ' unit questions and height are read below.
        Dim SourceUnit As Window = SourceWindow

        Do While SourceUnit.ParentWindow IsNot Nothing

            SourceUnit = SourceUnit.ParentWindow

        Loop

        Dim dFace As AWindow

        dFace = Nothing

        Dim ds As AWindow

        Dim sDimension As String
        Dim dOffset As Single

        dOffset = 0

        ' The answer is kept as a string but is tested directly as a condition further down, where
        ' VB converts it to Boolean to choose between proportional layouts and fixed measures.
        sDimension = CSSharedFunctions.CC_IsFoldingWindow(SourceUnit)

        Dim sPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceUnit, "Unit", "Panel Style", True, "")

        Dim sBrk As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceUnit, "Unit", "Sash Material", True, "")

        Dim sSRPanelMaterial As String

        sSRPanelMaterial = sBrk

        Dim dStickingWidth As Single

        ' Read from SourceWindow itself rather than the top-level unit; it is added to the
        ' proportional offsets below and removed again in zOffsetsIntermediateRailLocations.
        dStickingWidth = CSSharedFunctions.GetSRPanelStickingWidth(SourceWindow)

        Dim ostc As OffsetSettings

        ostc = GetFrameToPanelOffsets(SourceUnit)

        Dim dSRHeight As Single

        ' Usable slab height is the unit height less the frame-to-panel top and bottom offsets;
        ' e.g. a unit 82 high with offsets of 1 and 1 gives 80, the figure used in the examples
        ' below.
        dSRHeight = SourceUnit.Height - (ostc.TopOffset + ostc.BottomOffset)

        dFace = Nothing


        ' Only the first sub-unit of the slab with the requested rail name is taken; the loop
        ' exits right after assigning it.
        For Each ds In CommonConstants.FindSubUnits(oSlab, WhichIntermediateRail)

            dFace = ds

            Exit For

        Next


        ' With no such rail on the slab there is nothing to place, so 0 is returned before any
        ' rail dimension is read.
        If dFace Is Nothing Then Return 0

        Dim oSlabSubUnit As Dimension

        ' May be Nothing; the override test below checks for that before using its Value.
        oSlabSubUnit = dFace.Dimensions("Intermediate Rail Location from Bottom of Slab")

        Dim sModifyIntermediateRail As String
        Dim oIRSignal As Dimension

        sModifyIntermediateRail = ""

        ' Read from oParent, not the top-level unit, and used only when the dimension exists, is
        ' visible and has an answer; otherwise the string stays empty and none of the EndsWith
        ' tests below match.
        oIRSignal = oParent.Dimensions("Modify Intermediate Rails")

        If oIRSignal IsNot Nothing AndAlso oIRSignal.Visible AndAlso oIRSignal.CurrentAnswer IsNot Nothing Then

            sModifyIntermediateRail = oIRSignal.CurrentAnswerBackendName

        End If

        Dim sModifyIRLocations As String
        Dim oIRLSignal As Dimension

        sModifyIRLocations = ""

        ' Same existence, visibility and answer checks as above, but read from the top-level unit.
        oIRLSignal = SourceUnit.Dimensions("Modify Intermediate Rail Locations")

        If oIRLSignal IsNot Nothing AndAlso oIRLSignal.Visible AndAlso oIRLSignal.CurrentAnswer IsNot Nothing Then

            sModifyIRLocations = oIRLSignal.CurrentAnswerBackendName

        End If

        ' A user-entered location wins only when the location override answer is exactly Yes and
        ' the stored value is positive; a zero or negative value falls through to the style rules.
        If sModifyIRLocations = "Yes" AndAlso oSlabSubUnit IsNot Nothing AndAlso oSlabSubUnit.Value > 0 Then

            dOffset = oSlabSubUnit.Value

        ElseIf sPanel = "Configure Panel Style" Then

            Dim dSillRailHeight As Single
            Dim dHeadRailHeight As Single
            Dim dIntermediateRail1Height As Single
            Dim dIntermediateRail2Height As Single
            Dim dIntermediateRail3Height As Single
            Dim dIntermediateRail4Height As Single
            Dim dIntermediateRail5Height As Single
            Dim dIntermediateRail6Height As Single
            Dim dTotalPanelHeight As Single
            Dim iNumberOfPanels As Integer

            ' Configured styles split the space left after all rails evenly into panels.
            dSillRailHeight = GetSubUnitHeight(oSlab, "Sill Rail")

            dHeadRailHeight = GetSubUnitHeight(oSlab, "Head Rail")

            dIntermediateRail1Height = GetSubUnitHeight(oSlab, "Intermediate Rail 1")

            dIntermediateRail2Height = GetSubUnitHeight(oSlab, "Intermediate Rail 2")

            dIntermediateRail3Height = GetSubUnitHeight(oSlab, "Intermediate Rail 3")

            dIntermediateRail4Height = GetSubUnitHeight(oSlab, "Intermediate Rail 4")

            dIntermediateRail5Height = GetSubUnitHeight(oSlab, "Intermediate Rail 5")

            dIntermediateRail6Height = GetSubUnitHeight(oSlab, "Intermediate Rail 6")

            ' Space for panels after removing the sill, head and all six intermediate rails; rails
            ' that report 0 height take no space here and, below, add no panel.
            dTotalPanelHeight = dSRHeight - (dSillRailHeight + dHeadRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dIntermediateRail3Height + dIntermediateRail4Height + dIntermediateRail5Height + dIntermediateRail6Height)

            ' One panel plus one for each rail with positive height, so the count is at least 1
            ' and the divisions below never divide by zero.
            iNumberOfPanels = 1
            If dIntermediateRail1Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            If dIntermediateRail2Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            If dIntermediateRail3Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            If dIntermediateRail4Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            If dIntermediateRail5Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            If dIntermediateRail6Height > 0 Then

                iNumberOfPanels = iNumberOfPanels + 1

            End If

            ' Rail n sits at n equal panel heights plus the sill, rails 1 through n and the
            ' sticking width. Example: usable height 80, sill 10, head 5, rails 1 and 2 at 4 each,
            ' sticking 0.5; panel space 57 over 3 panels is 19, so rail 1 is 19 + 10 + 4 + 0.5 =
            ' 33.5 and rail 2 is 38 + 10 + 8 + 0.5 = 56.5.
            Select Case WhichIntermediateRail

                Case "Intermediate Rail 1"

                    dOffset = (dTotalPanelHeight / iNumberOfPanels) + dSillRailHeight + dIntermediateRail1Height + dStickingWidth

                Case "Intermediate Rail 2"

                    dOffset = ((dTotalPanelHeight / iNumberOfPanels) * 2) + dSillRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dStickingWidth

                Case "Intermediate Rail 3"

                    dOffset = ((dTotalPanelHeight / iNumberOfPanels) * 3) + dSillRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dIntermediateRail3Height + dStickingWidth

                Case "Intermediate Rail 4"

                    dOffset = ((dTotalPanelHeight / iNumberOfPanels) * 4) + dSillRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dIntermediateRail3Height + dIntermediateRail4Height + dStickingWidth

                Case "Intermediate Rail 5"

                    dOffset = ((dTotalPanelHeight / iNumberOfPanels) * 5) + dSillRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dIntermediateRail3Height + dIntermediateRail4Height + dIntermediateRail5Height + dStickingWidth

                Case "Intermediate Rail 6"

                    dOffset = ((dTotalPanelHeight / iNumberOfPanels) * 6) + dSillRailHeight + dIntermediateRail1Height + dIntermediateRail2Height + dIntermediateRail3Height + dIntermediateRail4Height + dIntermediateRail5Height + dIntermediateRail6Height + dStickingWidth

            End Select

        Else

            ' Named styles: each rail has its own per-style rule, and any rail or style not listed
            ' leaves the offset at 0.
            Select Case WhichIntermediateRail

                Case "Intermediate Rail 1"

                    Select Case sPanel

                        Case "1 Lite Over 1 Panel", "1 Lite Over 2 Panels", "1 Lite Over Cross Buck Panels",
                             "2 Lites Over 2 Panels", "6 Panels", "1 Lite Over 1 Lite", "1 Lite Over 1 Lite Over 1 Lite",
                             "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite", "1 Panel Over 1 Panel", "1 Panel Over 2 Panels", "2 Panels Over 2 Panels", "1 Lite Over Pet Portal"

                            ' An answer ending in one of these heights overrides the style rule;
                            ' only the ending of the answer text is matched, with the inch mark
                            ' doubled inside the string literal.
                            If sModifyIntermediateRail.EndsWith("at 24""") Then


                                dOffset = 24

                            ElseIf sModifyIntermediateRail.EndsWith("at 30""") Then


                                dOffset = 30

                            ElseIf sModifyIntermediateRail.EndsWith("at 40""") Then


                                dOffset = 40

                            ElseIf sModifyIntermediateRail.EndsWith("at 35 5/16""") Then


                                ' 35 5/16 written as a decimal, since 5/16 = 0.3125.
                                dOffset = 35.3125

                            Else

                                ' Without a fixed choice, a true CC_IsFoldingWindow result gives a
                                ' proportional split, and a false one gives a fixed measure chosen
                                ' by material.
                                If sDimension Then

                                    Dim dRowHeight As Single

                                    dRowHeight = dSRHeight

                                    dRowHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                                    dRowHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                                    dRowHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                    ' These two styles have three rows, so rail 2 is also removed
                                    ' and the space is divided by 3; the other styles in this list
                                    ' are split in 2. Example: 80 less sill 10, head 5 and rail 1
                                    ' at 4 leaves 61, split in 2 gives 30.5, then adding 10 + 4 +
                                    ' 0.5 sticking gives 45.
                                    If sPanel = "6 Panels" Or sPanel = "1 Lite Over 1 Lite Over 1 Lite" Then

                                        dRowHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                                        dOffset = dRowHeight / 3

                                    Else

                                        dOffset = dRowHeight / 2

                                    End If

                                    dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                                    dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                    dOffset += dStickingWidth

                                Else

                                    ' Extruded material puts rail 1 at 24 except for 6 Panels;
                                    ' every other case uses 40.
                                    If sSRPanelMaterial = "Extruded" And sPanel <> "6 Panels" Then

                                        dOffset = 24

                                    Else

                                        dOffset = 40

                                    End If

                                End If

                            End If

                        ' These styles carry the rail height in their own name, so the offset is
                        ' fixed whatever the modify answer says.
                        Case "1 Lite Over 1 Panel - 8"" Cross Rail at 40""",
                            "1 Lite Over 2 Panels - 8"" Cross Rail at 40"""

                            dOffset = 40


                        Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 24""",
                             "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 24"""

                            dOffset = 24

                        Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 30""",
                            "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30"""

                            dOffset = 30

                        ' One fixed height shared by all these style codes.
                        Case "PA 4982", "PL 4082", "R 4082", "S 4082", "T 4082", "PR 4982", "PAS 4982"

                            dOffset = 39.75

                        ' Measured down from the top of the usable height rather than up from the
                        ' bottom: with a usable height of 80 the rail sits at 59.375.
                        Case "PA 4662", "PR 4661", "PR 4662", "PAS 4661", "PAS 4662", "PA 4661"

                            dOffset = dSRHeight - 20.625

                        ' Four rows: the space left after sill, head and rails 1 to 3 is
                        ' quartered, and rail 1 sits one quarter up plus the sill, rail 1 and the
                        ' sticking width.
                        Case "8 Panels"

                            Dim dPanelHeight As Single

                            dPanelHeight = dSRHeight

                            dPanelHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dPanelHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                            dPanelHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dPanelHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dPanelHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 3")

                            dOffset = dPanelHeight / 4

                            dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dOffset += dStickingWidth

                    End Select

                Case "Intermediate Rail 2"

                    Select Case sPanel

                        ' For a true CC_IsFoldingWindow result, rail 2 sits two thirds up the
                        ' space left after sill, head and rails 1 and 2, plus the sill, both rails
                        ' and the sticking width; otherwise it is fixed 12.75 below the top of the
                        ' usable height.
                        Case "6 Panels"

                            If sDimension Then

                                Dim dThisHeight As Single

                                dThisHeight = dSRHeight

                                dThisHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                                dThisHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                                dThisHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                dThisHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                                dOffset = (dThisHeight / 3) * 2

                                dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                                dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                                dOffset += dStickingWidth

                            Else

                                dOffset = dSRHeight - 12.75

                            End If

                        Case "8 Panels"

                            Dim dThisHeight As Single

                            dThisHeight = dSRHeight

                            dThisHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dThisHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                            dThisHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dThisHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dThisHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 3")

                            ' Half of the four-row space, since rail 2 has two rows below it; e.g.
                            ' 80 less sill 10, head 5 and three rails of 4 leaves 53, giving 26.5
                            ' + 10 + 8 + 0.5 = 45.
                            dOffset = dThisHeight / 4 * 2

                            dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dOffset += dStickingWidth

                        Case "1 Lite Over 1 Lite Over 1 Lite"

                            If sDimension Then

                                Dim dTotalHeight As Single

                                dTotalHeight = dSRHeight

                                dTotalHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                                dTotalHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                                dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                                dOffset = (dTotalHeight / 3) * 2

                                dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                                dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                                dOffset += dStickingWidth

                            Else

                                ' Mirrors the bottom layout from the top: the row height is 24
                                ' less sticking, sill and rail 1, and rail 2 is placed that row
                                ' plus the head rail below the top. Example: 80 high, sticking
                                ' 0.5, sill 10, rail 1 at 4, head 5 gives a row of 9.5, so 80 -
                                ' 9.5 - 5 + 0.5 = 66.
                                Dim dHeight As Single

                                dHeight = 24.0#

                                dHeight -= dStickingWidth

                                dHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                                dHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                                dOffset = dSRHeight - dHeight

                                dOffset -= GetSubUnitHeight(oSlab, "Head Rail")

                                dOffset += dStickingWidth

                            End If

                        ' Four rows: the bottom and top rows each take the height a 24 measure
                        ' leaves after sticking, sill and rail 1, and rail 2 sits midway through
                        ' the remaining space.
                        Case "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite"

                            Dim dHeight As Single
                            Dim dTotalHeight As Single

                            dHeight = 24.0#

                            dHeight -= dStickingWidth

                            dHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dTotalHeight = dSRHeight

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 3")

                            ' Both fixed rows are removed before halving. Example: 80 high,
                            ' sticking 0.5, sill 10, head 5, three rails of 4 gives a row of 9.5
                            ' and a remainder of 80 - 10 - 5 - 12 - 19 = 34, so 17 + 9.5 + 10 + 4
                            ' + 4 + 0.5 = 45.
                            dTotalHeight -= (dHeight * 2)

                            dOffset = (dTotalHeight / 2) + dHeight

                            dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dOffset += dStickingWidth

                    End Select

                Case "Intermediate Rail 3"

                    Select Case sPanel

                        ' Three quarters of the four-row space plus the sill, rails 1 to 3 and the
                        ' sticking width; with the numbers used for rail 2 this is 39.75 + 10 + 12
                        ' + 0.5 = 62.25.
                        Case "8 Panels"

                            Dim dTotalHeight As Single

                            dTotalHeight = dSRHeight

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Head Rail")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dTotalHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 3")

                            dOffset = (dTotalHeight / 4) * 3

                            dOffset += GetSubUnitHeight(oSlab, "Sill Rail")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 2")

                            dOffset += GetSubUnitHeight(oSlab, "Intermediate Rail 3")

                            dOffset += dStickingWidth

                        ' The top rail of four rows uses the same top-down measure as rail 2 of
                        ' the three-row style, so with those numbers it is also 66.
                        Case "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite"

                            Dim dDesiredHeight As Single

                            dDesiredHeight = 24.0#

                            dDesiredHeight -= dStickingWidth

                            dDesiredHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

                            dDesiredHeight -= GetSubUnitHeight(oSlab, "Intermediate Rail 1")

                            dOffset = dSRHeight - dDesiredHeight

                            dOffset -= GetSubUnitHeight(oSlab, "Head Rail")

                            dOffset += dStickingWidth

                    End Select

            End Select

        End If

        ' Unmatched rail and style combinations reach here with the initial 0.
        Return dOffset

    End Function

    ''' <summary>
    ''' Turns the rail's height from the bottom of the slab into the panel height below that rail by
    ''' removing the sticking width, the sill rail and the rail's own height. Returns 0 when the
    ''' top-level unit has no sub-unit with the rail name, or when Panel Style is empty.
    ''' </summary>
    Private Function zOffsetsIntermediateRailLocations(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal oSlab As AWindow, ByVal WhichIntermediateRail As String) As Single

        Dim SourceUnit As Window = SourceWindow

        Do While SourceUnit.ParentWindow IsNot Nothing

            SourceUnit = SourceUnit.ParentWindow

        Loop

        Dim dSRHeight As Single
        Dim dOffset As Single

        dSRHeight = 0

        dOffset = 0

        Dim oFrames As List(Of AWindow)

        ' The presence check looks at the top-level unit's sub-units, while the location function
        ' checks the slab's own sub-units.
        oFrames = CommonConstants.FindSubUnits(SourceUnit, WhichIntermediateRail)

        If oFrames.Count = 0 Then Return 0

        Dim dStickingWidth As Single

        dStickingWidth = CSSharedFunctions.GetSRPanelStickingWidth(SourceWindow)

        dOffset = zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, oParent, oSlab, WhichIntermediateRail)

        Dim sPanel As String

        sPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceUnit, "Unit", "Panel Style", True, "")

        ' The result is held in dSRHeight, which stays 0 unless Panel Style has an answer.
        If sPanel <> "" Then

            ' Example from the configured split: an offset of 33.5 less sticking 0.5, sill 10 and
            ' rail 1 at 4 gives 19, the equal panel height.
            dSRHeight = dOffset

            dSRHeight -= dStickingWidth

            dSRHeight -= GetSubUnitHeight(oSlab, "Sill Rail")

            dSRHeight -= GetSubUnitHeight(oSlab, WhichIntermediateRail)

        End If

        Return dSRHeight

    End Function
#End Region
#End Region
#Region "Quesiton Change"
    ''' <summary>
    ''' Question change handler for panel style: it sets up the custom panel style, copies current
    ''' question answers to the sub-units, clears panel defaults, then adjusts question groups
    ''' according to Panel Style. Returns the result of the sub-unit copy.
    ''' </summary>
    Public Function QuestionFilters_PanelStyle_Copy(ByVal SourceWindow As AWindow) As Boolean


        Dim bReturn As Boolean

        Const sSource As String = "PK Library 251"

        Dim SourceUnit As Window = SourceWindow

        Do While SourceUnit.ParentWindow IsNot Nothing

            SourceUnit = SourceUnit.ParentWindow

        Loop

        Dim MyTimer As Single
        Dim ActionTimer As Single

        MyTimer = Timer

        ActionTimer = Timer

        Dim oPerformance As ParadigmPerformance = Nothing
        ' The performance counter is created and started only when the parent common object and
        ' its list exist and bRunPerformance is set; it is stopped at the end only if it was
        ' created.
        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
            oPerformance = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter(sSource, "QuestionFilters_PanelStyle_Copy")
            oPerformance.Start()
        End If

        ' Runs before the sub-unit copy and the default clearing, the same order the dimension
        ' change handler uses.
        DefineCustom_PanelStyle(SourceWindow)

        bReturn = zSet_All_SubUnitQuestionCurrentAnswer_Copy(SourceWindow)


        ClearPanelDefaultValues()

        ' Panel Style is read from the top-level unit after the copy and the default clearing.
        Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceUnit, "Unit", "Panel Style", True, "")

            Case "Configure Panel Style"

                Dim oGenSashOrSlabQuesGroup As QuestionGroup

                oGenSashOrSlabQuesGroup = SourceWindow.QuestionGroups("General Sash Or Slab Options")

                If oGenSashOrSlabQuesGroup IsNot Nothing Then

                    Dim oNumIntermediateRailsQues As Question
                    Dim oNumIntermediateStilesQues As Question

                    oNumIntermediateRailsQues = oGenSashOrSlabQuesGroup.Questions("Number of Intermediate Rails")

                    If oNumIntermediateRailsQues IsNot Nothing Then

                        ' For a configured style, the rail and stile count questions stop
                        ' requiring every unit in the window set to be selected; missing groups or
                        ' questions are skipped.
                        oNumIntermediateRailsQues.RequireAllUnitsInWindowSetSelected = False

                    End If

                    oNumIntermediateStilesQues = oGenSashOrSlabQuesGroup.Questions("Number of Intermediate Stiles")

                    If oNumIntermediateStilesQues IsNot Nothing Then

                        oNumIntermediateStilesQues.RequireAllUnitsInWindowSetSelected = False

                    End If

                End If

            Case Else

                ' Any other style hides every question in the five sash, door, stile, rail and
                ' continuous rail groups; each group is looked up by name and skipped when absent.
                Dim oQuesGroup As QuestionGroup

                oQuesGroup = SourceWindow.QuestionGroups("General Sash Or Slab Options")

                If oQuesGroup IsNot Nothing Then

                    HideAllQuestionsfromCommon(oQuesGroup)

                End If

                oQuesGroup = SourceWindow.QuestionGroups("Door System")

                If oQuesGroup IsNot Nothing Then

                    HideAllQuestionsfromCommon(oQuesGroup)

                End If

                oQuesGroup = SourceWindow.QuestionGroups("Intermediate Stiles and Panels")

                If oQuesGroup IsNot Nothing Then

                    HideAllQuestionsfromCommon(oQuesGroup)

                End If

                oQuesGroup = SourceWindow.QuestionGroups("Intermediate Rails")

                If oQuesGroup IsNot Nothing Then

                    HideAllQuestionsfromCommon(oQuesGroup)

                End If

                oQuesGroup = SourceWindow.QuestionGroups("Continuous Intermediate Rail")

                If oQuesGroup IsNot Nothing Then

                    HideAllQuestionsfromCommon(oQuesGroup)

                End If

        End Select

        If oPerformance IsNot Nothing Then
            oPerformance.Stop()
        End If
        ActionTimer = Timer - ActionTimer

        Dim sMSG As String

        sMSG = ""

        ' Only the sub-unit copy result is returned; the question group changes do not affect it.
        Return bReturn

    End Function

#End Region
#Region "Dimension Change"
    ''' <summary>
    ''' Dimension change handler for panel style: it uses the same setup and copy order as the
    ''' question handler, then refreshes face dimensions for the top-level unit, clears panel
    ''' defaults and unlocks the rail locations.
    ''' </summary>
    Public Sub DimensionFilters_PanelStyle_Copy(ByVal SourceWindow As Window)

        Dim bReturn As Boolean

        Dim SourceUnit As Window

        Dim oPerformance As ParadigmPerformance = Nothing
        ' Same counter conditions as the question handler, registered under this routine's own
        ' name.
        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
            oPerformance = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "DimensionFilters_PanelStyle_Copy")
            oPerformance.Start()
        End If

        SourceUnit = SourceWindow

        Do While SourceUnit.ParentWindow IsNot Nothing

            SourceUnit = SourceUnit.ParentWindow

        Loop

        DefineCustom_PanelStyle(SourceWindow)

        bReturn = zSet_All_SubUnitDimensionCurrentAnswer_Copy(SourceWindow)

        'Now that we have processed all the sub units, we have finished processing the unit.  
        'Therefore, if source is the parent we need to process unit dimension filters
        If SourceWindow Is SourceUnit Then

            zUpdateFaceDimensions(SourceWindow)

        End If

        ' Clearing and unlocking happen whether or not the top-level face dimensions were
        ' refreshed.
        ClearPanelDefaultValues()

        UnlockIntermediateRailLocations(SourceWindow)

        If oPerformance IsNot Nothing Then
            oPerformance.Stop()
        End If
    End Sub

#End Region

End Class
