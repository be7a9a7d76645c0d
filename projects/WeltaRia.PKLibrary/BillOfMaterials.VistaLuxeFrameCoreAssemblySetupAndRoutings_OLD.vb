' For each window except complementary products, this builds a "Core" sub-assembly inside every
' "Frame" assembly it finds in that window's multilevel BOM groups. The core holds copies of the
' frame's vinyl-extrusion sub-frame parts, and the originals are marked for removal. The core then
' receives routing codes, lead times, rough-opening and core-size values, a welder choice, saw,
' welding, fabbing and move-label instructions, a cart name, a product sequence and a shipping
' volume. The two helpers at the end write the per-part saw instructions and the assembly welding
' schedule. Several steps read back instructions written earlier, so the order of calls inside the
' core block matters.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports ZALDETIA.DataServices
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataObjectServices
Imports ZALDETIA.UserLibrary
Imports ZALDETIA.ProgramInterfaces


Partial Public Class BillOfMaterials
    Inherits WeltaRia.PKLibrary.GeneratedScript_BillOfMaterials

#Region "Vista Luxe--OLD Multiple units"
    ''' <summary>
    ''' Common is late-bound, which needs Option Strict Off, and must expose a Windows collection
    ''' whose items have MultiLevelBOM, VisualIndicator and ParentWrapping members.
    ''' </summary>
    Private Sub VistaLuxeFrameCoreAssemblySetupAndRoutings_OLD(ByVal Common As Object)

        'Note that Vista Luxe Core part descriptions are different from true 4900
        Dim riRemovePart As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' When Windows is empty the upper bound is -1, so the loop body never runs.
        Dim iLastAttachable As Integer = Common.Windows.Count - 1
        For i As Integer = 0 To iLastAttachable
            'Make sure we aren't including one of our additional complementary things
            If CC_IsComplementaryProducts(Common.Windows(i)) Then Continue For

            'Revisons----------------------------------------------------------------
            Dim sMyProduct As String = CustomString("ReturnWindowProductName", Nothing, Common.Windows(i))
            ' A geometric window later forces the "2 Point" welder, whatever its size.
            Dim bIsComplex As Boolean = CC_IsGeometric(Common.Windows(i))

