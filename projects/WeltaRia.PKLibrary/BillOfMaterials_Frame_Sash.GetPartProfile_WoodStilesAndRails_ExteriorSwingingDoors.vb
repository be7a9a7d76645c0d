' Turns a door's option answers and slab geometry into a machining profile code for one member,
' and records the bill-of-materials instructions that go with it. The single function reads every
' answer first, derives the member's border from its first width instruction and settles one
' profile family, then branches on the member's name. Perimeter stiles and rails collect the
' slab's glass and wood panels that reach them and resolve hardware preparation through attribute
' lookups; intermediate members record which subunits end or start on them; wood panels key on the
' panel profile. Each branch only fills one shared code string and some instruction texts, and all
' of them meet at a single exit that substitutes 9999 for an empty code.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia
Imports TormeVex
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "GetPartProfile Procedures"

#Region "Sashes"

    ''' <summary>
    ''' Returns the machining profile code for one stile, rail or wood panel of oParentSlab, and on
    ''' the way adds edge, interior sticking and groove instructions to oStileRailPart. Perimeter
    ''' members also add a Sticking Group instruction to oPanelAssembly. All options are read from
    ''' oWindow. The glass and wood panel subunits of oParentSlab decide where sticking is partly
    ''' removed. iWhichPart only matters for impact wood panel codes. When nothing matches, the
    ''' result is 9999.
    ''' </summary>
    Private Function GetPartProfile_WoodStilesAndRails_ExteriorSwingingDoors(ByVal oWindow As AWindow, ByVal oParentSlab As AWindow, ByVal oSubunit As AWindow, ByVal oPanelAssembly As MultilevelBom, ByVal oStileRailPart As MultilevelBomPart, ByVal iWhichPart As Integer) As String
        ' Every branch writes its chosen code into this one string and none of them returns early,
        ' so the single Return at the end always hands back whatever the last assignment left
        ' here.
        Dim TestProfileSticking As String = ""
        ' Holds the family name that picks a code table. The perimeter, intermediate and wood
        ' panel branches all switch on the same value, so changing how it is chosen moves every
        ' member of the door at once.
        Dim TestProfile As String
        ' ProjectSpecies receives the Panel Thickness answer, and the code tables compare it with
        ' thickness text such as 1 3/4", 2 1/4" and 2 3/4"; a thickness with no case in the active
        ' table leaves the code empty.
        Dim ProjectSpecies As String, ProjectFinish As String, ProjectType As String, ProjectOperation As String, ProjectHinging As String, ProjectSashMaterialValue As String
        Dim ProjectDoorHardware As String, ProjectDoorFingerjoints As String, ProjectAccessories As String, ProjectPerformance As String
        Dim ProjectSashConstruction As String, ProjectPanelType As String, ProjectPanelProfile As String, ProjectPanelSticking As String, SRPanelStickingWidth As Single
        Dim ProjectPanelGroove As String, ProjectPanelGrooveDirection As String, ProjectPanelRaisedMullion As String, ProjectSidelite As String
        Dim ProjectGlassThickness As String, ProjectGlassType As String, ProjectGrilleType As String, ProjectFingerjointStiles As String
        ' BorderSize is matched by the Extruded and Clad tables, by every direct-set table and by
        ' the Craftsman Type B tables; plain wood and floating perimeter codes ignore it. Both
        ' values are Singles, so the tables compare them through SinglesAreEqual.
        Dim StileRailOverallWidth As Single, BorderSize As Single
        ' GrooveDoesNotIntersectTheStile and GrooveIntersectsTheStile are set from the Raised
        ' Moulding answer and from the member name respectively, not from any measured groove
        ' position.
        Dim IsImpactWindow As Boolean, GrooveDoesNotIntersectTheStile As Boolean, GrooveIntersectsTheStile As Boolean, WindowIsMultiSlide As Boolean, WindowIsSlidingDoor As Boolean, WindowIsPivotDoor As Boolean

        'Obtain Unit Questions and Input Values' BackEnd Values
        ProjectSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        ProjectFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True)
        ProjectFingerjointStiles = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True)
        ' The Hinging answer is compared with L, R, S and SDLT, and it is also the first part of
        ' the keys built for the perimeter lookups, so its exact text matters to those lookups.
        ProjectHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' An empty Sash Material answer gets a family of its own only for a Fixed - Direct Set
        ' sidelite.
        ProjectSashMaterialValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        ' Door Hardware is searched by substring for Multi-Point, Casement, w/ 2 Point Flush Bolt
        ' and Concealed Shoot Bolts, so any longer answer containing one of these phrases still
        ' matches it.
        ProjectDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        ' This holds the Astragal answer. It is only compared with No Astragal - 1/2" Gap when
        ' deciding lock stile preparation.
        ProjectDoorFingerjoints = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal", True)
        ProjectAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Prep for No Astragal with Gap", True)
        ProjectPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' Impact status comes from a shared helper rather than from an answer read here. It picks
        ' impact codes for many MPT stiles, the MPT-IP edge word and the 2 1/4" and 2 3/4" wood
        ' panel codes.
        IsImpactWindow = CSSharedFunctions.CC_IsImpact(oWindow)
        ' The Model answer is compared with Craftsman, which overrides the material family, and
        ' with Ultra, which picks Extruded for a direct-set sidelite with no material.
        ProjectType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        ' Panel Style keeps wood doors out of the floating family when it is Full Lite or empty,
        ' and for Craftsman doors a Full Lite answer selects the Full Lite/Fixed codes.
        ProjectPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        ' Sash Construction is mostly tested with Contains("Fixed"), so any answer containing that
        ' word counts as fixed; the family choice also treats an empty answer as special for 1
        ' Lite Over 1 Lite.
        ProjectSashConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True)
        ' The sticking width both derives BorderSize and sets the band that decides which glass
        ' and wood panel subunits reach a member.
        SRPanelStickingWidth = CSSharedFunctions.GetSRPanelStickingWidth(oWindow)
        ' Operation is compared only with Inswing and Outswing, so any other answer leaves the
        ' prepared-stile tables without a code. It is also passed unchanged to the lookups and
        ' written into the edge text.
        ProjectOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        ' Panel Profile is read only in the Wood Panel branch, where Raised (Beveled), Raised
        ' (Double Hip), Flat or one of the Craftsman type names picks the code.
        ProjectPanelProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile", True)
        ' The Panel Groove answer feeds the groove instruction and, through searches for Exterior
        ' or Interior, the choice between grooved and plain flat-panel codes.
        ProjectPanelGroove = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove", True)
        ProjectPanelGrooveDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove Direction", True)
        ProjectPanelRaisedMullion = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Raised Moulding", True)
        ' Panel Sticking is matched by exact text. The plain wood tables know Beveled, Ovolo and
        ' Square Sticking plus an empty answer, and the Craftsman tables know the Type A, B and C
        ' answers.
        ProjectPanelSticking = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", True)
        ' Sidelite Operation chooses the direct-set code sets, adds -L or -R to lookup keys for
        ' venting sidelites and decides whether an SDLT leaf is Active or Stationary.
        ProjectSidelite = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
        ProjectGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        ProjectGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        GrooveDoesNotIntersectTheStile = False
        ' Any Raised Moulding answer other than None or empty sets this flag. It is read only when
        ' picking Wood Panel codes for Wood doors and for Fixed Extruded doors.
        If ProjectPanelRaisedMullion = "None" Or ProjectPanelRaisedMullion = "" Then
        Else
            GrooveDoesNotIntersectTheStile = True
        End If
        ' Only the Performance Divided Lites grille changes any choice here, and only for 1 3/4"
        ' floating doors: their perimeter, intermediate and wood panel codes.
        ProjectGrilleType = CommonConstants.GetGrilleAppBackEndValue(oWindow.Grilleapp)
        ' Multi-slide and sliding doors are kept out of the floating family; pivot doors change
        ' the hardware lookup key and are excluded from the VistaLuxe panel codes.
        WindowIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(oWindow)
        WindowIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        WindowIsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(oWindow)
        ' Reset before the scan. The inswing S and SDLT width tests against 2.625 read
        ' StileRailOverallWidth, so a part without a width instruction fails those tests as well.
        StileRailOverallWidth = 0
        BorderSize = 0
        ' Scans the part's instructions in order. The first width instruction found decides the
        ' border, whether it is a perimeter or an intermediate one, even when it does not match
        ' the kind of member named in oSubunit.
        For Each oStileRailPartInstruc As MultilevelBomInstruction In oStileRailPart.Instructions
            Select Case oStileRailPartInstruc.Name
                Case "Overall Rail Width", "Overall Stile Width"
                    'Not Stile's Overall Width or Rail's Overall Width, rather BorderSize from the first edge of sticking to the edge of the stile or rail
                    'should be compared to edge of panel
                    StileRailOverallWidth = CSng(oStileRailPartInstruc.Value)
                    ' Example: a 2.5 wide stile with 0.5 sticking gives a 2.0 border. Only the
                    ' first width instruction found is used. With none, both values stay 0, which
                    ' matches no border size tested below and ends as 9999. CSng throws when the
                    ' instruction value is not numeric text.
                    BorderSize = StileRailOverallWidth - SRPanelStickingWidth
                    Exit For
                Case "Overall Intermediate Rail Width", "Overall Intermediate Stile Width"
                    'Intermediate members have sticking on both edges
                    StileRailOverallWidth = CSng(oStileRailPartInstruc.Value)
                    ' Example: a 2.75 wide intermediate rail with 0.5 sticking gives 2.75 - 1.0 =
                    ' 1.75.
                    BorderSize = (StileRailOverallWidth - SRPanelStickingWidth * 2)
                    Exit For
            End Select
        Next
        ' TestProfile starts as the Sash Material answer. Only Wood, Extruded, Clad, Wood Floating
        ' Panel and Craftsman select codes below; any other value ends as 9999.
        TestProfile = ProjectSashMaterialValue
        ' Craftsman is tested first, so a Craftsman model takes the Craftsman tables whatever the
        ' Sash Material answer is.
        If ProjectType = "Craftsman" Then
            TestProfile = "Craftsman"
        ElseIf ProjectSashMaterialValue = "Wood" And Not (ProjectPanelType = "Full Lite" Or ProjectPanelType = "" Or ProjectSashConstruction.Contains("Fixed") Or ProjectPanelType = "1 Lite Over 1 Lite" And ProjectSashConstruction = "" Or WindowIsMultiSlide Or WindowIsSlidingDoor) Then
            TestProfile = "Wood Floating Panel"
        ElseIf ProjectSashMaterialValue = "" And ProjectSidelite = "Fixed - Direct Set" Then
            ' This path sets Wood directly, so the floating test above is not applied to it; any
            ' model other than Ultra, including an empty one, gets Wood.
            If ProjectType = "Ultra" Then
                TestProfile = "Extruded"
            Else
                TestProfile = "Wood"
            End If
        End If
        'Determine whether the Stile or Rail is Subdivided (By any Grid, MidRail or MidStile)...
        'First Store and determine All Glass and Wood Panel SubUnits inside the stile/rail edges
        Dim oSubUnitSections As New List(Of AWindow)
        ' Glass subunits are listed before wood panels, and the rough machining text follows this
        ' order.
        oSubUnitSections.AddRange(CommonConstants.FindSubUnits(oParentSlab, "Glass"))
        ' Later tests tell the two kinds apart with SubUnitName.Contains("Glass"), so a subunit
        ' found here whose name lacks that word is handled as a wood panel.
        oSubUnitSections.AddRange(CommonConstants.FindSubUnits(oParentSlab, "Wood Panel"))
        Dim sSubUnitName As String
        ' True for either perimeter stile. It gates hardware preparation, the Hinge edge word and
        ' the stile-only Extruded codes for inswing S and SDLT doors.
        Dim InteriorDividerOffToOneSide As Boolean
        Dim PartialRemovalOfSticking As Boolean
        Dim DividerOffToTheLeftSide As Boolean
        ' Start of a rough machining span along a stile, measured from the stile's StartY in the
        ' same units as the subunit coordinates.
        Dim DividerSubUnitWidth As Single
        ' End of that span; it is worked out only when the glass's parent is arched.
        Dim DividerSubUnitHeight As Single
        Dim DividerSubUnitEdge As AWindow
        Dim DividerParentWindow As AWindow
        ' Lookup key made from the Hinging answer and any venting sidelite suffix; it feeds the
        ' lookup that words the edge text.
        Dim RoughOpening As String
        ' Set when a subunit in the collected list is not glass, that is, when a wood panel
        ' reaches the perimeter member.
        Dim PartialRemoval As Boolean
        ' Set when a glass reaches the perimeter member. It changes the interior sticking text
        ' only when PartialRemoval is also set.
        Dim FullSubunitPartialRemoval As Boolean
        ' Slab subunits that fall inside this perimeter member's reach band, kept in the order
        ' they were found.
        Dim bPartialRemovalSubUnit As List(Of AWindow)
        ' Rough machining text appended to Partial Removal. Only stiles add to it, so it stays
        ' empty for rails.
        Dim PartialRemovalText As String
        ' Per-glass flags marking whether that glass has the lowest or the highest StartY among
        ' the collected subunits; both are set afresh for each glass before the comparison.
        Dim SmallerGlassFirst As Boolean, SmallerGlassSecond As Boolean

        ' Each member name has its own branch. A name not listed adds no instructions and returns
        ' 9999.
        sSubUnitName = oSubunit.SubUnitName
        Select Case sSubUnitName
            ' The perimeter branch is the only one that adds an edge instruction and a Sticking
            ' Group; it picks its code from hardware preparation, member name, border size and
            ' sticking.
            Case "Head Rail", "Sill Rail", "Left Stile", "Right Stile"
                ' Set here at the top of the branch so the flags and the text describe only the
                ' subunits found for this member.
                FullSubunitPartialRemoval = False
                PartialRemoval = False
                PartialRemovalText = ""
                bPartialRemovalSubUnit = New List(Of AWindow)
                ' The band reaches one sticking width past the member's inner edge. For the head
                ' rail, a subunit's EndY must exceed StartY - sticking width and stay below the
                ' rail's EndY. The sill rail and the stiles test StartY, StartX or EndX in the
                ' same way. Position along the member's length is not checked.
                For Each DividerSubUnitEdge In oSubUnitSections
                    'Only the Glass and Wood Panel SubUnits that reach into this stile/rail are collected
                    If sSubUnitName = "Head Rail" And DividerSubUnitEdge.EndY > oSubunit.StartY - SRPanelStickingWidth And DividerSubUnitEdge.EndY < oSubunit.EndY Then
                    ElseIf sSubUnitName = "Sill Rail" And DividerSubUnitEdge.StartY < oSubunit.EndY + SRPanelStickingWidth And DividerSubUnitEdge.StartY > oSubunit.StartY Then
                    ElseIf sSubUnitName = "Left Stile" And DividerSubUnitEdge.StartX < oSubunit.EndX + SRPanelStickingWidth And DividerSubUnitEdge.StartX > oSubunit.StartX Then
                    ElseIf sSubUnitName = "Right Stile" And DividerSubUnitEdge.EndX > oSubunit.StartX - SRPanelStickingWidth And DividerSubUnitEdge.EndX < oSubunit.EndX Then
                    Else
                        ' Each of the four tests names one member, so only the test for this
                        ' member can pass; a subunit failing it skips the Add below.
                        GoTo NextDividingSubUnitEdge
                    End If
                    bPartialRemovalSubUnit.Add(DividerSubUnitEdge)
