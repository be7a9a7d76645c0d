' Adds work-order instructions to a window's multilevel bill of materials: glazing bead part lists
' with keeper placement, cut-part lists, factory mulling schedules, and field mull schedules with
' frame prep descriptions. Each routine takes a window or a common (a group of windows), the
' assembly BOM being built, and sometimes a part or a production line. It writes
' MultilevelBomInstruction entries into the assembly's or part's Instructions collection, which
' the code indexes by name and tests against Nothing. Some routines read instructions that earlier
' calls on the same assembly wrote, such as Keeper Quantity, Keeper Location and Product Sequence,
' and check for them so that calls for several parts of one assembly add them once. Values come
' from product name, series, window size, part cut length, mull types, and how the window's frame
' segments line up with its sub-mull group.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PKLibrary.Constants
Imports System.Math
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "1065M - Windquest Hung Glazing Bead Parts List"

    ''' <summary>
    ''' Tags a glazing bead part with the 1065M instruction, works out the keeper position for hung
    ''' and slider units on the parent assembly, and renames the part type for profile 4022.
    ''' </summary>
    Private Sub Add_1065M_WindquestHungGlazingBeadPartsListInstruction(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart)
        Dim windowProdName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' Starts with an empty value. If the assembly has no Glass Location instruction the value
        ' stays empty, even for a Frame.
        Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1065M - Windquest Hung Glazing Bead Parts List", "")

        'TFS#15359 - Review 1009W, 1065M instruction and value logic
        If Not oAssembly.Instructions("Glass Location") Is Nothing Then
            'If the Assembly is the Sash the value is the glass location. If the Assembly is the Frame the value is the Frame name.
            If oAssembly.Name <> "Frame" Then
                ' Any assembly not named exactly "Frame" takes the glass location text, so sash
                ' assemblies such as "Sash - Top" are labelled by where their glass sits.
                newInstruction.Value = oAssembly.Instructions("Glass Location").Value
            ElseIf oAssembly.Name = "Frame" Then
                newInstruction.Value = oAssembly.Name
            End If
        End If
        oPart.Instructions.Add(newInstruction)

        'TFS#15359 - Review 1009W, 1065M instruction and value logic
        'Add the keeper instructions - only if we are running into a Hung or Slider on the Frame or Sash.
        Dim strOrient As String = "Horizontal"
        ' Parts without a Part Orientation instruction are treated as horizontal, so on a Hung
        ' product an untagged bead still triggers the keeper logic.
        If Not oPart.Instructions("Part Orientation") Is Nothing Then
            strOrient = oPart.Instructions("Part Orientation").Value
        End If

        ' Keepers matter on horizontal beads of Hung units and on vertical beads of Slider units.
        ' Every other product and orientation pairing skips straight to the profile check at the
        ' end.
        If ((strOrient = "Horizontal") And (windowProdName.Contains("Hung"))) Or ((strOrient = "Vertical") And (windowProdName.Contains("Slider"))) Then
            ' Stays "0" unless a keeper part with quantity "1" is found below. If the assembly
            ' already has a Keeper Quantity instruction, it also stays "0", and no keeper location
            ' is written on this call.
            Dim strKeeperQty As String = "0"
            'Get the keeper quantity.
            If oAssembly.Instructions("Keeper Quantity") Is Nothing Then
                ' Scans the sibling parts of the assembly for the first part typed "Keeper" that
                ' has a Quantity instruction of exactly "1". Any other quantity text is ignored.
                For Each KeeperBeadQty As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                    If Not KeeperBeadQty.Instructions("Part Type") Is Nothing Then
                        If KeeperBeadQty.Instructions("Part Type").Value = "Keeper" Then
                            If Not KeeperBeadQty.Instructions("Quantity") Is Nothing Then
                                If KeeperBeadQty.Instructions("Quantity").Value = "1" Then
                                    Dim newKeeperQtyInstruction As New CommonLibrary.MultilevelBomInstruction("Keeper Quantity", KeeperBeadQty.Instructions("Quantity").Value)
                                    ' Writing Keeper Quantity onto the assembly means that later
                                    ' calls for other beads of the same assembly skip this search.
                                    oAssembly.Instructions.Add(newKeeperQtyInstruction)
                                    strKeeperQty = KeeperBeadQty.Instructions("Quantity").Value
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' Keeper Location is written once per assembly. The first qualifying bead creates it,
            ' and every later call sees it and skips this block.
            If (oAssembly.Instructions("Keeper Location") Is Nothing) And (strKeeperQty = "1") Then
                Dim sngOSV As Single = 0
                Dim sngOSV2 As Single = 0
                Dim blnDrawingRequired As Boolean = False
                ' Matches the exact product name. Any other name leaves the offset at 0 with no
                ' drawing flag, so a Keeper Location of 0 is written.
                Select Case windowProdName
                    Case "Double Hung"
                        ' On a Double Hung only the top sash carries the keeper. Other assemblies
                        ' fall through with offset 0.
                        If oAssembly.Name = "Sash - Top" Then
                            If strKeeperQty = "2" Then
                                sngOSV = 6.5625
                            ElseIf oWindow.Width >= 21.34375 Then
                                If Not oPart.Instructions("Cut Length") Is Nothing Then
                                    If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                                        ' The keeper is centred on the bead, less a fixed setback.
                                        ' For example, a cut length of 30 gives 30 / 2 − 1.140625
                                        ' = 13.859375. A missing or non-numeric cut length leaves
                                        ' the offset at 0.
                                        sngOSV = (CDbl(oPart.Instructions("Cut Length").Value) / 2) - 1.140625
                                    End If
                                End If
                            Else
                                'Size is smaller than the minimum, drawing reqd'
                                blnDrawingRequired = True
                            End If
                        End If
                    Case "Single Hung"
                        ' On a Single Hung the keeper sits on the frame rather than the sash.
                        If oAssembly.Name = "Frame" Then
                            If strKeeperQty = "2" Then
                                sngOSV = 7.4375
                            ElseIf oWindow.Width >= 21.28125 Then
                                If Not oPart.Instructions("Cut Length") Is Nothing Then
                                    If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                                        ' The same centring formula as the Double Hung with a
                                        ' smaller setback. A cut length of 30 gives 15 − 1.09375 =
                                        ' 13.90625.
                                        sngOSV = (CDbl(oPart.Instructions("Cut Length").Value) / 2) - 1.09375
                                    End If
                                End If
                            Else
                                'Size is smaller than the minimum, drawing reqd'
                                blnDrawingRequired = True
                            End If
                        End If
                    Case "Single Slider"
                        If oAssembly.Name = "Frame" Then
                            If strKeeperQty = "2" Then
                                sngOSV = 6.8125
                                sngOSV2 = 7
                            ElseIf oWindow.Height >= 21.28125 Then
                                If Not oPart.Instructions("Cut Length") Is Nothing Then
                                    If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                                        ' A cut length of 40 gives 20 − 1.234375 = 18.765625.
                                        sngOSV = (CDbl(oPart.Instructions("Cut Length").Value) / 2) - 1.234375
                                    End If
                                End If
                            Else
                                'Size is smaller than the minimum, drawing reqd'
                                blnDrawingRequired = True
                            End If
                        End If
                End Select

                ' Stores the decimal offset. When a drawing is required, the offset is still 0 at
                ' this point, and the next line replaces it with the hand-placement text.
                Dim newInst2 As New CommonLibrary.MultilevelBomInstruction("Keeper Location", sngOSV)
                If blnDrawingRequired Then newInst2.Value = "Locate by Hand Per Drawing"
                oAssembly.Instructions.Add(newInst2)
                ' Rounds the offset to the nearest multiple of 0.015625 (1/64) and appends a
                ' double quote as the inch mark. This is computed even when a drawing is required,
                ' and then overwritten on the next lines.
                Dim strFractional As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(sngOSV, 0.015625, CommonLibrary.GeneralMath.RoundDirection.NearestValue) & """"
                Dim newInst2Fract As New CommonLibrary.MultilevelBomInstruction("Keeper Location (Fractional Inches)", strFractional)
                If blnDrawingRequired Then newInst2Fract.Value = "Locate by Hand Per Drawing"
                oAssembly.Instructions.Add(newInst2Fract)

                ' A second keeper position is set only on the Single Slider quantity-2 branch.
                ' Every other path leaves it at 0 and skips this block.
                If sngOSV2 > 0 Then
                    Dim newInst3 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 2", sngOSV2)
                    oAssembly.Instructions.Add(newInst2)
                    Dim strFractional2 As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(sngOSV2, 0.015625, CommonLibrary.GeneralMath.RoundDirection.NearestValue) & """"
                    Dim newInst3Fract As New CommonLibrary.MultilevelBomInstruction("Keeper Location 2 (Fractional Inches)", strFractional2)
                    oAssembly.Instructions.Add(newInst3Fract)
                End If
            End If
        End If

        'Handle bead, profile 4022 use part type handle bead.
        If Not oPart.Instructions("Profile") Is Nothing Then
            ' Both the Profile and the Part Type instructions must exist. The existing Part Type
            ' instruction is changed in place rather than a new one being added.
            If oPart.Instructions("Profile").Value = "4022" AndAlso Not oPart.Instructions("Part Type") Is Nothing Then
                oPart.Instructions("Part Type").Value = "Handle Bead"
            End If
        End If
    End Sub

