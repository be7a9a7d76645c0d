''' <summary>
''' Computes the price parts of an interior door configured on a Window: the door slab, the frame
''' and jamb, the fire rating, the bypass hardware and the astragal. CustomValue is the entry point.
''' It maps a function name to one private pricing method. Each method reads the window's answers
''' through GetQuestionCurrentBackEndValue, turns them into lookup keys, and calls
''' oWindow.LookupPricingAttr with a numeric table code as the second argument. Several methods read
''' the parent windowset's "Number of Panels Wide" answer, either to pick a size key or to multiply
''' a price. Nothing is kept between calls, and every method starts from a price of 0.
''' </summary>
Public Class Pricing_JM_2021

    Inherits VSAPKLibrary

    Private Function GetPriceBookID(ByVal oLibrary As AVSALibrary) As Integer

        ' default price book id = 8

        ' set a constant for this library
        Const MY_PRICEBOOK_ID As Integer = 8

        Return MY_PRICEBOOK_ID

    End Function
    ''' <summary>
    ''' Chooses a pricing method by exact match on FunctionName. FunctionFound is set True only when
    ''' the name matches and oWindow is not Nothing. Every other case, including an unknown name or
    ''' a Nothing window, falls out of the Select and returns the Single default of 0, leaving
    ''' FunctionFound as the caller passed it.
    ''' </summary>
    Public Function CustomValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As Window, Optional ByRef FunctionFound As Boolean = False) As Single

        Select Case FunctionName
            Case "GetInteriorDoorPanel"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return InteriorDoorPanelPrices(oCommon, oWindow)
                End If
            Case "GetInteriorDoorFrame"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return InteriorDoorFramePrices(oCommon, oWindow)
                End If
            Case "GetFireRatingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return GetFireRatingPrice(oCommon, oWindow)
                End If
            Case "GetBypassHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return GetBypassHardwarePrice(oCommon, oWindow)
                End If
            Case "GetInteriorDoorAstragalPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return GetInteriorDoorAstragalPrice(oCommon, oWindow)
                End If
        End Select

    End Function

    Public Function CustomMullValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oMull As Mull, ByRef FunctionFound As Boolean) As Single

    End Function

    ''' <summary>
    ''' Prices the door slab or slabs. It classifies the door from the five CC_IsInterior flags and
    ''' builds a width-x-height size key in the form the lookup tables use. It then picks a table
    ''' code from the Model answer (Flush, Rustic, Basic or Select). Basic and Select doors get a
    ''' height or thickness surcharge added on top. Finally the price is doubled for two-leaf
    ''' openings. When no branch matches, the result stays 0.
    ''' </summary>
    Private Function InteriorDoorPanelPrices(ByVal oCommon As AVSACommon, ByVal oWindow As Window) As Single

        Dim oSubUnit As Window

        'For interior doors
        Dim sSizeOfDoor As String
        Dim sGlassGroup As String
        Dim sGlassType As String
        Dim sFrameSpecies As String
        Dim sNominalSize As String
        Dim sPanelStyle As String
        Dim bIsBasicPanelNonFlush As Boolean
        Dim sPanelLabel As String

        Dim sNominalSizeDB As String
        Dim sPanelThickness As String

        Dim sPanelName As String
        Dim dPanelWidth As Single
        Dim sDoorNominalSize As String

        Dim dPrice As Single = 0
        Dim bIsTripleFS As Boolean

        Dim bIsSwingDoor As Boolean
        Dim bIsByPassDoor As Boolean
        Dim bIsBifoldDoor As Boolean
        Dim bIsPocketDoor As Boolean
        Dim bIsCasedOpening As Boolean

        ' All five flags are computed up front. Later tests use only the swing, bypass and bifold
        ' flags, mostly in combination with the panel count.
        bIsSwingDoor = CC_IsInteriorSwingingDoor(oWindow)
        bIsByPassDoor = CC_IsInteriorByPassDoor(oWindow)
        bIsBifoldDoor = CC_IsInteriorBifoldDoor(oWindow)
        bIsPocketDoor = CC_IsInteriorPocketDoor(oWindow)
        bIsCasedOpening = CC_IsInteriorCasedOpening(oWindow)

        ' The Model answer drives the main branch below. Only "Flush", "Rustic", "Basic" and
        ' "Select" produce a lookup; any other value leaves the price at 0.
        sSizeOfDoor = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sFrameSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Sash Species", True, "")
        sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", False, "")
        sPanelLabel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", False, "")

        sGlassType = ""
        bIsBasicPanelNonFlush = False
        bIsTripleFS = False
        sPanelName = ""
        sGlassGroup = ""
        dPanelWidth = 0
        sDoorNominalSize = ""

        ' The panel count comes from the parent windowset's "Number of Panels Wide" layout
        ' question. It stays 0 when there is no parent windowset or no such question, so every
        ' pair and four-panel test below is then false.
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                dPanelWidth = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Each sub-unit overwrites sGlassType, so the glass type used later is the last
        ' sub-unit's. With no sub-units it stays empty, which matches none of the "Clear"
        ' branches.
        For Each oSubUnit In oWindow.SubUnits
            sGlassType = GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Glass Type", True, "")
        Next

        ' When the first read of Panel Thickness gives an empty string, it is read again with the
        ' fourth argument False.
        If sPanelThickness = "" Then
            sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", False, "")
        End If

        ' sNominalSizeDB starts as the full nominal size and is rewritten only for four-panel
        ' bifolds.
        sNominalSizeDB = sNominalSize

        ' A four-panel bifold is priced per half. The overall width prefix is halved and the
        ' height suffix is appended again. For example, "6-0x6-8" becomes "3-0" and then
        ' "3-0x6-8". The later doubling restores the full opening.
        If bIsBifoldDoor And dPanelWidth = 4 Then
            If sNominalSize.StartsWith("4-0") Then
                sNominalSizeDB = "2-0"
            ElseIf sNominalSize.StartsWith("5-0") Then
                sNominalSizeDB = "2-6"
            ElseIf sNominalSize.StartsWith("5-4") Then
                sNominalSizeDB = "2-8"
            ElseIf sNominalSize.StartsWith("6-0") Then
                sNominalSizeDB = "3-0"
            End If

            'sizes store differently in db for bifold doors
            If sNominalSize.EndsWith("6-8") Then
                sNominalSizeDB += "x6-8"
            ElseIf sNominalSize.EndsWith("7-0") Then
                sNominalSizeDB += "x7-0"
            ElseIf sNominalSize.EndsWith("8-0") Then
                sNominalSizeDB += "x8-0"
            End If
        End If

        'Address the pricing for pair doors
        'Adjust the size for being passed to lookup table
        Dim sNominalSizeDB2 As String = sNominalSize
        ' And binds tighter than Or, so this is (swing door with two panels) Or (any bypass door).
        ' In both cases a single leaf is priced: "5-0x6-8" becomes "1-6"... no, it becomes "2-6"
        ' and then "2-6x6-8". "5-8x7-0" becomes "2-10x7-0".
        If bIsSwingDoor And dPanelWidth = 2 Or bIsByPassDoor Then
            If sNominalSize.StartsWith("2-0") Then
                sNominalSizeDB2 = "1-0"
            ElseIf sNominalSize.StartsWith("2-4") Then
                sNominalSizeDB2 = "1-2"
            ElseIf sNominalSize.StartsWith("2-6") Then
                sNominalSizeDB2 = "1-3"
            ElseIf sNominalSize.StartsWith("2-8") Then
                sNominalSizeDB2 = "1-4"
            ElseIf sNominalSize.StartsWith("3-0") Then
                sNominalSizeDB2 = "1-6"
            ElseIf sNominalSize.StartsWith("3-4") Then
                sNominalSizeDB2 = "1-8"
            ElseIf sNominalSize.StartsWith("3-8") Then
                sNominalSizeDB2 = "1-10"
            ElseIf sNominalSize.StartsWith("4-0") Then
                sNominalSizeDB2 = "2-0"
            ElseIf sNominalSize.StartsWith("4-4") Then
                sNominalSizeDB2 = "2-2"
            ElseIf sNominalSize.StartsWith("4-8") Then
                sNominalSizeDB2 = "2-4"
            ElseIf sNominalSize.StartsWith("5-0") Then
                sNominalSizeDB2 = "2-6"
            ElseIf sNominalSize.StartsWith("5-4") Then
                sNominalSizeDB2 = "2-8"
            ElseIf sNominalSize.StartsWith("5-8") Then
                sNominalSizeDB2 = "2-10"
            ElseIf sNominalSize.StartsWith("6-0") Then
                sNominalSizeDB2 = "3-0"
            End If

            'Size stores differently in db for pair doors doors
            If sNominalSize.EndsWith("6-8") Then
                sNominalSizeDB2 += "x6-8"
            ElseIf sNominalSize.EndsWith("7-0") Then
                sNominalSizeDB2 += "x7-0"
            ElseIf sNominalSize.EndsWith("8-0") Then
                sNominalSizeDB2 += "x8-0"
            End If

        End If

        'determines whether or not to use the individual door size, or the combined door size
        If Not bIsBifoldDoor Then
            sDoorNominalSize = sNominalSizeDB2
        ElseIf bIsBifoldDoor Then
            sDoorNominalSize = sNominalSizeDB
        End If

        ' Basic and Select tables are keyed only at x6-8 height. The width part keeps 3
        ' characters, or 4 when it starts "2-10" or "1-10", and "x6-8" is then appended. For
        ' example, "2-10x8-0" becomes "2-10x6-8" and "2-6x7-0" becomes "2-6x6-8". Taller heights
        ' are charged by the surcharge further down.
        If sSizeOfDoor = "Basic" Or sSizeOfDoor = "Select" Then
            'Interior Doors DB use '2-6x6-8' for Select, 2-10x6-8 only for Basic
            'Interior Door pair use 2-6x6-8 in both cases
            If Not bIsBifoldDoor Then
                If sNominalSizeDB2.StartsWith("2-10") Or sNominalSizeDB2.StartsWith("1-10") Then
                    sDoorNominalSize = sNominalSizeDB2.ToCharArray(0, 4)
                Else
                    sDoorNominalSize = sNominalSizeDB2.ToCharArray(0, 3)
                End If
            ElseIf bIsBifoldDoor Then
                sDoorNominalSize = sNominalSizeDB.ToCharArray(0, 3)
            End If
            sDoorNominalSize = sDoorNominalSize & "x6-8"

        End If

        ' Flush doors are keyed by thickness and the full size, with height kept. The table
        ' depends on species and on whether the door is a bifold. A species other than Oak or
        ' Uniform Light Birch leaves the price at 0.
        If sSizeOfDoor = "Flush" Then
            '62 = 1.75, 63 = 1.5, 91 (retired) = 2.25
            '64 = 1.75 (birch), 65 = 1.5 (birch)
            If Not bIsBifoldDoor Then
                Select Case sFrameSpecies
                    Case "Oak"
                        dPrice = oWindow.LookupPricingAttr(sPanelThickness, "62", sNominalSizeDB2, "-")
                    Case "Uniform Light Birch"
                        dPrice = oWindow.LookupPricingAttr(sPanelThickness, "64", sNominalSizeDB2, "-")
                End Select
            ElseIf bIsBifoldDoor Then
                Select Case sFrameSpecies
                    Case "Oak"
                        dPrice = oWindow.LookupPricingAttr(sPanelThickness, "63", sNominalSizeDB, "-")
                    Case "Uniform Light Birch"
                        dPrice = oWindow.LookupPricingAttr(sPanelThickness, "65", sNominalSizeDB, "-")
                End Select
            End If

        ElseIf sSizeOfDoor = "Rustic" Then
            '74 = Alder
            '75 = Rustic Alder
            If Not bIsBifoldDoor Then
                ' Rustic doors are keyed by the full per-leaf size (the bifold size for bifolds)
                ' and the raw panel style, with no species key.
                dPrice = oWindow.LookupPricingAttr(sNominalSizeDB2, "74", sPanelStyle, "-")
            ElseIf bIsBifoldDoor Then
                dPrice = oWindow.LookupPricingAttr(sNominalSizeDB, "75", sPanelStyle, "-")
            End If

        ElseIf sSizeOfDoor = "Basic" Then

            ' Maps each Basic panel style to the panel name used as the lookup key. Several styles
            ' share one price row; for example "3TC" and "3CC" both price as "2TCRV". A style not
            ' listed leaves sPanelName empty, and the empty name is still passed to the lookup.
            Select Case sPanelStyle
                Case "2TC"
                    sPanelName = "2TC"

                Case "2TCRV", "3TC", "3NTC", "3TCRV", "3CC"
                    sPanelName = "2TCRV"

                Case "4TC"
                    sPanelName = "4TC"

                Case "4CC"
                    sPanelName = "4CC"

                Case "5TC"
                    sPanelName = "5TC"

                Case "5TCH"
                    sPanelName = "5TCH"

                Case "2AH"
                    sPanelName = "2AH"

                Case "2AC"
                    sPanelName = "2AC"

                Case "2EC"
                    sPanelName = "2EC"

                Case "6TC"
                    sPanelName = "6TC"

                Case "6CC"
                    sPanelName = "6CC"

                Case "2ACRV", "2ECRV", "3AC", "3EC", "3NAC", "3NEC"
                    sPanelName = "2ACRV"

                Case "3ACRV", "3ECRV", "3CAC", "3CEC"
                    sPanelName = "3ACRV"

                Case "4AC", "4EC"
                    sPanelName = "4AC"

                Case "4CAC", "4CEC"
                    sPanelName = "4CAC"

                Case "5AC", "5EC"
                    sPanelName = "5AC"

                Case "5ACH", "5ECH"
                    sPanelName = "5ACH"

                Case "6AC", "6EC"
                    sPanelName = "6AC"

                Case "6CAC", "6CEC"
                    sPanelName = "6CAC"

            End Select

            'sizes like 2-6x6-8 are stored in db for special catalog price
            'sizes must be revised to exclude x6-8 for other pricing

            If Not bIsBifoldDoor Then
                ' Basic doors use the size forced to x6-8, the mapped panel name and the sash
                ' species. Bifolds use a separate table code.
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "78", sPanelName, sFrameSpecies)
            ElseIf bIsBifoldDoor Then
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "79", sPanelName, sFrameSpecies)
            End If

        ElseIf sSizeOfDoor = "Select" Then

            ' Select styles go through two mappings. This first one covers the TH and AH families;
            ' any match sets bIsTripleFS. Styles it misses go to the F and M mapping below, which
            ' sets bIsBasicPanelNonFlush. Styles missed by both are priced further down by lite
            ' count and glass.
            Select Case sPanelStyle
                Case "2TH"
                    sPanelName = "2TH"

                Case "2THRV", "3TH", "3NTH"
                    sPanelName = "2TH"

                Case "3THRV", "3CH", "4CH", "5THH"
                    sPanelName = "3THRV"

                Case "4TH", "5TH"
                    sPanelName = "4TH"

                Case "6CH"
                    sPanelName = "6CH"

                Case "6TH"
                    sPanelName = "6TH"

                Case "2AH" ' special request, treat AH like TH
                    sPanelName = "2AH"

                Case "2EH", "2AHRV", "2EHRV"
                    sPanelName = "2EH"

                Case "3AH", "3EH", "3NAH", "3NEH"
                    sPanelName = "3AH"

                Case "3AHRV", "3EHRV", "3CAH", "3CEH"
                    sPanelName = "3AHRV"

                Case "4AH", "4EH", "5AH", "5EH"
                    sPanelName = "4AH"

                Case "4CAH", "4CEH", "5AHH", "5EHH"
                    sPanelName = "4CAH"

                Case "6AH", "6EH"
                    sPanelName = "6AH"

                Case "6CAH", "6CEH"
                    sPanelName = "6CAH"
            End Select

            If Not sPanelName = "" Then
                bIsTripleFS = True

            Else
                ' Only the branch just above sets bIsTripleFS. In this Else it is therefore still
                ' False, and the second mapping always runs.
                If Not bIsTripleFS Then

                    ' A "3TF" with the "Mission Sticking" label is priced as "3TM". Any other
                    ' "3TF" maps to "3TF" in the Select below.
                    If Not (sPanelStyle = "3TF" And sPanelLabel = "Mission Sticking") Then

                        Select Case sPanelStyle
                            Case "1TF", "1MF", "2TM", "2TFRV", "2TMRV", "2TFV", "2TMV"
                                sPanelName = "1TF"

                            Case "2TF"
                                sPanelName = "2TF"

                            Case "3TF"
                                sPanelName = "3TF"

                            Case "3TM"
                                sPanelName = "3TM"

                            Case "3NTF", "3NTM", "3TFRV", "3TMRV", "3CF", "3CM", "4TF", "4TM", "4CF", "4CM"
                                sPanelName = "3NTF"

                            Case "5TF", "5TM", "5TFH", "5TMH", "6TF", "6TM", "6CF", "6CM"
                                sPanelName = "3NTF"

                            Case "1AF", "1AM", "1EF", "1EM", "2AFRV", "2AMRV", "2EFRV", "2EMRV", "2AFV", "2AMV", "2EFV", "2EMV"
                                sPanelName = "1AF"

                            Case "2AF", "2AM", "2EF", "2EM", "3AF", "3AM", "3EF", "3EM"
                                sPanelName = "2AF"

                            Case "3NAF", "3NAM", "3NEF", "3NEM", "3AFRV", "3AMRV", "3EFRV", "3EMRV", "3CAF", "3CAM", "3CEF", "3CEM"
                                sPanelName = "3NAF"

                            Case "4AF", "4AM", "4EF", "4EM", "4CAF", "4CAM", "4CEF", "4CEM"
                                sPanelName = "3NAF"

                            Case "5AF", "5AM", "5EF", "5EM", "5AFH", "5AMH", "5EFH", "5EMH"
                                sPanelName = "3NAF"

                            Case "6AF", "6AM", "6EF", "6EM", "6CAF", "6CAM", "6CEF", "6CEM"
                                sPanelName = "3NAF"

                        End Select

                    Else
                        sPanelName = "3TM"
                    End If

                    ' The non-flush flag is raised only when the second mapping produced a name.
                    ' Lite styles such as "1 Lite" leave both flags False.
                    If Not sPanelName = "" Then
                        bIsBasicPanelNonFlush = True
                    End If

                End If

            End If

            ' At most one of the two flags is True, because the non-flush flag is set only when
            ' the first mapping found nothing. At most one of these four lookups runs, and the
            ' bifold flag picks between each pair of table codes.
            If Not bIsBifoldDoor And bIsTripleFS Then
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "76", sPanelName, sFrameSpecies)
            ElseIf bIsBifoldDoor And bIsTripleFS Then
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "77", sPanelName, sFrameSpecies)
            ElseIf Not bIsBifoldDoor And bIsBasicPanelNonFlush Then
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "80", sPanelName, sFrameSpecies)
            ElseIf bIsBifoldDoor And bIsBasicPanelNonFlush Then
                dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "81", sPanelName, sFrameSpecies)
            End If

            'if the lite count selected is for the NTF, NTM, or CC then we go to the "CaseAndWeld" section
            If Not bIsTripleFS And Not bIsBasicPanelNonFlush Then

                '5 Lite, 6 Lite, 10 Lite Pattern 962, 12 Lite = Group 1 Clear
                '1 door in a pair gets "Clear"
                'DB now says $-29.50 for these exceptions
                If sPanelStyle = "5 Lite" Or sPanelStyle = "6 Lite" Or sPanelStyle = "10 Lite" Or sPanelStyle = "12 Lite" Or sPanelStyle = "15 Lite" Or sPanelStyle = "18 Lite" Then

                    'DB now says $-29.50 for 1-lite lite style
                    If (sPanelStyle = "5 Lite" Or sPanelStyle = "6 Lite" Or sPanelStyle = "10 Lite" Or sPanelStyle = "12 Lite") And sGlassType = "Clear" Then
                        dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "66", sFrameSpecies, "-")
                    ElseIf (sPanelStyle = "15 Lite" Or sPanelStyle = "18 Lite") And sGlassType = "Clear" Then
                        dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "67", sFrameSpecies, "-")
                    Else

                        ' Glass types outside the three listed groups leave sGlassGroup empty, and
                        ' it is still passed as the first key. An empty glass type, which happens
                        ' when there are no sub-units, also lands here, because it is not equal to
                        ' "Clear".
                        If sGlassType <> "Clear" Then
                            Select Case sGlassType
                                Case "Pattern 62", "Frosted", "Glue Chip"
                                    sGlassGroup = "Group 1"
                                Case "Frosted Beveled"
                                    sGlassGroup = "Frosted Beveled"
                                Case "Clear Beveled"
                                    sGlassGroup = "Clear Beveled"
                            End Select
                            dPrice = oWindow.LookupPricingAttr(sGlassGroup, "68", sDoorNominalSize, sFrameSpecies)
                        End If

                    End If

                ElseIf sPanelStyle = "1 Lite" Then

                    ' The 1 Lite groups differ from the multi-lite groups. Here "Pattern 62" and
                    ' "Frosted" belong to "Group 2" rather than "Group 1", and "Glue Chip" is not
                    ' listed, so it leaves the group empty.
                    Select Case sGlassType
                        Case "Clear"
                            sGlassGroup = "Clear"
                        Case "Pattern 62", "Frosted"
                            sGlassGroup = "Group 2"
                        Case "Reeded", "Swirl V-Groove"
                            sGlassGroup = "Group 3"
                        Case "Pantry"
                            sGlassGroup = "Pantry"
                        Case "Laundry Frosted", "Wine Frosted"
                            sGlassGroup = "Laundry"
                    End Select
                    dPrice = oWindow.LookupPricingAttr(sGlassGroup, "70", sDoorNominalSize, sFrameSpecies)

                ElseIf sPanelStyle = "9 Lite Prairie" Then

                    Select Case sGlassType
                        Case "Clear"
                            sGlassGroup = "Clear"
                        Case "Pattern 62", "Frosted", "Glue Chip"
                            sGlassGroup = "Group 1"
                        Case "Clear Beveled"
                            sGlassGroup = "Clear Beveled"
                        Case "Frosted Beveled"
                            sGlassGroup = "Frosted Beveled"
                    End Select
                    dPrice = oWindow.LookupPricingAttr(sGlassGroup, "71", sDoorNominalSize, sFrameSpecies)

                ElseIf sPanelStyle = "10 Lite V-Groove" Or sPanelStyle = "15 Lite V-Groove" Then

                    '10 Lite V-Groove , and 15 Lite V-Groove
                    'These obsolete styles were found in the DB without a glass option.
                    dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "82", sFrameSpecies, "-")

                ElseIf sPanelStyle = "9 Lite Prairie V-Groove" Or sPanelStyle = "15 Lite V-Groove" Then

                    ' These V-Groove styles are keyed only by size and species, with no glass
                    ' group.
                    dPrice = oWindow.LookupPricingAttr(sDoorNominalSize, "94", sFrameSpecies, "-")

                ElseIf sPanelStyle = "12L1TH" Then

                    Select Case sGlassType
                        Case "Clear"
                            sGlassGroup = "Clear"
                        Case "Pattern 62", "Frosted", "Glue Chip"
                            sGlassGroup = "Group 1"
                        Case "Clear Beveled"
                            sGlassGroup = "Clear Beveled"
                        Case "Frosted Beveled"
                            sGlassGroup = "Frosted Beveled"
                    End Select
                    ' 12L1TH uses the same four glass groups as 9 Lite Prairie, but a different
                    ' table code.
                    dPrice = oWindow.LookupPricingAttr(sGlassGroup, "96", sDoorNominalSize, sFrameSpecies)

                ElseIf sPanelStyle = "1L1TH" Or sPanelStyle = "1LA1TH" Or sPanelStyle = "2L1TH" Or sPanelStyle = "2LA1TH" Or _
                                sPanelStyle = "1L2TH" Or sPanelStyle = "1LA2TH" Or sPanelStyle = "2L2TH" Or sPanelStyle = "2LA2TH" Then

                    Select Case sGlassType
                        Case "Clear"
                            sGlassGroup = "Clear"
                        Case "Pattern 62", "Frosted"
                            sGlassGroup = "Group 2"
                    End Select
                    ' For these lite-over-panel styles only "Clear" and "Group 2" glass are
                    ' recognised; any other glass passes an empty group.
                    dPrice = oWindow.LookupPricingAttr(sGlassGroup, "95", sDoorNominalSize, sFrameSpecies)

                End If
            End If

        End If

        ' For Basic and Select doors, a surcharge keyed by height alone and thickness is added to
        ' the panel price. The If/ElseIf order makes 7-0 and 8-0 win. A solid-core 6-8 door is
        ' keyed "6-8", and "3-0x8-0" is keyed "8-0". The surcharge is added before the doubling
        ' below, so pairs pay it twice.
        If (sSizeOfDoor = "Basic" Or sSizeOfDoor = "Select") AndAlso (sNominalSize.EndsWith("7-0") Or sNominalSize.EndsWith("8-0") Or sPanelThickness = "1 3/4"" Solid Core") Then
            If sNominalSize.EndsWith("7-0") Then
                sDoorNominalSize = "7-0"
            ElseIf sNominalSize.EndsWith("8-0") Then
                sDoorNominalSize = "8-0"

            ElseIf sNominalSize.EndsWith("6-8") Then
                sDoorNominalSize = "6-8"
            End If
            dPrice += oWindow.LookupPricingAttr(sDoorNominalSize, "101", sPanelThickness, "-")
        End If


        ' The same precedence applies as above: two-panel swing, any bypass, and four-panel
        ' bifold. Each of these was priced for a single leaf or half. For example, a pair
        ' "5-0x6-8" is priced from the "2-6x6-8" row and then multiplied by 2.
        If bIsSwingDoor And dPanelWidth = 2 Or bIsByPassDoor Or (bIsBifoldDoor And dPanelWidth = 4) Then
            'double cost for by-pass doors, because of the 2 doors
            'double cost for pair doors
            dPrice = dPrice * 2
        End If

        Return dPrice

    End Function

    ''' <summary>
    ''' Prices the frame and jamb. A jamb group is derived from the jamb type and the jamb depth. A
    ''' size group is derived from the door kind and either the panel count or the width. The table
    ''' code is then chosen from the height suffix and the jamb type. Swing doors are tested first,
    ''' then bifold, pocket and cased opening, then bypass. A window matching none of these, or with
    ''' an unlisted height or jamb type, prices at 0.
    ''' </summary>
    Private Function InteriorDoorFramePrices(ByVal oCommon As AVSACommon, ByVal oWindow As Window) As Single
        Dim dPrice As Single = 0

        'For interior doors
        Dim sFrameWidth As String
        Dim sFrameSpecies As String
        Dim dPanelWidth As Single

        Dim sJambType As String
        Dim sSizeGroup As String
        Dim SalesFrameWidth As Single
        Dim sJambGroup As String
        Dim sNominalSize As String
        Dim dWidth As Single
        Dim dHeight As Single

        Dim bIsSwingDoor As Boolean
        Dim bIsByPassDoor As Boolean
        Dim bIsBifoldDoor As Boolean
        Dim bIsPocketDoor As Boolean
        Dim bIsCasedOpening As Boolean

        Dim sPanelName As String


        bIsSwingDoor = CC_IsInteriorSwingingDoor(oWindow)
        bIsByPassDoor = CC_IsInteriorByPassDoor(oWindow)
        bIsBifoldDoor = CC_IsInteriorBifoldDoor(oWindow)
        bIsPocketDoor = CC_IsInteriorPocketDoor(oWindow)
        bIsCasedOpening = CC_IsInteriorCasedOpening(oWindow)

        sFrameSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species", True, "")
        sJambType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Jamb Type", True, "")
        sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

        sSizeGroup = ""
        sJambGroup = ""

        ' Jamb depth is read from the window's ParentWrapping, not from the window itself, and
        ' converted from a fraction string. An empty answer leaves SalesFrameWidth at 0, which
        ' falls into Jamb Group 1.
        sFrameWidth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        SalesFrameWidth = 0
        If sFrameWidth <> "" Then 'sFrameWidth is checked for math operations
            SalesFrameWidth = CSng(CommonConstants.Frac2Num(sFrameWidth))
        End If

        ' The panel count is read the same way as for the door panel, and it stays 0 without a
        ' parent windowset or layout question.
        dPanelWidth = 0
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                dPanelWidth = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' dWidth takes 1.625 off the window width and is used only in the two-panel swing test.
        ' For example, a width of 37.5 gives 35.875, which is at most 36, so the door is in Size
        ' Group 2.
        dWidth = oWindow.Width - 1.625
        dHeight = oWindow.Height - 1.75

        'frame width sizes are found in window  => true sizes OR jambs widths are not corrected by paradigm (the sales cased width must be taken into account)
        If sJambType = "Veneered" Then
            If SalesFrameWidth < 4.625 Then
                sJambGroup = "Jamb Group 1"

            ElseIf SalesFrameWidth < 4.75 Then
                sJambGroup = "Jamb Group 2"

            ElseIf SalesFrameWidth < 4.875 Then
                sJambGroup = "Jamb Group 3"

            ElseIf SalesFrameWidth < 5.3125 Then
                sJambGroup = "Jamb Group 4"

            Else
                sJambGroup = "Jamb Group 5"

            End If

        ElseIf sJambType = "Solid" Then
            If SalesFrameWidth < 4.625 Then
                sJambGroup = "Jamb Group 1"

            ElseIf SalesFrameWidth < 4.8125 Then
                sJambGroup = "Jamb Group 2"

            ElseIf SalesFrameWidth < 5.3125 Then
                sJambGroup = "Jamb Group 3"

            ElseIf SalesFrameWidth < 6.625 Then
                sJambGroup = "Jamb Group 4"

            Else
                sJambGroup = "Jamb Group 5"

            End If
        End If

        ' For swing doors, a single panel gives Size Group 1. Two panels give Size Group 2 when
        ' the reduced width is at most 36. Everything else is Size Group 3, including wider pairs
        ' and a panel count of 0.
        If bIsSwingDoor Then
            If dPanelWidth = 1 Then
                sSizeGroup = "Size Group 1"

            ElseIf dPanelWidth = 2 And dWidth <= 36 Then
                sSizeGroup = "Size Group 2"

            Else
                sSizeGroup = "Size Group 3"

            End If

            'Sizes are now defined in both db and paradigm with 'x6-8 or rather without 'x6-8 for special catalog price for specific products
            If sNominalSize.EndsWith("6-8") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "103", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("6-8") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "104", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "105", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "107", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "108", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "109", sFrameSpecies, sJambGroup)
            End If

        ElseIf bIsBifoldDoor Or bIsPocketDoor Or bIsCasedOpening Then

            ' For bifolds, size groups come from the panel count: 2 panels give Group 1 and 4
            ' panels give Group 2. Any other count leaves sSizeGroup empty. Pocket doors and cased
            ' openings instead split on the raw window width, at 37.75 and 37.625 respectively.
            If bIsBifoldDoor Then
                'New interior door bifold size groups

                If dPanelWidth = 2 Then
                    sSizeGroup = "Size Group 1"
                ElseIf dPanelWidth = 4 Then
                    sSizeGroup = "Size Group 2"
                End If

            ElseIf bIsPocketDoor Then

                If oWindow.Width <= 37.75 Then
                    sSizeGroup = "Size Group 1"
                Else
                    sSizeGroup = "Size Group 2"
                End If

            ElseIf bIsCasedOpening Then

                If oWindow.Width <= 37.625 Then
                    sSizeGroup = "Size Group 1"
                Else
                    sSizeGroup = "Size Group 2"
                End If

            End If

            'Sizes are now defined in both db and paradigm with 'x6-8 or rather without 'x6-8 for special catalog price for specific products
            If sNominalSize.EndsWith("6-8") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "110", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("6-8") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "111", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "112", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "113", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "114", sFrameSpecies, sJambGroup)

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sSizeGroup, "115", sFrameSpecies, sJambGroup)
            End If

            ' Pocket doors add a second lookup onto the frame price, keyed by the literal "True".
            If bIsPocketDoor Then
                sPanelName = "True"
                dPrice += oWindow.LookupPricingAttr(sPanelName, "187", "-", "-")
            End If

        ElseIf bIsByPassDoor Then

            ' Bypass frames have no size group. They are keyed by species and jamb group, and the
            ' table code depends on height and jamb type.
            If sNominalSize.EndsWith("6-8") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "116", sJambGroup, "-")

            ElseIf sNominalSize.EndsWith("6-8") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "117", sJambGroup, "-")

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "118", sJambGroup, "-")

            ElseIf sNominalSize.EndsWith("7-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "119", sJambGroup, "-")

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Veneered" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "120", sJambGroup, "-")

            ElseIf sNominalSize.EndsWith("8-0") And sJambType = "Solid" Then
                dPrice = oWindow.LookupPricingAttr(sFrameSpecies, "121", sJambGroup, "-")
            End If

        End If

        Return dPrice

    End Function

    ''' <summary>
    ''' Only a "20 Minute" fire rating is priced. The looked-up price is treated as per panel and
    ''' multiplied by the panel count, so 2 panels cost twice the table value. A panel count of 0,
    ''' meaning no windowset or no layout question, gives 0.
    ''' </summary>
    Private Function GetFireRatingPrice(ByVal oCommon As AVSACommon, ByVal oWindow As Window) As Single
        Dim dPrice As Single = 0
        Dim sFireRating As String
        Dim dPanelWidth As Single

        dPanelWidth = 0
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                dPanelWidth = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        sFireRating = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Fire Rating", True, "")
        If sFireRating = "20 Minute" Then
            dPrice = oWindow.LookupPricingAttr(sFireRating, "365", "-", "-")
            dPrice = dPrice * dPanelWidth
        End If

        Return dPrice

    End Function

    ''' <summary>
    ''' Prices bypass hardware by the overall width prefix and the panel thickness. Widths other
    ''' than 4-0, 5-0 and 6-0 pass an empty size key to the lookup.
    ''' </summary>
    Private Function GetBypassHardwarePrice(ByVal oCommon As AVSACommon, ByVal oWindow As Window) As Single

        Dim dPrice As Single = 0
        Dim sPanelThickness As String
        Dim sNominalSize As String
        Dim sNominalSizeDB As String

        sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

        sNominalSizeDB = ""

        If sNominalSize.StartsWith("4-0") Then
            sNominalSizeDB = "4-0"
        ElseIf sNominalSize.StartsWith("5-0") Then
            sNominalSizeDB = "5-0"
        ElseIf sNominalSize.StartsWith("6-0") Then
            sNominalSizeDB = "6-0"
        End If

        ' The lookup runs for every window passed in; this method does not check the door kind.
        dPrice = oWindow.LookupPricingAttr(sNominalSizeDB, "391", sPanelThickness, "-")

        Return dPrice
    End Function

    ''' <summary>
    ''' Prices the astragal by door height, panel thickness and astragal species. The height is
    ''' taken from the nominal size suffix, so "2-6x7-0" gives "7-0". Any other suffix passes an
    ''' empty height key to the lookup.
    ''' </summary>
    Private Function GetInteriorDoorAstragalPrice(ByVal oCommon As AVSACommon, ByVal oWindow As Window) As Single

        Dim dPrice As Single = 0
        Dim sPanelThickness As String
        Dim sNominalSize As String
        Dim sAstragalSpecies As String
        Dim sDoorSize As String

        sPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        sDoorSize = ""
        sAstragalSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Astragal Species", True, "")

        If sNominalSize.EndsWith("6-8") Then
            sDoorSize = "6-8"
        ElseIf sNominalSize.EndsWith("7-0") Then
            sDoorSize = "7-0"
        ElseIf sNominalSize.EndsWith("8-0") Then
            sDoorSize = "8-0"
        End If

        dPrice = oWindow.LookupPricingAttr(sDoorSize, "396", sPanelThickness, sAstragalSpecies)

        Return dPrice

    End Function


End Class