NextDividingSubUnitEdge:
                Next
                ' Glass reaching the member sets FullSubunitPartialRemoval and, on stiles only,
                ' adds a rough machining span. Any other collected subunit, a wood panel, sets
                ' PartialRemoval. The two flags are combined when the interior sticking text is
                ' resolved.
                For Each DividerSubUnitEdge In bPartialRemovalSubUnit
                    ' Glass is recognised by name; String.Contains is case-sensitive, so only
                    ' names spelled with Glass this way count as glass.
                    If DividerSubUnitEdge.SubUnitName.Contains("Glass") Then
                        ' Set for each glass that reaches the member, rails included, even though
                        ' rails never get rough machining text.
                        FullSubunitPartialRemoval = True
                        If sSubUnitName = "Left Stile" Or sSubUnitName = "Right Stile" Then
                            SmallerGlassSecond = True 'added to cover the situation when there are more than 3 dividers.
                            SmallerGlassFirst = True
                            ' SmallerGlassFirst stays True only when no other collected subunit,
                            ' glass or wood panel, has a lower StartY. SmallerGlassSecond stays
                            ' True only when none has a higher one. Ties leave both set, and a
                            ' lone subunit keeps both True.
                            For Each ClassDividerSubUnit As AWindow In bPartialRemovalSubUnit
                                ' IsNot compares references, so the glass is not compared with
                                ' itself; the same object listed twice would also be skipped.
                                If ClassDividerSubUnit IsNot DividerSubUnitEdge Then
                                    If ClassDividerSubUnit.StartY < DividerSubUnitEdge.StartY Then SmallerGlassFirst = False
                                    If ClassDividerSubUnit.StartY > DividerSubUnitEdge.StartY Then SmallerGlassSecond = False 'when there are more than 3 dividers need to make sure the top most divider that's being analyzed isn't the smallest divider
                                End If
                            Next
                            ' The span is measured from the glass's parent window rather than from
                            ' the glass itself, using the parent's StartY, EndY and Shape.
                            DividerParentWindow = DividerSubUnitEdge.ParentWindow
                            If DividerParentWindow IsNot Nothing Then 'if this glass SubUnit edge doesn't have a parent then no rough machining text is added
                                ' The first span opens the text with the rough machining header,
                                ' and later spans follow after a comma, in collection order.
                                If PartialRemovalText = "" Then
                                    ' The header begins with a space and ends with a comma and a
                                    ' space, so it reads correctly when appended straight after
                                    ' Partial Removal.
                                    PartialRemovalText += " (Rough Machining, From Bottom), "
                                Else
                                    PartialRemovalText += ", "
                                End If
                                ' The span start is measured along the stile from its StartY:
                                ' parent StartY + sticking width - stile StartY. Example: a parent
                                ' at 20.0 with 0.5 sticking on a stile starting at 2.0 gives 18.5.
                                ' The subunit with the smallest StartY starts its span at 0
                                ' instead.
                                DividerSubUnitWidth = DividerParentWindow.StartY + SRPanelStickingWidth - oSubunit.StartY
                                ' The lowest glass's span starts at the stile's own start, so the
                                ' value just worked out is discarded for it.
                                If SmallerGlassFirst Then DividerSubUnitWidth = 0.0 'necessary for 3 glass divider case
                                ' Rounded to the nearest 1/64 (0.015625) before Num2Frac formats
                                ' it, then followed by an inch mark and " to ".
                                PartialRemovalText += CommonConstants.Num2Frac(MathHelpers.Round(DividerSubUnitWidth, 0.015625, GeneralMath.RoundDirection.Nearest)) & """ to "
                                If DividerParentWindow.Shape = WindowTypes.Arch Then
                                    ' For an arched parent, the span ends at parent EndY -
                                    ' sticking width - stile StartY, for example 60.0 - 0.5 - 2.0
                                    ' = 57.5. The subunit with the largest StartY instead runs to
                                    ' the full stile length, EndY - StartY. Other shapes get no
                                    ' end figure, only (See DWG).
                                    DividerSubUnitHeight = DividerParentWindow.EndY - SRPanelStickingWidth - oSubunit.StartY
                                    If SmallerGlassSecond Then DividerSubUnitHeight = oSubunit.EndY - oSubunit.StartY 'added to cover the situation when there are more than 3 dividers.
                                    PartialRemovalText += CommonConstants.Num2Frac(MathHelpers.Round(DividerSubUnitHeight, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                                Else
                                    PartialRemovalText += "(See DWG)"
                                End If
                            End If
                        End If
                    Else
                        ' Any collected subunit that is not glass comes from the Wood Panel
                        ' search, so this marks a wood panel reaching the member.
                        PartialRemoval = True
                    End If
                Next

                ' These flags come purely from the member name: Head Rail sets
                ' GrooveIntersectsTheStile, Sill Rail sets PartialRemovalOfSticking, and either
                ' stile sets InteriorDividerOffToOneSide. In this branch, wherever
                ' PartialRemovalOfSticking is tested it means the member is the sill rail.
                GrooveIntersectsTheStile = (sSubUnitName = "Head Rail")
                PartialRemovalOfSticking = (sSubUnitName = "Sill Rail")
                DividerOffToTheLeftSide = sSubUnitName.Contains("Rail")
                InteriorDividerOffToOneSide = sSubUnitName.Contains("Stile")
                ' A venting sidelite adds -L or -R to the hinging answer before the lookup; for
                ' example, SDLT with Venting - Hinge Left becomes SDLT-L.
                RoughOpening = ProjectHinging
                Select Case ProjectSidelite
                    Case "Venting - Hinge Left" : RoughOpening += "-L"
                    Case "Venting - Hinge Right" : RoughOpening += "-R"
                End Select
                ' Only an L or R result from this lookup changes the last words of the edge
                ' instruction. Anything else is worded as Stationary.
                Dim SashOpening As String = CommonConstants.PK_LookupAttribute(oWindow, "202", RoughOpening, oParentSlab.SubUnitName, ProjectOperation)
                ' Opening is tested only for Active and Inactive in the preparation rules below,
                ' so Stationary and any other looked-up value behave the same there.
                Dim Opening As String = ""
                'Match SDLT Opening logic from CutStockList Pack support macro
                Select Case ProjectHinging
                    ' The listed hinging codes give only Active or Stationary. Inactive can come
                    ' only from the lookup for other codes, and it matters only in the lock stile
                    ' test below.
                    Case "L", "R"
                        ' Plain left and right hinging makes the leaf Active whichever slab or
                        ' member this is.
                        Opening = "Active"
                    Case "SDLT"
                        If ProjectSidelite = "Venting - Hinge Left" Or ProjectSidelite = "Venting - Hinge Right" Then
                            Opening = "Active"
                        Else
                            Opening = "Stationary"
                        End If
                    Case "S"
                        Opening = "Stationary"
                    Case Else
                        ' Every occurrence of Slab is removed from the parent slab name and the
                        ' rest is trimmed before the lookup; for example, Slab 2 becomes 2.
                        Dim TempParentSlabName As String = Trim(Replace(oParentSlab.SubUnitName, "Slab", ""))
                        ' Only this lookup receives the trimmed slab name; the other two lookups
                        ' get the name with Slab still in it.
                        Opening = CommonConstants.PK_LookupAttribute(oWindow, "287", ProjectHinging, TempParentSlabName, ProjectOperation)
                End Select
                Dim StileHardwarePrep As String = ""
                ' Hardware preparation applies to stiles only. Rails always keep an empty
                ' StileHardwarePrep, which sends them to the unprepared codes below.
                If InteriorDividerOffToOneSide Then
                    ' The hardware key repeats the venting suffix used for RoughOpening and then
                    ' appends the parent slab name.
                    Dim StileHalfEdgeHardwareKey As String = ProjectHinging
                    Select Case ProjectSidelite
                        Case "Venting - Hinge Left" : StileHalfEdgeHardwareKey += "-L"
                        Case "Venting - Hinge Right" : StileHalfEdgeHardwareKey += "-R"
                    End Select
                    ' Key example: hinging L, no venting sidelite and a parent slab named Slab 1
                    ' give L-Slab 1.
                    StileHalfEdgeHardwareKey += "-" & oParentSlab.SubUnitName
                    'Use Panel Operation for Slab Height and Width Hardware Lookup
                    Dim sOperation As String = ProjectOperation
                    ' The -PivotDoor suffix is used only for this lookup. ProjectOperation itself
                    ' stays unchanged for every later comparison.
                    If WindowIsPivotDoor = True Then
                        sOperation = sOperation + "-PivotDoor"
                    End If
                    ' The result is compared with Lock Stile and Hinge Stile; any other result,
                    ' including an empty one, leaves StileHardwarePrep empty, and the stile is
                    ' then edged as Hinge and profiled as unprepared.
                    Dim MortiseLockingType As String = CommonConstants.PK_LookupAttribute(oWindow, "268", sOperation, StileHalfEdgeHardwareKey, sSubUnitName)
                    ' Door Hardware text that mentions Casement never counts as multipoint, even
                    ' if it also says Multi-Point.
                    Dim MultipointLock As Boolean = ProjectDoorHardware.Contains("Multi-Point") And Not ProjectDoorHardware.Contains("Casement")
                    ' Matched as a substring, so any Door Hardware text containing w/ 2 Point
                    ' Flush Bolt counts, without the Casement exception that multipoint has.
                    Dim TwoPointFlushBolt As Boolean = ProjectDoorHardware.Contains("w/ 2 Point Flush Bolt")
                    ' A lock stile gets no preparation when the leaf is Active or Inactive and the
                    ' Astragal answer is No Astragal - 1/2" Gap. In that case StileHardwarePrep
                    ' stays empty and the stile edge is marked Hinge.
                    If MortiseLockingType = "Lock Stile" And Not ((Opening = "Active" Or Opening = "Inactive") And ProjectDoorFingerjoints = "No Astragal - 1/2"" Gap") Then
                        ' And binds tighter than Or here. MPT is chosen for multipoint hardware on
                        ' an Active or Inactive leaf, or for an Inactive leaf with a two-point
                        ' flush bolt. Every other lock stile gets SPT.
                        If MultipointLock And (Opening = "Active" Or Opening = "Inactive") Or Opening = "Inactive" And TwoPointFlushBolt Then
                            ' Example: once past the astragal test, a lock stile on an Active leaf
                            ' with Multi-Point hardware gets MPT, and an Inactive leaf with a
                            ' two-point flush bolt gets MPT even without Multi-Point.
                            StileHardwarePrep = "MPT"
                        Else
                            ' Example: a lock stile on a Stationary leaf always gets SPT here, as
                            ' does an Active leaf whose hardware is not multipoint, unless the
                            ' inswing S 2.625 rule below clears it.
                            StileHardwarePrep = "SPT"
                        End If
                        ' An inswing S door with a 2.625 wide stile drops the preparation again,
                        ' so that stile is edged as Hinge and profiled as unprepared.
                        If ProjectOperation = "Inswing" And ProjectHinging = "S" And CommonConstants.SinglesAreEqual(StileRailOverallWidth, 2.625) Then
                            StileHardwarePrep = ""
                        End If
                    ElseIf MortiseLockingType = "Hinge Stile" And ProjectOperation = "Inswing" And ProjectHinging = "SDLT" AndAlso (Not CommonConstants.SinglesAreEqual(StileRailOverallWidth, 2.625) And StileRailOverallWidth > 2.625 And Not (ProjectSidelite = "Venting - Hinge Left" Or ProjectSidelite = "Venting - Hinge Right")) Then
                        'Concealed SPT - SDLT
                        StileHardwarePrep = "SPT"
                    End If
                End If

                'Assembly Variables
                Dim IntermediateStile As String
                ' Edge text examples: an impact MPT stile on an inswing door whose lookup gave L
                ' reads MPT-IP Inswing Hinge Left. A head rail on an outswing door with any other
                ' lookup result reads Top Outswing Stationary. Non-impact MPT stiles and all SPT
                ' stiles keep the prep code as their first word.
                IntermediateStile = StileHardwarePrep
                ' Rails never receive a prep code, so for them only the Bottom and Top cases can
                ' apply; a rail other than the head or sill rail never reaches this branch.
                If InteriorDividerOffToOneSide And IsImpactWindow And IntermediateStile = "MPT" Then
                    IntermediateStile = "MPT-IP"
                ElseIf InteriorDividerOffToOneSide And IntermediateStile = "" Then
                    IntermediateStile = "Hinge"
                ElseIf PartialRemovalOfSticking Then
                    IntermediateStile = "Bottom"
                ElseIf GrooveIntersectsTheStile Then
                    IntermediateStile = "Top"
                End If

                Dim NumberOfInteriorPanelGroovesOnStile As String = "Stationary"
                ' This holds Hinge Left, Hinge Right or Stationary from the lookup above, and it
                ' becomes the last words of the edge instruction.
                Select Case SashOpening
                    Case "L"
                        NumberOfInteriorPanelGroovesOnStile = "Hinge Left"
                    Case "R"
                        NumberOfInteriorPanelGroovesOnStile = "Hinge Right"
                End Select
                ' Example: an unprepared left stile on an outswing door whose lookup gave R reads
                ' Hinge Outswing Hinge Right.
                IntermediateStile += " " & ProjectOperation & " " & NumberOfInteriorPanelGroovesOnStile
                ' The edge instruction is added before any code is chosen, so every perimeter
                ' member gets it even when the code ends as 9999.
                AddNewPartInstruction(oStileRailPart, "Stile/Rail Edge", IntermediateStile)

                'Assign Interior Sticking Instruction
                Dim StileRailInteriorSticking As String = ""
                ' PanelStickingDimensions becomes the Sticking Group text. A family or thickness
                ' with no case leaves it empty, and it is still passed to that call at the end of
                ' the branch.
                Dim PanelStickingDimensions As String = ""
                StileRailInteriorSticking = ""
                PanelStickingDimensions = ""
                ' Each family narrows the choice by thickness, sidelite, hardware prep, operation,
                ' impact and sticking. A combination with no code left leaves TestProfileSticking
                ' empty, which ends as 9999. An empty Panel Sticking answer is treated as Beveled
                ' Sticking.
                Select Case TestProfile
                    ' Plain wood uses two table sets: direct-set sidelites keyed by border size,
                    ' and every other door keyed by hardware prep and member name with no border
                    ' test at all.
                    Case "Wood"
                        ' Fixed - Direct Set sidelites use the D/S SDLT codes, which depend only
                        ' on border size. The sill rail needs 1.1875 (1.234375 for 2 1/4"), and
                        ' any member with a 0.5 border, the sill rail included, takes the second
                        ' set.
                        If ProjectSidelite = "Fixed - Direct Set" Then
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    PanelStickingDimensions = "Wood, 1 3/4"", D/S SDLT"
                                    ' Example: a 1 3/4" sill rail 1.6875 wide with 0.5 sticking
                                    ' has a 1.1875 border and with Beveled sticking gets 2777; a
                                    ' stile with a 0.5 border gets 2754.
                                    If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.1875) Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "2777"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "2879"
                                            Case "Square Sticking"
                                                TestProfileSticking = "2878"
                                        End Select
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "2754"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "2877"
                                            Case "Square Sticking"
                                                TestProfileSticking = "2876"
                                        End Select
                                    End If
                                ' A 2 1/4" sill rail needs 1.234375; at 1.1875 it matches neither
                                ' test here and ends as 9999.
                                Case "2 1/4"""
                                    PanelStickingDimensions = "Wood, 2 1/4"", D/S SDLT"
                                    If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.234375) Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "6875"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "2883"
                                            Case "Square Sticking"
                                                TestProfileSticking = "2882"
                                        End Select
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "6876"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "2881"
                                            Case "Square Sticking"
                                                TestProfileSticking = "2880"
                                        End Select
                                    End If
                            End Select
                        Else
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    PanelStickingDimensions = "Wood, 1 3/4"", Full Lite/Fixed"
                                    ' Within Full Lite/Fixed wood, MPT and SPT can only be stiles,
                                    ' and the sill rail takes the PartialRemovalOfSticking codes.
                                    ' The head rail and unprepared stiles take the last set.
                                    If StileHardwarePrep = "MPT" Then
                                        ' Example: a 1 3/4" outswing MPT stile with Beveled
                                        ' sticking gets 1649 on an impact door and 1646 otherwise;
                                        ' its Ovolo and Square codes do not depend on impact.
                                        If ProjectOperation = "Outswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    If IsImpactWindow Then
                                                        TestProfileSticking = "1649"
                                                    Else
                                                        TestProfileSticking = "1646"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6489"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6488"
                                            End Select
                                        ElseIf ProjectOperation = "Inswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    If IsImpactWindow Then
                                                        TestProfileSticking = "1755"
                                                    Else
                                                        TestProfileSticking = "1754"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6495"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6494"
                                            End Select
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        ' For 1 3/4" SPT stiles every sticking type splits on
                                        ' Concealed Shoot Bolts, while impact plays no part.
                                        If ProjectOperation = "Outswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    ' Concealed Shoot Bolts anywhere in the Door
                                                    ' Hardware text selects a separate SPT code for
                                                    ' every sticking type.
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "6945"
                                                    Else
                                                        ' Example: an outswing SPT stile with Beveled
                                                        ' sticking gets 6945 when the Door Hardware text
                                                        ' names Concealed Shoot Bolts and 1648 otherwise.
                                                        TestProfileSticking = "1648"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "7526"
                                                    Else
                                                        TestProfileSticking = "6491"
                                                    End If
                                                Case "Square Sticking"
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "7527"
                                                    Else
                                                        TestProfileSticking = "6490"
                                                    End If
                                            End Select
                                        ElseIf ProjectOperation = "Inswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "6944"
                                                    Else
                                                        TestProfileSticking = "1753"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "7524"
                                                    Else
                                                        TestProfileSticking = "6493"
                                                    End If
                                                Case "Square Sticking"
                                                    If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                        TestProfileSticking = "7525"
                                                    Else
                                                        TestProfileSticking = "6492"
                                                    End If
                                            End Select
                                        End If
                                    ElseIf PartialRemovalOfSticking Then
                                        ' Reached only by the sill rail, because members with a
                                        ' prep code were handled above and only the sill rail sets
                                        ' PartialRemovalOfSticking.
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "1627"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "6487"
                                            Case "Square Sticking"
                                                TestProfileSticking = "6486"
                                        End Select
                                    Else
                                        ' Reached by the head rail and by stiles whose prep stayed
                                        ' empty. Example: Beveled sticking gives both 1609.
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "1609"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "6485"
                                            Case "Square Sticking"
                                                TestProfileSticking = "6484"
                                        End Select
                                    End If
                                ' 2 1/4" wood follows the 1 3/4" layout, but its SPT codes ignore
                                ' Concealed Shoot Bolts and split only by operation.
                                Case "2 1/4"""
                                    PanelStickingDimensions = "Wood, 2 1/4"", Full Lite/Fixed"
                                    If StileHardwarePrep = "MPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    If IsImpactWindow Then
                                                        TestProfileSticking = "1544"
                                                    Else
                                                        TestProfileSticking = "1543"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6483"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6482"
                                            End Select
                                        ElseIf ProjectOperation = "Inswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    If IsImpactWindow Then
                                                        TestProfileSticking = "6777"
                                                    Else
                                                        TestProfileSticking = "6778"
                                                    End If
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6497"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6496"
                                            End Select
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    TestProfileSticking = "1542"
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6481"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6480"
                                            End Select
                                        ElseIf ProjectOperation = "Inswing" Then
                                            Select Case ProjectPanelSticking
                                                Case "", "Beveled Sticking"
                                                    TestProfileSticking = "6779"
                                                Case "Ovolo Sticking"
                                                    TestProfileSticking = "6499"
                                                Case "Square Sticking"
                                                    TestProfileSticking = "6498"
                                            End Select
                                        End If
                                    ElseIf PartialRemovalOfSticking Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                ' Example: a 2 1/4" sill rail with Square sticking
                                                ' gets 6476, whatever its border size.
                                                TestProfileSticking = "1538"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "6477"
                                            Case "Square Sticking"
                                                TestProfileSticking = "6476"
                                        End Select
                                    Else
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                ' The head rail and unprepared stiles share these
                                                ' codes, so in plain wood they differ from each
                                                ' other only in their edge text.
                                                TestProfileSticking = "1541"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "6479"
                                            Case "Square Sticking"
                                                TestProfileSticking = "6478"
                                        End Select
                                    End If
                                Case "2 3/4"""
                                    PanelStickingDimensions = "Wood, 2 3/4"", Full Lite/Fixed"
                                    ' 2 3/4" wood does not split MPT by operation or impact and
                                    ' has no SPT set, so an SPT stile falls to the last set.
                                    If StileHardwarePrep = "MPT" Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                ' Example: a 2 3/4" MPT stile with Beveled sticking
                                                ' gets 7531 on any operation, impact or not.
                                                TestProfileSticking = "7531"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "7556"
                                            Case "Square Sticking"
                                                TestProfileSticking = "7553"
                                        End Select
                                    ElseIf PartialRemovalOfSticking Then
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "7533"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "7558"
                                            Case "Square Sticking"
                                                TestProfileSticking = "7555"
                                        End Select
                                    Else
                                        Select Case ProjectPanelSticking
                                            Case "", "Beveled Sticking"
                                                TestProfileSticking = "7532"
                                            Case "Ovolo Sticking"
                                                TestProfileSticking = "7557"
                                            Case "Square Sticking"
                                                TestProfileSticking = "7554"
                                        End Select
                                    End If
                            End Select
                        End If
                    ' Extruded codes are keyed on border size; a border missing from the active
                    ' table leaves the code empty.
                    Case "Extruded"
                        'Stile Rail Sticking Instruction - Extruded
                        If ProjectSidelite = "Fixed - Direct Set" Then
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    PanelStickingDimensions = "Extruded, 1 3/4"", D/S SDLT"
                                    ' Only a 0.5 border has a 1 3/4" direct-set Extruded code, so
                                    ' the sill rail gets one only if its border is also 0.5, and
                                    ' Panel Sticking is not consulted.
                                    If CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then TestProfileSticking = "1614"
                                Case "2 1/4"""
                                    PanelStickingDimensions = "Extruded, 2 1/4"", D/S SDLT"
                                    ' For 2 1/4", Inswing takes 6877 and every other operation
                                    ' answer, Outswing or not, takes 7579.
                                    If CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                        If ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "6877"
                                        Else
                                            TestProfileSticking = "7579"
                                        End If
                                    End If
                            End Select
                        Else
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    PanelStickingDimensions = "Extruded, 1 3/4"", Full Lite/Fixed"
                                    ' This inswing S or SDLT stile case with a 2.3125 border is
                                    ' tested before the hardware prep, so it wins even for an MPT
                                    ' or SPT stile.
                                    If InteriorDividerOffToOneSide AndAlso ProjectOperation = "Inswing" AndAlso (ProjectHinging = "S" Or ProjectHinging = "SDLT") AndAlso CommonConstants.SinglesAreEqual(BorderSize, 2.3125) Then
                                        TestProfileSticking = "1983"
                                    ElseIf StileHardwarePrep = "MPT" Then
                                        ' An MPT stile whose border is not 2.359375, 3.96875 or
                                        ' 5.4375 gets no code here and does not fall back to the
                                        ' border-only sizes below. With 0.5 sticking these borders
                                        ' come from stiles 2.859375, 4.46875 and 5.9375 wide.
                                        If CommonConstants.SinglesAreEqual(BorderSize, 2.359375) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1986"
                                                Else
                                                    ' Example: a non-impact outswing MPT stile 2.859375
                                                    ' wide with 0.5 sticking has a 2.359375 border and
                                                    ' gets 1985.
                                                    TestProfileSticking = "1985"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = ""
                                                Else
                                                    TestProfileSticking = "1982"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    ' Example: an impact outswing MPT stile 4.46875 wide
                                                    ' with 0.5 sticking has a 3.96875 border and gets
                                                    ' 1763; on an inswing door it gets 1633.
                                                    TestProfileSticking = "1763"
                                                Else
                                                    TestProfileSticking = "1762"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1633"
                                                Else
                                                    TestProfileSticking = "1620"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.4375) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1611"
                                                Else
                                                    TestProfileSticking = "1607"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "6789"
                                                Else
                                                    TestProfileSticking = "1605"
                                                End If
                                            End If
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        ' SPT stiles have one size more than MPT, 2.0625, and only
                                        ' that size and 3.96875 split on Concealed Shoot Bolts;
                                        ' SPT never splits on impact.
                                        If CommonConstants.SinglesAreEqual(BorderSize, 2.0625) Then
                                            If ProjectOperation = "Outswing" Then
                                                If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                    TestProfileSticking = "6947"
                                                Else
                                                    TestProfileSticking = "6662"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                    TestProfileSticking = "6928"
                                                Else
                                                    TestProfileSticking = "1568"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2.359375) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "1984"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                TestProfileSticking = "1981"
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                            If ProjectOperation = "Outswing" Then
                                                If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                    TestProfileSticking = "6948"
                                                Else
                                                    TestProfileSticking = "1761"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                    TestProfileSticking = "6949"
                                                Else
                                                    TestProfileSticking = "1618"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.4375) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "1606"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                TestProfileSticking = "1604"
                                            End If
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2) Then
                                        ' From here on the border alone decides, for the head
                                        ' rail, the sill rail and unprepared stiles alike.
                                        ' Example: a head rail 2.5 wide with 0.5 sticking has a
                                        ' 2.0 border and gets 1612.
                                        TestProfileSticking = "1612"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2.203125) Then
                                        TestProfileSticking = "1987"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.90625) Then
                                        ' 3.90625 splits by member: the sill rail gets 6860 and
                                        ' any other unprepared member 1616.
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "6860"
                                        Else
                                            TestProfileSticking = "1616"
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.375) Then
                                        TestProfileSticking = "1602"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                        ' 6.9375 and 12.0 have codes only for the sill rail, so a
                                        ' head rail or unprepared stile with either border ends as
                                        ' 9999.
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "1622"
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 12.0) Then
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "1400"
                                        End If
                                    End If
                                Case "2 1/4"""
                                    PanelStickingDimensions = "Extruded, 2 1/4"", Full Lite/Fixed"
                                    ' The 2 1/4" Extruded table has the same shape as the 1 3/4"
                                    ' one with its own codes; here the 2.359375 impact MPT cases
                                    ' give an empty code for both operations.
                                    If InteriorDividerOffToOneSide AndAlso ProjectOperation = "Inswing" AndAlso (ProjectHinging = "S" Or ProjectHinging = "SDLT") AndAlso CommonConstants.SinglesAreEqual(BorderSize, 2.3125) Then
                                        TestProfileSticking = "6627"
                                    ElseIf StileHardwarePrep = "MPT" Then
                                        If CommonConstants.SinglesAreEqual(BorderSize, 2.359375) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = ""
                                                Else
                                                    TestProfileSticking = "6652"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = ""
                                                Else
                                                    TestProfileSticking = "6626"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    ' Example: a 2 1/4" impact outswing MPT stile with a
                                                    ' 3.96875 border gets 1715, and a non-impact one
                                                    ' gets 1713.
                                                    TestProfileSticking = "1715"
                                                Else
                                                    TestProfileSticking = "1713"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1555"
                                                Else
                                                    TestProfileSticking = "1703"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.4375) Then
                                            If ProjectOperation = "Outswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1565"
                                                Else
                                                    TestProfileSticking = "1566"
                                                End If
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If IsImpactWindow Then
                                                    TestProfileSticking = "1558"
                                                Else
                                                    TestProfileSticking = "1557"
                                                End If
                                            End If
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        ' At 2.0625 only the inswing SPT case checks Concealed
                                        ' Shoot Bolts; outswing always gets 6663.
                                        If CommonConstants.SinglesAreEqual(BorderSize, 2.0625) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "6663"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                If ProjectDoorHardware.Contains("Concealed Shoot Bolts") Then
                                                    TestProfileSticking = "6927"
                                                Else
                                                    TestProfileSticking = "6664"
                                                End If
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2.359375) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "6651"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                TestProfileSticking = "6625"
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "1711"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                TestProfileSticking = "1701"
                                            End If
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.4375) Then
                                            If ProjectOperation = "Outswing" Then
                                                TestProfileSticking = "1564"
                                            ElseIf ProjectOperation = "Inswing" Then
                                                TestProfileSticking = "1556"
                                            End If
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2) Then
                                        ' Example: an unprepared 2 1/4" member with a 5.375 border
                                        ' gets 1665, and with a 2.203125 border 6650.
                                        TestProfileSticking = "1561"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 2.203125) Then
                                        TestProfileSticking = "6650"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.90625) Then
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "6861"
                                        Else
                                            TestProfileSticking = "1709"
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.375) Then
                                        TestProfileSticking = "1665"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "1708"
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 12.0) Then
                                        If PartialRemovalOfSticking Then
                                            TestProfileSticking = "1567"
                                        End If
                                    End If
                                Case "2 3/4"""
                                    PanelStickingDimensions = "Extruded, 2 3/4"", Full Lite/Fixed"
                                    ' 2 3/4" Extruded has no SPT table and no operation or impact
                                    ' split, so an SPT stile falls through to the border-only
                                    ' tests below.
                                    If StileHardwarePrep = "MPT" Then
                                        If CommonConstants.SinglesAreEqual(BorderSize, 3.90625) Then
                                            TestProfileSticking = "7543"
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.375) Then
                                            TestProfileSticking = "7534"
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                            TestProfileSticking = "7544"
                                        End If
                                    ElseIf PartialRemovalOfSticking Then
                                        ' The sill rail has its own 2 3/4" codes, and 12.0 appears
                                        ' only here; a sill rail with a 3.90625 border gets no
                                        ' code.
                                        If CommonConstants.SinglesAreEqual(BorderSize, 5.375) Then
                                            TestProfileSticking = "7567"
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                            TestProfileSticking = "7529"
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 12.0) Then
                                            TestProfileSticking = "7565"
                                        End If
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.90625) Then
                                        ' Example: a head rail or unprepared stile with a 5.375
                                        ' border gets 7528, and an SPT stile with 6.9375 gets
                                        ' 7542.
                                        TestProfileSticking = "7541"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.375) Then
                                        TestProfileSticking = "7528"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                        TestProfileSticking = "7542"
                                    End If
                            End Select
                        End If
                    ' Clad has no Fixed - Direct Set split and codes only for 1 3/4". Prepared
                    ' stiles need a 3.96875 border.
                    Case "Clad"
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                PanelStickingDimensions = "Clad, 1 3/4"", Full Lite/Fixed"
                                ' Both MPT and SPT stiles need a 3.96875 border; other sizes give
                                ' them no code, and the inswing impact MPT case is empty.
                                If StileHardwarePrep = "MPT" Then
                                    If CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                        If ProjectOperation = "Outswing" Then
                                            If IsImpactWindow Then
                                                TestProfileSticking = "1645"
                                            Else
                                                TestProfileSticking = "1643"
                                            End If
                                        ElseIf ProjectOperation = "Inswing" Then
                                            If IsImpactWindow Then
                                                TestProfileSticking = ""
                                            Else
                                                TestProfileSticking = "1619"
                                            End If
                                        End If
                                    End If
                                ElseIf StileHardwarePrep = "SPT" Then
                                    If CommonConstants.SinglesAreEqual(BorderSize, 3.96875) Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1644"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1756"
                                        End If
                                    End If
                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.90625) Then
                                    ' 3.90625 applies to any unprepared member, head rail and sill
                                    ' rail included.
                                    TestProfileSticking = "1615"
                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                    'Bottom Rail Sticking only Instruction
                                    If PartialRemovalOfSticking Then
                                        ' A head rail or unprepared stile with a 6.9375 border
                                        ' gets no code.
                                        TestProfileSticking = "1617"
                                    End If
                                End If
                        End Select
                    Case "Wood Floating Panel"
                        ' Set before the branches so floating panels get interior sticking. An
                        ' unprepared member with no wood panel reaching it switches to the plain
                        ' code and drops the instruction.
                        StileRailInteriorSticking = "Yes"
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                ' Performance Divided Lites changes both the 1 3/4" floating codes
                                ' and the Sticking Group label, which gains SIRP.
                                If ProjectGrilleType = "Performance Divided Lites" Then
                                    PanelStickingDimensions = "Wood, 1 3/4"", Floating, SIRP"
                                    ' Impact MPT is tested before plain MPT; SPT stiles have no
                                    ' impact split.
                                    If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1581"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1587"
                                        End If
                                    ElseIf StileHardwarePrep = "MPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1583"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1589"
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1585"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1596"
                                        End If
                                    Else
                                        ' Example: an unprepared head rail that a wood panel
                                        ' reaches gets 1591 and keeps Yes for the resolution after
                                        ' the tables; without a wood panel it gets 1609 and no
                                        ' interior sticking instruction.
                                        TestProfileSticking = "1591"
                                        If Not PartialRemoval Then
                                            TestProfileSticking = "1609"
                                            StileRailInteriorSticking = ""
                                        End If
                                    End If
                                Else
                                    PanelStickingDimensions = "Wood, 1 3/4"", Floating"
                                    If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1580"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1586"
                                        End If
                                    ElseIf StileHardwarePrep = "MPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1582"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1588"
                                        End If
                                    ElseIf StileHardwarePrep = "SPT" Then
                                        If ProjectOperation = "Outswing" Then
                                            TestProfileSticking = "1584"
                                        ElseIf ProjectOperation = "Inswing" Then
                                            TestProfileSticking = "1590"
                                        End If
                                    Else
                                        ' Without divided lites the unprepared pair is 1650 when a
                                        ' wood panel reaches the member and 1652 otherwise.
                                        TestProfileSticking = "1650"
                                        If Not PartialRemoval Then
                                            TestProfileSticking = "1652"
                                            StileRailInteriorSticking = ""
                                        End If
                                    End If
                                End If
                            ' 2 3/4" floating doors share the 2 1/4" codes and the 2 1/4" Sticking
                            ' Group label.
                            Case "2 1/4""", "2 3/4"""
                                PanelStickingDimensions = "Wood, 2 1/4"", Floating"
                                If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                    If ProjectOperation = "Outswing" Then
                                        ' Example: a 2 3/4" impact outswing MPT stile gets 6790,
                                        ' the same code as a 2 1/4" one.
                                        TestProfileSticking = "6790"
                                    ElseIf ProjectOperation = "Inswing" Then
                                        TestProfileSticking = "6792"
                                    End If
                                ElseIf StileHardwarePrep = "MPT" Then
                                    If ProjectOperation = "Outswing" Then
                                        TestProfileSticking = "6791"
                                    ElseIf ProjectOperation = "Inswing" Then
                                        TestProfileSticking = "6793"
                                    End If
                                ElseIf StileHardwarePrep = "SPT" Then
                                    If ProjectOperation = "Outswing" Then
                                        TestProfileSticking = "6794"
                                    ElseIf ProjectOperation = "Inswing" Then
                                        TestProfileSticking = "6795"
                                    End If
                                Else
                                    TestProfileSticking = "6558"
                                    If Not PartialRemoval Then
                                        ' Prepared stiles here keep Yes whatever reaches them;
                                        ' only unprepared members switch code when no wood panel
                                        ' reaches them.
                                        TestProfileSticking = "6561"
                                        StileRailInteriorSticking = ""
                                    End If
                                End If
                        End Select
                    Case "Craftsman"
                        ' Craftsman sticking answers carry a Type letter. On a Fixed - Direct Set
                        ' sidelite, any other answer falls back to the plain wood D/S SDLT codes.
                        If ProjectSidelite = "Fixed - Direct Set" Then
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    ' Type B gets an empty code and so ends as 9999; Type A and
                                    ' Type C have their own direct-set codes.
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            PanelStickingDimensions = "Craftsman (Type A), 1 3/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.1875) Then
                                                TestProfileSticking = "6773"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "6774"
                                            End If
                                        Case "Beveled Sticking (Type B)"
                                            PanelStickingDimensions = "Craftsman (Type B), 1 3/4"", D/S SDLT"
                                            TestProfileSticking = ""
                                        Case "Mission Sticking (Type C)"
                                            PanelStickingDimensions = "Craftsman (Type C), 1 3/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.1875) Then
                                                TestProfileSticking = "6775"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "6776"
                                            End If
                                        ' Any other answer, plain Beveled, Ovolo, Square or empty,
                                        ' reuses the wood D/S SDLT label and only its Beveled
                                        ' codes. Example: Ovolo Sticking on a 1 3/4" Craftsman
                                        ' stile with a 0.5 border gets 2754, where plain wood
                                        ' would give 2877.
                                        Case Else
                                            PanelStickingDimensions = "Wood, 1 3/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.1875) Then
                                                TestProfileSticking = "2777"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "2754"
                                            End If
                                    End Select
                                Case "2 1/4"""
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            PanelStickingDimensions = "Craftsman (Type A), 2 1/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.234375) Then
                                                ' Example: a 2 1/4" Craftsman direct-set sill rail
                                                ' 1.734375 wide with 0.5 sticking has a 1.234375
                                                ' border and with Type A sticking gets 6878.
                                                TestProfileSticking = "6878"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "6879"
                                            End If
                                        Case "Beveled Sticking (Type B)"
                                            PanelStickingDimensions = "Craftsman (Type B), 2 1/4"", D/S SDLT"
                                            TestProfileSticking = ""
                                        Case "Mission Sticking (Type C)"
                                            PanelStickingDimensions = "Craftsman (Type C), 2 1/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.234375) Then
                                                TestProfileSticking = "6880"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "6881"
                                            End If
                                        Case Else
                                            PanelStickingDimensions = "Wood, 2 1/4"", D/S SDLT"
                                            If PartialRemovalOfSticking And CommonConstants.SinglesAreEqual(BorderSize, 1.234375) Then
                                                TestProfileSticking = "6875"
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 0.5) Then
                                                TestProfileSticking = "6876"
                                            End If
                                    End Select
                            End Select
                        Else
                            Select Case ProjectSpecies
                                Case "1 3/4"""
                                    ' Only the three Type answers have cases here, so any other
                                    ' Panel Sticking answer on a Craftsman door without a
                                    ' direct-set sidelite leaves both the code and the Sticking
                                    ' Group label empty.
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            ' Full Lite or Fixed construction uses the Full
                                            ' Lite/Fixed codes without interior sticking. Other
                                            ' Craftsman doors use the floating codes and set
                                            ' interior sticking.
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type A), 1 3/4"", Full Lite/Fixed"
                                                If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6780"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "6782"
                                                    End If
                                                ElseIf StileHardwarePrep = "MPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6781"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1878"
                                                    End If
                                                ElseIf StileHardwarePrep = "SPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6783"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1877"
                                                    End If
                                                Else
                                                    ' Unprepared Full Lite/Fixed Type A members share
                                                    ' one code and ignore which subunits reach them, and
                                                    ' they add no interior sticking instruction.
                                                    TestProfileSticking = "1876"
                                                End If
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type A), 1 3/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                                If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6797"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "6798"
                                                    End If
                                                ElseIf StileHardwarePrep = "MPT" Then
                                                    ' Plain MPT gets the same code for both operations,
                                                    ' but an operation other than Inswing or Outswing
                                                    ' still gets none.
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "1839"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1839"
                                                    End If
                                                ElseIf StileHardwarePrep = "SPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6799"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1838"
                                                    End If
                                                Else
                                                    TestProfileSticking = "1837" 'Craftsman (Concealed Ovolo)
                                                    If Not PartialRemoval Then
                                                        TestProfileSticking = "1855"
                                                        StileRailInteriorSticking = ""
                                                    End If
                                                End If
                                            End If
                                        Case "Beveled Sticking (Type B)"
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type B), 1 3/4"", Full Lite/Fixed"
                                                ' The 4.75 SPT inswing check uses the raw border
                                                ' size. For other prepared stiles the border is
                                                ' first raised by 1/16; for example 3.8125 + 0.0625
                                                ' = 3.875, which matches 1805. This change to
                                                ' BorderSize stays inside this branch, and nothing
                                                ' after it reads BorderSize.
                                                If StileHardwarePrep = "SPT" And ProjectOperation = "Inswing" And CommonConstants.SinglesAreEqual(BorderSize, 4.75) Then
                                                    TestProfileSticking = "1809"
                                                Else
                                                    If StileHardwarePrep = "MPT" Or StileHardwarePrep = "SPT" Then BorderSize += 0.0625
                                                    If CommonConstants.SinglesAreEqual(BorderSize, 2.0) Then
                                                        ' Example: an unprepared head rail with a 2.0
                                                        ' border, or an MPT stile at 1.9375 raised to 2.0,
                                                        ' gets an empty code and so 9999.
                                                        TestProfileSticking = ""
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.875) Then
                                                        TestProfileSticking = "1805"
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 4.8125) Then
                                                        ' Example: an MPT stile, or an outswing SPT stile,
                                                        ' with a 4.75 border is raised to 4.8125 and gets
                                                        ' 1808, while an inswing SPT stile of that border
                                                        ' took 1809 above.
                                                        TestProfileSticking = "1808"
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                                        TestProfileSticking = ""
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 8.5) Then
                                                        ' Example: an unprepared head rail or sill rail with
                                                        ' an 8.5 border gets 1807, and one with 6.9375 gets
                                                        ' an empty code.
                                                        TestProfileSticking = "1807"
                                                    End If
                                                End If
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type B), 1 3/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                                ' This is the same 1/16 adjustment for floating Type
                                                ' B, with 4.9375 as the unadjusted prepared size.
                                                ' Example: an SPT or MPT stile with a 4.0 border
                                                ' becomes 4.0625 and matches 1880.
                                                If StileHardwarePrep = "MPT" And CommonConstants.SinglesAreEqual(BorderSize, 4.9375) Then
                                                    TestProfileSticking = "1885"
                                                ElseIf StileHardwarePrep = "SPT" And ProjectOperation = "Inswing" And CommonConstants.SinglesAreEqual(BorderSize, 4.9375) Then
                                                    TestProfileSticking = "1884"
                                                Else
                                                    If StileHardwarePrep = "MPT" Or StileHardwarePrep = "SPT" Then BorderSize += 0.0625
                                                    ' Floating Type B never switches code for a missing
                                                    ' wood panel; its Yes is always left to the
                                                    ' resolution after the tables.
                                                    If CommonConstants.SinglesAreEqual(BorderSize, 4.0625) Then
                                                        TestProfileSticking = "1880"
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 5.0) Then
                                                        ' Example: an outswing SPT stile with a 4.9375
                                                        ' border misses both special cases, is raised to 5.0
                                                        ' and gets 1883, the same code as an unprepared
                                                        ' member with a 5.0 border.
                                                        TestProfileSticking = "1883"
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 7.125) Then
                                                        TestProfileSticking = ""
                                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 8.6875) Then
                                                        TestProfileSticking = "1881"
                                                    End If
                                                End If
                                            End If
                                        Case "Mission Sticking (Type C)"
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type C), 1 3/4"", Full Lite/Fixed"
                                                ' Full Lite/Fixed Type C leaves interior sticking
                                                ' empty for every member, so none of these codes
                                                ' adds that instruction.
                                                If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6784"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "6786"
                                                    End If
                                                ElseIf StileHardwarePrep = "MPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6785"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "6787"
                                                    End If
                                                ElseIf StileHardwarePrep = "SPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6788"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1813"
                                                    End If
                                                Else
                                                    TestProfileSticking = "1812" 'Craftsman (Concealed Cove)
                                                End If
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type C), 1 3/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                                If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6805"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "6806"
                                                    End If
                                                ElseIf StileHardwarePrep = "MPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "1892"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1892"
                                                    End If
                                                ElseIf StileHardwarePrep = "SPT" Then
                                                    If ProjectOperation = "Outswing" Then
                                                        TestProfileSticking = "6807"
                                                    ElseIf ProjectOperation = "Inswing" Then
                                                        TestProfileSticking = "1891"
                                                    End If
                                                Else
                                                    TestProfileSticking = "1890" '(Concealed Cove)
                                                    ' Only unprepared floating Type C members switch to
                                                    ' 6808 and drop interior sticking when no wood panel
                                                    ' reaches them.
                                                    If Not PartialRemoval Then
                                                        TestProfileSticking = "6808"
                                                        StileRailInteriorSticking = ""
                                                    End If
                                                End If
                                            End If
                                    End Select
                                ' As with 1 3/4", only the three Type answers have cases, and
                                ' there is no 2 3/4" case in either Craftsman perimeter table.
                                Case "2 1/4"""
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type A), 2 1/4"", Full Lite/Fixed"
                                                ' For 2 1/4" Craftsman, the interior sticking value
                                                ' is set from the panel style first and the code is
                                                ' picked afterwards. A No is written as the
                                                ' instruction unchanged, because only Yes is
                                                ' resolved further on.
                                                StileRailInteriorSticking = "No"
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type A), 2 1/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                            End If
                                            ' The code choice below is the same for both panel
                                            ' styles; only the label and the interior sticking
                                            ' value set above differ.
                                            If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "6802"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "6803"
                                                End If
                                            ElseIf StileHardwarePrep = "MPT" Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "1938"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "1938"
                                                End If
                                            ElseIf StileHardwarePrep = "SPT" Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "6804"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "1937"
                                                End If
                                            Else
                                                TestProfileSticking = "1936" 'Top and Bottom Rail
                                                ' When no wood panel reaches the member the value is
                                                ' cleared even if the style set it to No, so a Full
                                                ' Lite/Fixed member then gets no interior sticking
                                                ' instruction.
                                                If Not PartialRemoval Then
                                                    TestProfileSticking = "1929"
                                                    StileRailInteriorSticking = ""
                                                End If
                                            End If
                                        Case "Beveled Sticking (Type B)"
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type B), 2 1/4"", Full Lite/Fixed"
                                                StileRailInteriorSticking = "No"
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type B), 2 1/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                            End If
                                            ' The unadjusted special size is 4.75 for both panel
                                            ' styles, and MPT matches it on either operation; only
                                            ' SPT needs Inswing.
                                            If StileHardwarePrep = "MPT" And CommonConstants.SinglesAreEqual(BorderSize, 4.75) Then
                                                TestProfileSticking = "1954"
                                            ElseIf StileHardwarePrep = "SPT" And ProjectOperation = "Inswing" And CommonConstants.SinglesAreEqual(BorderSize, 4.75) Then
                                                TestProfileSticking = "1953"
                                            Else
                                                If StileHardwarePrep = "MPT" Or StileHardwarePrep = "SPT" Then BorderSize += 0.0625
                                                If CommonConstants.SinglesAreEqual(BorderSize, 2.0) Then
                                                    ' Example: an unprepared member with a 2.0 border
                                                    ' gets 1955; a prepared stile would need 1.9375 to
                                                    ' reach it after the 1/16 raise.
                                                    TestProfileSticking = "1955"
                                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.875) Then
                                                    ' 3.875 and 8.5 switch to their alternate code and
                                                    ' clear interior sticking when no wood panel reaches
                                                    ' the member; the other sizes keep the value set
                                                    ' from the panel style.
                                                    TestProfileSticking = "1941"
                                                    If Not PartialRemoval Then
                                                        TestProfileSticking = "1942"
                                                        StileRailInteriorSticking = ""
                                                    End If
                                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 4.8125) Then
                                                    TestProfileSticking = "1952"
                                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.9375) Then
                                                    TestProfileSticking = ""
                                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 8.5) Then
                                                    TestProfileSticking = "1943"
                                                    If Not PartialRemoval Then
                                                        TestProfileSticking = "1944"
                                                        StileRailInteriorSticking = ""
                                                    End If
                                                End If
                                            End If
                                        Case "Mission Sticking (Type C)"
                                            If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                                PanelStickingDimensions = "Craftsman (Type C), 2 1/4"", Full Lite/Fixed"
                                                StileRailInteriorSticking = "No"
                                            Else
                                                PanelStickingDimensions = "Craftsman (Type C), 2 1/4"", Floating"
                                                StileRailInteriorSticking = "Yes"
                                            End If
                                            If StileHardwarePrep = "MPT" And IsImpactWindow Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "6810"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "6811"
                                                End If
                                            ElseIf StileHardwarePrep = "MPT" Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "1958"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "1958"
                                                End If
                                            ElseIf StileHardwarePrep = "SPT" Then
                                                If ProjectOperation = "Outswing" Then
                                                    TestProfileSticking = "6812"
                                                ElseIf ProjectOperation = "Inswing" Then
                                                    TestProfileSticking = "1957"
                                                End If
                                            Else
                                                TestProfileSticking = "1956" 'Top and Bottom Rail
                                                If Not PartialRemoval Then
                                                    TestProfileSticking = "1948"
                                                    StileRailInteriorSticking = ""
                                                End If
                                            End If
                                    End Select
                            End Select
                        End If
                End Select
                ' Only Yes is refined here. A wood panel and glass both reaching the member gives
                ' Partial Removal plus any rough machining text from the stiles. A wood panel
                ' alone keeps Yes, and no wood panel gives No. Values of No or empty set by the
                ' profile choice pass through unchanged.
                If StileRailInteriorSticking = "Yes" Then
                    If PartialRemoval And FullSubunitPartialRemoval Then
                        StileRailInteriorSticking = "Partial Removal"
                        ' Rails never add rough machining text, so on a rail the value is Partial
                        ' Removal alone.
                        If PartialRemovalText <> "" Then StileRailInteriorSticking += PartialRemovalText
                    ElseIf Not PartialRemoval Then
                        StileRailInteriorSticking = "No"
                    End If
                End If
                ' Empty means the chosen code needs no interior sticking instruction.
                If StileRailInteriorSticking <> "" Then AddNewPartInstruction(oStileRailPart, "Stile/Rail Interior Sticking", StileRailInteriorSticking)

                'ASSEMBLY SASH - BOM REPORT
                AddNewAssembyInstruction(oPanelAssembly, "Sticking Group", PanelStickingDimensions)

            ' Intermediate members have sticking on both edges, so BorderSize here is width - 2 x
            ' sticking width. The loop records, separately for glass and for wood panels, whether
            ' a subunit ends on this member and whether one starts on it.
            Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3", "Intermediate Stile 1", "Intermediate Stile 2", "Intermediate Stile 3", "Intermediate Stile 4"
                'Determine whether Glass and Wood Panels reach the Edges.
                Dim GlassIsFullToEdge As Boolean, GlassIsPartialRemoval As Boolean, WoodPanelIsFullToEdge As Boolean, WoodPanelIsPartialRemoval As Boolean
                ' All four flags start False for this member and the scan below can only set them
                ' True, so one subunit on a side is enough to set a flag.
                GlassIsFullToEdge = False
                GlassIsPartialRemoval = False
                WoodPanelIsFullToEdge = False
                WoodPanelIsPartialRemoval = False
                ' Every glass and wood panel of the slab is tested; the order does not matter here
                ' because the flags only collect True values.
                For Each DividerSubUnitEdge In oSubUnitSections
                    ' End-edge test. For a stile, the subunit's EndX must lie strictly between
                    ' StartX - sticking width and EndX + sticking width, and either its StartY or
                    ' its EndY must fall inside the stile's Y span. Rails use the same test with X
                    ' and Y swapped. A subunit that runs past both ends of the member has neither
                    ' bound inside the span and is not counted.
                    If sSubUnitName.Contains("Stile") AndAlso (DividerSubUnitEdge.EndX > oSubunit.StartX - SRPanelStickingWidth And DividerSubUnitEdge.EndX < oSubunit.EndX + SRPanelStickingWidth) And (DividerSubUnitEdge.StartY >= oSubunit.StartY And DividerSubUnitEdge.StartY <= oSubunit.EndY Or DividerSubUnitEdge.EndY >= oSubunit.StartY And DividerSubUnitEdge.EndY <= oSubunit.EndY) Then
                    ElseIf sSubUnitName.Contains("Rail") AndAlso (DividerSubUnitEdge.EndY > oSubunit.StartY - SRPanelStickingWidth And DividerSubUnitEdge.EndY < oSubunit.EndY + SRPanelStickingWidth) And (DividerSubUnitEdge.StartX >= oSubunit.StartX And DividerSubUnitEdge.StartX <= oSubunit.EndX Or DividerSubUnitEdge.EndX >= oSubunit.StartX And DividerSubUnitEdge.EndX <= oSubunit.EndX) Then
                    Else
                        GoTo NextDividerSubUnitEdge
                    End If
                    'Past Here Only For SubUnits whose end edge lies on this Rail/Stile
                    If DividerSubUnitEdge.SubUnitName.Contains("Glass") Then
                        GlassIsFullToEdge = True
                    Else
                        WoodPanelIsFullToEdge = True
                    End If
