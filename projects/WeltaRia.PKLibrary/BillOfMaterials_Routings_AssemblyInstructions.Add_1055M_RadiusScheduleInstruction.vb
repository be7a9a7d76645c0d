' Builds manufacturing-schedule instructions on a window's multilevel bill of materials, inside a
' partial class that inherits VSAPKLibrary. Each private Sub takes the window and one BOM assembly
' (sometimes one part as well). It tests assembly names, part descriptions and question answers
' read through CSSharedFunctions, then appends MultilevelBomInstruction objects to the part, to
' the assembly, or to the parent window's "Parent Window Assembly Instructions" BOM. The radius
' and geometric routines end with the same step, which adds applied-jamb and applied-accessory
' specials to that parent BOM only when no instruction of that name is there yet. The hung-sash
' routines give sash members a role name and a saw loading order, and add hardware, frame and
' sash-size data to assemblies.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions

    Inherits WeltaRia.VSAPKLibrary

#Region " add 1055M - Radius Schedule "
    ''' <summary>
    ''' Adds a "1055M - Radius Schedule" instruction to one part, named after the assembly's shape.
    ''' It first applies skip rules for casing and accessory assemblies, then applies a segment
    ''' filter for Octagonal_Latitude_Head windows. The parent-window specials at the end run even
    ''' when the part itself received no instruction.
    ''' </summary>
    Private Sub Add_1055M_RadiusScheduleInstruction(ByVal oWindow As AWindow, _
                                                    ByVal oAssembly As MultilevelBom, _
                                                    ByVal oPart As MultilevelBomPart)

        'February 2012.  New V-groove part we are adding to the frame. The part looks line a V but we do no track it as a radius part in 3D or store 
        'the radius value on the part. But with this design for this size frames. Eliminates a mitered joint.  So this part is coming across with
        'the Radius 3D creator code.  BUT it does not want Radius sched Instructions
        Dim IsBy3 As Boolean = oPart.Description.Contains("3 1/2")
        ' Not binds only to the first comparison, so this block runs for every ID except
        ' "WindowUnit-Fentech". A "NoGlassWindowUnit-Fentech" part enters through the Or branch as
        ' well.
        If Not oPart.ID = "WindowUnit-Fentech" Or oPart.ID = "NoGlassWindowUnit-Fentech" Then
            ' A part with no "Radius" instruction is skipped for two cases: an exterior casing
            ' assembly whose "Apply Exterior Casing/Accessories" answer is "No", and an interior
            ' casing assembly whose jambs are "No" or "Component Back-Order".
            If IsNothing(oPart.Instructions("Radius")) Then
                ' And evaluates both sides, but the right side guards its own lookup with IsNot
                ' Nothing AndAlso, so a missing instruction just makes the whole test False and
                ' the part proceeds.
                If oAssembly.Name = "Exterior Casing/Accessories" And (oAssembly.Instructions("Apply Exterior Casing/Accessories") IsNot Nothing AndAlso oAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "No") Then
                    Exit Sub
                ElseIf oAssembly.Name = "Interior Casing/Accessories" And (oAssembly.Instructions("Jambs Applied") IsNot Nothing AndAlso (oAssembly.Instructions("Jambs Applied").Value = "No" Or oAssembly.Instructions("Jambs Applied").Value = "Component Back-Order")) Then
                    Exit Sub
                End If
            ElseIf Not IsNothing(oPart.Instructions("Radius")) Then
                ' A part that carries a "Radius" instruction is filtered only by the interior
                ' jambs rule. For example, a radius part in "Exterior Casing/Accessories" whose
                ' apply answer is "No" still receives the schedule instruction.
                If oAssembly.Name = "Interior Casing/Accessories" And (oAssembly.Instructions("Jambs Applied") IsNot Nothing AndAlso (oAssembly.Instructions("Jambs Applied").Value = "No" Or oAssembly.Instructions("Jambs Applied").Value = "Component Back-Order")) Then
                    Exit Sub
                End If
            End If
        End If

        ' The instruction value defaults to "Radius". An assembly-level "Shape Name" instruction
        ' replaces it with that instruction's value, which also feeds the segment test below.
        Dim sShapeName As String = "Radius"
        If IsNothing(oAssembly.Instructions("Shape Name")) = False Then
            sShapeName = oAssembly.Instructions("Shape Name").Value
        End If


        Dim bIsLatArrowSegment As Boolean
        bIsLatArrowSegment = False
        ' The segment flag needs both conditions. For example, shape "Arch Segment" on an
        ' Octagonal_Latitude_Head window sets it, while the same shape on any other product type
        ' leaves it False.
        If oWindow.ProductType = ProductTypes.Octagonal_Latitude_Head And sShapeName.Contains("Segment") Then
            bIsLatArrowSegment = True
        End If

        Dim oInstruction As New MultilevelBomInstruction("1055M - Radius Schedule", sShapeName)

        ' For latitude segments, only parts whose description contains "Head" or parts in the
        ' "Unit" assembly get the instruction. For example, a "Jamb Side" part in "Frame" is left
        ' without one. Every other part always gets it.
        If (bIsLatArrowSegment = False) Or (bIsLatArrowSegment = True And (oPart.Description.Contains("Head") Or oAssembly.Name = "Unit")) Then

            oPart.Instructions.Add(oInstruction)

        End If

        ' and now handle special instructions

        If Not oWindow.ParentCommon Is Nothing Then
            ' These specials belong to the parent window, not to the part, so each is looked up by
            ' name before it is added. This keeps repeated calls for many parts from adding
            ' copies.
            If Not oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions") Is Nothing Then

                Dim sCurrentValue As String
                Dim oInstruction2 As MultilevelBomInstruction

                Dim sCurrentValue2 As String
                Dim oInstruction3 As MultilevelBomInstruction

                If oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions("Specials Info-Applied Jambs") Is Nothing Then
                    ' The jambs answer is read from the parent's wrapping object, not from this
                    ' window. Only the exact back-end value "Yes" adds the special, so any other
                    ' answer leaves the parent BOM unchanged.
                    sCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
                    If sCurrentValue = "Yes" Then
                        oInstruction2 = New MultilevelBomInstruction("Specials Info-Applied Jambs", "Applied Jambs")
                        oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions.Add(oInstruction2)
                    End If

                End If

                If oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions("Specials Info-Applied Accessories") Is Nothing Then
                    ' The "Applied Accessories" special is driven by the exterior
                    ' casing/accessories answer of the parent wrapping, using the same exact "Yes"
                    ' test.
                    sCurrentValue2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
                    If sCurrentValue2 = "Yes" Then
                        oInstruction3 = New MultilevelBomInstruction("Specials Info-Applied Accessories", "Applied Accessories")
                        oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions.Add(oInstruction3)
                    End If

                End If

            End If
        End If


    End Sub