#End Region '1065M - Windquest Hung Glazing Bead Parts List

#Region "1149M - Glazing Bead Parts List"

    ''' <summary>
    ''' Adds the 1150M cut-parts list and the 1287M cart list to a part. Both carry the frame's
    ''' product sequence code.
    ''' </summary>
    Private Sub Add_1149M_GlazingBeadPartsListInstruction(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart)
        'Prevent adding duplicate
        If oPart.Instructions("1150M - Cut Parts List") Is Nothing Then 'Case 16640 - Duplicate instruction probably caused by two 1149M located in the Frame. Both instruction 1150M.

            ' Both new instructions share this one sequence value, which the custom string lookup
            ' derives from the window and its parent common.
            Dim strProdSeq As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
            Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1150M - Cut Parts List", strProdSeq)
            oPart.Instructions.Add(newInstruction)
            Dim newInstructionCart As New CommonLibrary.MultilevelBomInstruction("1287M - Cut Parts Cart List", strProdSeq)
            oPart.Instructions.Add(newInstructionCart)

        End If
    End Sub

#End Region

#Region "1028M - Mulling Schedule"

    ''' <summary>
    ''' Adds the 1028M mulling schedule to a mulled bill. It gathers Product Sequence values from
    ''' every window BOM in the common and spreads them to the child assemblies.
    ''' </summary>
    Private Sub Add_1028M_MullingScheduleInstruction(ByVal Common As VSACommon, ByVal oMullAssembly As CommonLibrary.MultilevelBom, ByVal strProductionLine As String)
        'Production line always has the material, appearance, and weldable attributes along
        'with the type of product.  The BOM sequence already has that info.  So we only need
        'the lite or mulling profile instruction which is only present at the Window BOM.
        'Copy it up to the mull Window BOM.  Then number and sort the mull window BOMs

        If oMullAssembly.Name.StartsWith("Mull") Then
            ' Any assembly whose name begins with "Mull" leaves at once.
            Exit Sub
        End If
        ' Reads the sub-mull group through the first window only, so the common must hold at least
        ' one window.
        Dim MainSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' Geometric or radius wrappings get no mulling schedule unless the group also contains at
        ' least one rectangular unit.
        If (CheckIfGeometricWrapping(MainSMG) Or CheckIfRadiusWrapping(MainSMG)) And Not CheckIfAnyRectangularUnits(MainSMG) Then
            Exit Sub
        End If

        If strProductionLine.StartsWith("Specials Line/") Then
            ' Drops the specials prefix so the schedule names the underlying line. For example,
            ' "Specials Line/Vinyl" becomes "Vinyl". Replace removes every occurrence, not just
            ' the leading one.
            strProductionLine = strProductionLine.Replace("Specials Line/", "")
        End If

        Dim MullFound As Boolean = False
        ' The schedule applies only when the common has at least one factory mull. Field mulls
        ' alone end the routine.
        For Each oMull As Mull In Common.Mulls
            If oMull.MullType.ToString = "FactoryMull" Then
                MullFound = True
                Exit For
            End If
        Next
        If Not MullFound Then Exit Sub

        Dim collInstructions As New CommonLibrary.MultilevelBomInstructionList
        Dim defaultProductSeq As New MultilevelBomInstruction("Product Sequence", "")
        Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1028M - Mulling Schedule", strProductionLine)
        If oMullAssembly.Name = "Mull Components" Then

            'We are adding the instruction to the mulled BOM, process the windows in the common and get the appropriate Product Sequence values.
            oMullAssembly.Instructions.Add(newInstruction)
            ' Collects the Product Sequence instruction objects themselves, not copies of their
            ' values, from every BOM of every window in the common.
            For intWIDCount As Integer = 0 To Common.Windows.Count - 1
                For intBomCount As Integer = 0 To Common.Windows(intWIDCount).MultiLevelBOM.Count - 1
                    Dim objWindowBOM As CommonLibrary.MultilevelBom = Common.Windows(intWIDCount).MultiLevelBOM(intBomCount)
                    If Not objWindowBOM.Instructions("Product Sequence") Is Nothing Then
                        collInstructions.Add(objWindowBOM.Instructions("Product Sequence"))
                    End If
                Next
            Next

            'Sort the Product Sequence values.
            If collInstructions.Count > 0 Then
                ' After sorting, the last entry is taken as the mulled bill's sequence. Its order
                ' comes from the list's own Sort.
                collInstructions.Sort()

                'Add to the Mulled BOM Product Sequence instruction.
                Dim strProdSeq As String
                strProdSeq = collInstructions(collInstructions.Count - 1).Value
                ' Adds that same instruction object to the mull assembly, so it is now held by
                ' both the window BOM and the mull assembly.
                oMullAssembly.Instructions.Add(collInstructions(collInstructions.Count - 1))
                ' The default starts blank and takes the chosen sequence only when at least one
                ' window BOM had one.
                defaultProductSeq.Value = collInstructions(collInstructions.Count - 1).Value
            End If

            ' Gives every child assembly that lacks a Product Sequence the single shared default
            ' instruction, so all such children point at one object.
            For Each Asm As CommonLibrary.MultilevelBom In oMullAssembly
                If Asm.Instructions("Product Sequence") Is Nothing Then
                    Asm.Instructions.Add(defaultProductSeq) 'Needed in case a blank Frame or Sash is added to the Bill as components BOMs are processed after common level BOMs.
                End If
            Next

            ' Only children marked as factory mulls get the schedule. The same instruction
            ' instance already added to the mull assembly is added to each of them.
            For Each Asm As CommonLibrary.MultilevelBom In oMullAssembly
                'Factory Mull.
                If Not Asm.Instructions("Mull Type") Is Nothing Then
                    If Asm.Instructions("Mull Type").Value = "FactoryMull" Then
                        newInstruction.Value = strProductionLine
                        Asm.Instructions.Add(newInstruction)
                    End If
                End If
            Next
        ElseIf oMullAssembly.Name = "Frame" Then
            ' A frame gets only the schedule instruction. A frame with no Product Sequence is left
            ' without one here.
            oMullAssembly.Instructions.Add(newInstruction)
            If oMullAssembly.Instructions("Product Sequence") Is Nothing Then
                'Assign a blank value on the window. There are no components in the common to source the prod seq value.
                Dim strCurrentValue As String = ""
            End If

        End If

    End Sub
    ''' <summary>
    ''' Repeats the 1028M routine step for step with the same exits, sequence gathering and
    ''' factory-mull filter, but names the instruction "1028F - Mulling Schedule".
    ''' </summary>
    Private Sub Add_1028F_MullingScheduleInstruction(ByVal Common As VSACommon, ByVal oMullAssembly As CommonLibrary.MultilevelBom, ByVal strProductionLine As String)
        'Production line always has the material, appearance, and weldable attributes along
        'with the type of product.  The BOM sequence already has that info.  So we only need
        'the lite or mulling profile instruction which is only present at the Window BOM.
        'Copy it up to the mull Window BOM.  Then number and sort the mull window BOMs

        If oMullAssembly.Name.StartsWith("Mull") Then
            ' Assemblies named with a leading "Mull" leave here, as in the 1028M routine.
            Exit Sub
        End If
        Dim MainSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' Pure geometric or radius groups without a rectangular unit get no 1028F schedule.
        If (CheckIfGeometricWrapping(MainSMG) Or CheckIfRadiusWrapping(MainSMG)) And Not CheckIfAnyRectangularUnits(MainSMG) Then
            Exit Sub
        End If

        If strProductionLine.StartsWith("Specials Line/") Then
            strProductionLine = strProductionLine.Replace("Specials Line/", "")
        End If


        ' Requires at least one factory mull in the common before anything is written.
        Dim MullFound As Boolean = False
        For Each oMull As Mull In Common.Mulls
            If oMull.MullType.ToString = "FactoryMull" Then
                MullFound = True
                Exit For
            End If
        Next
        If Not MullFound Then Exit Sub
        Dim collInstructions As New CommonLibrary.MultilevelBomInstructionList
        Dim defaultProductSeq As New MultilevelBomInstruction("Product Sequence", "")
        Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1028F - Mulling Schedule", strProductionLine)
        If oMullAssembly.Name = "Mull Components" Then
            oMullAssembly.Instructions.Add(newInstruction)
            'We are adding the instruction to the mulled BOM, process the windows in the common and get the appropriate Product Sequence values.
            For intWIDCount As Integer = 0 To Common.Windows.Count - 1
                For intBomCount As Integer = 0 To Common.Windows(intWIDCount).MultiLevelBOM.Count - 1
                    Dim objWindowBOM As CommonLibrary.MultilevelBom = Common.Windows(intWIDCount).MultiLevelBOM(intBomCount)
                    If Not objWindowBOM.Instructions("Product Sequence") Is Nothing Then
                        collInstructions.Add(objWindowBOM.Instructions("Product Sequence"))
                    End If
                Next
            Next
            'Sort the Product Sequence values.
            If collInstructions.Count > 0 Then
                ' The last entry after sorting becomes the mull assembly's Product Sequence and
                ' the blank default's value.
                collInstructions.Sort()

                'Add to the Mulled BOM Product Sequence instruction.
                Dim strProdSeq As String
                strProdSeq = collInstructions(collInstructions.Count - 1).Value
                oMullAssembly.Instructions.Add(collInstructions(collInstructions.Count - 1))
                defaultProductSeq.Value = collInstructions(collInstructions.Count - 1).Value
            End If

            For Each Asm As CommonLibrary.MultilevelBom In oMullAssembly
                If Asm.Instructions("Product Sequence") Is Nothing Then
                    ' Fills the children that lack a sequence with one shared default instruction
                    ' object.
                    Asm.Instructions.Add(defaultProductSeq) 'Needed in case a blank Frame or Sash is added to the Bill as components BOMs are processed after common level BOMs.
                End If
            Next

            For Each Asm As CommonLibrary.MultilevelBom In oMullAssembly
                'Factory Mull.
                If Not Asm.Instructions("Mull Type") Is Nothing Then
                    If Asm.Instructions("Mull Type").Value = "FactoryMull" Then
                        newInstruction.Value = strProductionLine
                        ' Attaches the same schedule instance to every factory-mull child.
                        Asm.Instructions.Add(newInstruction)
                    End If
                End If
            Next

        ElseIf oMullAssembly.Name = "Frame" Then
            ' Frames get only the schedule. Their sequence is not supplied here.
            oMullAssembly.Instructions.Add(newInstruction)
            If oMullAssembly.Instructions("Product Sequence") Is Nothing Then
                'Assign a blank value on the window. There are no components in the common to source the prod seq value.
                Dim strCurrentValue As String = ""
            End If
        End If
    End Sub