#Region "Vista Luxe"
            'Check if in an assembly and their are other parts in the assembly with different descriptions
            For Each oSG As MultilevelBom In Common.Windows(i).MultiLevelBOM
                ' If a group has several "Frame" children, this ends up holding the last one,
                ' while oCorePartList collects qualifying parts from all of them.
                Dim oNewAsmbly As MultilevelBom = Nothing
                Dim oCorePartList As New MultilevelBomPartList
                For Each oAsgTrace As MultilevelBom In oSG
                    If oAsgTrace.Name = "Frame" Then
                        'If we have more then just the core.  Do something, otherwise, no need to assemble core
                        oNewAsmbly = oAsgTrace

                        ' A part qualifies only when Part Class is "Vinyl Extrusion" and Part Type
                        ' is "Sub Frame".
                        For Each oPart As MultilevelBomPart In oAsgTrace.Parts
                            If GetInstructionValues(oPart.Instructions("Part Class")) = "Vinyl Extrusion" AndAlso _
                            GetInstructionValues(oPart.Instructions("Part Type")) = "Sub Frame" Then
                                oCorePartList.Add(oPart)
                            End If
                        Next

                    End If
                Next
                'add a core assembly sub
                If (Not oNewAsmbly Is Nothing And oCorePartList.Count > 0) Then
                    ' A core is built only when a Frame was found and it held at least one
                    ' qualifying part.
                    Dim oCoreAssembly As New MultilevelBom("Core", 1.0F)
                    oCoreAssembly.Description = "Core"
                    AddNewAssembyInstruction(oCoreAssembly, _
                                             "Assembly Description", _
                                             Common.windows(i).VisualIndicator & " Core")
                    'add a remove assembly instruction to the core parts in the curtainwall assembly
                    For Each oPart As MultilevelBomPart In oCorePartList

                        ' The copy goes into the core, and the original stays in the Frame
                        ' assembly carrying the remove instruction.
                        Dim oPartCopy As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)  'CopyPart

                        oCoreAssembly.Parts.Add(oPartCopy)

                        oPart.Instructions.Add(riRemovePart)
                    Next

                    ' Box Size is copied from the Frame assembly, which is also read later for the
                    ' volume and product sequence.
                    AddNewAssembyInstruction(oCoreAssembly, _
                                           "Box Size", _
                                           GetInstructionValues(oNewAsmbly.Instructions("Box Size")))
                    ' The core is nested under the Frame assembly that oNewAsmbly holds.
                    oNewAsmbly.Add(oCoreAssembly)

                    ' ArrayList is a reference type, so appending to _RouteCode adds to the core's
                    ' own routing list.
                    Dim _RouteCode As ArrayList = oCoreAssembly.Routing
                    BOM_AddRouteCodes(_RouteCode, "Manawa VistaLuxe", 103, 0, 0)
                    AddNewAssembyInstruction(oCoreAssembly, "Leadtime Manawa VistaLuxe", 7)
                    'set this to unit for vista luxe units
                    Dim sParams(1) As Object
                    sParams(0) = Common.Windows(i)
                    sParams(1) = "Unit"
                    ' The window and the literal "Unit" are passed, and the returned production
                    ' line name drives the Select below.
                    Dim sProdLine As String = Me.LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", sParams)
                    ' Every core gets the Manawa route. A Bradedor route and lead time are added
                    ' only for these production lines; any other result adds neither.
                    Select Case sProdLine
                        Case "VistaLuxe Door Assembly"
                            BOM_AddRouteCodes(_RouteCode, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                            AddNewAssembyInstruction(oCoreAssembly, "Leadtime Bradedor VistaLuxe Door Assembly", 2)
                        Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                            BOM_AddRouteCodes(_RouteCode, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                            AddNewAssembyInstruction(oCoreAssembly, "Leadtime Bradedor VistaLuxe Window Assembly", 2)
                    End Select
                    AddIsSubUnitIncludedAssemblyInstruction(Common.Windows(i), oCoreAssembly)

                    '*****************************
                    'For Low and Jamb Components, instead of giving them a part type of low or jamb, give them the part type of head/sill or jamb, as appropriate for frame profile.
                    For Each oPart As MultilevelBomPart In oCoreAssembly.Parts
                        ' Parts without a Part Type instruction are skipped. Orientations other
                        ' than Head, Sill, LeftSide and RightSide keep their existing type.
                        If Not oPart.Instructions("Part Type") Is Nothing Then
                            Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
                            Select Case sPartOrientation
                                Case Is = "Head", "Sill"
                                    oPart.Instructions("Part Type").Value = "Head/Sill"
                                Case Is = "LeftSide", "RightSide"
                                    oPart.Instructions("Part Type").Value = "Jamb"
                                Case Else
                            End Select
                        End If
                    Next
                    '*****************************

                    Dim sProfile As String = ""
                    'add the saw instructions here as this is the collapsed unit
                    For Each oPart As MultilevelBomPart In oCoreAssembly.Parts
                        'add saw parts list instruction
                        zAdd_1135M_VistaLuxeSawPartsListInstruction(Common.Windows(i), oCoreAssembly, oPart)
                        ' When no rounded cut length exists, the raw Cut Length text is copied in
                        ' unchanged.
                        If oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
                            Dim sCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))
                            AddNewPartInstruction(oPart, "Cut Length (Rounded)", sCutLength)
                        End If
                        ' After the loop, sProfile holds the profile of the last part, and that
                        ' value becomes the assembly's Profile instruction.
                        sProfile = GetInstructionValues(oPart.Instructions("Profile"))
                    Next

                    LookupIMValue_PartList(Common, oCoreAssembly.Parts, "Length")


                    ' These are the two rounding steps applied in turn: 1/64 first, then 0.001.
                    Dim ROFraction As Single = (1 / 64)
                    Dim RORounded As Single = 0.001
                    Dim ROHeight As Single = 0
                    Dim ROWidth As Single = 0
                    For Each oPart As MultilevelBomPart In oCoreAssembly.Parts
                        ' Each dimension takes the cut length of the last matching part rather
                        ' than a sum. Side parts set the height and head or sill parts set the
                        ' width.
                        If GetInstructionValues(oPart.Instructions("Part Orientation")) = "LeftSide" Or GetInstructionValues(oPart.Instructions("Part Orientation")) = "RightSide" Then
                            ROHeight = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
                        ElseIf GetInstructionValues(oPart.Instructions("Part Orientation")) = "Head" Or GetInstructionValues(oPart.Instructions("Part Orientation")) = "Sill" Then
                            ROWidth = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
                        End If
                    Next
                    ' Example, if Round snaps up to a multiple of its step: a width of 35.51 plus
                    ' 0.25 gives 35.76. Rounding up to 1/64 gives 2289/64 = 35.765625, and
                    ' rounding up to 0.001 gives 35.766.
                    Dim ROWidthTotal As Single = ROWidth + 0.25
                    ROWidthTotal = Round(ROWidthTotal, ROFraction, RoundingDirections.Up) 'Lookup value for each specific frame should be in window help
                    'The lookup of the specific framing shop tolerance was removed; it is unused.
                    ROWidthTotal = Round(ROWidthTotal, RORounded, RoundingDirections.Up)
                    AddNewAssembyInstruction(oCoreAssembly, "Manawa Rough Opening Width", ROWidthTotal)

                    Dim ROHeightTotal As Single = ROHeight + 0.25
                    ROHeightTotal = Round(ROHeightTotal, ROFraction, RoundingDirections.Up) 'Lookup value for each specific frame should be in window help
                    ROHeightTotal = Round(ROHeightTotal, RORounded, RoundingDirections.Up)
                    AddNewAssembyInstruction(oCoreAssembly, "Manawa Rough Opening Height", ROHeightTotal)

                    ' Adding in Core Size for Specific Output 
                    ' FOR 2411 - MANAWA GRID CORRECTION 
                    Dim TempCoreWidth As Single = ROWidth - 0.25
                    ' The core size is the cut length minus 0.25, converted to a fraction rounded
                    ' down to 1/64, with an inch mark, Chr(34), appended.
                    Dim sCoreWidth As String = GeneralMath.ConvertDecimalToFraction(TempCoreWidth, (1 / 64), GeneralMath.RoundDirection.RoundDown) & Chr(34)
                    ' Any leading space returned by the conversion is stripped so the size string
                    ' starts with a digit.
                    If sCoreWidth.StartsWith(" ") Then
                        sCoreWidth = sCoreWidth.Remove(0, 1)
                    End If

                    Dim TempCoreHeight As Single = ROHeight - 0.25
                    Dim sCoreHeight As String = GeneralMath.ConvertDecimalToFraction(TempCoreHeight, (1 / 64), GeneralMath.RoundDirection.RoundDown) & Chr(34)
                    If sCoreHeight.StartsWith(" ") Then
                        sCoreHeight = sCoreHeight.Remove(0, 1)
                    End If

                    ' Width comes first, then height, joined by " X ".
                    Dim sCoreSizeX As String = sCoreWidth & " X " & sCoreHeight


                    AddNewAssembyInstruction(oCoreAssembly, "Core Size", sCoreSizeX)
                    'Determine if the window has any of the options that make it too big for the regular casement welder.
                    Dim sWelderName As String = "Casement Welder"
                    Dim sWeldingHintRoom As String = "W3"
                    ' The size test uses the rounded rough-opening totals. For example, a width
                    ' total of 100.25 selects the "2 Point" welder and hint room even on a simple
                    ' window.
                    If ROWidthTotal > 100 Or ROHeightTotal > 100 Or bIsComplex = True Then
                        sWelderName = "2 Point"
                        sWeldingHintRoom = "2 Point"
                    End If
                    ' Welder Name and Profile must be added before the welding-schedule helper
                    ' runs, because that helper reads both back from the assembly.
                    AddNewAssembyInstruction(oCoreAssembly, "Welder Name", sWelderName)
                    AddNewAssembyInstruction(oCoreAssembly, "Profile", sProfile)
                    zAdd_1136M_VistaLuxeWeldingScheduleInstruction(Common.windows(i), oCoreAssembly)

                    ' The hint room chosen above is passed through to the move-label instruction.
                    zAdd_1155M_VistaLuxeMoveLabelInstruction(Common.windows(i), oCoreAssembly, sWeldingHintRoom)

                    For Each oPart As MultilevelBomPart In oCoreAssembly.Parts
                        ' This runs for every part before the loop below reads the "1137M -
                        ' VistaLuxe Fabbing Parts List" instruction.
                        zAdd_1137M_VistaLuxeFabbingPartsListInstruction(Common.Windows(i), oCoreAssembly, oPart)
                    Next
                    Dim sFrameCart As String = "No Leg Removal"

                    'add descriptions to the parts in the assembly with the assembly instructions-----------------
                    Dim sProdSeq As String
                    Dim sFabbingPartsList As String = ""
                    For Each oPart As MultilevelBomPart In oCoreAssembly.Parts

                        sFabbingPartsList = GetInstructionValues(oPart.Instructions("1137M - VistaLuxe Fabbing Parts List"))
                        ' Once any part's fabbing list mentions "Remove Jamb Leg", the cart stays
                        ' "Leg Removal Required" for the whole core.
                        If sFabbingPartsList.Contains("Remove Jamb Leg") Then sFrameCart = "Leg Removal Required"
                        Select Case oPart.Description
                            Case "Sub Frame Head", "Sub Frame Sill", "Sub Frame Left Side", "Sub Frame Right Side"
                                ' The instruction goes on the top-level group oSG, not the core.
                                ' It is named after the part description and its value is that
                                ' part's fabbing list.
                                AddNewAssembyInstruction(oSG, oPart.Description, sFabbingPartsList)
                        End Select

                        ' Quantity is set to 1 before CalculatePartValue runs for each part.
                        AddNewPartInstruction(oPart, "Quantity", 1)
                        oPart.Value = CalculatePartValue(oPart)
                    Next
                    AddNewAssembyInstruction(oCoreAssembly, "Cart Name", sFrameCart)

                    '----------------------------------------------------------------------------------------
                    sProdSeq = GetInstructionValues(oNewAsmbly.Instructions("Product Sequence"))
                    ' The core inherits the Frame assembly's Product Sequence unchanged.
                    AddNewAssembyInstruction(oCoreAssembly, "Product Sequence", sProdSeq)


                    'volume calculation here
                    Dim dBoxSIzeWidth As Single = GetInstructionValues_Numeric(oNewAsmbly.Instructions("Box Size Width"))
                    Dim dBosSizeHeihgt As Single = GetInstructionValues_Numeric(oNewAsmbly.Instructions("Box Size Height"))


                    ' The answers are always read from the first window's ParentWrapping,
                    ' whichever window i is being processed.
                    Dim sJambBase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
                    Dim ill As Single = CommonConstants.Frac2Num(sJambBase)
                    ' Because the depth is overwritten with 4 here, the Jamb Base answer does not
                    ' change the volume.
                    ill = 4 'change depth to 4 inches

                    Dim lPjambWC As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Nailing Fin", True)

                    ' A nailing fin answer of "Yes" adds one to both box dimensions before the
                    ' volume is taken.
                    If lPjambWC = "Yes" Then
                        dBoxSIzeWidth = dBoxSIzeWidth + 1
                        dBosSizeHeihgt = dBosSizeHeihgt + 1
                    End If

                    ' Dividing by 12 turns inch sizes into feet. Example: a 36 x 48 box with a fin
                    ' becomes 37 x 49, and 37/12 x 49/12 x 4/12 gives about 4.197 cubic feet.
                    dBoxSIzeWidth = dBoxSIzeWidth / 12
                    dBosSizeHeihgt = dBosSizeHeihgt / 12
                    ill = ill / 12
                    'volume
                    Dim dBXvol As Single = dBoxSIzeWidth * dBosSizeHeihgt * ill
                    AddNewAssembyInstruction(oCoreAssembly, "Volume", dBXvol)

                End If

                'Revision End-----------------------------------------------------------------------------
            Next
