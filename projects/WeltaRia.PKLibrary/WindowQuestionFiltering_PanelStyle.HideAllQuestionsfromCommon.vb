' Builds and filters the panel-style dimension defaults for a window. DefineCustom_PanelStyle
' climbs to the root window, reads the Unit question back-end values and adjusts the Glass, Sill
' Rail and Head Rail subunits. When a panel style is set, it calls zSetDefaultDimensions and
' zGetRaisedPanelDoorSubunits, then walks the shared list lDimensionDefaults and re-filters each
' rail, stile, location and radius entry. zNewGetAvailableDimensionAnswers does that filtering: it
' finds the named child subunit under the matching slab, hides answers on its dimension according
' to the Modify questions, sash material and shape, and returns either a replacement answer or an
' empty string meaning keep the current one. HideAllQuestionsfromCommon separately hides every
' question of a group.
Imports WeltaRia.PKLibrary.WindowQuestionFiltering_PanelStyle
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Every question in the group gets the same three settings, so none is shown and none takes a
    ''' common value. Nothing in this method makes them visible again.
    ''' </summary>
    Private Sub HideAllQuestionsfromCommon(ByVal oQG As QuestionGroup)
        'Common (aka Base) Rail and Stile defaults MUST be honored, so we need to
        'Hide the rail and stile dimensions so they do not get messed with.
        Dim oQ As Question
        For Each oQ In oQG.Questions
            oQ.CommonLogicValue = CommonLogicValues.DoNotSet
            oQ.RequireAllUnitsInWindowSetSelected = True
            oQ.Visible = False
        Next
    End Sub


    ''' <summary>
    ''' Reads lDimensionDefaults after it has been cleared and rebuilt here, and writes the filtered
    ''' answers back into it in place. It returns early, leaving the list as ClearPanelDefaultValues
    ''' left it, when the panel style back-end value is empty.
    ''' </summary>
    Public Sub DefineCustom_PanelStyle(ByVal SourceWindow As WeltaRia.AWindow)
        ClearPanelDefaultValues()
        Dim i As Integer
        Dim oPD As WindowQuestionFiltering_PanelStyle.PanelDefaults
        Dim strQuestion As String
        Dim strCurrentAnswer As String
        Dim strSubUnitName As String
        Dim strParentSubUnitName As String
        Dim strSlabSubunitName As String
        Dim bIsHalfRound As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsMultiSlide As Boolean
        ' Climbs to the top-level window. Later lookups that need whole-unit values, such as
        ' grille app, head rail shape and multi-slide, use win rather than SourceWindow.
        Dim win As Window = SourceWindow
        Do Until win.ParentWindow Is Nothing
            win = win.ParentWindow
        Loop
        Dim UnitQuestionName As String = "Unit"
        Dim ModelSpacer As String = "Model"
        Dim CurrentQuestionName As String = "Panel Style"
        Dim IntegerBackEndValue As Boolean = True
        'set the returned strings
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, ModelSpacer, IntegerBackEndValue, vbNullString)
        Dim strSeries As String = SourceWindow.SeriesName.ToString
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, CurrentQuestionName, IntegerBackEndValue, vbNullString)
        Dim strNestedMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Sash Material", IntegerBackEndValue, vbNullString)
        Dim strOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Operation", IntegerBackEndValue, vbNullString)
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Hinging", IntegerBackEndValue, vbNullString)
        Dim strPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Panel Thickness", IntegerBackEndValue, vbNullString)
        bIsHalfRound = CC_IsHalfRound(SourceWindow)
        bIsQuarterRound = CC_IsQuarterRound(SourceWindow)
        Dim strGrille As String = CSSharedFunctions.GetGrilleAppBackEndValue(win.Grilleapp)
        Dim strPanelGroove As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Panel Groove", IntegerBackEndValue, vbNullString)
        Dim strDoorSill As String
        strDoorSill = CSSharedFunctions.CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)
        Dim strCladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, UnitQuestionName, "Clad Profile", IntegerBackEndValue, vbNullString)
        Dim strHeadRailShape As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "General Sash Or Slab Options", "Head Rail Shape", False, vbNullString)
        bIsMultiSlide = CC_IsMultiSlide(win)


        ' For this series, when the window is a swinging door transom and SourceWindow has an
        ' empty subunit name, the panel style is forced to "Full Lite". The length test below then
        ' never exits early for such a window.
        If (strSeries = "VistaLuxe Collection") And (CC_IsSwingingDoorTransom(win) = True) And _
            SourceWindow.SubUnitName = "" Then
            strPanelStyle = "Full Lite"
        End If

        ' When working on the Glass subunit, its Glass Width is shown, locked and marked required.
        ' Its current value w is then passed on for the "Slab" subunit's "Glass Width".
        If SourceWindow.SubUnitName = "Glass" Then
            Dim glasswidth As Dimension = SourceWindow.Dimensions("Glass Width")
            If glasswidth IsNot Nothing Then
                Dim w As Single = glasswidth.Value
                glasswidth.Visible = True
                glasswidth.Locked = True
                glasswidth.CommonLogicValue = CommonLogicValues.IsRequiredValue
                zSetStandardSubUnit_DimensionFloatValue_Copy(SourceWindow, "Slab", "Glass Width", w, "")
            End If
        End If
        ' Only the label of the shared "Rail Width" dimension changes per subunit: Sill Rail reads
        ' as Bottom Rail Width and Head Rail as Top Rail Width.
        If SourceWindow.SubUnitName = "Sill Rail" Then
            Dim railwidth As Dimension = SourceWindow.Dimensions("Rail Width")
            If railwidth IsNot Nothing Then
                railwidth.DisplayName = "Bottom Rail Width"
            End If
        ElseIf SourceWindow.SubUnitName = "Head Rail" Then
            Dim railwidth As Dimension = SourceWindow.Dimensions("Rail Width")
            If railwidth IsNot Nothing Then
                railwidth.DisplayName = "Top Rail Width"
                If Not strHeadRailShape = "RectOutArchIn" Then
                End If
            End If
        End If


        ' The Glass and rail label changes above have already been applied, even when this early
        ' return is taken.
        If Len(strPanelStyle) = 0 Then
            Return
        Else
            'First, set up ALL the default dimension values
            zSetDefaultDimensions(SourceWindow)
            zGetRaisedPanelDoorSubunits(SourceWindow)
            'Next, add any additional filtering 
            For i = 0 To lDimensionDefaults.Count - 1
                oPD = lDimensionDefaults.Item(i)
                strQuestion = oPD.Question
                strCurrentAnswer = oPD.Answer
                strSubUnitName = oPD.SubUnitName
                strParentSubUnitName = oPD.ParentSubUnitName
                strSlabSubunitName = oPD.SlabSubUnitName

                ' All six question names go through the same filter; any other question keeps its
                ' answer unchanged.
                Select Case strQuestion
                    Case "Rail Width"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                    Case "Stile Width"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                    Case "Intermediate Rail Width"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                    Case "Intermediate Stile Width"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                    Case "Intermediate Rail Location", "Intermediate Rail Location from Bottom of Slab"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                    Case "Rail Radius"
                        oPD.Answer = zNewGetAvailableDimensionAnswers(SourceWindow, strSlabSubunitName, strParentSubUnitName, strSubUnitName, strQuestion, strCurrentAnswer)
                End Select
                ' An empty result from the filter means no change is wanted, so the previous
                ' answer is restored instead of being blanked.
                If Len(oPD.Answer) = 0 Then oPD.Answer = strCurrentAnswer
                ' Stores oPD back at index i. If PanelDefaults is a value type, the edits above
                ' were made on a copy and would otherwise be lost.
                lDimensionDefaults.Item(i) = oPD
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works on the dimension named strDimensionName inside the child subunit strSubUnitName of the
    ''' slab strSlabSubUnitName. As a side effect it changes answer visibility, and sometimes a
    ''' dimension value or AnsweredBy, before it returns.
    ''' </summary>
    Private Function zNewGetAvailableDimensionAnswers(ByVal SourceWindow As AWindow,
                                                ByVal strSlabSubUnitName As String,
                                                ByVal strParentSubUnitName As String,
                                                ByVal strSubUnitName As String,
                                                ByVal strDimensionName As String,
                                                ByVal strCurrentDefaultAnswer As String) As String
        'This Function returns the new current answer ONLY when it is supposed to CHANGE as
        'an outcome of the rule being run. In all other cases, return ""!
        Dim strReturn As String = ""
        Dim oWindow As Window = SourceWindow
        Do Until oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(oWindow)
        Dim bIsCornerSection As Boolean = CC_IsCornerSection(oWindow)
        Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(oWindow)
        ' strSlab holds the root window's panel style back-end value. It is compared with
        ' "Configure Panel Style" below to collapse numbered intermediate names.
        Dim strSlab As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, vbNullString)
        Dim bCustomSlabSubUnit As Boolean = False
        Dim bSlabSubUnit As Boolean = False

        'Added to allow restricted custom answers to be entered, if 
        'modify stiles and rails has been set by the user (and NOT some third party rule)
        If strSubUnitName.Contains("Intermediate Rail") Then
            Dim qModifyDim As Dimension = oWindow.Dimensions("Modify Intermediate Rails")
            If qModifyDim IsNot Nothing AndAlso qModifyDim.Visible Then
                If qModifyDim.CurrentAnswer IsNot Nothing AndAlso qModifyDim.CurrentAnswer.Visible Then
                    Select Case qModifyDim.CurrentAnswerBackendName
                        Case "No"
                        Case "Yes"
                            bCustomSlabSubUnit = True
                        Case Else
                            bSlabSubUnit = True
                    End Select
                End If
            End If
        ElseIf strSubUnitName.Contains("Intermediate Stile") Then
            Dim qModifyDim As Dimension = oWindow.Dimensions("Modify Intermediate Stiles")
            If qModifyDim IsNot Nothing AndAlso qModifyDim.Visible Then
                If qModifyDim.CurrentAnswer IsNot Nothing AndAlso qModifyDim.CurrentAnswer.Visible Then
                    Select Case qModifyDim.CurrentAnswerBackendName
                        Case "No"
                        Case "Yes"
                            bCustomSlabSubUnit = True
                        Case Else
                            bSlabSubUnit = True
                    End Select
                End If
            End If
        Else
            ' For rails and outer stiles, only "Yes" (custom) and "Regular Stiles" or "Wide
            ' Stiles" (slab) set a flag. Any other answer leaves both flags False.
            Dim qModifyDim As Dimension = oWindow.Dimensions("Modify Stiles and Rails")
            If qModifyDim IsNot Nothing AndAlso qModifyDim.Visible Then
                If qModifyDim.CurrentAnswer IsNot Nothing AndAlso qModifyDim.CurrentAnswer.Visible Then
                    Select Case qModifyDim.CurrentAnswerBackendName
                        Case "Yes"
                            bCustomSlabSubUnit = True
                        Case "Regular Stiles", "Wide Stiles"
                            bSlabSubUnit = True
                    End Select
                End If
            End If
        End If

        'Need the current slab subunit
        Dim currSlabSubunit As AWindow = Nothing
        ' Takes the first slab subunit whose name matches. If none matches, currSlabSubunit stays
        ' Nothing.
        For Each oSlab As Window In SourceWindow.SubUnits.GetByType(SubUnitTypes.Slab)
            If oSlab.SubUnitName = strSlabSubUnitName Then
                currSlabSubunit = oSlab
                Exit For
            End If
        Next
        ' The two location names are answered only by their offset routines and return straight
        ' away. A missing child or dimension, or a name that starts with the prefix but matches
        ' neither case, falls through to the general filtering below.
        If strDimensionName.StartsWith("Intermediate Rail Location") Then 'This is called when you change stuff in the Intermediate rails and stiles. Bad stuff happens if we let this go through to the default code below.
            Dim oChildSubUnit As Window = FindChildSubUnit(currSlabSubunit, strSubUnitName)
            If oChildSubUnit IsNot Nothing Then
                Dim oDimension As Dimension = oChildSubUnit.Dimensions(strDimensionName)
                If oDimension IsNot Nothing Then
                    Select Case strDimensionName
                        Case "Intermediate Rail Location"
                            Return zOffsetsIntermediateRailLocations(SourceWindow, SourceWindow, currSlabSubunit, strSubUnitName)
                        Case "Intermediate Rail Location from Bottom of Slab"
                            Return zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, SourceWindow, currSlabSubunit, strSubUnitName)
                    End Select
                End If
            End If
        ElseIf strDimensionName.StartsWith("Rail Radius") Then
            Dim oChildSubUnit As Window = FindChildSubUnit(currSlabSubunit, strSubUnitName)
            If oChildSubUnit IsNot Nothing Then
                Dim oDimension As Dimension = oChildSubUnit.Dimensions(strDimensionName)
                If oDimension IsNot Nothing Then
                    Dim ReturnValue As String = zSetupHeadRailRadiusDimensionValue(SourceWindow, oChildSubUnit, oChildSubUnit.Dimensions(strDimensionName))
                    Return ReturnValue
                End If
            End If
        End If
        Dim hit As Window = FindChildSubUnit(currSlabSubunit, strSubUnitName)
        If hit Is Nothing Then Return strReturn
        ' Accepts the hit when its parent or grandparent carries the requested parent name, or
        ' when no parent name was given.
        If (hit.ParentWindow.SubUnitName = strParentSubUnitName Or strParentSubUnitName = "") Or (hit.ParentWindow.ParentWindow IsNot Nothing AndAlso hit.ParentWindow.ParentWindow.SubUnitName = strParentSubUnitName) Then
            If hit.SubUnitName = strSubUnitName Then
                Dim oDimension As Dimension = hit.Dimensions(strDimensionName)
                If oDimension IsNot Nothing Then
                    ' The standard answers are set up first, so the visibility passes below work
                    ' on a freshly prepared answer list.
                    zSetupStandardDimensionAnswers(SourceWindow, hit, oDimension)

                    'Now, lets filter things out ONLY IF the custom default was an matched by ANY standard value
                    Dim strStandard As String = ""
                    ' Maps the subunit to the wording used in standard answer names. For example,
                    ' Head Rail becomes "Top Rail", giving the key "Standard Top Rail".
                    Select Case hit.SubUnitName
                        Case "Head Rail"
                            strStandard = "Top Rail"
                        Case "Sill Rail"
                            strStandard = "Bottom Rail"
                        Case "Left Stile"
                            strStandard = "Left Stile"
                        Case "Right Stile"
                            strStandard = "Right Stile"
                        Case "Intermediate Rail 1"
                            strStandard = "Intermediate Rail 1"
                        Case "Intermediate Rail 2"
                            strStandard = "Intermediate Rail 2"
                        Case "Intermediate Rail 3"
                            strStandard = "Intermediate Rail 3"
                        Case "Intermediate Stile 1"
                            strStandard = "Intermediate Stile 1"
                        Case "Intermediate Stile 2"
                            strStandard = "Intermediate Stile 2"
                        Case "Intermediate Stile 3"
                            strStandard = "Intermediate Stile 3"
                        Case "Intermediate Stile 4"
                            strStandard = "Intermediate Stile 4"
                    End Select
                    ' With "Configure Panel Style", numbered intermediates share one standard
                    ' answer. For example, "Intermediate Rail 2" becomes "Intermediate Rail", so
                    ' the key is "Standard Intermediate Rail".
                    If strSlab = "Configure Panel Style" Then
                        If strStandard.StartsWith("Intermediate Rail") Then
                            strStandard = "Intermediate Rail"
                        ElseIf strStandard.StartsWith("Intermediate Stile") Then
                            strStandard = "Intermediate Stile"
                        End If
                    End If
                    Dim sStandardWidth As String = "Standard " & strStandard
                    Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, vbNullString)

                    Dim qLinkedAnswer As Answer = Nothing
                    Dim HR As AWindow = Nothing
                    ' Uses the first Head Rail found in the slab as the reference rail for linking
                    ' stile widths.
                    For Each oHeadRail As AWindow In FindSubUnits(currSlabSubunit, "Head Rail")
                        HR = oHeadRail
                        Exit For
                    Next
                    ' A linked answer is searched for only when custom editing is on, for a Left
                    ' or Right Stile width, and only on the two listed door shapes.
                    If bCustomSlabSubUnit = True Then
                        'Only restrict stile widths if the stiles are not linked
                        '...this means only get on this search path if the sub-unit name is stile,
                        'or stiles are modified per question.
                        If oDimension.BackendName = "Stile Width" AndAlso (strSubUnitName = "Left Stile" Or strSubUnitName = "Right Stile") AndAlso (oWindow.Shape = WindowTypes.SwingingDoor_Transom_LeftSlab Or oWindow.Shape = WindowTypes.Swinging_DoubleDoor) Then
                            'Protect against missing dims
                            If (oWindow.SubUnits.GetByType(SubUnitTypes.Slab).Count = 1 And oWindow.Shape = WindowTypes.SwingingDoor_Transom_LeftSlab) _
                                OrElse (Not (currSlabSubunit.Facing = FacingTypes.Left And strSubUnitName = "Right Stile") _
                                AndAlso Not (currSlabSubunit.Facing = FacingTypes.Right And strSubUnitName = "Left Stile")) Then

                                If HR IsNot Nothing Then
                                    Dim RailWidth As Dimension = HR.Dimensions("Rail Width")
                                    If Not RailWidth Is Nothing AndAlso Not RailWidth.CurrentAnswer Is Nothing Then
                                        For Each Ans As Answer In oDimension.Answers
                                            If Ans.Visible Then
                                                Dim diff As Single = Ans.FloatValue - RailWidth.CurrentAnswer.FloatValue
                                                ' A visible stile answer links when it is equal to
                                                ' the head rail width or wider by at most 0.063. For
                                                ' example, with a rail width of 3.5, an answer of
                                                ' 3.55 gives a diff of 0.05 and links. An answer of
                                                ' 3.625 gives a diff of 0.125 and does not. The
                                                ' first match in answer order wins.
                                                If (SinglesAreEqual(diff, 0) = True) Or (SinglesAreEqual(diff, 0.063) = True) Or ((diff > 0) And (diff < 0.063)) Then
                                                    qLinkedAnswer = Ans
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Each answer passes through every rule below in turn. Any rule can hide it,
                    ' and none of them makes an answer visible again.
                    For Each qAnswer As Answer In oDimension.Answers
                        ' Answers whose back-end name contains "Custom" stay visible only when the
                        ' sash material is "Wood" and the slab-style flag is off.
                        If (strSashMaterial <> "Wood" Or bSlabSubUnit = True) And qAnswer.BackendName.Contains("Custom") Then
                            qAnswer.Visible = False
                        End If
                        ' In slab mode, an intermediate rail or stile keeps only its standard
                        ' answer. This applies only when that standard answer exists and is
                        ' visible; otherwise nothing is hidden by this rule.
                        If bSlabSubUnit = True Then
                            If strSubUnitName.Contains("Intermediate Stile") = True Or strSubUnitName.Contains("Intermediate Rail") = True Then
                                If qAnswer.BackendName <> sStandardWidth Then
                                    If oDimension.Answers(sStandardWidth) IsNot Nothing Then
                                        If oDimension.Answers(sStandardWidth).Visible = True Then
                                            qAnswer.Visible = False
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' For a multi-slide corner section with bIsVistaLuxe False and custom
                        ' editing on, non-intermediate subunits keep only the four listed answers.
                        ' The doubled quote inside each literal is a single inch mark in the
                        ' back-end name.
                        If bIsMultiSlide = True _
                            And bIsCornerSection = True _
                            And bIsVistaLuxe = False _
                            And bCustomSlabSubUnit = True _
                            And strSubUnitName.Contains("Intermediate") = False Then
                            Select Case qAnswer.BackendName
                                Case "Top Rail Answer 3""", "Bottom Rail Answer 4 9/16""", _
                                "Left Stile Answer 3""", "Right Stile Answer 3"""
                                    'We do NOT want to hide these answers here
                                Case Else
                                    qAnswer.Visible = False
                            End Select
                        End If
                        ' With neither flag set, every subunit is reduced to its standard answer,
                        ' again only when that answer exists and is visible.
                        If Not (bCustomSlabSubUnit = True) And Not (bSlabSubUnit = True) Then
                            If qAnswer.BackendName <> sStandardWidth Then
                                If oDimension.Answers(sStandardWidth) IsNot Nothing Then
                                    If oDimension.Answers(sStandardWidth).Visible = True Then
                                        qAnswer.Visible = False
                                    End If
                                End If
                            End If
                        End If

                        ' Once a visible linked answer exists, every other answer is hidden. HR is
                        ' never Nothing on this path, because qLinkedAnswer is only assigned after
                        ' HR has been checked.
                        If qLinkedAnswer IsNot Nothing AndAlso qLinkedAnswer.Visible Then
                            'The main rule has worked to find a linked answer, so ALL 
                            'other answers MUST be hidden!
                            If qLinkedAnswer IsNot qAnswer Then
                                'We found a linked answer, but this is NOT it, so set it to false
                                qAnswer.Visible = False
                            ElseIf qLinkedAnswer.BackendName.Contains("Custom") Then
                                'Otherwise, we need to set custom widths for stiles or rails
                                'Get the linked dimension
                                Dim LinkedDim As Dimension = HR.Dimensions("Overall Rail Width")
                                If LinkedDim IsNot Nothing Then
                                    'Get the base dimension
                                    If LinkedDim.Value > 0 Then
                                        Dim BaseDim As Dimension = hit.Dimensions("Overall Stile Width")
                                        If BaseDim IsNot Nothing Then
                                            'Get the difference
                                            Dim WidthDiff As Single = BaseDim.Value - LinkedDim.Value
                                            ' The stile's Overall Stile Width is kept when it
                                            ' already lies between the rail's Overall Rail Width
                                            ' and 0.063 wider. Otherwise it is set to the rail's
                                            ' width. For example, a stile of 4.0 against a rail of
                                            ' 3.5 gives a diff of 0.5, so the stile becomes 3.5.
                                            If Not ((SinglesAreEqual(WidthDiff, 0) = True) Or (SinglesAreEqual(WidthDiff, 0.063) = True) Or ((WidthDiff > 0) And (WidthDiff < 0.063))) Then
                                                'Set the base dimension value to the linked dimension value here
                                                BaseDim.Value = LinkedDim.Value
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Next

                    ' Under the same multi-slide corner condition as the answer restriction above,
                    ' the dimension is marked as answered by AppropriateFinish.
                    If bIsMultiSlide = True _
                        And bIsCornerSection = True _
                        And bIsVistaLuxe = False _
                        And bCustomSlabSubUnit = True Then
                        oDimension.AnsweredBy = AnsweredBy.AppropriateFinish
                    End If


                    'The following routine filters out a dimension if the data is
                    'not appropriate for this application
                    strReturn = Validate_lDimensionDefaults(oDimension, hit)
                End If
            End If
        End If
        ' Returns an empty string whenever no matching child, parent or dimension was found.
        ' Otherwise it returns the result of Validate_lDimensionDefaults.
        Return strReturn
    End Function

End Class
