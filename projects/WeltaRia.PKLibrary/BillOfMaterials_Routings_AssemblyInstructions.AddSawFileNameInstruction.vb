' Adds shop-floor instructions to a window's multilevel bill of materials: a saw file name on
' frame and sash cut parts, a saw load length in decimal and fractional inches on a single part,
' and cart names that route assemblies, their children and matching glass to work stations. Each
' routine reads the window's series, product name and Sash Split answer, plus instructions already
' on the BOM such as Part Type, Saw/Welder Code, Glass Location, Glass Label and Profile, and adds
' new MultilevelBomInstruction entries from them. A "prevent pocket" flag, worked out from the
' sash split and the product, chooses between one shared sash name and lock/keeper-specific names
' in both the saw file and the generic cart name routines. The Teutonic_Forgent routine is a
' separate rule set that walks frame, sash and panel assemblies down to their children, and in the
' frame case their grandchildren. It assigns cart names by assembly name, part description, bead
' profile, custom size and glass film.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Instruction Sub-Routines"

#Region "Write DM, PO, SAW, & Comments instructions into Assembly(Multilevel BOM) instructions"
    ''' <summary>
    ''' Sets an "EDI Saw File Name" instruction on each qualifying cut part of a Frame or Sash
    ''' assembly. The file name comes from the part's Saw/Welder Code, its Part Type, the assembly
    ''' name and, for lock/keeper rails, the prevent-pocket flag and the assembly's Glass Location.
    ''' </summary>
    Private Sub AddSawFileNameInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim lcInteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True)
        Dim lcInteriorFinsih As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")
        Dim lcPartType As String = ""
        Dim lcProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", oWindow)

        ' Starts True and is cleared only for a Windquest Series Double Hung, or when Sash Split
        ' is answered with a value that is neither "Even" nor contains "1/3 - 1/3" and the product
        ' is not Single Hung, Single Slider or Picture Sliders. A missing or unanswered Sash Split
        ' leaves it True.
        Dim lbPreventPocket As Boolean = True
        Dim lcSashSplit As String
        If oWindow.SeriesName.ToString = "Windquest Series" And lcProductName = "Double Hung" Then
            lbPreventPocket = False
        ElseIf oWindow.Dimensions("Sash Split") IsNot Nothing Then
            If oWindow.Dimensions("Sash Split").CurrentAnswer IsNot Nothing Then
                lcSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                If Not (lcSashSplit = "Even" Or lcSashSplit.Contains("1/3 - 1/3") Or
                        lcProductName = "Single Hung" Or lcProductName = "Single Slider" Or lcProductName = "Picture Sliders") Then
                    'Also, look to the BOM file for the Unit and Prevent Pocket Condition
                    Dim lcCondition As String = Retrieve_BOM_Condition_Value(oWindow.BOMConditionsDataTable, oWindow.ModelQuestion.CurrentAnswerBackendName, oWindow.Dimensions("Quantity").CurrentAnswer.ToString,
                                                                                "nd", "Prevent Pocket")
                    lbPreventPocket = False
                End If
            End If
        End If

        'Loop thru Parts in the Sash Assembly to add SAW Name to each cut part (Glazing Beads, Exterior PDLs and Exterior PDLs).
        If oAssembly.Name = "Frame" Or oAssembly.Name.Contains("Sash") Then
            For Each lopart As MultilevelBomPart In oAssembly.Parts

                ' A part needs both saw instructions to qualify, although only the Saw/Welder Code
                ' value is read below.
                If lopart.Instructions("Saw/Welder Code") IsNot Nothing AndAlso
                        lopart.Instructions("Saw/Welder Color Code") IsNot Nothing Then
                    Dim lcSawInstruction As String = ""
                    Dim lcSawCode As String = lopart.Instructions("Saw/Welder Code").Value

                    ' lcPartType is declared outside the loop, so a part without a Part Type
                    ' instruction keeps the previous part's value, or "" for the first part.
                    If lopart.Instructions("Part Type") IsNot Nothing Then
                        lcPartType = lopart.Instructions("Part Type").Value
                        'Change Head/Sill to HS
                        If lcPartType = "Head/Sill" Then
                            lcPartType = "HS"
                        End If
                    End If

                    'Change "Latch Rail" to "Sash"
                    Dim lcAssemblyName As String = oAssembly.Name 'Name of SAW should not have "Latch Rail", it should be "Sash", ex: ST.SAW|LT.SAW|SB.SAW|SASH.SAW 
                    ' Any sash assembly name, for example "Sash - Top", collapses to "Sash", so
                    ' code B on a pocketless sash yields "SASH.SAW".
                    If oAssembly.Name.Contains("Sash") Then
                        lcAssemblyName = "Sash"
                    End If

                    ' Only codes C, O, A and B produce a file name; any other code leaves
                    ' lcSawInstruction empty and no instruction is added.
                    Select Case lcSawCode
                        ' On the frame, a Head/Sill part gives "HS.SAW" and a Jamb gives
                        ' "JAMB.SAW". On any sash assembly the result is replaced by "SASH.SAW"
                        ' whatever the part type.
                        Case "C", "O" 'Add SAW File name to Sash Bead AND Exterior PDLs
                            lcSawInstruction += lcPartType.ToUpper + ".SAW"
                            If oAssembly.Name.Contains("Sash") Then
                                lcSawInstruction = "SASH.SAW"
                            End If
                        ' Code A is only named on the frame; a sash part with code A gets nothing.
                        Case "A" ' Add SAW file name to Interior PDL (Light Bead)
                            If oAssembly.Name = "Frame" Then
                                lcSawInstruction += lcPartType.ToUpper + ".SAW"
                            End If

                        Case "B" 'Add SAW Name to Lock and Keeper Rails
                            If oAssembly.Name.Contains("Sash") Then
                                ' With prevent pocket the rail uses the sash name. Otherwise a
                                ' Glass Location containing "Lock" gives "L.SAW" and any other
                                ' value gives "K.SAW". If the assembly has no Glass Location
                                ' instruction, the prefix stays "" and the name is just ".SAW".
                                If lbPreventPocket Then
                                    lcSawInstruction += lcAssemblyName.ToUpper + ".SAW"
                                Else
                                    Dim lcGlassLocation As String = ""
                                    If oAssembly.Instructions("Glass Location") IsNot Nothing Then
                                        If oAssembly.Instructions("Glass Location").Value.Contains("Lock") Then
                                            lcGlassLocation = "L"
                                        Else
                                            lcGlassLocation = "K"
                                        End If
                                    End If
                                    lcSawInstruction += lcGlassLocation.ToUpper + ".SAW"
                                End If
                            End If
                    End Select

                    If lcSawInstruction <> "" Then
                        Dim loInstruction As New MultilevelBomInstruction("EDI Saw File Name", lcSawInstruction)
                        lopart.Instructions.Add(loInstruction)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds "Saw Load Length" and its fractional-inch twin to one part, but only when the part has
    ''' a numeric Cut Length. The load length defaults to the cut length, and Latitude Series sills,
    ''' jambs and heads replace it with a value built from the window size.
    ''' </summary>
    Private Sub AddSawLoadLengthInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        Dim lcProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", oWindow)
        'Add Saw Load Length Instruction
        If oPart.Instructions("Cut Length") IsNot Nothing _
            AndAlso IsNumeric(oPart.Instructions("Cut Length").Value) Then
            Dim loSawLoadLength As MultilevelBomInstruction
            Dim loSawLoadLength_FractionalInches As MultilevelBomInstruction
            Dim lnWindowWidth As Single
            Dim lnWindowHeight As Single

            ' Width and height are padded by half an inch before the per-part offsets, so every
            ' override below is measured from size + 0.5.
            lnWindowWidth = oWindow.Width + 0.5
            lnWindowHeight = oWindow.Height + 0.5

            Dim lnSawLoadLength As Single = CSng(oPart.Instructions("Cut Length").Value)
            Dim lcSawLoadLength_FractionalInches As String
            Dim lcPartType As String = ""
            If oPart.Instructions("Part Type") IsNot Nothing Then
                lcPartType = oPart.Instructions("Part Type").Value
            End If

            'Add 2 3/4" to the Length for  Latitude Series Single Hung Unit Sills
            Select Case lcPartType
                ' Sill override: for a Single Hung, a 36" width gives 36.5 + 2.75 = 39.25. For a
                ' Double Hung, a 30" width gives 30.5 + 0.90625 = 31.40625. Other products keep
                ' the cut length.
                Case "Sill"
                    If lcProductName = "Single Hung" And oWindow.SeriesName.ToString = "Latitude Series" Then
                        lnSawLoadLength = lnWindowWidth + 2.75
                    ElseIf lcProductName = "Double Hung" And oWindow.SeriesName.ToString = "Latitude Series" Then
                        lnSawLoadLength = lnWindowWidth + 0.90625
                    End If
                ' Jamb override: for a Single Hung or Basement, a 48" height gives 48.5 + 1.125 =
                ' 49.625. For a Double Hung the same height gives 48.75.
                Case "Jamb"
                    If (lcProductName = "Single Hung" Or lcProductName = "Basement") And oWindow.SeriesName.ToString = "Latitude Series" Then
                        lnSawLoadLength = lnWindowHeight + 1.125
                    ElseIf lcProductName = "Double Hung" And oWindow.SeriesName.ToString = "Latitude Series" Then
                        lnSawLoadLength = lnWindowHeight + 0.25
                    End If
                ' Head override applies only to a non-circle Single Hung and works out to width +
                ' 0.25, for example 36" gives 36.25.
                Case "Head"
                    'added this condition for latitude
                    If lcProductName = "Single Hung" And oWindow.SeriesName.ToString = "Latitude Series" _
                    And Not (oWindow.Shape = WindowTypes.Circle) Then
                        lnSawLoadLength = lnWindowWidth - 0.25
                    End If

            End Select 'lcPartType

            ' The decimal instruction is added first and the fractional one second, so both always
            ' appear together and in that order.
            loSawLoadLength = New MultilevelBomInstruction("Saw Load Length", lnSawLoadLength)
            oPart.Instructions.Add(loSawLoadLength)

            'Add to the part instructions the value of the Saw Load Length instruction in Fractional Format
            lcSawLoadLength_FractionalInches = GeneralMath.ConvertDecimalToFraction(lnSawLoadLength, 0.015625, TormeVex.GeneralMath.RoundDirection.Down) + """"
            loSawLoadLength_FractionalInches = New MultilevelBomInstruction("Saw Load Length (Fractional Inches)", lcSawLoadLength_FractionalInches)
            oPart.Instructions.Add(loSawLoadLength_FractionalInches)

        End If
    End Sub

    ''' <summary>
    ''' Assigns a "Cart Name" to a sash assembly of one of the listed products and copies it to that
    ''' sash's glass. Frame assemblies and unlisted products are left untouched.
    ''' </summary>
    Private Sub AddCartNameInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        If oAssembly.Name.Contains("Sash") Then
            Dim lcProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", oWindow)
            ' Created with an empty value and added only if one of the rules below fills it.
            Dim loCartNameInst As New MultilevelBomInstruction("Cart Name", "")

            Select Case lcProductName
                Case "Double Hung", "Double Slider", "Single Hung", "Single Slider", "Triple Sliders",
                    "Picture Sliders", "Double Hung Bay", "Triple Sliders-Replacement : 3 1/4"" Frame", "Double Slider-Replacement : 3 1/4"" Frame",
                    "Double Hung-Replacement : 3 1/4"" Frame", "Double Hung Studio-Replacement : 1 7/16"" Sash", "Basement"
                    Dim lcGlassLabel As String = ""
                    If oAssembly.Instructions("Glass Label") IsNot Nothing Then
                        lcGlassLabel = oAssembly.Instructions("Glass Label").Value
                    End If

                    ' This flag differs from the saw routine's: here Single Hung and Single Slider
                    ' are forced to False. In AddSawFileNameInstruction those products keep True.
                    Dim lbPreventPocket As Boolean = True
                    Dim lcSashSplit As String
                    If oWindow.SeriesName.ToString = "Windquest Series" And lcProductName = "Double Hung" Then
                        lbPreventPocket = False
                    ElseIf lcProductName = "Single Hung" Or lcProductName = "Single Slider" Then
                        lbPreventPocket = False
                    ElseIf oWindow.Dimensions("Sash Split") IsNot Nothing Then
                        If oWindow.Dimensions("Sash Split").CurrentAnswer IsNot Nothing Then
                            lcSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                            If Not (lcSashSplit = "Even" Or lcSashSplit.Contains("1/3 - 1/3") Or
                                    lcProductName = "Single Hung" Or lcProductName = "Single Slider" Or lcProductName = "Picture Sliders") Then
                                lbPreventPocket = False
                            End If
                        End If
                    End If

                    Dim lcGlassLocation As String = ""
                    If oAssembly.Instructions("Glass Location") IsNot Nothing Then
                        lcGlassLocation = oAssembly.Instructions("Glass Location").Value
                    End If

                    ' Rules are tried in order. Picture Sliders or Basement give Active Sash, the
                    ' Studio replacement gives Fixed Sash, and prevent pocket gives Both.
                    ' Otherwise a Triple Sliders product chooses Active or Fixed by whether Glass
                    ' Location contains "Lock", and anything else takes the Glass Location value
                    ' verbatim.
                    If lcProductName = "Picture Sliders" Or lcProductName = "Basement" Then
                        loCartNameInst.Value = "Active Sash"
                    ElseIf lcProductName = "Double Hung Studio-Replacement : 1 7/16"" Sash" Then
                        loCartNameInst.Value = "Fixed Sash"
                    ElseIf lbPreventPocket Then
                        loCartNameInst.Value = "Both"
                    Else
                        'Single Lock sheets will go to the Active Sash 
                        'Single Keeper sheets will go to the Fixed Sash 
                        If lcProductName.Contains("Triple Sliders") And lcGlassLocation.Contains("Lock") Then
                            loCartNameInst.Value = "Active Sash"

                        ElseIf lcProductName.Contains("Triple Sliders") Then
                            loCartNameInst.Value = "Fixed Sash"
                        Else
                            'Glass in the left most sash will be on lock position 
                            'and the glass in the right most sash will be on keeper side
                            loCartNameInst.Value = lcGlassLocation
                        End If
                    End If

                    ' An empty result, for example a non-triple product with no Glass Location
                    ' instruction and no pocket prevention, adds nothing to the sash or the glass.
                    If loCartNameInst.Value <> "" Then
                        oAssembly.Instructions.Add(loCartNameInst)

                        ' Searches only top-level BOMs of the window and their direct children. A
                        ' child matches when its name contains "Glass" and its Glass Label equals
                        ' this sash's label. When the sash has no Glass Label, only glass with an
                        ' empty label matches. The same instruction object is passed to each Add
                        ' call.
                        For Each loMultilevelBOM As MultilevelBom In oWindow.MultiLevelBOM
                            For Each loGlassMultilevelBOM As MultilevelBom In loMultilevelBOM
                                If loGlassMultilevelBOM.Name.Contains("Glass") And _
                                        (loGlassMultilevelBOM.Instructions("Glass Label") IsNot Nothing AndAlso
                                        loGlassMultilevelBOM.Instructions("Glass Label").Value = lcGlassLabel) Then
                                    loGlassMultilevelBOM.Instructions.Add(loCartNameInst)
                                End If
                            Next
                        Next
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Cart-name rule set for Forgent units. Frame, sash/panel and standalone PDL assemblies each
    ''' get their own branch, and the frame and sash branches also label child BOMs. lcCartName
    ''' starts as the assembly name but serves as a scratch value that each branch overwrites before
    ''' each call.
    ''' </summary>
    Private Sub AddCartNameInstruction_Teutonic_Forgent(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim lcCartName As String = oAssembly.Name
        Dim lbIsDirectSet As Boolean = CC_IsForgentDirectSet(oWindow)
        Dim lcProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", oWindow)
        Dim lcWoodType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim lcProfile As String = ""
        Dim lbIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim lbIsCustomSize As Boolean = False
        Dim lbIsTripSliding As Boolean = CC_IsForgentTripleSlidingWindow(oWindow)
        Dim lcSashInteriorColor As String = ""
        Dim lcInnerFrameColor As String = ""
        Dim lcSashColor As String = ""
        Dim lcSashColorExterior As String = ""
        Dim lbIsGlassFilm As Boolean = False
        Dim lnHeight As Single
        Dim lnWidth As Single

        ' Only the sash interior finish feeds a decision: a value of exactly "Film" sets
        ' lbIsGlassFilm, which pushes MW020/MW040 beads to the customs cart.
        lcSashInteriorColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Finish
        lcSashInteriorColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Finish
        lcInnerFrameColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior").Finish
        lcSashColorExterior = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior").Finish

        If lcSashInteriorColor = "Film" Then
            lbIsGlassFilm = True
        End If

        lnHeight = oWindow.Height
        lnWidth = oWindow.Width

        Dim lcGlassLabel As String = ""
        ' The unit counts as custom if any top-level BOM has Call Width or Call Height equal to
        ' "Custom", and once set the flag stays True.
        For Each loMultilevelBOM As MultilevelBom In oWindow.MultiLevelBOM
            If loMultilevelBOM.Instructions("Call Width") IsNot Nothing AndAlso
                loMultilevelBOM.Instructions("Call Width").Value = "Custom" Then
                lbIsCustomSize = True
            End If
            If loMultilevelBOM.Instructions("Call Height") IsNot Nothing _
                    AndAlso lbIsCustomSize = False _
                    AndAlso loMultilevelBOM.Instructions("Call Height").Value = "Custom" Then
                lbIsCustomSize = True
            End If

        Next
        Dim lbIsUnevenSash As Boolean = False
        Dim lcSashSplit
        ' Stricter than the other routines: any Sash Split answer other than exactly "Even",
        ' including a "1/3 - 1/3" split, counts as uneven here.
        If oWindow.Dimensions IsNot Nothing AndAlso oWindow.Dimensions("Sash Split") IsNot Nothing _
                AndAlso oWindow.Dimensions("Sash Split").CurrentAnswer IsNot Nothing Then
            lcSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
            If lcSashSplit <> "Even" Then
                lbIsUnevenSash = True
            End If
        End If

        'i think rebars comes in Frame cut parts not in crp
        If oAssembly.Name = "Frame" Then

            lcCartName = "Frame"

            ' The frame goes to the Rebar cart if any part description contains "Reinforcement" or
            ' "Rebar"; otherwise it stays "Frame".
            For Each loPart As MultilevelBomPart In oAssembly.Parts
                If loPart.Description.Contains("Reinforcement") Or loPart.Description.Contains("Rebar") Then
                    lcCartName = "Rebar"
                End If

            Next

            AddNewAssemblyInstruction(oAssembly, "Cart Name", lcCartName)
            For Each loMultiLevel As MultilevelBom In oAssembly
                If loMultiLevel.Name.Contains("Mull") Then
                    lcCartName = "Mull Cart"
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                ElseIf loMultiLevel.Name.Contains("Frame Cut Parts") Then
                    ' Checked in priority order: a Double Hung Studio Sash Set in Glastra/Wood
                    ' goes to Final Assembly, then Triple Sliding Window to Specials, then Direct
                    ' Set to Final Assembly, and every other product to Frame Assembly.
                    If lcProductName.Contains("Double Hung Studio Sash Set") And lcWoodType.Contains("Glastra/Wood") Then
                        lcCartName = "Final Assembly"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf lcProductName.Contains("Triple Sliding Window") Then
                        lcCartName = "Specials"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)

                    ElseIf lcProductName.Contains("Direct Set") Then
                        lcCartName = "Final Assembly"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    Else
                        lcCartName = "Frame Assembly"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    End If

                    ' Grandchildren under Frame Cut Parts: Rebar and Glazing Bead are labelled
                    ' directly. An Interior Stop depends on product and wood type. Any other
                    ' grandchild only resets lcCartName and receives no instruction.
                    For Each loMultiLevel_Crp As MultilevelBom In loMultiLevel
                        If loMultiLevel_Crp.Name.Contains("Rebar") Then
                            lcCartName = "Rebar"
                            AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                        ElseIf loMultiLevel_Crp.Name.Contains("Glazing Bead") Then

                            If lbIsCustomSize Or lcProductName.Contains("Direct Set") Then
                                lcCartName = "Final Assembly"
                                AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                            Else
                                lcCartName = "Final Assembly"
                                AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                            End If
                        ElseIf loMultiLevel_Crp.Name.Contains("Interior Stop") Then
                            ' A Direct Set interior stop goes to Specials for a radius head and
                            ' Final Assembly otherwise. A Casement or Awnings unit that is not
                            ' Glastra/Wood goes to Frame Assembly, and everything else goes to
                            ' Frame Cladding.
                            If lcProductName.Contains("Direct Set") Then
                                If lbIsRadiusHead Then
                                    lcCartName = "Specials"
                                Else
                                    lcCartName = "Final Assembly"
                                End If
                                AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                            ElseIf lcWoodType.Contains("Glastra/Wood") = False And
                                    (lcProductName = "Casement" Or lcProductName = "Awnings") Then
                                lcCartName = "Frame Assembly"
                                AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                            Else
                                lcCartName = "Frame Cladding"
                                AddNewAssemblyInstruction(loMultiLevel_Crp, "Cart Name", lcCartName)
                            End If
                        Else
                            lcCartName = "Frame"
                        End If
                    Next

                    'Rebars are manufactured along with the frame cutting part.
                ElseIf loMultiLevel.Name.Contains("Finishing Strip") Then
                    lcCartName = "Frame Fabbing"
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                ElseIf loMultiLevel.Name.Contains("Screen Receiver") Then
                    ' Screen receivers follow the frame cut parts rule for triple sliding units
                    ' (Specials) and otherwise go to Frame Assembly.
                    If lcProductName.Contains("Triple Sliding Window") Then
                        lcCartName = "Specials"
                    Else
                        lcCartName = "Frame Assembly"
                    End If
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)

                ElseIf loMultiLevel.Name.Contains("Fixed Sash Clip") Then
                    lcCartName = "Rebar"
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                ElseIf loMultiLevel.Name = "Astragal" Then
                    lcCartName = "35 - Astragal"
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)

                ElseIf loMultiLevel.Name.Contains("Hardware") Then
                    'selecting cart instructions is done in another sub routine                    
                End If
            Next

        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then

            ' An even split gives "Sash". With an uneven split, "Sash - Top" becomes Keeper Sash
            ' and "Sash - Bottom" becomes Lock Sash, and other sash names stay "Sash". Triple
            ' sliding units then override by exact name: Left or Right becomes Lock Sash and
            ' Center becomes Keeper Sash.
            If oAssembly.Name.Contains("Sash") Then
                lcCartName = "Sash"
                If lbIsUnevenSash = False Then
                    lcCartName = "Sash"
                Else
                    If oAssembly.Name.Contains("Sash - Top") Then
                        lcCartName = "Keeper Sash"
                    ElseIf oAssembly.Name.Contains("Sash - Bottom") Then
                        lcCartName = "Lock Sash"
                    End If
                End If
                If lbIsTripSliding Then
                    If oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Right" Then
                        lcCartName = "Lock Sash"
                    ElseIf oAssembly.Name = "Sash - Center" Then
                        lcCartName = "Keeper Sash"
                    End If
                End If
            ElseIf oAssembly.Name.Contains("Panel") Then
                lcCartName = "Panel"
            End If
            AddNewAssemblyInstruction(oAssembly, "Cart Name", lcCartName)

            ' Each child is classified once per part, in part order, and then classified again by
            ' name after the parts loop. A child with several parts can therefore be passed to
            ' AddNewAssemblyInstruction several times.
            For Each loMultiLevel As MultilevelBom In oAssembly
                For Each loPart As MultilevelBomPart In loMultiLevel.Parts
                    ' Cut parts first get Sash Cladding Customs or 25 - Panel Cut Parts. A bead
                    ' part that is not a cover then also gets the custom bead cart when the unit
                    ' is custom size or a Sash Set, and Standard Unit Glazing Bead otherwise.
                    If (loMultiLevel.Name = "Sash Cut Parts" Or loMultiLevel.Name = "Panel Cut Parts") Then
                        If oAssembly.Name.Contains("Sash") Then
                            lcCartName = "Sash Cladding Customs"
                        ElseIf oAssembly.Name.Contains("Panel") Then
                            lcCartName = "25 - Panel Cut Parts"
                        End If
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                        If loPart.Description.Contains("Bead") And
                            loPart.Description.Contains("Cover") = False Then
                            If lbIsCustomSize OrElse lcProductName.Contains("Sash Set") Then
                                lcCartName = "60 - Custom Unit Sash Glazing Bead"
                            Else
                                lcCartName = "Standard Unit Glazing Bead"
                            End If
                            AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                        ElseIf loPart.Description.Contains("Bead") AndAlso
                               loPart.Description.Contains("Cover") Then
                            lcCartName = "60 - Custom Unit Sash Glazing Bead"
                        End If
                    ElseIf loMultiLevel.Name.Contains("Interior PDL") Then
                        lcCartName = "PDL Interior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name.Contains("Top Interior PDL") Then
                        lcCartName = "PDL Interior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name.Contains("Top Exterior PDL") Then
                        lcCartName = "PDL Exterior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name.Contains("Exterior PDL") Then
                        lcCartName = "PDL Exterior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)

                    ElseIf loMultiLevel.Name.Contains("Bottom Interior PDL") Then
                        lcCartName = "PDL Interior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name.Contains("Bottom Exterior PDL") Then
                        lcCartName = "PDL Exterior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)

                    ElseIf loMultiLevel.Name.Contains("Left Interior PDL") Then
                        lcCartName = "PDL Interior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name.Contains("Right Interior PDL") Then
                        lcCartName = "PDL Interior"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    ElseIf loMultiLevel.Name = "Astragal" Then
                        lcCartName = "Astragal"
                        AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                    Else
                        lcCartName = ""
                    End If
                Next

                'Add Rebars If Available    
                If loMultiLevel.Name.Contains("Rebar") Then
                    lcCartName = "Sash Rebar"
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                ElseIf loMultiLevel.Name.Contains("Glazing Bead") Then
                    For Each loPart As MultilevelBomPart In loMultiLevel.Parts
                        ' Cover parts on a custom-size unit and all parts of a Sash Set product go
                        ' to Sash Glazing-Customs. MW020 and MW040 profiles go to Stock unless the
                        ' unit is custom size, has glass film or is a sliding window. Every other
                        ' profile goes to Customs.
                        lcProfile = GetInstructionValues(loPart.Instructions("Profile"))
                        If lbIsCustomSize = True And loPart.Description.Contains("Cover") Then
                            lcCartName = "Sash Glazing-Customs"
                            AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                        ElseIf lcProductName.Contains("Sash Set") Then
                            lcCartName = "Sash Glazing-Customs"
                            AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                        Else
                            If lcProfile = "MW020" Then
                                If lbIsCustomSize Or lbIsGlassFilm Or lcProductName.Contains("Sliding Window") Then
                                    lcCartName = "Sash Glazing-Customs"
                                Else
                                    lcCartName = "Sash Glazing-Stock"
                                End If
                            ElseIf lcProfile = "MW040" Then
                                If lbIsCustomSize Or lbIsGlassFilm Or lcProductName.Contains("Sliding Window") Then
                                    lcCartName = "Sash Glazing-Customs"
                                Else
                                    lcCartName = "Sash Glazing-Stock"
                                End If
                            Else
                                lcCartName = "Sash Glazing-Customs"
                            End If
                            AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                        End If

                    Next
                Else
                    lcCartName = ""
                    AddNewAssemblyInstruction(loMultiLevel, "Cart Name", lcCartName)
                End If

            Next

        ElseIf oAssembly.Name.Contains("Interior PDL") Then
            lcCartName = "Frame PDL Interior"
            AddNewAssemblyInstruction(oAssembly, "Cart Name", lcCartName)
        ElseIf oAssembly.Name.Contains("Exterior PDL") Then
            lcCartName = "Frame PDL Exterior"
            AddNewAssemblyInstruction(oAssembly, "Cart Name", lcCartName)
        End If

    End Sub

#End Region


#End Region

End Class
