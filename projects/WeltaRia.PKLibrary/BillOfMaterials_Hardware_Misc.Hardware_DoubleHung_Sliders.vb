' Adds hardware, fastener, weatherstrip, foam and molded-plastic parts to a window's multilevel
' bill of materials for double-hung, single-hung, pocket, sash-kit and slider units. The routine
' first reads most of the answers it needs from the window's question groups into locals. It then
' walks the child BOMs of oMLB once. Each matching sash BOM gets a new "Hardware" child BOM plus
' pivots, keepers, locks, latches and lift handles, chosen by model, lock style and finish. The
' "Frame" BOM gets sill, corner-key, reinforcement and cable parts. Every part is created through
' CreatePartByLookup with one shared instruction list, one reused Multiplier variable carries most
' quantities, and some pocket-window and Majesta parts go to the separate "Accessory Pack" BOM
' instead of the BOM being walked.
Imports System.Math
Imports System.Collections.Generic, System.Text.RegularExpressions
Imports ZALDETIA.BaseProductType
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports WeltaRia
Imports WeltaRia.BuildQuestion

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works only by side effect: it adds child BOMs and parts under the BOMs already held in oMLB
    ''' and under its "Accessory Pack" entry, and returns nothing. A window whose base product type
    ''' is not one of those listed in the guard below leaves the tree untouched. Every answer is
    ''' compared as an exact, case-sensitive string, so a value that is spelled differently from the
    ''' literals here falls through every branch and adds no part.
    ''' </summary>
    Private Sub Hardware_DoubleHung_Sliders(ByVal SourceWindow As Window, ByVal oMLB As CommonLibrary.MultilevelBom)

        Dim strSeriesName As String = SourceWindow.SeriesName.ToString
        Dim strBaseProductType As String = SourceWindow.BaseProductType.ToString
        Dim strProductShape As String = SourceWindow.Shape.ToString
        ' The raw Unit Type answer is kept in its own variable because the next line may overwrite
        ' strUnitType. The high-performance top sash bracket test further down reads this raw
        ' answer, not the possibly replaced one.
        Dim strUnitTypeAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strUnitType As String = strUnitTypeAnswer
        ' For field-service windows the unit type is taken from the "Replacement Item" answer
        ' instead. Only strUnitType changes here; strUnitTypeAnswer still holds the original "Unit
        ' Type" answer.
        If CC_IsFieldService(SourceWindow) Then strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item")
        Dim IsPictureSlider As Boolean = CC_IsPictureSlider(SourceWindow)
        Dim strProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, SourceWindow)
        Dim questionGroup_HardwareAccessories As QuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")
        ' True only for the three exact slider base types. It stops sash pivots from being added,
        ' stops the style-based sash lift handles, and turns on the glass-height test that can
        ' double keeper and lock quantities.
        Dim IsSlider As Boolean = (strBaseProductType = "SingleSlider") Or (strBaseProductType = "DoubleSlider") Or (strBaseProductType = "TripleSlider")
        ' Starts True, and the test two lines down clears it unless the answer is exactly "Yes".
        ' An empty or missing answer therefore means normal operation.
        Dim ReverseOperation As Boolean = True
        Dim strReverseOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation")
        ' ReverseOperation decides which side sash is treated as the top sash. With "Yes", "Sash -
        ' Left" gets top-sash hardware and "Sash - Right" gets bottom-sash hardware. With any
        ' other answer the two sides swap roles. "Sash - Top" and "Sash - Bottom" keep their roles
        ' either way.
        If strReverseOperation <> "Yes" Then ReverseOperation = False
        Dim bSlider As Boolean = IsSlider And ReverseOperation
        ' A pocket window is let in by the base-type guard whatever its base type. Throughout the
        ' method it shares branches with the Sterling or Traditional models, depending on which
        ' test comes first.
        Dim bPocketWindow As Boolean = CC_IsPocketWindow(SourceWindow)
        Dim SeriesVintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim bRadiusHead As Boolean = CC_IsRadiusHead(SourceWindow)
        ' This sequence code is passed unchanged to every CreatePartByLookup call in the method,
        ' for sash and frame parts alike.
        Dim strProductSequenceCodeFrame As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        Dim hardwarealias As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
        ' The general hardware finish picks the part number for Sterling, Traditional and
        ' pocket-window keepers, locks and tilt latches, and it is passed along as the color for
        ' the "#916" parts. Majesta check rail locks use the separate lock color answer read below
        ' instead.
        Dim hardwarefinishalias As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
        ' Built from the "Hardware-Accessories" group and passed as the extra argument only in the
        ' "Custom Hardware Color" cases. Those cases pass an empty part number and let this list
        ' drive the lookup.
        Dim CustomList As QuestionList = CreateCustomQuestionList("Custom Hardware Color", questionGroup_HardwareAccessories)

        ' An opening control device kit is added for Sterling, Traditional and pocket top sashes
        ' unless this answer is "No", empty or "Prep Only". Any other value, including one not
        ' listed anywhere here, adds the kit.
        Dim strCheckRailOpeningControlDevice As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device")

        Dim stiNum As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Amount of Check Rail Locks")
        ' The lock count is turned into a number with Frac2Num. Traditional and pocket keepers and
        ' locks double when it equals 2. Majesta check rail keepers and locks use it directly as
        ' their quantity, and none are added when it is 0.
        Dim iNum As Single = Frac2Num(stiNum)

        ' Used only by the Majesta branches, where it replaces the general hardware finish for
        ' choosing the check rail keeper and lock part numbers.
        Dim iCheckRailLockFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Check Rail Lock Color/Prep")

        ' Tested with Contains("Top") and Contains("Bottom") rather than equality. An answer
        ' holding both words adds both the top and bottom trim and lock bodies, and both head and
        ' bottom pins on the frame.
        Dim HoppeLocks As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock")
        ' Only "Bright Brass", "Rustic Umber" and "Satin Nickel" have part numbers for the Majesta
        ' trim and lock bodies. Any other color adds only the instruction entries, except the
        ' top-sash screws, which are added regardless.
        Dim HoppeLocksColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock Color")

        Dim MajestaTrimColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock Color")
        ' Only an exact "Yes" adds the custodial lock trim, and only on a Majesta bottom sash.
        Dim strCustodial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custodial Lock")

        ' Sterling, Traditional and pocket units expect a style name here ("Square Style",
        ' "Traditional Style" or "Curved Style"), while the Majesta branch expects "Yes". A value
        ' that fits neither scheme adds no handle part.
        Dim sashlift As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Sash Lift Handle(s)")
        Dim sashlifthandlecolor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Lift Handle Color")
        ' Only the exact answer "2 Per Bottom Sash" doubles the Sterling, Traditional and pocket
        ' lift handle quantity; any other answer gives 1. The Majesta handles ignore this answer
        ' and always use 2.
        Dim sashlifthandlequantity As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Lift Handle Quantity")
        ' Sterling keepers and locks use the "Signature" parts when this answer is "Signature" or
        ' empty, and the "Spoon" parts when it is "Spoon". Any other style adds the instruction
        ' entry but no keeper or lock part.
        Dim SashLockLineStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Lock Style")


        Dim strExteriorColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
        Dim strVintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        ' Tested with Contains for "Zone" (top sash pivot), "High Performance" (top sash bracket)
        ' and "Impact" (extra sill blocks), so longer answers holding those words also match.
        Dim strPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")

        Dim strComponentPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")

        Dim hsnScreen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")

        ' Width and height feed only the pocket-window backer rod length on the frame.
        Dim dbWidth As Single = SourceWindow.Width
        Dim dbHeight As Single = SourceWindow.Height
        Dim dbGlassWidth As Single = 0
        Dim dbGlassHeight As Single = 0
        ' Only the first glass lite is read, and Exit For stops after it. With no glass both
        ' dimensions stay 0, so the glass-size tests for doubling keepers and locks are false and
        ' only the lock count can still double them.
        For Each ogls As Glass In SourceWindow.glass
            dbGlassWidth = ogls.Width
            dbGlassHeight = ogls.Height
            Exit For
        Next

        Dim sLift As String = "-"
        Dim sPictureLift As String = "-"
        Dim strMeterStakeTag As String = strSeriesName & "-" & strBaseProductType
        Dim sLeftLiitHandle As String = sLift
        Dim sLiftHandle2 As String = "-"
        ' One variable is reused as the quantity for most parts. Each branch sets it before its
        ' lookups, so moving a lookup to another place means checking which value Multiplier holds
        ' there.
        Dim Multiplier As Single = 1
        Dim sSashKeeper As String = "-"
        Dim strGlueBead_maple As String = "-"
        Dim strGlueBead_Cherry As String = "-"

        Dim part As New MultilevelBomPart
        ' One instruction list is shared by every lookup in the method. Each part is preceded by
        ' Add calls that append to it, and nothing here ever clears it, so entries build up across
        ' sashes and the frame in loop order.
        Dim instList As New MultilevelBomInstructionList
        ' Parts that belong in the accessory pack go here instead of the BOM being walked: the
        ' Majesta top-sash screws, and the pocket-window shims, screws and backer rod.
        Dim bomAccessoryPack As MultilevelBom = oMLB.Item("Accessory Pack")

        ' Only these base types, or any pocket window, get hardware. For every other product the
        ' method ends here without touching oMLB.
        If (strBaseProductType = "DoubleHung") Or (strBaseProductType = "SingleHung") Or bPocketWindow _
          Or (strBaseProductType = "Sash Kits") Or (strBaseProductType = "SingleSlider") _
          Or (strBaseProductType = "DoubleSlider") Or (strBaseProductType = "TripleSlider") Then

            If strVintage = "" Then strVintage = ""
            ' Each child BOM is handled by its name. Sash BOMs are picked out by name, "Frame"
            ' gets frame hardware, and every other child is skipped.
            For Each bom As MultilevelBom In oMLB
                ' Contains only lets the BOM into the sash tests. A sash BOM whose exact name fits
                ' neither the top-sash nor the bottom-sash test, such as one for a third slider
                ' panel, gets no hardware at all.
                If bom.Name.Contains("Sash") Then
                    ' Top-sash role. With ReverseOperation True this matches "Sash - Top" and
                    ' "Sash - Left"; with False it matches "Sash - Top" and "Sash - Right". The
                    ' bottom-sash test below takes the other side name in each case, so each side
                    ' sash lands in exactly one branch.
                    If (bom.Name = "Sash - Top") Or _
                        ((bom.Name = "Sash - Right") And Not ReverseOperation) Or _
                        ((bom.Name = "Sash - Left") And ReverseOperation) Then

                        ' A fresh "Hardware" child is made for every matching sash and added
                        ' before any lookup. It stays in the tree even when no part ends up in it.
                        ' Keepers and locks go into this child, while pivots, latches, handles and
                        ' end caps go on the sash BOM itself.
                        Dim bomHardware As New MultilevelBom("Hardware", 1)
                        bomHardware.Description = "Hardware"
                        bom.Add(bomHardware)
                        ' Sliders skip this whole block, so they get neither sash pivots nor
                        ' Majesta sash brackets.
                        If Not IsSlider Then  'dont add sash pivots for sliders.

                            ' Majesta sashes get a bracket and bracket screws here instead of a
                            ' sash pivot; every other model gets a pivot.
                            If Model <> "Majesta" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Pivot"))
                                'sp2500 change the sash pivot to a new SKU
                                If (Model = "Sterling" Or Model = "XL Sterling") And strPerformance.Contains("Zone") Then
                                    ' The tests run in order. A Sterling or XL Sterling with a
                                    ' "Zone" performance answer gets this pivot first. Other
                                    ' Sterling or XL Sterling units and pocket windows get the
                                    ' next one, and all remaining models get the last one. These
                                    ' are exact model matches, unlike the Contains("Sterling")
                                    ' test used for keepers.
                                    CreatePartByLookup(bom, "Hardware", "", "5138720", "Sash Pivot", 2, "", "Sash Pivot", strProductSequenceCodeFrame, instList)
                                ElseIf Model = "Sterling" Or Model = "XL Sterling" Or bPocketWindow Then
                                    CreatePartByLookup(bom, "Hardware", "", "5165580", "Sash Pivot", 2, "", "Sash Pivot", strProductSequenceCodeFrame, instList)
                                Else
                                    CreatePartByLookup(bom, "Hardware", "", "5113300", "Sash Pivot", 2, "", "Sash Pivot", strProductSequenceCodeFrame, instList)
                                End If

                                'new part for high performance CR2.0 sync top sash bracket to work behind the sash pivot
                                If strPerformance.Contains("High Performance") And strUnitTypeAnswer = "Sash Only" Then
                                    instList.Add(New MultilevelBomInstruction("Component Part Name", "Top Sash Bracket"))
                                    CreatePartByLookup(bom, "Hardware", "", "5021730", "Top Sash Bracket", 2, "", "Top Sash Bracket", strProductSequenceCodeFrame, instList)
                                End If
                            Else
                                ' Majesta top sash bracket and its screws, two of each, go on the
                                ' sash BOM rather than the hardware child.
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Bracket"))
                                CreatePartByLookup(bom, "Hardware", "", "5145560", "Sash Bracket", 2, "", "Sash Bracket", strProductSequenceCodeFrame, instList)
                                'sash bracket screws
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "SCR 8X1-1/2 PFHSMS SS"))
                                CreatePartByLookup(bom, "Fastener", "", "5023990", "SCR 8X1-1/2 PFHSMS SS", 2, "", "SCR 8X1-1/2 PFHSMS SS", strProductSequenceCodeFrame, instList)
                            End If
                        End If

                        ' Contains catches "Sterling", "XL Sterling" and any other model name
                        ' holding that word. This test comes before the Traditional-or-pocket
                        ' test, so a pocket window with a Sterling model takes the Sterling
                        ' branch.
                        If Model.Contains("Sterling") Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                            ' Sterling keepers are always one per top sash. Unlike the Traditional
                            ' branch, glass size and lock count do not change this quantity.
                            Multiplier = 1
                            ' Each lock style maps every finish to its own keeper part number, and
                            ' Select Case has no Case Else. A finish missing from the list, such
                            ' as "Oil Rubbed" here, adds the instruction entry but no keeper.
                            If SashLockLineStyle = "Signature" Or SashLockLineStyle = "" Then
                                Select Case hardwarefinishalias
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106190", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5115280", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106350", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106380", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106570", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106510", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Dull (Brushed) Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5100070", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5115290", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5105930", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5115100", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106470", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        ' The custom color lookup passes an empty part number plus
                                        ' CustomList.
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList, CustomList)
                                        ' The new part is found as the last entry of
                                        ' bomHardware.Parts, which holds only if the lookup just
                                        ' appended its part to the end of that BOM. The
                                        ' SpecialOrder flag goes on the hardware child because
                                        ' that is where the keeper was added.
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            ElseIf SashLockLineStyle = "Spoon" Then
                                Select Case hardwarefinishalias
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158890", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159430", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159850", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158970", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5157740", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159780", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159440", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158710", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158600", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList, CustomList)
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select


                            End If


                            'add alone for using updated screw
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                            ' Every Sterling top sash gets two tilt latches on the sash BOM
                            ' itself, with no finish passed, whatever lock style or finish was
                            ' chosen.
                            CreatePartByLookup(bom, "Hardware", "", "5162340", "Tilt Latch", 2, "", "Tilt Latch", strProductSequenceCodeFrame, instList)

                            ' The kit is one per top sash and goes into the hardware child. For
                            ' example, an answer of "Prep Only" adds nothing, while any named
                            ' device adds the same single kit.
                            If Not ((strCheckRailOpeningControlDevice = "No") Or (strCheckRailOpeningControlDevice = "") Or (strCheckRailOpeningControlDevice = "Prep Only")) Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Window Opening Control Device"))
                                CreatePartByLookup(bomHardware, "Hardware", "", "5164850", "Window Opening Control Device Kit", 1, "", "Window Opening Control Device Kit", strProductSequenceCodeFrame, instList)
                            End If
                        ElseIf Model = "Traditional" Or bPocketWindow Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                            Multiplier = 1
                            ' Any one of the three tests gives 2, so their order does not change
                            ' the result. For example, a double hung with 36-inch-wide glass gets
                            ' 2 because 36 > 35.9375, and a 30-inch-wide lite with a lock count of
                            ' "2" also gets 2. A 30-inch lite with any other count stays at 1.
                            ' Sliders are also checked on glass height above 32.
                            If IsSlider = True And dbGlassHeight > 32 Then
                                Multiplier = 2
                            ElseIf dbGlassWidth > 35.9375 Then
                                Multiplier = 2
                            ElseIf iNum = 2 Then
                                Multiplier = 2
                            End If
                            ' This finish list has "Oil Rubbed" but no "Chrome", the reverse of
                            ' the Sterling Signature list.
                            Select Case hardwarefinishalias
                                Case "Antique Brass"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5098300", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Antique Nickel"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5114900", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Bright Brass"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5049300", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Beige"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5053620", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5043090", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Dull (Brushed) Chrome"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5099570", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Matte Black"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5154010", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Oil Rubbed"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5134120", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Rustic Umber"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5099180", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Satin Nickel"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5113130", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "White"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5048490", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList, CustomList)
                                    bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Only pocket windows get tilt latches on the top sash in this branch.
                            ' There are two, on the sash BOM, with no finish, the same part that
                            ' Sterling top sashes use.
                            If bPocketWindow = True Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                CreatePartByLookup(bom, "Hardware", "", "5162340", "Tilt Latch", 2, "", "Tilt Latch", strProductSequenceCodeFrame, instList)
                            End If

                            ' Same device rule as the Sterling branch, repeated so that
                            ' Traditional and pocket top sashes get the kit too.
                            If Not ((strCheckRailOpeningControlDevice = "No") Or (strCheckRailOpeningControlDevice = "") Or (strCheckRailOpeningControlDevice = "Prep Only")) Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Window Opening Control Device"))
                                CreatePartByLookup(bomHardware, "Hardware", "", "5164850", "Window Opening Control Device Kit", 1, "", "Window Opening Control Device Kit", strProductSequenceCodeFrame, instList)
                            End If

                        ElseIf Model = "Majesta" Then
                            ' The Majesta top-sash Hoppe lock set is added only when the Hoppe
                            ' answer mentions "Top". It consists of two trims, four screws in the
                            ' accessory pack and two lock bodies.
                            If HoppeLocks.Contains("Top") Then

                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Top Sash Trim"))
                                ' A second instruction is appended right after the part-name
                                ' entry, marking the trim as loose, before the trim lookup runs.
                                instList.Add(New MultilevelBomInstruction("Loose Lock Trim", "Yes"))
                                Multiplier = 2
                                Select Case HoppeLocksColor
                                    Case "Bright Brass"
                                        CreatePartByLookup(bom, "Hardware", "", "5147120", "Top Sash Trim", Multiplier, HoppeLocksColor, "Top Sash Trim", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bom, "Hardware", "", "5146950", "Top Sash Trim", Multiplier, HoppeLocksColor, "Top Sash Trim", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bom, "Hardware", "", "5147060", "Top Sash Trim", Multiplier, HoppeLocksColor, "Top Sash Trim", strProductSequenceCodeFrame, instList)
                                End Select

                                ' The screw lookup sits outside the color Select Case, so four
                                ' screws go to the accessory pack even when the Hoppe color has no
                                ' trim or body part.
                                CreatePartByLookup(bomAccessoryPack, "Fastener", "BFS", "5018070", "Screw", 4, "", "Screw", strProductSequenceCodeFrame, instList)

                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Top Sash Lock Body"))
                                Multiplier = 2
                                Select Case HoppeLocksColor
                                    Case "Bright Brass"
                                        CreatePartByLookup(bom, "Hardware", "", "5146260", "Top Sash Lock Body", Multiplier, HoppeLocksColor, "Top Sash Lock Body", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bom, "Hardware", "", "5146180", "Top Sash Lock Body", Multiplier, HoppeLocksColor, "Top Sash Lock Body", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bom, "Hardware", "", "5145950", "Top Sash Lock Body", Multiplier, HoppeLocksColor, "Top Sash Lock Body", strProductSequenceCodeFrame, instList)
                                End Select

                            End If

                            ' A lock count of 0, or an answer that Frac2Num turns into 0, skips
                            ' the Majesta check rail keeper. Otherwise the count itself is the
                            ' quantity: a count of "2" adds two keepers into the hardware child.
                            If iNum <> 0 Then
                                Multiplier = iNum
                                ' The keeper finish comes from the check rail lock color answer
                                ' rather than the general hardware finish, though the part numbers
                                ' match the Traditional keeper list. No instruction entry is
                                ' appended before this lookup.
                                Select Case iCheckRailLockFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5098300", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5114900", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5049300", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5053620", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5043090", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Dull (Brushed) Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5099570", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5154010", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5134120", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5099180", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5113130", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5048490", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Keeper", Multiplier, iCheckRailLockFinish, "Sash Keeper", strProductSequenceCodeFrame, instList, CustomList)
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If

                        ElseIf Model = "#916" Then
                            ' The "#916" keeper has a single part number whatever the finish; the
                            ' finish is only passed along as the color argument. It goes on the
                            ' sash BOM, not the hardware child.
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Keeper"))

                            ' Multiplier is not set in this branch, so the quantity is whatever
                            ' value the variable holds at this point.
                            CreatePartByLookup(bom, "Hardware", "", "5162260", "Sash Keeper", Multiplier, hardwarefinishalias, "Sash Keeper", strProductSequenceCodeFrame, instList)

                        End If


                        ' Majesta top sashes always get four pile pads on the sash BOM, whatever
                        ' the Hoppe answer.
                        If Model = "Majesta" Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Pile Pad"))
                            Multiplier = 4
                            CreatePartByLookup(bom, "Weatherstrip", "", "5144550", "Pile Pad", Multiplier, "", "Pile Pad", strProductSequenceCodeFrame, instList)


                            ' Ultra Series Majesta top sashes also get one right-hand and one
                            ' left-hand top end cap.
                            If strSeriesName = "Ultra Series" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Top Stl RH Grey MJ"))
                                Multiplier = 1
                                CreatePartByLookup(bom, "Molded Plastic", "", "5144440", "End Cap Top Stl RH Grey MJ", Multiplier, "", "End Cap Top Stl RH Grey MJ", strProductSequenceCodeFrame, instList)

                                instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Top Stl LH Grey MJ"))
                                Multiplier = 1
                                CreatePartByLookup(bom, "Molded Plastic", "", "5144450", "End Cap Top Stl LH Grey MJ", Multiplier, "", "End Cap Top Stl LH Grey MJ", strProductSequenceCodeFrame, instList)
                            End If

                        End If


                    ElseIf (bom.Name = "Sash - Bottom") Or _
                        ((bom.Name = "Sash - Left") And ReverseOperation = False) Or _
                        ((bom.Name = "Sash - Right") And ReverseOperation) Then

                        ' Same per-sash hardware child as on the top sash. The bottom sash's
                        ' locks, and its pocket-window tilt latches, are added into this child.
                        Dim bomHardware As New MultilevelBom("Hardware", 1)
                        bomHardware.Description = "Hardware"
                        bom.Add(bomHardware)

                        ' Bottom sash pivots follow the same slider and Majesta rules as the top
                        ' sash. Here, though, Sterling, XL Sterling and pocket windows share one
                        ' pivot regardless of performance, and only the default differs.
                        If Not IsSlider Then 'dont add sash pivots for sliders.

                            If Model <> "Majesta" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Pivot"))
                                If Model = "Sterling" Or Model = "XL Sterling" Or bPocketWindow Then
                                    CreatePartByLookup(bom, "Hardware", "", "5135180", "Sash Pivot", 2, "", "Sash Pivot", strProductSequenceCodeFrame, instList)
                                Else
                                    CreatePartByLookup(bom, "Hardware", "", "5113300", "Sash Pivot", 2, "", "Sash Pivot", strProductSequenceCodeFrame, instList)
                                End If
                            Else
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Bracket"))
                                CreatePartByLookup(bom, "Hardware", "", "5145560", "Sash Bracket", 2, "", "Sash Bracket", strProductSequenceCodeFrame, instList)
                                'sash bracket screws
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "SCR 8X1-1/2 PFHSMS SS"))
                                CreatePartByLookup(bom, "Fastener", "", "5023990", "SCR 8X1-1/2 PFHSMS SS", 2, "", "SCR 8X1-1/2 PFHSMS SS", strProductSequenceCodeFrame, instList)
                            End If
                        End If

                        ' Each Sterling bottom sash gets one left and one right check rail end cap
                        ' on the sash BOM before its lock is chosen.
                        If Model.Contains("Sterling") Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Left CheckRail End Cap"))
                            CreatePartByLookup(bom, "Hardware", "", "5147530", "Left CheckRail End Cap", 1, "", "End Cap", strProductSequenceCodeFrame, instList)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Right CheckRail End Cap"))
                            CreatePartByLookup(bom, "Hardware", "", "5146570", "Right CheckRail End Cap", 1, "", "End Cap", strProductSequenceCodeFrame, instList)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                            ' Sterling bottom sash locks are always one each and use the same
                            ' lock-style split as the top sash keepers.
                            Multiplier = 1

                            ' No Case Else: a finish missing from the chosen style's list adds the
                            ' "Sash Lock" instruction but no lock part.
                            If SashLockLineStyle = "Signature" Or SashLockLineStyle = "" Then
                                Select Case hardwarefinishalias
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106300", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5114050", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5105370", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5104010", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5106180", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5103190", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Dull (Brushed) Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5105820", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5115110", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5105890", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5114410", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5103760", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        ' Custom color locks, like the keepers, pass an empty part
                                        ' number plus CustomList.
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList, CustomList)
                                        ' The SpecialOrder flag goes on the last part of the
                                        ' hardware child because the lock lookup targets
                                        ' bomHardware.
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            ElseIf SashLockLineStyle = "Spoon" Then
                                Select Case hardwarefinishalias
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159790", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158980", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159510", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5158670", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159840", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159830", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159130", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159650", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5159060", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList, CustomList)
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If
                            ' Handles are skipped when the answer is "No" and for every slider. An
                            ' empty answer passes this test and appends both instruction entries,
                            ' but matches no style below, so no handle part is created.
                            If sashlift <> "No" And Not IsSlider Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lift Handle"))
                                instList.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                Multiplier = 1
                                ' For example, an answer of "2 Per Bottom Sash" gives two handles;
                                ' "1 Per Bottom Sash" or an empty answer gives one.
                                If sashlifthandlequantity = "2 Per Bottom Sash" Then
                                    Multiplier = 2
                                End If
                                ' The Sterling description joins style and color. For example,
                                ' "Square Style" with "White" gives "Sash Lift Handle Square Style
                                ' White". The Traditional branch below uses the plain description
                                ' "Sash Lift Handle" with the same part numbers.
                                sLift = "Sash Lift Handle " & sashlift & " " & sashlifthandlecolor

                                ' Each style has its own finish list with no Case Else, so a
                                ' finish absent from that style's list adds no handle.
                                If sashlift = "Square Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5133680", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Antique Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5134800", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5068740", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5068330", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5066950", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5154410", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Oil Rubbed"
                                            CreatePartByLookup(bom, "Hardware", "", "5134640", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5134720", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5134150", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5068600", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            ' Handles are added to the sash BOM, not the hardware
                                            ' child, so the custom part is found and flagged on
                                            ' bom.Parts.
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                ElseIf sashlift = "Traditional Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5150630", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5149750", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5149420", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5150360", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5154160", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Oil Rubbed"
                                            CreatePartByLookup(bom, "Hardware", "", "5150160", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5150290", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5150430", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5150510", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                ElseIf sashlift = "Curved Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5159180", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Antique Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5159590", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5159050", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5159750", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5159900", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5159450", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Chrome"
                                            CreatePartByLookup(bom, "Hardware", "", "5159460", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Dull (Brushed) Chrome"
                                            CreatePartByLookup(bom, "Hardware", "", "5159710", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5159480", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5159200", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5160010", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", sLift, Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                End If

                            End If

                            ' Only the exact model "XL Sterling" adds one sill pin to the bottom
                            ' sash; plain "Sterling" does not.
                            If Model = "XL Sterling" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Sill Pin"))

                                CreatePartByLookup(bom, "Hardware", "BHDDH", "5160450", "Sash Sill Pin 1/4x2", 1, "", "Sash Sill Pin", strProductSequenceCodeFrame, instList)
                            End If

                        ElseIf Model = "Traditional" Or bPocketWindow Then

                            ' Traditional and pocket bottom sash locks use the same doubling rule
                            ' as their top sash keepers. For example, 36-inch-wide glass gives two
                            ' locks, matching the two keepers added for the top sash.
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                            Multiplier = 1
                            If IsSlider = True And dbGlassHeight > 32 Then
                                Multiplier = 2
                            ElseIf dbGlassWidth > 35.9375 Then
                                Multiplier = 2
                            ElseIf iNum = 2 Then
                                Multiplier = 2
                            End If
                            ' Same finish coverage as the Traditional keeper list: "Oil Rubbed" is
                            ' listed and "Chrome" is not.
                            Select Case hardwarefinishalias
                                Case "Antique Brass"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5099000", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Antique Nickel"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5114920", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Bright Brass"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5052470", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Beige"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5054620", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5051020", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Dull (Brushed) Chrome"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5098560", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Matte Black"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5153560", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Oil Rubbed"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5134350", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Rustic Umber"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5099720", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Satin Nickel"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5113260", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "White"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "5051690", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Lock", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList, CustomList)
                                    bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Pocket windows get two different latch part numbers per finish, one
                            ' of each, into the hardware child. The custom color case instead
                            ' makes a single lookup with quantity 2, so it yields one
                            ' special-order line rather than two.
                            If bPocketWindow = True Then
                                Multiplier = 1
                                Select Case hardwarefinishalias
                                    Case "Antique Brass"
                                        ' For listed finishes each latch is preceded by its own
                                        ' instruction entry, so two "Tilt Latch" entries are
                                        ' appended.
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132140", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132760", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132620", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132410", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132340", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5107990", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5131760", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132690", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132570", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132750", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Dull (Brushed) Chrome"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132550", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132330", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5155000", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5155080", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Oil Rubbed"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132800", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5131470", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5134200", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5134520", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132420", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5131460", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5131380", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5132510", "Tilt Latch", Multiplier, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList)
                                    ' The custom latch case appends no instruction entry before
                                    ' its lookup.
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Tilt Latch", 2, hardwarefinishalias, "Tilt Latch", strProductSequenceCodeFrame, instList, CustomList)
                                        ' Flags the hardware child's last part because the custom
                                        ' latch went into bomHardware.
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If

                            ' Same handle rules as the Sterling branch: skipped for "No" and for
                            ' sliders, with a quantity of 2 only for "2 Per Bottom Sash".
                            If sashlift <> "No" And Not IsSlider Then

                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lift Handle"))
                                instList.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                Multiplier = 1
                                If sashlifthandlequantity = "2 Per Bottom Sash" Then
                                    Multiplier = 2
                                End If
                                ' Part numbers per style and finish match the Sterling lists, but
                                ' the description passed is always the plain "Sash Lift Handle".
                                If sashlift = "Square Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5133680", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Antique Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5134800", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5068740", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5068330", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5066950", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5154410", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Oil Rubbed"
                                            CreatePartByLookup(bom, "Hardware", "", "5134640", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5134720", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5134150", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5068600", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            ' Marks the sash BOM's last part, where the custom
                                            ' handle lookup added it.
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                ElseIf sashlift = "Traditional Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5150630", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5149750", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5149420", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5150360", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5154160", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Oil Rubbed"
                                            CreatePartByLookup(bom, "Hardware", "", "5150160", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5150290", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5150430", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5150510", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                ElseIf sashlift = "Curved Style" Then
                                    Select Case sashlifthandlecolor
                                        Case "Antique Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5159180", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Antique Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5159590", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Bright Brass"
                                            CreatePartByLookup(bom, "Hardware", "", "5159050", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Beige"
                                            CreatePartByLookup(bom, "Hardware", "", "5159750", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Clay (Rustic)"
                                            CreatePartByLookup(bom, "Hardware", "", "5159900", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Matte Black"
                                            CreatePartByLookup(bom, "Hardware", "", "5159450", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Chrome"
                                            CreatePartByLookup(bom, "Hardware", "", "5159460", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Dull (Brushed) Chrome"
                                            CreatePartByLookup(bom, "Hardware", "", "5159710", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Rustic Umber"
                                            CreatePartByLookup(bom, "Hardware", "", "5159480", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Satin Nickel"
                                            CreatePartByLookup(bom, "Hardware", "", "5159200", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "White"
                                            CreatePartByLookup(bom, "Hardware", "", "5160010", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(bom, "Hardware", "", "", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList, CustomList)
                                            bom.Parts(bom.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                End If


                            End If

                        ElseIf Model = "Majesta" Then
                            ' The bottom-sash Hoppe set is one trim and one lock body on the sash
                            ' BOM, added only when the Hoppe answer mentions "Bottom". Colors
                            ' outside the three listed add the instruction entries only.
                            If HoppeLocks.Contains("Bottom") Then  'hoppe locks  yes bottom sash
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Bottom Sash Trim"))
                                instList.Add(New MultilevelBomInstruction("Loose Lock Trim", "Yes"))
                                Multiplier = 1
                                Select Case HoppeLocksColor
                                    Case "Bright Brass"
                                        CreatePartByLookup(bom, "Hardware", "", "5146140", "Bottom Sash Trim", Multiplier, HoppeLocksColor, "Bottom Sash Trim", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bom, "Hardware", "", "5146300", "Bottom Sash Trim", Multiplier, HoppeLocksColor, "Bottom Sash Trim", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bom, "Hardware", "", "5145390", "Bottom Sash Trim", Multiplier, HoppeLocksColor, "Bottom Sash Trim", strProductSequenceCodeFrame, instList)
                                End Select

                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Bottom Sash Lock Body"))
                                Multiplier = 1
                                Select Case HoppeLocksColor
                                    Case "Bright Brass"
                                        CreatePartByLookup(bom, "Hardware", "", "5146320", "Bottom Sash Lock Body", Multiplier, HoppeLocksColor, "Bottom Sash Lock Body", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bom, "Hardware", "", "5146270", "Bottom Sash Lock Body", Multiplier, HoppeLocksColor, "Bottom Sash Lock Body", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bom, "Hardware", "", "5146020", "Bottom Sash Lock Body", Multiplier, HoppeLocksColor, "Bottom Sash Lock Body", strProductSequenceCodeFrame, instList)
                                End Select

                            End If

                            ' The custodial trim always passes "Black" as its color, whatever
                            ' finish was chosen elsewhere.
                            If strCustodial = "Yes" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Custodial Lock Trim"))
                                instList.Add(New MultilevelBomInstruction("Loose Lock Trim", "Yes"))
                                Multiplier = 1
                                CreatePartByLookup(bom, "Hardware", "", "5148110", "Custodial Lock Trim", Multiplier, "Black", "Custodial Lock Trim", strProductSequenceCodeFrame, instList)
                            End If

                            ' Majesta handles need the exact answer "Yes", unlike the style names
                            ' used by other models. Each listed color adds two handles and four
                            ' screws whose part number depends on the color. Any other color adds
                            ' only the instruction entries.
                            If sashlift = "Yes" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lift Handle"))
                                instList.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                Multiplier = 2
                                Select Case sashlifthandlecolor
                                    Case "Bright Brass"
                                        CreatePartByLookup(bom, "Hardware", "", "5146310", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        ' The screws are added inside each color case, so they
                                        ' appear only when a handle part is created. They go on
                                        ' the sash BOM, not the accessory pack.
                                        CreatePartByLookup(bom, "Fastener", "BFS", "5006530", "Screw", 4, "", "Screw", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bom, "Hardware", "", "5146130", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        CreatePartByLookup(bom, "Fastener", "BFS", "5128400", "Screw", 4, "", "Screw", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bom, "Hardware", "", "5146250", "Sash Lift Handle", Multiplier, sashlifthandlecolor, "Sash Lift Handle", strProductSequenceCodeFrame, instList)
                                        CreatePartByLookup(bom, "Fastener", "BFS", "5018070", "Screw", 4, "", "Screw", strProductSequenceCodeFrame, instList)
                                End Select
                            End If


                            ' Same rule as the top-sash keeper: a count of 0 adds no lock, and
                            ' otherwise the count is the quantity. For example, "2" adds two locks
                            ' in the check rail lock color.
                            If iNum <> 0 Then
                                Multiplier = iNum
                                Select Case iCheckRailLockFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5099000", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Antique Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5114920", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Bright Brass"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5052470", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Beige"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5054620", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5051020", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Dull (Brushed) Chrome"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5098560", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Matte Black"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5153560", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5134350", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5099720", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5113260", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "White"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "5051690", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(bomHardware, "Hardware", "", "", "Sash Lock", Multiplier, iCheckRailLockFinish, "Sash Lock", strProductSequenceCodeFrame, instList, CustomList)
                                        bomHardware.Parts(bomHardware.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If

                            ' Inside the Majesta branch this test always holds, so every Majesta
                            ' bottom sash gets two pile pads, half the top sash's four.
                            If Model = "Majesta" Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Pile Pad"))
                                Multiplier = 2
                                CreatePartByLookup(bom, "Weatherstrip", "", "5144550", "Pile Pad", Multiplier, "", "Pile Pad", strProductSequenceCodeFrame, instList)

                                ' Ultra Series Majesta bottom sashes get two check rail end caps
                                ' plus one right-hand and one left-hand stile end cap.
                                If strSeriesName = "Ultra Series" Then
                                    instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Btm Chkrl Grey MJ"))
                                    Multiplier = 2
                                    CreatePartByLookup(bom, "Molded Plastic", "", "5144420", "End Cap Btm Chkrl Grey MJ", Multiplier, "", "End Cap Btm Chkrl Grey MJ", strProductSequenceCodeFrame, instList)

                                    instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Btm Stl RH Blk MJ"))
                                    Multiplier = 1
                                    CreatePartByLookup(bom, "Molded Plastic", "", "5145670", "End Cap Btm Stl RH Blk MJ", Multiplier, "", "End Cap Btm Stl RH Blk MJ", strProductSequenceCodeFrame, instList)

                                    instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Btm Stl LH Blk MJ"))
                                    Multiplier = 1
                                    CreatePartByLookup(bom, "Molded Plastic", "", "5145280", "End Cap Btm Stl LH Blk MJ", Multiplier, "", "End Cap Btm Stl LH Blk MJ", strProductSequenceCodeFrame, instList)

                                End If
                            End If

                        ElseIf Model = "#916" Then
                            ' The "#916" bottom lock is two lookups, a base and a cover, each with
                            ' its own instruction entry. The finish only goes in as the color
                            ' argument.
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lock"))

                            ' As with the "#916" keeper, Multiplier is not set here, so both
                            ' lookups use the value the variable holds at this point.
                            CreatePartByLookup(bom, "Hardware", "", "5162100", "Sash Lock Base", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                            CreatePartByLookup(bom, "Hardware", "", "5162180", "Sash Lock Cover", Multiplier, hardwarefinishalias, "Sash Lock", strProductSequenceCodeFrame, instList)

                        End If

                    End If

                ElseIf bom.Name = "Frame" Then
                    ' Frame hardware splits by model: Sterling-named models and pocket windows
                    ' first, then Majesta. Traditional and "#916" frames get nothing from this
                    ' block, but the Bay cable test after it still runs.
                    If ((Model.Contains("Sterling")) Or bPocketWindow) Then
                        ' Product tree names holding "Studio" skip the sill blocks, sill pads and
                        ' frame pads but still reach the Ultra Series and pocket-window blocks
                        ' below.
                        If Not (strProductTreeName.Contains("Studio")) Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sill Block"))
                            CreatePartByLookup(bom, "Hardware", "", "5105500", "Sill Block", 2, "", "Sill Block", strProductSequenceCodeFrame, instList)
                            ' Impact performance repeats the same sill block lookup, giving two
                            ' more, so an Impact frame gets four sill blocks over two lines.
                            If strPerformance.Contains("Impact") Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Sill Block"))
                                CreatePartByLookup(bom, "Hardware", "", "5105500", "Sill Block", 2, "", "Sill Block", strProductSequenceCodeFrame, instList)
                            End If
                            ' Two different sill pad parts, two of each, are added to every
                            ' qualifying frame.
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sill Pad"))
                            CreatePartByLookup(bom, "Hardware", "", "5070240", "Sill Pad", 2, "", "Sill Pad", strProductSequenceCodeFrame, instList)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Sill Pad"))
                            CreatePartByLookup(bom, "Hardware", "", "5107650", "Sill Pad", 2, "", "Sill Pad", strProductSequenceCodeFrame, instList)
                            ' The frame pad needs both a Sterling-named model and a radius head. A
                            ' pocket window with another model gets no frame pad.
                            If Model.Contains("Sterling") And bRadiusHead Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Frame Pad"))
                                CreatePartByLookup(bom, "Hardware", "", "5030380", "Frame Pad", 2, "", "Frame Pad", strProductSequenceCodeFrame, instList)
                            End If
                        End If
                        ' For example, a square-head Ultra Series frame gets four corner keys,
                        ' while a radius-head one gets two corner keys plus four adjustable corner
                        ' keys. Every Ultra Series frame in this branch also gets two end keys.
                        If strSeriesName = "Ultra Series" Then
                            If bRadiusHead Then
                                Multiplier = 2
                            Else
                                Multiplier = 4
                            End If
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Corner Key"))
                            CreatePartByLookup(bom, "Hardware", "", "5070450", "Corner Key", Multiplier, "", "Corner Key", strProductSequenceCodeFrame, instList)

                            If bRadiusHead Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Adjustable Corner Key"))
                                CreatePartByLookup(bom, "Hardware", "", "5075290", "Adjustable Corner Key", 4, "", "Adjustable Corner Key", strProductSequenceCodeFrame, instList)
                            End If

                            instList.Add(New MultilevelBomInstruction("Component Part Name", "End Key"))
                            CreatePartByLookup(bom, "Hardware", "", "5068700", "End Key", 2, "", "End Key", strProductSequenceCodeFrame, instList)
                        End If
                        ' Pocket-window frames put 40 shims, 8 screws and the backer rod into the
                        ' accessory pack rather than the frame BOM.
                        If bPocketWindow Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Shim 1/16"" x 5/8"" GL 17"))
                            CreatePartByLookup(bomAccessoryPack, "Foam", "BFMDH", "5160970", "Shim 1/16"" x 5/8"" GL 17", 40, "", "Shim 1/16"" x 5/8"" GL 17", strProductSequenceCodeFrame, instList)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Scr 8 x 2 1/4"" PFHWS, Zyel"))
                            CreatePartByLookup(bomAccessoryPack, "Fastener", "BFS", "5014060", "Scr 8 x 2 1/4"" PFHWS, Zyel", 8, "", "Scr 8 x 2 1/4"" PFHWS, Zyel", strProductSequenceCodeFrame, instList)

                            ' Backer rod quantity is twice the width plus twice the height,
                            ' divided by 12. For example, width 36 and height 60 give (72 + 120) /
                            ' 12 = 16.
                            Multiplier = ((dbWidth * 2) + (dbHeight * 2)) / 12
                            ' The result is rounded upward through MathHelpers.Round with a
                            ' precision argument of 1. For example, width 35.5 and height 59.25
                            ' give 189.5 / 12 = 15.79..., which rounds up to 15.8.
                            Multiplier = SharedLibrary.MathHelpers.Round(Multiplier, 1, GeneralMath.RoundDirection.RoundUp)
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Backer Rod 5/8"" Closed 775"))
                            CreatePartByLookup(bomAccessoryPack, "Foam", "B5318", "5162460", "Backer Rod 5/8"" Closed 775", Multiplier, "", "Backer Rod 5/8"" Closed 775", strProductSequenceCodeFrame, instList)
                        End If

                    ElseIf Model = "Majesta" Then
                        ' Every Majesta frame gets four each of the reinforcement plates, bolts
                        ' and T-nuts, whatever the series or Hoppe answer.
                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Reinforcement Plates"))
                        Multiplier = 4
                        CreatePartByLookup(bom, "Hardware", "", "5145930", "Reinforcement Plates", Multiplier, "", "Reinforcement Plates", strProductSequenceCodeFrame, instList)

                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Bolt 8/32 x 1 1/2 PPH SS"))
                        Multiplier = 4
                        CreatePartByLookup(bom, "Fastener", "", "5145080", "Bolt 8/32 x 1 1/2 PPH SS", Multiplier, "", "Bolt 8/32 x 1 1/2 PPH SS", strProductSequenceCodeFrame, instList)

                        instList.Add(New MultilevelBomInstruction("Component Part Name", "T-Nut 8/32 x 7/16, ZP"))
                        Multiplier = 4
                        CreatePartByLookup(bom, "Fastener", "", "5145510", "T-Nut 8/32 x 7/16, ZP", Multiplier, "", "T-Nut 8/32 x 7/16, ZP", strProductSequenceCodeFrame, instList)

                        ' Head and bottom pins follow the same Contains tests as the Hoppe sash
                        ' trims. An answer naming both "Top" and "Bottom" adds both pins, and one
                        ' naming neither adds none.
                        If HoppeLocks.Contains("Top") Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Pin - Head MJ"))
                            Multiplier = 1
                            CreatePartByLookup(bom, "Hardware", "", "5144780", "Pin - Head MJ", Multiplier, "", "Pin - Head MJ", strProductSequenceCodeFrame, instList)

                        End If
                        If HoppeLocks.Contains("Bottom") Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Pin - Bottom MJ"))
                            Multiplier = 1
                            CreatePartByLookup(bom, "Hardware", "", "5145740", "Pin - Bottom MJ", Multiplier, "", "Pin - Bottom MJ", strProductSequenceCodeFrame, instList)

                        End If

                        ' These three items, one sill pin cap, two jamb liner foam pads and two
                        ' pile pads, are added to every Majesta frame.
                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Cap Sill Pin GRY MJ"))
                        Multiplier = 1
                        CreatePartByLookup(bom, "Vinyl", "", "5146240", "Cap Sill Pin GRY MJ", Multiplier, "", "Cap Sill Pin GRY MJ", strProductSequenceCodeFrame, instList)

                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Foam Pad Jambliner JB"))
                        Multiplier = 2
                        CreatePartByLookup(bom, "Foam", "", "5144390", "Foam Pad Jambliner JB", Multiplier, "", "Foam Pad Jambliner JB", strProductSequenceCodeFrame, instList)

                        instList.Add(New MultilevelBomInstruction("Component Part Name", "Pile Pad"))
                        Multiplier = 2
                        CreatePartByLookup(bom, "Weatherstrip", "", "5144550", "Pile Pad", Multiplier, "", "Pile Pad", strProductSequenceCodeFrame, instList)

                        ' Ultra Series Majesta frames add end keys and sill end caps, then the
                        ' same corner key rule as the Sterling branch: four corner keys on a
                        ' square head, or two plus four adjustable ones on a radius head.
                        If strSeriesName = "Ultra Series" Then
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "End Key"))
                            CreatePartByLookup(bom, "Hardware", "", "5068700", "End Key", 2, "", "End Key", strProductSequenceCodeFrame, instList)

                            instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Sill LH UW MJ"))
                            Multiplier = 1
                            CreatePartByLookup(bom, "Molded Plastic", "", "5144460", "End Cap Sill LH UW MJ", Multiplier, "", "End Cap Sill LH UW MJ", strProductSequenceCodeFrame, instList)

                            instList.Add(New MultilevelBomInstruction("Component Part Name", "End Cap Sill RH UW MJ"))
                            Multiplier = 1
                            CreatePartByLookup(bom, "Molded Plastic", "", "5144530", "End Cap Sill RH UW MJ", Multiplier, "", "End Cap Sill RH UW MJ", strProductSequenceCodeFrame, instList)

                            If bRadiusHead Then
                                Multiplier = 2
                            Else
                                Multiplier = 4
                            End If
                            instList.Add(New MultilevelBomInstruction("Component Part Name", "Corner Key"))
                            CreatePartByLookup(bom, "Hardware", "", "5070450", "Corner Key", Multiplier, "", "Corner Key", strProductSequenceCodeFrame, instList)
                            If bRadiusHead Then
                                instList.Add(New MultilevelBomInstruction("Component Part Name", "Adjustable Corner Key"))
                                CreatePartByLookup(bom, "Hardware", "", "5075290", "Adjustable Corner Key", 4, "", "Adjustable Corner Key", strProductSequenceCodeFrame, instList)
                            End If

                        End If

                    End If

                    ' Bay product trees may get a cable support system and two guide tubes on the
                    ' frame. This runs for every model, after the model-specific frame parts.
                    If strProductTreeName.Contains("Bay") Then
                        ' The flag starts True and is cleared only when a B2I mull on the window's
                        ' left has a left-side window with the same StartY as this window. With no
                        ' left mulls, or none of that type, it stays True.
                        Dim b2iFound As Boolean = True
                        If SourceWindow.LeftMulls.Count > 0 Then
                            For Each om As Mull In SourceWindow.LeftMulls
                                If om.MullType = MullTypes.B2IMull Then
                                    For Each ow As AWindow In om.LeftWindows
                                        ' StartY values are compared with SinglesAreEqual rather
                                        ' than the = operator.
                                        If SinglesAreEqual(ow.StartY, SourceWindow.StartY) Then
                                            b2iFound = False
                                            ' Exit For leaves only the inner window loop; the
                                            ' check after it then breaks out of the mull loop too,
                                            ' so the search stops at the first match.
                                            Exit For
                                        End If
                                    Next
                                    If Not b2iFound Then Exit For
                                End If
                            Next
                        End If
                        ' A window without a ParentWrapping leaves the head and seat board answer
                        ' empty, so it still gets the cable parts. Only a "Walk Out" answer on the
                        ' wrapping suppresses them.
                        If b2iFound Then
                            Dim sWWType As String = ""
                            If Not SourceWindow.ParentWrapping Is Nothing Then
                                sWWType = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Head and Seat Board")
                            End If
                            If sWWType <> "Walk Out" Then
                                ' The cable support system (one) and guide tubes (two) are added
                                ' without instruction entries, so they reuse whatever the shared
                                ' instruction list holds by then.
                                CreatePartByLookup(bom, "Hardware", "", "5068880", "Cable Support System", 1, "", "Cable Support System", strProductSequenceCodeFrame, instList)
                                CreatePartByLookup(bom, "Hardware", "", "5074120", "Cable Guide Tube", 2, "", "Cable Guide Tube", strProductSequenceCodeFrame, instList)
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

End Class
