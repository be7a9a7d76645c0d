' Attaches shop-floor instructions and route codes to the parts and assemblies of multilevel bills
' of materials, writing through AddNewPartInstruction and AddNewAssemblyInstruction. The warehouse
' pass starts from AddBradedorWarehouseScheduleAndReportInstruction, which loads a warehouse
' profile table once and walks the common BOMs and every window's BOMs. It hands each tree to a
' recursive worker that matches parts to warehouse slots. The miter saw pass also recurses into
' sub-assemblies, while the frame, casing, mull and Fort Collins schedule routines handle only the
' assembly they receive. Several routines rewrite "LeftSide" and "RightSide" orientation values
' into spaced label text after tagging a part, so later readers of that instruction see the spaced
' form.
Imports TormeVex
Imports WeltaRia

Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.MullHelpers

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Functions"
    ''' <summary>
    ''' Depth-first search of the child assemblies of oAssembly for the exact object oSubAssembly,
    ''' compared by reference so an equal-looking copy does not count. It returns True on the first
    ''' hit at any depth and False once every branch is exhausted. An assembly with no children
    ''' yields False at once, and oAssembly itself is never compared against oSubAssembly.
    ''' </summary>
    Private Function DoesSubAssemblyExistInAssembly(ByVal oAssembly As MultilevelBom, ByVal oSubAssembly As MultilevelBom) As Boolean
        For Each oSubAssemblys As MultilevelBom In oAssembly
            If Object.ReferenceEquals(oSubAssemblys, oSubAssembly) Then
                Return True
            Else
                If DoesSubAssemblyExistInAssembly(oSubAssemblys, oSubAssembly) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
#End Region

