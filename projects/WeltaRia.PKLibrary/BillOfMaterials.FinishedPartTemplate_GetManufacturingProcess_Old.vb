' Narrows a table of candidate manufacturing processes for one bill-of-materials part down to a
' single row. Rows are first filtered by whether the part has a radius, and if exactly one row is
' left the table is kept as it is. Otherwise, fingerjoint, species and grain-direction settings
' are derived from the assembly instructions, the part instructions and the window's question
' answers. Each remaining row is then tested in table order and may overwrite the one chosen
' process text, so later qualifying rows usually win and row order affects the result. Finally,
' every row whose process text differs from the chosen text is deleted from the table in place.
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.WindowClassLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' The table is changed in place and is the method's main output; the only other effect is a
    ''' possible new "Sash Fingerjoints" instruction on the assembly. Rows are read through their
    ''' "Manufacturing Process" and "Part Type" columns, and process text is split on " - " into a
    ''' code and a description.
    ''' </summary>
    Private Sub FinishedPartTemplate_GetManufacturingProcess_Old(ByVal Common As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal oDT As DataTable)

        ' Holds the full process text of the row chosen so far. An empty value means no row has
        ' qualified yet, and the final loop compares every row against it.
        Dim strSingleRemainingProcess As String

        ' Fingerjoint flag for frame and mull parts. It starts from the assembly's frame
        ' instruction and may later be forced to "Yes" or "No" by the unit-wide fingerjoint
        ' answer.
        Dim strMainEntranceStepFingerjoints As String
        Dim strFingerjointFrame As String
        Dim strComponentFingerjoints As String

        Dim strSpecies As String
        Dim strInteriorSpecies As String
        Dim strExteriorSpecies As String
        Dim strInteriorFinish As String
        Dim strExteriorFinish As String

        Dim strExteriorCasingFingerjoints As String
        Dim strFingerjoints As Object
        Dim strPartSerieslist As String
        Dim strSashFingerjoints As String
        Dim strFSC As Object
        Dim strFunction As String
        Dim strPartOrientation As String

        ' True when grain direction matters for this part. This lets N and G rows take over even
        ' after another row has been chosen.
        Dim blnSpeciesDirectionPreferred As Boolean
        Dim blnMullCover As Boolean

        Dim strHeadJambFingerjoints As String
        Dim strSideJambFingerjoints As String
        Dim strSillFingerjoints As String
        Dim strBlindstopFingerjoints As String

        'Find matches for current entry and remove rows that don't apply.

        'Remove radius rows if the part doesn't have a radius.
        For ixRow As Integer = oDT.Rows.Count - 1 To 0 Step -1
            ' The loop runs backwards so RemoveAt can delete rows without shifting the indexes
            ' still to be visited. A row survives only when its radius-ness matches the part; for
            ' example, a part with a "Radius" instruction keeps only rows whose text contains
            ' "Radius".
            Dim blnRemoveRow As Boolean = False
            If oDT.Rows(ixRow)("Manufacturing Process") IsNot Nothing Then
                If oDT.Rows(ixRow)("Manufacturing Process").ToString().Contains("Radius") Then         'rows with radius options
                    If oPart.Instructions("Radius") Is Nothing Then                                     'part doesn't have a radius
                        blnRemoveRow = True
                    End If
                ElseIf oPart.Instructions("Radius") IsNot Nothing Then                                      'row without radius and part has radius remove row
                    blnRemoveRow = True
                End If
            End If
            If blnRemoveRow Then oDT.Rows.RemoveAt(ixRow)
        Next

        strSingleRemainingProcess = ""                          'Needs to be reset for each part
        ' With one row left, the method returns and that row stays. With zero rows it carries on,
        ' and the final loop has nothing to delete.
        If oDT.Rows.Count = 1 Then
            Exit Sub                            'only one entry no need to process
        End If

        strMainEntranceStepFingerjoints = GetInstructionValues(oAssembly.Instructions("Frame Fingerjoints"))
        strFingerjointFrame = GetInstructionValues(oAssembly.Instructions("Fingerjoint Frame"))
        ' Falls back to the "Fingerjoint Frame" instruction when "Frame Fingerjoints" yields an
        ' empty value.
        If strMainEntranceStepFingerjoints = "" Then
            strMainEntranceStepFingerjoints = strFingerjointFrame
        End If
        strSashFingerjoints = GetInstructionValues(oAssembly.Instructions("Fingerjoint Sash"))
        strExteriorCasingFingerjoints = GetInstructionValues(oAssembly.Instructions("Exterior Casing/Accessories Fingerjoints"))
        ' The component and unit-wide fingerjoint settings, and the FSC setting, come from the
        ' window's question answers rather than from BOM instructions.
        strComponentFingerjoints = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Fingerjoints", True, "")
        strFingerjoints = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True, "")
        strFSC = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "FSC Unit", True, "")

        strPartSerieslist = ""
        ' The series list is read only when the Unit group and its Profile question exist and the
        ' question is visible. Otherwise it stays empty, so the "SPSS" test below is false.
        If oWindow.QuestionGroups("Unit") IsNot Nothing Then
            If oWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                    strPartSerieslist = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                End If
            End If
        End If
        ' Stile parts on the listed door types, or on series containing "SPSS", prefer grain
        ' direction. VB's And/Or do not short-circuit, so every door-type check is evaluated.
        blnSpeciesDirectionPreferred = (GetInstructionValues(oPart.Instructions("Part Type")).Contains("Stile") And _
                                        (CSSharedFunctions.CC_IsExteriorDoor(oWindow) Or CSSharedFunctions.CC_IsSlidingDoor(oWindow) Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) Or CSSharedFunctions.CC_IsMultiSlide(oWindow) Or CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) Or strPartSerieslist.Contains("SPSS")))

        ' Rails on swinging door transoms also prefer grain direction, which can only turn the
        ' flag on here, never off.
        If GetInstructionValues(oPart.Instructions("Part Type")).Contains("Rail") And CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) Then blnSpeciesDirectionPreferred = True

        '1982 and 1987 sashes use both horizontal and vertical grain fir.
        If GetInstructionValues(oPart.Instructions("Profile")) = "1982" Or GetInstructionValues(oPart.Instructions("Profile")) = "1987" Then
            blnSpeciesDirectionPreferred = True
        End If

        'Remove Finger joint instruction values based on Frame fingerjoints value if the part is a visible part.
        If strFingerjoints = "Entire Unit No Fingerjoints (visible parts)" Then
            If GetInstructionValues(oPart.Instructions("Non-Visible Part")) = "True" Then
                strSashFingerjoints = "Yes"
                strMainEntranceStepFingerjoints = "Yes"
                strExteriorCasingFingerjoints = "Yes"
            Else
                strSashFingerjoints = "No"
                strMainEntranceStepFingerjoints = "No"
                strExteriorCasingFingerjoints = "No"
            End If
            'Remove Finger joint instruction values based on Frame fingerjoints value if there are no fingerjoints.
        ElseIf strFingerjoints = "Entire Unit No Fingerjoints" Then
            strSashFingerjoints = "No"
            strMainEntranceStepFingerjoints = "No"
            strExteriorCasingFingerjoints = "No"
        ElseIf strComponentFingerjoints = "Standard Fingerjoints" Or strFingerjoints = "Standard Fingerjoints" Then
            strSashFingerjoints = "Yes"
            strMainEntranceStepFingerjoints = "Yes"
            strExteriorCasingFingerjoints = "Yes"
        ElseIf strFingerjoints = "Specify Fingerjoint Options" Then
            If strMainEntranceStepFingerjoints = "No" Then
                strMainEntranceStepFingerjoints = "No"
            Else
                ' Any frame value other than "No", including empty, becomes "Yes" under the
                ' per-member option.
                strMainEntranceStepFingerjoints = "Yes"
            End If

            ' A "No" answer for stiles turns sash fingerjoints off; any other answer leaves the
            ' assembly's sash value unchanged.
            Dim strFingerjointStiles As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")
            If strFingerjointStiles = "No" Then
                strSashFingerjoints = "No"
            End If

            ' Only the Frame assembly checks member-specific answers, and the first matching rule
            ' turns frame fingerjoints off for this part. For example, Part Type "Jamb" with an
            ' orientation containing "Left" is governed by the side jamb answer.
            If oAssembly.Name = "Frame" Then
                strFunction = GetInstructionValues(oPart.Instructions("Part Type"))
                strPartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))

                strHeadJambFingerjoints = GetInstructionValues(oAssembly.Instructions("Fingerjoint Head Jamb"))
                strSideJambFingerjoints = GetInstructionValues(oAssembly.Instructions("Fingerjoint Side Jamb"))
                strSillFingerjoints = GetInstructionValues(oAssembly.Instructions("Fingerjoint Sill"))
                strBlindstopFingerjoints = GetInstructionValues(oAssembly.Instructions("Fingerjoint Blindstop"))
                If strHeadJambFingerjoints = "No" And strFunction = "Jamb" And strPartOrientation = "Head" Then
                    strMainEntranceStepFingerjoints = "No"
                ElseIf strSideJambFingerjoints = "No" And strFunction = "Jamb" And (strPartOrientation.Contains("Left") Or strPartOrientation.Contains("Right")) Then
                    strMainEntranceStepFingerjoints = "No"
                ElseIf strSillFingerjoints = "No" And strFunction = "Jamb" And strPartOrientation = "Sill" Then
                    strMainEntranceStepFingerjoints = "No"
                ElseIf strBlindstopFingerjoints = "No" And strFunction = "Blindstop" Then
                    strMainEntranceStepFingerjoints = "No"
                End If
            End If

        Else
            ' When no unit-wide fingerjoint option matched, the stile answer still applies to the
            ' sash flag.
            Dim strFingerjointStiles As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")
            If strFingerjointStiles = "No" Then
                strSashFingerjoints = "No"
            End If
        End If


        ' The computed sash flag is stored on the assembly only when the instruction is absent. A
        ' value already present is kept and is not overwritten by this part's result.
        If oAssembly.Instructions("Sash Fingerjoints") Is Nothing Then
            AddNewAssembyInstruction(oAssembly, "Sash Fingerjoints", strSashFingerjoints)
        End If


        'Base value set if part entries are assigned to all parts.
        strInteriorSpecies = GetInstructionValues(oPart.Instructions("Interior Species"))
        strExteriorSpecies = GetInstructionValues(oPart.Instructions("Exterior Species"))
        strInteriorFinish = GetInstructionValues(oPart.Instructions("Interior Finish"))
        strExteriorFinish = GetInstructionValues(oPart.Instructions("Exterior Finish"))
        strSpecies = GetInstructionValues(oPart.Instructions("Species"))
        ' Species falls back to interior and then to exterior, so an empty "Species" instruction
        ' still lets the pine checks below see a species.
        If strSpecies = "" Then strSpecies = strInteriorSpecies
        If strSpecies = "" Then strSpecies = strExteriorSpecies


        If GetInstructionValues(oPart.Instructions("Profile")) = "2306" Then
            blnMullCover = True
        End If

        'Find the matching process for the current part so unwanted manufacturing processes can be removed.
        For Each drEntry As DataRow In oDT.Rows
            'Get part type.
            Dim strPartEntryType As String = ""
            If drEntry("Part Type") IsNot Nothing Then
                strPartEntryType = drEntry("Part Type").ToString()
            End If


            'Get part entries manufacturing process.
            If drEntry("Manufacturing Process") IsNot Nothing Then
                Dim strItemManufacturingProcess As String = drEntry("Manufacturing Process").ToString()
                Dim strSplit_ManuProcess() As String  'used to split process code and description.
                ' Reduces text such as "RLV - Radius Layered Veneer" to "RLV" so the blocks below
                ' compare codes. Text without " - " is compared as a whole.
                If strItemManufacturingProcess.Contains(" - ") And strItemManufacturingProcess.Length > 3 Then
                    strSplit_ManuProcess = Split(strItemManufacturingProcess, " - ")
                    strItemManufacturingProcess = Trim(strSplit_ManuProcess(0))
                End If

                ' The radius test uses the full text, not the code. The first radius row is
                ' accepted outright, and later radius rows compete with it through the flag below.
                If drEntry("Manufacturing Process").ToString().Contains("Radius") Then       'need to check for a radius
                    If strSingleRemainingProcess = "" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    Else
                        'Multiple radius entries need to be checked
                        Dim blnRadiusMfgFound As Boolean = True
                        Dim ixInstructionEntry As MultilevelBomInstruction
                        Dim ixCutLengthInstruction As MultilevelBomInstruction
                        ' The flag starts True and becomes False only when parsable radius data
                        ' shows more than one positive radius or a positive radius of 12 or less.
                        ixInstructionEntry = oPart.Instructions("Radius")
                        'Current part has a radius instruction and cut length.
                        ixCutLengthInstruction = oPart.Instructions("Cut Length")
                        ' The radius analysis runs only when both instructions exist and the cut
                        ' length is numeric. Otherwise the flag stays True, which favours RLV.
                        If ixInstructionEntry IsNot Nothing AndAlso ixCutLengthInstruction IsNot Nothing AndAlso IsNumeric(ixCutLengthInstruction.Value) Then
                            Dim lstRadiusList As List(Of Single()) = New List(Of Single())
                            Dim strRadiusList() As String
                            'A single radius value has no commas (,) or quotes (")
                            If IsNumeric(ixInstructionEntry.Value) Then
                                ' A plain numeric radius is paired with the cut length, so it goes
                                ' through the same count-and-size check as a list.
                                lstRadiusList.Add(New Single() {ixInstructionEntry.Value, ixCutLengthInstruction.Value})
                            Else
                                ' Parentheses and double quotes are stripped, then the list is
                                ' split on commas into "height@distance" items. For example,
                                ' "(10@5, 30@40)" gives pairs {10,5} and {30,40}. Items without
                                ' exactly one "@", or with non-numeric halves, are skipped.
                                strRadiusList = Split(Replace(Replace(Replace(ixInstructionEntry.Value, "(", ""), ")", ""), Chr(34), ""), ",")
                                For Each strRadiusItem As String In strRadiusList
                                    'radius values should be separated by an @ when multiple radius values are stored: heights@distance
                                    Dim srtRadiusDistanceValues() As String = Split(strRadiusItem, "@")
                                    If srtRadiusDistanceValues.Length = 2 Then
                                        'Confirm strings can be converted to numbers.
                                        If IsNumeric(srtRadiusDistanceValues(0)) AndAlso IsNumeric(srtRadiusDistanceValues(1)) Then
                                            lstRadiusList.Add(New Single() {srtRadiusDistanceValues(0), srtRadiusDistanceValues(1)})
                                        End If
                                    End If
                                Next
                            End If


                            If lstRadiusList.Count > 0 Then
                                Dim intCount As Integer = 0
                                For i As Integer = 0 To lstRadiusList.Count - 1
                                    ' Only the first element of each pair, the radius, is tested.
                                    ' With "24" the count reaches 1 and 24 > 12, so the flag stays
                                    ' True. With {10,5} it turns False at once, because 10 <= 12.
                                    ' With two radii of 20, the second pushes the count to 2,
                                    ' which also turns it False.
                                    If lstRadiusList(i)(0) > 0 Then         'only radius values greater than 0 are counted.
                                        intCount = intCount + 1
                                        If intCount > 1 Or lstRadiusList(i)(0) <= 12 Then     'Only a single radius value bigger than 12 keeps the layered veneer process.
                                            blnRadiusMfgFound = False
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                        End If

                        ' RLV replaces the current choice only while the flag is True.
                        If strItemManufacturingProcess = "RLV" Then
                            If blnRadiusMfgFound = True Then
                                strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                            End If
                        End If

                        If strItemManufacturingProcess = "RGU" Then
                            ' RGU replaces only an RLV choice, and only when the flag is False.
                            If strSingleRemainingProcess = "RLV - Radius Layered Veneer" And blnRadiusMfgFound = False Then
                                strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                            ElseIf strSingleRemainingProcess = "RGV - Radius Glue Up (with Single Layer Veneer)" Then
                                'should be handled in condition below that follows.

                            End If
                        End If
                        If strItemManufacturingProcess = "RGV" Then
                            ' RGV replaces RLV under the same condition and replaces RGU
                            ' unconditionally. So with rows RLV, RGU and RGV in that order and the
                            ' flag False, the choice ends as RGV.
                            If strSingleRemainingProcess = "RLV - Radius Layered Veneer" And blnRadiusMfgFound = False Then
                                strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                            ElseIf strSingleRemainingProcess = "RGU - Radius Glue Up" Then
                                strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                            End If
                        End If

                    End If
                End If

                If strItemManufacturingProcess = "N" Then
                    ' N wins outright for a grain-direction part with matching or "-" exterior
                    ' species and sash fingerjoints "No". Otherwise it only fills an empty choice
                    ' or replaces an F choice under the conditions below.
                    If blnSpeciesDirectionPreferred And (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And strSashFingerjoints = "No" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    ElseIf strSingleRemainingProcess = "" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    Else
                        ' N replaces F only when the main frame flag is set to something other
                        ' than "No" or empty, the species is known and neither pine nor treated as
                        ' pine, and the profile is not 2584, 4179 or 4180. Choices other than F
                        ' are left alone.
                        If (strSingleRemainingProcess = "F - Fingerjoint" AndAlso (Not (strMainEntranceStepFingerjoints = "No") And Not (strMainEntranceStepFingerjoints = "")) AndAlso Not (strSpecies.Contains("Pine") Or strSpecies = "" Or GetInstructionValues(oPart.Instructions("Treat as Pine for Fingerjoints")) = "Yes")) And GetInstructionValues(oPart.Instructions("Profile")) <> "2584" And GetInstructionValues(oPart.Instructions("Profile")) <> "4179" And GetInstructionValues(oPart.Instructions("Profile")) <> "4180" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        End If
                    End If
                End If


                If strItemManufacturingProcess = "F" Then
                    ' F rows are never chosen when the FSC answer contains "FSC".
                    If Not strFSC.contains("FSC") Then
                        ' When N is already chosen, frame fingerjoints are on and the species is
                        ' not pine, control jumps to label A. This keeps N and skips the F rules.
                        If strSingleRemainingProcess = "N - Non-fingerjoint or Solid" Then
                            If (strMainEntranceStepFingerjoints <> "No" And strMainEntranceStepFingerjoints <> "") Then
                                If Not (strSpecies.Contains("Pine") Or strSpecies = "" Or GetInstructionValues(oPart.Instructions("Treat as Pine for Fingerjoints")) = "Yes") Then
                                    GoTo A
                                End If
                            End If
                        End If
                        'Always choose F for main frame entry
                        If (strMainEntranceStepFingerjoints <> "No" And strMainEntranceStepFingerjoints <> "") And (oAssembly.Name = "Frame" Or oAssembly.Name.Contains("Mull")) Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        ElseIf (strExteriorCasingFingerjoints <> "No" And strExteriorCasingFingerjoints <> "") And oAssembly.Name = "Exterior Casing/Accessories" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()     'choose F for fingerjointed exterior casing.
                        ElseIf strMainEntranceStepFingerjoints = "" And (oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = False) And strExteriorSpecies = "Pine" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        ElseIf strFingerjoints = "Standard Fingerjoints" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        ElseIf GetInstructionValues(oPart.Instructions("Profile")) = "4179" Or GetInstructionValues(oPart.Instructions("Profile")) = "4180" Then
                            If GetInstructionValues(oPart.Instructions("Interior Species")) = "Pine" Then
                                strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                            End If
                        ElseIf strComponentFingerjoints = "Standard Fingerjoints" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        ElseIf GetInstructionValues(oPart.Instructions("Profile")) = "2584" And (strMainEntranceStepFingerjoints = "Standard Fingerjoints" Or strMainEntranceStepFingerjoints = "Yes") Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        End If
                    End If

                End If
' This label is reached both in normal order and through the GoTo above, and the G and later rules
' run in either case.
A:

                If strItemManufacturingProcess = "G" Then


                    ' A grain-direction part with a pine interior and sash fingerjoints not "No"
                    ' takes G even over an earlier choice. The next two branches only fill an
                    ' empty choice.
                    If blnSpeciesDirectionPreferred And strInteriorSpecies = "Pine" And strSashFingerjoints <> "No" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    ElseIf (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And ((blnSpeciesDirectionPreferred = True And (strSashFingerjoints <> "No")) Or (strMainEntranceStepFingerjoints <> "No" And strPartEntryType.Contains("Jamb"))) Then
                        If strSingleRemainingProcess = "" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        End If
                    ElseIf strPartEntryType.Contains("Jamb") And strFingerjoints = "Entire Unit No Fingerjoints (visible parts)" And (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") Then
                        If strSingleRemainingProcess = "" Then
                            strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                        End If
                    ElseIf strSashFingerjoints = "Yes" And (((GetInstructionValues(oPart.Instructions("Profile")) = "1070" Or GetInstructionValues(oPart.Instructions("Profile")) = "1071") And GetInstructionValues_Numeric(oPart.Instructions("Cut Length")) > 40.125) Or (GetInstructionValues(oPart.Instructions("Profile")) = "1000" And GetInstructionValues_Numeric(oPart.Instructions("Cut Length")) > 40.0625)) Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

                'SG
                If strItemManufacturingProcess = "SG" Then
                    ' SG needs identical interior and exterior species and sash fingerjoints that
                    ' are off or unset.
                    If strInteriorSpecies = strExteriorSpecies And (strSashFingerjoints = "No" Or strSashFingerjoints = "") Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

                'VGF
                If strItemManufacturingProcess = "VGF" Then
                    ' VGF depends only on the interior species value.
                    If strInteriorSpecies = "Vertical Grain Fir" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If

                End If

                'M
                If strItemManufacturingProcess = "M" Then
                    ' M needs differing species. An empty frame flag counts as on here, since only
                    ' "No" blocks it.
                    If strExteriorSpecies <> strInteriorSpecies And strMainEntranceStepFingerjoints <> "No" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

                'R
                If strItemManufacturingProcess = "R" Then
                    ' R is chosen for a finished pine exterior over the listed hardwood interiors,
                    ' or for any other real species mix unless M is already the choice.
                    If strExteriorSpecies = "Pine" And strExteriorFinish <> "Unfinished" And strExteriorFinish <> "" And (strInteriorSpecies = "Mahogany (African)" Or strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak") Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    ElseIf strInteriorSpecies <> strExteriorSpecies And strExteriorSpecies <> "-" And strSingleRemainingProcess <> "M - Mixed Species Glued (Fingerjoint Exterior)" Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

                'P
                If strItemManufacturingProcess = "P" Then
                    ' P, and Q below, are chosen whenever their row appears, unless a later row in
                    ' table order qualifies.
                    strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                End If

                'Q
                If strItemManufacturingProcess = "Q" Then
                    strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                End If

                'S
                If strItemManufacturingProcess = "S" Then
                    Dim strItemUnitType As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
                    ' S needs a single-glazed unit with differing interior and exterior species.
                    If strItemUnitType = "Single Glazed" And strExteriorSpecies <> strInteriorSpecies Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

                'T
                If strItemManufacturingProcess = "T" Then
                    Dim strItemUnitImpact As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
                    Dim strItemUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

                    ' T needs an impact or zone performance answer and none of these exclusions:
                    ' hinging "S" on the two named series, top-sash stiles, or matching interior
                    ' and exterior species of oak, white oak, sapele or maple.
                    If (strItemUnitImpact.Contains("Impact") Or strItemUnitImpact.Contains("Zone")) And Not (strItemUnitType = "S" And (oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series")) And Not (oAssembly.Name = "Sash - Top" And GetInstructionValues(oPart.Instructions("Part Type")) = "Stile") And Not ((strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak" Or strInteriorSpecies = "Sapele" Or strInteriorSpecies = "Maple") And strInteriorSpecies = strExteriorSpecies) Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    ElseIf oAssembly.Name = "Sash - Left" And GetInstructionValues(oPart.Instructions("Profile")) = "1070" And GetInstructionValues(oPart.Instructions("Part Orientation")) = "Sill" And Not ((strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak" Or strInteriorSpecies = "Sapele" Or strInteriorSpecies = "Maple") And strInteriorSpecies = strExteriorSpecies) Then
                        strSingleRemainingProcess = drEntry("Manufacturing Process").ToString()
                    End If
                End If

            End If
        Next


        'Delete the part entries that have not been qualified.
        For ixRow As Integer = oDT.Rows.Count - 1 To 0 Step -1
            ' The comparison uses the full process text. If no row qualified, the choice is empty
            ' and every row with non-empty process text is removed.
            If oDT.Rows(ixRow)("Manufacturing Process").ToString() <> strSingleRemainingProcess Then
                oDT.Rows.RemoveAt(ixRow)
            End If
        Next
    End Sub
End Class