#End Region

#Region " add 1064M - Geometric Schedule "
    ''' <summary>
    ''' Geometric counterpart of the radius routine. Its name-based skip rules apply to every part:
    ''' exterior apply "No", interior apply "No", and interior jambs "No" or "Component Back-Order".
    ''' It has no segment filter, so any part that passes always receives the instruction.
    ''' </summary>
    Private Sub Add_1064M_GeometricScheduleInstruction(ByVal oWindow As AWindow, _
                                                       ByVal oAssembly As MultilevelBom, _
                                                       ByVal oPart As MultilevelBomPart)

        ' Each rule exits only when both the assembly name matches and the named instruction
        ' exists with the blocking value. A missing instruction never blocks.
        If oAssembly.Name = "Exterior Casing/Accessories" And (oAssembly.Instructions("Apply Exterior Casing/Accessories") IsNot Nothing AndAlso oAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "No") Then
            Exit Sub
        End If
        If oAssembly.Name = "Interior Casing/Accessories" And (oAssembly.Instructions("Apply Interior Casing/Accessories") IsNot Nothing AndAlso oAssembly.Instructions("Apply Interior Casing/Accessories").Value = "No") Then
            Exit Sub
        End If
        If oAssembly.Name = "Interior Casing/Accessories" And (oAssembly.Instructions("Jambs Applied") IsNot Nothing AndAlso (oAssembly.Instructions("Jambs Applied").Value = "No" Or oAssembly.Instructions("Jambs Applied").Value = "Component Back-Order")) Then
            Exit Sub
        End If

        ' Same default-and-override rule as the radius routine, with "Geometric" as the fallback
        ' shape.
        Dim sShapeName As String = "Geometric"
        If IsNothing(oAssembly.Instructions("Shape Name")) = False Then
            sShapeName = oAssembly.Instructions("Shape Name").Value
        End If

        Dim oInstruction As New MultilevelBomInstruction("1064M - Geometric Schedule", sShapeName)
        oPart.Instructions.Add(oInstruction)

        ' and now handle special instructions

        If Not oWindow.ParentCommon Is Nothing Then
            ' This tail repeats the radius routine's parent-level specials. An existing name on
            ' the parent BOM blocks a second add, whichever routine added it first.
            If Not oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions") Is Nothing Then

                Dim sCurrentValue As String
                Dim oInstruction2 As MultilevelBomInstruction

                Dim sCurrentValue2 As String
                Dim oInstruction3 As MultilevelBomInstruction

                If oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions("Specials Info-Applied Jambs") Is Nothing Then
                    sCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
                    If sCurrentValue = "Yes" Then
                        oInstruction2 = New MultilevelBomInstruction("Specials Info-Applied Jambs", "Applied Jambs")
                        oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions.Add(oInstruction2)
                    End If

                End If

                If oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions("Specials Info-Applied Accessories") Is Nothing Then
                    sCurrentValue2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
                    If sCurrentValue2 = "Yes" Then
                        oInstruction3 = New MultilevelBomInstruction("Specials Info-Applied Accessories", "Applied Accessories")
                        oWindow.ParentCommon.MultiLevelBOM("Parent Window Assembly Instructions").Instructions.Add(oInstruction3)
                    End If

                End If

            End If
        End If


    End Sub
#End Region

#Region " AddHungSashSawPartTypeSortInstruction "
    ''' <summary>
    ''' Gives a sash member two instructions, "Part Type Sort" (its role, such as "Top Rail") and
    ''' "Saw Loading Order" (a digit string). The role comes from the assembly name plus the part
    ''' description prefix. The digit depends on whether the window is latitude, single hung, a
    ''' slider type, or has an odd sash split.
    ''' </summary>
    Private Sub AddHungSashSawPartTypeSortInstruction(ByVal oWindow As AWindow, _
                                                      ByVal oAssembly As MultilevelBom, _
                                                      ByVal oPart As MultilevelBomPart)
        Dim oInstruction As New MultilevelBomInstruction("Part Type Sort", "")
        Dim bIsLatitude As Boolean = False
        Dim bIsPictureSlider As Boolean = False
        Dim bIsSingleHung As Boolean = False
        Dim bIsSingleSlider As Boolean = False
        Dim bIsTripleSlider As Boolean = False

        ' The window-type flags are computed once, before the Select, and each branch only reads
        ' them. Single hung and single-hung bay windows both count as single hung.
        bIsLatitude = CSSharedFunctions.CC_IsLatitude(oWindow)


        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)


        bIsSingleHung = False
        If CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHungBay(oWindow) Then

            bIsSingleHung = True
        End If

        Dim oSawLoadingOrderInstruction As New MultilevelBomInstruction("Saw Loading Order", "")
        Select Case oAssembly.Name
            Case "Sash - Top"
                Dim bIsOddSplit As Boolean = False
                Dim oValue As Object
                ' A split counts as odd for any answer other than "Even". When the window has no
                ' dimensions or no "Sash Split" dimension, it stays even.
                If Not oWindow.Dimensions Is Nothing AndAlso Not oWindow.Dimensions("Sash Split") Is Nothing Then
                    oValue = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                    If oValue <> "Even" Then
                        bIsOddSplit = True
                    End If
                End If

                If oPart.Description.StartsWith("Sash Check Rail") Then
                    oInstruction.Value = "Keeper Rail"

                    ' In the top sash, the even and odd latitude branches give the same digits for
                    ' both rails. The keeper rail is "2" for latitude and "1" otherwise, and the
                    ' top rail is the reverse.
                    If bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "2"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "2"
                    Else
                        oSawLoadingOrderInstruction.Value = "1"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Rail Top") Then
                    oInstruction.Value = "Top Rail"

                    If bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "1"
                    Else
                        oSawLoadingOrderInstruction.Value = "2"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Stile") Then
                    oInstruction.Value = "Stile"

                    ' The top-sash stile is the only top member that depends on the split. It is
                    ' "5" for a latitude window with an even split and "3" in every other case.
                    If bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "5"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "3"
                    Else
                        oSawLoadingOrderInstruction.Value = "3"
                    End If

                End If
            Case "Sash - Bottom"
                Dim bIsOddSplit As Boolean = False
                Dim oValue As Object
                If Not oWindow.Dimensions Is Nothing AndAlso Not oWindow.Dimensions("Sash Split") Is Nothing Then
                    oValue = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                    If oValue <> "Even" Then
                        bIsOddSplit = True
                    End If
                End If

                ' The single-hung test comes first, so a latitude single-hung window ignores the
                ' split. Traced results for lock rail, handle rail and stile: latitude single hung
                ' gives 3, 2, 1; latitude even gives 3, 4, 6; latitude odd gives 2, 1, 3;
                ' non-latitude gives 1, 2, 3.
                If oPart.Description.StartsWith("Sash Check Rail") Then
                    oInstruction.Value = "Lock Rail"
                    If bIsLatitude And bIsSingleHung Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "2"
                    Else
                        oSawLoadingOrderInstruction.Value = "1"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Rail Bottom") Then
                    oInstruction.Value = "Handle Rail"
                    If bIsLatitude And bIsSingleHung Then
                        oSawLoadingOrderInstruction.Value = "2"
                    ElseIf bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "4"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "1"
                    Else
                        oSawLoadingOrderInstruction.Value = "2"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Stile") Then
                    oInstruction.Value = "Stile"
                    If bIsLatitude And bIsSingleHung Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude And Not bIsOddSplit Then
                        oSawLoadingOrderInstruction.Value = "6"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "3"
                    Else
                        oSawLoadingOrderInstruction.Value = "3"
                    End If

                End If
            ' Side sashes use slider type instead of split. The tests run in the order single,
            ' picture, triple, so a window that matches more than one takes the first. The slider
            ' flags only matter when the window is latitude.
            Case "Sash - Left", "Sash - Right"

                If oPart.Description.StartsWith("Sash Rail Top") Then
                    oInstruction.Value = "Top Rail"

                    If bIsLatitude And bIsSingleSlider Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude And bIsPictureSlider Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude And bIsTripleSlider Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "1"
                    Else
                        oSawLoadingOrderInstruction.Value = "3"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Rail Bottom") Then
                    oInstruction.Value = "Bottom Rail"

                    If bIsLatitude And bIsSingleSlider Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude And bIsPictureSlider Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude And bIsTripleSlider Then
                        oSawLoadingOrderInstruction.Value = "4"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "1"
                    Else
                        oSawLoadingOrderInstruction.Value = "3"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Meeting Stile") And oPart.Description.Contains("Inactive") Then

                    ' "Inactive" must be tested before "Active" because the text "Inactive"
                    ' contains "Active". Reversing the branches would tag keeper stiles as lock
                    ' stiles. A keeper stile is always "3".
                    oInstruction.Value = "Keeper Stile"
                    oSawLoadingOrderInstruction.Value = "3"

                ElseIf oPart.Description.StartsWith("Sash Meeting Stile") And oPart.Description.Contains("Active") Then

                    ' Lock stile digits: latitude single or picture slider gives "2", latitude
                    ' triple gives "1", other latitude gives "2", and non-latitude gives "1".
                    oInstruction.Value = "Lock Stile"
                    If bIsLatitude And bIsSingleSlider Then
                        oSawLoadingOrderInstruction.Value = "2"
                    ElseIf bIsLatitude And bIsPictureSlider Then
                        oSawLoadingOrderInstruction.Value = "2"
                    ElseIf bIsLatitude And bIsTripleSlider Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "2"
                    Else
                        oSawLoadingOrderInstruction.Value = "1"
                    End If

                ElseIf oPart.Description.StartsWith("Sash Stile") Then

                    ' A "Sash Meeting Stile" with neither word does not start with "Sash Stile",
                    ' so it reaches no branch and gets neither instruction.
                    oInstruction.Value = "Handle Stile"
                    If bIsLatitude And bIsSingleSlider Then
                        oSawLoadingOrderInstruction.Value = "3"
                    ElseIf bIsLatitude And bIsPictureSlider Then
                        oSawLoadingOrderInstruction.Value = "1"
                    ElseIf bIsLatitude And bIsTripleSlider Then
                        oSawLoadingOrderInstruction.Value = "2"
                    ElseIf bIsLatitude Then
                        oSawLoadingOrderInstruction.Value = "4"
                    Else
                        oSawLoadingOrderInstruction.Value = "2"
                    End If

                End If

            ' Center and single-sash assemblies use fixed digits with no window-type tests.
            ' Meeting stiles and plain stiles both load first ("1").
            Case "Sash - Center", "Sash"

                If oPart.Description.StartsWith("Sash Rail Top") Then
                    oInstruction.Value = "Top Rail"
                    oSawLoadingOrderInstruction.Value = "2"
                ElseIf oPart.Description.StartsWith("Sash Rail Bottom") Then
                    oInstruction.Value = "Bottom Rail"
                    oSawLoadingOrderInstruction.Value = "3"
                ElseIf oPart.Description.StartsWith("Sash Meeting Stile") Then
                    oInstruction.Value = "Keeper Stile"
                    oSawLoadingOrderInstruction.Value = "1"
                ElseIf oPart.Description.StartsWith("Sash Stile") Then
                    oInstruction.Value = "Stile"
                    oSawLoadingOrderInstruction.Value = "1"
                End If
        End Select

        ' The two instructions are added independently, each only when its value was set.
        ' Assemblies outside the Select, and descriptions that match no prefix, leave the part
        ' unchanged.
        If oInstruction.Value <> "" Then oPart.Instructions.Add(oInstruction)
        If oSawLoadingOrderInstruction.Value <> "" Then oPart.Instructions.Add(oSawLoadingOrderInstruction)


    End Sub



#End Region

#Region " add 1053M - Hung Sash Hardware Schedule Instruction "
    ''' <summary>
    ''' Adds a "1053M - Hung Sash Hardware Schedule" instruction to a sash assembly, then adds
    ''' optional handle-colour, night-latch and pivot-pin instructions. The early exits cover
    ''' glass-only units, standalone glass component parts, a window with an empty BOM (the index 0
    ''' read below needs an entry), and assemblies whose names lack "Sash".
    ''' </summary>
    Private Sub Add_1053M_HungSashHardwareScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "") = "Glass Only" Then
            Exit Sub
        End If

        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then
            Exit Sub
        End If

        If oWindow.MultiLevelBOM.Count = 0 Then
            Exit Sub
        End If

        If oAssembly.Name.Contains("Sash") = False Then
            Exit Sub
        End If

        Dim sExtColor As String
        Dim sIntFinish As String
        Dim sHardwareColor As String
        Dim sNewValue As String
        Dim sASMName As String = ""
        Dim sNiteLatchFallProtection As String

        sHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True, "")
        sIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")

        Dim oPartProduct As MultilevelBom
        oPartProduct = oWindow.MultiLevelBOM(0)

        ' The product entry at index 0 must carry "Product Sequence". Without it the routine exits
        ' before adding any instruction, so even the colour and latch instructions are skipped.
        If oPartProduct.Instructions("Product Sequence") Is Nothing Then
            Exit Sub
        Else
            sNewValue = oPartProduct.Instructions("Product Sequence").Value
        End If

        If Not oAssembly.Instructions("Cart Name") Is Nothing Then
            sASMName = oAssembly.Instructions("Cart Name").Value
        End If

        Dim oInstruction As New MultilevelBomInstruction("1053M - Hung Sash Hardware Schedule", sNewValue)

        ' A "Cart Name" value replaces the product sequence, except when it is "Both" or empty.
        ' For example, cart "Top" gives value "Top", and cart "Both" keeps the product sequence.
        If sASMName <> "Both" And sASMName <> "" Then
            oInstruction.Value = sASMName
        End If

        oAssembly.Instructions.Add(oInstruction)

        Dim oInstruction2 As New MultilevelBomInstruction("Non-Standard Handle Color", "")
        ' For non-laminate interiors, only White or Beige exteriors are compared, and a hardware
        ' colour that differs is flagged (White exterior with "Bronze" hardware gives "Bronze").
        ' Laminate interiors flag any colour other than "Clay (Rustic)". An empty hardware answer
        ' never adds the instruction.
        If sIntFinish <> "Interior Laminate" Then
            If sExtColor = "White" And sHardwareColor <> "White" Then
                oInstruction2.Value = sHardwareColor
            ElseIf sExtColor = "Beige" And sHardwareColor <> "Beige" Then
                oInstruction2.Value = sHardwareColor
            End If
        ElseIf sIntFinish = "Interior Laminate" Then
            If sHardwareColor <> "Clay (Rustic)" Then
                oInstruction2.Value = sHardwareColor
            End If

        End If

        If oInstruction2.Value <> "" Then
            oAssembly.Instructions.Add(oInstruction2)
        End If


        ' Night-latch data is attached only to the assembly whose "Glass Location" is "Keeper
        ' Sash", and only when the answer is non-empty.
        If Not oAssembly.Instructions("Glass Location") Is Nothing AndAlso oAssembly.Instructions("Glass Location").Value = "Keeper Sash" Then
            sNiteLatchFallProtection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Nite Latch/Fall Protection", True, "")
            If sNiteLatchFallProtection <> "" Then
                Dim oInstruction5 As New MultilevelBomInstruction("Nite Latch/Fall Protection", sNiteLatchFallProtection)
                oAssembly.Instructions.Add(oInstruction5)
            End If
        End If

        Dim sVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
        ' The whole vintage answer becomes the value, so any vintage text containing "Pivot Pin"
        ' is carried over unchanged.
        If sVintage.Contains("Pivot Pin") Then
            Dim oInstruction25 As New MultilevelBomInstruction("Pivot Pin Style", sVintage)
            oAssembly.Instructions.Add(oInstruction25)
        End If


    End Sub
#End Region

#Region " add 1291M - Hung Frame Fabbing Schedule "
    ''' <summary>
    ''' Adds the "1291M - Hung Frame Fabbing Schedule" instruction, always with the value "Frame".
    ''' It applies only to an assembly named exactly "Frame", so names such as "Frame - Head" do not
    ''' qualify.
    ''' </summary>
    Private Sub Add_1291M_HungFrameFabbingSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        If oAssembly.Name <> "Frame" Then
            Exit Sub
        End If

        Dim sModel As String
        Dim sProductName As String
        sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")


        Dim sNewValue As String = ""

        Dim oInstruction As New MultilevelBomInstruction("1291M - Hung Frame Fabbing Schedule", "Frame")

        oAssembly.Instructions.Add(oInstruction)


    End Sub