#Region "Add Bradedor Warehouse Schedule Instructions"
    Public Sub AddBradedorWarehouseScheduleAndReportInstruction(ByVal Common As VSACommon)
        ' The profile table is fetched once here and shared by every BOM walked below. A Nothing
        ' result skips the whole pass, and the table is disposed only after all trees are
        ' processed.
        Dim oDT As DataTable = CSSharedFunctions.BOM_GetWarehousePicklistProfiles(Me.LibraryObject)

        If oDT IsNot Nothing Then
            Const strRouteCode As String = "Bradedor Warehouse"
            Dim strProductionLine As String
            ' Common-level BOMs take their production line from the wrapping lookup, while window
            ' BOMs below use the window's unit line; both feed the same recursive worker.
            For Each oBOM As MultilevelBom In Common.MultiLevelBOM
                strProductionLine = GetProductionLine_Wrapping_Wood(Common, oBOM)
                AddBradedorWarehouseScheduleAndReportInstruction2(oDT, oBOM, strProductionLine)
            Next
            For Each oWin As AWindow In Common.Windows
                For Each oBOM As MultilevelBom In oWin.MultiLevelBOM
                    strProductionLine = GetProductionLine_Units_Wood(oWin, "Unit")
                    AddBradedorWarehouseScheduleAndReportInstruction2(oDT, oBOM, strProductionLine)
                Next
            Next
            oDT.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Recursive worker: each part that has a Profile instruction and is not mill finish is looked
    ''' up in oDT for a warehouse slot. A matched part is tagged with parts-list, cart-label and,
    ''' for regular sizes, slot instructions, and then every child assembly is processed the same
    ''' way. strProductionLine is passed down unchanged through the recursion.
    ''' </summary>
    Public Sub AddBradedorWarehouseScheduleAndReportInstruction2(ByVal oDT As DataTable, ByVal oAssembly As MultilevelBom, ByVal strProductionLine As String)
        Const strRouteCode As String = "Bradedor Warehouse"
        Dim oRouting As ArrayList = oAssembly.Routing
        Dim strCutLength, strPartLength, strProfile, strColor, strClass As String
        'for All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts

            If oPart.Instructions("Profile") IsNot Nothing Then

                Dim blnIsMillFinish As Boolean = False
                Dim blnIsBU606 As Boolean
                strProfile = GetInstructionValues(oPart.Instructions("Profile"))
                strColor = GetInstructionValues(oPart.Instructions("Color"))
                strClass = GetInstructionValues(oPart.Instructions("Part Class"))
                strCutLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
                strPartLength = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))
                Dim strPartID As String = oPart.ID

                'Check For Mill
                blnIsMillFinish = False
                ' Mill-finish parts are left out of the warehouse lists. An aluminum extrusion in
                ' Mill color counts as mill finish only when it also has a Preferred Vendor
                ' instruction, while the place-holder extrusion class in Mill counts on color
                ' alone.
                If strClass = "Aluminum Extrusion" And strColor = "Mill" And (oPart.Instructions("Preferred Vendor") IsNot Nothing) Then
                    blnIsMillFinish = True
                End If
                If (strColor = "Mill") And (strClass = "Aluminum Extrusion (Place Holder)") Then
                    blnIsMillFinish = True
                End If
                If (strProfile = "BU606") Then
                    blnIsBU606 = True
                End If

                If Not (blnIsMillFinish) Then
                    'Load Warehouse Parts List to Warehouse
                    Dim strSlot As String = ""
                    Dim IsVinyl As Boolean = False
                    ' Slot lookup: rows match on Profile and on either this exact part number or
                    ' the "*" wildcard; an empty table leaves the slot empty, so the part is
                    ' skipped.
                    If (oDT IsNot Nothing) AndAlso (oDT.Rows.Count > 0) Then
                        ' Single quotes are doubled so a profile or part ID containing an
                        ' apostrophe stays a valid DataTable.Select literal, and a Nothing value
                        ' becomes an empty string before Replace is called.
                        Dim odtRows() As DataRow = oDT.Select(String.Format("[Profile] = '{0}' AND ([Part Number] = '{1}' OR [Part Number] = '*')", If(strProfile, "").Replace("'", "''"), If(strPartID, "").Replace("'", "''")))
                        If (odtRows IsNot Nothing) AndAlso (odtRows.Length > 0) Then
                            For Each oRow As DataRow In odtRows
                                ' A part-specific row always overwrites the slot, while a wildcard
                                ' row fills it only while it is still empty, so the specific slot
                                ' wins whatever the row order. With rows "*"→A then part→B, or
                                ' part→B then "*"→A, the slot ends as B.
                                If oRow("Part Number").ToString = "*" Then
                                    If strSlot = "" Then
                                        strSlot = oRow("Slot").ToString
                                    End If
                                Else
                                    'Part Number Specific
                                    strSlot = oRow("Slot").ToString
                                End If
                                ' Any matched row flagged Vinyl Fab, wildcard or specific,
                                ' switches the part to the vinyl fabrication parts list.
                                If oRow("Vinyl Fab") = True Then
                                    IsVinyl = True
                                End If
                            Next
                        End If
                    End If

                    ' Parts with no slot match get no warehouse instructions. If no part in the
                    ' assembly matches, the assembly also gets no Bradedor Warehouse route. The
                    ' route code is added at most once per assembly.
                    If strSlot <> "" Then

                        ' Part Length decides the size class. A length of 99 or less is Regular
                        ' and also records the slot, while anything longer, such as 99.5, is
                        ' Oversized and gets no Warehouse Slot instruction. Vinyl parts follow the
                        ' same split, with the 1196W list in place of 1190W.
                        If Not (IsVinyl) Then
                            If CDbl(strPartLength) <= 99 Then
                                AddNewPartInstruction(oPart, "1190W - Warehouse Parts List", "Regular")
                                AddNewPartInstruction(oPart, "1192W - Warehouse Cart Label", "Regular")
                                AddNewPartInstruction(oPart, "Warehouse Slot", strSlot)
                            Else
                                AddNewPartInstruction(oPart, "1190W - Warehouse Parts List", "Oversized")
                                AddNewPartInstruction(oPart, "1192W - Warehouse Cart Label", "Oversized")
                            End If
                        ElseIf IsVinyl Then
                            If CDbl(strPartLength) <= 99 Then
                                AddNewPartInstruction(oPart, "1196W - Vinyl Fabrication Parts List", "Regular")
                                AddNewPartInstruction(oPart, "1192W - Warehouse Cart Label", "Regular")
                                AddNewPartInstruction(oPart, "Warehouse Slot", strSlot)
                            Else
                                AddNewPartInstruction(oPart, "1196W - Vinyl Fabrication Parts List", "Oversized")
                                AddNewPartInstruction(oPart, "1192W - Warehouse Cart Label", "Oversized")
                            End If
                        End If

                        'Add Route Code
                        If Not (CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, strRouteCode)) Then CSSharedFunctions.BOM_AddRouteCodes(oRouting, strRouteCode, 131, 0, 0)

                    End If

                End If

            End If

        Next

        'Look for any sub assemblies
        For Each oSubAssembly As MultilevelBom In oAssembly
            ' Each child assembly is processed with the same table and production line, so parts
            ' at every depth of the tree are tagged.
            Me.AddBradedorWarehouseScheduleAndReportInstruction2(oDT, oSubAssembly, strProductionLine)
        Next
    End Sub
