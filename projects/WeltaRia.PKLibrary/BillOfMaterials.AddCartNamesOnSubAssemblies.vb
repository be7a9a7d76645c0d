' Tags parts of a window's multilevel bill of materials with "Cart Name" instructions that route
' them to production carts, and does so only for the Forgent and Teutonic series. The routine
' first reads the window's product name, sash finish, model, fixed sash answer and sash split, and
' turns them into flags for film finish, even split and custom call size. When the passed assembly
' is the Unit, it walks the unit, component and child levels and picks a cart from each node's
' name, profile, orientation and size, handing nodes to AddAssembyInstructionToAllSubassemblies. A
' second pass over Common.MultiLevelBOM handles extension jambs, interior casing and mull
' components. The orientation read from glazing bead parts is held in one method-level variable
' shared across the whole walk.
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' oAssembly is walked only when its Name is exactly "Unit". Common supplies the top-level bill
    ''' of materials for the closing pass over jambs, casing and mull components. Cart names are
    ''' written straight onto the instruction objects found in these trees, so the structures passed
    ''' in are changed in place.
    ''' </summary>
    Private Sub AddCartNamesOnSubAssemblies(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, Optional ByVal strValue As String = "")
        ' Exact equality on the series name. Any other series returns before anything is read or
        ' written, so neither the unit walk nor the top-level pass runs.
        If Not (oWindow.SeriesName = "Forgent Series" Or oWindow.SeriesName = "Teutonic Series") Then Exit Sub
        ' The product name is compared both exactly and with Contains further down, and the
        ' difference matters. "Triple Sliding Window" contains "Sliding Window" but is not equal
        ' to it, which sends triple sliders down different branches from plain sliders.
        Dim strCurrentProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim strSashDWColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).DW_Color
        ' Only the interior sash finish is used later. A value of exactly "Film" sets
        ' blnFinishCheck, which pushes MW040 glazing beads to the custom glazing cart.
        Dim strSashFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
        ' The model answer is only tested for the substring "Glastra/Wood". A match moves sash
        ' stops to Frame Assembly and keeps parting stops on their existing cart.
        Dim strEncore As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' Any fixed sash answer other than exactly "None" makes sash stops eligible for Final
        ' Assembly below.
        Dim strFixedSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Fixed Sash")
        Dim strInstallationPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")

        ' Height and width are held as Single and compared with 48 in the Sash Set branches. Both
        ' must be strictly greater, so a 48 x 60 unit is not treated as large while a 49 x 60 unit
        ' is.
        Dim dblHeight As Single = oWindow.Height
        Dim dblWidth As Single = oWindow.Width
        Dim strPanelOrientation As String = ""
        Dim oDim As Dimension = Nothing
        ' The Sash Split dimension may be absent. When it is, or when its answer has no backend
        ' name, blnEvenSplit stays False, so a Double Hung counts as unevenly split and its beads
        ' go to the custom carts.
        oDim = oWindow.Dimensions("Sash Split")
        Dim blnEvenSplit As Boolean = False
        If Not oDim Is Nothing Then
            If Not oDim.CurrentAnswerBackendName Is Nothing Then
                If Not oDim.CurrentAnswerBackendName Is Nothing Then
                    ' Case-sensitive substring match, so any backend name containing "Even" counts
                    ' as an even split.
                    If oDim.CurrentAnswerBackendName.Contains("Even") Then blnEvenSplit = True
                End If
            End If
        End If

        Dim blnFinishCheck As Boolean = False
        ' Case-sensitive exact match. A finish such as "film" or "Film Wrap" leaves the flag
        ' False.
        If strSashFinish = "Film" Then blnFinishCheck = True
        Dim blnCustomSash As Boolean = False
        Dim strMention As String = ""
        ' This checks to insure that any unit with a custom width or height will int the cart name on the sash cladding/glazing bead
        If oAssembly.Name = "Unit" Then
            ' Either call dimension marked "Custom" sets blnCustomSash. Height is only read when
            ' width has not already set the flag, and a missing instruction counts as not custom.
            ' Example: width "Custom" with height "36" gives True.
            If Not oAssembly.Instructions("Call Width") Is Nothing Then
                If oAssembly.Instructions("Call Width").Value = "Custom" Then blnCustomSash = True
            End If
            If Not oAssembly.Instructions("Call Height") Is Nothing Then
                If blnCustomSash = False Then
                    If oAssembly.Instructions("Call Height").Value = "Custom" Then blnCustomSash = True
                End If
            End If

            ' oAssembly's children are units, their children are components, and below those sit
            ' the frame parts or bead assemblies. Every name test is a case-sensitive Contains, so
            ' a name can match more than one test, and within an ElseIf chain the first match
            ' wins.
            For Each mulUnit As CommonLibrary.MultilevelBom In oAssembly
                ' A PDL node at unit level is passed on with its own Cart Name, and its children
                ' are still walked below like those of any other unit.
                If mulUnit.Name.Contains("PDL") Then
                    AddAssembyInstructionToAllSubassemblies(mulUnit, mulUnit.Instructions("Cart Name"))
                End If

                For Each mulComponent As CommonLibrary.MultilevelBom In mulUnit
                    ' A frame component first passes on its own cart name, and then its children
                    ' are sorted by name. The ElseIf order matters: a child whose name contains
                    ' both "PDL" and "Glazing Bead" is handled only as a PDL.
                    If mulComponent.Name.Contains("Frame") Then
                        AddAssembyInstructionToAllSubassemblies(mulComponent, mulComponent.Instructions("Cart Name"))
                        For Each mulResults As CommonLibrary.MultilevelBom In mulComponent
                            If mulResults.Name.Contains("PDL") Then
                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                            ElseIf mulResults.Name.Contains("Interior Stop") Then
                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                            ElseIf mulResults.Name.Contains("Glazing Bead") Then
                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                            ElseIf mulResults.Name.Contains("Sash Stop") Then
                                ' Sash Set products, Glastra/Wood models and products named
                                ' exactly "Sliding Window" send sash stops to Frame Assembly
                                ' whatever the fixed sash answer. Any other product sends them to
                                ' Final Assembly unless Fixed Sash is "None"; a Casement with
                                ' "None" matches no branch and keeps its cart. These branches only
                                ' overwrite an existing Cart Name and never create one.
                                If strFixedSash <> "None" And Not (strCurrentProductName.Contains("Sash Set") Or strEncore.Contains("Glastra/Wood")) And Not (strCurrentProductName = "Sliding Window") Then
                                    'finish stop goes in final assembly
                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then mulResults.Instructions("Cart Name").Value = "Final Assembly"
                                ElseIf strCurrentProductName.Contains("Sash Set") Or strEncore.Contains("Glastra/Wood") Then
                                    'finish stop goes in frame assembly instead of Final Assembly for Encore
                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then mulResults.Instructions("Cart Name").Value = "Frame Assembly"
                                ElseIf strCurrentProductName = "Sliding Window" Then
                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then mulResults.Instructions("Cart Name").Value = "Frame Assembly"
                                End If
                            ElseIf mulResults.Name.Contains("Jamb Insert") Then
                                ' Jamb inserts always go to Frame Assembly, but only when they
                                ' already carry a Cart Name. Unlike the PDL, stop and bead
                                ' branches, they are not passed to
                                ' AddAssembyInstructionToAllSubassemblies.
                                If Not mulResults.Instructions("Cart Name") Is Nothing Then mulResults.Instructions("Cart Name").Value = "Frame Assembly"
                            ElseIf mulResults.Name.Contains("Sill Filler") Then
                                If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                    ' Sill fillers go to Frame Cladding, except on products whose
                                    ' name contains "Triple Sliding Window". Those keep their
                                    ' existing cart unless a Locator Jig child is found below.
                                    If Not strCurrentProductName.Contains("Triple Sliding Window") Then mulResults.Instructions("Cart Name").Value = "Frame Cladding"
                                    ' The filler is passed to
                                    ' AddAssembyInstructionToAllSubassemblies once per child,
                                    ' using its cart name as it stands at that moment. On a triple
                                    ' slider, reaching a child named exactly "Locator Jig"
                                    ' switches the filler to Specials first. A filler with no
                                    ' children is never passed on.
                                    For Each mulResult As CommonLibrary.MultilevelBom In mulResults
                                        If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                            If strCurrentProductName.Contains("Triple Sliding Window") And mulResult.Name = "Locator Jig" Then
                                                mulResults.Instructions("Cart Name").Value = "Specials"
                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                            Else
                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                            End If
                                        End If
                                    Next
                                End If
                            ElseIf mulResults.Name.Contains("Parting Stop") Then
                                ' Parting stops are moved to Frame Cladding on every product
                                ' except a Double Hung Studio Sash Set or a Glastra/Wood model.
                                ' The excluded ones are passed on with their existing cart name.
                                ' Nothing happens when the stop has no Cart Name.
                                If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                    ' case 35408 if not (Triple) Double Hung Studio set
                                    If Not (strCurrentProductName.Contains("Double Hung Studio Sash Set")) AndAlso Not (strEncore.Contains("Glastra/Wood")) Then ' case 35575 Encore
                                        mulResults.Instructions("Cart Name").Value = "Frame Cladding"
                                        ' As with sill fillers, the stop itself is passed on once
                                        ' per child. A parting stop without children therefore
                                        ' gets Frame Cladding but is not passed on.
                                        For Each mulResult As CommonLibrary.MultilevelBom In mulResults
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                        Next
                                    Else
                                        AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                    End If
                                End If
                            End If
                        Next
                    ElseIf mulComponent.Name.Contains("Finishing Strip") Then
                        ' Finishing strips, screen receivers and astragals are passed on with
                        ' their own Cart Name. No cart is chosen for them here.
                        AddAssembyInstructionToAllSubassemblies(mulComponent, mulComponent.Instructions("Cart Name"))
                    ElseIf mulComponent.Name.Contains("Screen Receiver") Then
                        AddAssembyInstructionToAllSubassemblies(mulComponent, mulComponent.Instructions("Cart Name"))
                    ElseIf mulComponent.Name.Contains("Sash") Then
                        'A1.5 Interlocks
                        For Each mulResults As CommonLibrary.MultilevelBom In mulComponent
                            ' Interlocks are the one place in the unit walk where a missing Cart
                            ' Name is created with Instructions.Add rather than skipped, so each
                            ' interlock reached here ends up with a cart. They are not passed to
                            ' AddAssembyInstructionToAllSubassemblies.
                            If mulResults.Name.Contains("Interlock") Then
                                ' Parent Label is read only on sliding windows, and only when the
                                ' instruction exists. "Sliding Window" is an exact match, so triple
                                ' sliders take the Sash Cladding Customs branch.
                                If strCurrentProductName = "Sliding Window" AndAlso Not mulResults.Instructions("Parent Label") Is Nothing AndAlso mulResults.Instructions("Parent Label").Value.Contains("Sash:Keeper") Then
                                    ' if sasn to keeper PDL connetcor subtract instruction
                                    If mulResults.Instructions("Cart Name") Is Nothing Then
                                        ' A sash-to-keeper interlock on a plain sliding window is
                                        ' routed to the Frame Interlock cart.
                                        mulResults.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cart Name", "Frame Interlock"))
                                    Else
                                        mulResults.Instructions("Cart Name").Value = "Frame Interlock"
                                    End If
                                Else
                                    If mulResults.Instructions("Cart Name") Is Nothing Then
                                        ' All other interlocks go to Sash Cladding Customs,
                                        ' including those with no Parent Label. This name is
                                        ' spelled with a space, unlike the hyphenated cart names
                                        ' written for beads.
                                        mulResults.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cart Name", "Sash Cladding Customs"))
                                    Else
                                        mulResults.Instructions("Cart Name").Value = "Sash Cladding Customs"
                                    End If
                                End If
                            End If
                        Next
                    ElseIf mulComponent.Name.Contains("Astragal") Then
                        AddAssembyInstructionToAllSubassemblies(mulComponent, mulComponent.Instructions("Cart Name"))
                    End If

                    ' Teutonic Case 32595
                    If mulComponent.Name.Contains("Mull") Then
                        ' This Mull test sits outside the ElseIf chain above, so a component whose
                        ' name contains both "Frame" and "Mull" gets the frame handling and this
                        ' one as well. For each part of each child, a description containing "Mull
                        ' Post Cladding" appends a Mull Covers cart; otherwise one containing
                        ' "Stop" appends Frame Cut Parts. A child with several matching parts gets
                        ' one appended instruction per part.
                        For Each mulRes As CommonLibrary.MultilevelBom In mulComponent
                            For Each objMulPart As CommonLibrary.MultilevelBomPart In mulRes.Parts
                                If objMulPart.Description.Contains("Mull Post Cladding") Then

                                    mulRes.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cart Name", "Mull Covers"))

                                ElseIf objMulPart.Description.Contains("Stop") Then
                                    mulRes.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cart Name", "Frame Cut Parts"))
                                End If
                            Next
                        Next
                    End If

                    ' This loop runs for every component, whichever branch above matched,
                    ' including frames and sashes. It handles the bead, sash, panel and rail
                    ' assemblies one level down.
                    For Each mul As CommonLibrary.MultilevelBom In mulComponent
                        ' Inside sash or panel assemblies only two kinds of grandchild are passed
                        ' on: glazing beads inside a Cut Parts group, and PDL nodes. Each goes
                        ' with its own Cart Name.
                        If mul.Name.Contains("Sash") Or mul.Name.Contains("Panel") Then  'Case 29309--Rel 1.2.4
                            For Each mulRes As CommonLibrary.MultilevelBom In mul
                                If mulRes.Name.Contains("Cut Parts") Then
                                    For Each mulRes2 As CommonLibrary.MultilevelBom In mulRes
                                        If mulRes2.Name.Contains("Glazing Bead") Then
                                            AddAssembyInstructionToAllSubassemblies(mulRes2, mulRes2.Instructions("Cart Name"))
                                        End If
                                    Next
                                ElseIf mulRes.Name.Contains("PDL") Then
                                    AddAssembyInstructionToAllSubassemblies(mulRes, mulRes.Instructions("Cart Name"))
                                End If
                            Next
                            ' Aluminum 29309 start
                        ElseIf mul.Name.Contains("Glazing Bead") Then
                            ' Each child of a glazing bead assembly carries a Profile or Extruded
                            ' Profile instruction. Together with product name, size and
                            ' orientation, this picks its cart. MW020 and MW040 are the extruded
                            ' keys, and 1124 and 1448 the profile keys.
                            For Each mulResults As CommonLibrary.MultilevelBom In mul
                                For Each mulRes As CommonLibrary.MultilevelBom In mulResults
                                    ' Orientation is gathered before any cart is chosen. For a
                                    ' child whose Profile is 1124, the Orientation of every part
                                    ' of every grandchild is read, and the last one found wins.
                                    ' strPanelOrientation is method-level and never cleared, so a
                                    ' child with no Orientation instruction reuses the value left
                                    ' by an earlier child or component.
                                    If Not mulResults.Instructions("Profile") Is Nothing Then
                                        If mulResults.Instructions("Profile").Value = "1124" Then
                                            For Each mulResults3 As CommonLibrary.MultilevelBomPart In mulRes.Parts
                                                If Not mulResults3.Instructions("Orientation") Is Nothing Then
                                                    strPanelOrientation = mulResults3.Instructions("Orientation").Value
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                                ' The child's own parts are read after its grandchildren's, so an
                                ' Orientation on one of them overrides anything found at the
                                ' grandchild level.
                                For Each mul2 As CommonLibrary.MultilevelBomPart In mulResults.Parts 'catches non-extruded parts
                                    If Not mul2.Instructions("Orientation") Is Nothing Then
                                        strPanelOrientation = mul2.Instructions("Orientation").Value
                                    End If
                                Next

                                'Apply Customs pdl for large sash set parts
                                If strCurrentProductName.Contains("Sash Set") Then
                                    'large sash 
                                    If strCurrentProductName.Contains("Casement/Awning") Then
                                        ' catch casement large sash condition WND-1546
                                        If dblWidth > 48 And dblHeight > 48 Then
                                            ' For a Casement/Awning Sash Set over 48 on both
                                            ' sides, the bead assembly moves to Final Assembly
                                            ' when the child's Extruded Profile is MW040 or MW020.
                                            ' When there is no Extruded Profile, a Profile of 1124
                                            ' qualifies instead. Any other Extruded Profile value
                                            ' disqualifies the child even if its Profile is 1124,
                                            ' and an unqualified large unit is left untouched.
                                            Dim blnTemp As Boolean = False
                                            If Not mulResults.Instructions("Extruded Profile") Is Nothing Then
                                                Dim strType As String = mulResults.Instructions("Extruded Profile").Value
                                                Select Case strType
                                                    Case "MW040" : blnTemp = True
                                                    Case "MW020" : blnTemp = True
                                                End Select
                                            ElseIf Not mulResults.Instructions("Profile") Is Nothing Then
                                                Dim strType As String = mulResults.Instructions("Profile").Value
                                                Select Case strType
                                                    Case "1124" : blnTemp = True
                                                End Select
                                            End If
                                            If blnTemp = True Then
                                                ' The parent bead assembly carries the Final
                                                ' Assembly cart, not the child, and the assembly is
                                                ' passed on with that value.
                                                If Not mul.Instructions("Cart Name") Is Nothing Then mul.Instructions("Cart Name").Value = "Final Assembly"
                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            End If
                                        Else
                                            ' Below the size limit, Casement/Awning Sash Sets send
                                            ' MW020 beads to Sash Cladding-Customs when the panel
                                            ' orientation is Horizontal, and to Sash
                                            ' Glazing-Custom otherwise. Other extruded profiles
                                            ' pass the bead assembly on with its own cart.
                                            If Not mulResults.Instructions("Extruded Profile") Is Nothing Then
                                                If mulResults.Instructions("Extruded Profile").Value = "MW020" Then
                                                    If strPanelOrientation = "Horizontal" Then
                                                        If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                            mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                            ' Each grandchild is expected to carry a Cart Name,
                                                            ' since it is written without a Nothing check. The
                                                            ' child is passed on inside this loop, so it is
                                                            ' passed once per grandchild and not at all when it
                                                            ' has none.
                                                            For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                                mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                            Next
                                                        Else
                                                            ' With no existing Cart Name, the instruction is
                                                            ' created through AddMultiLevelInstruction and then
                                                            ' read back by name for the call that follows.
                                                            mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                        End If
                                                    Else
                                                        If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                            mulResults.Instructions("Cart Name").Value = "Sash Glazing-Custom"
                                                            For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                                mul2.Instructions("Cart Name").Value = "Sash Glazing-Custom"
                                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                            Next
                                                        Else
                                                            mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Custom")
                                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                        End If
                                                    End If
                                                Else
                                                    AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                                End If
                                            ElseIf Not mulResults.Instructions("Profile") Is Nothing AndAlso mulResults.Instructions("Profile").Value = "1124" Then
                                                ' Without an Extruded Profile, a Profile of 1124
                                                ' gives Sash Cladding-Customs. The bead assembly is
                                                ' then passed on with its own cart name, however the
                                                ' child was tagged. A Profile other than 1124, or no
                                                ' Profile at all, leaves both the child and the
                                                ' assembly untouched.
                                                If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                    mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                    For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                        mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                    Next
                                                Else
                                                    mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                    AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                End If
                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            End If
                                        End If
                                    Else
                                        'new sash checks
                                        ' catch large sash conditions    WND-423
                                        If dblHeight > 48 And dblWidth > 48 Then
                                            ' Other Sash Sets use the same large-unit rule as the
                                            ' casement case, but the qualifying Profile value is
                                            ' 1448 instead of 1124.
                                            Dim blnTemp As Boolean = False
                                            If Not mulResults.Instructions("Extruded Profile") Is Nothing Then
                                                Dim strType As String = mulResults.Instructions("Extruded Profile").Value
                                                Select Case strType
                                                    Case "MW040" : blnTemp = True
                                                    Case "MW020" : blnTemp = True
                                                End Select
                                            ElseIf Not mulResults.Instructions("Profile") Is Nothing Then
                                                Dim strType As String = mulResults.Instructions("Profile").Value
                                                Select Case strType
                                                    Case "1448" : blnTemp = True
                                                End Select
                                            End If
                                            If blnTemp = True Then
                                                If Not mul.Instructions("Cart Name") Is Nothing Then mul.Instructions("Cart Name").Value = "Final Assembly"
                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            End If
                                        Else
                                            If Not mulResults.Instructions("Extruded Profile") Is Nothing Then
                                                If mulResults.Instructions("Extruded Profile").Value = "MW020" Then
                                                    ' The orientation mapping here is the reverse of the
                                                    ' casement branch. Horizontal MW020 beads go to Sash
                                                    ' Glazing-Custom, and every other orientation,
                                                    ' including an empty one, goes to Sash
                                                    ' Cladding-Customs.
                                                    If strPanelOrientation = "Horizontal" Then
                                                        If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                            mulResults.Instructions("Cart Name").Value = "Sash Glazing-Custom"
                                                            For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                                mul2.Instructions("Cart Name").Value = "Sash Glazing-Custom"
                                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                            Next
                                                        Else
                                                            mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Custom")
                                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                        End If
                                                    Else
                                                        If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                            mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                            For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                                mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                            Next
                                                        Else
                                                            mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                        End If
                                                    End If
                                                Else
                                                    AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                                End If
                                            ElseIf Not mulResults.Instructions("Profile") Is Nothing Then
                                                ' A Profile other than 1448 leaves the child and the
                                                ' assembly untouched. A child with neither
                                                ' instruction passes the bead assembly on; in the
                                                ' casement branch that same case does nothing.
                                                If mulResults.Instructions("Profile").Value = "1448" Then
                                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                        mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                        For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                            mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                        Next
                                                    Else
                                                        mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                        AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                    End If
                                                End If
                                            Else
                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            End If
                                        End If
                                    End If
                                ElseIf strCurrentProductName.Contains("Direct Set") Then
                                    ' Direct Set products send qualifying beads to Final Assembly:
                                    ' Profile 1124, or Extruded Profile MW020 when there is no
                                    ' Profile instruction. Profile is checked first here, the
                                    ' opposite precedence from the Sash Set branches. The child
                                    ' itself is passed on, not the bead assembly.
                                    If Not mulResults.Instructions("Profile") Is Nothing Then
                                        If mulResults.Instructions("Profile").Value = "1124" Then
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                mulResults.Instructions("Cart Name").Value = "Final Assembly"
                                                For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                    mul2.Instructions("Cart Name").Value = "Final Assembly"
                                                Next
                                            Else
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Final Assembly")
                                            End If
                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                        End If
                                    ElseIf Not mulResults.Instructions("Extruded Profile") Is Nothing Then
                                        If mulResults.Instructions("Extruded Profile").Value = "MW020" Then
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                mulResults.Instructions("Cart Name").Value = "Final Assembly"
                                                For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                    mul2.Instructions("Cart Name").Value = "Final Assembly"
                                                Next
                                            Else
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Final Assembly")
                                            End If
                                            AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                        End If
                                    End If
                                Else
                                    ' For all remaining products, an Extruded Profile of MW020 or
                                    ' MW040 picks the rule first. Profile is consulted only when
                                    ' neither of those matches.
                                    If Not mulResults.Instructions("Extruded Profile") Is Nothing AndAlso mulResults.Instructions("Extruded Profile").Value = "MW020" Then
                                        ' project 9562
                                        If (strPanelOrientation = "Vertical" And strCurrentProductName = "Double Hung") Or (strPanelOrientation = "Horizontal" And (strCurrentProductName = "Casement" Or (strCurrentProductName = "Awnings" And Not strCurrentProductName.Contains("Direct Set")))) Then
                                            'PanelSlider
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                ' Panel slider rule: a Vertical Double Hung, or a
                                                ' Horizontal Casement or Awnings bead, goes to Sash
                                                ' Cladding-Customs when the call size is custom or
                                                ' the split is uneven, and to Sash Cladding-Stock
                                                ' otherwise. Example: a Vertical Double Hung with an
                                                ' "Even" split and stock call sizes gets Stock,
                                                ' while the same unit with no Sash Split dimension
                                                ' gets Customs. Product names are exact matches
                                                ' here.
                                                If blnCustomSash Or ((strCurrentProductName = "Double Hung") And (blnEvenSplit = False)) Then
                                                    mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                Else
                                                    mulResults.Instructions("Cart Name").Value = "Sash Cladding-Stock"
                                                End If

                                                ' The bead assembly is passed on with its own Cart
                                                ' Name, so the assembly's value, not the one just
                                                ' set on the child, is what this call hands on.
                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            Else
                                                If blnCustomSash Or ((strCurrentProductName = "Double Hung") And (blnEvenSplit = False)) Then
                                                    mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                Else
                                                    mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Stock")
                                                End If

                                                AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                            End If
                                            'Project No. 34177
                                        ElseIf (blnCustomSash And (Not strCurrentProductName = "Sliding Window" And Not strCurrentProductName = "Triple Sliding Window")) Or (strCurrentProductName = "Double Hung" And blnEvenSplit = False And Not strCurrentProductName.Contains("Direct Set")) Then
                                            'Panelglazer

                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                ' Panel glazer rule, reached when the slider rule
                                                ' above did not match. A custom size on any product
                                                ' other than a sliding or triple sliding window, or
                                                ' an uneven Double Hung, gives Sash Glazing-Customs.
                                                ' Example: a Horizontal Double Hung with a custom
                                                ' width fails the slider rule, which needs Vertical,
                                                ' and lands here.
                                                mulResults.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                            Else
                                                ' "Sash Glazing-Customs" differs from the "Sash
                                                ' Glazing-Custom" written in the Sash Set branches,
                                                ' and the two are separate strings to anything that
                                                ' matches on the value.
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Customs")
                                            End If
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        ElseIf (strPanelOrientation = "Horizontal" And (strCurrentProductName = "Sliding Window" Or strCurrentProductName = "Triple Sliding Window")) Then
                                            'PanelSlider
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                ' Horizontal beads on sliding and triple sliding
                                                ' windows go to Sash Cladding-Customs regardless of
                                                ' call size. Vertical slider beads fall to the last
                                                ' branch and keep the assembly's cart.
                                                mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                            Else
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                            End If
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        Else
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        End If
                                    ElseIf Not mulResults.Instructions("Extruded Profile") Is Nothing AndAlso mulResults.Instructions("Extruded Profile").Value = "MW040" Then
                                        ' MW040 beads go to Sash Glazing-Customs for either
                                        ' slider, any custom call size, a Film sash finish or an
                                        ' uneven Double Hung. Otherwise the child is left alone
                                        ' and only the assembly is passed on.
                                        If strCurrentProductName = "Sliding Window" Or strCurrentProductName = "Triple Sliding Window" Or blnCustomSash Or blnFinishCheck Or (strCurrentProductName = "Double Hung" And blnEvenSplit = False) Then
                                            'Panelglazer
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                mulResults.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                            Else
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Customs")
                                            End If
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        Else
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        End If
                                    ElseIf Not mulResults.Instructions("Profile") Is Nothing Then
                                        ' With only a Profile instruction deciding, 1448 gives
                                        ' Sash Cladding-Customs for the child and each of its
                                        ' grandchildren.
                                        If mulResults.Instructions("Profile").Value = "1448" Then
                                            'lower rail set
                                            If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                    mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                Next
                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                            Else
                                                mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                            End If
                                        ElseIf mulResults.Instructions("Profile").Value = "1124" Then
                                            ' PanelSlider
                                            If strCurrentProductName.Contains("Casement") Or strCurrentProductName = "Awnings" Then
                                                ' Profile 1124 on any product whose name contains
                                                ' "Casement", or equals "Awnings", goes to Sash
                                                ' Cladding-Customs without looking at orientation.
                                                If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                    mulResults.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                    For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                        mul2.Instructions("Cart Name").Value = "Sash Cladding-Customs"
                                                    Next
                                                Else
                                                    mulResults.AddMultiLevelInstruction("Cart Name", "Sash Cladding-Customs")
                                                    AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                End If
                                                'Project No. 34177
                                            Else
                                                ' Other 1124 products are routed by orientation.
                                                ' Horizontal gives Sash Glazing-Customs on any
                                                ' product, and Vertical does so only on triple
                                                ' sliding or plain sliding windows. Any other
                                                ' combination, including an empty orientation,
                                                ' leaves the child and the assembly untouched.
                                                If strPanelOrientation = "Horizontal" Then
                                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                        mulResults.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                            mul2.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        Next
                                                    Else
                                                        mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Customs")
                                                        AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                    End If
                                                ElseIf strPanelOrientation = "Vertical" And strCurrentProductName.Contains("Triple Sliding") And mulResults.Instructions("Profile").Value = "1124" Then
                                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                        mulResults.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                            mul2.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        Next
                                                    Else
                                                        mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Customs")
                                                        AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                    End If
                                                ElseIf strPanelOrientation = "Vertical" And (strCurrentProductName = "Sliding Window" And mulResults.Instructions("Profile").Value = "1124") Then
                                                    If Not mulResults.Instructions("Cart Name") Is Nothing Then
                                                        mulResults.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        For Each mul2 As CommonLibrary.MultilevelBom In mulResults
                                                            mul2.Instructions("Cart Name").Value = "Sash Glazing-Customs"
                                                        Next
                                                    Else
                                                        mulResults.AddMultiLevelInstruction("Cart Name", "Sash Glazing-Customs")
                                                        AddAssembyInstructionToAllSubassemblies(mulResults, mulResults.Instructions("Cart Name"))
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' A Profile value other than 1448 or 1124 passes the
                                            ' bead assembly on with its own cart. A child whose
                                            ' Extruded Profile is unmatched and that has no
                                            ' Profile gets no action at all.
                                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                                        End If
                                    End If
                                End If
                            Next
                        ElseIf mul.Name.Contains("Rail") Then
                            ' Rail assemblies are passed on with their own cart name, and their
                            ' children are not examined.
                            AddAssembyInstructionToAllSubassemblies(mul, mul.Instructions("Cart Name"))
                        End If
                    Next
                    ' Aluminum 29309 end
                Next
            Next
        End If


        ' This pass runs for every window in the two series, whether or not oAssembly was the
        ' Unit. It works on the top-level nodes of Common.MultiLevelBOM by exact name, except mull
        ' components, which match by substring.
        For Each mulAss As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            If mulAss.Name = "Extension Jambs" Then
                For Each mulResults As CommonLibrary.MultilevelBom In mulAss
                    ' The assembly itself is passed on once per child with the same arguments, so
                    ' an extension jamb or casing assembly without children is never passed on.
                    AddAssembyInstructionToAllSubassemblies(mulAss, mulAss.Instructions("Cart Name"))
                Next
            ElseIf mulAss.Name = "Interior Casing/Accessories" Then
                For Each mulResults As CommonLibrary.MultilevelBom In mulAss
                    AddAssembyInstructionToAllSubassemblies(mulAss, mulAss.Instructions("Cart Name"))
                Next
            ElseIf mulAss.Name.Contains("Mull Components") Then
                ' Each unit under Mull Components whose name contains "Mull" is passed on and then
                ' has its reinforcement and aluminum stiffener children set to Rebar. Because the
                ' test and the work sit inside the child loop, this runs once for every child of
                ' the unit.
                For Each mulCompUnit As CommonLibrary.MultilevelBom In mulAss
                    For Each mulAsm As CommonLibrary.MultilevelBom In mulCompUnit
                        If mulCompUnit.Name.Contains("Mull") Then
                            AddAssembyInstructionToAllSubassemblies(mulCompUnit, mulCompUnit.Instructions("Cart Name"))
                            For Each part As CommonLibrary.MultilevelBom In mulCompUnit
                                If part.Name.Contains("Reinforcement") Then
                                    ' These children are expected to already carry a Cart Name,
                                    ' since its value is set without a Nothing check. Within each
                                    ' pass, Rebar is written after the unit has been passed on.
                                    part.Instructions("Cart Name").Value = "Rebar"
                                End If
                                If part.Name.Contains("Aluminum Stiffener") Then ' Added condition for 32805
                                    part.Instructions("Cart Name").Value = "Rebar"
                                End If
                            Next

                        End If
                    Next
                Next
            End If
        Next
    End Sub

End Class
