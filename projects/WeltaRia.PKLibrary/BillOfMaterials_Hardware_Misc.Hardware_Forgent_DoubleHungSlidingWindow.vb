' Walks the top-level entries of a multilevel bill of materials. For each entry it first appends
' colour-keyed hardware parts through CreatePartByLookup, then copies that entry's hardware-class
' parts into a child sub-assembly. Question answers are read once before the loop, and hardware
' colour, window width or height, hinging and unit type then choose the codes, counts and
' branches. All lookups share one growing instruction list and one Qty variable, so each group
' sets Qty and appends its own instruction before its call. Copied originals stay in place, each
' tagged with one shared RemoveAssembly instruction.
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region " Hardware Forgent Double Hung SlidingWindow "
    ''' <summary>
    ''' Adds the colour-specific sash and frame hardware for double-hung, single-slider and triple
    ''' sliding windows. It then moves each sash's or frame's hardware into a "Sash Hardware" or
    ''' "Frame Hardware" sub-assembly, as far as the unit type allows.
    ''' </summary>
    Private Sub Hardware_Forgent_DoubleHungSlidingWindow(ByVal SourceWindow As Window, ByVal oMLB As CommonLibrary.MultilevelBom)

        ' One instruction object is created here and the same instance is attached to every
        ' original hardware part copied into a sub-assembly.
        Dim exclude As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' The list is created once, before the loop, and never cleared. Every CreatePartByLookup
        ' call gets the whole list built so far, including entries added while handling earlier
        ' parts, such as "Loose Sash Limiter" or "Loose Window Opening Control Device".
        Dim oMLBReplacementParts As CommonLibrary.MultilevelBomInstructionList
        Dim Qty As Single
        Dim GlassColor As String, InteriorColor As String, SubUnitType As String
        Dim WinWidth As Single, WinHeight As Single, GlassWidth As Single, GlassHeight As Single
        ' The product type is turned into text once, and every later product test is a substring
        ' check on it. So a type name containing "DoubleHung" anywhere enters the hardware steps,
        ' just as one containing "SingleSlider" does.
        Dim BaseProductType As String = SourceWindow.BaseProductType.ToString()

        Dim SingleSlider As Boolean
        ' SubUnitType holds the "Unit Type" answer, compared below with "Complete Unit", "Sash
        ' Only" and "Frame Only". Buildout holds the "Sub Unit Type" answer and names the sash
        ' positions to group.
        SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim Buildout As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        ' This is a substring test on the product type name. Triple sliding windows are detected
        ' separately through IsForgentTripleSlidingWin.
        SingleSlider = BaseProductType.Contains("SingleSlider")

        ' Computed once and reused in five places: the product test at the top of the loop, the
        ' double-hung versus slider branch, the left and right operating-hardware tests, the frame
        ' grouping test and the device quantity. A triple unit is therefore handled as a slider
        ' throughout, even when its type name lacks "SingleSlider".
        Dim IsForgentTripleSlidingWin As Boolean = CC_IsForgentTripleSlidingWindow(SourceWindow)

        Dim ReplacementProduct As String = SubUnitType
        If CC_IsFieldService(SourceWindow) Then
            ReplacementProduct = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
        End If

        Dim ReverseOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True, "")
        Dim bIsReversedOperation As Boolean = True
        If ReverseOperation = "No" Then bIsReversedOperation = False
        Dim bIsSingleSlider As Boolean = SingleSlider And bIsReversedOperation

        ' This text is passed unchanged to every lookup call in the method.
        Dim ReturnProductCodeFrameText As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)

        Dim Hardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        ' HardwColor is matched by exact text against five values: "White", "Clay (Rustic)",
        ' "Satin Nickel", "Matte Black" and "Custom Hardware Color". It is also passed as the
        ' colour argument of every coloured lookup, including the slider lift handles, whose code
        ' comes from GlassColor instead.
        Dim HardwColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        Dim Keeper As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Sash Lift Handle(s)", True, "")
        Dim LiftHandleOption As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Lift Handle Color", True, "")
        Dim LiftQty As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Lift Handle Quantity", True, "")
        Dim MullionExterior As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color", True, "")
        ' Model is only tested for the substring "Glastra/Wood". In every sash branch that test
        ' alone decides whether a Lift Handles instruction and part are added. The keeper, lock,
        ' latch, button, pivot and roller groups ignore it.
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        ' FA_AF picks the fixed and operating slider sashes. With "FA", the left sash gets a
        ' keeper and fixed keys, and the right sash gets a lock, tilt latches, a handle and
        ' rollers. "AF" mirrors this. Any other value gives both sashes a lock and, except on
        ' triple sliders, no tilt latches or rollers.
        Dim FA_AF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Read once here but used only on entries named exactly "Frame". There it decides whether
        ' an opening-control device is added and whether the loose marker goes with it.
        Dim WindowOpeningControlDevice As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device", True, "")

        ' Qty is shared by every hardware group, and each group sets it before its own lookup.
        Qty = 0.0
        ' The exterior comes from .BaseColor and the interior from .Color. The frame finish is
        ' used first; for "Sash Only" units the sash finish is the fallback when the frame answer
        ' is empty.
        GlassColor = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).BaseColor
        If SubUnitType = "Sash Only" And GlassColor = "" Then GlassColor = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).BaseColor
        InteriorColor = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Color
        If SubUnitType = "Sash Only" And InteriorColor = "" Then InteriorColor = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Color

        ' Width drives the double-hung keeper, lock and handle counts, and height drives the
        ' slider keeper and lock counts. Both step at 30. Example: a unit 32 wide and 28 high gets
        ' 2 keepers per double-hung sash but only 1 keeper on a slider sash.
        WinWidth = SourceWindow.Width
        WinHeight = SourceWindow.Height
        GlassWidth = 0.0
        GlassHeight = 0.0
        For Each oGlass As ParadigmPlus.Glass In SourceWindow.glass
            GlassWidth = oGlass.Width
            GlassHeight = oGlass.Height
            Exit For
        Next

        ' A non-empty interior colour that differs from the exterior one replaces it. For example,
        ' exterior base "Sahara" with interior "Cloud" gives GlassColor "Cloud". That value then
        ' picks the Satin Nickel lift handle (code 1100000231) and every slider lift handle.
        If InteriorColor <> "" And InteriorColor <> GlassColor Then GlassColor = InteriorColor

        ' Worked example: on a White double-hung unit where "Sash - Top" comes before "Sash -
        ' Bottom" in oMLB, the bottom sash's pivot lookup gets this list in order. It holds the
        ' top sash's Sash Pivot, Sash Keeper, Tilt Latch and Tilt Latch Button entries, then Lift
        ' Handles if the top handle was answered "Yes", then the bottom sash's own new Sash Pivot
        ' entry.
        oMLBReplacementParts = New CommonLibrary.MultilevelBomInstructionList
        ' Each entry is finished before the next one starts, with hardware added first and
        ' grouping second. That order lets the grouping step below pick up the parts created a few
        ' lines earlier on the same entry. Moving the grouping ahead of the hardware steps would
        ' leave the new hardware outside the sub-assembly.
        For Each part As CommonLibrary.MultilevelBom In oMLB
            ' This test never changes inside the loop. When it is false for a product, the method
            ' adds nothing and groups nothing, because the grouping steps below sit inside this If
            ' as well.
            If BaseProductType.Contains("DoubleHung") Or BaseProductType.Contains("SingleSlider") Or IsForgentTripleSlidingWin Then
                If part.Name.Contains("Sash") Then
                    ' Double-hung branch. Only parts named exactly "Sash - Top" or "Sash - Bottom"
                    ' get hardware. Other sash parts still pass through the grouping below.
                    If Not (SingleSlider Or IsForgentTripleSlidingWin) Then  'Double Hung Unit
                        If part.Name = "Sash - Top" Then
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Pivot"))
                            ' The pivot pair is added whatever the hardware colour. The top and
                            ' bottom sashes use different pivot codes.
                            CreatePartByLookup(part, "Hardware", "", "1100000236", "Sash Pivot", 2.0, "", "Sash Pivot", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            ' Each hardware group appends its "Component Part Name" instruction
                            ' just before its lookup call. When the colour Select below matches no
                            ' case, the instruction is still added but no part is created.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                            ' Double-hung quantities step on window width. A width below 30 gives
                            ' 1, so 29.9 gives 1 and 30 gives 2.
                            If WinWidth < 30 Then Qty = 1.0 Else Qty = 2.0
                            ' Only these five HardwColor values produce a part. Any other value,
                            ' including an empty answer, adds nothing for this group.
                            Select Case HardwColor
                                ' Example: White hardware on a 36-wide unit gives 2 keepers with
                                ' code 1100000228, and the same unit in Clay (Rustic) gives 2 with
                                ' code 1100000229. Each Case makes exactly one lookup, and the
                                ' first matching Case ends the Select.
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000228", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000229", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000230", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000414", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    ' Custom colours are looked up with an empty code, and the
                                    ' newest entry of part.Parts is flagged as a special order.
                                    ' This relies on the lookup having appended the new part at
                                    ' the end of part.Parts. If Parts were empty, the index would
                                    ' be -1.
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Latches are a fixed 2 per double-hung sash, whatever the width. Qty
                            ' is set again here because the keeper step above may have left it at
                            ' 1 on a narrow unit. Without the reset, a 24-wide unit would get 1
                            ' latch.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                            Qty = 2.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000233", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000234", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000235", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000416", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    ' With a custom colour this flag line runs right after the
                                    ' latch lookup. So it marks the latch just created, not the
                                    ' keeper, which its own earlier line already marked.
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Buttons come after latches on both double-hung sashes. By the button
                            ' lookup, the list therefore ends with this sash's Sash Pivot, keeper
                            ' or lock, Tilt Latch and Tilt Latch Button entries, in that order,
                            ' after whatever earlier entries added.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch Button"))
                            Qty = 2.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000294", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000295", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000239", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000417", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' No lift handles are added for any model whose name contains
                            ' "Glastra/Wood".
                            If Not Model.Contains("Glastra/Wood") Then
                                ' Fetched afresh each time an entry named exactly "Sash - Top" is
                                ' reached, and used nowhere else. An empty answer, "No" or any
                                ' text other than "Yes" leaves the top sash without handles, even
                                ' though the Glastra/Wood test has already passed.
                                Dim TopSashHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Top Sash Handle", True, "")
                                ' The top sash gets lift handles only when "Top Sash Handle" is
                                ' answered exactly "Yes". The bottom sash below gets them without
                                ' that question.
                                If TopSashHandle = "Yes" Then
                                    ' The instruction is appended once, ahead of both the
                                    ' plain-colour chain and the Satin Nickel Select. The chain's
                                    ' three tests and the Satin Nickel test exclude one another,
                                    ' so at most one handle lookup runs for this sash.
                                    oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Lift Handles"))
                                    ' Same width step as the keeper: a 28-wide unit gets 1 handle
                                    ' and a 36-wide one gets 2.
                                    If WinWidth < 30 Then Qty = 1.0 Else Qty = 2.0
                                    ' Example: Matte Black on a 40-wide unit reaches the third
                                    ' test and adds 2 handles with code 1100000415. Satin Nickel
                                    ' fails all three tests and goes on to the GlassColor Select
                                    ' below.
                                    If HardwColor = "White" Then
                                        CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    ElseIf HardwColor = "Clay (Rustic)" Then
                                        CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    ElseIf HardwColor = "Matte Black" Then
                                        CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    End If
                                    ' With Satin Nickel hardware, the handle code follows
                                    ' GlassColor. Cloud reuses the White code, Sahara or Bronze
                                    ' the Clay code, and Midnight the Matte Black code. Any other
                                    ' glass colour, and "Custom Hardware Color" hardware, adds no
                                    ' lift handle.
                                    If HardwColor = "Satin Nickel" Then
                                        Select Case GlassColor
                                            Case "Cloud"
                                                CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                            Case "Sahara", "Bronze"
                                                CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                            Case "Midnight"
                                                CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        End Select
                                    End If
                                End If
                            End If
                        ElseIf part.Name = "Sash - Bottom" Then
                            ' The bottom sash mirrors the top one with three differences. Its
                            ' pivot code is 1100000237, it gets a lock in place of a keeper, and
                            ' it gets lift handles without any Top Sash Handle answer.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Pivot"))
                            CreatePartByLookup(part, "Hardware", "", "1100000237", "Sash Pivot", 2.0, "", "Sash Pivot", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            ' The lock count uses the same width step as the top keeper. A 30-wide
                            ' unit gets 2 locks here and 2 keepers on the top sash, and a 29-wide
                            ' one gets 1 of each.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                            If WinWidth < 30 Then Qty = 1.0 Else Qty = 2.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000225", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000226", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000227", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000413", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Qty is reset to 2 for the same reason as on the top sash: the lock
                            ' step may have left it at 1.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                            Qty = 2.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000233", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000234", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000235", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000416", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch Button"))
                            Qty = 2.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000294", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000295", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000239", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000417", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' Unlike the top sash, no Top Sash Handle answer is read here. Only
                            ' the Glastra/Wood model test can leave the bottom sash without
                            ' handles.
                            If Not Model.Contains("Glastra/Wood") Then
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Lift Handles"))
                                If WinWidth < 30 Then Qty = 1.0 Else Qty = 2.0
                                ' Example: a 24-wide White unit adds 1 handle with code
                                ' 1100000231. "Custom Hardware Color" matches none of these tests
                                ' and not the Satin Nickel test below either, so it gets no
                                ' handle, even though the Lift Handles instruction was already
                                ' appended.
                                If HardwColor = "White" Then
                                    CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                ElseIf HardwColor = "Clay (Rustic)" Then
                                    CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                ElseIf HardwColor = "Matte Black" Then
                                    CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                End If
                                ' Example: Satin Nickel hardware with a Bronze frame exterior, and
                                ' an interior that is empty or also Bronze, leaves GlassColor as
                                ' "Bronze". The bottom sash then takes 1 or 2 handles with the
                                ' Clay code 1100000232.
                                If HardwColor = "Satin Nickel" Then
                                    Select Case GlassColor
                                        Case "Cloud"
                                            CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        Case "Sahara", "Bronze"
                                            CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        Case "Midnight"
                                            CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    End Select
                                End If
                            End If
                        End If
                    ElseIf (SingleSlider = True Or IsForgentTripleSlidingWin = True) Then   'Single Slider Unit or Triple Sliding Window
                        ' Worked example: a single slider answered "FA", 40 high and in White
                        ' gives the left sash 2 keepers (1100000228) and 4 fixed keys but no lock.
                        ' Since the hinging is not "AF" and the unit is not triple, it gets no
                        ' latches, handle or roller.
                        If part.Name = "Sash - Left" Then
                            If FA_AF = "FA" Then
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                                ' Slider quantities step on window height instead of width, at the
                                ' same threshold of 30.
                                If WinHeight < 30 Then Qty = 1.0 Else Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000228", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000229", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000230", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000414", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                ' The fixed-sash keys are a flat 4 whatever the size. Like pivots
                                ' and rollers, they are looked up with an empty colour argument,
                                ' so the hardware colour never changes them.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Slider Fixed Sash Key"))
                                CreatePartByLookup(part, "Hardware", "", "1100000526", "Slider Fixed Sash Key", 4.0, "", "Slider Fixed Sash Key", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            Else
                                ' Every hinging value other than "FA" gives the left sash a lock
                                ' in place of a keeper. That includes "AF", an empty answer and
                                ' any unexpected text.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                                If WinHeight < 30 Then Qty = 1.0 Else Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000225", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000226", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000227", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000413", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If
                            ' part.Name is already "Sash - Left" here, so for a triple sliding
                            ' window this condition holds whatever the hinging. The left sash then
                            ' always gets tilt latches, buttons, a lift handle and rollers.
                            If FA_AF = "AF" Or (IsForgentTripleSlidingWin = True And part.Name.Contains("Left")) Then
                                ' Examples: a single slider answered "AF" gives the left sash its
                                ' lock plus this whole group. A triple slider answered "FA" gives
                                ' the same left sash a keeper, fixed keys and this group as well.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000233", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000234", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000235", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000416", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch Button"))
                                Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000294", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000295", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000239", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000417", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                If Not Model.Contains("Glastra/Wood") Then
                                    oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Lift Handles"))
                                    Qty = 1.0
                                    ' Slider lift handles are chosen by GlassColor alone, not
                                    ' HardwColor, at a fixed quantity of 1. Only Cloud, Sahara and
                                    ' Midnight add a handle here.
                                    Select Case GlassColor
                                        Case "Cloud"
                                            ' The code comes from GlassColor, but HardwColor is
                                            ' still passed as the colour argument. So a "Custom
                                            ' Hardware Color" slider can receive a handle here,
                                            ' and no SpecialOrder flag is set for it.
                                            CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        ' "Bronze" shares the Sahara code on double-hung Satin
                                        ' Nickel handles, but it is not matched here and adds no
                                        ' slider handle.
                                        Case "Sahara"
                                            CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        Case "Midnight"
                                            CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    End Select
                                End If
                                ' Each operating side sash gets 2 rollers with no colour argument.
                                ' A triple slider reaches this on both side sashes, giving 4
                                ' rollers across the unit, and its centre sash has none.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sliding Window Roller"))
                                CreatePartByLookup(part, "Hardware", "", "1100000238", "Sliding Window Roller", 2.0, "", "Sliding Window Roller", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            End If
                        ElseIf part.Name = "Sash - Right" Then
                            ' Worked example: a single slider answered "AF", 20 high and in Matte
                            ' Black gets 1 keeper (1100000414) and 4 fixed keys on this right
                            ' sash. The left sash already got 1 lock (1100000413) plus the
                            ' operating group.
                            If FA_AF = "AF" Then
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                                If WinHeight < 30 Then Qty = 1.0 Else Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000228", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000229", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000230", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000414", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Slider Fixed Sash Key"))
                                CreatePartByLookup(part, "Hardware", "", "1100000526", "Slider Fixed Sash Key", 4.0, "", "Slider Fixed Sash Key", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            Else
                                ' "FA" and every value other than "AF" put a lock on the right
                                ' sash. With "FA", the operating group below follows on this same
                                ' sash.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Lock"))
                                If WinHeight < 30 Then Qty = 1.0 Else Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000225", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000226", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000227", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000413", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Sash Lock", Qty, HardwColor, "Sash Lock", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                            End If
                            ' As on the left sash, the name test is always true in this branch.
                            ' Triple sliding windows therefore always fit operating hardware to
                            ' the right sash too.
                            If FA_AF = "FA" Or (IsForgentTripleSlidingWin = True And part.Name.Contains("Right")) Then
                                ' Example: a triple slider answered "AF" gets a keeper and fixed
                                ' keys on the right sash, then this group anyway. Both of its side
                                ' sashes therefore carry latches, buttons, a handle and rollers.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch"))
                                Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000233", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000234", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000235", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000416", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch", Qty, HardwColor, "Tilt Latch", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Tilt Latch Button"))
                                Qty = 2.0
                                Select Case HardwColor
                                    Case "White"
                                        CreatePartByLookup(part, "Hardware", "", "1100000294", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Clay (Rustic)"
                                        CreatePartByLookup(part, "Hardware", "", "1100000295", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Satin Nickel"
                                        CreatePartByLookup(part, "Hardware", "", "1100000239", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(part, "Hardware", "", "1100000417", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(part, "Hardware", "", "", "Tilt Latch Button", Qty, HardwColor, "Tilt Latch Button", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        part.Parts(part.Parts.Count - 1).SpecialOrder = True
                                End Select
                                If Not Model.Contains("Glastra/Wood") Then
                                    oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Lift Handles"))
                                    Qty = 1.0
                                    Select Case GlassColor
                                        Case "Cloud"
                                            CreatePartByLookup(part, "Hardware", "", "1100000231", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        Case "Sahara"
                                            CreatePartByLookup(part, "Hardware", "", "1100000232", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                        Case "Midnight"
                                            CreatePartByLookup(part, "Hardware", "", "1100000415", "Lift Handles", Qty, HardwColor, "Lift Handles", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    End Select
                                End If
                                ' On a single slider answered "FA" or "AF", exactly one side sash
                                ' reaches a roller step, so the unit ends with 2 rollers. Any
                                ' other hinging answer gives a single slider no rollers.
                                oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sliding Window Roller"))
                                CreatePartByLookup(part, "Hardware", "", "1100000238", "Sliding Window Roller", 2.0, "", "Sliding Window Roller", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            End If
                        ElseIf part.Name = "Sash - Center" Then
                            ' Only an entry named exactly "Sash - Center" reaches here. Whatever
                            ' the hinging, it never gets a lock, latch, button, lift handle or
                            ' roller.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Keeper"))
                            ' The centre sash of a triple slider takes twice the side count: 2
                            ' below a height of 30, otherwise 4.
                            If WinHeight < 30 Then Qty = 2.0 Else Qty = 4.0
                            Select Case HardwColor
                                Case "White"
                                    CreatePartByLookup(part, "Hardware", "", "1100000228", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(part, "Hardware", "", "1100000229", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(part, "Hardware", "", "1100000230", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(part, "Hardware", "", "1100000414", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(part, "Hardware", "", "", "Sash Keeper", Qty, HardwColor, "Sash Keeper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                                    part.Parts(part.Parts.Count - 1).SpecialOrder = True
                            End Select
                            ' The centre sash always gets a keeper, fixed keys and a rubber-bumper
                            ' limiter with its screws, whatever FA_AF says.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Slider Fixed Sash Key"))
                            CreatePartByLookup(part, "Hardware", "", "1100000526", "Slider Fixed Sash Key", 4.0, "", "Slider Fixed Sash Key", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sash Limiter - Rubber Bumper"))
                            CreatePartByLookup(part, "Hardware", "BHDMW", "560010", "Sash Limiter - Rubber Bumper", 2.0, "", "Sash Limiter - Rubber Bumper", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                            ' No "Component Part Name" instruction is appended for the screw. Its
                            ' lookup therefore gets a list whose last entry is "Sash Limiter -
                            ' Rubber Bumper", the same list the bumper itself received.
                            CreatePartByLookup(part, "Hardware", "BFSMW", "1100000312", "Sash Limiter Screw #7A X 3/4 PH Pan HD 18-8-SS Tapping SMS", 2.0, "", "Sash Limiter Screw #7A X 3/4 PH Pan HD 18-8-SS Tapping SMS", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                        End If
                    End If
                ElseIf part.Name = "Frame" Then
                    ' Read on each entry named exactly "Frame". These frame additions also run for
                    ' double-hung units; only the frame grouping further down is limited to
                    ' sliders.
                    Dim Sash_Limiter As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Limiter", True, "")
                    ' Any answer containing "Yes" adds the limiter and marks it as loose. The
                    ' loose instruction stays in the shared list for every later lookup.
                    If Sash_Limiter.Contains("Yes") Then
                        oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Loose Sash Limiter", "Yes"))
                        CreatePartByLookup(part, "Hardware", "BHDMW", "560010", "Sash Limiter", 2.0, "", "Sash Limiter", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                    End If
                    Dim FixedSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Fixed Sash", True, "")
                    ' "Top Only" adds a limiter with its screws but appends no "Component Part
                    ' Name" instruction of its own.
                    If FixedSash = "Top Only" Then
                        ' Example: a "Yes" limiter answer together with Fixed Sash "Top Only"
                        ' makes two separate limiter lookups of 2 each. The second one still
                        ' receives the "Loose Sash Limiter" instruction appended for the first.
                        CreatePartByLookup(part, "Hardware", "BHDMW", "560010", "Sash Limiter", 2.0, "", "Sash Limiter", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                        CreatePartByLookup(part, "Hardware", "BFSMW", "1100000312", "Sash Limiter Screw #7A X 3/4 PH Pan HD 18-8-SS Tapping SMS", 2.0, "", "Sash Limiter Screw #7A X 3/4 PH Pan HD 18-8-SS Tapping SMS", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                    End If

                    ' No device is added for "No", an empty answer or "Prep Only". Every other
                    ' answer adds one.
                    If WindowOpeningControlDevice <> "No" And WindowOpeningControlDevice <> "" And WindowOpeningControlDevice <> "Prep Only" Then
                        oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Window Opening Control Device"))  'OPIE-17697
                        ' Only the exact answer "Yes, Sent Loose" also marks the device as loose.
                        If WindowOpeningControlDevice = "Yes, Sent Loose" Then
                            ' Appended after the Component Part Name entry, so the device lookup
                            ' below receives both instructions, with the loose one last.
                            oMLBReplacementParts.Add(New CommonLibrary.MultilevelBomInstruction("Loose Window Opening Control Device", "Yes"))
                        End If
                        ' A triple sliding window takes 4 devices; every other unit takes 2.
                        If IsForgentTripleSlidingWin = True Then  'OPIE-17658
                            Qty = 4.0
                        Else
                            Qty = 2.0
                        End If
                        ' Examples: a triple slider answered "Yes" gets 4 devices (1100000478)
                        ' without the loose instruction. A double-hung unit answered "Yes, Sent
                        ' Loose" gets 2 devices with it. Qty is set on both paths, so no earlier
                        ' group's count leaks in.
                        CreatePartByLookup(part, "Hardware", "", "1100000478", "Window Opening Control Device", Qty, "", "Window Opening Control Device", ReturnProductCodeFrameText, oMLBReplacementParts, Nothing)
                    End If
                End If
                ' The flag is reset for every entry, so a match on one sash never carries over to
                ' the next. It is computed for frames too, but only the sash grouping reads it.
                Dim isTargetPart As Boolean = False
                ' "All" matches every position. "Left & Right" matches only through the last two
                ' branches, because the earlier Left and Right tests do not accept it.
                If part.Name.Contains("Top") AndAlso (Buildout = "Top" Or Buildout = "All") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Bottom") AndAlso (Buildout = "Bottom" Or Buildout = "All") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Left") AndAlso (Buildout = "Left" Or Buildout = "All") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Right") AndAlso (Buildout = "Right" Or Buildout = "All") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Center") AndAlso (Buildout = "Center" Or Buildout = "All") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Left") AndAlso (Buildout = "Left" Or Buildout = "Left & Right") Then
                    isTargetPart = True
                ElseIf part.Name.Contains("Right") AndAlso (Buildout = "Right" Or Buildout = "Left & Right") Then
                    isTargetPart = True
                End If

                ' And binds tighter than Or, so this reads as "Complete Unit" Or ("Sash Only" And
                ' isTargetPart). A complete unit therefore groups every sash whatever Buildout
                ' says. Buildout only narrows the grouping when sashes are supplied alone, and
                ' every other SubUnitType value groups no sash.
                If part.Name.Contains("Sash") AndAlso (SubUnitType = "Complete Unit" Or SubUnitType = "Sash Only" And isTargetPart) Then
                    ' A new sub-assembly with quantity 1 is built for each qualifying sash entry,
                    ' so two sashes get two separate "Sash Hardware" children.
                    Dim mlbSub As New CommonLibrary.MultilevelBom("Sash Hardware", 1.0)
                    ' The loop only adds instructions to existing items. The sub-assembly is
                    ' attached through part.Add after the loop has finished.
                    For Each oPart As CommonLibrary.MultilevelBomPart In part.Parts
                        Dim strPartClass As String = "", strProductType As String = ""
                        ' A part with no "Part Class" instruction counts as non-hardware and stays
                        ' where it is.
                        If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
                        ' Every part already on the entry is examined, not only those this method
                        ' just created. So any part whose Part Class is exactly "Hardware" is
                        ' copied.
                        If strPartClass = "Hardware" Then
                            Dim newPart As New CommonLibrary.MultilevelBomPart
                            ' The freshly made newPart is replaced by what CopyBOMParts returns,
                            ' and that returned object is what the sub-assembly receives.
                            newPart = CopyBOMParts(newPart, oPart)
                            mlbSub.Parts.Add(newPart)
                            ' The original is left in part.Parts and only gains the exclude
                            ' instruction. The copy placed in the sub-assembly was taken before
                            ' this line ran.
                            oPart.Instructions.Add(exclude)
                        End If
                    Next
                    ' An empty sub-assembly is never attached, so sashes or frames without
                    ' hardware get no "Sash Hardware" or "Frame Hardware" child.
                    If mlbSub.Parts.Count > 0 Then part.Add(mlbSub)
                End If
                ' Frame hardware is grouped only for sliders. Double-hung frames keep their
                ' hardware ungrouped. Only "Complete Unit" and "Frame Only" units are grouped.
                If part.Name = "Frame" AndAlso (SingleSlider = True Or IsForgentTripleSlidingWin = True) Then
                    ' A "Sash Only" unit never groups frame hardware, and, by the sash test above,
                    ' a "Frame Only" unit never groups sash hardware. A "Complete Unit" groups
                    ' both.
                    If SubUnitType = "Complete Unit" Or SubUnitType = "Frame Only" Then
                        ' Example: a single-slider "Complete Unit" whose frame got a limiter and 2
                        ' devices ends with one "Frame Hardware" child. That child holds copies of
                        ' those parts if they carry Part Class "Hardware", and each original is
                        ' tagged for removal.
                        Dim mlbSub As New CommonLibrary.MultilevelBom("Frame Hardware", 1.0)
                        For Each oPart As CommonLibrary.MultilevelBomPart In part.Parts
                            Dim strPartClass As String = "", strProductType As String = ""
                            If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
                            If strPartClass = "Hardware" Then
                                Dim newPart As New CommonLibrary.MultilevelBomPart
                                newPart = CopyBOMParts(newPart, oPart)
                                mlbSub.Parts.Add(newPart)
                                oPart.Instructions.Add(exclude)
                            End If
                        Next
                        If mlbSub.Parts.Count > 0 Then part.Add(mlbSub)
                    End If
                End If
            End If
        Next
    End Sub
#End Region
End Class