#End Region

#Region "Add 1129W Multi Slide Door Frame Assembly Schedule"
    ''' <summary>
    ''' Builds the 1129W schedule text from the assembly name, then gives each recognized part a
    ''' numeric sort key and tags it with that text.
    ''' </summary>
    Private Sub Add_1129W_MultiSlideDoorFrameAssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim strSchedule As String = ""
        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim strVisualIndicator As String = oWindow.VisualIndicator

        ' Branches are tested in order and the first match wins, so a name containing both "Frame"
        ' and "Sill" gets the frame schedule. A name matching no branch leaves the schedule empty,
        ' yet qualifying parts are still tagged with that empty text.
        If (oAssembly.Name.Contains("Frame")) Then
            strSchedule = "10 Unit " & strVisualIndicator & " - Frame Size " & strBoxSize
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            ' Casing and jamb sizes are read from the "Casing-Jambs-Trim" answers on the window's
            ' parent wrapping, which is cast to VSAWrapping.
            Dim strCasingSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(DirectCast(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories")
            strSchedule = "50 " & oAssembly.Name & " - " & " " & strCasingSize
        ElseIf oAssembly.Name = "Extension Jambs" Then
            Dim strJambSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(DirectCast(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth")
            strSchedule = "60 " & oAssembly.Name & " - " & " " & strJambSize
        ElseIf (oAssembly.Name.StartsWith("Mull")) Then
            strSchedule = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("Sill") Then
            strSchedule = "30 Sill"
        ElseIf oAssembly.Name.Contains("Screen") Then
            strSchedule = "80 Screen"
        End If

        'Apply Sort Number
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Ship-loose parts of the exterior casing assembly are skipped and receive neither the
            ' schedule nor a sort key.
            If (oAssembly.Name = "Exterior Casing/Accessories") AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
            Else
                ' Held as Single so the fractional cut-length term added below survives.
                Dim intSortPosition As Single = 0

                'Determine Sort Order
                Dim strProfile As String = ""
                Dim strPartOrientation As String = ""
                Dim strPartClass As String = ""
                Dim strPartType As String = ""
                Dim strAppliedTo As String = ""
                Dim strBomInstruction As String = ""
                Dim SngCutLen As Single

                'Get Instruction Values for Part
                If oPart.Instructions("Profile") IsNot Nothing Then strProfile = oPart.Instructions("Profile").Value
                If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
                If oPart.Instructions("Part Type") IsNot Nothing Then strPartType = oPart.Instructions("Part Type").Value
                If oPart.Instructions("Part Orientation") IsNot Nothing Then strPartOrientation = oPart.Instructions("Part Orientation").Value
                If oPart.Instructions("Applied To") IsNot Nothing Then strAppliedTo = oPart.Instructions("Applied To").Value
                If oPart.Instructions("Cut Length") IsNot Nothing Then strBomInstruction = oPart.Instructions("Cut Length").Value

                'Determine Sort Order
                SngCutLen = 0
                ' A missing or non-numeric Cut Length leaves the length at 0, which adds no length
                ' term below.
                If IsNumeric(strBomInstruction) Then SngCutLen = Math.Round(CType(strBomInstruction, Single), 5)

                ' Part type sets the coarse band in steps of 10000, so all parts of one type sort
                ' together; "Screen" and "Screen Track Kit" share the 130000 band.
                Select Case strPartType
                    Case "Interior Sill Nosing"
                        intSortPosition = 10000
                    Case "Interior Flush Sill Nosing Extension"
                        intSortPosition = 20000
                    Case "Interior Flush Sill Nosing Extension Cap"
                        intSortPosition = 30000
                    Case "Sill Cover"
                        intSortPosition = 40000
                    Case "Interior Trim"
                        intSortPosition = 50000
                    Case "Stucco Nosing"
                        intSortPosition = 60000
                    Case "Post Interlock"
                        intSortPosition = 70000
                    Case "Panel Follower Trim"
                        intSortPosition = 80000
                    Case "Jamb Cover"
                        intSortPosition = 90000
                    Case "Extension Jamb"
                        intSortPosition = 100000
                    Case "Screen Track Filler"
                        intSortPosition = 110000
                    Case "Screen Track Cover"
                        intSortPosition = 120000
                    Case "Screen", "Screen Track Kit"
                        intSortPosition = 130000
                End Select

                ' Parts whose type is not listed stay at 0 and get no instructions. For the rest,
                ' the side adds 1000 to 4000 within the band, tested in the order Head, Sill,
                ' Left, Right against either the orientation or the applied-to text. A value
                ' containing both "Head" and "Left" therefore counts as Head, and a value with no
                ' match adds nothing.
                If intSortPosition > 0 Then
                    'Add to Sort Number
                    If (strPartOrientation.Contains("Head") Or (strAppliedTo.Contains("Head"))) Then
                        intSortPosition += 1000
                    ElseIf (strPartOrientation.Contains("Sill") Or (strAppliedTo.Contains("Sill"))) Then
                        intSortPosition += 2000
                    ElseIf (strPartOrientation.Contains("Left") Or (strAppliedTo.Contains("Left"))) Then
                        intSortPosition += 3000
                    ElseIf (strPartOrientation.Contains("Right") Or (strAppliedTo.Contains("Right"))) Then
                        intSortPosition += 4000
                    End If

                    ' Subtracting the length from 1000 puts longer parts first within a side. A
                    ' Left jamb cover cut at 80.5 gets 90000 + 3000 + 919.5 = 93919.5. Lengths of
                    ' 0, or of 1000 and above, add nothing, which keeps the term below 1000 so it
                    ' never reaches the next side offset.
                    If SngCutLen > 0 And SngCutLen < 1000 Then
                        intSortPosition += (1000 - SngCutLen)
                    End If


                    AddNewPartInstruction(oPart, "1129W - Multi Slide Door Frame Assembly Schedule", strSchedule)
                    AddNewPartInstruction(oPart, "Sort Parts", intSortPosition)
                End If
            End If
        Next
    End Sub
#End Region

#Region "Add 1160W Miter Saw Cut Parts List Instruction"
    'AND 1097W MTO Finished Parts Label
    Private Sub Add_1160W_MiterSawCutPartsList(ByVal oCommon As AVSACommon, ByVal oAssembly As MultilevelBom)
        'For All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Tags qualifying wood parts for the miter saw cut list, then recurses into every
            ' child assembly. Per the condition below, qualifying parts are wood parts that are a
            ' Back Band, an Exterior Casing at least 3.5 wide, or an Exterior Casing whose ID
            ' starts with "MakeToOrder" and that is ship loose or part of a kit order. And binds
            ' tighter than Or there, so the ID test applies only to that last branch.
            Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
            Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
            Dim PartWidth As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Width"))
            Dim strPartProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
            Dim strShipLoose As String = GetInstructionValues(oPart.Instructions("Ship Loose"))
            Dim blnIsKitOrBalanceKit As Boolean = False
            ' The kit flag is True when any window in oCommon is a component part kit, so it comes
            ' out the same for every part even though it is recomputed on each one.
            For Each oWindow As AWindow In oCommon.Windows
                If CSSharedFunctions.CC_IsComponentPartKit(oWindow) Then
                    blnIsKitOrBalanceKit = True
                End If
            Next

            'Check For Wood Part, Exterior Casing or Backband
            'Wood Part, Ext Casing (width >=3.5", Special Case)
            If (strPartClass = "Wood Part") AndAlso ((strPartType = "Exterior Casing") And ((PartWidth >= 3.5) Or (strShipLoose = "Yes" Or blnIsKitOrBalanceKit) And oPart.ID.StartsWith("MakeToOrder")) _
            Or (strPartType = "Back Band")) Then '4146
                'Add 1160W Instruction
                AddNewPartInstruction(oPart, "1160W - Miter Saw Cut Parts List", "Parts")

                'Set Destination
                If Not (CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Miter Saw")) Then
                    ' The route code and lead time are added once per assembly even when several
                    ' parts qualify, and an existing lead-time instruction is kept as is.
                    CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Miter Saw", 161, 0, 0)
                    If oAssembly.Instructions("Leadtime Bradedor Miter Saw") Is Nothing Then
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Miter Saw", 1)
                    End If
                End If

                ' Only a destination already beginning with "MTO KITTING" is narrowed to the miter
                ' saw variant; other destinations are untouched.
                If (oAssembly.Instructions("Destination") IsNot Nothing) AndAlso oAssembly.Instructions("Destination").Value.StartsWith("MTO KITTING") Then
                    oAssembly.Instructions("Destination").Value = "MTO KITTING-MITER SAW"
                End If

                'Set MTO Finished Parts Label
                If oPart.Instructions("1097W - MTO Finished Parts Label") IsNot Nothing Then
                    ' The 1097W label is only updated, never created, so a part without it stays
                    ' unlabeled.
                    oPart.Instructions("1097W - MTO Finished Parts Label").Value = "Miter Saw"
                End If

                'Replace Part Location Text
                Dim oInstruction As MultilevelBomInstruction = oPart.Instructions("Part Orientation")
                ' Orientation is rewritten for label text after the part is tagged; values other
                ' than "LeftSide" and "RightSide" pass through unchanged.
                If (oInstruction IsNot Nothing) Then
                    Select Case oInstruction.Value
                        Case "LeftSide"
                            oInstruction.Value = "Left Side"
                        Case "RightSide"
                            oInstruction.Value = "Right Side"
                    End Select
                End If
            End If
        Next

        'Look for any sub assemblys
        For Each oSubAssembly As MultilevelBom In oAssembly
            ' Recursion reuses the same oCommon, so the kit flag and the qualifying rules are
            ' identical at every depth.
            Add_1160W_MiterSawCutPartsList(oCommon, oSubAssembly)
        Next
    End Sub
#End Region

#Region "Add 1163W Vista Luxe Exterior Casing Parts List Instruction"
    ''' <summary>
    ''' Tags exterior casing, casing retaining clip and drip cap parts of this one assembly for the
    ''' 1163W list, using the part's running position as its sort number; child assemblies are not
    ''' visited.
    ''' </summary>
    Private Sub Add_1163W_VistaLuxeExteriorCasingPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim intSequence As Integer = 0
        Dim strPartType As String
        Const strInstructionCode As String = "1163W - VistaLuxe Exterior Casing Parts List"

        'For All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            'Determine If Part is Ship Loose 
            If (oAssembly.Name = "Exterior Casing/Accessories") AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
            Else
                ' The counter advances for every part that is not ship-loose casing, whether it
                ' qualifies or not, so sort numbers can skip. For parts Casing, Sill Cover,
                ' Casing, the two casings get 1 and 3.
                intSequence += 1

                'Get Part Instruction Values
                '-------------------------------------
                strPartType = ""
                If oPart.Instructions("Part Type") IsNot Nothing Then strPartType = oPart.Instructions("Part Type").Value
                'If Part Is Exterior Casing Add Parts List Instruction
                '-------------------------------------
                Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")

                ' The production line looked up just above depends only on oWindow, so it has the
                ' same value for every part in this loop.
                If (strPartType = "Exterior Casing") Or (strPartType = "Casing Retaining Clip") Or (strPartType = "Drip Cap") And Not (strProductionLine = "VistaLuxe Window Assembly") Then
                    'Add Sort Number
                    AddNewPartInstruction(oPart, "Sort Parts", intSequence)

                    'Add Parts List Instruction
                    AddNewPartInstruction(oPart, strInstructionCode, "Parts")

                    'Change Part Location, Update Label Texts
                    Dim oInstruction As MultilevelBomInstruction = oPart.Instructions("Part Orientation")
                    If (oInstruction IsNot Nothing) Then
                        Select Case oInstruction.Value
                            Case "LeftSide"
                                oInstruction.Value = "Left Side"
                            Case "RightSide"
                                oInstruction.Value = "Right Side"
                        End Select
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region " Add 1188M Mull Assembly Schdule "

    ''' <summary>
    ''' Records which integral structural mulls of oSMG belong to this assembly, with their
    ''' positions, as pipe-separated assembly instructions, then adds the 1128M schedule
    ''' instruction.
    ''' </summary>
    Private Sub Add_1188M_MullAssembly(ByVal oWindow As Window, ByVal oSMG As SubMullGroup, ByVal oAssembly As MultilevelBom)
        Dim strHorizontalMulls As String = ""
        Dim strHorizontalMullLocations As String = ""
        Dim strVerticalMulls As String = ""
        Dim strVerticalMullLocations As String = ""

        ' The "Mull Post" child assembly lists the mull indicators this assembly covers through
        ' each part's "Parts For Mull" value. Duplicates and blanks are dropped, and without that
        ' child the list stays empty, so no mull qualifies.
        Dim oMuntins As MultilevelBom = oAssembly("Mull Post")
        Dim listMullGroup As New List(Of String)
        If oMuntins IsNot Nothing Then
            For Each opart As MultilevelBomPart In oMuntins.Parts
                Dim strIntegralMull As String = GetInstructionValues(opart.Instructions("Parts For Mull"))
                If (strIntegralMull <> "") AndAlso Not (listMullGroup.Contains(strIntegralMull)) Then listMullGroup.Add(strIntegralMull)
            Next
        End If

        For Each oMull As Mull In oSMG.Mulls
            ' A mull counts only when it is listed, structural and has a selected option whose
            ' backend name contains "Integral Mull".
            If listMullGroup.Contains(oMull.VisualIndicator) AndAlso (oMull.MullType = MullTypes.Structural) AndAlso (oMull.SelectedMullOption IsNot Nothing) AndAlso (oMull.SelectedMullOption.BackendName.Contains("Integral Mull")) Then
                ' Names and locations are appended in step, so the nth location belongs to the nth
                ' mull; a second horizontal mull turns "H1" into "H1|H2". Mulls that are neither
                ' horizontal nor vertical are left out.
                If oMull.MullOrientation = MullOrientations.Horizontal Then
                    If strHorizontalMulls <> "" Then strHorizontalMulls &= "|"
                    strHorizontalMulls &= oMull.VisualIndicator
                    If strHorizontalMullLocations <> "" Then strHorizontalMullLocations &= "|"
                    ' Horizontal mulls use StartY and vertical ones StartX, rounded to the nearest
                    ' 0.015625 before Num2Frac turns them into text and an inch mark is appended.
                    ' For example, 24.51 / 0.015625 = 1568.64 rounds to 1569, giving 24.515625.
                    strHorizontalMullLocations &= CommonConstants.Num2Frac(MathHelpers.Round(oMull.StartY, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
                    If strVerticalMulls <> "" Then strVerticalMulls &= "|"
                    strVerticalMulls &= oMull.VisualIndicator
                    If strVerticalMullLocations <> "" Then strVerticalMullLocations &= "|"
                    strVerticalMullLocations &= CommonConstants.Num2Frac(MathHelpers.Round(oMull.StartX, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                End If
            End If
        Next

        ' Each instruction is added only when it has content, so an orientation with no qualifying
        ' mulls gets neither its names nor its locations instruction.
        If strHorizontalMulls <> "" Then oAssembly.Instructions.Add(New MultilevelBomInstruction("Horizontal Mulls", strHorizontalMulls))
        If strHorizontalMullLocations <> "" Then oAssembly.Instructions.Add(New MultilevelBomInstruction("Horizontal Mull Locations", strHorizontalMullLocations))
        If strVerticalMulls <> "" Then oAssembly.Instructions.Add(New MultilevelBomInstruction("Vertical Mulls", strVerticalMulls))
        If strVerticalMullLocations <> "" Then oAssembly.Instructions.Add(New MultilevelBomInstruction("Vertical Mull Locations", strVerticalMullLocations))
        Dim strProduction As String = ""

        ' The schedule instruction carries the assembly's Unit Location ID value and is added
        ' whether or not any mull matched.
        strProduction = GetInstructionValues(oAssembly.Instructions("Unit Location ID"))
        AddNewAssemblyInstruction(oAssembly, "1128M - Assembly Schedule", strProduction)

    End Sub
#End Region

#Region "1210F Fort Collins Window Frame Assembly Schedule"
    ''' <summary>
    ''' Numbers the wood parts of this assembly from 1 in part order and tags each one with the
    ''' 1210F frame assembly list. Other part classes get nothing and do not consume a number, and
    ''' child assemblies are not visited.
    ''' </summary>
    Private Sub Add_1210F_FortCollinsWindowFrameAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim intSequence As Integer = 0

        'For All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            Dim strPartClass As String = ""
            ' A missing Part Class leaves the class empty, which excludes the part.
            If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
            'Check For Wood Part
            If (strPartClass = "Wood Part") Then
                intSequence += 1

                'Get Part Instruction Values
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                'Add Sort Number
                AddNewPartInstruction(oPart, "Sort Parts", intSequence)

                'Add Parts List Instruction
                AddNewPartInstruction(oPart, "1210F - Window Frame Assembly", "Parts")

                'Change Part Location, Update Label Texts
                Dim oInstruction As MultilevelBomInstruction = oPart.Instructions("Part Orientation")
                If (oInstruction IsNot Nothing) Then
                    Select Case oInstruction.Value
                        Case "LeftSide"
                            oInstruction.Value = "Left Side"
                        Case "RightSide"
                            oInstruction.Value = "Right Side"
                    End Select
                End If
            End If
        Next
    End Sub

#End Region

#Region "1212F Fort Collins Door Frame Assembly Schedule"
    ''' <summary>
    ''' Uses the same numbering and tagging as the 1210F routine, with the 1212F door frame list:
    ''' wood parts are numbered 1, 2, 3 in order, while other parts are skipped without using a
    ''' number.
    ''' </summary>
    Private Sub Add_1212F_FortCollinsDoorFrameAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim intSequence As Integer = 0

        'For All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            Dim strPartClass As String = ""
            If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
            'Check For Wood Part
            If (strPartClass = "Wood Part") Then
                intSequence += 1

                'Get Part Instruction Values
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                'Add Sort Number
                AddNewPartInstruction(oPart, "Sort Parts", intSequence)

                'Add Parts List Instruction
                AddNewPartInstruction(oPart, "1212F - Door Frame Assembly", "Parts")

                'Change Part Location, Update Label Texts
                Dim oInstruction As MultilevelBomInstruction = oPart.Instructions("Part Orientation")
                If (oInstruction IsNot Nothing) Then
                    Select Case oInstruction.Value
                        Case "LeftSide"
                            oInstruction.Value = "Left Side"
                        Case "RightSide"
                            oInstruction.Value = "Right Side"
                    End Select
                End If
            End If
        Next
    End Sub

#End Region

#Region "1213F Fort Collins Door Panel Assembly Schedule"
    ''' <summary>
    ''' Follows the same pattern for the 1213F door panel list. Sort numbers restart at 1 on each
    ''' call, so numbering runs per assembly rather than per window.
    ''' </summary>
    Private Sub Add_1213F_FortCollinsDoorPanelAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim intSequence As Integer = 0

        'For All Parts
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            Dim strPartClass As String = ""
            If oPart.Instructions("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions("Part Class").Value
            'Check For Wood Part
            If (strPartClass = "Wood Part") Then
                intSequence += 1

                'Get Part Instruction Values
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                'Add Sort Number
                AddNewPartInstruction(oPart, "Sort Parts", intSequence)

                'Add Parts List Instruction
                AddNewPartInstruction(oPart, "1213F - Door Panel Assembly", "Parts")

                'Change Part Location, Update Label Texts
                Dim oInstruction As MultilevelBomInstruction = oPart.Instructions("Part Orientation")
                If (oInstruction IsNot Nothing) Then
                    Select Case oInstruction.Value
                        Case "LeftSide"
                            oInstruction.Value = "Left Side"
                        Case "RightSide"
                            oInstruction.Value = "Right Side"
                    End Select
                End If
            End If
        Next
    End Sub

#End Region

End Class
