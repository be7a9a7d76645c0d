' Builds the question-and-answer entries that describe the grilles on one glass subunit, and
' adjusts a few description hooks inherited from NonCS_Description. The grille builder climbs from
' the given window to its top-level unit and checks an attribute lookup that must return "True".
' It then reads the unit's grille application and pattern and the glass's questions, and appends
' clsDescrQAInfoMilenix entries to the caller's list. Each entry is made by the NewQAInfo helper
' with a fixed sequence number. Most overrides pass straight to the base class; the product
' segment and duplicate removal overrides change their inputs before delegating.
Imports WeltaRia

Partial Public Class Description
    Inherits NonCS_Description

    ''' <summary>
    ''' Appends grille entries for oWindow to QAList, all in group "Lite Divisions" and keyed by the
    ''' top unit's VisualIndicator. Entries get sequences 10 through 100 in steps of 10: GAI 10,
    ''' ladder/pattern 20, hub 30, pattern configuration 40, lite divisions 50, horizontal
    ''' bring-through 60, vertical bring-through 70, pattern size 80, daylight/orientation 90, bar
    ''' size 100. The sequence advances even when an entry is skipped, so each kind keeps its slot.
    ''' A strPrintCode containing "Abbreviated" switches text to upper case or short codes. iWindow
    ''' is not read here.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo_Grilles(ByVal oCommon As WeltaRia.AVSACommon, ByVal oWindow As WeltaRia.AWindow, ByRef QAList As List(Of clsDescrQAInfoMilenix), ByVal iWindow As Integer, ByVal strPrintCode As String)
        Dim oMainUnit As Window
        oMainUnit = oWindow
        ' Walks up ParentWindow links until the root is reached, so the attribute lookups and the
        ' grille data come from the top-level unit rather than the subunit passed in.
        Do Until oMainUnit.ParentWindow Is Nothing
            oMainUnit = oMainUnit.ParentWindow
        Loop

        ' With windows present the gate is a unit-type attribute lookup. Otherwise the item is
        ' treated as an additional line item and looked up by product code. Either lookup must
        ' return exactly the string "True", or nothing is added.
        If oCommon.Windows.Count > 0 Then
            If DescBuild_ReturnUnitType_AttrLookup(oMainUnit, "DescBuild_QAListSub_Grilles") <> "True" Then
                Exit Sub
            End If
        Else
            If DescBuild_ReturnAdditionalLineItem_AttrLookup(oMainUnit, "DescBuild_QAListSub_Grilles", oCommon.ProductCode) <> "True" Then
                Exit Sub
            End If
        End If

        Dim iSubunit As Integer = 0
        Dim oSub As Window
        ' Numbers the glass subunit only when the top unit has more than one "Glass" subunit.
        ' iSubunit becomes the 1-based position of oWindow in that list, so the second of three
        ' lites becomes "Glass 2". A single lite leaves iSubunit at 0 and the name stays "Glass".
        If oWindow.SubUnitName = "Glass" Then
            If FindSubUnits(oMainUnit, "Glass").Count > 1 Then
                For Each oSub In FindSubUnits(oMainUnit, "Glass")
                    iSubunit = iSubunit + 1
                    ' Identity comparison: the loop stops on this exact object. If it is never
                    ' found, iSubunit ends equal to the subunit count.
                    If oWindow Is oSub Then
                        Exit For
                    End If
                Next
            End If
        End If

        ' fish out Grilles
        If oMainUnit.Grilleapp Is Nothing Then Exit Sub
        ' Both the grille application and the pattern are dereferenced later without further
        ' checks, so either being missing ends the method with no entries.
        If oMainUnit.Grillepattern Is Nothing Then Exit Sub

        ' Only the first glass of the window is read. A GAI of 0 also ends the method, so no
        ' entries are produced for that value.
        Dim oGlass As Glass = oWindow.glass(0)
        If oMainUnit.Grilleapp.GAI = 0 Then Exit Sub
        If oGlass Is Nothing Then Exit Sub

        ' The Grille Division Type backend name gates everything below. Empty (question absent,
        ' hidden or unanswered) or "None" suppresses every entry except the lite divisions one at
        ' sequence 50.
        Dim strLiteDivisionsResponse As String = ""
        If Not oGlass.Questions.Item("Grille Division Type") Is Nothing Then
            If oGlass.Questions.Item("Grille Division Type").Visible Then
                If Not oGlass.Questions.Item("Grille Division Type").CurrentAnswer Is Nothing Then
                    strLiteDivisionsResponse = oGlass.Questions.Item("Grille Division Type").CurrentAnswer.BackendName
                End If
            End If
        End If

        Dim q_WindowIdentifier As String
        Dim q_GroupName As String
        Dim q_SubUnitName As String
        Dim q_AnswerSequence As Integer

        ' These four values are shared by every entry the method creates; only the answer sequence
        ' and text differ between them.
        q_WindowIdentifier = oMainUnit.VisualIndicator
        q_SubUnitName = oWindow.SubUnitName
        If q_SubUnitName = "Glass" Then
            If iSubunit > 0 Then
                q_SubUnitName = q_SubUnitName & " " & CStr(iSubunit)
            End If
        End If

        q_GroupName = "Lite Divisions"
        q_AnswerSequence = 0

        ' Get GAI Value
        q_AnswerSequence = q_AnswerSequence + 10
        ' Maps the GAI number to text: 5, 10, 15 and 20 each have a full name and a short
        ' upper-case code. Any other value leaves AnswerText as the helper's empty string, but the
        ' entry is still added below.
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_GAI As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            If strPrintCode.Contains("Abbreviated") Then
                Select Case oMainUnit.Grilleapp.GAI
                    Case 0
                        q_Get_GAI.AnswerText = "NONE"
                    Case 5
                        q_Get_GAI.AnswerText = "GRL"
                    Case 10
                        q_Get_GAI.AnswerText = "GIA"
                    Case 15
                        q_Get_GAI.AnswerText = "PDL"
                    Case 20
                        q_Get_GAI.AnswerText = "TDL"
                End Select
            Else
                Select Case oMainUnit.Grilleapp.GAI
                    Case 0
                        q_Get_GAI.AnswerText = "None"
                    Case 5
                        q_Get_GAI.AnswerText = "Wood Removable Grille"
                    Case 10
                        q_Get_GAI.AnswerText = "Grids In Airspace"
                    Case 15
                        q_Get_GAI.AnswerText = "Performance Divided Lites"
                    Case 20
                        q_Get_GAI.AnswerText = "True Divided Lites"
                End Select
            End If
            QAList.Add(q_Get_GAI)
        End If

        ' Get Ladder Count
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_LadderCount As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            Dim strLadderCount As String = ""
            Dim strPatternDescription As String = ""

            ' Ladder Count counts only when the question and its answer are both visible and the
            ' answer is not "Single". Its backend name is used, upper-cased for abbreviated print
            ' codes.
            If Not oGlass.Questions.Item("Ladder Count") Is Nothing Then
                If oGlass.Questions.Item("Ladder Count").Visible Then
                    If Not oGlass.Questions.Item("Ladder Count").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Ladder Count").CurrentAnswer.Visible Then
                            If Not oGlass.Questions.Item("Ladder Count").CurrentAnswer.BackendName = "Single" Then
                                strLadderCount = oGlass.Questions.Item("Ladder Count").CurrentAnswer.BackendName
                                If strPrintCode.Contains("Abbreviated") Then
                                    strLadderCount = strLadderCount.ToUpper
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The grille pattern's display name is always read here, because the earlier check
            ' guarantees Grillepattern is present.
            strPatternDescription = oMainUnit.Grillepattern.DisplayName
            If strPrintCode.Contains("Abbreviated") Then
                strPatternDescription = strPatternDescription.ToUpper
            End If


            ' Joins ladder and pattern with one space only when both are present: ladder "A" and
            ' pattern "B" give "A B". A lone value is used as is, and the entry is added only if
            ' something remains.
            If strLadderCount <> "" And strPatternDescription <> "" Then
                strLadderCount = strLadderCount & " " & strPatternDescription
            ElseIf strLadderCount <> "" Or strPatternDescription <> "" Then
                strLadderCount = strLadderCount & strPatternDescription
            End If

            If strLadderCount <> "" Then
                q_Get_LadderCount.AnswerText = strLadderCount
                QAList.Add(q_Get_LadderCount)
            End If
        End If

        ' Get Hub Type
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_HubType As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            ' Hub Type uses the answer's DisplayName rather than its backend name, and is added
            ' only when question and answer are both visible.
            If Not oGlass.Questions.Item("Hub Type") Is Nothing Then
                If oGlass.Questions.Item("Hub Type").Visible Then
                    If Not oGlass.Questions.Item("Hub Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Hub Type").CurrentAnswer.Visible Then
                            q_Get_HubType.AnswerText = oGlass.Questions.Item("Hub Type").CurrentAnswer.DisplayName
                            If strPrintCode.Contains("Abbreviated") Then
                                q_Get_HubType.AnswerText = q_Get_HubType.AnswerText.ToUpper
                            End If
                            QAList.Add(q_Get_HubType)
                        End If
                    End If
                End If
            End If
        End If

        ' Get Pattern Configuration
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_PatternConfiguration As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            ' Pattern Configuration follows the same rule as Hub Type: visible question with a
            ' visible answer, DisplayName text, upper-cased for abbreviated print codes.
            If Not oGlass.Questions.Item("Pattern Configuration") Is Nothing Then
                If oGlass.Questions.Item("Pattern Configuration").Visible Then
                    If Not oGlass.Questions.Item("Pattern Configuration").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Pattern Configuration").CurrentAnswer.Visible Then
                            q_Get_PatternConfiguration.AnswerText = oGlass.Questions.Item("Pattern Configuration").CurrentAnswer.DisplayName
                            If strPrintCode.Contains("Abbreviated") Then
                                q_Get_PatternConfiguration.AnswerText = q_Get_PatternConfiguration.AnswerText.ToUpper
                            End If
                            QAList.Add(q_Get_PatternConfiguration)
                        End If
                    End If
                End If
            End If


        End If

        ' Get Lite Divisions
        q_AnswerSequence = q_AnswerSequence + 10
        Dim q_Get_LiteDivisions As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
        Dim strLiteDivisions As String = ""
        ' Unlike the other entries, this one is written only for the "Custom Specify" and "None"
        ' responses. "Custom Specify" is shortened to "Custom". Any other division response
        ' produces no entry at sequence 50.
        If strLiteDivisionsResponse = "Custom Specify" Or strLiteDivisionsResponse = "None" Then
            strLiteDivisions = strLiteDivisionsResponse
            If strLiteDivisions = "Custom Specify" Then
                strLiteDivisions = "Custom"
            End If
            If strPrintCode.Contains("Abbreviated") Then
                strLiteDivisions = strLiteDivisions.ToUpper
            End If
        End If
        If strLiteDivisions <> "" Then
            q_Get_LiteDivisions.AnswerText = strLiteDivisions
            QAList.Add(q_Get_LiteDivisions)
        End If

        ' Get Horizontal Bar Bring Through
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_VertBarBringThrough As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            ' Only an exact "Yes" from the visible question adds the fixed alignment text; the
            ' abbreviated form replaces the full wording rather than upper-casing it.
            If Not oGlass.Questions.Item("Bring Horizontal Bars Through") Is Nothing Then
                If oGlass.Questions.Item("Bring Horizontal Bars Through").Visible Then
                    Dim strHoriBarBringThrough As String = oGlass.Questions.Item("Bring Horizontal Bars Through").CurrentStringValue
                    If strHoriBarBringThrough = "Yes" Then
                        q_Get_VertBarBringThrough.AnswerText = "Align Horizontal Bars"
                        If strPrintCode.Contains("Abbreviated") Then
                            q_Get_VertBarBringThrough.AnswerText = "ALGN HORZ BARS"
                        End If
                        QAList.Add(q_Get_VertBarBringThrough)
                    End If
                End If
            End If
        End If

        ' Get Vertical Bar Bring Through
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_HorizBarBringThrough As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            ' Mirrors the horizontal case one slot later (sequence 70), using the vertical
            ' question and fixed texts.
            If Not oGlass.Questions.Item("Bring Vertical Bars Through") Is Nothing Then
                If oGlass.Questions.Item("Bring Vertical Bars Through").Visible Then
                    Dim strVertBarBringThrough As String = oGlass.Questions.Item("Bring Vertical Bars Through").CurrentStringValue
                    If strVertBarBringThrough = "Yes" Then
                        q_Get_HorizBarBringThrough.AnswerText = "Align Vertical Bars"
                        If strPrintCode.Contains("Abbreviated") Then
                            q_Get_HorizBarBringThrough.AnswerText = "ALGN VERT BARS"
                        End If
                        QAList.Add(q_Get_HorizBarBringThrough)
                    End If
                End If
            End If
        End If

        ' Get Pattern Size
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_PatternSizeStr As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)
            Dim strPatternSize As String = ""

            Dim strWidth As String = ""
            Dim strHeight As String = ""
            Dim strRadBars As String = ""
            Dim strSpokes As String = ""

            ' Each visible count question contributes its float value converted to text. A visible
            ' question answering 0 still yields "0", so it appears in the size.
            If Not oGlass.Questions.Item("Number Wide") Is Nothing Then
                If oGlass.Questions.Item("Number Wide").Visible Then
                    strWidth = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                End If
            End If

            If Not oGlass.Questions.Item("Number High") Is Nothing Then
                If oGlass.Questions.Item("Number High").Visible Then
                    strHeight = oGlass.Questions.Item("Number High").CurrentFloatValue
                End If
            End If

            If Not oGlass.Questions.Item("Number of Radius Bars") Is Nothing Then
                If oGlass.Questions.Item("Number of Radius Bars").Visible Then
                    strRadBars = oGlass.Questions.Item("Number of Radius Bars").CurrentFloatValue
                End If
            End If

            If Not oGlass.Questions.Item("Number of Spokes") Is Nothing Then
                If oGlass.Questions.Item("Number of Spokes").Visible Then
                    strSpokes = oGlass.Questions.Item("Number of Spokes").CurrentFloatValue
                End If
            End If


            ' Concatenates the counts with unit letters in the fixed order W, H, R, S and no
            ' separators: 3 wide and 2 high give "3W2H"; adding 4 spokes gives "3W2H4S".
            If Not strWidth = "" Then
                strPatternSize = strPatternSize & strWidth & "W"
            End If
            If Not strHeight = "" Then
                strPatternSize = strPatternSize & strHeight & "H"
            End If
            If Not strRadBars = "" Then
                strPatternSize = strPatternSize & strRadBars & "R"
            End If
            If Not strSpokes = "" Then
                strPatternSize = strPatternSize & strSpokes & "S"
            End If
            If Not strPatternSize = "" Then
                q_Get_PatternSizeStr.AnswerText = strPatternSize
                QAList.Add(q_Get_PatternSizeStr)
            End If
        End If

        ' Get Bar DayLight opening and Bar orientation
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_VertHorizBarSetting As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)

            Dim strVertHorizBarSetting As String = ""
            Dim strHrzDO As String = ""
            Dim strHrzBarInstallation As String = ""
            Dim strVertDO As String = ""
            Dim strVertBarInstallation As String = ""

            If Not oGlass.Questions.Item("Horizontal Bar Daylight Opening") Is Nothing Then
                If oGlass.Questions.Item("Horizontal Bar Daylight Opening").Visible Then
                    ' The float value is concatenated with a double-quote character, so 12.5
                    ' becomes 12.5 followed by an inch mark.
                    strHrzDO = oGlass.Questions.Item("Horizontal Bar Daylight Opening").CurrentFloatValue & """"
                End If
            End If

            If Not oGlass.Questions.Item("Horizontal Bars") Is Nothing Then
                If oGlass.Questions.Item("Horizontal Bars").Visible Then
                    If Not oGlass.Questions.Item("Horizontal Bars").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Horizontal Bars").CurrentAnswer.Visible Then
                            ' Only the answer's backend name is kept; the builder below looks for
                            ' the words Left/Right or Top/Bottom anywhere in it.
                            strHrzBarInstallation = oGlass.Questions.Item("Horizontal Bars").CurrentAnswerBackendName
                        End If
                    End If
                End If
            End If

            If Not oGlass.Questions.Item("Vertical Bar Daylight Opening") Is Nothing Then
                If oGlass.Questions.Item("Vertical Bar Daylight Opening").Visible Then
                    strVertDO = oGlass.Questions.Item("Vertical Bar Daylight Opening").CurrentFloatValue & """"
                End If
            End If

            If Not oGlass.Questions.Item("Vertical Bars") Is Nothing Then
                If oGlass.Questions.Item("Vertical Bars").Visible Then
                    If Not oGlass.Questions.Item("Vertical Bars").CurrentAnswer Is Nothing Then
                        If oGlass.Questions.Item("Vertical Bars").CurrentAnswer.Visible Then
                            strVertBarInstallation = oGlass.Questions.Item("Vertical Bars").CurrentAnswerBackendName
                        End If
                    End If
                End If
            End If

            ' Vertical part first: daylight opening, then "L" and/or "R" if the installation text
            ' contains those words. Both can be appended when both words occur.
            If Not strVertDO = "" Then
                strVertHorizBarSetting = strVertHorizBarSetting & strVertDO
            End If

            If strVertBarInstallation.Contains("Left") Then
                strVertHorizBarSetting = strVertHorizBarSetting & "L"
            End If
            If strVertBarInstallation.Contains("Right") Then
                strVertHorizBarSetting = strVertHorizBarSetting & "R"
            End If

            ' A slash separates the parts when something vertical was written and either a
            ' horizontal opening exists or the vertical installation named a side. Vertical 10"
            ' with Left and horizontal 8" with Top give 10"L/8"T. A vertical side with no
            ' horizontal opening still gets the slash, as in 10"L/.
            If Not strVertHorizBarSetting = "" And (Not strHrzDO = "" Or strVertBarInstallation.Contains("Left") Or strVertBarInstallation.Contains("Right")) Then
                strVertHorizBarSetting = strVertHorizBarSetting & "/"
            End If

            If Not strHrzDO = "" Then
                strVertHorizBarSetting = strVertHorizBarSetting & strHrzDO
            End If

            ' The horizontal installation adds "T" and/or "B" after any horizontal opening; with
            ' no vertical part these letters follow the opening directly.
            If strHrzBarInstallation.Contains("Top") Then
                strVertHorizBarSetting = strVertHorizBarSetting & "T"
            End If
            If strHrzBarInstallation.Contains("Bottom") Then
                strVertHorizBarSetting = strVertHorizBarSetting & "B"
            End If

            If Not strVertHorizBarSetting = "" Then
                q_Get_VertHorizBarSetting.AnswerText = strVertHorizBarSetting
                QAList.Add(q_Get_VertHorizBarSetting)
            End If
        End If

        ' Get Vert/Horiz Bar Size
        ' And Get Vert/Horiz Second Bar Size
        q_AnswerSequence = q_AnswerSequence + 10
        If Not (strLiteDivisionsResponse = "" Or strLiteDivisionsResponse = "None") Then
            Dim q_Get_VertHorizBarSize As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(q_WindowIdentifier, q_SubUnitName, q_GroupName, q_AnswerSequence)

            ' Bar sizes come from the grille application (not the glass) through the shared
            ' helper, which is passed the question name, True and an empty default.
            Dim strBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainUnit.Grilleapp, "Bar Size", True, "")
            Dim strCustomBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainUnit.Grilleapp, "Custom Bar Size", True, "")
            Dim strSecondBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainUnit.Grilleapp, "Second Bar Size", True, "")
            Dim strCustomSecondBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainUnit.Grilleapp, "Custom Second Bar Size", True, "")

            Dim strVertHorizBarSize As String = ""
            Dim strVertHorizSecondBarName As String = ""

            ' With no second bar size, or "None", the text is just the first size: "A Bars", or "C
            ' Custom Bars" when a custom size is set, which takes precedence over the standard
            ' size.
            If Not strBarSize = "" And (strSecondBarSize = "" Or strSecondBarSize = "None") Then
                If Not strCustomBarSize = "" Then
                    strVertHorizBarSize = strCustomBarSize & " Custom Bars"
                Else
                    strVertHorizBarSize = strBarSize & " Bars"
                End If
            ElseIf Not strBarSize = "" And Not (strSecondBarSize = "" Or strSecondBarSize = "None") Then
                Dim blCustomBarText As Boolean
                Dim strFirstBarName As String
                Dim strSecondBarName As String

                ' The flag is set before the loop, so the header "A Bars (" (or the custom name
                ' with " Custom Bars (") is written up front and the loop below only appends bar
                ' positions.
                blCustomBarText = True
                strFirstBarName = strBarSize
                If Not strCustomBarSize = "" Then
                    strFirstBarName = strCustomBarSize
                End If

                If blCustomBarText = True Then
                    strVertHorizBarSize = strFirstBarName
                    If Not strCustomBarSize = "" Then
                        strVertHorizBarSize = strVertHorizBarSize & " Custom"
                    End If
                    strVertHorizBarSize = strVertHorizBarSize & " Bars ("
                End If

                ' Lists visible "Applied" questions answered "No" as first-size bars. "Vertical
                ' Applied 1" becomes "V1" and "Horizontal Applied 2" becomes "H2", comma-separated
                ' after the opening parenthesis. Names containing "Applied" but starting with
                ' neither word add only a comma.
                For Each q_VertHoriz As Question In oGlass.Questions
                    If q_VertHoriz.Visible = True Then
                        If q_VertHoriz.BackendName.Contains("Applied") Then
                            If Not q_VertHoriz.CurrentAnswer Is Nothing Then
                                If q_VertHoriz.CurrentAnswerBackendName = "No" Then
                                    If blCustomBarText = False And strVertHorizBarSize = "" Then
                                        strVertHorizBarSize = strFirstBarName
                                        If Not strCustomBarSize = "" Then
                                            strVertHorizBarSize = strVertHorizBarSize & " Custom"
                                        End If
                                        strVertHorizBarSize = strVertHorizBarSize & " Bars ("
                                    End If
                                    If Not strVertHorizBarSize.EndsWith("(") Then
                                        strVertHorizBarSize = strVertHorizBarSize & ","
                                    End If
                                    If q_VertHoriz.BackendName.StartsWith("Vertical") Then
                                        strVertHorizBarSize = strVertHorizBarSize & Replace(q_VertHoriz.BackendName, "Vertical Applied ", "V")
                                    ElseIf q_VertHoriz.BackendName.StartsWith("Horizontal") Then
                                        strVertHorizBarSize = strVertHorizBarSize & Replace(q_VertHoriz.BackendName, "Horizontal Applied ", "H")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' The header is always non-empty here, so the parenthesis is always closed. With
                ' no "No" answers the result is "A Bars ()".
                If Not strVertHorizBarSize = "" Then
                    strVertHorizBarSize = strVertHorizBarSize & ")"
                End If

                strSecondBarName = strSecondBarSize
                If Not strCustomSecondBarSize = "" Then
                    strSecondBarName = strCustomSecondBarSize
                End If

                If blCustomBarText = True Then
                    strVertHorizSecondBarName = strSecondBarName
                    If Not strCustomSecondBarSize = "" Then
                        strVertHorizSecondBarName = strVertHorizSecondBarName & " Custom"
                    End If
                    strVertHorizSecondBarName = strVertHorizSecondBarName & " Second Bars ("
                End If

                ' Same walk as above, but "Yes" answers are collected as second-size bars. With
                ' V1=No and V2=Yes and sizes A and B, the final text is "A Bars (V1), B Second
                ' Bars (V2)".
                For Each q_VertHoriz As Question In oGlass.Questions
                    If q_VertHoriz.Visible = True Then
                        If q_VertHoriz.BackendName.Contains("Applied") Then
                            If Not q_VertHoriz.CurrentAnswer Is Nothing Then
                                If q_VertHoriz.CurrentAnswerBackendName = "Yes" Then
                                    If blCustomBarText = False And strVertHorizSecondBarName = "" Then
                                        strVertHorizSecondBarName = strSecondBarName
                                        If Not strCustomSecondBarSize = "" Then
                                            strVertHorizSecondBarName = strVertHorizSecondBarName & " Custom"
                                        End If
                                        strVertHorizSecondBarName = strVertHorizSecondBarName & " Second Bars ("
                                    End If
                                    If Not strVertHorizSecondBarName.EndsWith("(") Then
                                        strVertHorizSecondBarName = strVertHorizSecondBarName & ","
                                    End If
                                    If q_VertHoriz.BackendName.StartsWith("Vertical") Then
                                        strVertHorizSecondBarName = strVertHorizSecondBarName & Replace(q_VertHoriz.BackendName, "Vertical Applied ", "V")
                                    ElseIf q_VertHoriz.BackendName.StartsWith("Horizontal") Then
                                        strVertHorizSecondBarName = strVertHorizSecondBarName & Replace(q_VertHoriz.BackendName, "Horizontal Applied ", "H")
                                    End If

                                End If
                            End If
                        End If
                    End If
                Next
                If Not strVertHorizSecondBarName = "" Then
                    strVertHorizSecondBarName = strVertHorizSecondBarName & ")"
                End If

                ' Joins the first-size and second-size texts with ", " only when both are
                ' non-empty.
                If Not strVertHorizBarSize = "" And Not strVertHorizSecondBarName = "" Then
                    strVertHorizBarSize = strVertHorizBarSize & ", "
                End If
                strVertHorizBarSize = strVertHorizBarSize & strVertHorizSecondBarName
            End If

            If Not strVertHorizBarSize = "" Then
                q_Get_VertHorizBarSize.AnswerText = strVertHorizBarSize
                QAList.Add(q_Get_VertHorizBarSize)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates a fresh entry carrying the shared identifiers, an empty AnswerText and the sequence
    ''' converted to a string. Callers fill AnswerText and decide whether to add the entry; the
    ''' helper never touches the list.
    ''' </summary>
    Private Function DescBuild_QAList_BuildQAInfo_NewQAInfo(ByVal strWindowIdentifier As String, ByVal strSubunitName As String, ByVal strGroupName As String, ByVal iQASequence As Integer) As clsDescrQAInfoMilenix

        DescBuild_QAList_BuildQAInfo_NewQAInfo = New clsDescrQAInfoMilenix

        DescBuild_QAList_BuildQAInfo_NewQAInfo.WindowIdentifier = strWindowIdentifier
        DescBuild_QAList_BuildQAInfo_NewQAInfo.SubUnitName = strSubunitName
        DescBuild_QAList_BuildQAInfo_NewQAInfo.GroupName = strGroupName
        DescBuild_QAList_BuildQAInfo_NewQAInfo.AnswerText = ""

        DescBuild_QAList_BuildQAInfo_NewQAInfo.QASequence = CStr(iQASequence)

    End Function
    ''' <summary>
    ''' The "Series" segment is replaced by the window set's name, and the four listed segments are
    ''' blanked. Other segments pass through unchanged, and the base implementation always runs on
    ''' the possibly modified value.
    ''' </summary>
    Public Overrides Function Desc_OverrideDescriptionProductSegment(ByVal SegmentName As String, ByVal OrigValue As String, ByVal SourceWindowSet As Windowset, ByVal SourceCommon As VSACommon) As String

        Select Case SegmentName
            Case "Series"
                OrigValue = SourceWindowSet.Name
            Case "Product Type", "Shape", "Unit Type", "Operation"
                OrigValue = ""
        End Select


        Return MyBase.Desc_OverrideDescriptionProductSegment(SegmentName, OrigValue, SourceWindowSet, SourceCommon)
    End Function
    ''' <summary>
    ''' Delegates unchanged to the base formatting.
    ''' </summary>
    Public Overrides Function Desc_FormatGroupDescription(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As NonCS_Description.clsDescription, ByVal DescGroup As NonCS_Description.clsDescriptionGroup) As NonCS_Description.clsDescriptionGroup

        Return MyBase.Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
    End Function
    ''' <summary>
    ''' Returns the base group order without adjustment.
    ''' </summary>
    Public Overrides Function Desc_OverrideDescriptionGroupOrder(ByVal strDescriptionGroupName As String, ByVal GroupOrder As Integer, ByVal DescGroup As NonCS_Description.clsDescriptionGroup, ByVal SourceCommon As VSACommon) As Integer


        Return MyBase.Desc_OverrideDescriptionGroupOrder(strDescriptionGroupName, GroupOrder, DescGroup, SourceCommon)
    End Function
    ''' <summary>
    ''' Delegates question answer display to the base class with all arguments unchanged, including
    ''' an absent SourceWindow.
    ''' </summary>
    Public Overrides Function Desc_OverrideQuestionAnswerDisplay(ByVal OrigValue As String, ByVal SourceQuestion As Question, ByVal SourceQGroup As QuestionGroup, ByVal SourceCommon As VSACommon, Optional ByVal SourceWindow As Window = Nothing) As String

        Return MyBase.Desc_OverrideQuestionAnswerDisplay(OrigValue, SourceQuestion, SourceQGroup, SourceCommon, SourceWindow)
    End Function
    ''' <summary>
    ''' Dimension answers are formatted entirely by the base class.
    ''' </summary>
    Public Overrides Function Desc_Dimension_AnswerDisplay(ByVal oD As Dimension, ByVal SourceCommon As VSACommon, ByVal DescGroup As NonCS_Description.clsDescriptionGroup) As String

        Return MyBase.Desc_Dimension_AnswerDisplay(oD, SourceCommon, DescGroup)
    End Function
    ''' <summary>
    ''' The base result is returned as is; the local variable only holds it before returning.
    ''' </summary>
    Public Overrides Function Desc_Question_AnswerDisplay(ByVal oQ As Question, ByVal SourceCommon As VSACommon, ByVal DescGroup As NonCS_Description.clsDescriptionGroup, Optional ByVal oG As QuestionGroup = Nothing) As String
        Dim strDescr As String

        strDescr = MyBase.Desc_Question_AnswerDisplay(oQ, SourceCommon, DescGroup, oG)

        Return strDescr
    End Function
    ''' <summary>
    ''' For the "Grilles" group only, duplicate removal is switched off when any window's grille
    ''' application has GAI 0. Windows without a grille application are skipped. The flag is set on
    ''' DescGroup before the base call, so the base sees the change. Other groups reach the base
    ''' untouched.
    ''' </summary>
    Public Overrides Function Desc_RemoveDuplicates(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As NonCS_Description.clsDescription, ByVal DescGroup As NonCS_Description.clsDescriptionGroup) As NonCS_Description.clsDescriptionGroup

        If DescGroup.HeaderBackEndName = "Grilles" Then
            For Each awin As AWindow In SourceCommon.Windows
                If Not awin.Grilleapp Is Nothing Then
                    If awin.Grilleapp.GAI = 0 Then
                        DescGroup.RemoveDuplicates = False
                        Exit For
                    End If
                End If
            Next
        End If

        Return MyBase.Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)

    End Function
End Class
