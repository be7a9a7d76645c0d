' Filters bill-of-materials lookup tables and builds part data while a window's multilevel bill of
' materials is generated. The lookup filters take a DataTable of candidate rows and remove the
' rows that do not fit the part or window, based on its orientation, part type, planner code, mill
' length or paint color, and leave the rest for the caller. Each filter walks the rows from last
' to first so that RemoveAt does not shift rows it has not yet visited. The other routines read
' workstation department locations to pick a schedule sequence number or a branch location for an
' assembly's routing. The last one expands a cutstock template into parts added to its assembly.
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.ClassLibrary
Imports TormeVex
Imports TormeVex.Scheduling
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Vista Pro"


#Region "Part Lookups"

    ''' <summary>
    ''' Removes rows whose Field1 conflicts with the part's Part Orientation or Part Type. For
    ''' example, orientation "Left Side" removes the Head/Sill, Right and Right Stile rows and keeps
    ''' Left and Left Stile rows. Rows with a Field1 value not listed below are always kept.
    ''' </summary>
    Private Sub GetPaintedAluminumParts_CheckPartOrientation(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart, ByVal oDT As DataTable)
        Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
        Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

        For index As Integer = oDT.Rows.Count - 1 To 0 Step -1
            If oDT.Rows(index).Item("Field1") IsNot Nothing And Not IsDBNull(oDT.Rows(index).Item("Field1")) Then
                Select Case oDT.Rows(index).Item("Field1")
                    Case "Head", "Sill", "Head/Sill"
                        If strPartOrientation.Contains("Left") Or strPartOrientation.Contains("Right") Or strPartOrientation.Contains("Side") Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Left"
                        If strPartOrientation.Contains("Right") Or strPartOrientation.Contains("Head") Or strPartOrientation.Contains("Sill") Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Right"
                        If strPartOrientation.Contains("Left") Or strPartOrientation.Contains("Head") Or strPartOrientation.Contains("Sill") Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Stile"
                        If strPartType = "Rail" Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Left Stile"
                        If strPartOrientation.Contains("Right") Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Right Stile"
                        If strPartOrientation.Contains("Left") Then
                            oDT.Rows.RemoveAt(index)
                        End If
                    Case "Rail"
                        If strPartType = "Stile" Then
                            oDT.Rows.RemoveAt(index)
                        End If
                End Select
            End If
        Next

    End Sub
    ''' <summary>
    ''' Keeps the text before the first space, then the text before the first dash, so "FGLS-1
    ''' North" becomes "FGLS".
    ''' </summary>
    Private Function TrimPlanner(ByVal strPlanner As String) As String
        strPlanner = Trim(Split(strPlanner, " ")(0))
        strPlanner = Trim(Split(strPlanner, "-")(0))
        Return strPlanner

    End Function

    ''' <summary>
    ''' True only when both arguments are set, the part is a 70% Fluoropolymer aluminum extrusion,
    ''' the series is VistaLuxe Collection, and CC_IsComplementaryProducts is false for the window.
    ''' </summary>
    Private Function CheckIfVistaLuxeExtrusion(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart) As Boolean
        If oPart IsNot Nothing AndAlso oWindow IsNot Nothing Then
            If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" _
            And GetInstructionValues(oPart.Instructions("Finish Type")) = "70% Fluoropolymer" _
            And oWindow.SeriesName = "VistaLuxe Collection" _
            And Not CC_IsComplementaryProducts(oWindow) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same part test as the method above, but with no series check. The window must instead pass
    ''' CC_IsMultiSlide or CC_IsFoldingDoorOrWindow.
    ''' </summary>
    Private Function CheckIfNonVistaLuxeExtrusionForDoorBuiltAtEast(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart) As Boolean
        If oPart IsNot Nothing AndAlso oWindow IsNot Nothing Then
            If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" _
                And GetInstructionValues(oPart.Instructions("Finish Type")) = "70% Fluoropolymer" _
                And (CC_IsMultiSlide(oWindow) Or CC_IsFoldingDoorOrWindow(oWindow)) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works in two passes. The first pass only decides whether any row needs planner filtering.
    ''' The second pass removes rows using the flags computed below. When oPart is Nothing, both
    ''' extrusion flags are False, so only the FSC and storm-glass flags affect rows that do not
    ''' have a glass-type planner.
    ''' </summary>
    Private Sub GetItemMasterLookUp_FilterByPlanner(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oDT As DataTable, Optional ByVal oPart As MultilevelBomPart = Nothing)
        Dim bVistaLuxeExtrusion As Boolean = CheckIfVistaLuxeExtrusion(oWindow, oPart)
        Dim bNonVistaLuxeExtrusionDoorBuiltAtEast As Boolean = CheckIfNonVistaLuxeExtrusionForDoorBuiltAtEast(oWindow, oPart)
        Dim bIsFSC As Boolean = False

        bIsFSC = False
        ' FSC applies only to Ultra Series windows that are one of the four FSC door or transom
        ' kinds.
        If oWindow.SeriesName = "Ultra Series" AndAlso (CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow)) Then
            bIsFSC = True
        End If

        'Following conditions check if window is Ultra Storm
        'Iterating all the sub assemblies
        Dim blnCheckGlass As Boolean = False
        ' blnCheckGlass becomes True when any assembly group has a "Storm Window Combination" with
        ' a child whose name contains "Insert", and that child in turn has a child named exactly
        ' "Glass".
        If oWindow.MultiLevelBOM IsNot Nothing Then
            For Each AssemblyGroup As MultilevelBom In oWindow.MultiLevelBOM
                For Each StormWinCombi As MultilevelBom In AssemblyGroup
                    If StormWinCombi.Name = "Storm Window Combination" Then
                        For Each insert As MultilevelBom In StormWinCombi
                            If insert.Name.Contains("Insert") Then
                                For Each glass As MultilevelBom In insert
                                    If glass.Name = "Glass" Then
                                        blnCheckGlass = True
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            Next
        End If

        Dim bPlannerCheck As Boolean = False
        ' bPlannerCheck turns on for any row with a glass-type planner code. It also turns on for
        ' a V or 13G planner when the part is a VistaLuxe extrusion, or when the door-at-east flag
        ' is set and the table has more than one row.
        For index As Integer = oDT.Rows.Count - 1 To 0 Step -1
            If oDT.Rows(index).Item("Planner") IsNot Nothing And Not IsDBNull(oDT.Rows(index).Item("Planner")) Then
                Dim strPlanner As String = TrimPlanner(oDT.Rows(index).Item("Planner"))
                Select Case strPlanner
                    Case "FBR", "FCL", "FMG", "FSH", "FGLS", "FGLS2", "GLS"

                        bPlannerCheck = True
                    Case Else
                        If (strPlanner.StartsWith("V") Or strPlanner.StartsWith("13G")) And bVistaLuxeExtrusion Then
                            bPlannerCheck = True

                        ElseIf (strPlanner.StartsWith("V") Or strPlanner.StartsWith("13G")) And oDT.Rows.Count > 1 And bNonVistaLuxeExtrusionDoorBuiltAtEast Then
                            bPlannerCheck = True

                        End If
                End Select
            End If
        Next
        ' If no row set the flag, the table is returned unchanged.
        If bPlannerCheck Then

            For index As Integer = oDT.Rows.Count - 1 To 0 Step -1
                If oDT.Rows(index).Item("Planner") IsNot Nothing And Not IsDBNull(oDT.Rows(index).Item("Planner")) Then
                    Dim strPlanner As String = TrimPlanner(oDT.Rows(index).Item("Planner"))
                    Select Case strPlanner
                        ' Glass-type planner rows are kept only for FSC windows or windows with
                        ' storm glass. Otherwise they are removed. For example, rows "FGLS-1" and
                        ' "V12" with no flags set lose the FGLS row and keep V12.
                        Case "FBR", "FCL", "FMG", "FSH", "FGLS", "FGLS2", "GLS"
                            If bIsFSC = True Then
                            ElseIf blnCheckGlass = True Then
                            Else
                                oDT.Rows.RemoveAt(index)
                            End If
                        Case Else
                            ' Each branch is tested in order. A VistaLuxe extrusion keeps V/13G
                            ' rows and drops all other rows. Otherwise, the door-at-east flag
                            ' drops V/13G rows, and the FSC or storm-glass flag drops any
                            ' remaining row.
                            If (strPlanner.StartsWith("V") Or strPlanner.StartsWith("13G")) And bVistaLuxeExtrusion Then
                            ElseIf Not (strPlanner.StartsWith("V") Or strPlanner.StartsWith("13G")) And bVistaLuxeExtrusion Then
                                oDT.Rows.RemoveAt(index)
                            ElseIf (strPlanner.StartsWith("V") Or strPlanner.StartsWith("13G")) And bNonVistaLuxeExtrusionDoorBuiltAtEast Then
                                oDT.Rows.RemoveAt(index)
                            ElseIf bIsFSC = True Then
                                oDT.Rows.RemoveAt(index)
                            ElseIf blnCheckGlass = True Then
                                oDT.Rows.RemoveAt(index)
                            End If
                    End Select
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The Material Type instruction decides which filter runs. Material types other than Roll
    ''' Formed and Extruded leave the table untouched.
    ''' </summary>
    Private Sub GetPaintedAluminumParts_CheckMillPartLength(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart, ByVal oDT As DataTable)
        Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Material Type"))

        Select Case strPartClass
            Case "Roll Formed"
                ' Without a Mill Part Length instruction there is nothing to compare against, so
                ' all rows stay.
                If oPart.Instructions("Mill Part Length") Is Nothing Then Return

                Dim sngMillPartLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Mill Part Length"))

                For index As Integer = oDT.Rows.Count - 1 To 0 Step -1
                    If oDT.Rows(index).Item("Length") IsNot Nothing And Not IsDBNull(oDT.Rows(index).Item("Length")) Then
                        If IsNumeric(oDT.Rows(index).Item("Length")) Then
                            ' The row count is read again on each iteration. So once removals
                            ' leave a single row and the Profile starts with "B0", that last row
                            ' is kept even if it is too long. For example, with a mill length of
                            ' 144 and rows of 168 and 192, the 192 row is removed first, and then
                            ' the 168 row is kept.
                            If Not (oDT.Rows.Count = 1 And GetInstructionValues(oPart.Instructions("Profile")).StartsWith("B0")) Then
                                If CSng(oDT.Rows(index).Item("Length")) > sngMillPartLength Then
                                    oDT.Rows.RemoveAt(index)
                                End If
                            End If
                        End If
                    End If
                Next

            Case "Extruded"
                'Retrieve the correct paint color for the extrusion.  Currently, there could be multiple black and bronze extrusions that have
                'different Item Master Lookups.  In order to choose the correct one, the paint color must be used.

                If Not oDT.Rows.Count > 1 Then Exit Sub
                ' Only mill-colored parts that carry a Paint Color instruction are matched against
                ' the painted extrusion table.
                If GetInstructionValues(oPart.Instructions("Color")) = "Mill" And Not oPart.Instructions("Paint Color") Is Nothing Then
                    'Determine Part Length
                    Dim sngPartLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
                    ' A rounded cut length of zero is taken to mean it is missing, so the plain
                    ' Cut Length is used instead.
                    If sngPartLength = 0 Then sngPartLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))

                    'Retrieve the Profile Data from the Extrusions DB Table                        
                    Dim strPaintColor As String = GetInstructionValues(oPart.Instructions("Paint Color"))
                    Dim oPaintedExtrusionDT As DataTable = BOM_GetPaintedExtrusionPartNumber(LibraryObject, GetInstructionValues(oPart.Instructions("Profile")), strPaintColor, sngPartLength, 0)
                    ' Only the first returned painted-extrusion row is used as the reference
                    ' length.
                    If oPaintedExtrusionDT IsNot Nothing AndAlso oPaintedExtrusionDT.Rows.Count > 0 AndAlso oPaintedExtrusionDT.Rows(0) IsNot Nothing Then
                        If oPaintedExtrusionDT.Rows(0).Item("Length") IsNot Nothing AndAlso Not IsDBNull(oPaintedExtrusionDT.Rows(0).Item("Length")) AndAlso IsNumeric(oPaintedExtrusionDT.Rows(0).Item("Length")) Then
                            For index As Integer = oDT.Rows.Count - 1 To 0 Step -1
                                If oDT.Rows(index).Item("Length") IsNot Nothing AndAlso Not IsDBNull(oDT.Rows(index).Item("Length")) Then
                                    If IsNumeric(oDT.Rows(index).Item("Length")) Then
                                        ' Rows whose numeric Length does not equal the reference
                                        ' length under SinglesAreEqual are removed. Rows with a
                                        ' null or non-numeric Length stay.
                                        If Not SinglesAreEqual(oDT.Rows(index).Item("Length"), oPaintedExtrusionDT.Rows(0).Item("Length")) Then
                                            oDT.Rows.RemoveAt(index)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

        End Select
    End Sub
#End Region

#Region "Schedule Sequence Numbers"
    ''' <summary>
    ''' Returns the SequenceNumber of the first row that has a numeric value. It returns 0 when the
    ''' table is Nothing or no row qualifies.
    ''' </summary>
    Private Function GetScheduleSequenceNumberForRouteCodeID(ByVal iRouteCodeID As Integer) As Integer
        Dim iSchedSequenceNumber As Integer = 0
        Dim oWorkstationDepartmentLocations As DataTable = BOM_GetWorkstationDepartmentLocations(LibraryObject, iRouteCodeID, False)
        If oWorkstationDepartmentLocations IsNot Nothing Then
            For Each oRow As DataRow In oWorkstationDepartmentLocations.Rows
                If oRow IsNot Nothing AndAlso oRow("SequenceNumber") IsNot Nothing AndAlso IsNumeric(oRow("SequenceNumber")) Then
                    iSchedSequenceNumber = CInt(oRow("SequenceNumber"))
                    Exit For
                End If
            Next
        End If
        Return iSchedSequenceNumber
    End Function
#End Region


    ''' <summary>
    ''' Collects (SequenceNumber, BranchCode) pairs from every workstation in the assembly's
    ''' routing. It then picks the pair with the highest sequence number and records its branch on
    ''' the part as the "Part Location Lookup Parameter" instruction. When no pair qualifies, it
    ''' returns an empty string and adds no instruction.
    ''' </summary>
    Private Function GetLocationIDForStockedKanbanParts(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As String

        Dim strLocationID As String = ""
        Dim oRouteCodeIDs As ArrayList = oAssembly.Routing
        Dim oColl As New List(Of Object)
        For Each oRouteCodeID As Workstation In oRouteCodeIDs
            ' Element 0 holds the sequence number and element 1 the branch code. The same array is
            ' reused for every row.
            Dim oArray(1) As Object 'holds schedulesequencenumber and locationid for a routecode
            Dim WorkstationDepartmentLocationsTable As DataTable = BOM_GetWorkstationDepartmentLocations(LibraryObject, oRouteCodeID.ID, True)
            If WorkstationDepartmentLocationsTable IsNot Nothing Then
                For Each oRow As DataRow In WorkstationDepartmentLocationsTable.Rows
                    ' Only rows with a branch code and a numeric sequence number of at most 100,
                    ' other than 85, are candidates.
                    If oRow IsNot Nothing AndAlso oRow("BranchCode") IsNot Nothing AndAlso Not IsDBNull(oRow("BranchCode")) AndAlso oRow("SequenceNumber") IsNot Nothing AndAlso IsNumeric(oRow("SequenceNumber")) AndAlso CInt(oRow("SequenceNumber")) <= 100 AndAlso CInt(oRow("SequenceNumber")) <> 85 Then
                        oArray(0) = oRow("SequenceNumber")
                        oArray(1) = oRow("BranchCode")
                        ' Clone is required because oArray is reused. Without it, every list entry
                        ' would point to the same array and show the last row's values.
                        oColl.Add(oArray.Clone())
                    End If
                Next
            End If
        Next
        Dim oLowest As Object = Nothing
        For Each oEntry As Object In oColl
            If oLowest Is Nothing Then
                oLowest = oEntry
            Else
                ' The entry is replaced only when the new sequence number is strictly greater. For
                ' example, entries (40, A) and (90, B) give B, and on a tie the earlier entry
                ' stays.
                If oLowest(0) < oEntry(0) Then
                    oLowest = oEntry
                End If
            End If
        Next
        ' The null check guards the string assignment when a branch value is DBNull.
        If Not (oLowest Is Nothing) AndAlso Not IsDBNull(oLowest(1)) Then
            strLocationID = oLowest(1)
        End If

        If strLocationID <> "" Then
            AddNewPartInstruction(oPart, "Part Location Lookup Parameter", strLocationID)
        End If

        'to add instruction for part location lookup parameter to the part
        Return strLocationID
    End Function
    
    ''' <summary>
    ''' Builds one part per row of the assembly's cutstock template, adds the parts to the
    ''' assembly's Parts, and raises a configuration error when none were built.
    ''' </summary>
    Private Sub LookupSharepointValue_CutStockPartsFromTemplate(ByVal Common As VSACommon, ByVal oCutstockAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart)
        Dim blnPartlooked As Boolean = False
        'retrieve template drawing name
        Dim strTemplateDrawing As String = "No Template"
        ' "No Template" is used as the template name when the assembly has no Cutstock Template
        ' instruction.
        If oCutstockAssembly.Instructions("Cutstock Template") IsNot Nothing Then strTemplateDrawing = oCutstockAssembly.Instructions("Cutstock Template").Value
        'get part info for template drawing
        Dim CutstockPartTable As DataTable = BOM_GetCutstockTemplateParts(LibraryObject, strTemplateDrawing)
        If CutstockPartTable IsNot Nothing Then
            For Each cutstockrow As DataRow In CutstockPartTable.Rows
                If Not cutstockrow Is Nothing Then
                    Dim sngQuantity As Single = 1
                    ' Quantity defaults to 1 when the row's value is not numeric.
                    If IsNumeric(cutstockrow.Item("Quantity")) Then sngQuantity = CType(cutstockrow.Item("Quantity"), Single)
                    Dim oCutstockPart As New MultilevelBomPart(cutstockrow.Item("Cutstock Type").ToString, CSng(sngQuantity))
                    AddNewPartInstruction(oCutstockPart, "Quantity", sngQuantity)
                    ' Each non-empty column becomes an instruction on the part, with the column
                    ' name as the instruction name. The Cutstock Type column also sets the part's
                    ' Description.
                    For Each col As DataColumn In CutstockPartTable.Columns
                        Dim strColumnName As String = col.ColumnName.ToString
                        If cutstockrow.Item(strColumnName).ToString <> "" Then
                            AddNewPartInstruction(oCutstockPart, strColumnName, cutstockrow.Item(strColumnName).ToString)
                            If strColumnName = "Cutstock Type" Then oCutstockPart.Description = cutstockrow.Item(strColumnName)
                        End If
                    Next
                    'add the part to the assembly    
                    oCutstockAssembly.Parts.Add(oCutstockPart)
                    ' This is set once any row produces a part, and the error check below relies
                    ' on it.
                    blnPartlooked = True
                End If
            Next
            CutstockPartTable.Dispose()
        End If
        ' Every empty result raises the error except one: a template named "No drawing uploaded in
        ' Cutstock Templates". That includes the "No Template" default.
        If Not blnPartlooked And strTemplateDrawing <> "No drawing uploaded in Cutstock Templates" Then
            CreateConfigurationError(Common, "CS Template Parts N/A for " & strTemplateDrawing, Nothing)
        End If

    End Sub

#End Region

End Class
