' Tags parts in a multilevel bill of materials with picklist instructions that route them to
' cut-parts lists, the shipped-loose list or wood parts lists. The two cut-list methods work the
' same way. They first return early for parts that must not be listed. They then decide from the
' production line, the unit answers and the part's own instructions whether the part ships loose.
' Last, they add either a cut-list or a shipped-loose instruction and fill default Color and Point
' Of View values. The two wood-list methods only copy Part Type into a list instruction. All state
' is held in the part's and the assembly's instruction collections, which these methods add to.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Worksheet add instruction to part methods "

    '*******************************************************************************************************************************************
    Private Sub Add_1150M_CutPartsList(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)
        '*******************************************************************************************************************************************
        '1150M - Cutting Parts List drives
        If oPart.Description.Contains("Steel Mull Reinforcement") Then Return
        ' Glazing splines, like steel mull reinforcement above, return before any instruction is
        ' added, including the Color and Point Of View defaults at the end.
        If oPart.Description.Contains("Glazing Spline") Then Return
        ' Glass shims stay listed except on a direct-set Forgent unit that is not CC_IsForgent1_0
        ' and has a Cut Length of 4 or less. The empty branches do nothing, so those cases fall
        ' through to the rest of the method.
        If oPart.Description.Contains("Glass Shim") Then
            If CSSharedFunctions.CC_IsForgentDirectSet(oWindow) Then
                If CSSharedFunctions.CC_IsForgent1_0(oWindow) Then

                ElseIf oPart.Instructions("Cut Length") Is Nothing OrElse oPart.Instructions("Cut Length").Value Is Nothing Then
                ElseIf CDbl(oPart.Instructions("Cut Length").Value) > 4 Then 'D13475
                Else
                    ' Only reached for a present Cut Length that is not above 4. For example, 3.5
                    ' returns here, while 4.25 or a missing Cut Length keeps the shim.
                    Return
                End If
            End If
        End If
        ' These four exclusions apply only when SeriesName equals "Forgent Series" exactly. Any
        ' other series keeps the part, although fixed sash clips are dropped for every series a
        ' few lines down.
        If oPart.Description.Contains("Wood Cover Receptor") And oWindow.SeriesName = "Forgent Series" Then Return
        If oPart.Description.Contains("Mull Post Cladding") And oWindow.SeriesName = "Forgent Series" Then Return
        If oPart.Description.Contains("Mull Receptor") And oWindow.SeriesName = "Forgent Series" Then Return
        If oPart.Description.Contains("Fixed Sash Clip") And oWindow.SeriesName = "Forgent Series" Then Return
        ' Forgent stop covers and sash stops with a Cut Length of 3.875 or less are dropped. For
        ' example, 3.875 returns, but 3.9 continues. The value goes through CDbl, so it must parse
        ' as a number.
        If (oPart.Description.Contains("Stop Cover") Or oPart.Description.Contains("Sash Stop")) And oWindow.SeriesName = "Forgent Series" Then
            If CDbl(oPart.Instructions("Cut Length").Value) <= 3.875 Then Return
        End If
        ' Forgent sash supports use a threshold of 3 instead: 3 returns, and 3.125 continues.
        If oPart.Description.Contains("Sash Support") And oWindow.SeriesName = "Forgent Series" Then
            If CDbl(oPart.Instructions("Cut Length").Value) <= 3 Then Return
        End If
        'D09766 the following parts do not need to be out on the 1150M list.
        If oPart.Description.Contains("Fixed Sash Clip") Then Return
        ' Ends up True for any part that belongs on the shipped-loose list, not only glass. It is
        ' reset to False further down, before the checks that set it.
        Dim bIsLooseGlass As Boolean
        'D06165 Change for Teutonic Madison All Glass GSR
        Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Dim bIsWeatherPile As Boolean = oPart.Description.Contains("Weatherpile")
        ' Weather pile is dropped only when all three hold: Teutonic series, sliding door and
        ' "Weatherpile" in the description.
        If oWindow.SeriesName = "Teutonic Series" AndAlso bIsSlidingDoor = True AndAlso bIsWeatherPile = True Then  'b22962
            Return
        End If
        ' The Is Nothing test comes first and AndAlso short-circuits, so a part with no Profile
        ' instruction is never dereferenced here. Forgent parts with profile MW116 or MW126 are
        ' not listed.
        If Not oPart.Instructions("Profile") Is Nothing AndAlso _
            oPart.Instructions("Profile").Value = "MW116" AndAlso _
            oWindow.SeriesName = "Forgent Series" Then
            Return
        End If
        If Not oPart.Instructions("Profile") Is Nothing AndAlso _
           oPart.Instructions("Profile").Value = "MW126" AndAlso _
           oWindow.SeriesName = "Forgent Series" Then
            Return
        End If
        ' Curved wood stops on Forgent units are excluded when Radius is above 0. For example, a
        ' Radius of "0" keeps the part and "12.5" drops it. Radius must parse as a number once it
        ' is present.
        If Not oPart.Instructions("Radius") Is Nothing AndAlso _
        CDbl(oPart.Instructions("Radius").Value) > 0 AndAlso _
        Not oPart.Instructions("Part Type") Is Nothing AndAlso _
        oPart.Instructions("Part Type").Value = "Wood Stops" AndAlso _
        oWindow.SeriesName = "Forgent Series" Then
            Return
        End If
        ' Rail fillers are left off this list for every series.
        If Not oPart.Instructions("Part Type") Is Nothing AndAlso _
          oPart.Instructions("Part Type").Value = "Rail Filler" Then Return
        'b22974
        If oPart.Instructions("Cut Length") Is Nothing Then Return

        ' D03530 Added product sequence
        If oAssembly.Instructions("Product Sequence") Is Nothing AndAlso _
           oWindow.MultiLevelBOM.Count > 0 AndAlso _
           oWindow.MultiLevelBOM(0).Name = "Unit" AndAlso _
           oWindow.MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing Then
            ' Adds the root unit's Product Sequence instruction to the assembly only when the
            ' assembly has none and the first BOM entry is named "Unit". The Count check keeps
            ' index 0 from being read on an empty BOM. The Is Nothing test means later parts of
            ' the same assembly don't add it again.
            oAssembly.Instructions.Add(oWindow.MultiLevelBOM(0).Instructions("Product Sequence"))
        End If

        'b13937 Change to Look at Current Part or Stripped down BE Value
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' Stand-alone component glass overrides the Unit Type answer with "Glass Only", which
        ' forces the part onto the shipped-loose list below.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then
            strModel = "Glass Only"
        End If

        Dim oInstruction As TormeVex.MultilevelBomInstruction

        ' Each check below can only set the flag to True, never back to False. The checks are
        ' therefore independent, and their order does not change the result.
        bIsLooseGlass = False
        'b14772
        If strProductionLine = "Loose Mull Kit Component" Then
            bIsLooseGlass = True
        End If
        'b18929  streamlining part shipments for Ship Loose and component
        If strProductionLine = "Ship Loose" Then
            bIsLooseGlass = True
        End If
        ' Sash astragals and "Component Part Kit" units ship loose whatever the production line.
        If oPart.Description.StartsWith("Sash Astragal") Then
            bIsLooseGlass = True
        End If
        If strModel = "Component Part Kit" Then
            bIsLooseGlass = True
        End If
        'b13871 ship mull caps loose
        If oPart.Description.StartsWith("Mullion Cap") _
         And (Not oPart.Instructions("Loose Mullion Cap") Is Nothing) Then
            ' Mullion and drip caps ship loose only when their own Loose instruction is exactly
            ' "Yes". Because of the ElseIf, a description starting with "Mullion Cap" never checks
            ' the drip-cap instruction.
            If oPart.Instructions("Loose Mullion Cap").Value = "Yes" Then
                bIsLooseGlass = True
            End If
        ElseIf oPart.Description.StartsWith("Drip Cap") _
         And (Not oPart.Instructions("Loose Drip Cap") Is Nothing) Then
            If oPart.Instructions("Loose Drip Cap").Value = "Yes" Then
                bIsLooseGlass = True
            End If
        End If
        'D06339 Move Flush Mull Cover and Aluminum Reinforcement Parts to 1074M picklist
        'b20248 expanded AL Reinf condition to cover all types whether Flush mull or field mull
        If oPart.Description.Contains("Mull Cover") _
         Or oPart.Description.Contains("Flush Mull Cover") _
         Or oPart.Description.Contains("Aluminum Reinforcement") Then
            ' Mull covers and aluminum reinforcement ship loose only for field mulls whose
            ' connection type is "Flush Mull" or contains "Impact" or "V707". Any other connection
            ' leaves the flag as it was.
            Dim strMullTypes As String = GetInstructionValues(oAssembly.Instructions("Mull Type"))
            Dim strMullConnTypes As String = GetInstructionValues(oAssembly.Instructions("Mull Connection Type"))
            ' A missing or empty connection type skips the whole check.
            If Not (strMullConnTypes Is Nothing Or strMullConnTypes = "") Then
                If (Not strMullTypes Is Nothing Or strMullTypes = "") Then
                    ' This is an exact string comparison against "FieldMull".
                    If (strMullTypes = "FieldMull") Then
                        If strMullConnTypes = "Flush Mull" Or strMullConnTypes.Contains("Impact") Or strMullConnTypes.Contains("V707") Then 'b26321
                            bIsLooseGlass = True
                            'b10501
                        End If
                    End If
                End If
            End If
        End If
        If strModel = "Glass Only" Then
            bIsLooseGlass = True
        End If
        'b19806
        Dim strPartGroup As String = ""
        ' The Profile value chooses the group label written to the 1150M instruction. Each label
        ' begins with a number, for example "70 - Sash Stops" for MW045.
        Dim strProdType As String = GetInstructionValues(oPart.Instructions("Profile"))
        ' Only one branch of this chain runs. The branches are tested in order: the exact name
        ' "Frame Cut Parts" first, then name substrings. A name holding both "Interior Stop" and
        ' "Sash" therefore takes the Interior Stop branch. Unlisted profiles get "??" where a Case
        ' Else exists; otherwise strPartGroup stays empty.
        If oAssembly.Name = "Frame Cut Parts" Then
            Select Case strProdType
                Case "MW022" : strPartGroup = "10 - Finishing Strip"
                Case "MW020" : strPartGroup = "12 - Glazing Bead Receptor"
                Case "MW040" : strPartGroup = "14 - PVC Glazing Bead"
                Case "MW006" : strPartGroup = "15 - Casement Covers" 'b9751
                Case "4702" : strPartGroup = "18 - CSMT Direct Set Stops"
                Case "4234" : strPartGroup = "20 - CSMT Head Covers"
                Case "4235" : strPartGroup = "25 - CSMT Operator Covers"
                Case "4236" : strPartGroup = "30 - CSMT Side Covers"
                Case "MW011" : strPartGroup = "35 - DH Sill Riser"
                Case "MW010" : strPartGroup = "40 - DH Sill Riser Receptor"
                ' Profile 4419 uses group number 45 for two labels, chosen by whether the
                ' description mentions "Locator Jig".
                Case "4419"
                    If oPart.Description.Contains("Locator Jig") Then
                        strPartGroup = "45 - Locator Jig"
                    Else
                        strPartGroup = "45 - Sill Riser Cover"
                    End If
                Case "MW015" : strPartGroup = "50 - Slope Sill"
                Case "MW123" : strPartGroup = "55 - Head Adapter"
                Case "MW013" : strPartGroup = "60 - Head Adapter Receptor"
                Case "4418" : strPartGroup = "65 - Head Adaptor Cover"
                Case "MW045" : strPartGroup = "70 - Sash Stops"
                Case "4704" : strPartGroup = "75 - DH Direct Set Stops"
                Case "MW029" : strPartGroup = "95 - Fixed Snap In Frame"
                Case "MW127" : strPartGroup = "122 - Screen Post Clip"
                Case "MW071" : strPartGroup = "123 - Screen Post"
                ' For MW073, "Interior" in the description gives group 115; any other description
                ' gives 110 Exterior.
                Case "MW073"
                    If oPart.Description.Contains("Interior") Then
                        strPartGroup = "115 - Pocket Cover - Interior"
                    Else
                        strPartGroup = "110 - Pocket Cover - Exterior"
                    End If
                Case "MW072" : strPartGroup = "120 - Dummy Sash Support"
                Case "MW075" : strPartGroup = "125 - Aluminum Screen Track"
                Case "MW074" : strPartGroup = "130 - Aluminum Roller Rail"
                Case "MW068" : strPartGroup = "135 - Aluminum Sill"
                Case "MW054" : strPartGroup = "140 - 27.5 MM Rebar"
                Case "MW055" : strPartGroup = "145 - 28 MM Rebar"
                Case "MW052" : strPartGroup = "150 - Sash Rebar"
                Case "MW117" : strPartGroup = "155 - Direct Set Shim"
                    'b9751
                Case Else : strPartGroup = "??"
            End Select
            'b18336 added Interior Stop Assembly to restrict the instructions in 1150M Cutting Parts List
        ElseIf oAssembly.Name.Contains("Interior Stop") Then
            'CSMT Stops. Mullion Cap, Interior Stop
            Select Case strProdType
                Case "4234" : strPartGroup = "20 - CSMT Head Covers"
                Case "4235" : strPartGroup = "25 - CSMT Operator Covers"
                Case "4236" : strPartGroup = "30 - CSMT Side Covers"
                Case "MW006" : strPartGroup = "15 - Casement Covers" 'b9751
                ' In interior stop assemblies, both direct-set profiles share one label that has
                ' no leading number.
                Case "4702", "4704" : strPartGroup = "Direct Set Stops"
                    'b9751
                Case Else : strPartGroup = "??"
            End Select
        ElseIf oAssembly.Name.Contains("Finishing Strip") Then
            ' Finishing strip and fixed sash clip assemblies set a label only for the listed
            ' profiles. Any other profile leaves strPartGroup empty rather than "??".
            If strProdType = "MW022" Or strProdType = "MW114" Then
                strPartGroup = "10 - Finishing Strip"
            End If
        ElseIf oAssembly.Name.Contains("Fixed Sash Clip") Then
            If strProdType = "MW029" Then
                strPartGroup = "95 - Fixed Snap In Frame"
            End If
        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then
            Dim oComponent As TormeVex.MultilevelBom
            ' The group is set once for each child named "Sash Cut Parts" or "Panel Cut Parts".
            ' strProdType does not change inside the loop, so several matches give the same value,
            ' and no match leaves it empty.
            For Each oComponent In oAssembly
                If oComponent.Name = "Sash Cut Parts" Or oComponent.Name = "Panel Cut Parts" Then
                    Select Case strProdType
                        Case "MW040" : strPartGroup = "10 - PVC Glazing Bead"
                            'b9753
                        Case "MW044" : strPartGroup = "10 - PVC Glazing Bead" 'b21368


                        Case "MW020" : strPartGroup = "15 - Glazing Bead Receptor"
                        Case "1124" : strPartGroup = "20 - Wood Glazing Bead"
                        Case "1448" : strPartGroup = "25 - Wood Glazing Bead"
                            'b18089 Interlock Receptor "MW030" before Interlock mw12 
                        Case "MW030" : strPartGroup = "30 - DH Interlock Receptor"
                        Case "MW012" : strPartGroup = "35 - DH Interlock"
                        Case "1449" : strPartGroup = "40 - Check Rail Lift"
                            'b9753
                        Case "MW069" 'Active Interlock and Fixed Interlock
                            ' MW069, and MW058 below, split on "Fixed" in the description: 100 for
                            ' fixed interlocks and 105 for every other description.
                            If oPart.Description.Contains("Fixed") Then
                                strPartGroup = "100 - Fixed Interlock"
                            Else
                                strPartGroup = "105 - Active Interlock"
                            End If
                        Case "MW058" 'Active Interlock and Fixed Interlock - these mw058 items have a "mw012" - "dh interlock" part below them
                            If oPart.Description.Contains("Fixed") Then
                                strPartGroup = "100 - Fixed Interlock"
                            Else
                                strPartGroup = "105 - Active Interlock"
                            End If
                            'b13871  b9751 b9753
                        Case Else : strPartGroup = "??"
                    End Select
                End If
            Next
        ElseIf oAssembly.Name.Contains("Glazing Bead") Then
            ' There is no Case Else here, so an unmatched glazing bead profile leaves the group
            ' empty.
            Select Case strProdType
                Case "MW040" : strPartGroup = "10 - PVC Glazing Bead"
                    'b9753
                Case "MW044" : strPartGroup = "10 - PVC Glazing Bead" 'B21368
                    'END OF CHANGE B21368

                Case "MW020" : strPartGroup = "15 - Glazing Bead Receptor"
                Case "1124" : strPartGroup = "20 - Wood Glazing Bead"
                Case "1448" : strPartGroup = "25 - Wood Glazing Bead"
            End Select
        End If  'end of assembly.name = "fram cut parts"  elseif loop 
        'b27083 expanded If statement to include Panel Cut Parts
        If oAssembly.Name = "Sash Cut Parts" Or oAssembly.Name.Contains("Panel") Then
            Select Case strProdType
                Case "MW040" : strPartGroup = "10 - PVC Glazing Bead"
                    'b9753
                Case "MW044" : strPartGroup = "10 - PVC Glazing Bead" 'B21368
                    'END OF CHANGE B21368

                    'b18089  mw030 interlock receptor before mw012 interlock 
                    'b10156
                Case "MW030" : strPartGroup = "30 - DH Interlock Receptor"
                Case "MW012" : strPartGroup = "35 - DH Interlock"
                Case "1449" : strPartGroup = "40 - Check Rail Lift"
                Case "MW069" 'Active Interlock and Fixed Interlock
                    If oPart.Description.Contains("Fixed") Then
                        strPartGroup = "100 - Fixed Interlock"
                    Else
                        strPartGroup = "105 - Active Interlock"
                    End If
                Case "MW058" 'Active Interlock and Fixed Interlock
                    If oPart.Description.Contains("Fixed") Then
                        strPartGroup = "100 - Fixed Interlock"
                    Else
                        strPartGroup = "105 - Active Interlock"
                    End If
                Case Else : strPartGroup = "??"
            End Select
        End If

        ' Astragal assemblies change the label only for MW067; other profiles keep the earlier
        ' value.
        If oAssembly.Name.Contains("Astragal") Then
            If strProdType = "MW067" Then
                strPartGroup = "106 - H-Mullion"
            End If
        End If
        ' Any assembly name containing "Mull" is relabelled here, and unlisted profiles get "???",
        ' replacing whatever an earlier block set.
        If oAssembly.Name.Contains("Mull") Then
            Select Case strProdType
                Case "MW041" : strPartGroup = "80 - Flush Mull Cover"
                Case "MW017" : strPartGroup = "85 - Interior Mull Cover"
                Case "MW008" : strPartGroup = "90 - Interior Mull Cover"
                Case "MW124" : strPartGroup = "100- Exterior Reinforced 1/2"" Mull Cover"
                Case "MW125" : strPartGroup = "110 - Interior Reinforced 1/2"" Mull Cover"
                Case "MW025" : strPartGroup = "170 - 2"" Ext. Impact Mull cover"
                Case "MW119" : strPartGroup = "180 - Impact Reinforcement"
                Case "MW009" : strPartGroup = "190 - CSMT Impact Mull Cover"
                Case "MW005" : strPartGroup = "155 - Narrow Mull Post"
                    'b9532
                Case "MW120" : strPartGroup = "185 - Rebar Spacer"
                Case "MW128" : strPartGroup = "195 - Aluminum Stiffener"
                Case "MW129" : strPartGroup = "200 - Aluminum Stiffener"
                Case "3999" : strPartGroup = "205 - Interior Wood Mull Cover"
                Case "3998" : strPartGroup = "210 - Interior Wood Mull Cover"
                Case Else : strPartGroup = "???"
            End Select
        End If
        ' This runs last, so an exact "Exterior Casing/Accessories" assembly with MW039 always
        ' ends as "40 - Exterior Accessories".
        If oAssembly.Name = "Exterior Casing/Accessories" Then
            If strProdType = "MW039" Then
                strPartGroup = "40 - Exterior Accessories"
            End If
        End If
        'b18875
        'b18929
        If bIsLooseGlass = False Then
            ' A part that is not loose gets two instructions: the 1150M list with the group label,
            ' which may be empty or question marks, and the 1287M cart list with the production
            ' line.
            oInstruction = New TormeVex.MultilevelBomInstruction("1150M - Cut Parts List", strPartGroup)
            oPart.Instructions.Add(oInstruction)
            oInstruction = New TormeVex.MultilevelBomInstruction("1287M - Cut Parts Cart List", strProductionLine)
            oPart.Instructions.Add(oInstruction)
        ElseIf oWindow.SeriesName <> "Teutonic Series" Then
            'b22962
            oInstruction = New TormeVex.MultilevelBomInstruction("1074M - Shipped Loose Cut Parts List", "Ship Loose")
            ' Loose parts go to 1074M with "Ship Loose" except on Teutonic units, where a loose
            ' part gets neither list instruction from this method.
            oPart.Instructions.Add(oInstruction)
        End If
        'b11990 list cutting parts list instruction like direct sets, inter stops, head, jamb and sill extensions
        'in the cutting parts list so that the drill instructions are tied to the right item
        'b14969
        If oPart.Instructions("Color") Is Nothing Then
            ' Defaults are added only when missing, so a Color set elsewhere or by an earlier call
            ' is kept. Otherwise the part falls back to "N/A".
            Dim oInstruction2 As New TormeVex.MultilevelBomInstruction("Color", "N/A")
            oPart.Instructions.Add(oInstruction2)
        End If
        If oPart.Instructions("Point Of View") Is Nothing Then
            ' Point Of View defaults to "Exterior" and switches to "Interior" when the description
            ' contains that word. For example, "Interior Mull Cover" gets Interior.
            Dim oInstruction3 As New TormeVex.MultilevelBomInstruction("Point Of View", "Exterior")
            If oPart.Description.Contains("Interior") Then
                oInstruction3.Value = "Interior"
            End If
            oPart.Instructions.Add(oInstruction3)
        End If
    End Sub

    '***************************************************************************************************************************************
    Private Sub Add_1069M_WoodSpreadMullPartsList(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)
        '***************************************************************************************************************************************
        If Not oPart.Instructions("Part Type") Is Nothing Then
            ' Adds the 1069M instruction carrying the part's Part Type value. A part without Part
            ' Type gets nothing, and oWindow and oAssembly are not read.
            Dim oInstruction As New TormeVex.MultilevelBomInstruction("1069M - Wood Spread Mull Parts List", oPart.Instructions("Part Type").Value)
            oPart.Instructions.Add(oInstruction)
        End If

    End Sub
    '*******************************************************************************************************************************************
    Private Sub Add_1026M_CutPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)
        '*******************************************************************************************************************************************
        '1026M - Cutting Parts List drives
        If oPart.Description.Contains("Steel Mull Reinforcement") Then Return
        ' Like the 1150M method, this drops steel mull reinforcement and rail fillers. It has no
        ' Forgent or Teutonic filters and does not require a Cut Length.
        If Not oPart.Instructions("Part Type") Is Nothing AndAlso _
                   oPart.Instructions("Part Type").Value = "Rail Filler" Then Return
        ' D03530 Added product sequence
        If oAssembly.Instructions("Product Sequence") Is Nothing AndAlso _
           oWindow.MultiLevelBOM.Count > 0 AndAlso _
           oWindow.MultiLevelBOM(0).Name = "Unit" AndAlso _
           oWindow.MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing Then
            ' Same Product Sequence step as in the 1150M method: it is added to the assembly once,
            ' and only from a root entry named "Unit".
            oAssembly.Instructions.Add(oWindow.MultiLevelBOM(0).Instructions("Product Sequence"))

        End If
        Dim bIsLooseGlass As Boolean
        Dim strSeriesName As String
        Dim strSashFrameFlag As String = ""

        ' Only Windquest combo and fixed units get a snubber flag. ProductType.ToString yields the
        ' enum member name, so a frame snubber on a fixed unit gets "WindquestFixed Frame
        ' Snubbers".
        If oWindow.SeriesName = "Windquest Series" And (oWindow.ProductType = WeltaRia.ProductTypes.WindquestSingleHungCasementCombo Or oWindow.ProductType = WeltaRia.ProductTypes.WindquestFixed) Then
            strSeriesName = oWindow.ProductType.ToString
            If oPart.Description.Contains("Snubber Frame") Then
                strSashFrameFlag = strSeriesName & " Frame Snubbers"    'B22081 Only items in BE with string " Frame Snubbers" will be picked off by the picklist filter
            ElseIf oPart.Description.Contains("Snubber Sash") Then
                strSashFrameFlag = strSeriesName & " Sash Snubbers"
            End If
        End If

        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")


        ' strProductionLine is passed ByVal. Rerouting a frame expander on a double-hung studio
        ' replacement to "Hung Line" therefore changes only this call's 1026M value, not the
        ' caller's variable.
        If strModel = "Replacement : 3 1/4"" Frame" And oPart.Description.Contains("Frame Expander") Then
            If CSSharedFunctions.CC_IsDoubleHungStudio(oWindow) Then
                strProductionLine = "Hung Line"
            End If
        End If

        'b14172
        'b13937 change to look at stripped down BE Value
        Dim strModel2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' strModel2 holds the Unit Type answer that drives the loose checks. strModel holds the
        ' Model answer and is used only in the frame expander test above.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then
            strModel2 = "Glass Only"
        End If

        ' These loose checks match the 1150M method, except that the field-mull cover rule is not
        ' applied here.
        bIsLooseGlass = False
        If strProductionLine = "Loose Mull Kit Component" Then
            bIsLooseGlass = True
        End If
        If strProductionLine = "Ship Loose" Then  'b18875
            bIsLooseGlass = True
        End If

        If oPart.Description.StartsWith("Sash Astragal") Then
            bIsLooseGlass = True
        End If
        If strModel2 = "Component Part Kit" Then
            bIsLooseGlass = True
        End If

        If oPart.Description.StartsWith("Mullion Cap") _
         And (Not oPart.Instructions("Loose Mullion Cap") Is Nothing) Then
            If oPart.Instructions("Loose Mullion Cap").Value = "Yes" Then
                bIsLooseGlass = True
            End If
        ElseIf oPart.Description.StartsWith("Drip Cap") _
         And (Not oPart.Instructions("Loose Drip Cap") Is Nothing) Then
            If oPart.Instructions("Loose Drip Cap").Value = "Yes" Then
                bIsLooseGlass = True
            End If
        End If
        If strModel2 = "Glass Only" Then
            bIsLooseGlass = True
        End If

        ' There are three outcomes. A part that is not loose and has no snubber flag gets the
        ' production line. A part that is not loose but has a flag gets the flag text instead. A
        ' loose part goes to 1074M even if a flag was set, for every series.
        If bIsLooseGlass = False And strSashFrameFlag = "" Then
            'b9757
            Dim oInstruction As New TormeVex.MultilevelBomInstruction("1026M - Cut Parts List", strProductionLine)
            oPart.Instructions.Add(oInstruction)
        ElseIf bIsLooseGlass = False And strSashFrameFlag <> "" Then
            Dim oInstruction3 As New TormeVex.MultilevelBomInstruction("1026M - Cut Parts List", strSashFrameFlag)
            oPart.Instructions.Add(oInstruction3)

        Else  'B13871 ship mull caps loose
            Dim oInstruction As New TormeVex.MultilevelBomInstruction("1074M - Shipped Loose Cut Parts List", "Ship Loose")
            oPart.Instructions.Add(oInstruction)
            'end of b13871 (item #32)
            'b9535
            If oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
                ' A loose part gets Cut Length (Rounded), taken from the raw Cut Length value,
                ' when it has none yet. A part with no Cut Length gets neither.
                If Not oPart.Instructions("Cut Length") Is Nothing Then
                    AddNewPartInstruction(oPart, "Cut Length (Rounded)", oPart.Instructions("Cut Length").Value)
                End If
            End If
        End If
        'b9533
        If oPart.Instructions("Color") Is Nothing Then
            ' Same defaults as in the 1150M method. Because they are added only when missing, a
            ' part passed through both methods keeps the first values set.
            Dim oInstruction2 As New TormeVex.MultilevelBomInstruction("Color", "N/A")
            oPart.Instructions.Add(oInstruction2)
        End If
        If oPart.Instructions("Point Of View") Is Nothing Then
            Dim oInstruction3 As New TormeVex.MultilevelBomInstruction("Point Of View", "Exterior")
            If oPart.Description.Contains("Interior") Then
                oInstruction3.Value = "Interior"
            End If
            oPart.Instructions.Add(oInstruction3)
        End If

    End Sub
    '***************************************************************************************************************************************
    Private Sub Add_1073M_WoodRailFillerPartsList(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)
        '***************************************************************************************************************************************
        If Not oPart.Instructions("Part Type") Is Nothing Then
            ' Adds the 1073M instruction carrying Part Type. A part without Part Type gets
            ' nothing.
            Dim oInstruction As New TormeVex.MultilevelBomInstruction("1073M - Wood Rail Filler Parts List", oPart.Instructions("Part Type").Value)
            oPart.Instructions.Add(oInstruction)
        End If

    End Sub
#End Region
End Class
