Imports TormeVex
Imports WeltaRia
Imports WeltaRia.VSALibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Assembly Level Instruction Methods"

    ''' <summary>
    ''' Adds the 1295M Casement Line schedule to the assembly. When jambs are applied, it also marks
    ''' the Frame assembly with Extension Jambs.
    ''' </summary>
    Private Sub Add_1295M_CasementSubAssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        '-----------------------------------------------------------------
        'PURPOSE  Add Casement Sub Assembly Schedule to Multilevel Bom 
        '         1. Casement Sub Assembly BOM
        '         1a. Applied Instructions
        '         2. Casement Sub Assembly BOM

        'COMPANIES	:  All

        'HISTORY	: 1.0    YYY##    10/15/2024    Created

        'Changes:   20250129          PWOS-360 - Remove Crank Out / Area calculation from this method.

        '-----------------------------------------------------------------
        Dim oMultilevelBomInstruction As MultilevelBomInstruction

        Dim sJambsApplied As String
        Dim sUnitType As String
        Dim sFrameType As String

        ' Turn Off Schedule if Unit Type = Component Part Kit
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        ' A Component Part Kit returns before anything is added, so it gets neither the schedule
        ' nor the applied jambs instruction.
        If sUnitType = "Component Part Kit" Then
            Return
        End If

        'Primary BOM
        oMultilevelBomInstruction = New MultilevelBomInstruction("1295M - Casement Sub Assembly Schedule", "Casement Line")
        oAssembly.Instructions.Add(oMultilevelBomInstruction)

        'Check to see if Jambs are applied on this unit.  If so, do they want to remove casement handle mortise?
        sJambsApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
        sFrameType = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)

        ' The jambs answer is read from the window's parent wrapping, not from the window itself.
        ' Only an exact "Yes" applies.
        If sJambsApplied = "Yes" Then
            Dim oAppliedJambInstruction As MultilevelBomInstruction
            oAppliedJambInstruction = New MultilevelBomInstruction("Applied Jambs", "")

            oAppliedJambInstruction.Value = "Extension Jambs"

            ' The instruction is attached only when this assembly is named Frame. For any other
            ' assembly it is built and then dropped.
            If oAssembly.Name = "Frame" Then
                oAssembly.Instructions.Add(oAppliedJambInstruction)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the 1051M cut destination, Parts Group, Rebar Length, and handle or lock details to one
    ''' sash part. Several part and product combinations return early with nothing added.
    ''' </summary>
    Private Sub Add_1051M_HungSashFabbingPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        '-----------------------------------------------------------------
        'PURPOSE : Add instruction to identify where part should cut 
        '          for Hung Sash Fabricating Parts List


        'PREREQUISITES:  Applied Commands

        'Changes: 20200804                      EKS-531 Vinyl Hung window lock workflow adjustments


        'HISTORY	:
        ' 1.0       06/12/2019         Created
        '-----------------------------------------------------------------
        Dim oRebarLengthMlbInstruction1 As MultilevelBomInstruction
        Dim oRebarLengthMlbInstruction2 As MultilevelBomInstruction
        Dim oParentMlb As MultilevelBom
        Dim sPartOrientation As String
        Dim sPartType As String
        Dim sProductSequence As String
        Dim sParentAssemblyValue As String
        Dim sWindowType As String

        'GET UNIT TYPE BACKEND ANSWER 
        sWindowType = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sTopSashHandle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Sash Handle", True, "")

        'CHECK PART ORIENTATION
        sPartOrientation = ""
        If oPart.Instructions.Item("Part Orientation") IsNot Nothing Then sPartOrientation = oPart.Instructions.Item("Part Orientation").Value

        ' The Latitude skip applies only when both the orientation and the product name match.
        ' Other series fall through and continue. A missing orientation is "" and matches neither
        ' case.
        Select Case sPartOrientation
            Case "Horizontal"
                Select Case sWindowType
                    Case "Double Slider", "Single Slider", "Triple Sliders", "Picture Sliders", "Triple Sliders-Replacement : 3 1/4"" Frame", "Double Slider-Replacement : 3 1/4"" Frame"
                        'no instruction
                        If oWindow.SeriesName.ToString = "Latitude Series" Then
                            Return
                        End If
                End Select
            Case "Vertical"
                Select Case sWindowType
                    Case "Double Hung", "Single Hung", "Double Hung Bay", "Double Hung-Replacement : 3 1/4"" Frame"
                        'no instruction
                        If oWindow.SeriesName.ToString = "Latitude Series" Then
                            Return
                        End If
                End Select
        End Select

        'CHECK PART TYPE 
        sPartType = ""
        If oPart.Instructions.Item("Part Type") IsNot Nothing Then sPartType = oPart.Instructions.Item("Part Type").Value

        ' The answer must be exactly "Yes". A blank or missing Top Sash Handle answer counts as no
        ' handle, and the keeper rail gets nothing.
        If (sPartType = "Top Keeper Rail" Or sPartType = "Top Keeper Handle Rail") And Not sTopSashHandle = "Yes" Then
            'no instruction
            Return
        End If

        If sWindowType = "Single Hung" And sPartType = "Rail" Then
            'no instruction
            Return
        End If

        'windquest doesn't use central meeting stile so all stiles will get rebar size instruction
        If sWindowType = "Single Slider" And sPartType = "Stile" And Not oWindow.SeriesName = "Windquest Series" Then
            'no instruction
            Return
        End If

        'GET PRODUCT SEQUENCE VALUE
        'PARENT ASSEMBLY VALUE
        If oWindow.MultiLevelBOM.Count = 0 Then Return

        ' The product sequence is read from the first entry of the window's bill of materials.
        ' Without that entry, or without its Product Sequence, the part gets no instructions at
        ' all.
        oParentMlb = oWindow.MultiLevelBOM.Item(0)
        If oParentMlb.Instructions.Item("Product Sequence") Is Nothing Then Return
        sProductSequence = oParentMlb.Instructions.Item("Product Sequence").Value

        'PRODUCT SEQUENCE VALUE
        'CREATE MLB INSTRUCTION
        oRebarLengthMlbInstruction1 = New MultilevelBomInstruction("1051M - Hung Sash Fabbing Parts List", sProductSequence)
        ' When the assembly carries a Cart Name, it replaces the product sequence as this
        ' instruction's value. Otherwise the product sequence stays as the value.
        If oAssembly.Instructions.Item("Cart Name") IsNot Nothing Then
            oRebarLengthMlbInstruction1.Value = oAssembly.Instructions.Item("Cart Name").Value
        End If
        oPart.Instructions.Add(oRebarLengthMlbInstruction1)

        'CREATE PARTS GROUP INSTRUCTION 
        oRebarLengthMlbInstruction2 = New MultilevelBomInstruction("Parts Group", "")

        ' Parts Group and Rebar Length are added only when the part has Part Type Sort. Without it
        ' the group value stays "", so none of the handle or lock branches below apply either.
        If oPart.Instructions.Item("Part Type Sort") IsNot Nothing Then

            sParentAssemblyValue = oPart.Instructions.Item("Part Type Sort").Value
            ' Sort values not listed here leave the group value "", but the Parts Group
            ' instruction is still added.
            Select Case sParentAssemblyValue
                Case "Keeper Rail"
                    'remove space
                    oRebarLengthMlbInstruction2.Value = "Keeper Rails"
                ' A top rail on an assembly whose name contains "Top" is grouped as Top Rails.
                ' That group gets handle details only when Top Sash Handle is "Yes". Any other top
                ' rail falls into Rails, which gets no handle or lock details.
                Case "Top Rail"
                    'Add instruction for rebar to popup window so it will cut on window. Will direct to Sash Fab List
                    If oAssembly.Name.Contains("Top") Then
                        oRebarLengthMlbInstruction2.Value = "Top Rails"
                    Else
                        oRebarLengthMlbInstruction2.Value = "Rails"
                    End If
                Case "Bottom Rail"
                    oRebarLengthMlbInstruction2.Value = "Rails"
                Case "Stile"
                    'remove space
                    oRebarLengthMlbInstruction2.Value = "Stiles"
                Case "Lock Rail"
                    'remove space
                    oRebarLengthMlbInstruction2.Value = "Lock Rails"
                Case "Handle Rail"
                    'remove space
                    oRebarLengthMlbInstruction2.Value = "Handle Rails"

                Case "Keeper Stile"
                    oRebarLengthMlbInstruction2.Value = "Keeper Stiles"
                Case "Lock Stile"
                    oRebarLengthMlbInstruction2.Value = "Lock Stiles"
                Case "Handle Stile"
                    oRebarLengthMlbInstruction2.Value = "Handle Stiles"
            End Select


            oPart.Instructions.Add(oRebarLengthMlbInstruction2)

            ' ADD "REBAR LENGTH" INSTRUCTION.  THIS WILL BE COPIED TO THE POPUP WINDOW REBAR PART

            Dim sRebarLength As String = ""
            ' Latitude Series parts skip the search, but the Rebar Length instruction is still
            ' added with a blank value. The search takes the first Rebar part in this assembly
            ' whose Rebar Location equals the part's Part Type Sort and which has a fractional cut
            ' length.
            If oWindow.SeriesName.ToString <> "Latitude Series" Then
                For Each oDownstreamPart As MultilevelBomPart In oAssembly.Parts
                    If oDownstreamPart.Instructions.Item("Part Type") IsNot Nothing Then
                        If oDownstreamPart.Instructions.Item("Part Type").Value = "Rebar" Then
                            'add rebar location instruction if is top/bottom rail or left right stile
                            If oDownstreamPart.Instructions.Item("Rebar Location") IsNot Nothing Then
                                If oDownstreamPart.Instructions.Item("Rebar Location").Value = sParentAssemblyValue Then
                                    If oDownstreamPart.Instructions.Item("Cut Length (Fractional Inches)") IsNot Nothing Then
                                        sRebarLength = oDownstreamPart.Instructions.Item("Cut Length (Fractional Inches)").Value
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            oRebarLengthMlbInstruction1 = New MultilevelBomInstruction("Rebar Length", sRebarLength)
            oPart.Instructions.Add(oRebarLengthMlbInstruction1)

        End If

        ' Handle location, its fractional form and the handle quantity come from the assembly.
        ' Each one is added only if the assembly has it.
        If oRebarLengthMlbInstruction2.Value = "Handle Rails" Or oRebarLengthMlbInstruction2.Value = "Handle Stiles" Then
            'add handle side instruction
            If (oAssembly.Instructions.Item("Handle Location") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Location"))
            If (oAssembly.Instructions.Item("Handle Location (Fractional Inches)") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Location (Fractional Inches)"))
            'add handle Quantity instruction
            If (oAssembly.Instructions.Item("Handle Quantity") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Quantity"))
        ElseIf oRebarLengthMlbInstruction2.Value = "Top Rails" Then
            If sTopSashHandle = "Yes" Then
                'add handle side instruction
                If (oAssembly.Instructions.Item("Handle Location") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Location"))
                If (oAssembly.Instructions.Item("Handle Location (Fractional Inches)") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Location (Fractional Inches)"))
                'add handle Quantity instruction
                If (oAssembly.Instructions.Item("Handle Quantity") IsNot Nothing) Then oPart.Instructions.Add(oAssembly.Instructions.Item("Handle Quantity"))
            End If
        ElseIf oRebarLengthMlbInstruction2.Value = "Lock Rails" Or oRebarLengthMlbInstruction2.Value = "Keeper Rails" Or oRebarLengthMlbInstruction2.Value = "Keeper Stiles" Or oRebarLengthMlbInstruction2.Value = "Lock Stiles" Then

            'add lock instructions - frame lock_quantity =1 for each lock
            'if lock quantity = 1 then add lock location instruction
            Dim sLockQuantity As String = "0"
            ' Lock quantity stays "0" when the assembly has none. In that case the lock is not
            ' added to the part and the Windquest centering below never applies.
            If (oAssembly.Instructions.Item("Lock Quantity") IsNot Nothing) Then
                oPart.Instructions.Add(oAssembly.Instructions.Item("Lock Quantity"))
                sLockQuantity = oAssembly.Instructions.Item("Lock Quantity").Value
            End If

            'For windquest center locks will always be centered
            If (oRebarLengthMlbInstruction2.Value = "Lock Rails" Or oRebarLengthMlbInstruction2.Value = "Lock Stiles") Then
                ' A Windquest lock rail or lock stile with exactly one lock gets its lock centered at half the
                ' numeric Cut Length, for example 30.5 gives 15.25. No Lock Location is added when
                ' Cut Length is missing or not numeric.
                If oWindow.SeriesName = "Windquest Series" And sLockQuantity = "1" Then
                    Dim sngLockLocation As Single = 0
                    oRebarLengthMlbInstruction1 = New MultilevelBomInstruction("Lock Location", "")
                    If oPart.Instructions.Item("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length").Value) Then
                        sngLockLocation = CType(oPart.Instructions.Item("Cut Length").Value, Double) / 2
                        Me.AddNewPartInstruction(oPart, "Lock Location", sngLockLocation)
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds the 1277M schedule named after the window product to the assembly. The rebar lengths
    ''' are also attached to each part whose type matches.
    ''' </summary>
    Private Sub Add_1277M_SashFabbingSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        '-----------------------------------------------------------------
        'PURPOSE  Add Rebar length to Sash Fabbing Schedule

        'COMPANIES	:  All

        'HISTORY	: 1.0    06/20/2019    Created
        'CHANGES 1.1    10/07/2024    Updated to include Cart Name tags
        '-----------------------------------------------------------------
        Dim oMultilevelBomInstruction As MultilevelBomInstruction
        Dim sWindowType As String
        Dim oMlb As MultilevelBom
        Dim sHinging As String
        Dim sFrameType As String
        Dim sPartOrientation As String

        ' GET WINDOW TYPE
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        sFrameType = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        sHinging = GetInstructionValues(oAssembly.Instructions.Item("Hinging"))

        ' A window without bill of materials entries gets no sash fabbing schedule.
        If oWindow.MultiLevelBOM.Count = 0 Then Return
        oMlb = oWindow.MultiLevelBOM.Item(0)

        sWindowType = ""
        sPartOrientation = ""

        ' Product names are compared exactly. A name not listed leaves the schedule value "", and
        ' the instruction is still added.
        Select Case sProductName
            Case "Double Hung"
                sWindowType = "Double Hung"
            Case "Sliding Window"
                sWindowType = "Sliding Window"
            Case "Casement"
                sWindowType = "Casement"
            Case "Awnings"
                sWindowType = "Awning"
            Case "Triple Sliding Window"
                sWindowType = "Triple Slding Window"
        End Select

        oMultilevelBomInstruction = New MultilevelBomInstruction("1277M - Sash Fabbing Schedule", sWindowType)


        oAssembly.Instructions.Add(oMultilevelBomInstruction)

        ' look for rebar length and add to resource to get length set - used so we can direct to sash fabbing schedule

        Dim sRebarLength As String

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            Dim sPartTypeSort As String = If(oPart.Instructions.Item("Part Type Sort") Is Nothing, "", oPart.Instructions.Item("Part Type Sort").Value)
            If sPartTypeSort.Contains("Lock Rail") Or sPartTypeSort.Contains("Keeper Rail") Or sPartTypeSort.Contains("Lock Stile") Or sPartTypeSort.Contains("Keeper Stile") Then
                sRebarLength = ""
                ' The rebar length is searched in grandchild assemblies named with "Rebar" under
                ' subassemblies named with "Sash Cut Parts". The same instruction is then added to
                ' both the part and the assembly.
                For Each oSubassembly As MultilevelBom In oAssembly
                    If oSubassembly.Name.Contains("Sash Cut Parts") Then
                        For Each oGrandchildAssy As MultilevelBom In oSubassembly
                            If oGrandchildAssy.Name.Contains("Rebar") Then
                                For Each oGreatGrandChild As MultilevelBomPart In oGrandchildAssy.Parts
                                    If oGreatGrandChild.Description.Contains("Rebar") Then
                                        If oGreatGrandChild.Instructions.Item("Part Type") IsNot Nothing Then
                                            If oGreatGrandChild.Instructions.Item("Part Type").Value.Contains("Rebar") Then
                                                If oGreatGrandChild.Instructions.Item("Rebar Location") IsNot Nothing Then
                                                    If oGreatGrandChild.Instructions.Item("Rebar Location").Value = sPartTypeSort Then
                                                        If oGreatGrandChild.Instructions.Item("Cut Length (Fractional Inches)") IsNot Nothing Then
                                                            sRebarLength = oGreatGrandChild.Instructions.Item("Cut Length (Fractional Inches)").Value
                                                            ' Exit For leaves only the innermost loop. A later
                                                            ' match found under another rebar assembly replaces
                                                            ' the value found earlier.
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                oMultilevelBomInstruction = New MultilevelBomInstruction("Rebar Length", sRebarLength)
                oPart.Instructions.Add(oMultilevelBomInstruction)
                oAssembly.Instructions.Add(oMultilevelBomInstruction)
            End If
        Next
    End Sub
#End Region

#Region " Part Level Instruction Methods"

    ''' <summary>
    ''' Adds the custom glazing bead cut destination and the rounded cut lengths to a part.
    ''' </summary>
    Private Sub Add_1032M_CustomGlazingBeadPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        '-----------------------------------------------------------------
        'PURPOSE : Add instruction to identify where part should cut 
        '          for Custom Glazing Bead Parts List


        'PREREQUISITES:  Applied Commands

        'HISTORY	: 1.0    09/24/2018
        '-----------------------------------------------------------------
        Dim oMultilevelBomInstruction As MultilevelBomInstruction


        'CREATE PART CUT LIST INSTRUCTION
        oMultilevelBomInstruction = New MultilevelBomInstruction("1032M - Custom Glazing Bead Parts List", "")
        oMultilevelBomInstruction.Value = Me.GetPartCutListDestinationValue(oWindow, oAssembly, "Glazing Bead Parts List")

        'if value is blank add space for commbination with 1821
        If oMultilevelBomInstruction.Value = "" Then
            oMultilevelBomInstruction.Value = ""
        End If

        If oPart.Description.Contains("Bead") Then
            ' Either Frame Only answer sends bead parts to Shipping, overriding the destination
            ' looked up above. Replacement Item is checked before Unit Type.
            If oAssembly.Instructions.Item("Replacement Item") IsNot Nothing AndAlso oAssembly.Instructions.Item("Replacement Item").Value = "Frame Only" Then
                oMultilevelBomInstruction.Value = "Shipping"
            ElseIf oAssembly.Instructions.Item("Unit Type") IsNot Nothing AndAlso oAssembly.Instructions.Item("Unit Type").Value = "Frame Only" Then
                oMultilevelBomInstruction.Value = "Shipping"
            End If
        End If

        oPart.Instructions.Add(oMultilevelBomInstruction)

        'ROUND CUT LENGTH VALUE
        'CREATE CUT LENGTH (ROUNDED) AND (FRACTIONAL INCHES) INSTRUCTIONS 
        Dim sngCutLength As Single = 0
        Dim sCutLengthDisplayText As String
        ' Rounded instructions are added at most once per part. They are skipped when the part
        ' already has Cut Length (Rounded), or when Cut Length is missing or not numeric.
        If oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing AndAlso oPart.Instructions.Item("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length").Value) AndAlso oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then

            If oWindow.SeriesName.ToString = "Latitude Series" Then
                ' Latitude rounds up to the next 1/16 inch and other series round down. For
                ' example 24.30 is 388.8 sixteenths, which rounds up to 24.3125 and down to 24.25.
                sngCutLength = GeneralMath.Round(CType(oPart.Instructions.Item("Cut Length").Value, Single), 0.0625F, GeneralMath.RoundDirection.Up)
            Else
                sngCutLength = GeneralMath.Round(CType(oPart.Instructions.Item("Cut Length").Value, Single), 0.0625F, GeneralMath.RoundDirection.Down)
            End If

            'add rounded value as an instruction 
            oMultilevelBomInstruction = New MultilevelBomInstruction("Cut Length (Rounded)", sngCutLength)
            oPart.Instructions.Add(oMultilevelBomInstruction)

            'add fractional value as an instruction
            sCutLengthDisplayText = GeneralMath.ConvertDecimalToFraction(sngCutLength, 0.0625F, GeneralMath.RoundDirection.Down)
            oMultilevelBomInstruction = New MultilevelBomInstruction("Cut Length (Rounded) (Fractional Inches)", sCutLengthDisplayText)
            oPart.Instructions.Add(oMultilevelBomInstruction)

        End If
    End Sub

    ''' <summary>
    ''' Adds the standard glazing bead cut destination and rounded cut lengths. For Forgent and
    ''' Teutonic Series it also adds the call size.
    ''' </summary>
    Private Sub Add_1033M_StandardGlazingBeadPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        '-----------------------------------------------------------------
        'PURPOSE : Add instruction to identify where part should cut 
        '          for Standard Glazing Bead Parts List

        'PREREQUISITES:  Applied Commands

        'Changes:  20210108  DC-161 Additional Shipping & Receiving Tags For BIG Doors

        'HISTORY	: 1.0    09/24/2018
        '-----------------------------------------------------------------
        Dim oMultilevelBomInstruction As MultilevelBomInstruction

        'CREATE PART CUT LIST INSTRUCTION 
        oMultilevelBomInstruction = New MultilevelBomInstruction("1033M - Standard Glazing Bead Parts List", "")
        oMultilevelBomInstruction.Value = Me.GetPartCutListDestinationValue(oWindow, oAssembly, "Glazing Bead Parts List")
        oPart.Instructions.Add(oMultilevelBomInstruction)

        'ROUND CUT LENGTH VALUE
        'CREATE CUT LENGTH (ROUNDED) AND (FRACTIONAL INCHES) INSTRUCTIONS 
        Dim sngCutLength As Single = 0
        Dim sCutLengthDisplayText As String
        ' This return also skips the Call Size step below. A part whose Cut Length is missing or
        ' not numeric keeps only its cut list destination, even in the Forgent or Teutonic series.
        If oPart.Instructions.Item("Cut Length") Is Nothing OrElse Not IsNumeric(oPart.Instructions.Item("Cut Length").Value) Then Return

        If oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
            If oWindow.SeriesName.ToString = "Latitude Series" Then
                sngCutLength = GeneralMath.Round(CType(oPart.Instructions.Item("Cut Length").Value, Single), 0.0625F, GeneralMath.RoundDirection.Up)
            Else
                sngCutLength = GeneralMath.Round(CType(oPart.Instructions.Item("Cut Length").Value, Single), 0.0625F, GeneralMath.RoundDirection.Down)
            End If

            'add rounded value as an instruction 
            oMultilevelBomInstruction = New MultilevelBomInstruction("Cut Length (Rounded)", sngCutLength)
            oPart.Instructions.Add(oMultilevelBomInstruction)

            'add fractional value as an instruction
            sCutLengthDisplayText = GeneralMath.ConvertDecimalToFraction(sngCutLength, 0.0625F, GeneralMath.RoundDirection.Down)
            oMultilevelBomInstruction = New MultilevelBomInstruction("Cut Length (Rounded) (Fractional Inches)", sCutLengthDisplayText)
            oPart.Instructions.Add(oMultilevelBomInstruction)
        End If

        If oWindow.SeriesName = "Forgent Series" Or oWindow.SeriesName = "Teutonic Series" Then
            'create call size text momlb/moassembly to add as bead part list instruction
            'add call size instruction
            If oWindow.MultiLevelBOM IsNot Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 Then

                ' The call size comes from the first bill of materials entry of the window. A
                ' missing Call Size there is passed to GetInstructionValues as it is.
                Dim sCallSize As String = GetInstructionValues(oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Size"))

                oMultilevelBomInstruction = New MultilevelBomInstruction("Call Size", sCallSize)
                oPart.Instructions.Add(oMultilevelBomInstruction)
            Else
                If oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Width") IsNot Nothing AndAlso oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Height") IsNot Nothing Then
                    oMultilevelBomInstruction = New MultilevelBomInstruction("Call Size", "")
                    If oPart.Instructions.Item("Part Orientation") IsNot Nothing Then
                        Select Case oPart.Instructions.Item("Part Orientation").Value
                            Case "Horizontal"
                                If oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Width") IsNot Nothing Then oMultilevelBomInstruction.Value = oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Width").Value
                            Case "Vertical"
                                If oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Height") IsNot Nothing Then oMultilevelBomInstruction.Value = oWindow.MultiLevelBOM.Item(0).Instructions.Item("Call Height").Value
                        End Select
                        oPart.Instructions.Add(oMultilevelBomInstruction)
                    End If
                End If
            End If
        End If
    End Sub


#End Region
End Class