' The GoTo above lands here rather than at Next, so every subunit also gets the start-edge test
' below, even when its end edge missed this member. One subunit can therefore set both an end-side
' flag and a start-side flag.
NextDividerSubUnitEdge:
                    ' The start-edge test mirrors the end-edge one: the subunit's StartX (stiles)
                    ' or StartY (rails) must lie strictly within one sticking width on either side
                    ' of the member, with the same overlap rule along its length.
                    If sSubUnitName.Contains("Stile") AndAlso (DividerSubUnitEdge.StartX < oSubunit.EndX + SRPanelStickingWidth And DividerSubUnitEdge.StartX > oSubunit.StartX - SRPanelStickingWidth) And (DividerSubUnitEdge.StartY >= oSubunit.StartY And DividerSubUnitEdge.StartY <= oSubunit.EndY Or DividerSubUnitEdge.EndY >= oSubunit.StartY And DividerSubUnitEdge.EndY <= oSubunit.EndY) Then
                    ElseIf sSubUnitName.Contains("Rail") AndAlso (DividerSubUnitEdge.StartY < oSubunit.EndY + SRPanelStickingWidth And DividerSubUnitEdge.StartY > oSubunit.StartY - SRPanelStickingWidth) And (DividerSubUnitEdge.StartX >= oSubunit.StartX And DividerSubUnitEdge.StartX <= oSubunit.EndX Or DividerSubUnitEdge.EndX >= oSubunit.StartX And DividerSubUnitEdge.EndX <= oSubunit.EndX) Then
                    Else
                        ' A subunit that fails the start-edge test goes straight to the next one.
                        GoTo NextDividerEdge
                    End If
                    'Past Here Only for SubUnits whose start edge lies on this Rail/Stile
                    If DividerSubUnitEdge.SubUnitName.Contains("Glass") Then
                        GlassIsPartialRemoval = True
                    Else
                        WoodPanelIsPartialRemoval = True
                    End If