#End Region

        Next

    End Sub

#End Region

#Region "Saw Instructions"

    ''' <summary>
    ''' Adds three instructions to one part: a saw parts list made from the Profile and Part Type
    ''' values joined by a space, an EDI saw file name, and a saw process code of "??". For example,
    ''' Part Type "Jamb" gives the file "JAMB.SAW".
    ''' </summary>
    Private Sub zAdd_1135M_VistaLuxeSawPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        'Helps to describe what is coming out of the saw for each part

        Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
        Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

        Dim sValue As String = sProfile & " " & sPartType
        Dim riSawPartList As New MultilevelBomInstruction("1135M - VistaLuxe Saw Parts List", sValue)
        oPart.Instructions.Add(riSawPartList)

        Dim sSAWFile As String = sPartType.ToUpper & ".SAW"
        ' The slash in "Head/Sill", which the orientation remap produces, is replaced by the fixed
        ' name "HS.SAW".
        If sPartType = "Head/Sill" Then sSAWFile = "HS.SAW"
        Dim riSawFileName As New MultilevelBomInstruction("EDI Saw File Name", sSAWFile)
        oPart.Instructions.Add(riSawFileName)

        Dim riSawProcessCode As New MultilevelBomInstruction("Saw Process Code", "??")
        oPart.Instructions.Add(riSawProcessCode)

    End Sub

#End Region

#Region "Welding Instructions"

    ''' <summary>
    ''' Joins the assembly's Profile and Welder Name instructions with a hyphen into the welding
    ''' schedule value, then adds a welder process code of "??". Both values must already be on the
    ''' assembly when this is called.
    ''' </summary>
    Private Sub zAdd_1136M_VistaLuxeWeldingScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'Helps to define the Welding instructions at the assembly level (like the casing tape application for EuroBuild)
        Dim sWelderName As String = GetInstructionValues(oAssembly.Instructions("Welder Name"))
        Dim sProfile As String = GetInstructionValues(oAssembly.Instructions("Profile"))

        Dim riWeldingSchedule As New MultilevelBomInstruction("1136M - VistaLuxe Welding Schedule", sProfile & "-" & sWelderName)
        oAssembly.Instructions.Add(riWeldingSchedule)

        Dim riWeldingProcessCode As New MultilevelBomInstruction("Welder Process Code", "??")
        oAssembly.Instructions.Add(riWeldingProcessCode)

    End Sub


#End Region

End Class
