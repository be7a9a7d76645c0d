' Builds the hardware entries of a multilevel bill of materials for casement and awning windows.
' It reads the window's configuration answers and finds the frame or mull assembly beside the
' window on each side. It then picks parts by product type, hinging letter, vintage, the coastal
' and egress answers and the window size. Frame-level parts go into a "Frame Hardware" assembly
' that joins the unit's Frame. Snubbers, tie bars and the lock drive go onto the side assemblies,
' and sash parts go onto each child named Sash. Location instructions are written once onto the
' unit node, and hardware parts on mull posts and sashes are copied into hardware sub-assemblies
' while the originals are tagged with a removal instruction.
#Region "Imports"
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports System.Math
#End Region


Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary


#Region "Hardware   -   Window"

    ''' <summary>
    ''' Coastal
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="oMLB"></param>
    ''' <remarks></remarks>
    Private Sub Hardware_Forgent_CasementAwning(ByVal SourceWindow As Window, ByVal oMLB As CommonLibrary.MultilevelBom)

        ' Each answer is looked up by section name and question name through
        ' GetQuestionCurrentBackEndValue. These three come from the "Unit" section. The Unit Type
        ' answer decides both the early exit and, at the end, which assemblies get hardware
        ' attached.
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim sVintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")

        ' Screen-only and glass-only orders have no frame or sash to carry hardware, so the method
        ' returns before touching the bill of materials.
        If sUnitType = "Screen Only" Or sUnitType = "Glass Only" Then Exit Sub

        ' This one instruction object is reused as the tag added to every original part that gets
        ' copied into a hardware sub-assembly, both on mull posts and on sashes. Its value text is
        ' passed as it stands.
        Dim oRemoveAssembly As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' The method works only on the node named "Unit"; any other node passed in leaves the tree
        ' unchanged. The Frame child is then looked up by name and may be Nothing.
        If oMLB.Name <> "Unit" Then Exit Sub
        Dim oUnit As CommonLibrary.MultilevelBom = oMLB
        Dim oFrame As CommonLibrary.MultilevelBom = oUnit("Frame")

        ' These defaults stand when the window belongs to no frame group; the fallback after the
        ' loop then fills them.
        Dim oWindowsList As New WindowList
        Dim oMullList As New MullList
        Dim oMasterFrame As CommonLibrary.MultilevelBom = Nothing

        ' Finds the frame group that holds this window. The group's first window owns the master
        ' frame, where mull assemblies and their orientation indicators are looked up.
        Dim oFrameGroups As FrameGroupCollection = GetCommonFrameGroups(SourceWindow)
        If Not oFrameGroups Is Nothing AndAlso oFrameGroups.Count > 0 Then
            For Each oFrameGroup As FrameGroup In oFrameGroups
                ' Only the first group that holds the window is used, because of the Exit For
                ' below.
                If oFrameGroup.WIDs.Contains(SourceWindow) Then
                    oWindowsList = oFrameGroup.WIDs
                    oMullList = oFrameGroup.Mulls
                    ' When this window is the group's first window, its own Frame is the master,
                    ' so no lookup through another window's bill of materials is needed.
                    If SourceWindow Is oFrameGroup.WIDs(0) Then
                        oMasterFrame = oFrame
                    ElseIf Not oFrameGroup.WIDs(0).MultiLevelBOM("Unit") Is Nothing AndAlso Not oFrameGroup.WIDs(0).MultiLevelBOM("Unit")("Frame") Is Nothing Then
                        ' Otherwise the master comes from the first window's Unit/Frame node. If
                        ' that window has no Unit or Frame node yet, oMasterFrame stays Nothing,
                        ' which skips the mull matching and the mull-post copying below.
                        oMasterFrame = oFrameGroup.WIDs(0).MultiLevelBOM("Unit")("Frame")
                    End If
                    Exit For
                End If
            Next
        End If
        ' No matching group, or no groups at all, leaves the list empty. The window is then
        ' treated as a group of one and its own frame is the master.
        If oWindowsList.Count = 0 Then oWindowsList.Add(SourceWindow) : oMasterFrame = oFrame

        ' This check runs after the group search, so the lists above are built even for units that
        ' leave here with no hardware.
        Dim bIsFenTechUnit As Boolean = CC_IsFenTechUnit(SourceWindow)
        If bIsFenTechUnit = True Then Exit Sub

        ' This collects frame-level parts: operator, covers, hinge tracks, escutcheons, the
        ' construction handle and the opening control kit. It is attached to oFrame only near the
        ' end, and only when it holds parts and the unit type is Complete Unit or Frame Only.
        Dim oHardwareSummaryAssembly As New CommonLibrary.MultilevelBom("Frame Hardware")

        ' The Hinging answer is the operator letter. "L", "R" and "V" switch on the main hardware
        ' block, and "S" only suppresses the construction handle.
        Dim sOperatorType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")

        ' The sequence code is computed once and passed unchanged to every CreatePartByLookup
        ' call.
        Dim sProductSequenceCode As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)

        ' A single instruction list is shared by the whole method. Each Add appends to it, and the
        ' same list object goes along with every later CreatePartByLookup call, so the
        ' instructions from earlier sections are still in it when later parts are requested.
        Dim oInstructionList As New CommonLibrary.MultilevelBomInstructionList

        ' Both side targets start as the summary assembly. They change to a mull node only when a
        ' neighbouring mull is matched below.
        Dim oLeftFrame As CommonLibrary.MultilevelBom = oHardwareSummaryAssembly

        Dim oRightFrame As CommonLibrary.MultilevelBom = oHardwareSummaryAssembly

        ' Mull matching needs the master frame, because the mull nodes and their orientation
        ' indicators hang under it.
        If Not oMasterFrame Is Nothing Then
            ' For each mull on the window's left, this scans the master frame's children whose
            ' name contains "Mull" and reads their "Mull Orientation Indicator". A child matches
            ' when the mull's VisualIndicator starts with that value followed by a colon. For
            ' example, a value "M1" matches an indicator "M1:2" but not "M12:2", because of the
            ' colon.
            For Each oMull As Mull In SourceWindow.LeftMulls
                Dim bMarked As Boolean = False
                For Each oMLBFrame As CommonLibrary.MultilevelBom In oMasterFrame
                    If oMLBFrame.Name.Contains("Mull") Then
                        ' GetInstructionValues gives an empty string here for a node without the
                        ' instruction, so the empty check on the next line skips nodes that have
                        ' no orientation indicator.
                        Dim sOrientationValue As String = GetInstructionValues(oMLBFrame.Instructions("Mull Orientation Indicator"))
                        If sOrientationValue <> "" AndAlso oMull.VisualIndicator.StartsWith(sOrientationValue & ":") Then
                            oLeftFrame = oMLBFrame
                            bMarked = True
                        End If
                    End If
                    ' The first match wins. bMarked stops the inner scan and then the outer loop
                    ' over mulls, so only one left target is ever chosen.
                    If bMarked = True Then Exit For
                Next
                If bMarked = True Then Exit For
            Next

            ' Same matching as the left side, applied to the mulls on the window's right to set
            ' oRightFrame.
            For Each oMull As Mull In SourceWindow.RightMulls
                Dim bMarked As Boolean = False
                For Each oMLBFrame As CommonLibrary.MultilevelBom In oMasterFrame
                    If oMLBFrame.Name.Contains("Mull") Then
                        Dim sOrientationValue As String = GetInstructionValues(oMLBFrame.Instructions("Mull Orientation Indicator"))
                        If sOrientationValue <> "" AndAlso oMull.VisualIndicator.StartsWith(sOrientationValue & ":") Then
                            oRightFrame = oMLBFrame
                            bMarked = True
                        End If
                    End If
                    If bMarked = True Then Exit For
                Next
                If bMarked = True Then Exit For
            Next
        End If

        ' Series, product type and shape come from the window object itself, not from the answers.
        ' sProductType must be exactly "Casement" or "Awning" for any hardware to be added.
        Dim sSeries As String = SourceWindow.SeriesName.ToString
        Dim sProductType As String = SourceWindow.BaseProductType.ToString
        Dim sShape As String = SourceWindow.Shape.ToString
        ' The manufacturing method starts as the unit type and is replaced for field-service
        ' orders.
        Dim sManufacturingMethod As String = sUnitType

        If CC_IsFieldService(SourceWindow) Then sManufacturingMethod = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item")

        ' This reads the same Model question as sModel above, into a separate variable.
        Dim sModelType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(SourceWindow)

        ' Later code only tests whether this answer contains a brand value. That test switches the
        ' operator cover part numbers.
        Dim sWindowHardwareBrand As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")

        ' The color answer is matched against fixed color names in several Select blocks. A color
        ' that no Case names produces no cover or escutcheon part.
        Dim sHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")

        Dim sCustodialLock As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custodial Lock")
        Dim sWithHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware")

        ' "Yes" switches almost every part number below to a second set. The snubbers, the lock
        ' drive and the construction handle are the same in both sets.
        Dim sCoastalHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Coastal Hardware")
        ' "Yes" switches the sash snubber part and replaces the sized hinge arms with the egress
        ' hinge arms.
        Dim sEgressHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Egress Hardware")
        ' Tested with Contains, so any answer holding "Yes" adds a limiter. "Yes, Sent Loose" also
        ' adds a loose flag.
        Dim sSashLimiter As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Limiter")
        ' Any answer other than "No", an empty string or "Prep Only" orders an opening control
        ' kit.
        Dim sOpeningControlDevice As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device")

        Dim sExteriorColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
        Dim sGrade As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        Dim sCoastalPartOrientation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")

        Dim sSashScreenType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")

        ' Combined with the product type test below, this gates everything after the answer reads.
        ' A window that fails the check leaves with no parts added.
        Dim bIsForgent As Boolean = CC_IsForgent(SourceWindow)

        ' The two custom sash size values are computed here from the parent and the window.
        Dim dGlassCalculatedWidth As Single = CustomValue("CalculateSashOSMWidth", SourceWindow.ParentCommon, SourceWindow)
        Dim dGlassCalculatedHeight As Single = CustomValue("CalculateSashOSMHeight", SourceWindow.ParentCommon, SourceWindow)

        ' These hold the instruction names for the snubber and lock drive locations. They are
        ' rebuilt before each use, with either the mull's name or the "Frame" prefix.
        Dim sOperatorTiltArmLocOne As String = ""
        Dim sOperatorTiltArmLocTwo As String = ""
        Dim sOperatorTiltArmLocOneFraction As String = ""
        Dim sOperatorTiltArmLocTwoFraction As String = ""

        Dim dTallWindowSashTieBarLength As Single = 0.0
        ' Width and height drive every size threshold below. The thresholds are in inches, as the
        ' existing hinge-track comments show.
        Dim dWindowWidth As Single = SourceWindow.Width
        Dim dWindowHeight As Single = SourceWindow.Height
        Dim dGlassWidth As Single = 0.0
        Dim dGlassHeight As Single = 0.0

        ' Only the first glass is read; Exit For stops after one item, and with no glass both
        ' sizes stay 0.
        For Each oGlass As Glass In SourceWindow.glass
            dGlassWidth = oGlass.Width
            dGlassHeight = oGlass.Height
            Exit For
        Next

        ' "-" is the placeholder until a section assigns a real part label. An awning narrower
        ' than 22 keeps it, so no cover-and-handle condition matches.
        Dim sHardwarePartNumber As String = "-"
        Dim sHardwarePartOne As String = "-"
        Dim sHardwarePartTwo As String = "-"
        Dim sHardwarePartThree As String = "-"
        ' The series and product type are joined with a hyphen, e.g. a series S and "Casement"
        ' give "S-Casement".
        Dim sSeriesProductType As String = sSeries & "-" & sProductType
        Dim sDescription As String = sHardwarePartNumber
        Dim sOperatorName As String = "-"

        ' dQuantity is shared: the snubber, lock drive, escutcheon, sash snubber and sash keeper
        ' sections each overwrite it before their own use.
        Dim dQuantity As Single = 1.0
        Dim dAdditionalOperatorNeeded As Single = 1.0
        Dim dAdditionalKitNeeded As Single = 1.0

        Dim sDescriptionOne As String = "-"
        Dim sDescriptionTwo As String = "-"
        Dim sOperatorType1 As String = "-"
        Dim sOperatorType4 As String = "-"

        ' Reused later as the loop variable over mull-post and sash parts.
        Dim oBOMPart As New CommonLibrary.MultilevelBomPart

        ' Snubbers go onto oFrameLeftForgent, and tie bars and the lock drive go onto
        ' oFramerightForgent. They start as new, empty nodes that belong to nothing.
        Dim oFrameLeftForgent As New CommonLibrary.MultilevelBom
        Dim oFramerightForgent As New CommonLibrary.MultilevelBom

        ' Everything that adds parts lives inside this block. Other product types, or failing the
        ' CC_IsForgent check, end the method here.
        If bIsForgent = True AndAlso (sProductType = "Casement" Or sProductType = "Awning") Then

            ' With a frame present, both targets reset to the summary assembly. The hinging Select
            ' below then sets real side targets for "L" and "R", so for "V" snubbers and tie bars
            ' land in the summary assembly. Without a frame they stay the empty nodes created
            ' above.
            If Not oFrame Is Nothing Then
                If Not oLeftFrame Is Nothing AndAlso Not oRightFrame Is Nothing Then
                    oFrameLeftForgent = oHardwareSummaryAssembly
                    oFramerightForgent = oHardwareSummaryAssembly
                End If
            End If

            ' Snubbers, operators, covers, hinge tracks, tie bars, the lock drive and the
            ' escutcheon are added only for hinging "L", "R" or "V".
            If sOperatorType = "L" Or sOperatorType = "R" Or sOperatorType = "V" Then

                ' After this Select, oFrameLeftForgent is the side named by the hinging letter and
                ' oFramerightForgent is the opposite side. For "L" that is left then right; for
                ' "R" the two are swapped.
                Select Case sOperatorType
                    Case "L"
                        oFrameLeftForgent = oLeftFrame
                        oFramerightForgent = oRightFrame

                    Case "R"
                        oFrameLeftForgent = oRightFrame
                        oFramerightForgent = oLeftFrame
                End Select

                '  Casement & Awning Window Snubber
                Dim dHardwareSnubberLength1 As Single = 0
                Dim dHardwareSnubberLength2 As Single = 0

                ' Casement snubbers are sized by height and awning snubbers by width. The two
                ' lengths become the snubber location instructions.
                If sProductType = "Casement" Then

                    ' The Cases are checked in order. Height 20 gives 0 snubbers. Height 30 gives
                    ' 2, at 7 and 7. Height 50 misses the first three Cases and falls to Case
                    ' Else: 4, at 7 and 19. Height 60 gives 4, at 7 and 23.
                    Select Case dWindowHeight

                        Case Is <= 23.5
                            dQuantity = 0

                        Case Is <= 41.5
                            dQuantity = 2
                            dHardwareSnubberLength1 = 7
                            dHardwareSnubberLength2 = 7

                        ' This Case must come before Case Else. Heights above 41.5 and below 59.51
                        ' then fall through to the 7/19 spacing.
                        Case Is >= 59.51
                            dQuantity = 4
                            dHardwareSnubberLength1 = 7
                            dHardwareSnubberLength2 = 23

                        Case Else
                            dQuantity = 4
                            dHardwareSnubberLength1 = 7
                            dHardwareSnubberLength2 = 19

                    End Select

                ElseIf sProductType = "Awning" Then

                    ' Awnings use the width with the same first two breakpoints but have no third
                    ' tier. Width 50 gives 4 snubbers at 7 and 19.
                    Select Case dWindowWidth

                        Case Is <= 23.5
                            dQuantity = 0

                        Case Is <= 41.5
                            dQuantity = 2
                            dHardwareSnubberLength1 = 7
                            dHardwareSnubberLength2 = 7

                        Case Else
                            dQuantity = 4
                            dHardwareSnubberLength1 = 7
                            dHardwareSnubberLength2 = 19

                    End Select
                End If

                ' A quantity of 0 (height or width of 23.5 or less) skips both the snubber part
                ' and its location instructions.
                If dQuantity > 0 Then

                    ' Each section adds its own "Unit Location ID" entry to the shared list before
                    ' its parts are requested.
                    oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                    ' The snubber goes onto the hinging-side target: a matched mull, the summary
                    ' assembly, or the empty node when there is no frame.
                    CreatePartByLookup(oFrameLeftForgent, "Hardware", "", "1100000214", "Frame Snubber", dQuantity, "", "Frame Snubber", sProductSequenceCode, oInstructionList)

                    ' Location instruction names carry the mull's own name when the snubber sits
                    ' on a mull. Otherwise they use the generic "Frame" names in the Else branch.
                    If oFrameLeftForgent.Name.Contains("Mull") Then

                        ' For a mull named "Mull 1" this gives "Mull 1 Snubber Location 1", and so
                        ' on, so each mull keeps its own pair of locations on the unit node.
                        sOperatorTiltArmLocOne = oFrameLeftForgent.Name & " Snubber Location 1"
                        sOperatorTiltArmLocTwo = oFrameLeftForgent.Name & " Snubber Location 2"
                        sOperatorTiltArmLocOneFraction = oFrameLeftForgent.Name & " Snubber Location 1 (Fractional Inches)"
                        sOperatorTiltArmLocTwoFraction = oFrameLeftForgent.Name & " Snubber Location 2 (Fractional Inches)"

                        ' Each instruction is written to oMLB only if no instruction of that name
                        ' exists yet. The first value written is kept and is never overwritten by
                        ' a later call.
                        If oMLB.Instructions(sOperatorTiltArmLocOne) Is Nothing Then
                            Dim oInstructioValue1 As New MultilevelBomInstruction(sOperatorTiltArmLocOne, CStr(dHardwareSnubberLength1))
                            oMLB.Instructions.Add(oInstructioValue1)
                        End If

                        If oMLB.Instructions(sOperatorTiltArmLocOneFraction) Is Nothing Then
                            Dim oInstructioValue1 As New MultilevelBomInstruction(sOperatorTiltArmLocOneFraction, CStr(dHardwareSnubberLength1))
                            ' The constructor's plain decimal is replaced by the length rounded to
                            ' the nearest 1/16 inch (step 0.0625) with an inch mark appended. A
                            ' length of 7 or 19 is already a whole number of sixteenths, so no
                            ' rounding happens.
                            oInstructioValue1.Value = GeneralMath.ConvertDecimalToFraction(dHardwareSnubberLength1, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                            oMLB.Instructions.Add(oInstructioValue1)
                        End If

                        ' The second location uses dHardwareSnubberLength2: 7, 19 or 23 depending
                        ' on the size tier chosen above.
                        If oMLB.Instructions(sOperatorTiltArmLocTwo) Is Nothing Then
                            Dim oInstructioValue2 As New MultilevelBomInstruction(sOperatorTiltArmLocTwo, CStr(dHardwareSnubberLength2))
                            oMLB.Instructions.Add(oInstructioValue2)
                        End If

                        If oMLB.Instructions(sOperatorTiltArmLocTwoFraction) Is Nothing Then
                            Dim oInstructioValue2 As New MultilevelBomInstruction(sOperatorTiltArmLocTwoFraction, CStr(dHardwareSnubberLength2))
                            oInstructioValue2.Value = GeneralMath.ConvertDecimalToFraction(dHardwareSnubberLength2, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                            oMLB.Instructions.Add(oInstructioValue2)
                        End If

                    Else

                        ' No mull matched, so the instructions use fixed "Frame" names. They are
                        ' still guarded against duplicates on oMLB.
                        sOperatorTiltArmLocOne = "Frame Snubber Location 1"
                        sOperatorTiltArmLocTwo = "Frame Snubber Location 2"
                        sOperatorTiltArmLocOneFraction = "Frame Snubber Location 1 (Fractional Inches)"
                        sOperatorTiltArmLocTwoFraction = "Frame Snubber Location 2 (Fractional Inches)"

                        ' Same write-once rule as the mull branch: an existing "Frame Snubber
                        ' Location 1" on the unit is left untouched.
                        If oMLB.Instructions(sOperatorTiltArmLocOne) Is Nothing Then
                            Dim oInstructioValue1 As New MultilevelBomInstruction(sOperatorTiltArmLocOne, CStr(dHardwareSnubberLength1))
                            oMLB.Instructions.Add(oInstructioValue1)
                        End If

                        If oMLB.Instructions(sOperatorTiltArmLocOneFraction) Is Nothing Then
                            Dim oInstructioValue1 As New MultilevelBomInstruction(sOperatorTiltArmLocOneFraction, CStr(dHardwareSnubberLength1))
                            oInstructioValue1.Value = GeneralMath.ConvertDecimalToFraction(dHardwareSnubberLength1, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                            oMLB.Instructions.Add(oInstructioValue1)
                        End If

                        If oMLB.Instructions(sOperatorTiltArmLocTwo) Is Nothing Then
                            Dim oInstructioValue2 As New MultilevelBomInstruction(sOperatorTiltArmLocTwo, CStr(dHardwareSnubberLength2))
                            oMLB.Instructions.Add(oInstructioValue2)
                        End If

                        If oMLB.Instructions(sOperatorTiltArmLocTwoFraction) Is Nothing Then
                            Dim oInstructioValue2 As New MultilevelBomInstruction(sOperatorTiltArmLocTwoFraction, CStr(dHardwareSnubberLength2))
                            oInstructioValue2.Value = GeneralMath.ConvertDecimalToFraction(dHardwareSnubberLength2, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                            oMLB.Instructions.Add(oInstructioValue2)
                        End If

                    End If
                End If

                '  Window Operator
                If sProductType = "Casement" Then

                    ' Casements narrower than 24.75 use the Dyad operator and wider ones use
                    ' DualArm. The same 24.75 threshold decides the casement operator track
                    ' further down.
                    If dWindowWidth < 24.75 Then
                        sOperatorType4 = "Dyad"
                    Else
                        sOperatorType4 = "DualArm"
                    End If

                    ' This builds a lookup key such as "Operator DualArm L". With hinging "V" the
                    ' key ends in " V" and no Case below matches, so a V casement gets no
                    ' operator.
                    sHardwarePartNumber = "Operator" & " " & sOperatorType4 & " " & sOperatorType

                    ' Coastal and standard operators use the same four keys with different part
                    ' numbers. Each call is preceded by a "Part Model" instruction naming the
                    ' operator style.
                    If sCoastalHardware = "Yes" Then

                        Select Case sHardwarePartNumber
                            ' For example, a left-hinged casement 20 wide builds "Operator Dyad
                            ' L", which lands here.
                            Case "Operator Dyad L"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dyad"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522630", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator Dyad R"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dyad"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522640", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator DualArm L"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dual Arm"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522610", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator DualArm R"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dual Arm"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522620", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                        End Select
                    Else

                        ' Standard-hardware set: same keys and "Part Model" values as the coastal
                        ' set, with different part numbers.
                        Select Case sHardwarePartNumber
                            Case "Operator Dyad L"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dyad"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000325", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator Dyad R"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dyad"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000326", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator DualArm L"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dual Arm"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000323", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                            Case "Operator DualArm R"
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Dual Arm"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000324", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)
                        End Select
                    End If

                ElseIf sProductType = "Awning" Then

                    ' Awnings get a single wide operator, and only when the width is at least 22.
                    ' Narrower awnings get no operator and keep sHardwarePartNumber at "-".
                    If sCoastalHardware = "Yes" Then

                        ' The coastal awning operator uses a part number of its own.
                        If dWindowWidth >= 22.0 Then

                            sHardwarePartNumber = "Awning Operator Wide"

                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Wide Operator"))
                            CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522690", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)

                        End If

                    Else

                        ' Standard-hardware awning operator, same 22 width threshold.
                        If dWindowWidth >= 22.0 Then

                            sHardwarePartNumber = "Awning Operator Wide"

                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "Wide Operator"))
                            CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000327", sHardwarePartNumber, 1, "", "Operator", sProductSequenceCode, oInstructionList)

                        End If
                    End If
                End If

                ' 03/09 - Add Operator Cover & Handle to Hardware Summary
                If sOperatorType = "L" And sHardwarePartNumber.Contains("Dual") Or _
                   sOperatorType = "R" And sHardwarePartNumber.Contains("Dyad") Or _
                   sOperatorType = "V" And sHardwarePartNumber.Contains("Operator Wide") Then

                    ' And binds tighter than Or, so this branch means (L with DualArm) or (R with
                    ' Dyad) or (V with the wide awning operator). A left casement 30 wide
                    ' therefore gets this cover set. The label is then overwritten with the
                    ' color-prefixed cover name.
                    sHardwarePartNumber = sHardwareColor & " " & "Operator Cover & Handle"

                    ' Marks the crank handle as shipped loose, for this part and, through the
                    ' shared list, for the parts requested after it.
                    oInstructionList.Add(New MultilevelBomInstruction("Loose Crank Handle", "Yes"))

                    ' The brand test uses Contains. Its color list has no "Clay (Rustic)", so that
                    ' color gets no cover part when the brand matches.
                    If sWindowHardwareBrand.Contains("Ashlar") Then

                        ' Each color maps to its own cover part for this operator hand. Colors
                        ' outside the three Cases add nothing.
                        Select Case sHardwareColor
                            Case "Satin Nickel"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000559", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "White"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000557", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Matte Black"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000558", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                        End Select

                    Else

                        ' The standard brand offers four colors, including "Clay (Rustic)". Any
                        ' other color produces no cover part.
                        Select Case sHardwareColor
                            Case "Clay (Rustic)"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522114", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Satin Nickel"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000321", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "White"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522113", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Matte Black"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000409", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                        End Select
                    End If

                ElseIf sOperatorType = "R" And sHardwarePartNumber.Contains("Dual") Or _
                       sOperatorType = "L" And sHardwarePartNumber.Contains("Dyad") Then

                    ' This is the mirror pairing: (R with DualArm) or (L with Dyad). Together the
                    ' two branches give every L or R casement with an operator one cover set. A V
                    ' casement or a narrow awning matches neither branch.
                    sHardwarePartNumber = sHardwareColor & " " & "Operator Cover & Handle"

                    oInstructionList.Add(New MultilevelBomInstruction("Loose Crank Handle", "Yes"))

                    ' Same brand split as the first cover branch, with the other set of part
                    ' numbers for the opposite hand.
                    If sWindowHardwareBrand.Contains("Ashlar") Then

                        ' Mirror-hand part numbers for the three brand colors.
                        Select Case sHardwareColor
                            Case "Satin Nickel"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000556", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "White"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000554", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Matte Black"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000555", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                        End Select

                    Else

                        Select Case sHardwareColor
                            Case "Clay (Rustic)"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522124", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Satin Nickel"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000320", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "White"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522123", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                            Case "Matte Black"
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000410", sHardwarePartNumber, 1, sHardwareColor, "Handle/Escutcheon", sProductSequenceCode, oInstructionList)
                        End Select
                    End If
                End If

                ' Casement & Awning Window Hinge Track
                If sProductType = "Casement" Then

                    ' Casement hinge tracks are ordered only up to 35.5 wide, always as an upper
                    ' and a lower 13 track. Wider casements get no track from this Select.
                    Select Case dWindowWidth

                        ' Each of the two tracks is preceded by its own "Part Model" instruction
                        ' "13", so the list gains two entries.
                        Case Is <= 35.5

                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                            CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521700", "Hinge Track 13 Upper", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                            CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521710", "Hinge Track 13 Lower", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                    End Select

                ElseIf sProductType = "Awning" Then

                    ' The awning hinge track length comes from the height. The thresholds depend
                    ' on the vintage: "Pre-#918", then "#918", "#1218" and "#1019" together, then
                    ' every other vintage.
                    If sVintage = "Pre-#918" Then

                        If sCoastalHardware = "Yes" Then

                            ' Example for this vintage: a height of 23 is below 25 and above
                            ' 20.99, so it falls to the Else branch and gets the 18 tracks.
                            If dWindowHeight >= 25.0 Then ' If the height of the awning is taller than 25″, call for a 22″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521840", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521850", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 20.99 Then ' If the height of the awning is equal to 20.99″ or shorter, call for a 14″ track
                                ' Left and right 14 tracks go in as "Hinge Track 1" and "Hinge
                                ' Track 2", the same slot names as the longer tracks.
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521760", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521770", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                ' The 18 track covers the band between the two thresholds, here
                                ' heights above 20.99 and below 25.
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521800", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521810", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        Else

                            ' Same height bands as the coastal branch, with the standard part
                            ' numbers.
                            If dWindowHeight >= 25.0 Then ' If the height of the awning is taller than 25″, call for a 22″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520610", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520620", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 20.99 Then ' If the height of the awning is equal to 20.99″ or shorter, call for a 14″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520530", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520540", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520570", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520580", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If

                    ElseIf sVintage = "#918" Or sVintage = "#1218" Or sVintage = "#1019" Then

                        ' These three vintages share one set of bands: 30.375 and up, 26.374 and
                        ' down, and the 18 track in between. For example, 28 gets the 18 tracks.
                        If sCoastalHardware = "Yes" Then

                            ' Compared with Pre-#918, these vintages shift both thresholds up by
                            ' several inches.
                            If dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521840", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521850", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521760", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521770", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521800", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521810", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        Else

                            If dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520610", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520620", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520530", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520540", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520570", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520580", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If

                    Else

                        ' Any other vintage adds a 26 track tier. Because the 34.375 test comes
                        ' first, a height of 36 gets 26 tracks and not 22.
                        If sCoastalHardware = "Yes" Then

                            ' Order matters: the 34.375 test must come before the 30.375 test, or
                            ' tall awnings would stop at the 22 tier.
                            If dWindowHeight >= 34.375 Then ' If the height of the awning is taller than 34.375″, call for a 26″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000638", "Hinge Track 26 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000639", "Hinge Track 26 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ track
                                ' This tier is reached only for heights from 30.375 up to just
                                ' under 34.375.
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521840", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521850", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521760", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521770", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521800", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "521810", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        Else

                            If dWindowHeight >= 34.375 Then ' If the height of the awning is taller than 34.375″, call for a 26″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000634", "Hinge Track 26 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000635", "Hinge Track 26 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520610", "Hinge Track 22 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520620", "Hinge Track 22 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520530", "Hinge Track 14 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520540", "Hinge Track 14 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)

                            Else ' Otherwise, call for an 18″ track
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520570", "Hinge Track 18 Left", 1, "", "Hinge Track 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "520580", "Hinge Track 18 Right", 1, "", "Hinge Track 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If
                    End If
                End If

                '  Casement & Awning Window Tie Bar
                If sVintage = "Pre-#918" Then

                    ' The tie bar section splits only on "Pre-#918", "#918" and everything else.
                    ' Unlike the hinge tracks, "#1218" and "#1019" fall into the last group. Every
                    ' tie bar goes onto the side opposite the hinge (oFramerightForgent).
                    If sCoastalHardware = "Yes" Then

                        ' Casement tie bars are sized by height. Awnings get a left and right
                        ' pair, and only with hinging "V".
                        If sProductType = "Casement" Then

                            ' The location entry goes onto the shared list before the Select, so
                            ' it is present even when no Case adds a part.
                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            ' Cases run in order. Height 30 passes the 21.749 test, matches "<=
                            ' 33.749" and gets that tie bar. Above 69.749 the last Case catches
                            ' every remaining height.
                            Select Case dWindowHeight

                                ' The shortest casements get a hand-specific tie bar. Hinging "V"
                                ' matches neither branch and gets none here.
                                Case Is <= 21.749
                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                ' From here up, one shared left/right tie bar serves both hands,
                                ' one part per size band.
                                Case Is <= 33.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000219", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 41.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000220", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 53.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000221", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 60.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000222", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 69.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000223", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is >= 69.75
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000224", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                            End Select

                        ElseIf sProductType = "Awning" Then

                            ' An awning gets a tie bar pair only when hinged "V". Its "Unit
                            ' Location ID" entry is added even when no pair follows.
                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            ' The two bars fill the "Tie Bar 1" and "Tie Bar 2" slots, using the
                            ' same hand-specific parts as short casements.
                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If


                    Else

                        ' Standard-hardware tie bars: same height bands as the coastal branch,
                        ' with non-stainless part numbers.
                        If sProductType = "Casement" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            Select Case dWindowHeight

                                Case Is <= 21.749

                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                Case Is <= 33.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000204", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 41.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000205", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 53.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000206", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 60.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000207", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 69.749
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000208", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is >= 69.75
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000209", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                            End Select

                        ElseIf sProductType = "Awning" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If
                    End If

                ElseIf sVintage = "#918" Then

                    ' "#918" uses finer height bands of about 3 to 6 inches, all ending at .499,
                    ' with extra part numbers between the Pre-#918 sizes.
                    If sCoastalHardware = "Yes" Then

                        If sProductType = "Casement" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            ' Example: height 40 fails every test up to 35.499, matches "<=
                            ' 41.499" and gets that band's bar. Height 69.6 reaches the final ">=
                            ' 69.5" Case.
                            Select Case dWindowHeight

                                Case Is <= 21.749
                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                ' The first shared band here ends at 29.499, lower than the 33.749
                                ' used for Pre-#918.
                                Case Is <= 29.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000219", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 33.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000489", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 35.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000220", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 41.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000490", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 47.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000221", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 53.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000491", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 60.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000222", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 66.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000223", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 69.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000492", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is >= 69.5
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000224", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                            End Select

                        ElseIf sProductType = "Awning" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                            End If
                        End If
                    Else

                        ' Standard-hardware "#918" tie bars: same bands as the coastal branch,
                        ' with the non-stainless part numbers.
                        If sProductType = "Casement" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            Select Case dWindowHeight

                                Case Is <= 21.749
                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                Case Is <= 29.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000204", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 33.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000485", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 35.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000205", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 41.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000486", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 47.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000206", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 53.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000487", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 60.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000207", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 66.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000208", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is <= 69.499
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000488", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)

                                Case Is >= 69.5
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000209", "Tie Bar L/R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                            End Select

                        ElseIf sProductType = "Awning" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                            End If
                        End If
                    End If

                Else

                    ' All other vintages use bands ending just under .438. Casements above 26.749
                    ' get two tie bars: one sized bar in "Tie Bar 2" and a hand-specific bar in
                    ' "Tie Bar 1".
                    If sCoastalHardware = "Yes" Then

                        If sProductType = "Casement" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            ' "Case Is <" here compares strictly, e.g. a height of 35.438 itself
                            ' moves on to the "< 39.438" band.
                            Select Case dWindowHeight

                                ' Up to 26.749 a single hand-specific bar is used, as with older
                                ' vintages, and the If after the Select adds nothing more.
                                Case Is <= 26.749
                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                ' Example: height 50 fails the tests below 47.438, matches "<
                                ' 53.438" and gets that bar in "Tie Bar 2". The If after the
                                ' Select then adds the hand bar.
                                Case Is < 35.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000219", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 39.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000489", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 41.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000220", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 47.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000490", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 53.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000221", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 59.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000491", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 66.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000222", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 71.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000223", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is > 71.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000492", "Tie Bar Stainless Steel L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                            End Select

                            ' This complements the first Case. Taller L or R casements also get
                            ' the hand-specific bar in "Tie Bar 1", so they end up with two tie
                            ' bars. V hinging adds nothing here.
                            If dWindowHeight > 26.749 Then
                                If sOperatorType = "L" Then
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                ElseIf sOperatorType = "R" Then
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar R", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                End If
                            End If

                        ElseIf sProductType = "Awning" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000289", "Tie Bar Stainless Steel L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000288", "Tie Bar Stainless Steel R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If

                    Else

                        ' Standard-hardware counterpart: same bands and the same two-bar rule,
                        ' with non-stainless part numbers.
                        If sProductType = "Casement" Then

                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            Select Case dWindowHeight

                                ' Short casements again take one hand-specific bar. The follow-up
                                ' If below is skipped for them because of the 26.749 limit.
                                Case Is <= 26.749
                                    If sOperatorType = "L" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    ElseIf sOperatorType = "R" Then
                                        CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar", sProductSequenceCode, oInstructionList)
                                    End If

                                Case Is < 35.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000204", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 39.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000485", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 41.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000205", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 47.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000486", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 53.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000206", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 59.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000487", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 66.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000207", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is < 71.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000208", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                                Case Is > 71.438
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000488", "Tie Bar L/R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)

                            End Select

                            ' Adds the second, hand-specific tie bar for standard-hardware
                            ' casements taller than 26.749.
                            If dWindowHeight > 26.749 Then
                                If sOperatorType = "L" Then
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                ElseIf sOperatorType = "R" Then
                                    CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                End If
                            End If

                        ElseIf sProductType = "Awning" Then

                            ' Awning tie bars in the last vintage group follow the same V-only
                            ' pair rule as the other vintages.
                            oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                            If sOperatorType = "V" Then
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000286", "Tie Bar L", 1, "", "Tie Bar 1", sProductSequenceCode, oInstructionList)
                                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000287", "Tie Bar R", 1, "", "Tie Bar 2", sProductSequenceCode, oInstructionList)
                            End If
                        End If
                    End If
                End If

                '  Lock Drive
                Dim dHardwareLockKit As Single = 0.0

                ' The lock drive's location is a fixed offset, not computed from the size. Only
                ' "#918" has its own values; every other vintage uses 9.8125 for both product
                ' types.
                If sVintage = "#918" Then

                    If sProductType = "Casement" Then

                        ' A "#918" casement takes one lock drive at 3.8125 (61 sixteenths
                        ' exactly).
                        dQuantity = 1
                        dHardwareLockKit = 3.8125

                    ElseIf sProductType = "Awning" Then

                        ' Awnings take two lock drives. The "#918" offset 9.59375 lies exactly
                        ' halfway between two sixteenths, so the rounding mode of the fraction
                        ' conversion decides its fractional form.
                        dQuantity = 2
                        dHardwareLockKit = 9.59375

                    End If

                Else

                    ' Other vintages: one lock drive for a casement and two for an awning, both at
                    ' 9.8125, which is exactly 157 sixteenths.
                    If sProductType = "Casement" Then

                        dQuantity = 1
                        dHardwareLockKit = 9.8125

                    ElseIf sProductType = "Awning" Then

                        dQuantity = 2
                        dHardwareLockKit = 9.8125

                    End If
                End If

                ' The location entry is added to the shared list before the lock drive is
                ' requested.
                oInstructionList.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                ' The lock drive sits on the side opposite the hinge, the same target as the tie
                ' bars.
                CreatePartByLookup(oFramerightForgent, "Hardware", "", "1100000210", "Lock Drive", dQuantity, "", "Lock Drive", sProductSequenceCode, oInstructionList)

                ' As with the snubbers, the instruction names take the mull's name when the lock
                ' side is a mull, so each mull keeps its own lock drive location on the unit node.
                If oFramerightForgent.Name.Contains("Mull") Then
                    sOperatorTiltArmLocOne = oFramerightForgent.Name & " Lock Drive Location"
                    sOperatorTiltArmLocOneFraction = oFramerightForgent.Name & " Lock Drive Location (Fractional Inches)"

                    ' Write-once: an existing location with this name on oMLB keeps its first
                    ' value.
                    If oMLB.Instructions(sOperatorTiltArmLocOne) Is Nothing Then
                        Dim oInstructioLockdriveLoc As New MultilevelBomInstruction(sOperatorTiltArmLocOne, CStr(dHardwareLockKit))
                        oMLB.Instructions.Add(oInstructioLockdriveLoc)
                    End If

                    If oMLB.Instructions(sOperatorTiltArmLocOneFraction) Is Nothing Then
                        Dim oInstructioLockdriveLocFraction As New MultilevelBomInstruction(sOperatorTiltArmLocOneFraction, CStr(dHardwareLockKit))
                        ' The fractional form rounds to the nearest 1/16 inch and appends an inch
                        ' mark, replacing the constructor's decimal text.
                        oInstructioLockdriveLocFraction.Value = GeneralMath.ConvertDecimalToFraction(dHardwareLockKit, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                        oMLB.Instructions.Add(oInstructioLockdriveLocFraction)
                    End If

                Else
                    ' Frame-side names. The lookups below use the same literal text as these
                    ' variables, so the duplicate check and the added name agree.
                    sOperatorTiltArmLocOne = "Frame Lock Drive Location"
                    sOperatorTiltArmLocOneFraction = "Frame Lock Drive Location (Fractional Inches)"

                    If oMLB.Instructions("Frame Lock Drive Location") Is Nothing Then
                        Dim oInstructioLockdriveLoc As New MultilevelBomInstruction(sOperatorTiltArmLocOne, CStr(dHardwareLockKit))
                        oMLB.Instructions.Add(oInstructioLockdriveLoc)
                    End If

                    If oMLB.Instructions("Frame Lock Drive Location (Fractional Inches)") Is Nothing Then
                        Dim oInstructioLockdriveLocFraction As New MultilevelBomInstruction(sOperatorTiltArmLocOneFraction, CStr(dHardwareLockKit))
                        oInstructioLockdriveLocFraction.Value = GeneralMath.ConvertDecimalToFraction(dHardwareLockKit, 0.0625, GeneralMath.RoundDirection.Nearest) & """"
                        oMLB.Instructions.Add(oInstructioLockdriveLocFraction)
                    End If
                End If

                ' The escutcheon label puts the color last, e.g. "Lock Drive Escutcheon White",
                ' unlike the cover label, which puts the color first.
                sHardwarePartNumber = "Lock Drive Escutcheon" & " " & sHardwareColor

                ' One escutcheon per lock drive: 1 for a casement, 2 for an awning, matching the
                ' lock drive counts set above.
                If sProductType = "Casement" Then

                    dQuantity = 1

                ElseIf sProductType = "Awning" Then

                    dQuantity = 2

                End If

                ' These three entries are appended to the shared list just before the escutcheon
                ' request. The "Quantity" entry holds the same count as the quantity argument.
                oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Lock Drive Escutcheon"))
                oInstructionList.Add(New MultilevelBomInstruction("Loose Crank Handle", "Yes"))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(dQuantity)))

                ' Only four colors map to an escutcheon part. Any other color answer adds no
                ' escutcheon.
                Select Case sHardwareColor

                    Case "Clay (Rustic)"
                        CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000212", sHardwarePartNumber, dQuantity, sHardwareColor, "Lock Drive Escutcheon", sProductSequenceCode, oInstructionList)
                    Case "Satin Nickel"
                        CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000213", sHardwarePartNumber, dQuantity, sHardwareColor, "Lock Drive Escutcheon", sProductSequenceCode, oInstructionList)
                    Case "White"
                        CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000211", sHardwarePartNumber, dQuantity, sHardwareColor, "Lock Drive Escutcheon", sProductSequenceCode, oInstructionList)
                    Case "Matte Black"
                        CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "1100000411", sHardwarePartNumber, dQuantity, sHardwareColor, "Lock Drive Escutcheon", sProductSequenceCode, oInstructionList)

                End Select

            End If

            ' This sits outside the L/R/V block, so every hinging value except "S" gets a
            ' construction handle, including values the block above ignored.
            If sOperatorType <> "S" Then

                '  Operator Construction Handle
                CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "", "522306", "Operator Construction Handle", 1, "", "Operator Construction Handle", sProductSequenceCode, oInstructionList)

            End If

            ' Window Opening Control Device
            If sOpeningControlDevice <> "No" And sOpeningControlDevice <> "" And sOpeningControlDevice <> "Prep Only" Then

                ' The kit is marked with a component name. A "Yes, Sent Loose" answer also flags
                ' it as loose.
                oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Window Opening Control Device"))
                ' Only this exact answer adds the loose flag. Other accepted answers still get the
                ' kit without it.
                If sOpeningControlDevice = "Yes, Sent Loose" Then
                    oInstructionList.Add(New MultilevelBomInstruction("Loose Window Opening Control Device", "Yes"))
                End If

                ' Only hinging "L" gets the left kit. "V", "R" and every other value get the same
                ' right kit.
                If sOperatorType = "L" Then
                    CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "BHDCS", "520820", "Window Opening Control Kit 7/16 Left", 1, "", "", sProductSequenceCode, oInstructionList)
                ElseIf sOperatorType = "V" Then
                    CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "BHDCS", "520830", "Window Opening Control Kit 7/16 Right", 1, "", "", sProductSequenceCode, oInstructionList)
                Else
                    ' Same right-hand kit and part number as the "V" branch. Any hinging other
                    ' than "L" lands here.
                    CreatePartByLookup(oHardwareSummaryAssembly, "Hardware", "BHDCS", "520830", "Window Opening Control Kit 7/16 Right", 1, "", "", sProductSequenceCode, oInstructionList)
                End If
            End If

            ' Frame-level results are attached only for units that include a frame. For other unit
            ' types the summary assembly is built but never added to the tree.
            If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Then

                ' An empty summary is never attached, so the frame gains no empty "Frame Hardware"
                ' child.
                If oHardwareSummaryAssembly.Parts.Count > 0 Then

                    ' The location ID goes onto the assembly's own instructions here, not onto the
                    ' shared list.
                    oHardwareSummaryAssembly.Instructions.Add(New MultilevelBomInstruction("Unit Location ID", SourceWindow.VisualIndicator))

                    ' The subunit flag is copied from the frame when present, so the hardware
                    ' assembly carries the same value as its parent frame.
                    If oFrame.Instructions("Is Subunit Included") IsNot Nothing Then
                        oHardwareSummaryAssembly.Instructions.Add(New MultilevelBomInstruction("Is Subunit Included", oFrame.Instructions("Is Subunit Included").Value))
                    End If

                    ' The attach happens after all frame-level parts are requested. When
                    ' oMasterFrame is this frame, the mull loop below also visits this new child,
                    ' but its name lacks "Mull Post" so it is skipped.
                    oFrame.Add(oHardwareSummaryAssembly)

                End If

                ' call for add coastal hardware to mullpost from sash section to put with each pair of sash
                Dim sWindowPartClass As String = ""
                ' Moves hardware that belongs to this window off each mull post of the master
                ' frame and into a separate per-window hardware assembly.
                If Not oMasterFrame Is Nothing Then
                    ' Each child of the master frame is visited, and a hardware node is created
                    ' for each one. The node is added only for a mull post that ends up with
                    ' parts.
                    For Each oMLBMull As CommonLibrary.MultilevelBom In oMasterFrame

                        ' The name joins the mull name and the window's indicator, e.g. "Mull Post
                        ' 1 Hardware 1.2", so each window sharing a post gets its own node.
                        Dim oHardwareMullPost As New CommonLibrary.MultilevelBom(oMLBMull.Name & " Hardware " & SourceWindow.VisualIndicator)

                        ' Tested with Contains, so any child whose name includes "Mull Post" is
                        ' processed.
                        If oMLBMull.Name.Contains("Mull Post") Then

                            ' The loop over the group's windows acts only when it reaches the
                            ' current window, so the body runs once per mull post.
                            For Each oSourceWindow As AWindow In oWindowsList

                                If oSourceWindow Is SourceWindow Then

                                    ' oBOMPart, declared earlier, is reused as the loop variable
                                    ' over the mull post's parts.
                                    For Each oBOMPart In oMLBMull.Parts
                                        Dim sPartLocationId As String = GetInstructionValues(oBOMPart.Instructions("Unit Location ID"))
                                        ' A part without a location ID is treated as belonging to
                                        ' "1.1". Only the window with that indicator claims such
                                        ' parts.
                                        If sPartLocationId = "" Then sPartLocationId = "1.1"
                                        ' Only parts tagged for this window move. Parts for other
                                        ' windows in the group stay for their own calls.
                                        If sPartLocationId = oSourceWindow.VisualIndicator Then
                                            If oBOMPart.Instructions("Part Class") IsNot Nothing Then
                                                sWindowPartClass = oBOMPart.Instructions("Part Class").Value
                                            End If
                                            ' Only parts whose class is "Hardware" are moved.
                                            If sWindowPartClass = "Hardware" Then
                                                Dim oNewBOMPart As New CommonLibrary.MultilevelBomPart
                                                ' A copy is made through CopyBOMParts and placed in
                                                ' the new node. The original stays in place and is
                                                ' only tagged.
                                                oNewBOMPart = CopyBOMParts(oNewBOMPart, oBOMPart)
                                                oHardwareMullPost.Parts.Add(oNewBOMPart)
                                                ' The original is tagged with the shared removal
                                                ' instruction, marking it as moved into the hardware
                                                ' node.
                                                oBOMPart.Instructions.Add(oRemoveAssembly)
                                            End If
                                        End If
                                    Next
                                    ' A window with no hardware on this post adds no empty node.
                                    If oHardwareMullPost.Parts.Count > 0 Then oMLBMull.Add(oHardwareMullPost)
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' The sash pass visits every child of the unit whose name contains "Sash". It runs for
            ' every unit type that got this far, but the move into "Sash Hardware" is limited to
            ' Complete Unit and Sash Only.
            For Each oMLBHardware As CommonLibrary.MultilevelBom In oMLB

                ' A name test by Contains: each child with "Sash" anywhere in its name is
                ' processed.
                If oMLBHardware.Name.Contains("Sash") Then

                    ' Sash parts are added only for hinging "L", "R" or "V". Other hinging values
                    ' still reach the copy step below.
                    If sOperatorType = "L" Or sOperatorType = "R" Or sOperatorType = "V" Then

                        If sProductType = "Casement" Then

                            ' The count uses the same breakpoints as the frame snubbers, but
                            ' without the 59.51 split: any casement above 41.5 gets 4.
                            Select Case dWindowHeight

                                Case Is <= 23.5
                                    dQuantity = 0
                                Case Is <= 41.5
                                    dQuantity = 2
                                Case Else
                                    dQuantity = 4
                            End Select

                        ElseIf sProductType = "Awning" Then

                            ' Awning sash snubbers follow the frame snubber width bands: 0, then
                            ' 2, then 4.
                            Select Case dWindowWidth

                                Case Is <= 23.5
                                    dQuantity = 0
                                Case Is <= 41.5
                                    dQuantity = 2
                                Case Else
                                    dQuantity = 4
                            End Select
                        End If

                        ' No sash snubber when the frame got none, i.e. size 23.5 or less.
                        If dQuantity > 0 Then

                            ' Egress hardware uses a different snubber part. Both options pass the
                            ' same quantity and slot name.
                            If sEgressHardware = "Yes" Then

                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000521", "Sash Snubber", dQuantity, "", "Sash Snubber", sProductSequenceCode, oInstructionList)

                            Else

                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000214", "Sash Snubber", dQuantity, "", "Sash Snubber", sProductSequenceCode, oInstructionList)

                            End If
                        End If

                        '  Casement & Awning Sash Keeper
                        If sProductType = "Casement" Then

                            ' Casement keeper part: a left-hinged sash takes one keeper part and
                            ' every other hinging takes the other, in coastal and standard
                            ' variants.
                            If sCoastalHardware = "Yes" Then

                                If sOperatorType = "L" Then
                                    sHardwarePartOne = "1100000218"
                                Else
                                    sHardwarePartOne = "1100000217"
                                End If

                            Else

                                If sOperatorType = "L" Then
                                    sHardwarePartOne = "1100000216"
                                Else
                                    sHardwarePartOne = "1100000215"
                                End If
                            End If

                        ElseIf sProductType = "Awning" Then
                            ' An awning needs both keepers, so two part numbers are set and both
                            ' are requested below.
                            If sCoastalHardware = "Yes" Then
                                sHardwarePartTwo = "1100000218"
                                sHardwarePartThree = "1100000217"
                            Else
                                sHardwarePartTwo = "1100000216"
                                sHardwarePartThree = "1100000215"
                            End If
                        End If

                        ' The keeper count comes from the casement height, with vintage-specific
                        ' breakpoints. An awning always uses 1 of each of its two keepers.
                        If sProductType = "Casement" Then

                            ' Pre-#918: height 33.749 or less gives 1, 53.75 or more gives 3, and
                            ' anything between gives 2. E.g. 40 gives 2.
                            If sVintage = "Pre-#918" Then

                                If dWindowHeight <= 33.749 Then
                                    dQuantity = 1
                                ElseIf dWindowHeight >= 53.75 Then
                                    dQuantity = 3
                                Else
                                    dQuantity = 2
                                End If

                            ElseIf sVintage = "#918" Then

                                If dWindowHeight <= 29.499 Then
                                    dQuantity = 1
                                ElseIf dWindowHeight >= 53.5 Then
                                    dQuantity = 3
                                Else
                                    dQuantity = 2
                                End If

                            Else

                                ' Other vintages use strict bands: below 26.75 gives 1, below
                                ' 35.438 gives 2, below 59.438 gives 3, else 4. E.g. height 40
                                ' gives 3.
                                Select Case dWindowHeight
                                    Case Is < 26.75
                                        dQuantity = 1
                                    Case Is < 35.438
                                        dQuantity = 2
                                    Case Is < 59.438
                                        dQuantity = 3
                                    Case Else
                                        dQuantity = 4
                                End Select
                            End If

                        ElseIf sProductType = "Awning" Then

                            ' Each of the two awning keepers is requested with quantity 1.
                            dQuantity = 1
                        End If

                        ' A casement uses the one keeper part chosen above. An awning requests
                        ' both of its keeper parts with the same quantity.
                        If sProductType = "Casement" Then

                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDUC", sHardwarePartOne, "Sash Keeper", dQuantity, "", "Sash Keeper", sProductSequenceCode, oInstructionList)

                        ElseIf sProductType = "Awning" Then

                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDUC", sHardwarePartTwo, "Sash Keeper", dQuantity, "", "Sash Keeper", sProductSequenceCode, oInstructionList)
                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDUC", sHardwarePartThree, "Sash Keeper", dQuantity, "", "Sash Keeper", sProductSequenceCode, oInstructionList)

                        End If

                        ' Casement Operator Bracket
                        If sProductType = "Casement" Then

                            ' sOperatorType4 was set in the operator section from the width. An L
                            ' sash gets the same bracket under both operator types, and so does an
                            ' R sash. The two branches differ only for other hinging values such
                            ' as "V".
                            If sOperatorType4 = "DualArm" Then

                                If sCoastalHardware = "Yes" Then

                                    If sOperatorType = "R" Then
                                        sHardwarePartOne = "521080"
                                    Else
                                        sHardwarePartOne = "521070"
                                    End If

                                Else

                                    If sOperatorType = "R" Then
                                        sHardwarePartOne = "520080"
                                    Else
                                        sHardwarePartOne = "520070"
                                    End If
                                End If

                            Else

                                ' Dyad branch: "L" takes the first part and everything else the
                                ' second. The DualArm branch tests "R" instead, which mirrors this
                                ' for every value except "V".
                                If sCoastalHardware = "Yes" Then

                                    If sOperatorType = "L" Then
                                        sHardwarePartOne = "521070"
                                    Else
                                        sHardwarePartOne = "521080"
                                    End If

                                Else

                                    If sOperatorType = "L" Then
                                        sHardwarePartOne = "520070"
                                    Else
                                        sHardwarePartOne = "520080"
                                    End If
                                End If
                            End If

                            ' Exactly one operator bracket per casement sash, whichever branch
                            ' chose the part number.
                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDC6", sHardwarePartOne, "Operator Bracket", 1, "", "Operator Bracket", sProductSequenceCode, oInstructionList)

                        End If

                        ' Casement Operator Track
                        If sProductType = "Casement" Then

                            ' This uses the same 24.75 threshold as the DualArm choice, so only
                            ' DualArm-width casements get an operator track.
                            If dWindowWidth >= 24.75 Then

                                If sCoastalHardware = "Yes" Then
                                    sHardwarePartOne = "521060"
                                Else
                                    sHardwarePartOne = "520060"
                                End If

                                ' The "Operator Track" flag is recorded on the unit node through
                                ' AddNewAssemblyInstruction, with "Yes" when a track is added and
                                ' "No" otherwise. Later steps can then read the choice from the
                                ' unit.
                                AddNewAssemblyInstruction(oMLB, "Operator Track", "Yes")

                                CreatePartByLookup(oMLBHardware, "Hardware", "", sHardwarePartOne, "Operator Track", 1, "", "Operator Track", sProductSequenceCode, oInstructionList)

                            Else

                                ' Narrow casements record "No" and request no track.
                                AddNewAssemblyInstruction(oMLB, "Operator Track", "No")

                            End If
                        End If

                        ' Awning Operator Track
                        If sProductType = "Awning" Then

                            ' Every awning sash gets an operator track, coastal or standard, and
                            ' records "Yes" on the unit.
                            If sCoastalHardware = "Yes" Then
                                sHardwarePartOne = "521520"
                            Else
                                sHardwarePartOne = "520520"
                            End If

                            AddNewAssemblyInstruction(oMLB, "Operator Track", "Yes")

                            CreatePartByLookup(oMLBHardware, "Hardware", "", sHardwarePartOne, "Operator Track", 1, "", "Operator Track", sProductSequenceCode, oInstructionList)

                        End If

                        ' The hinge arms mirror the hinge tracks requested for the frame: same
                        ' width limit for casements and same height bands per vintage for awnings.
                        ' Sash and frame parts therefore pair by size.
                        If sEgressHardware <> "Yes" Then ' If Egress Hardware = No (default) Then...

                            ' Casement Hinge Arm
                            If sCoastalHardware = "Yes" Then

                                ' As with the tracks, casement arms come only up to 35.5 wide.
                                ' Wider casements get no hinge arm here.
                                If sProductType = "Casement" Then

                                    ' Each of the two arms is preceded by its own "Part Model"
                                    ' instruction "13".
                                    Select Case dWindowWidth

                                        Case Is <= 35.5
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521720", "Hinge Arm 13 Upper", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521730", "Hinge Arm 13 Lower", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                    End Select
                                End If

                            Else

                                If sProductType = "Casement" Then

                                    Select Case dWindowWidth

                                        Case Is <= 35.5
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "522720", "Hinge Arm 13 Upper", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "522730", "Hinge Arm 13 Lower", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                    End Select
                                End If
                            End If

                            ' Awning Hinge Arm
                            If sProductType = "Awning" Then

                                ' Pre-#918 Series
                                If sVintage = "Pre-#918" Then

                                    ' Pre-#918 awning arms use the same 25 / 20.99 split as the
                                    ' Pre-#918 tracks. A height of 23 therefore gets 18 arms, just
                                    ' as it got 18 tracks.
                                    If sCoastalHardware = "Yes" Then

                                        ' A height of exactly 25 takes this branch, since the test
                                        ' is ">=".
                                        If dWindowHeight >= 25.0 Then ' If the height of the awning is taller than 25″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521860", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521870", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 20.99 Then ' If the height of the awning is equal to 20.99″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521780", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521790", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521820", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521830", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)
                                        End If

                                    Else

                                        If dWindowHeight >= 25.0 Then ' If the height of the awning is taller than 25″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520630", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520640", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 20.99 Then ' If the height of the awning is equal to 20.99″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520550", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520560", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520590", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520600", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)
                                        End If
                                    End If
                                    ' #918, #1218 & #1019 Series
                                ElseIf sVintage = "#918" Or sVintage = "#1218" Or sVintage = "#1019" Then

                                    ' These vintages use the 30.375 / 26.374 split, matching their
                                    ' frame tracks.
                                    If sCoastalHardware = "Yes" Then

                                        If dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521860", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521870", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521780", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521790", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521820", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521830", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        End If

                                    Else

                                        If dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520630", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520640", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520550", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520560", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520590", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520600", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        End If
                                    End If
                                    ' All Other Series
                                Else
                                    ' Other vintages add the 26 arm tier first, as the tracks do.
                                    ' A height of 36 gets 26 arms.
                                    If sCoastalHardware = "Yes" Then

                                        ' This must come before the 30.375 test, the same ordering
                                        ' rule as the tracks.
                                        If dWindowHeight >= 34.375 Then ' If the height of the awning is taller than 34.375″, call for a 26″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000636", "Hinge Arm 26 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000637", "Hinge Arm 26 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521860", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521870", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521780", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521790", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521820", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521830", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        End If

                                    Else

                                        If dWindowHeight >= 34.375 Then ' If the height of the awning is taller than 34.375″, call for a 26″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000632", "Hinge Arm 26 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "26"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000633", "Hinge Arm 26 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight >= 30.375 Then ' If the height of the awning is taller than 30.375″, call for a 22″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520630", "Hinge Arm 22 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "22"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520640", "Hinge Arm 22 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        ElseIf dWindowHeight <= 26.374 Then ' If the height of the awning is equal to 26.374″ or shorter, call for a 14″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520550", "Hinge Arm 14 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "14"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520560", "Hinge Arm 14 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)

                                        Else ' Otherwise, call for an 18″ arm
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520590", "Hinge Arm 18 Left", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                            oInstructionList.Add(New MultilevelBomInstruction("Part Model", "18"))
                                            CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "520600", "Hinge Arm 18 Right", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)
                                        End If

                                    End If
                                End If

                            End If

                        Else        'If Egress Hardware = Yes Then...

                            ' Egress Hinge Arm
                            If sCoastalHardware = "Yes" Then
                                ' Egress arms are always the 13 upper and lower pair, whatever the
                                ' product type or size; only the coastal answer changes the part
                                ' numbers.
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521740", "Hinge Arm 13 Upper - Egress", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "521750", "Hinge Arm 13 Lower - Egress", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)
                            Else
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "522740", "Hinge Arm 13 Upper - Egress", 1, "", "Hinge Arm 1", sProductSequenceCode, oInstructionList)
                                oInstructionList.Add(New MultilevelBomInstruction("Part Model", "13"))
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "522750", "Hinge Arm 13 Lower - Egress", 1, "", "Hinge Arm 2", sProductSequenceCode, oInstructionList)
                            End If

                        End If

                        ' Sash Limiter
                        If sSashLimiter.Contains("Yes") Then

                            ' Contains is used, so any answer with this text sets the loose flag
                            ' on the shared list before the limiter is requested.
                            If sSashLimiter.Contains("Yes, Sent Loose") Then
                                oInstructionList.Add(New MultilevelBomInstruction("Loose Sash Limiter", "Yes"))
                            End If

                            ' Awnings get a single limiter part. Every other product type here,
                            ' i.e. casements, gets the limiter track from a different category.
                            If sProductType = "Awning" Then
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDMW", "1100000751", "Sash Limitor", 1, "", "Limitor", sProductSequenceCode, oInstructionList)
                            Else
                                CreatePartByLookup(oMLBHardware, "Hardware", "BHDCS", "520810", "Sash Limitor Track", 1, "", "Limitor Track", sProductSequenceCode, oInstructionList)
                            End If
                        End If

                    End If

                    ' Moves hardware parts on the sash into a "Sash Hardware" child. This runs for
                    ' every child named Sash, whether or not parts were added above.
                    If sUnitType = "Complete Unit" Or sUnitType = "Sash Only" Then

                        ' A new node is made for each sash child. It is added only when at least
                        ' one part moves.
                        Dim oHardwareAssembly As New CommonLibrary.MultilevelBom("Sash Hardware")

                        ' Every part on the sash is scanned, including hardware that was already
                        ' there before this call.
                        For Each oBOMPart In oMLBHardware.Parts
                            Dim sPartClass As String = ""
                            ' sPartClass is reset for each part, so a part with no "Part Class"
                            ' instruction is never moved.
                            If oBOMPart.Instructions("Part Class") IsNot Nothing Then sPartClass = oBOMPart.Instructions("Part Class").Value

                            If sPartClass = "Hardware" Then

                                Dim oNewBOMPart As New CommonLibrary.MultilevelBomPart
                                ' The copy goes into the new node, and the original stays in the
                                ' sash's parts with the removal tag.
                                oNewBOMPart = CopyBOMParts(oNewBOMPart, oBOMPart)
                                oHardwareAssembly.Parts.Add(oNewBOMPart)
                                ' The shared removal instruction tags the original, as on the mull
                                ' posts.
                                oBOMPart.Instructions.Add(oRemoveAssembly)
                            End If
                        Next

                        ' An empty "Sash Hardware" node is never added.
                        If oHardwareAssembly.Parts.Count > 0 Then
                            oMLBHardware.Add(oHardwareAssembly)
                        End If
                    End If
                End If

            Next        '/ Sash


        End If 'forgent_064

    End Sub

#End Region


End Class