NextDividerEdge:
                Next
                Dim GlassDimensions As String = ""
                Dim WoodPanelDimensions As String = ""
                GlassDimensions = ""
                WoodPanelDimensions = ""
                ' Wood intermediate codes depend only on thickness and sticking. Extruded codes
                ' need an exact border of 1.75, 3.375 or 6.75, or 1.75 or 3.75 for the VistaLuxe
                ' Collection.
                Select Case TestProfile
                    Case "Wood"
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                Select Case ProjectPanelSticking
                                    Case "", "Beveled Sticking"
                                        TestProfileSticking = "6764"
                                    Case "Ovolo Sticking"
                                        TestProfileSticking = "7501"
                                    Case "Square Sticking"
                                        TestProfileSticking = "7500"
                                End Select
                            Case "2 1/4"""
                                Select Case ProjectPanelSticking
                                    Case "", "Beveled Sticking"
                                        TestProfileSticking = "6765"
                                    Case "Ovolo Sticking"
                                        TestProfileSticking = "7503"
                                    Case "Square Sticking"
                                        TestProfileSticking = "7502"
                                End Select
                            Case "2 3/4"""
                                Select Case ProjectPanelSticking
                                    Case "", "Beveled Sticking"
                                        TestProfileSticking = "7546"
                                    Case "Ovolo Sticking"
                                        TestProfileSticking = "7559"
                                    Case "Square Sticking"
                                        TestProfileSticking = "7564"
                                End Select
                        End Select
                    Case "Extruded"
                        'Stile Rail Sticking Instruction - Extruded
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                ' Example: a 2.75 wide intermediate with 0.5 sticking has a 1.75
                                ' border and gets 6552 in this series, or 6736 outside it.
                                If oWindow.SeriesName = "VistaLuxe Collection" Then
                                    If CommonConstants.SinglesAreEqual(BorderSize, 1.75) Then
                                        TestProfileSticking = "6552"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.75) Then
                                        TestProfileSticking = "6554"
                                    End If
                                Else
                                    If CommonConstants.SinglesAreEqual(BorderSize, 1.75) Then
                                        TestProfileSticking = "6736"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.375) Then
                                        ' Example: an intermediate 4.375 wide with 0.5 sticking on
                                        ' both edges has a 3.375 border and gets 1600 outside
                                        ' VistaLuxe, but no code within it.
                                        TestProfileSticking = "1600"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.75) Then
                                        TestProfileSticking = "1621"
                                    End If
                                End If
                            Case "2 1/4"""
                                If oWindow.SeriesName = "VistaLuxe Collection" Then
                                    If CommonConstants.SinglesAreEqual(BorderSize, 1.75) Then
                                        TestProfileSticking = "6687"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.75) Then
                                        TestProfileSticking = "6688"
                                    End If
                                Else
                                    If CommonConstants.SinglesAreEqual(BorderSize, 1.75) Then
                                        TestProfileSticking = "6737"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.375) Then
                                        TestProfileSticking = "1562"
                                    ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.75) Then
                                        TestProfileSticking = "1563"
                                    End If
                                End If
                            ' 2 3/4" has no VistaLuxe split, so VistaLuxe doors of that thickness
                            ' share these codes.
                            Case "2 3/4"""
                                If CommonConstants.SinglesAreEqual(BorderSize, 1.75) Then
                                    TestProfileSticking = "7547"
                                ElseIf CommonConstants.SinglesAreEqual(BorderSize, 3.375) Then
                                    TestProfileSticking = "7548"
                                Else
                                    If CommonConstants.SinglesAreEqual(BorderSize, 6.75) Then
                                        TestProfileSticking = "7549"
                                    End If
                                End If
                        End Select
                    ' Clad intermediate members get no code and leave both sides empty, so they
                    ' add no instruction and end as 9999.
                    Case "Clad"
                    Case "Wood Floating Panel"
                        ' Floating-panel members start both sides at Yes so that an exception text
                        ' is always written, before any narrowing by what reaches the member.
                        GlassDimensions = "Yes"
                        WoodPanelDimensions = "Yes"
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                If ProjectGrilleType = "Performance Divided Lites" Then
                                    TestProfileSticking = "1593"
                                    ' The alternate code is used unless wood panels reach this
                                    ' member on both sides. Each side with no wood panel is then
                                    ' set to No, so the exception text below can never show Yes or
                                    ' Partial for that side.
                                    If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                        ' Example: an intermediate rail with a wood panel ending
                                        ' on it and only glass starting on it gets 1594 and its
                                        ' start side set to No; the end side stays Yes and, with
                                        ' no glass ending there, the text is B:Yes/T:No.
                                        TestProfileSticking = "1594"
                                        If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                        If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                    End If
                                Else
                                    TestProfileSticking = "1595"
                                    If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                        TestProfileSticking = "1560"
                                        If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                        If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                    End If
                                End If
                            Case "2 1/4"""
                                ' 2 1/4" floating intermediates have no Performance Divided Lites
                                ' split, and 2 3/4" floating intermediates keep both sides at Yes
                                ' with no code, so they write their exception text and still end
                                ' as 9999.
                                TestProfileSticking = "6581"
                                If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                    TestProfileSticking = "6796"
                                    If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                    If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                End If
                        End Select
                    Case "Craftsman"
                        Select Case ProjectSpecies
                            Case "1 3/4"""
                                ' 1 3/4" Craftsman with Fixed construction leaves both sides
                                ' empty, so no exception text is written for it.
                                If ProjectSashConstruction.Contains("Fixed") Then
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            ' Only Fixed construction is tested here, so a Full
                                            ' Lite 1 3/4" Craftsman door takes the branch below.
                                            ' Fixed Type A and Type C get a code regardless of
                                            ' border and of what reaches the member, while Type B
                                            ' gets an empty code.
                                            TestProfileSticking = "6882"
                                        Case "Beveled Sticking (Type B)"
                                            TestProfileSticking = ""
                                        Case "Mission Sticking (Type C)"
                                            TestProfileSticking = "6883"
                                    End Select
                                Else
                                    GlassDimensions = "Yes"
                                    WoodPanelDimensions = "Yes"
                                    Select Case ProjectPanelSticking
                                        Case "Ovolo Sticking (Type A)"
                                            TestProfileSticking = "1825"
                                            If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                                TestProfileSticking = "1827"
                                                If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                                If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                            End If
                                        Case "Beveled Sticking (Type B)"
                                            ' Type B does not narrow the sides by what reaches the
                                            ' member; both stay Yes and only the resolution below
                                            ' changes them. Example: a 4.625 wide member with 0.5
                                            ' sticking has a 3.625 border and gets an empty code.
                                            If CommonConstants.SinglesAreEqual(BorderSize, 3.625) Then
                                                TestProfileSticking = ""
                                            ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.625) Then
                                                TestProfileSticking = "1882"
                                            End If
                                        Case "Mission Sticking (Type C)"
                                            TestProfileSticking = "1886"
                                            If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                                TestProfileSticking = "6809"
                                                If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                                If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                            End If
                                    End Select
                                End If
                            Case "2 1/4"""
                                ' 2 1/4" Craftsman Full Lite or Fixed starts both sides at No, so
                                ' the exception text becomes No whatever reaches the member.
                                If ProjectPanelType = "Full Lite" Or ProjectSashConstruction.Contains("Fixed") Then
                                    GlassDimensions = "No"
                                    WoodPanelDimensions = "No"
                                Else
                                    GlassDimensions = "Yes"
                                    WoodPanelDimensions = "Yes"
                                End If
                                Select Case ProjectPanelSticking
                                    Case "Ovolo Sticking (Type A)"
                                        ' Example: a 2 1/4" Type A floating intermediate with wood
                                        ' panels on both sides gets 1934; with a panel on one side
                                        ' only it gets 1935 and the missing side becomes No.
                                        TestProfileSticking = "1934"
                                        If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                            TestProfileSticking = "1935"
                                            If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                            If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                        End If
                                    Case "Beveled Sticking (Type B)"
                                        ' 2 1/4" Type B uses 3.25 and 6.25 where 1 3/4" used 3.625
                                        ' and 6.625. Example: a 4.25 wide member with 0.5 sticking
                                        ' has a 3.25 border and gets 1940.
                                        If CommonConstants.SinglesAreEqual(BorderSize, 3.25) Then
                                            TestProfileSticking = "1940"
                                        ElseIf CommonConstants.SinglesAreEqual(BorderSize, 6.25) Then
                                            TestProfileSticking = "1945"
                                        End If
                                    Case "Mission Sticking (Type C)"
                                        TestProfileSticking = "1946"
                                        If Not (WoodPanelIsFullToEdge And WoodPanelIsPartialRemoval) Then
                                            TestProfileSticking = "6813"
                                            If Not WoodPanelIsFullToEdge Then GlassDimensions = "No"
                                            If Not WoodPanelIsPartialRemoval Then WoodPanelDimensions = "No"
                                        End If
                                End Select
                        End Select
                End Select

                ' Built from the two resolved sides and written as the member's interior sticking
                ' instruction.
                Dim RailStileFloatingPanelExceptions As String
                RailStileFloatingPanelExceptions = ""
                ' GlassDimensions and WoodPanelDimensions are not kept per material.
                ' GlassDimensions is resolved from what ends on this member (the ...FullToEdge
                ' flags), and WoodPanelDimensions from what starts on it (the ...PartialRemoval
                ' flags). Both stay empty for the Wood and Extruded profiles, so those members get
                ' no interior sticking instruction.
                If Not (GlassDimensions = "" And WoodPanelDimensions = "") Then
                    If GlassDimensions = "Yes" Then
                        ' The end side resolves as follows: wood and glass both ending here gives
                        ' Partial, no wood panel ending here gives No, and a wood panel alone
                        ' keeps Yes. A side already set to No by the profile choice is left as it
                        ' is, and an empty side becomes No.
                        If WoodPanelIsFullToEdge And GlassIsFullToEdge Then
                            GlassDimensions = "Partial"
                        ElseIf Not WoodPanelIsFullToEdge Then
                            GlassDimensions = "No"
                        End If
                    ElseIf GlassDimensions = "" Then
                        GlassDimensions = "No"
                    End If
                    ' The start side resolves the same way, using the start-edge flags: both wood
                    ' and glass starting here gives Partial, and no wood panel starting here gives
                    ' No.
                    If WoodPanelDimensions = "Yes" Then
                        If WoodPanelIsPartialRemoval And GlassIsPartialRemoval Then
                            WoodPanelDimensions = "Partial"
                        ElseIf Not WoodPanelIsPartialRemoval Then
                            WoodPanelDimensions = "No"
                        End If
                    ElseIf WoodPanelDimensions = "" Then
                        WoodPanelDimensions = "No"
                    End If
                    ' When both sides agree, a single value is written. Otherwise rails report the
                    ' end-edge side as B: and the start-edge side as T:, and stiles use L: and R:.
                    ' Example: on a rail where a wood panel and a glass both end and only a wood
                    ' panel starts, the text is B:Partial/T:Yes.
                    If GlassDimensions = WoodPanelDimensions Then
                        ' Example: both sides No gives No, so a floating member with no wood panel
                        ' on either side gets the single word No.
                        RailStileFloatingPanelExceptions = GlassDimensions
                    ElseIf sSubUnitName.Contains("Rail") Then
                        RailStileFloatingPanelExceptions = "B:" & GlassDimensions & "/T:" & WoodPanelDimensions
                    ElseIf sSubUnitName.Contains("Stile") Then
                        RailStileFloatingPanelExceptions = "L:" & GlassDimensions & "/R:" & WoodPanelDimensions
                    End If
                End If
                ' The instruction is skipped when empty, and NextPart still applies the 9999
                ' fallback.
                If RailStileFloatingPanelExceptions = "" Then GoTo NextPart
                ' Intermediate members add no edge or Sticking Group instruction; this is their
                ' only instruction.
                AddNewPartInstruction(oStileRailPart, "Stile/Rail Interior Sticking", RailStileFloatingPanelExceptions)
            ' Wood panels add the groove instruction first and then pick a code from the panel
            ' profile; they add no edge, interior sticking or Sticking Group instruction.
            Case "Wood Panel"
                ' The groove and its direction are joined with " - ". Either one alone is used as
                ' it is, and with neither, no groove instruction is added.
                Dim StileHalfEdgeGroove As String = ProjectPanelGroove
                If Not ProjectPanelGrooveDirection = "" Then
                    If Not StileHalfEdgeGroove = "" Then
                        StileHalfEdgeGroove += " - "
                    End If
                    StileHalfEdgeGroove += ProjectPanelGrooveDirection
                End If
                If Not StileHalfEdgeGroove = "" Then
                    ' The groove instruction does not depend on the family, so it is added even
                    ' when no panel code is found.
                    AddNewPartInstruction(oStileRailPart, "Wood Panel Grooves", StileHalfEdgeGroove)
                End If
                Select Case TestProfile
                    Case "Wood"
                        ' This flag comes from the Raised Moulding answer, not from the panel
                        ' geometry.
                        If GrooveDoesNotIntersectTheStile Then
                            ' With the moulding flag, 2 3/4" wood panels have no code, and neither
                            ' impact nor iWhichPart is consulted.
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "6893"
                                        Case "2 1/4"""
                                            TestProfileSticking = "6901"
                                    End Select
                                Case "Raised (Double Hip)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "6993"
                                        Case "2 1/4"""
                                            TestProfileSticking = "6995"
                                    End Select
                                Case "Flat"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            ' A flagged flat panel gets the plain code whatever
                                            ' the groove answer says, the same code an ungrooved
                                            ' unflagged panel gets.
                                            TestProfileSticking = "6897"
                                        Case "2 1/4"""
                                            TestProfileSticking = "6905"
                                    End Select
                            End Select
                        Else
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "6889"
                                        Case "2 1/4""", "2 3/4"""
                                            ' Impact 2 1/4" and 2 3/4" panels get one code for
                                            ' part 1 and another for any other iWhichPart value.
                                            If IsImpactWindow Then
                                                If iWhichPart = 1 Then
                                                    TestProfileSticking = "6914"
                                                Else
                                                    TestProfileSticking = "6920"
                                                End If
                                            Else
                                                ' Example: a non-impact 2 1/4" door with unflagged
                                                ' Raised (Beveled) panels gets 6904 for every
                                                ' iWhichPart value.
                                                TestProfileSticking = "6904"
                                            End If
                                    End Select
                                Case "Raised (Double Hip)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "6992"
                                        Case "2 1/4""", "2 3/4"""
                                            If IsImpactWindow Then
                                                If iWhichPart = 1 Then
                                                    TestProfileSticking = "6915"
                                                Else
                                                    TestProfileSticking = "6922"
                                                End If
                                            Else
                                                TestProfileSticking = "6994"
                                            End If
                                    End Select
                                Case "Flat"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            ' Any groove answer that mentions Exterior or Interior
                                            ' selects the grooved flat-panel code. Only a groove
                                            ' naming neither gets the plain code.
                                            If ProjectPanelGroove.Contains("Exterior") And ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6895"
                                            ElseIf ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6895"
                                            Else
                                                TestProfileSticking = "6897"
                                            End If
                                        Case "2 1/4""", "2 3/4"""
                                            If ProjectPanelGroove.Contains("Exterior") And ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6906"
                                            ElseIf ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6906"
                                            Else
                                                TestProfileSticking = "6905"
                                            End If
                                    End Select
                            End Select
                        End If
                    Case "Extruded"
                        ' VistaLuxe Collection doors that are not pivot doors take their own panel
                        ' codes. Other Extruded doors split on Fixed construction and then on the
                        ' Raised Moulding flag.
                        If oWindow.SeriesName = "VistaLuxe Collection" And Not WindowIsPivotDoor Then
                            ' VistaLuxe has no Double Hip codes, and its codes depend on neither
                            ' impact nor the moulding flag.
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "6982"
                                        Case "2 1/4""", "2 3/4"""
                                            TestProfileSticking = "6981"
                                    End Select
                                Case "Flat"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6977"
                                            Else
                                                TestProfileSticking = "6976"
                                            End If
                                        Case "2 1/4""", "2 3/4"""
                                            If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6980"
                                            Else
                                                TestProfileSticking = "6979"
                                            End If
                                    End Select
                            End Select
                        ElseIf ProjectSashConstruction.Contains("Fixed") Then
                            If GrooveDoesNotIntersectTheStile Then
                                Select Case ProjectPanelProfile
                                    Case "Raised (Beveled)"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                TestProfileSticking = "6909"
                                            Case "2 1/4""", "2 3/4"""
                                                TestProfileSticking = "6916"
                                        End Select
                                    Case "Raised (Double Hip)"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                TestProfileSticking = "6997"
                                            Case "2 1/4""", "2 3/4"""
                                                TestProfileSticking = "6999"
                                        End Select
                                    Case "Flat"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                    ' Example: a Fixed 1 3/4" flat panel with the
                                                    ' moulding flag and a groove mentioning Exterior
                                                    ' gets 6836; without the flag it would get 6975.
                                                    TestProfileSticking = "6836"
                                                Else
                                                    TestProfileSticking = "6913"
                                                End If
                                            Case "2 1/4""", "2 3/4"""
                                                If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                    TestProfileSticking = "6978"
                                                Else
                                                    TestProfileSticking = "6918"
                                                End If
                                        End Select
                                End Select
                            Else
                                Select Case ProjectPanelProfile
                                    Case "Raised (Beveled)"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                TestProfileSticking = "6911"
                                            Case "2 1/4""", "2 3/4"""
                                                TestProfileSticking = "6921"
                                        End Select
                                    Case "Raised (Double Hip)"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                TestProfileSticking = "6996"
                                            Case "2 1/4""", "2 3/4"""
                                                TestProfileSticking = "6998"
                                        End Select
                                    Case "Flat"
                                        Select Case ProjectSpecies
                                            Case "1 3/4"""
                                                If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                    TestProfileSticking = "6975"
                                                Else
                                                    ' An ungrooved 1 3/4" flat panel gets 6913 with or
                                                    ' without the moulding flag, and 2 1/4" and 2 3/4"
                                                    ' likewise get 6918 either way.
                                                    TestProfileSticking = "6913"
                                                End If
                                            Case "2 1/4""", "2 3/4"""
                                                If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                    TestProfileSticking = "6978"
                                                Else
                                                    TestProfileSticking = "6918"
                                                End If
                                        End Select
                                End Select
                            End If
                        Else
                            ' The remaining Extruded set has codes only for 1 3/4" and 2 1/4" and
                            ' has no Double Hip profile.
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            ' Example: a 2 3/4" Extruded door outside the
                                            ' VistaLuxe and Fixed paths gets no code for Raised
                                            ' (Beveled) panels.
                                            TestProfileSticking = "1657"
                                        Case "2 1/4"""
                                            TestProfileSticking = "1559"
                                    End Select
                                Case "Flat"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6832"
                                            Else
                                                TestProfileSticking = "6830"
                                            End If
                                        Case "2 1/4"""
                                            If ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6978"
                                            Else
                                                TestProfileSticking = "6831"
                                            End If
                                    End Select
                            End Select
                        End If
                    ' Clad wood panels get no code and end as 9999 after their groove instruction.
                    Case "Clad"
                    Case "Wood Floating Panel"
                        ' The Performance Divided Lites codes apply only to 1 3/4" doors. 2 1/4"
                        ' doors use the general floating codes, which have no 2 3/4" entries.
                        If ProjectGrilleType = "Performance Divided Lites" And ProjectSpecies = "1 3/4""" Then
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    ' Double Hip shares 7800 with the 1 3/4" floating code below,
                                    ' so divided lites change only the Beveled and Flat choices.
                                    TestProfileSticking = "6989"
                                Case "Raised (Double Hip)"
                                    TestProfileSticking = "7800"
                                Case "Flat"
                                    If ProjectPanelGroove.Contains("Exterior") And ProjectPanelGroove.Contains("Interior") Then
                                        TestProfileSticking = "6815"
                                    ElseIf ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                        TestProfileSticking = "6815"
                                    Else
                                        TestProfileSticking = "6891"
                                    End If
                            End Select
                        Else
                            Select Case ProjectPanelProfile
                                Case "Raised (Beveled)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            ' Example: a 2 1/4" floating door with Performance
                                            ' Divided Lites lands here and gets 6900 for Raised
                                            ' (Beveled); a 2 3/4" one gets no code.
                                            TestProfileSticking = "6888"
                                        Case "2 1/4"""
                                            TestProfileSticking = "6900"
                                    End Select
                                Case "Raised (Double Hip)"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            TestProfileSticking = "7800"
                                        Case "2 1/4"""
                                            TestProfileSticking = "7801"
                                    End Select
                                Case "Flat"
                                    Select Case ProjectSpecies
                                        Case "1 3/4"""
                                            If ProjectPanelGroove.Contains("Exterior") And ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "1848"
                                            ElseIf ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "1848"
                                            Else
                                                TestProfileSticking = "6891"
                                            End If
                                        Case "2 1/4"""
                                            If ProjectPanelGroove.Contains("Exterior") And ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6819"
                                            ElseIf ProjectPanelGroove.Contains("Exterior") Or ProjectPanelGroove.Contains("Interior") Then
                                                TestProfileSticking = "6819"
                                            Else
                                                TestProfileSticking = "6903"
                                            End If
                                    End Select
                            End Select
                        End If
                    Case "Craftsman"
                        ' Craftsman panels are keyed on the panel profile answer alone, and
                        ' thickness is not checked. Only the Type 3 flat panel differs for Fixed
                        ' construction.
                        Select Case ProjectPanelProfile
                            Case "1 1/4"" Hip Raised Panel (Type 1)"
                                ' Because thickness is not checked, the same Craftsman panel code
                                ' is used for 1 3/4" and 2 1/4" doors.
                                TestProfileSticking = "1843"
                            Case "1 3/4"" Hip Raised Panel (Type 10)"
                                TestProfileSticking = "1965"
                            Case "1 1/4"" Eased Raised Panel (Type 2)"
                                TestProfileSticking = "1849"
                            Case "1 3/4"" Eased Raised Panel (Type 2)"
                                TestProfileSticking = "1971"
                            Case "1 1/4"" Flat Panel (Type 3)"
                                If ProjectSashConstruction.Contains("Fixed") Then
                                    TestProfileSticking = "6884"
                                Else
                                    TestProfileSticking = "1847"
                                End If
                            Case "1 3/4"" Flat Panel (Type 11)"
                                TestProfileSticking = "1969"
                            Case "3/4"" Flat Panel (Type 4)"
                                TestProfileSticking = "1848"
                            Case "1 1/4"" Flat Panel (Type 4)"
                                TestProfileSticking = "1970"
                        End Select
                End Select
        End Select

' All branches meet here, including the intermediate branch when it has no exception text to
' write.
NextPart:
        ' 9999 is returned whenever no code was found. The cause can be an unlisted member name,
        ' family, thickness, border size or option combination, or an explicitly empty code.
        If TestProfileSticking = "" Then
            TestProfileSticking = "9999"
        End If
        ' The result is never empty: it is either a code from the tables or 9999.
        Return TestProfileSticking
    End Function

#End Region

#End Region

End Class
