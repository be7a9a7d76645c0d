' Assigns short tenon codes to window parts and filters tables of candidate stocked parts for
' those parts. GetTenonTypeForExtrusionSmartPartNumber builds a code from the part description,
' the "Sash Hinging" instruction and assembly names. For double sliders it does this by calling
' TranslateTenonTypes_SlidingWindows once for each of twelve candidate codes. The two
' GetStockedFinishedParts_ routines remove rows in place from the DataTable they receive. One
' works from " I/P ", " H/P " and " LVL " markers in the Description column of stile parts; the
' other compares the Manufacturing Process column with a process code derived from the template
' name, species and window type.
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Returns True when the part description fits the requested tenon code under the assembly's
    ''' hinging, and False for a window that is neither a double nor a triple slider, for an
    ''' unlisted code and for an unlisted hinging value. String.Contains is case-sensitive, so "top
    ''' rail" does not match "Top". Example: code "BLS" with "Operating - Primary Right" accepts any
    ''' description containing "Top" or "Head".
    ''' </summary>
    Private Function TranslateTenonTypes_SlidingWindows(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strTenonType As String) As Boolean

        ' Nothing sets this to True, so every path that does not return early ends with False.
        Dim assignTenon As Boolean = False

        If CC_IsDoubleSlider(oWindow) = False And CC_IsTripleSlider(oWindow) = False Then
            Return False
        End If

        ' Hinging is read from the assembly, not from the part, so every part of one sash is
        ' judged against the same hinging value.
        Dim slashHinging As String = GetInstructionValues(oAssembly.Instructions.Item("Sash Hinging"))

        Dim tenonType As String = strTenonType

        Select Case tenonType
            Case "BLS"
                ' The "Primary" hinging values go with the BLS, BRS, OTR, OBR, OLS, ORS and OCR
                ' codes. The plain "Operating - Right", "Operating - Left" and "Stationary" values
                ' go with TLS, TRS, STR, SBR, SLS, SRS and SCR.
                Select Case slashHinging
                    Case "Operating - Primary Right"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                    Case "Operating - Primary Left"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                End Select
            Case "BRS"
                Select Case slashHinging
                    Case "Operating - Primary Right"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                    Case "Operating - Primary Left"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                End Select
            Case "TLS"
                Select Case slashHinging
                    Case "Operating - Right"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                    Case "Operating - Left"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                End Select
            Case "TRS"
                Select Case slashHinging
                    Case "Operating - Right"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                    Case "Operating - Left"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                End Select
            Case "OTR"
                Select Case slashHinging
                    Case "Operating - Primary Right", "Operating - Primary Left"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "OBR"
                Select Case slashHinging
                    Case "Operating - Primary Right", "Operating - Primary Left"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "STR"
                Select Case slashHinging
                    Case "Operating - Right", "Operating - Left", "Stationary"
                        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
                            Return True
                        End If
                End Select
            Case "SBR"
                Select Case slashHinging
                    Case "Operating - Right", "Operating - Left", "Stationary"
                        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
                            Return True
                        End If
                End Select
            Case "OLS"
                Select Case slashHinging
                    Case "Operating - Primary Right", "Operating - Primary Left"
                        If oPart.Description.Contains("Left") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "ORS"
                Select Case slashHinging
                    Case "Operating - Primary Right", "Operating - Primary Left"
                        If oPart.Description.Contains("Right") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "SLS"
                Select Case slashHinging
                    Case "Operating - Right", "Stationary"
                        If oPart.Description.Contains("Left") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "SRS"
                Select Case slashHinging
                    Case "Operating - Left", "Stationary"
                        If oPart.Description.Contains("Right") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "OCR"
                Select Case slashHinging
                    Case "Operating - Primary Right"
                        If oPart.Description.Contains("Right") Then
                            Return True
                        End If
                    Case "Operating - Primary Left"
                        If oPart.Description.Contains("Left") Then
                            Return True
                        End If
                    Case Else
                End Select
            Case "SCR"
                Select Case slashHinging
                    Case "Operating - Left", "Stationary"
                        ' Select Case runs only the first Case that matches, so "Stationary"
                        ' always ends up here, and here either side is accepted. Example:
                        ' "Stationary" with "Right Stile" returns True in this branch. The Case
                        ' below is reached only for "Operating - Right".
                        If oPart.Description.Contains("Left") Or (slashHinging = "Stationary" And oPart.Description.Contains("Right")) Then
                            Return True
                        End If
                    Case "Operating - Right", "Stationary"
                        If oPart.Description.Contains("Right") Then
                            Return True
                        End If
                    Case Else
                End Select
            ' ST and RL ignore hinging, so any double- or triple-slider part whose description
            ' contains "Rail" qualifies for ST.
            Case "ST"
                If oPart.Description.Contains("Rail") Then
                    Return True
                End If
            Case "RL"
                If oPart.Description.Contains("Stile") Then
                    Return True
                End If
        End Select

        Return assignTenon

    End Function

    ''' <summary>
    ''' Returns a tenon code, or "None" when no rule matches. A double slider that is not a triple
    ''' slider is matched through the sliding-window translator. Every other window is matched
    ''' through description keywords and assembly names. Both paths then fall back to the sill and
    ''' head codes.
    ''' </summary>
    Private Function GetTenonTypeForExtrusionSmartPartNumber(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart) As String

        Dim strSPN As String = "None"
        Dim strDescription As String = oPart.Description
        ' The parent assembly is only read in the branch for windows that are not double sliders,
        ' where its Name is compared with "Sash - Bottom" and "Sash - Top".
        Dim oParentAssembly As CommonLibrary.MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)

        'Assign the tenon type and return

        If CC_IsDoubleSlider(oWindow) = True And CC_IsTripleSlider(oWindow) = False Then

            ' Each successful call overwrites strSPN, so when several codes match, the last one in
            ' this sequence wins. Example: "Top Rail" with "Operating - Primary Right" matches BLS
            ' first and then OTR, so the result is OTR.
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "BLS") Then
                strSPN = "BLS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "BRS") Then
                strSPN = "BRS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "TLS") Then
                strSPN = "TLS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "TRS") Then
                strSPN = "TRS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "OTR") Then
                strSPN = "OTR"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "OBR") Then
                strSPN = "OBR"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "STR") Then
                strSPN = "STR"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "SBR") Then
                strSPN = "SBR"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "OLS") Then
                strSPN = "OLS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "ORS") Then
                strSPN = "ORS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "SLS") Then
                strSPN = "SLS"
            End If
            If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, "SRS") Then
                strSPN = "SRS"
            End If

            ' When no sliding code matched, a side is taken from the description or from the
            ' part's "Tenon Type" instruction, and Left is tested before Right.
            If strSPN = "None" Then
                If strDescription.Contains("Left") Or (GetInstructionValues(oPart.Instructions.Item("Tenon Type")) = "Left") Then
                    strSPN = "LS"
                ElseIf strDescription.Contains("Right") Or (GetInstructionValues(oPart.Instructions.Item("Tenon Type")) = "Right") Then
                    strSPN = "RS"
                End If
            End If

        Else  'Not double slider

            ' Rules are tried in order: bottom sash before top sash, and Left before Right, with
            ' the description deciding the side. A sash counts as bottom or top when the parent's
            ' name equals "Sash - Bottom"/"Sash - Top" or the own assembly's name contains
            ' "Bottom"/"Top". Example: "Left Stile" under parent "Sash - Bottom" gives BLS even if
            ' the assembly name contains "Top".
            If (strDescription.Contains("Left") And (oParentAssembly.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom"))) Then
                strSPN = "BLS"
            ElseIf (strDescription.Contains("Right") And (oParentAssembly.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom"))) Then
                strSPN = "BRS"


            ElseIf (strDescription.Contains("Left") And (oParentAssembly.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) Then
                strSPN = "TLS"
            ElseIf (strDescription.Contains("Right") And (oParentAssembly.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) Then
                strSPN = "TRS"


            ElseIf (strDescription.Contains("Left") Or (GetInstructionValues(oPart.Instructions.Item("Tenon Type")) = "Left")) Then
                ' Side-only codes are reached only when no sash position was found. Here the
                ' "Tenon Type" instruction can also supply the side.
                strSPN = "LS"
            ElseIf (strDescription.Contains("Right") Or (GetInstructionValues(oPart.Instructions.Item("Tenon Type")) = "Right")) Then
                strSPN = "RS"


            ElseIf (strDescription.Contains("Stile")) Then
                strSPN = "ST"
            ElseIf (strDescription.Contains("Rail") Or strDescription.Contains("Checkrail")) Then
                ' Contains is case-sensitive, so "Checkrail" has to be tested on its own; it does
                ' not contain "Rail".
                strSPN = "RL"
            End If

        End If

        ' This fallback runs after both branches, with sill/bottom tested before head/top.
        ' Example: "Head Jamb" on a window that is not a double slider contains no Left, Right,
        ' Stile or Rail and so becomes HD.
        If strSPN = "None" Then
            If strDescription.Contains("Sill") Or strDescription.Contains("Bottom") Then
                strSPN = "SL"
            ElseIf strDescription.Contains("Head") Or strDescription.Contains("Top") Then
                strSPN = "HD"
            End If
        End If

        Return strSPN

    End Function

    ''' <summary>
    ''' Narrows the candidate rows in oDT for stile parts. lstImpact holds markers of which a row
    ''' must contain at least one; lstHPOrLVL holds markers that get a row removed. Parts that are
    ''' not stiles, and profiles not listed below, leave both lists empty, so the table is not
    ''' changed.
    ''' </summary>
    Private Sub GetStockedFinishedParts_CheckDescriptions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oDT As DataTable)

        If oDT IsNot Nothing Then
            ' An empty table, or one without a Description column, is left untouched.
            If oDT.Rows.Count = 0 Then Return
            If oDT.Columns("Description") Is Nothing Then Return

            Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
            Dim strProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
            Dim bIsHighPerformance As Boolean
            Dim bIsImpact As Boolean
            Dim bIsAllStat As Boolean
            Dim strPanelHinging As String
            Dim lstImpact As List(Of String) = New List(Of String)
            Dim lstHPOrLVL As List(Of String) = New List(Of String)

            ' Performance, impact, all-stationary and panel hinging are only looked up for stile
            ' parts, since only they are filtered.
            If strPartType.Contains("Stile") Then

                bIsHighPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance").Contains("High Performance")
                bIsImpact = CC_IsImpact(oWindow)
                bIsAllStat = CC_IsAllStat(oWindow)
                strPanelHinging = GetInstructionValues(oAssembly.Instructions.Item("Panel Hinging"))

                Select Case strProfile

                    Case "1602", "1616"
                        If bIsImpact Or bIsHighPerformance Then
                            ' The required-marker path applies to folding units, and to exterior
                            ' doors that are not all-stationary and have no "Stat" in Panel
                            ' Hinging. Exit Select then skips the exclusion list. Otherwise the
                            ' code falls through and excludes all three markers, which leaves only
                            ' plain stock rows.
                            If CC_IsFoldingDoorOrWindow(oWindow) OrElse (CC_IsExteriorDoor(oWindow) AndAlso Not (bIsAllStat Or strPanelHinging.Contains("Stat"))) Then
                                ' Impact takes precedence: an impact unit requires " I/P ", while
                                ' a high-performance unit that is not impact requires " LVL ". The
                                ' outer test ensures that one of the two is added.
                                If bIsImpact Then
                                    lstImpact.Add(" I/P ")
                                    Exit Select
                                Else
                                    If bIsHighPerformance Then
                                        lstImpact.Add(" LVL ")
                                        Exit Select
                                    End If
                                End If
                            End If
                        End If
                        lstHPOrLVL.Add(" LVL ")
                        lstHPOrLVL.Add(" H/P ")
                        lstHPOrLVL.Add(" I/P ")

                    Case "1609", "1709", "6484", "6485"
                        If bIsImpact Or bIsHighPerformance Then
                            If CC_IsFoldingDoorOrWindow(oWindow) OrElse (CC_IsExteriorDoor(oWindow) AndAlso Not (bIsAllStat Or strPanelHinging.Contains("Stat"))) Then
                                lstImpact.Add(" LVL ")
                                Exit Select
                            End If
                        End If
                        lstHPOrLVL.Add(" LVL ")
                        lstHPOrLVL.Add(" H/P ")
                        lstHPOrLVL.Add(" I/P ")

                    Case "1974"
                        ' These profiles require " LVL " only for folding units; exterior doors
                        ' get no special case and fall to the exclusion list.
                        If (bIsImpact Or bIsHighPerformance) AndAlso CC_IsFoldingDoorOrWindow(oWindow) Then
                            lstImpact.Add(" LVL ")
                        Else
                            lstHPOrLVL.Add(" LVL ")
                            lstHPOrLVL.Add(" H/P ")
                            lstHPOrLVL.Add(" I/P ")
                        End If

                    Case "1972", "7516", "7517"
                        If (bIsImpact Or bIsHighPerformance) AndAlso CC_IsFoldingDoorOrWindow(oWindow) Then
                            lstImpact.Add(" LVL ")
                        Else
                            lstHPOrLVL.Add(" LVL ")
                            lstHPOrLVL.Add(" H/P ")
                            lstHPOrLVL.Add(" I/P ")
                        End If

                    Case Else

                End Select

            End If

            If lstImpact.Count > 0 Or lstHPOrLVL.Count > 0 Then

                Dim bHaveImpact As Boolean = False
                Dim bHaveHighPerformance As Boolean = False
                Dim bHaveLVL As Boolean = False
                Dim bHaveStockFinished As Boolean = False
                Dim strDescription As String

                ' Each row is counted in exactly one category, by the first marker found in the
                ' order I/P, H/P, LVL; a row with none counts as stock finished. Example: a
                ' description with both " I/P " and " LVL " counts as impact only.
                For iRow As Integer = oDT.Rows.Count - 1 To 0 Step -1
                    strDescription = CType(oDT.Rows(iRow).Item("Description"), String)
                    If strDescription.Contains(" I/P ") Then
                        bHaveImpact = True
                    Else
                        If strDescription.Contains(" H/P ") Then
                            bHaveHighPerformance = True
                        Else
                            If strDescription.Contains(" LVL ") Then
                                bHaveLVL = True
                            Else
                                bHaveStockFinished = True
                            End If
                        End If
                    End If
                Next

                ' If LVL is required but no row was classed as LVL, the requirement is widened to
                ' H/P when H/P rows exist, or else to I/P. If neither exists, the list stays as it
                ' is and every row with a description is removed.
                If lstImpact.Contains(" LVL ") And Not bHaveLVL Then
                    If bHaveHighPerformance Then
                        lstImpact.Add(" H/P ")
                    Else
                        If bHaveImpact Then
                            lstImpact.Add(" I/P ")
                        End If
                    End If
                End If
                ' This widens a required H/P in the same way, to LVL rows and then to I/P rows.
                If lstImpact.Contains(" H/P ") And Not bHaveHighPerformance Then
                    If bHaveLVL Then
                        lstImpact.Add(" LVL ")
                    Else
                        If bHaveImpact Then
                            lstImpact.Add(" I/P ")
                        End If
                    End If
                End If
                ' When every row carries a marker, one exclusion is lifted so those rows survive.
                ' The first marker present is chosen, in the order LVL, H/P, I/P. Example: a table
                ' holding only " LVL " and " H/P " rows drops " LVL " from the exclusions, keeps
                ' the LVL rows and removes the H/P rows.
                If Not bHaveStockFinished Then
                    If lstHPOrLVL.Contains(" LVL ") And bHaveLVL Then
                        lstHPOrLVL.Remove(" LVL ")
                    Else
                        If lstHPOrLVL.Contains(" H/P ") And bHaveHighPerformance Then
                            lstHPOrLVL.Remove(" H/P ")
                        Else
                            If lstHPOrLVL.Contains(" I/P ") And bHaveImpact Then
                                lstHPOrLVL.Remove(" I/P ")
                            End If
                        End If
                    End If
                End If

            End If

            ' Rows with a null or empty description are never removed. The loop runs backwards so
            ' RemoveAt does not shift rows that are still to be visited.
            If lstImpact.Count > 0 Or lstHPOrLVL.Count > 0 Then
                Dim strDescription As String
                For iRow As Integer = oDT.Rows.Count - 1 To 0 Step -1
                    strDescription = CType(oDT.Rows(iRow).Item("Description"), String)
                    If Not String.IsNullOrEmpty(strDescription) Then
                        If lstImpact.Count > 0 Then
                            Dim bHaveStr As Boolean = False
                            For Each str As String In lstImpact
                                ' Markers carry surrounding spaces, so they only match as separate
                                ' words inside a description, not at its very start or end.
                                If strDescription.Contains(str) Then
                                    bHaveStr = True
                                    Exit For
                                End If
                            Next
                            If Not bHaveStr Then
                                oDT.Rows.RemoveAt(iRow)
                                ' Continue For skips the exclusion check, because after RemoveAt
                                ' the index iRow no longer refers to this row.
                                Continue For
                            End If
                        End If
                        If lstHPOrLVL.Count > 0 Then
                            Dim bHaveStr As Boolean = False
                            For Each str As String In lstHPOrLVL
                                If strDescription.Contains(str) Then
                                    bHaveStr = True
                                    Exit For
                                End If
                            Next
                            If bHaveStr Then
                                oDT.Rows.RemoveAt(iRow)
                                Continue For
                            End If
                        End If
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Derives the part's manufacturing process code and then keeps only the oDT rows whose
    ''' Manufacturing Process matches it. "(N)" and "(SG)" rows may stay as substitutes for "(F)"
    ''' and "(G)" parts.
    ''' </summary>
    Private Sub GetStockedFinishedParts_CheckManufacturingProcess(ByVal Common As VSACommon, ByVal oWIndow As AWindow, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oDT As DataTable)

        Dim strTemplateName As String = GetInstructionValues(oPart.Instructions.Item("Template Name"))
        ' The process stays an empty string unless the template name yields one. In that case only
        ' rows whose process compares equal to that empty value survive the final loop.
        Dim strManufacturingProcess As String = ""

        Dim strSpecies As String = GetInstructionValues(oPart.Instructions.Item("Alternate Species for Lookup"))

        ' Each piece after a "(" that ends in ")" gives a process, and the last such piece wins.
        ' Example: "Rail (A) Stile (M)" splits into "Rail ", "A) Stile " and "M)", giving "(M)".
        If strTemplateName.Length > 3 And strTemplateName.Contains("(") Then

            Dim arrSplit() As String = Split(strTemplateName, "(")

            For Each substr As String In arrSplit

                If substr.EndsWith(")") Then
                    strManufacturingProcess = "(" & substr
                End If

            Next

            ' These suffix rules override the split result. A stile "(M)" in Vertical Grain Fir
            ' becomes "(SG)", as does a stile "(M)" or "(G)" in any species other than "Pine" or
            ' empty.
            If strTemplateName.EndsWith("(VGF)") Then
                strManufacturingProcess = "(VGF)"

            ElseIf (strTemplateName.EndsWith(" Stile (M)")) And (strSpecies = "Vertical Grain Fir") Then
                strManufacturingProcess = "(SG)"

            ElseIf ((strTemplateName.EndsWith(" Stile (M)")) Or (strTemplateName.EndsWith(" Stile (G)"))) AndAlso
                (Not (strSpecies = "Pine" Or strSpecies = "")) Then
                strManufacturingProcess = "(SG)"

            End If

        End If

        ' Profile is read only when the Unit group and its Profile question exist and the question
        ' is visible. Otherwise it stays "", so every SPSS test is false.
        Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWIndow, "Unit", "Sash Material")
        Dim strProfile As String = ""

        If Not oWIndow.QuestionGroups("Unit") Is Nothing Then
            If Not oWIndow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                If oWIndow.QuestionGroups("Unit").Questions("Profile").Visible Then
                    strProfile = oWIndow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                End If
            End If
        End If

        Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))

        ' Stile parts qualify only with extruded sash material on the listed door or multi-slide
        ' types, or with an SPSS profile. SPSS rails qualify whatever the sash material.
        Dim bIsVerticalGrainFir As Boolean = strPartType.Contains("Stile") And (strSashMaterial = "Extruded") And (CC_IsExteriorDoor(oWIndow) Or CC_IsSlidingDoor(oWIndow) Or CC_IsFoldingDoorOrWindow(oWIndow) Or CC_IsMultiSlide(oWIndow) Or CC_IsSwingingDoorTransom(oWIndow) Or (strProfile.Contains("SPSS")))
        If (strProfile.Contains("SPSS")) And (strPartType.Contains("Rail")) Then
            bIsVerticalGrainFir = True
        End If
        Dim bIsVerticalGrainFir_Jamb As Boolean = strPartType.Contains("Jamb") And (CC_IsExteriorDoor(oWIndow) Or CC_IsSlidingDoor(oWIndow) Or CC_IsFoldingDoor(oWIndow) Or CC_IsMultiSlide(oWIndow) Or CC_IsSwingingDoorTransom(oWIndow) Or (strProfile.Contains("SPSS")))

        ' A derived "(N)" becomes "(G)" when the alternate species is anything but "Pine", or for
        ' SPSS rails even in Pine. The Is Nothing test comes before the .Value read. The jamb rule
        ' is considered only when this branch is not taken.
        If bIsVerticalGrainFir And strManufacturingProcess = "(N)" And Not (oPart.Instructions.Item("Alternate Species for Lookup") Is Nothing) Then

            If Not (oPart.Instructions.Item("Alternate Species for Lookup").Value = "Pine") Then
                strManufacturingProcess = "(G)"
            ElseIf (strProfile.Contains("SPSS")) And (strPartType.Contains("Rail")) Then
                strManufacturingProcess = "(G)"
            End If

        ElseIf bIsVerticalGrainFir_Jamb And Not (oPart.Instructions.Item("Alternate Species for Lookup") Is Nothing) Then

            ' Jamb parts in any species other than Pine get "(N)" whatever was derived, for
            ' example "(G)" becomes "(N)".
            If Not (oPart.Instructions.Item("Alternate Species for Lookup").Value = "Pine") Then
                strManufacturingProcess = "(N)"
            End If

        ElseIf (strManufacturingProcess = "(VGF)") Then

            ' A "(VGF)" template code is stored as "(N)" when neither rule above applies.
            strManufacturingProcess = "(N)"

        End If

        Dim strValue As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
        Dim bIsGlassTie As Boolean = False
        If strValue = "2026" Then
            bIsGlassTie = True
        End If

        ' The loop runs from the last row back, so RemoveAt only shifts rows that have already
        ' been checked.
        For iRow As Integer = oDT.Rows.Count - 1 To 0 Step -1
            ' When the part needs "(F)" or "(G)", an "(N)" or "(SG)" row is kept as a
            ' substitute. It is dropped only if another row of the same Part Length already
            ' carries the part's own process. All other rows must match the part's process exactly.
            ' Example: for a "(G)" part with rows 96 (N), 96 (G) and 84 (SG), only 96 (N) is
            ' removed.
            If (oDT.Rows(iRow).Item("Manufacturing Process") = "(N)" Or oDT.Rows(iRow).Item("Manufacturing Process") = "(SG)") _
                And (strManufacturingProcess = "(F)" Or strManufacturingProcess = "(G)") Then

                Dim bRemove As Boolean = False
                ' The inner scan covers every row still in the table, including rows not yet
                ' visited by the outer loop. The matching row it finds carries the part's own
                ' process and is therefore kept by the outer loop.
                For iRowRemove As Integer = oDT.Rows.Count - 1 To 0 Step -1
                    If ((iRow <> iRowRemove) _
                        AndAlso (oDT.Rows(iRowRemove).Item("Manufacturing Process") = strManufacturingProcess) _
                        AndAlso (oDT.Rows(iRow).Item("Part Length") = oDT.Rows(iRowRemove).Item("Part Length"))) Then
                        bRemove = True
                        Exit For
                    End If
                Next
                If bRemove Then
                    oDT.Rows.RemoveAt(iRow)
                End If

            ElseIf oDT.Rows(iRow).Item("Manufacturing Process") <> strManufacturingProcess Then
                ' Every other mismatch is removed, including "(N)" and "(SG)" rows when the part's
                ' process is neither "(F)" nor "(G)". Example: a "(M)" part loses its "(N)" rows.
                oDT.Rows.RemoveAt(iRow)
            End If
        Next

    End Sub

End Class