#End Region

#Region " add 1292M - Hung Frame Sub Assembly Schedule "
    ''' <summary>
    ''' Unlike the fabbing schedule, any assembly whose name contains "Frame" qualifies. The value
    ''' is the product tree name returned by CustomString.
    ''' </summary>
    Private Sub Add_1292M_HungFrameSubAssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        If oAssembly.Name.Contains("Frame") = False Then
            Exit Sub
        End If


        Dim sNewValue As String
        sNewValue = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)

        Dim oInstruction As New MultilevelBomInstruction("1292M - Hung Frame Sub Assembly Schedule", sNewValue)

        oAssembly.Instructions.Add(oInstruction)

        ' The current "Sash Split" answer is copied to the frame assembly as text, for example
        ' "Even", whenever the window has that dimension.
        If Not oWindow.Dimensions("Sash Split") Is Nothing Then
            Dim oSplitValue As Object
            oSplitValue = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
            Dim SplitInstruction As New MultilevelBomInstruction("Sash Split", CType(oSplitValue, String))
            oAssembly.Instructions.Add(SplitInstruction)
        End If

    End Sub
#End Region

#Region " add 1293M - Hung Sash Hardware Schedule "
    ''' <summary>
    ''' Adds a "1293M - Hung Sash Hardware Schedule" instruction to a hardware assembly, using the
    ''' parent assembly's "Assembly Description" as its value. It then adds sash OSM width and
    ''' height values computed by CustomValue. The skip rules match the 1053M routine, except that
    ''' the assembly name must contain "Hardware".
    ''' </summary>
    Private Sub Add_1293M_HungSashHardwareSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "") = "Glass Only" Then
            Exit Sub
        End If

        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then
            Exit Sub
        End If

        If oWindow.MultiLevelBOM.Count = 0 Then
            Exit Sub
        End If

        If oAssembly.Name.Contains("Hardware") = False Then
            Exit Sub
        End If


        Dim sSashSequence As String
        Dim sExtColor As String
        Dim sIntFinish As String
        Dim sHardwareColor As String
        Dim sNewValue As String

        sSashSequence = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        sHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True, "")
        sIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")

        Dim oWnwrpProduct As MultilevelBom
        oWnwrpProduct = oWindow.MultiLevelBOM(0)
        Dim oParentAssy As MultilevelBom
        ' The parent assembly is looked up in the parent window's common object and supplies the
        ' schedule value through GetInstructionValues.
        oParentAssy = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
        sNewValue = ""
        sNewValue = GetInstructionValues(oParentAssy.Instructions("Assembly Description"))
        Dim oInstruction As New MultilevelBomInstruction("1293M - Hung Sash Hardware Schedule", sNewValue)

        oAssembly.Instructions.Add(oInstruction)

        Dim nSashOSMWidth As Single
        Dim nSashOSMHeight As Single


        ' Double-hung products pick top-sash sizes for keeper assemblies and bottom-sash sizes for
        ' lock assemblies. A double-hung hardware assembly whose name contains neither word gets
        ' no OSM sizes. All other products use the plain sash formulas.
        If sSashSequence.Contains("Double Hung") = True Then

            If oAssembly.Name.Contains("Keeper") = True Then
                ' Each size is computed only when the product entry at index 0 has no instruction
                ' of that name yet. The new value is added to this hardware assembly, not to the
                ' product, and is converted from Single to text by CType.
                If oWnwrpProduct.Instructions("Sash OSM Width") Is Nothing Then
                    nSashOSMWidth = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", Nothing, oWindow)
                    AddNewAssemblyInstruction(oAssembly, "Sash OSM Width", CType(nSashOSMWidth, String))
                End If

                If oWnwrpProduct.Instructions("Sash OSM Height") Is Nothing Then
                    nSashOSMHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, oWindow)
                    AddNewAssemblyInstruction(oAssembly, "Sash OSM Height", CType(nSashOSMHeight, String))
                End If

            ElseIf oAssembly.Name.Contains("Lock") = True Then
                If oWnwrpProduct.Instructions("Sash OSM Width") Is Nothing Then
                    nSashOSMWidth = CSSharedFunctions.CustomValue("CalculateBottomSashOSMWidth", Nothing, oWindow)
                    AddNewAssemblyInstruction(oAssembly, "Sash OSM Width", CType(nSashOSMWidth, String))
                End If

                If oWnwrpProduct.Instructions("Sash OSM Height") Is Nothing Then
                    nSashOSMHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, oWindow)
                    AddNewAssemblyInstruction(oAssembly, "Sash OSM Height", CType(nSashOSMHeight, String))
                End If
            End If
        Else
            ' Non-double-hung products take the single-sash width and height formulas, under the
            ' same rule that a size already on the product entry is not computed again.
            If oWnwrpProduct.Instructions("Sash OSM Width") Is Nothing Then
                nSashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, oWindow)
                AddNewAssemblyInstruction(oAssembly, "Sash OSM Width", CType(nSashOSMWidth, String))
            End If

            If oWnwrpProduct.Instructions("Sash OSM Height") Is Nothing Then
                nSashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, oWindow)
                AddNewAssemblyInstruction(oAssembly, "Sash OSM Height", CType(nSashOSMHeight, String))
            End If
        End If

    End Sub
#End Region

End Class
