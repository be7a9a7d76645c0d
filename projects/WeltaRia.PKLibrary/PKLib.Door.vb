#Region " Option Statements "
Option Explicit On 
#End Region

#Region " Imports "
Imports System.Math
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKWindowsLibrary
Imports ZALDETIA.DataServices
Imports ZALDETIA.ServicesLib
Imports ZALDETIA.BusinessObjects
Imports ZALDETIA.DataAccessInterface
Imports WINDOWCLIENTLib
Imports WINDOWSERVERLib
#End Region

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Picks or creates lumber for each make-to-order cutstock part in the assembly. It also
    ''' writes resaw, rip, glue, label and routing instructions onto the cutstock part and
    ''' assembly.
    ''' </summary>
    Private Sub GetBestLumberPartForCutstockPart(ByVal Common As VSACommon, _
                                                ByVal oCutstockAssembly As MultilevelBom, _
                                                ByVal oFinishedPart As MultilevelBomPart)

        Dim bFSCEnabled As Boolean
        Dim oNewPartList As New MultilevelBomPartList

        'get profile instruction
        Dim strFinishedPartProfile As String = GetInstructionValues(oFinishedPart.Instructions("Profile"))

        ' The first window's series decides this branch for every part in the assembly.
        bFSCEnabled = Common.Windows(0).SeriesName = "Vivante Series"

        For Each oCutstockPart As MultilevelBomPart In oCutstockAssembly.Parts
            Dim fWidthNeeded As Single = GetInstructionValues_Numeric(oCutstockPart.Instructions("Cutstock Thickness"))
            Dim fRipWidthNeeded As Single = GetInstructionValues_Numeric(oCutstockPart.Instructions("Cutstock Width"))
            Dim strSpecies As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Species"))
            Dim strThickness As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Nominal Thickness"))
            Dim strClass As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Class"))
            Dim strWidth As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Width (Fractional Inches)"))
            Dim fcutStockQty As Single = GetInstructionValues_Numeric(oCutstockPart.Instructions("Quantity"))
            Dim fcutStockLengthNeeded As Single = GetInstructionValues_Numeric(oCutstockPart.Instructions("Cut Length"))

            ' Only make-to-order cutstock parts get lumber. All other parts pass through
            ' unchanged.
            If oCutstockPart.ID = "MakeToOrderCutstockPart" Then

                If strClass = "LVL" Then
                    'skip adding lumber part
                    'we're running a special order cut stock part with LVL class.
                    'only special order cutstock LVL is allowed
                    GoTo SkipToNexCutStockPart
                ElseIf strClass = "Fingerjoint" Or strClass = "Edgeglued Fingerjoint" Then
                    'skip adding lumber part
                    'we're running a special order cut stock part with finger jointed class
                    'that is not possible.  We'll skip adding the lumber part for now.
                    GoTo SkipToNexCutStockPart
                End If

                'String for holding the cutstock prep
                Dim strCutStockPrep As String = ""

                'Look up closest variable length lumber part.
                Dim oVariableLengthLumberParts As MultilevelBomPartList = LookupTrackpointValue_LumberPartsList(Common, oCutstockPart)
                Dim oFoundLumberPart As MultilevelBomPart = Nothing

                If oVariableLengthLumberParts.Count > 0 Then
                    ' Starts as Nothing. If no lumber part in the list passes any of the
                    ' three tests below, special-order lumber is built instead.
                    Dim oLastLumberPart As MultilevelBomPart = oVariableLengthLumberParts(oVariableLengthLumberParts.Count - 1)
                    'foreach lumber part
                    For Each oLumberPart As MultilevelBomPart In oVariableLengthLumberParts
                        'Get the actual thickness
                        Dim fActualLumberThickness As Single = GetInstructionValues_Numeric(oLumberPart.Instructions("Actual Thickness"))
                        Dim fLumberWidth As Single = GetInstructionValues_Numeric(oLumberPart.Instructions("Width"))

                        'foreach variable length lumber part 
                        'Look for a lumber part that is equal or near with the actual thickness of the cutstock part
                        'get first part match

                        'if this lumber part matches the thickness of the cut stock, then use it and 
                        'exit the loop
                        If fActualLumberThickness >= fWidthNeeded And fActualLumberThickness <= fWidthNeeded + 0.25 Then
                            oFoundLumberPart = oLumberPart
                            Exit For
                        End If

                        'If the part is 2X the thickness of the cut stock part, flag the cut stock needing to be resawed
                        If fActualLumberThickness > (fWidthNeeded * 2) Then
                            oFoundLumberPart = oLumberPart
                            Exit For
                        End If

                        'if this lumber part is larger than the cut stock and it is the last part, then use this part                      
                        If fActualLumberThickness >= fWidthNeeded AndAlso oLastLumberPart IsNot Nothing AndAlso oLumberPart Is oLastLumberPart Then
                            oFoundLumberPart = oLumberPart
                            Exit For
                        End If

                    Next

                    If oFoundLumberPart IsNot Nothing Then
                        Dim strNominalThickness As String = GetInstructionValues(oFoundLumberPart.Instructions("Nominal Thickness"))
                        Dim fLumberActualThickness As Single = GetInstructionValues_Numeric(oFoundLumberPart.Instructions("Actual Thickness"))

                        'set the description for certain
                        oFoundLumberPart.Description = "Lumber " & strNominalThickness & " " & strSpecies


                        AddNewPartInstruction(oFoundLumberPart, "Part Type", "Lumber")
                        AddNewPartInstruction(oFoundLumberPart, "Cutstock Class", GetInstructionValues(oCutstockPart.Instructions("Cutstock Class")))
                        AddNewPartInstruction(oFoundLumberPart, "Species", GetInstructionValues(oCutstockPart.Instructions("Cutstock Species")))
                        AddNewPartInstruction(oFoundLumberPart, "Cutstock Width", fRipWidthNeeded)
                        AddNewPartInstruction(oFoundLumberPart, "Cutstock Thickness", fWidthNeeded)

                        'Look up the correct letter for the part
                        oFoundLumberPart.ID = LookupTrackpointValue_LumberPartID(Common, oFoundLumberPart)

                        'add the cutstock prep if a resaw is need.
                        If fLumberActualThickness >= fWidthNeeded * 2 Then
                            'add the cutstock prep to the string
                            Dim strResawThickness As String = GetCutstockNominalThickness(fWidthNeeded, "Pine")
                            ' The resaw thickness is looked up with species "Pine" whatever
                            ' strSpecies is.
                            strCutStockPrep += "Resaw to " & strResawThickness

                            'add an assembly instruction for "Resaw in Cutting"
                            AddNewAssembyInstruction(oCutstockAssembly, "Resaw in Cutting", "One makes Two")

                            ' One board resaws into two cutstock pieces, so each piece
                            ' consumes half a board.
                            oCutstockPart.Value = 0.5

                        ElseIf fLumberActualThickness >= fWidthNeeded Then
                            strCutStockPrep += "Reduce Thickness to " & fWidthNeeded
                        End If

                        'add the rip width exception here.
                        'lookup rip width after resaw
                        'Find the rip width for the lumber that we are using
                        'lookup the rip width exception = 1-1/8
                        Dim fRipWidth As Single = GetCutstockRipWidth(strThickness, fRipWidthNeeded)

                        ' hand glueing is to be included for all JIT lumber
                        If (fRipWidthNeeded <= fRipWidth) Then
                            'add the rip width to the cutstock part.
                            AddNewPartInstruction(oCutstockPart, "Rip Width", fRipWidth)


                            'add the reduce width if the lumber part is greater than the rip width
                            If fRipWidthNeeded < fRipWidth Then
                                ' Prep steps are joined with "||". With no thickness step
                                ' before it, the prep text begins with the separator.
                                strCutStockPrep += "||Reduce Width to " & fRipWidthNeeded
                            End If

                        ElseIf (fRipWidthNeeded < 9) Then
                            'add the rip width to the cutstock part.
                            AddNewPartInstruction(oCutstockPart, "Rip Width", CStr(fRipWidthNeeded))
                            ' The custom rip width is stored as a string here, where the other
                            ' cases pass the Single.
                            strCutStockPrep += "||Custom Rip Width " & fRipWidthNeeded
                        ElseIf (fRipWidth * 2) >= fRipWidthNeeded Then
                            'add the rip width to the cutstock part.
                            AddNewPartInstruction(oCutstockPart, "Rip Width", fRipWidth)

                            ' Each cutstock piece now needs this many boards. The Quantity
                            ' instruction and Value both carry it.
                            AddNewPartInstruction(oCutstockPart, "Quantity", 2)
                            oCutstockPart.Value = 2

                            'add reduce to custom with by lumber part
                            strCutStockPrep += "||Glue 2 boards together "
                            strCutStockPrep += "||Reduce Width to " & fRipWidthNeeded

                        ElseIf (fRipWidth * 3 >= fRipWidthNeeded) Then
                            'add the rip width to the cutstock part.
                            AddNewPartInstruction(oCutstockPart, "Rip Width", fRipWidth)

                            AddNewPartInstruction(oCutstockPart, "Quantity", 3)
                            oCutstockPart.Value = 3

                            'add reduce to custom with by lumber part
                            strCutStockPrep += "||Glue 3 boards together "
                            strCutStockPrep += "||Reduce Width to " & fRipWidthNeeded

                        ElseIf (fRipWidth * 4 >= fRipWidthNeeded) Then
                            'add the rip width to the cutstock part.
                            AddNewPartInstruction(oCutstockPart, "Rip Width", fRipWidth)

                            AddNewPartInstruction(oCutstockPart, "Quantity", 4)
                            oCutstockPart.Value = 4

                            'add reduce to custom with by lumber part
                            strCutStockPrep += "||Glue 4 boards together "
                            strCutStockPrep += "||Reduce Width to " & fRipWidthNeeded
                        End If

                        'move the rip width instruction to the Lumber part.
                        AddNewPartInstruction(oFoundLumberPart, "Rip Width", GetInstructionValues(oCutstockPart.Instructions("Rip Width")))

                        'Add Fractional width to the found lumber part
                        oFoundLumberPart.Description &= " " & GetInstructionValues(oCutstockPart.Instructions("Rip Width (Fractional Inches)"))

                        'Add the length to the lumber part
                        AddNewPartInstruction(oFoundLumberPart, "Cut Length", GetInstructionValues_Numeric(oCutstockPart.Instructions("Cut Length")))

                        'add cutstock prep instruction to the cutstock assembly.
                        AddNewPartInstruction(oCutstockPart, "Cutstock Prep", strCutStockPrep)

                        'add the found lumber part to the list of lumber with a quantity of one
                        oNewPartList.Add(oFoundLumberPart)

                        'and the quantity of lots for the lumber part
                        AddNewPartInstruction(oFoundLumberPart, "Quantity", fcutStockQty)

                        'copy any "Field Mull Wood/Metal", "Ship Loose", "Loose " instructions from the Cutstock part 
                        'to the lumber part
                        For Each oCutstockPartInstruction As MultilevelBomInstruction In oCutstockPart.Instructions
                            If oCutstockPartInstruction.Name.StartsWith("Field Mull Wood/Metal") Or _
                                oCutstockPartInstruction.Name.StartsWith("Ship Loose") Or _
                                oCutstockPartInstruction.Name.StartsWith("Loose ") Then
                                AddNewPartInstruction(oFoundLumberPart, oCutstockPartInstruction.Name, oCutstockPartInstruction.Value)
                            End If
                        Next

                        ' When the series check above is true, pre-mill instructions and
                        ' routing are used instead of the cutting labels.
                        If bFSCEnabled = False Then
                            ' Profile 6834 gets no cutstock parts list entry and no cutting
                            ' labels.
                            If strFinishedPartProfile <> "6834" Then
                                'create an instruction on the cutstock assembly that shows the profile for the finished part that needs the cutstock
                                AddNewPartInstruction(oCutstockPart, "1204W - Cutstock Parts List", GetInstructionValues(oFinishedPart.Instructions("Profile")))

                                If oCutstockPart.ID = "MakeToOrderCutstockPart" Then
                                    AddNewPartInstruction(oCutstockPart, _
                                        "1169W - Cutstock Label", _
                                        strSpecies & " " & strClass & " " & strWidth)
                                End If

                                ' The cutting label is added once per assembly, and never when
                                ' a warehouse cutstock label is already there.
                                If oCutstockAssembly.Instructions("1095W - Cutting Label") Is Nothing AndAlso _
                                    oCutstockAssembly.Instructions("1319W - Warehouse Cutstock Label") Is Nothing Then
                                    AddNewAssembyInstruction(oCutstockAssembly, "1095W - Cutting Label", strFinishedPartProfile)
                                End If 'End If for 1095W - Cutting Label
                            End If 'End If for "6834"
                        Else
                            'Get the instruction for the Fort Collins Pre Mill Description
                            AddNewPartInstruction(oCutstockPart, "1094F - Saw Parts List", strThickness)
                            ' The pre-mill label is added once per assembly.
                            If oCutstockAssembly.Instructions("1095F - Pre-Mill Label") Is Nothing Then
                                AddNewAssembyInstruction(oCutstockAssembly, "1095F - Pre-Mill Label", strFinishedPartProfile)
                            End If

                            'routing to assembly if it does not already exist
                            If CSSharedFunctions.BOM_CheckRouteCodeExist(oCutstockAssembly, "Fort Collins Pre-Mill") = False Then

                                'Add the work center to the Cutstock Assembly 
                                Dim oRoutingCats As ArrayList = oCutstockAssembly.Routing
                                CSSharedFunctions.BOM_AddRouteCodes(oRoutingCats, "Fort Collins Pre-Mill", 144, 0, 0.0)

                                'add the cutstock standard leadtime instruction
                                If oCutstockAssembly.Instructions("Leadtime Cutting") IsNot Nothing Then
                                    ' The pre-mill leadtime copies the cutting leadtime, and
                                    ' only if one is present.
                                    AddNewAssembyInstruction(oCutstockAssembly, "Leadtime Fort Collins Pre-Mill", oCutstockAssembly.Instructions("Leadtime Cutting").Value)
                                End If
                            End If 'End IF check for a Fort Collins Pre-Mill work 
                        End If
                    End If
                End If
                If oFoundLumberPart Is Nothing Then
                    ' No stock lumber matched the species and thickness, so special-order lumber is built
                    ' from the cutstock dimensions. It is costed in board feet.
                    Dim oNewLumberPart As New MultilevelBomPart("SpecialOrderLumber", 1.0F)

                    'set the description
                    AddNewPartInstruction(oNewLumberPart, "Part Type", "Lumber")
                    AddNewPartInstruction(oNewLumberPart, "Cutstock Class", GetInstructionValues(oCutstockPart.Instructions("Cutstock Class")))
                    AddNewPartInstruction(oNewLumberPart, "Cut Length", GetInstructionValues(oCutstockPart.Instructions("Cut Length")))
                    AddNewPartInstruction(oNewLumberPart, "Cutstock Width", GetInstructionValues(oCutstockPart.Instructions("Cutstock Width")))
                    AddNewPartInstruction(oNewLumberPart, "Cutstock Thickness", GetInstructionValues(oCutstockPart.Instructions("Cutstock Thickness")))
                    AddNewPartInstruction(oNewLumberPart, "Cutstock Species", GetInstructionValues(oCutstockPart.Instructions("Cutstock Species")))

                    'copy any "Field Mull Wood/Metal", "Ship Loose", "Loose " instructions from the Cutstock part 
                    'to the lumber part
                    For Each oCutstockPartInstruction As MultilevelBomInstruction In oCutstockPart.Instructions
                        If oCutstockPartInstruction.Name.StartsWith("Field Mull Wood/Metal") Or _
                            oCutstockPartInstruction.Name.StartsWith("Ship Loose") Or _
                            oCutstockPartInstruction.Name.StartsWith("Loose ") Then
                            AddNewPartInstruction(oNewLumberPart, oCutstockPartInstruction.Name, oCutstockPartInstruction.Value)
                        End If
                    Next
                    'get the nominal thickness from the cutstock instruction
                    Dim strNominalThickness As String = strThickness

                    'get the nominal thickness from the lumber part
                    If oNewLumberPart.Instructions("Lumber Nominal Thickness") IsNot Nothing Then
                        strNominalThickness = oNewLumberPart.Instructions("Lumber Nominal Thickness").Value
                    End If
                    oNewLumberPart.Description = "Lumber " & strNominalThickness & " " & GetInstructionValues(oCutstockPart.Instructions("Cutstock Species"))

                    'Look up the correct letter for the part
                    If oNewLumberPart.ID = "SpecialOrderLumber" Then
                        oNewLumberPart.SpecialOrder = True
                        Dim strPurchaseDescription As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Species"))
                        If strPurchaseDescription = "Custom" Then
                            If Common.Windows(0).QuestionGroups("Species-Finish-Color") IsNot Nothing AndAlso
                                Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species") IsNot Nothing AndAlso
                                Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").Visible = True AndAlso
                                Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue.Length > 0 Then

                                strPurchaseDescription = strPurchaseDescription & ", " & Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue
                            End If
                            ' Order matters here. A non-empty back-end answer replaces the
                            ' "Custom, <text>" built above.
                            Dim strSpeciesAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Custom Species", True, "")
                            If strSpeciesAnswer.Length > 0 Then
                                strPurchaseDescription = strSpeciesAnswer
                            End If
                        End If

                        ' The purchase description ends with the nominal thickness, e.g.
                        ' "<species>, <nominal thickness>".
                        strPurchaseDescription = strPurchaseDescription & ", " & strNominalThickness

                        'add instruction
                        AddNewPartInstruction(oNewLumberPart, "PurchaseDescription", strPurchaseDescription)
                    End If

                    'add the quantity from the cutstock quantity
                    AddNewPartInstruction(oNewLumberPart, "Quantity", fcutStockQty)
                    Dim fBoardFeet As Single = 0.0F

                    ' Board feet are thickness × (width + 1/8 in kerf allowance) × length ÷
                    ' 144, times quantity. fWidthNeeded holds the Cutstock Thickness
                    ' instruction. Example: 1.0 × (3.875 + 0.125) × 36 ÷ 144 = 1.0 board foot
                    ' per piece, so 2.0 for a quantity of 2.
                    fBoardFeet = (fWidthNeeded * (fRipWidthNeeded + 0.125) * fcutStockLengthNeeded / 144.0) * fcutStockQty
                    ' A zero or negative result leaves Value at the default 1.0. The Board
                    ' Feet instruction still records the computed number.
                    If fBoardFeet > 0 Then
                        oNewLumberPart.Value = fBoardFeet
                    End If

                    AddNewPartInstruction(oNewLumberPart, "Board Feet", fBoardFeet)

                    'Add the part to the list
                    oNewPartList.Add(oNewLumberPart)
                End If
' LVL and fingerjoint classes jump here and get no lumber part.
SkipToNexCutStockPart:
            End If
        Next

        For Each oLumberPart As MultilevelBomPart In oNewPartList
            oCutstockAssembly.Parts.Add(oLumberPart)
        Next

    End Sub
    ''' <summary>
    ''' Builds one lumber part per row of the variable-length lumber lookup for the cutstock
    ''' species. Each column becomes an instruction.
    ''' </summary>
    Private Function LookupTrackpointValue_LumberPartsList(ByVal Common As VSACommon,
                                                         ByVal oCutstockPart As MultilevelBomPart) As MultilevelBomPartList

        Dim oNewPartList As New MultilevelBomPartList

        Dim sngLength As Integer = 9

        'get the species from the cutstock part
        Dim strSpecies As String = GetInstructionValues(oCutstockPart.Instructions("Cutstock Species"))

        'FSC certified material section
        'set Cutstock Species = FSC if selected
        Dim FSCComponent As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
        ' Any FSC answer other than empty or "No" swaps the species to "FSC" for this lookup
        ' only. The cutstock part's own species instruction is unchanged.
        If FSCComponent.Length > 0 AndAlso FSCComponent <> "No" Then
            strSpecies = "FSC"
        End If

        Dim oVariableLumberTables As DataTable = CSSharedFunctions.BOM_GetLumberPart(LibraryObject, 0.0R, 0.0R, sngLength, strSpecies)

        If oVariableLumberTables IsNot Nothing AndAlso oVariableLumberTables.Rows.Count > 0 Then
            For Each row As DataRow In oVariableLumberTables.Rows
                'create a new part for every part that is returned in the dataset.
                Dim oNewLumberPart As New MultilevelBomPart("", 1.0F)

                'add the part too the list part
                oNewPartList.Add(oNewLumberPart)

                'loop though each column and add instruction for those that are not code
                For Each column As DataColumn In oVariableLumberTables.Columns
                    'get the column Name and value
                    Dim strColumnName As String = column.ColumnName
                    ' Every column value is taken as text. A database null becomes an empty
                    ' string.
                    Dim strColumnValue As String = row(strColumnName).ToString

                    'add an instruction for every column
                    If strColumnName = "Code" Then
                        'add it to the part ID
                        oNewLumberPart.ID = strColumnValue
                    Else
                        AddNewPartInstruction(oNewLumberPart, strColumnName, strColumnValue)
                    End If

                Next
            Next
            ' The table is disposed only after every row has been copied into parts.
            oVariableLumberTables.Dispose()
        End If
        ' Returns an empty list when the lookup gives no table or no rows. The caller treats
        ' that as the special-order case.
        Return oNewPartList
    End Function
    ''' <summary>
    ''' Turns a finished part with a Blank Profile into a blank part. It gives the part a blank
    ''' ID and copies the blank moulding instructions onto it.
    ''' </summary>
    Private Sub AddMouldAsBlankPartsToFinishedPartAssembly(ByVal Common As VSACommon, _
                                      ByVal oWindow As AWindow, _
                                      ByVal oAssembly As MultilevelBom, _
                                      ByVal oFinishedPart As MultilevelBomPart)

        'check if blank profile exist, if not skip adding blank part
        If GetInstructionValues(oFinishedPart.Instructions("Blank Profile")).Length = 0 Then
            Exit Sub
        End If

        ' Complementary products in this series get no mould-as-blank setup.
        If oWindow.SeriesName = "VistaLuxe Collection" Then
            'if the window is a complementary product, no mould-as-blank code is needed
            If CSSharedFunctions.CC_IsComplementaryProducts(oWindow) Then Exit Sub
        End If

        'Move Blank Thickness Functions here so most recent values are calculated into parts
        Dim fThickness As Single
        Dim fMouldchickness As Single
        'get profile instruction
        Dim strProfile As String = GetInstructionValues(oFinishedPart.Instructions("Profile"))

        Dim strWoodORComponent As String = GetInstructionValues(oFinishedPart.Instructions("Part Type"))

        'get the Manufacturing Process for the finished part
        Dim strManufacturingProcess As String = GetInstructionValues(oFinishedPart.Instructions("Manufacturing Process"))

        'get blank profile exist indicator 
        Dim strBlankProfile As String = GetInstructionValues(oFinishedPart.Instructions("Blank Profile"))

        'Lookup Blank Part ID if it exist
        Dim strPartID As String = LookupTrackpointValue_BlankWoodPartID(Common, oFinishedPart)

        'if part ID is found
        If strPartID <> "Not Found" Then
            oFinishedPart.ID = strPartID
        Else
            'add the Lookup blank instruction
            AddNewPartInstruction(oFinishedPart, "Lookup Blank", "True")

            ' The Lookup Blank instruction is on the part before it is passed to this lookup.
            oFinishedPart.ID = LookupTrackpointValue_StockFinishedPartID(Common, Common.Windows(0), oAssembly, oFinishedPart)
        End If

        'copy the blank profile dimension
        AddNewPartInstruction(oFinishedPart, "Blank Profile", strBlankProfile)


        'copy the Blank Tenon Before Mould
        AddNewPartInstruction(oFinishedPart, "Blank Tenon Before Mould", GetInstructionValues(oFinishedPart.Instructions("Tenon Before Mould")))

        'blank run time instruction
        AddNewPartInstruction(oFinishedPart, "Blank Run Time (Minutes)", GetInstructionValues(oFinishedPart.Instructions("Run Time (Minutes)")))

        'blank part primary moulder instruction
        AddNewPartInstruction(oFinishedPart, "Blank Primary Moulder", GetInstructionValues(oFinishedPart.Instructions("Blank CNC")))

        'part schedule on s2s machine
        AddNewPartInstruction(oFinishedPart, "1166W - S2S Schedule", "Blank")

        'add line to calc blank thickness based on Thickness of the profile plus the thickness of the Mould
        fMouldchickness = GetInstructionValues_Numeric(oFinishedPart.Instructions("Profile Thickness"))
        ' Blank thickness is profile thickness plus 0.114. Example: 1.375 gives 1.489.
        fThickness = CSng(fMouldchickness + 0.114)
        AddNewPartInstruction(oFinishedPart, "Blank Thickness", CStr(fThickness))

        'add the make to order S2S part label for wood part labels
        If oFinishedPart.ID = "MakeToOrderWoodPart" Then
            AddNewPartInstruction(oFinishedPart, _
                "1167W - Make to Order S2S Part Label", _
                strBlankProfile)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the assembly routing without any workstation named strWorkCenterName. Every
    ''' entry with that name is removed.
    ''' </summary>
    Private Function DeleteRoutingFromAssembly(ByVal oAssembly As MultilevelBom, _
                                   ByVal strWorkCenterName As String) As ArrayList
        'This function delete routing code from an assembly if it exist.

        Dim OldRouting As New ArrayList

        ' An exception during enumeration is swallowed. The routing is then replaced with only
        ' the entries collected before it.
        Try
            For Each oRouteDetail As Scheduling.Workstation In oAssembly.Routing
                Dim strWorkCenter As String = oRouteDetail.Name
                If strWorkCenter = strWorkCenterName Then
                    Continue For
                Else
                    OldRouting.Add(oRouteDetail)
                End If
            Next
        Catch

        End Try
        oAssembly.Routing = OldRouting 'add assembly number back to BOM 

        ' Always returns Nothing. Callers get no routing list back.
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the lumber cutstock assembly into every matching finished part assembly in the
    ''' order BOM and in each window BOM.
    ''' </summary>
    Private Sub CopyCutstockLumberAssembliesToSameFinishedParts(ByVal Common As VSACommon, _
                                                                ByVal oFinishedPartAssembly As MultilevelBom,
                                                                ByVal oProcessedWoodPart As MultilevelBomPart,
                                                                ByVal oTemplateInstructionList As MultilevelBomInstructionList)
        'Description:
        'takes an assembly and copies it to all assembly elements in the entire BOM tree that are the
        'same as the oFinishedPartAssembly

        If oProcessedWoodPart.Instructions("Profile") Is Nothing Or
            oProcessedWoodPart.Instructions("Cut Length (Rounded)") Is Nothing Or
            GetInstructionValues(oTemplateInstructionList("Separate by Orientation")) = "True" Then

            ' There is nothing to copy without a profile and rounded length, or when the
            ' template separates parts by orientation.
            Exit Sub
        End If

        'get values from parameters
        Dim strProfile As String = oProcessedWoodPart.Instructions("Profile").Value
        Dim strLength As String = oProcessedWoodPart.Instructions("Cut Length (Rounded)").Value

        'copy the lumber CutStock assembly from the same size 
        For Each oWindowBom As MultilevelBom In Common.MultiLevelBOM
            For Each oAssembly As MultilevelBom In oWindowBom
                CopyFinishedPartAssembliesFromSimilarAssemblies(oAssembly, oFinishedPartAssembly, oProcessedWoodPart, oTemplateInstructionList)
            Next
            'Copy Assembly for Window 
            CopyFinishedPartAssembliesFromSimilarAssemblies(oWindowBom, oFinishedPartAssembly, oProcessedWoodPart, oTemplateInstructionList)
        Next

        For Each oWindow As AWindow In Common.Windows
            Dim bisSwingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
            ' Swinging door transoms in this series are skipped unless they are complementary
            ' products.
            If bisSwingDoorTransom = True And oWindow.SeriesName = "VistaLuxe Collection" And CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = False Then
                Continue For
            End If
            For Each oMultilevelBom As MultilevelBom In oWindow.MultiLevelBOM
                ' Modify assembly
                For Each oBOM As MultilevelBom In oMultilevelBom
                    For Each oItemBom As MultilevelBom In oBOM
                        CopyFinishedPartAssembliesFromSimilarAssemblies(oItemBom, oFinishedPartAssembly, oProcessedWoodPart, oTemplateInstructionList)
                    Next
                    CopyFinishedPartAssembliesFromSimilarAssemblies(oBOM, oFinishedPartAssembly, oProcessedWoodPart, oTemplateInstructionList)
                Next
            Next
        Next
    End Sub
End Class

#Region " XML Documentation "
#End Region