#End Region '1028M - Mulling Schedule

#Region "1086M - Field Mull Schedule"

    ''' <summary>
    ''' Adds the 1086M field mull schedule. For drill or fin-removal preps it writes a Frame Prep
    ''' Description that says which frame sides to drill. For Windquest and Teutonic units it writes
    ''' a Field Mull Prep Description that lists the sides carrying field mulls.
    ''' </summary>
    Private Sub Add_1086M_FieldMullSchedule(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProductionLine As String)

        Dim ob As WeltaRia.VSAWrapping = oWindow.ParentWrapping
        ' The replacement prep answer is read from the window's parent wrapping, not from the
        ' window. It decides whether the prep description is built at all.
        Dim strPrepDescForFieldMull As String = GetQuestionCurrentBackEndValue(ob, "Casing-Jambs-Trim", "Replacement Prep", True, "")

        'Component part kits get no field mull schedule.
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "") = "Component Part Kit" Then Exit Sub

        Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1086M - Field Mull Schedule", strProductionLine)
        ' The schedule instruction is added before any prep logic, so a unit gets 1086M even when
        ' it has no prep description.
        oAssembly.Instructions.Add(newInstruction)

        Dim strOrientStandardDrill As String
        Dim productName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' Studio, Transom and Picture units count as non-operating, except Picture Sliders. On
        ' Latitude units only non-operating ones can have their head drilled.
        Dim bNonOperatingUnit As Boolean = productName.Contains("Studio") Or productName.Contains("Transom") Or (productName.Contains("Picture") And Not productName.Contains("Slider"))
        Dim bGeometricWrapping As Boolean = CheckIfGeometricWrapping(oSMG)
        Dim strProdSeries As String = oWindow.SeriesName

        ' The Frame Prep Description is built only when the prep answer mentions drilling or fin
        ' removal. Otherwise only the schedule is added.
        If strPrepDescForFieldMull.Contains("Drill") Or strPrepDescForFieldMull.Contains("Remove Fin") Then

            'Put a default value here, we are adding to a component on the "common" level.
            Dim newPrepInstruction As New CommonLibrary.MultilevelBomInstruction("Frame Prep Description", "")

            If strPrepDescForFieldMull.Contains("Remove Fin") Then
                ' Leaves a trailing comma and space for the drill text to follow. If no drill text
                ' is added, the separator is trimmed again near the end.
                newPrepInstruction.Value &= "Remove Fin, "
            End If

            If strPrepDescForFieldMull.Contains("Drill") Then

                'Test each Frame component in question since the SMG does not always have 'Entire Frame' answers.
                Dim sWindows(0) As ParadigmPlus.AWindow
                sWindows(0) = oWindow
                ' Frame segments of this window alone are compared below with the segments of the
                ' whole sub-mull group. A side is drilled when the window's edge lines up with the
                ' group's outer edge.
                Dim frameComponentsOfWindowGroup() As CompSegment = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New ParadigmPlus.WindowList(sWindows))
                Dim frameComponentsOfSMG() As CompSegment = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New ParadigmPlus.WindowList(oSMG.WIDs))
                ' Collects side names as they match, possibly more than once, such as "Left
                ' OSVLeft OSV". Only Contains tests read it later, so repeats do no harm.
                strOrientStandardDrill = ""
                For Each frameCompGroup As CompSegment In frameComponentsOfWindowGroup
                    Dim comRow As String = frameCompGroup.Orientation.ToString

                    Dim sX1 As Single = 0
                    Dim sY1 As Single = 0
                    Dim sX2 As Single = 0
                    Dim sY2 As Single = 0

                    ' Select Case True runs the first case whose condition holds. A straight
                    ' segment on a non-geometric wrapping uses its line endpoints. A non-geometric
                    ' segment without a line uses the arc centre for both points. Geometric
                    ' wrappings always use line endpoints.
                    Select Case True
                        Case Not frameCompGroup.LineSeg Is Nothing And (bGeometricWrapping = False)
                            sX1 = frameCompGroup.LineSeg.StartX
                            sY1 = frameCompGroup.LineSeg.StartY
                            sX2 = frameCompGroup.LineSeg.EndX
                            sY2 = frameCompGroup.LineSeg.EndY
                        Case Not (bGeometricWrapping)
                            sX1 = frameCompGroup.RadSeg.CenterX
                            sY1 = frameCompGroup.RadSeg.CenterY
                            sX2 = frameCompGroup.RadSeg.CenterX
                            sY2 = frameCompGroup.RadSeg.CenterY
                        Case bGeometricWrapping
                            'Geometric or Rectangular
                            sX1 = frameCompGroup.LineSeg.StartX
                            sY1 = frameCompGroup.LineSeg.StartY
                            sX2 = frameCompGroup.LineSeg.EndX
                            sY2 = frameCompGroup.LineSeg.EndY
                    End Select

                    ' On Latitude Series units the sill takes no part in the comparison, whether
                    ' it is the window's segment or the group's.
                    If Not ((frameCompGroup.Orientation = Orientation.Sill) And (strProdSeries = "Latitude Series")) Then

                        For Each frameCompSeg As CompSegment In frameComponentsOfSMG

                            If Not ((frameCompSeg.Orientation = Orientation.Sill) And (strProdSeries = "Latitude Series")) Then

                                ' Only segments with the same orientation are compared, so a left
                                ' jamb is tested only against the group's left segments.
                                If frameCompSeg.Orientation = frameCompGroup.Orientation Then
                                    'We need to know where the drilling took place. Left, right or Head.

                                    Dim sX3 As Single = 0
                                    Dim sY3 As Single = 0
                                    Dim sX4 As Single = 0
                                    Dim sY4 As Single = 0

                                    ' Picks the group segment's points by the same rule as the
                                    ' window segment above, so both sides of each comparison are
                                    ' measured the same way.
                                    Select Case True
                                        Case Not frameCompSeg.LineSeg Is Nothing And (bGeometricWrapping = False)
                                            sX3 = frameCompSeg.LineSeg.StartX
                                            sY3 = frameCompSeg.LineSeg.StartY
                                            sX4 = frameCompSeg.LineSeg.EndX
                                            sY4 = frameCompSeg.LineSeg.EndY
                                        Case Not (bGeometricWrapping)
                                            sX3 = frameCompSeg.RadSeg.CenterX
                                            sY3 = frameCompSeg.RadSeg.CenterY
                                            sX4 = frameCompSeg.RadSeg.CenterX
                                            sY4 = frameCompSeg.RadSeg.CenterY
                                        Case bGeometricWrapping
                                            'Geometric or Rectangular
                                            sX3 = frameCompSeg.LineSeg.StartX
                                            sY3 = frameCompSeg.LineSeg.StartY
                                            sX4 = frameCompSeg.LineSeg.EndX
                                            sY4 = frameCompSeg.LineSeg.EndY
                                    End Select


                                    'Check the Start point of the frame component group
                                    Select Case frameCompGroup.Orientation
                                        Case Orientation.Head
                                            ' The head is considered only for non-operating
                                            ' Latitude units or any Windquest unit. It matches
                                            ' when both end heights are equal. On geometric
                                            ' wrappings it also matches when either X end is equal
                                            ' or the start cut angles agree.
                                            If (bNonOperatingUnit And (strProdSeries = "Latitude Series")) Or (strProdSeries = "Windquest Series") Then
                                                If ((sY3 = sY1) And (sY4 = sY2)) Or (bGeometricWrapping And ((sX3 = sX1) Or (sX4 = sX2) Or CommonConstants.SinglesAreEqual(CSng(frameCompGroup.StartCutAngle), CSng(frameCompSeg.StartCutAngle)))) Then
                                                    strOrientStandardDrill &= "Head"
                                                End If
                                            End If
                                        Case Orientation.Left 'Left
                                            ' A left side matches when the window segment starts
                                            ' at the same X as the group's left segment, meaning
                                            ' the window sits on the group's outer left edge.
                                            If (sX3 = sX1) Then 'left 
                                                strOrientStandardDrill &= "Left OSV"
                                            End If
                                        Case Orientation.Right 'Right
                                            ' A right side matches on equal end X. For example, a
                                            ' window whose right jamb ends at X = 72, in a group
                                            ' whose right segment also ends at 72, adds "Right
                                            ' OSV".
                                            If (sX4 = sX2) Then 'right
                                                strOrientStandardDrill &= "Right OSV"
                                            End If
                                        Case Orientation.Sill
                                            ' The sill is drilled only on Windquest units other
                                            ' than Double Hung and sliding doors, and only when
                                            ' the start heights match.
                                            If (sY3 = sY1) AndAlso ((strProdSeries = "Windquest Series") And Not ((productName = "Double Hung") Or productName.Contains("SlidingDoor"))) Then
                                                strOrientStandardDrill &= "Sill"
                                            End If
                                    End Select
                                End If
                            End If
                        Next
                    End If
                Next

                ' Turns the collected sides into one fixed phrase. For example, "Left OSVHead"
                ' gives "Drill Left OSV and Head only". If nothing matched, nothing is appended.
                If strOrientStandardDrill.Contains("Left") AndAlso (strOrientStandardDrill.Contains("Head") = False) AndAlso (strOrientStandardDrill.Contains("Right") = False) Then
                    newPrepInstruction.Value &= "Drill Left OSV only"
                ElseIf strOrientStandardDrill.Contains("Left") AndAlso strOrientStandardDrill.Contains("Head") AndAlso (strOrientStandardDrill.Contains("Right") = False) Then
                    newPrepInstruction.Value &= "Drill Left OSV and Head only"
                ElseIf strOrientStandardDrill.Contains("Left") AndAlso strOrientStandardDrill.Contains("Right") AndAlso (strOrientStandardDrill.Contains("Head") = False) Then
                    newPrepInstruction.Value &= "Drill Left OSV and Right OSV only"
                ElseIf strOrientStandardDrill.Contains("Left") AndAlso strOrientStandardDrill.Contains("Right") AndAlso strOrientStandardDrill.Contains("Head") Then
                    newPrepInstruction.Value &= "Drill Left OSV and Right OSV and Head only"
                ElseIf strOrientStandardDrill.Contains("Right") AndAlso (strOrientStandardDrill.Contains("Head") = False) AndAlso (strOrientStandardDrill.Contains("Left") = False) Then
                    newPrepInstruction.Value &= "Drill Right OSV only"
                ElseIf strOrientStandardDrill.Contains("Right") AndAlso strOrientStandardDrill.Contains("Head") AndAlso (strOrientStandardDrill.Contains("Left") = False) Then
                    newPrepInstruction.Value &= "Drill Right OSV and Head only"
                ElseIf strOrientStandardDrill.Contains("Head") AndAlso (strOrientStandardDrill.Contains("Left") = False) AndAlso (strOrientStandardDrill.Contains("Right") = False) Then
                    newPrepInstruction.Value &= "Drill Head only"
                ElseIf strOrientStandardDrill.Contains("Sill") AndAlso (strOrientStandardDrill.Contains("Left") = False) AndAlso _
                    (strOrientStandardDrill.Contains("Right") = False) AndAlso (strOrientStandardDrill.Contains("Head") = False) Then
                    newPrepInstruction.Value &= "Drill Sill only"
                End If

                ' Folds a sill into an existing phrase. For example, "Remove Fin, Drill Left OSV
                ' only" becomes "Remove Fin, Drill Left OSV and Sill only". An existing "Drill
                ' Sill only" is left alone.
                If strOrientStandardDrill.Contains("Sill") AndAlso newPrepInstruction.Value.Contains("only") AndAlso (newPrepInstruction.Value.Contains("Drill Sill only") = False) Then
                    newPrepInstruction.Value = newPrepInstruction.Value.Replace("only", "and Sill only")
                End If
            End If

            If newPrepInstruction.Value.EndsWith(", ") Then
                ' Trims the separator left when fin removal was the only prep. For example,
                ' "Remove Fin, " becomes "Remove Fin".
                newPrepInstruction.Value = newPrepInstruction.Value.Remove(newPrepInstruction.Value.Length - 2, 2)
            End If
            If newPrepInstruction.Value.EndsWith(":") OrElse newPrepInstruction.Value = "" Then
                ' A drill prep that matched no sides leaves the value empty, and it is written as
                ' "No Prep" rather than blank.
                newPrepInstruction.Value &= "No Prep"
            End If

            oAssembly.Instructions.Add(newPrepInstruction)

        End If

        'Create the "Field Mull Prep Description" instruction for the sides that have a field mull.
        If oWindow.SeriesName = "Windquest Series" Or oWindow.SeriesName = "Teutonic Series" Then

            Dim boolFieldMull As Boolean = False
            Dim strLeftMull As String = ""
            Dim strRightMull As String = ""
            Dim strTopMull As String = ""
            Dim strBottomMull As String = ""
            Dim strTempSideInstr As String = ""

            ' Scans each side's mulls. A side is named if any of its mulls is a field mull, and
            ' several on one side still name it once.
            For Each FieldMull As Mull In oWindow.LeftMulls
                If FieldMull.MullType = MullTypes.FieldMull Then
                    boolFieldMull = True
                    strLeftMull = "Left"
                End If
            Next
            For Each FieldMull As Mull In oWindow.RightMulls
                If FieldMull.MullType = MullTypes.FieldMull Then
                    boolFieldMull = True
                    strRightMull = "Right"
                End If
            Next
            For Each FieldMull As Mull In oWindow.TopMulls
                If FieldMull.MullType = MullTypes.FieldMull Then
                    boolFieldMull = True
                    strTopMull = "Top"
                End If
            Next
            For Each FieldMull As Mull In oWindow.BottomMulls
                If FieldMull.MullType = MullTypes.FieldMull Then
                    boolFieldMull = True
                    strBottomMull = "Bottom"
                End If
            Next

            If boolFieldMull Then

                ' Joins all four slots with " and " even when they are empty, then trims the extra
                ' joins. For example, Left and Top give "Left and  and Top and  and ".
                strTempSideInstr = strLeftMull & " and " & strRightMull & " and " & strTopMull & " and " & strBottomMull & " and "
                ' Up to four leading joins can appear when the first slots are empty. For example,
                ' Right alone gives " and Right and  and  and ", which the first removal turns
                ' into "Right and  and  and ".
                If strTempSideInstr.StartsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(0, 5)
                If strTempSideInstr.StartsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(0, 5)
                If strTempSideInstr.StartsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(0, 5)
                If strTempSideInstr.StartsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(0, 5)
                ' Four trailing removals cover all empty trailing slots. "Right and  and  and "
                ' becomes "Right", and "Left and  and Top and  and " becomes "Left and  and Top".
                If strTempSideInstr.EndsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(strTempSideInstr.Length - 5, 5)
                If strTempSideInstr.EndsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(strTempSideInstr.Length - 5, 5)
                If strTempSideInstr.EndsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(strTempSideInstr.Length - 5, 5)
                If strTempSideInstr.EndsWith(" and ") Then strTempSideInstr = strTempSideInstr.Remove(strTempSideInstr.Length - 5, 5)
                ' Replace collapses non-overlapping pairs, so two empty middle slots need a second
                ' pass. For example, "Left and  and  and Bottom" becomes "Left and  and Bottom"
                ' and then "Left and Bottom".
                If strTempSideInstr.Contains(" and  and ") Then strTempSideInstr = strTempSideInstr.Replace(" and  and ", " and ")
                If strTempSideInstr.Contains(" and  and ") Then strTempSideInstr = strTempSideInstr.Replace(" and  and ", " and ")

                ' With Left and Top, and a visual indicator of A, this reads "Unit A Prep for
                ' field mull Left and Top OSV".
                Dim strFieldMullPrepDescription1086M As String = "Unit " & oWindow.VisualIndicator & " Prep for field mull " & strTempSideInstr & " OSV"
                'Add the instruction
                AddNewAssemblyInstruction(oAssembly, "Field Mull Prep Description", strFieldMullPrepDescription1086M)
            End If
        End If

    End Sub
#End Region '1086M - Field Mull Schedule

#Region "1114W - VistaLuxe Field Mull Schedule"

    ''' <summary>
    ''' Adds the 1114W VistaLuxe field mull schedule, holding the production line, to the assembly.
    ''' Component part kits are the only units skipped.
    ''' </summary>
    Private Sub Add_1114W_VistaluxeFieldMullScheduleInstruction(ByVal Common As ParadigmPlus.VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProductionLine As String)

        'Component part kits get no field mull schedule.
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "") = "Component Part Kit" Then Exit Sub

        'Add the 1114W instruction.
        Dim newInstruction As New CommonLibrary.MultilevelBomInstruction("1114W - VistaLuxe Field Mull Schedule", strProductionLine)
        oAssembly.Instructions.Add(newInstruction)

    End Sub

#End Region '1114W - VistaLuxe Field Mull Schedule

End Class
