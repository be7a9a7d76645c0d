' Narrows the jamb-depth answers offered for a sub-mull group of windows, using answers read from
' the wrapping and from each window in the group. Validate_JambDepth ORs per-window conditions
' into flags, derives a maximum allowed depth from door-sill and casing answers, and loads allowed
' depths, a base and a default from attribute group 77 keyed by GetJambDepthGroupID. It then shows
' or hides answers on the Jamb Depth, Jamb Base and Jamb Default questions, applies QA
' translations and validates Jamb Depth. Validate_JambDepth2or3 copies Jamb Depth's visible
' answers onto a second or third depth question, so its result depends on whether Jamb Depth was
' already filtered when it runs.
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Makes a per-side jamb depth question offer the same answers as the main Jamb Depth question
    ''' when depths are not matched and the group has at least that many corner sides. It always
    ''' ends with ValidateCurrentQuestion unless JambDepth2or3 is Nothing.
    ''' </summary>
    Private Sub Validate_JambDepth2or3(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef JambDepth As Question, ByRef JambDepth2or3 As Question)
        ' A missing second or third depth question means there is nothing to filter or validate.
        If (JambDepth2or3 Is Nothing) Then
            Return
        End If

        Dim blnHide23 As Boolean = False
        Dim strVarJambDepth As String

        strVarJambDepth = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Match All Jamb Depths", True)

        ' Any answer other than "No", including an empty one, skips the copy and goes straight to
        ' validation with the answers unchanged.
        If strVarJambDepth = "No" Then

            Dim intCurrentDepth As Integer = 0
            ' The side number comes from the backend name, e.g. "Jamb Depth 3" becomes "3" and
            ' parses to 3; a name that does not parse leaves 0.
            Integer.TryParse(Trim(Replace(JambDepth2or3.BackendName, "Jamb Depth", "")), intCurrentDepth)

            Dim intMullDepth As Integer = 0
            Dim intCurrentWindowDepth As Integer
            ' Keeps the largest corner-side value across all windows; with no windows it stays 0.
            For intX As Integer = 0 To oSMG.WIDs.Count - 1
                intCurrentWindowDepth = CInt(CustomValue("ReturnWhichSideOfCornerMulls", oSMG.WIDs(intX).ParentCommon, oSMG.WIDs(intX)))
                If intCurrentWindowDepth > intMullDepth Then
                    intMullDepth = intCurrentWindowDepth
                End If
            Next

            ' Example: for "Jamb Depth 3" and a largest window value of 2, 3 <= 2 is false and
            ' nothing is copied; for "Jamb Depth 2" the answers are copied.
            If intCurrentDepth <= intMullDepth Then

                ' The copy happens only when the main question exists, is visible and has at least
                ' one visible answer, so an empty source never wipes out the target's answers.
                If JambDepth IsNot Nothing Then
                    If JambDepth.Visible Then
                        If JambDepth.VisibleAnswerCount > 0 Then
                            blnHide23 = True
                            ' All answers are hidden first so that afterwards exactly the answers
                            ' visible on Jamb Depth, matched by backend name, remain.
                            JambDepth2or3.HideAllAnswers()

                            For Each ansTemp As Answer In JambDepth.Answers
                                If ansTemp.Visible Then
                                    JambDepth2or3.Answers.SetVisible(True, ansTemp.BackendName)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If

        ' This only forces the question visible after a copy; it never hides it.
        If blnHide23 Then
            JambDepth2or3.Visible = True
        End If

        ValidateCurrentQuestion(JambDepth2or3, SourceWrap, oSMG)
    End Sub

    ''' <summary>
    ''' Filters the Jamb Depth, Jamb Base and Jamb Default answers in the casing group for this
    ''' sub-mull group, then validates Jamb Depth. If the depth lookup returns no table, none of
    ''' these questions is touched or validated.
    ''' </summary>
    Private Sub Validate_JambDepth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef oCasingGroup As QuestionGroup)

        Dim intX As Integer
        ' Indexes the first window, so the group must hold at least one; unit type is read from
        ' that window only.
        Dim oCurrentWindow As AWindow = oSMG.WIDs(0)

        Dim strUnitTypeValue As String = GetQuestionCurrentBackEndValue(oCurrentWindow, "Unit", "Unit Type", True)
        Dim strGroupID As String = "77"
        ' This group ID is the Attr1 key for all three attribute queries below and drives the
        ' FRG/JB rules further down.
        Dim strMasterAttr1 As String = GetJambDepthGroupID(SourceWrap, oSMG)
        Dim boolFrame3p125 As Boolean = False
        ' Upper limit for a shown jamb depth in inches; the default of 999 lets any listed depth
        ' through unless a rule below lowers it.
        Dim intHide3p125 As Single = 999
        Dim boolExterior As Boolean = False
        Dim boolInswing As Boolean = False
        Dim boolHeritage As Boolean = False
        Dim boolUltra As Boolean = False
        Dim boolTiltTurn As Boolean = False
        Dim boolFrame3p25 As Boolean = False
        Dim boolVistaLuxe As Boolean = False
        Dim boolInswingCasement As Boolean = False
        Dim boolSlider As Boolean = False
        Dim boolCorner As Boolean = False
        Dim boolInternal As Boolean = False
        Dim boolElectronic As Boolean = False
        Dim boolFieldService As Boolean = False
        Dim boolExtensionJambs As Boolean = False
        Dim boolComponentPartsExtensionJambs As Boolean = False

        Dim strStopsMaterial As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strExteriorBackBandTC As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Back Band", True)
        Dim strFloorStopMaterial As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops", True)
        Dim strGlassStopMaterial As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Frame Groove Filler", True)
        Dim WinOperation As String
        Dim WinPanelThickness As String
        Dim WinModelType As String

        ' Each flag becomes True if any window in the group meets its condition; no flag is reset
        ' inside the loop.
        For intX = 0 To oSMG.WIDs.Count - 1
            WinOperation = GetQuestionCurrentBackEndValue(oSMG.WIDs(intX), "Unit", "Operation", True)
            WinPanelThickness = GetQuestionCurrentBackEndValue(oSMG.WIDs(intX), "Unit", "Panel Thickness", True)
            WinModelType = GetQuestionCurrentBackEndValue(oSMG.WIDs(intX), "Unit", "Model", True)
            Dim strAccessory As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(intX), "Hardware-Accessories", "Window Hardware", True)
            Dim strScreen3 As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(intX), "Hardware-Accessories", "Screen", True)

            If WinOperation = "Inswing" Then
                boolInswing = True
            End If

            ' A panel thickness of 2 1/4" sets boolFrame3p25, which only matters in the ADA sill
            ' branch below.
            If WinPanelThickness = "2 1/4""" Then
                boolFrame3p25 = True
            End If

            If CC_IsExteriorDoor(oSMG.WIDs(intX)) Then
                boolExterior = True
            End If

            If CC_IsSlidingDoor(oSMG.WIDs(intX)) Then
                boolSlider = True
            End If

            If CC_IsInswingCasement(oSMG.WIDs(intX)) Or CC_IsInswingFrenchCasement(oSMG.WIDs(intX)) Then
                boolInswingCasement = True
            End If

            If CC_IsTiltTurn(oSMG.WIDs(intX)) Then
                boolTiltTurn = True
            End If

            If CC_IsHeritage(oSMG.WIDs(intX)) Then
                boolHeritage = True
            End If

            If CC_IsUltra(oSMG.WIDs(intX)) Then
                boolUltra = True
            End If

            If CC_IsVistaLuxe(oSMG.WIDs(intX)) Then
                boolVistaLuxe = True
            End If

            If CC_IsInternal(oSMG.WIDs(intX)) Then
                boolInternal = True
            End If

            'CABPS 280
            If CC_IsCornerSection(oSMG.WIDs(intX)) Then
                boolCorner = True
            End If

            'CAB-787 Update 3.25 frame restriction
            If WinModelType = "Replacement : 3 1/4"" Frame" Then
                boolFrame3p125 = True
            End If

            If CC_IsComponentPartsExtensionJambs(oSMG.WIDs(intX)) Then
                boolComponentPartsExtensionJambs = True
            End If

            If CC_IsLinealExtensionJambs(oSMG.WIDs(intX)) Then
                boolExtensionJambs = True
            End If

            If CC_IsFieldService(oSMG.WIDs(intX)) Then
                boolFieldService = True
            End If

            ' A substring match, so any window-hardware value that contains "Electronic Operator"
            ' counts.
            If strAccessory.Contains("Electronic Operator") Then
                boolElectronic = True
            End If
        Next

        ' A corner exterior group is capped at 7.5625, but an exterior inswing group with a
        ' recognised sill overwrites this value below.
        If boolCorner And boolExterior Then
            intHide3p125 = 7.5625
        End If

        ' The door-sill answer on the wrapping picks the cap; a sill that matches none of the
        ' listed values leaves the cap at 999, or 7.5625 for a corner.
        If boolExterior And boolInswing Then

            Dim strDoorSill As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Door Sill", True)

            If strDoorSill = "Adjustable Wood Cap" Then
                intHide3p125 = 6.5625
            ElseIf strDoorSill = "Bronze Adjustable" Then
                intHide3p125 = 7.0625
            ElseIf strExteriorBackBandTC = "Yes" Then
                If strDoorSill = "Oak - Edge Glue" Or strDoorSill = "Mahogany - Edge Glue" Or strDoorSill = "Mahogany - No Edge Glue" Then
                    intHide3p125 = 6.6875
                ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Or strDoorSill = "ADA-compliant w/o Thermal Break" Then
                    intHide3p125 = 6.5625
                End If
            Else
                If strDoorSill = "Oak - Edge Glue" Or strDoorSill = "Mahogany - Edge Glue" Or strDoorSill = "Mahogany - No Edge Glue" Then
                    intHide3p125 = 7.375
                ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Or strDoorSill = "ADA-compliant w/o Thermal Break" Then
                    ' Example: an ADA sill, no back band and a 2 3/16" style panel (not 2 1/4")
                    ' with Ogee casing gives 6.5625, another casing gives 7, and a 2 1/4" panel
                    ' gives 6.6875.
                    If Not boolFrame3p25 Then
                        If strStopsMaterial = "Bull Nose Casing (BU865/BU929)" Or strStopsMaterial = "Historic Casing (BU866/BU942)" Or strStopsMaterial = "Ogee Casing (B842)" Then
                            intHide3p125 = 6.5625
                        Else
                            intHide3p125 = 7
                        End If
                    ElseIf boolFrame3p25 Then
                        If strDoorSill = "ADA-compliant w/ Thermal Break" Or strDoorSill = "ADA-compliant w/o Thermal Break" Then
                            intHide3p125 = 6.6875
                        End If
                    End If
                End If
            End If
        End If

        'always both, choose which one ALWAYS ONLY WHEN JAMB = 874, JB8 scenario
        Dim strAttributeSQLDepth As String = "SELECT AttrValue FROM Attributes"
        ' Single quotes in the group ID are doubled so the value stays inside the SQL string
        ' literal.
        strAttributeSQLDepth = strAttributeSQLDepth & " WHERE GroupID = " & strGroupID
        strAttributeSQLDepth = strAttributeSQLDepth & " AND Attr1 = '" & Replace(strMasterAttr1, "'", "''") & "'"

        Dim strAttributeSQL As String = "SELECT AttrValue FROM Attributes"
        strAttributeSQL = strAttributeSQL & " WHERE GroupID = " & strGroupID
        strAttributeSQL = strAttributeSQL & " AND Attr1 = '" & Replace(strMasterAttr1, "'", "''") & "'"
        ' Same filter as the depth query, narrowed to the row whose Attr2 is BASE.
        strAttributeSQL = strAttributeSQL & " AND Attr2 = 'BASE'"

        Dim strAttributeSQL1 As String = "SELECT AttrValue FROM Attributes"
        strAttributeSQL1 = strAttributeSQL1 & " WHERE GroupID = " & strGroupID
        strAttributeSQL1 = strAttributeSQL1 & " AND Attr1 = '" & Replace(strMasterAttr1, "'", "''") & "'"
        ' Same filter again, narrowed to rows whose Attr3 is DEFAULT.
        strAttributeSQL1 = strAttributeSQL1 & " AND Attr3 = 'DEFAULT'"

        Dim dtDepth As DataTable = Nothing
        FillAttributeDataset(strAttributeSQLDepth, dtDepth)
        Dim dtBase As DataTable = Nothing
        FillAttributeDataset(strAttributeSQL, dtBase)
        Dim dtDefault As DataTable = Nothing
        FillAttributeDataset(strAttributeSQL1, dtDefault)

        ' A Nothing depth table skips all filtering, translation and validation in this method.
        If dtDepth Is Nothing Then
        Else
            Dim oJambDepth As Question = oCasingGroup.Questions.ItemByBackEndName("Jamb Depth")
            Dim oJambDepth2 As Question = oCasingGroup.Questions.ItemByBackEndName("Other Jamb Depth")

            ' The And binds only after the whole Or list, so a group ID of "??" hides Jamb Depth
            ' for every unit type.
            If (strUnitTypeValue = "Complete Unit" Or strUnitTypeValue = "Mull Kit" Or strUnitTypeValue = "Frame Only" Or strUnitTypeValue = "Sill Only" Or strUnitTypeValue = "Parts Only" Or boolComponentPartsExtensionJambs) And strMasterAttr1 <> "??" Then
                If oJambDepth Is Nothing Then
                Else
                    ' Hidden first so that only depths listed for this group ID and within the cap
                    ' end up visible.
                    oJambDepth.HideAllAnswers()

                    For Each drDepth2Row As DataRow In dtDepth.Rows
                        If drDepth2Row Is Nothing Then
                        Else
                            Dim strJambDepth As String = drDepth2Row.Item("AttrValue")

                            If IsNumeric(strJambDepth) Then
                                For Each Ans As Answer In oJambDepth.Answers
                                    ' The string is compared numerically; e.g. a row "6.8125"
                                    ' against a cap of 6.5625 stays hidden, while under the
                                    ' default cap of 999 it is shown if an answer's FloatValue is
                                    ' 6.8125. Only the first matching answer is shown.
                                    If Ans.FloatValue = strJambDepth And strJambDepth <= intHide3p125 Then
                                        Ans.Visible = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If

                'CABPS 109
                If boolHeritage And boolSlider And strStopsMaterial = "No Casing" Then
                    ' A Heritage slider with "No Casing" loses the 4 3/4" and 4 13/16" depths even
                    ' if the attribute table listed them.
                    If oJambDepth.Answers.Item("4 3/4""") Is Nothing Then   '4.75
                    Else
                        oJambDepth.Answers.Item("4 3/4""").Visible = False  '4.75
                    End If

                    If oJambDepth.Answers.Item("4 13/16""") Is Nothing Then 'B981, 4.8125
                    Else
                        oJambDepth.Answers.Item("4 13/16""").Visible = False
                    End If
                End If

                ' A VistaLuxe group with an electronic operator on any window loses the 2 13/16"
                ' depth.
                If boolVistaLuxe And boolElectronic Then
                    If oJambDepth.Answers.Item("2 13/16""") Is Nothing Then
                    Else
                        oJambDepth.Answers.Item("2 13/16""").Visible = False
                    End If
                End If

                If dtBase Is Nothing Then
                Else
                    ' Only the first BASE row is used, converted to Single for the FloatValue
                    ' comparison.
                    Dim sJambBase As Single = dtBase.Rows(0).Item("AttrValue").ToString
                    Dim oJambBase As Question = oCasingGroup.Questions.ItemByBackEndName("Jamb Base")

                    If oJambBase Is Nothing Then
                    Else
                        oJambBase.HideAllAnswers()

                        For Each oAns As Answer In oJambBase.Answers
                            If oAns.FloatValue = sJambBase Then
                                oAns.Visible = True

                                ' The returned value is not used here.
                                GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False)

                                Exit For
                            End If
                        Next
                    End If

                    ' Vinyl is checked on the first window only; with a Head Expander prep, Jamb
                    ' Depth is cut down to the single answer named like the current Jamb Base.
                    If CC_IsVinyl(oSMG.WIDs(0)) Then
                        If GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Replacement Prep", True).Contains("Head Expander") Then
                            Dim strJambBase As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False)
                            If strJambBase <> "" Then
                                ' A blank Jamb Base leaves the depth list as filtered above.
                                oJambDepth.HideAllAnswers()
                                If oJambDepth.Answers.Item(strJambBase) Is Nothing Then
                                Else
                                    oJambDepth.Answers.Item(strJambBase).Visible = True
                                End If
                            End If
                        End If
                    End If

                    ' For component-parts extension jambs the reverse applies: the depth equal to
                    ' the current Jamb Base is removed.
                    If boolComponentPartsExtensionJambs Then
                        Dim strJambBase As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False)
                        'always uncheck
                        If strJambBase <> "" Then
                            If oJambDepth.Answers.Item(strJambBase) Is Nothing Then
                            Else
                                oJambDepth.Answers.Item(strJambBase).Visible = False
                            End If

                            'CABPS 105
                            If strMasterAttr1 = "JB8" Then
                                ' The JB8 and JB1 removals run only when a Jamb Base is answered,
                                ' because they sit inside the non-blank check.
                                If oJambDepth.Answers.Item("5""") Is Nothing Then
                                Else
                                    oJambDepth.Answers.Item("5""").Visible = False
                                End If

                                If oJambDepth.Answers.Item("4 13/16""") Is Nothing Then
                                Else
                                    oJambDepth.Answers.Item("4 13/16""").Visible = False
                                End If

                                If oJambDepth.Answers.Item("5 3/16""") Is Nothing Then
                                Else
                                    oJambDepth.Answers.Item("5 3/16""").Visible = False
                                End If
                            ElseIf strMasterAttr1 = "JB1" Then
                                If oJambDepth.Answers.Item("4 3/4""") Is Nothing Then
                                Else
                                    oJambDepth.Answers.Item("4 3/4""").Visible = False
                                End If
                            End If
                        End If
                    End If

                    ' And binds tighter than Or, so "Other" appears when Frame Groove Filler is
                    ' "None" and either the group ID is FRG, FRG1, FRG5, FRG6, FRG2.0 or FRG2.0R,
                    ' or it is 4-1/8, 3-1/4, 3-5/8, 4-13/16 or FRG3 with Casing Stops also "None".
                    If (strMasterAttr1 = "FRG" Or strMasterAttr1 = "FRG1" Or strMasterAttr1 = "FRG5" Or strMasterAttr1 = "FRG6" Or strMasterAttr1 = "FRG2.0" Or strMasterAttr1 = "FRG2.0R" Or (strMasterAttr1 = "4-1/8" Or strMasterAttr1 = "3-1/4" Or strMasterAttr1 = "3-5/8" Or strMasterAttr1 = "4-13/16" Or strMasterAttr1 = "FRG3") And strFloorStopMaterial = "None") And strGlassStopMaterial = "None" Then
                        If oJambDepth.Answers.Item("Other") Is Nothing Then
                        Else
                            oJambDepth.Answers.Item("Other").Visible = True
                        End If
                    End If

                    ' These per-group-ID removals run only when a BASE row was found, since they
                    ' sit inside the dtBase branch.
                    If strMasterAttr1 = "FRG5" Then
                        If oJambDepth.Answers.Item("2 1/2""") Is Nothing Then
                        Else
                            oJambDepth.Answers.Item("2 1/2""").Visible = False
                        End If
                    End If

                    If strMasterAttr1 = "FRG2.0R" Then
                        If oJambDepth.Answers.Item("3 3/4""") Is Nothing Then
                        Else
                            oJambDepth.Answers.Item("3 3/4""").Visible = False
                        End If
                    End If

                    If strMasterAttr1 = "FRG3" Then
                        If oJambDepth.Answers.Item("4 7/8""") Is Nothing Then
                        Else
                            oJambDepth.Answers.Item("4 7/8""").Visible = False
                        End If
                    End If

                    'CABPS 106
                    If strMasterAttr1 = "FRG6" Then
                        If oJambDepth.Answers.Item("3 1/4""") Is Nothing Then
                        Else
                            oJambDepth.Answers.Item("3 1/4""").Visible = False
                        End If
                    End If
                End If

                If dtDefault Is Nothing Then
                Else
                    ' The Single is stored in a String, so the comparison below converts it back
                    ' to a number.
                    Dim strJambDefault As String = CSng(dtDefault.Rows(0).Item("AttrValue").ToString)

                    Dim oJambDefault As Question = oCasingGroup.Questions.ItemByBackEndName("Jamb Default")

                    If oJambDefault Is Nothing Then
                    Else
                        oJambDefault.HideAllAnswers()

                        For Each oAns As Answer In oJambDefault.Answers
                            ' Only the first answer whose FloatValue equals the default is shown;
                            ' if none matches, all Jamb Default answers stay hidden.
                            If oAns.FloatValue = strJambDefault Then
                                oAns.Visible = True

                                GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Default", False)

                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                ' Reached for an unlisted unit type or a "??" group ID; the question is hidden,
                ' but translations and validation below still run.
                oJambDepth.Visible = False
            End If

            ' Runs after all visibility filtering, so the Other answer is used only if the rules
            ' above left it visible.
            If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 46) Then   'BGSYN022
                'CABPS 46
                'Jamb Depth = "6 13/16 must be translated to "6 13/16 Complete Unit"
                If Not oJambDepth.CurrentAnswer Is Nothing Then
                    ' A current answer of 6 13/16" moves to Jamb Depth "Other" when Other is
                    ' visible, with the value carried on Other Jamb Depth.
                    If oJambDepth.CurrentAnswerBackendName = "6 13/16""" Then
                        If Not oJambDepth.Answers.Item("Other") Is Nothing Then
                            If oJambDepth.Answers.Item("Other").Visible Then
                                oJambDepth.CurrentAnswer = oJambDepth.Answers.Item("Other")
                            End If
                        End If
                        ' Other Jamb Depth is set whenever it has a 6 13/16" answer, even if Jamb
                        ' Depth kept its own answer.
                        If Not oJambDepth2.Answers.Item("6 13/16""") Is Nothing Then
                            oJambDepth2.CurrentAnswer = oJambDepth2.Answers.Item("6 13/16""")
                        End If
                    End If
                End If
            End If

            'QA Translate - 6 11/16 exterior translate to 6 9/16 Door (door panel)
            'CGI Only
            If Not oJambDepth Is Nothing Then
                ' Applies only to groups whose first window passes CC_IsCGImyQ; all values are
                ' read from that window.
                If CC_IsCGImyQ(oSMG.WIDs(0)) Then

                    'jambdepth
                    Dim strJambDepthExteriorDoor As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "myQ Pet Portal Site Verification", "Jamb Depth", True)

                    'Check1: jamb already answered, preserve answers
                    If strJambDepthExteriorDoor <> "" And strJambDepthExteriorDoor <> "Unanswered" Then
                        ' An existing portal answer is copied over unchanged and marked as set by
                        ' QA translation.
                        oJambDepth.SetCurrentAnswer(strJambDepthExteriorDoor)
                        oJambDepth.AnsweredBy = AnsweredBy.QATranslation
                    Else
                        ' For panel-only orders an unanswered portal depth leaves Jamb Depth as it
                        ' is.
                        Dim boolExteriorDoorOnly As Boolean = CC_IsCGImyQPanelOnly(oSMG.WIDs(0))

                        If boolExteriorDoorOnly = False Then
                            'Check2: jamb was not answered, use existing logic to answer
                            Dim strDoorPanelConstruction As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "myQ Pet Portal", "Please select a door panel construction", True)

                            ' Example: a construction such as "Extruded Aluminum" contains
                            ' "Extruded" and gives 7 1/16"; any other value gives 6 9/16".
                            If strDoorPanelConstruction.Contains("Extruded") Then
                                oJambDepth.SetCurrentAnswer("7 1/16""") 'extruded
                            Else
                                oJambDepth.SetCurrentAnswer("6 9/16""") 'non-extruded
                            End If

                            oJambDepth.AnsweredBy = AnsweredBy.QATranslation
                        End If
                    End If
                End If
            End If
            ' Validation runs on every path through the depth table branch, including when Jamb
            ' Depth was hidden.
            ValidateCurrentQuestion(oJambDepth, SourceWrap, oSMG)
        End If
    End Sub
End Class
