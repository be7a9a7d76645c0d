' Builds the grille and mull sections of a unit's description by filling in and returning the
' clsDescriptionGroup passed in. For grilles, each window that has both a grille application and a
' grille pattern first collects its application question answers into one readout. Each of its
' glass panes then gets a sub description joining the application name, the pattern name, that
' readout and a compact bar layout code, and the questions used are registered with the custom
' description list. For mulls, the mulls of this unit's windows are collected, skipping any
' already found in earlier units of the parent common, and each one gets a sub description of
' orientation, type, option and size. In both parts the separators between items depend on
' DescGroup.SplitLines and on "EndsLine" override answers.
Imports System.xml

Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary


    '**************************************************************************
    '** QA KEY Constants
    '**************************************************************************

    Protected Const MULL_THICKNESS_SUFFIX As String = Chr(34) & " thick" 'Chr(34) is the ASCII code for the quotation mark character (")
    ''' <summary>
    ''' Appended to the mull size strings in Desc_GetMullData, so a thickness of 3 reads 3" thick
    ''' and a length of 72 reads 72" length.
    ''' </summary>
    Protected Const MULL_LENGTH_SUFFIX As String = Chr(34) & " length"


    '************************************************************************************
    '** Grille Section Item 
    '************************************************************************************
    Public Function Desc_GetGrilleData(ByVal SourceCommon As AVSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroup As clsDescriptionGroup) As clsDescriptionGroup
        'Set the header back end name
        If DescriptionClass Is Nothing Then DescriptionClass = New clsDescription()
        ' HeaderBackEndName must be set before the loops, because the override and custom
        ' description calls below read it back from DescGroup.
        DescGroup.HeaderBackEndName = GRILLE_SECTION_NAME

        Dim htSubDesc As New Dictionary(Of String, clsSubDescription)
        Dim winCount As Integer = 1
        ' Carries across the items of one glass pane whether the previous item ended a line; it is
        ' reset to False for each pane.
        Dim splitlines As Boolean
        ' Reused first for the overridden pattern name and then as the current value while the sub
        ' description text is joined.
        Dim designItemDesc As String

        'Run thru Windows to create descriptions for each one
        For Counter As Integer = 1 To SourceCommon.Windows.Count
            Dim uWN As String
            Dim StandardGlassLocation As SharedLibrary.GlassLocations
            Dim applicationQA As Question
            ' Windows is zero-based while Counter is one-based; Counter is the window number used
            ' in sub description IDs and custom description entries.
            Dim currentWindow As AWindow = SourceCommon.Windows(Counter - 1)
            ' An empty RestrictedUnits list means every window is described; otherwise only
            ' windows in that list are described.
            If (Not DescriptionClass.RestrictedUnits.Count = 0 AndAlso Not DescriptionClass.RestrictedUnits.Contains(currentWindow)) Then Continue For
            ' Both the application and the pattern must exist and neither may be "None"; otherwise
            ' the window adds no sub descriptions at all, not even the no-grilles text.
            If Not IsNothing(currentWindow.Grilleapp) And Not IsNothing(currentWindow.Grillepattern) AndAlso (Not currentWindow.Grilleapp.DisplayName = "None" And Not currentWindow.Grillepattern.DisplayName = "None") Then
                'Get Window number      
                Dim designReadOut As String = String.Empty
                Dim windowAppName As String = currentWindow.Grilleapp.DisplayName
                Dim windowPatternName As String = currentWindow.Grillepattern.DisplayName
                ' Holds whether the last counted application answer ends a line; it picks the
                ' separator for the next answer and later decides the separator after the readout
                ' in the pane text.
                Dim splitAppQA As Boolean = False 'used to determine if the end of a level should be added 
                'get the application question answer Information
                For Each applicationQA In currentWindow.Grilleapp.Questions

                    'Check IF Custom Description Criteria is chosen.  If yes, only display 
                    'questions that are selected in the Custom Description criteria.
                    If DescriptionClass.CustomDescriptionList.Count > 0 Then
                        ' Registration happens for every application question, before the
                        ' visibility test below, so hidden questions can still reach the custom
                        ' description.
                        Me.AddQuestionToCustomDescription(DescriptionClass, DescGroup.HeaderBackEndName, _
                                                              currentWindow, applicationQA, SourceCommon, Counter)
                    End If


                    ' Hidden questions are still described when their common logic value is
                    ' Required.
                    If applicationQA.Visible = True Or applicationQA.CommonLogicValue = CommonLogicValues.Required Then
                        Dim retValue As String = "" ' Determine if applicationQA.Display Value has an exclamation point as the first character
                        ' If it does, then that means this question's level should not have a QAD. Therefore, leave ensure the string ""
                        ' is assigned to retValue.
                        If DescriptionClass.IsAdditionalDescription = True Then
                            ' Additional descriptions pass the header name and the description
                            ' class; the normal path passes the group itself.
                            retValue = Desc_Question_AnswerDisplay(applicationQA, CType(SourceCommon, VSACommon), DescGroup.HeaderBackEndName, DescriptionClass, Nothing)
                        Else
                            retValue = Desc_Question_AnswerDisplay(applicationQA, CType(SourceCommon, VSACommon), DescGroup, Nothing)
                        End If

                        ' Any answer that contains "!" anywhere is left out entirely. A Nothing
                        ' answer gives 0 from InStr, so it reaches the Nothing check below.
                        If InStr(retValue, "!") = 0 Then
                            If Not retValue Is Nothing Then
                                ' The separator goes only between answers. With SplitLines off,
                                ' answers A and B join as "A, B", or as "A," plus a line break
                                ' plus "B" when A's question ends a line.
                                If Len(designReadOut) > 0 Then
                                    If DescGroup.SplitLines Then
                                        designReadOut &= vbCrLf
                                    ElseIf splitAppQA Then
                                        designReadOut &= "," & vbCrLf
                                    Else
                                        designReadOut &= ", "
                                    End If
                                End If
                                designReadOut &= retValue
                            End If
                            ' The flag is only recomputed for a non-empty answer or when no line
                            ' end is pending, so an empty answer after a line-ending one keeps the
                            ' pending break.
                            If DescGroup.SplitLines = False AndAlso (Len(retValue) > 0 Or splitAppQA = False) Then

                                If (DescriptionClass.IsAdditionalDescription) Then
                                    splitAppQA = Desc_OverrideValues("EndsLine", applicationQA.BackendName, DescGroup.HeaderBackEndName, _
                                                             DescriptionClass, CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                Else
                                    splitAppQA = Desc_OverrideValues("EndsLine", applicationQA.BackendName, DescGroup, _
                                                             CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                End If
                            End If
                        End If
                    End If
                Next

                ' Replaced in both branches below, so each pane always adds a fresh sub
                ' description.
                Dim newSubDescriptionWindowLevel As New clsSubDescription
                For Each currentGlass As Glass In currentWindow.glass

                    ' With restricted units, a pane is described only when some restricted unit
                    ' has a SubUnitType other than NONE and lists this pane among its glass.
                    If Not DescriptionClass.RestrictedUnits.Count = 0 Then
                        Dim found As Boolean = False
                        For Each unit In DescriptionClass.RestrictedUnits
                            If Not unit.SubUnitType = SubUnitTypes.NONE AndAlso unit.glass.Count > 0 AndAlso unit.glass.Contains(currentGlass) Then
                                found = True
                                Exit For
                            End If
                        Next
                        If Not found Then Continue For
                    End If

                    ' The name of the standard glass location becomes a suffix of the sub
                    ' description ID; Unknown gives no suffix.
                    StandardGlassLocation = SharedLibrary.GetStandardGlassLocation(currentWindow, currentGlass)
                    uWN = [Enum].GetName(GetType(SharedLibrary.GlassLocations), StandardGlassLocation)
                    'If the location name is Unknown then we will set uWN to an empty string
                    If uWN = "Unknown" Then uWN = String.Empty

                    ' Collects the grille questions used for this pane, so they can be registered
                    ' with the custom description after the text is built.
                    Dim selQS As New List(Of Question)
                    Dim hviQuestion = currentGlass.Questions(GRILLE_QUESTION_NUMBER_WIDE)
                    Dim vviQuestion = currentGlass.Questions(GRILLE_QUESTION_NUMBER_HIGH)
                    Dim CountOfRadiusBarsQuestion = currentGlass.Questions(GRILLE_QUESTION_NUMBER_OF_RADIUS_BARS)
                    Dim CountOfSpokesQuestion = currentGlass.Questions(GRILLE_QUESTION_NUMBER_OF_SPOKES)
                    Dim SpokeConfigQuestion = currentGlass.Questions(GRILLE_QUESTION_SPOKE_CONFIGURATION)
                    Dim horizontalBarsQuestion = currentGlass.Questions(GRILLE_QUESTION_HORIZONTAL_BARS)
                    Dim verticalBarsQuestion = currentGlass.Questions(GRILLE_QUESTION_VERTICAL_BARS)
                    ' A missing division question, or one answered "None", sends the pane to the
                    ' no-grilles description.
                    Dim divisionQuestion As Question = currentGlass.Questions(GRILLE_DIVISION_TYPE_QUESTION_NAME)

                    Dim newDesc As New Dictionary(Of String, String)
                    Dim patternName As String = windowPatternName
                    Dim aVDesign As String = ""
                    designItemDesc = String.Empty
                    If Not divisionQuestion Is Nothing AndAlso Not divisionQuestion.CurrentStringValue = "None" Then
                        If currentWindow.Grillepattern.DisplayName <> "None" Then
                            ' The hub type is read from the window's first pane, not the current
                            ' one. It is added to the pattern name only when this pane has more
                            ' than zero radius bars.
                            Dim hubTypeQuestion As Question = currentWindow.glass(0).Questions(GRILLE_QUESTION_HUB_TYPE)
                            If Not IsNothing(hubTypeQuestion) AndAlso Not CountOfRadiusBarsQuestion Is Nothing AndAlso CountOfRadiusBarsQuestion.CurrentFloatValue > 0 Then
                                patternName = patternName & GRILLE_HUB_TYPE_CONJUNCTION & hubTypeQuestion.CurrentStringValue
                            End If
                        End If
                        selQS.Add(divisionQuestion)
                        Dim grilleLayout As String = String.Empty
                        If Not hviQuestion Is Nothing Then
                            If hviQuestion.CurrentFloatValue > 0 AndAlso hviQuestion.Visible = True Then
                                ' The layout code starts with counts, for example 3 wide and 2
                                ' high gives "3W2H"; zero or hidden counts add nothing.
                                grilleLayout = hviQuestion.CurrentFloatValue & "W"
                            End If
                            ' The question is registered even when its count is zero or hidden, as
                            ' long as it exists.
                            selQS.Add(hviQuestion)
                        End If

                        If Not vviQuestion Is Nothing Then
                            If vviQuestion.CurrentFloatValue > 0 AndAlso vviQuestion.Visible = True Then
                                grilleLayout &= vviQuestion.CurrentFloatValue & "H"
                            End If
                            selQS.Add(vviQuestion)
                        End If

                        ' Position letters need both bar questions. A space is added first
                        ' whenever the code is not empty, even if no letter follows. For example
                        ' "3W2H", with a vertical answer containing the left-bars text and a
                        ' horizontal answer containing the top-bars text, gives "3W2H LT".
                        If Not horizontalBarsQuestion Is Nothing AndAlso Not verticalBarsQuestion Is Nothing Then
                            If Not grilleLayout.Length = 0 Then grilleLayout &= " "
                            If InStr(verticalBarsQuestion.CurrentStringValue, GRILLE_QUESTION_VERT_BARS_LEFT_BARS) > 0 Then
                                grilleLayout &= "L"
                            End If
                            If InStr(verticalBarsQuestion.CurrentStringValue, GRILLE_QUESTION_VERT_BARS_RIGHT_BARS) > 0 Then
                                grilleLayout &= "R"
                            End If
                            If InStr(verticalBarsQuestion.CurrentStringValue, "Center") > 0 Then
                                grilleLayout &= "C"
                            End If
                            If InStr(horizontalBarsQuestion.CurrentStringValue, GRILLE_QUESTION_HORZ_BARS_TOP_BARS) > 0 Then
                                grilleLayout &= "T"
                            End If
                            If InStr(horizontalBarsQuestion.CurrentStringValue, GRILLE_QUESTION_HORZ_BARS_BOTTOM_BARS) > 0 Then
                                grilleLayout &= "B"
                            End If
                            If InStr(horizontalBarsQuestion.CurrentStringValue, "Center") > 0 Then
                                grilleLayout &= "C"
                            End If
                        End If

                        ' Each bar question is registered on its own, even when the other one is
                        ' missing.
                        If Not horizontalBarsQuestion Is Nothing Then
                            selQS.Add(horizontalBarsQuestion)
                        End If

                        If Not verticalBarsQuestion Is Nothing Then
                            selQS.Add(verticalBarsQuestion)
                        End If

                        ' The radius count is appended with no separator, for example "3W2H L"
                        ' plus two radius bars gives "3W2H L2R". With exactly two radius bars, the
                        ' sunburst pattern name is also swapped for the double sunburst name.
                        If Not CountOfRadiusBarsQuestion Is Nothing AndAlso CountOfRadiusBarsQuestion.Visible = True Then
                            If CountOfRadiusBarsQuestion.CurrentFloatValue > 0 Then
                                grilleLayout &= CountOfRadiusBarsQuestion.CurrentFloatValue.ToString & "R"
                                If InStr(patternName, GRILLE_SUNBURST_PATTERN_NAME) > 0 And CountOfRadiusBarsQuestion.CurrentFloatValue = 2 Then
                                    patternName = Replace(patternName, GRILLE_SUNBURST_PATTERN_NAME, GRILLE_DOUBLE_SUNBURST_PATTERN_NAME)
                                End If
                            End If
                            selQS.Add(CountOfRadiusBarsQuestion)
                        End If

                        If Not CountOfSpokesQuestion Is Nothing AndAlso CountOfSpokesQuestion.Visible = True Then
                            ' The spoke count is appended whenever the question is visible, so a
                            ' count of zero still adds "0S".
                            grilleLayout &= CountOfSpokesQuestion.CurrentFloatValue.ToString & "S"
                            selQS.Add(CountOfSpokesQuestion)
                        End If

                        If (Not SpokeConfigQuestion Is Nothing AndAlso SpokeConfigQuestion.Visible AndAlso _
                            Not SpokeConfigQuestion.CurrentAnswer Is Nothing) Then
                            ' The spoke configuration is added as text only when it differs from
                            ' the normal configuration name; the question is registered either
                            ' way.
                            If Not SpokeConfigQuestion.CurrentStringValue = GRILLE_NORMAL_SPOKE_CONFIG_NAME Then
                                grilleLayout &= " " & SpokeConfigQuestion.CurrentStringValue
                            End If
                            selQS.Add(SpokeConfigQuestion)
                        End If

                        ' aVDesign stays empty when the application name is empty; the pattern
                        ' name below follows the same rule.
                        If windowAppName.Length > 0 Then
                            If DescriptionClass.IsAdditionalDescription Then
                                aVDesign = Desc_OverrideValues("GrilleAppName", windowAppName, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), Nothing)
                            Else
                                aVDesign = Desc_OverrideValues("GrilleAppName", windowAppName, DescGroup, CType(SourceCommon, VSACommon), Nothing)
                            End If
                        End If

                        If patternName.Length > 0 Then
                            If DescriptionClass.IsAdditionalDescription Then
                                designItemDesc = Desc_OverrideValues("GrillePatternName", patternName, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), Nothing)
                            Else
                                designItemDesc = Desc_OverrideValues("GrillePatternName", patternName, DescGroup, CType(SourceCommon, VSACommon), Nothing)
                            End If
                        End If

                        ' The code built so far is handed to Desc_GrilleBarLayout, and its result
                        ' replaces the code.
                        grilleLayout = Desc_GrilleBarLayout(grilleLayout, currentGlass, CType(currentWindow, Window), CType(SourceCommon, VSACommon))

                        ' Dictionary.Add throws on a duplicate key, so GrilleInfoQAKey must differ
                        ' from the three literal keys used here.
                        newDesc.Add("GrilleApp", aVDesign)
                        newDesc.Add("GrillePattern", designItemDesc)
                        newDesc.Add(GrilleInfoQAKey, designReadOut)
                        newDesc.Add("GrilleLayout", grilleLayout)

                        'Create Glass Sub description
                        newSubDescriptionWindowLevel = New clsSubDescription
                        ' Reset so that line-end state from the previous pane does not carry into
                        ' this one.
                        splitlines = False

                        'Create Design Item Description from Answer Value Description from above plus Level1 QA
                        For Each valueItem As KeyValuePair(Of String, String) In newDesc 'Loop thru all values returned for each level
                            ' Empty or blank values add neither text nor a separator. The same
                            ' joining and separator rules as the application answer readout apply
                            ' here.
                            designItemDesc = valueItem.Value
                            If designItemDesc IsNot Nothing AndAlso designItemDesc.Trim.Length > 0 Then
                                If newSubDescriptionWindowLevel.Desc IsNot Nothing AndAlso newSubDescriptionWindowLevel.Desc.Length > 0 Then
                                    'Add preceding commas
                                    If DescGroup.SplitLines Then
                                        newSubDescriptionWindowLevel.Desc &= vbCrLf
                                    ElseIf splitlines Then
                                        newSubDescriptionWindowLevel.Desc &= "," & vbCrLf
                                    Else
                                        newSubDescriptionWindowLevel.Desc &= ", "
                                    End If
                                End If
                                newSubDescriptionWindowLevel.Desc &= designItemDesc
                            End If

                            ' Decides whether the next item starts a new line. The app and pattern
                            ' entries ask the "EndsLine" override with their names, the readout
                            ' entry reuses the flag left by its last answer, and the layout entry
                            ' leaves the flag unchanged.
                            If DescGroup.SplitLines = False AndAlso (designItemDesc.Length > 0 Or splitlines = False) Then
                                Select Case valueItem.Key
                                    Case "GrilleApp" 'Get Grille Application Name
                                        If (DescriptionClass.IsAdditionalDescription) Then
                                            splitlines = Desc_OverrideValues("EndsLine", currentWindow.Grilleapp.DisplayName, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                        Else
                                            splitlines = Desc_OverrideValues("EndsLine", currentWindow.Grilleapp.DisplayName, DescGroup, CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                        End If
                                    Case "GrillePattern" 'Get Pattern
                                        If (DescriptionClass.IsAdditionalDescription) Then
                                            splitlines = Desc_OverrideValues("EndsLine", patternName, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                        Else
                                            splitlines = Desc_OverrideValues("EndsLine", patternName, DescGroup, CType(SourceCommon, VSACommon), Nothing).Trim.ToUpper() = "TRUE"
                                        End If
                                    Case GrilleInfoQAKey
                                        splitlines = splitAppQA
                                End Select
                            End If
                        Next

                        'Re-Create newDesc with values so that it can be added to the Custom List Object Down Below
                        newDesc("GrilleApp") = windowAppName
                        newDesc("GrillePattern") = patternName

                        'Add QA's that were added to selQS to the Dictionary that will
                        'be added to the Custom Description List Object
                        For Each q As Question In selQS
                            ' Uses the section constant directly; it is the same value assigned to
                            ' HeaderBackEndName at the top of the method.
                            Me.AddQuestionToCustomDescription(DescriptionClass, GRILLE_SECTION_NAME, _
                                                                 currentWindow, q, SourceCommon, Counter)
                        Next
                        AddGrilleDataToCustomDescription(DescriptionClass, currentWindow, SourceCommon, newDesc, Counter, uWN)
                    Else 'Provide a No Grilles Description
                        newSubDescriptionWindowLevel = New clsSubDescription
                        ' This branch registers no questions and adds no grille data to the custom
                        ' description.
                        newSubDescriptionWindowLevel.Desc = Desc_NoGrillesDescription("None", currentGlass, CType(currentWindow, Window), CType(SourceCommon, VSACommon))
                    End If

                    'Add Glass Specific Descriptions
                    newSubDescriptionWindowLevel.ID = Counter.ToString
                    ' The ID is the window number, with the location name added after a space when
                    ' there is one, so window 2 at location L gives "2 L". Unique_IDs is kept
                    ' equal to the ID.
                    newSubDescriptionWindowLevel.Unique_IDs = Counter.ToString
                    If Len(uWN) > 0 Then
                        newSubDescriptionWindowLevel.ID &= " " & uWN
                        newSubDescriptionWindowLevel.Unique_IDs = newSubDescriptionWindowLevel.ID
                    End If
                    ' One sub description is added per included pane, so panes without a location
                    ' name in the same window share an ID.
                    DescGroup.SubDescList.Add(newSubDescriptionWindowLevel)
                Next
            End If
        Next

        Return DescGroup
    End Function

    ''' <summary>
    ''' Builds one sub description per mull owned by this unit. Each one joins orientation, type,
    ''' option and size, and each part can be turned on or off by a Desc_OverrideSettings switch.
    ''' </summary>
    Public Function Desc_GetMullData(ByVal SourceCommon As AVSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroup As clsDescriptionGroup) As clsDescriptionGroup


        DescGroup.HeaderBackEndName = MULL_SECTION_NAME
        DescGroup.LocationPrefix = MULL_SECTION_NAME
        ' Kept off so that several mulls with identical text each stay listed.
        DescGroup.RemoveDuplicates = False 'Do Not Remove Any DUPLICATES for multiple window mulls

        ' Unlike the grille method, a Nothing DescriptionClass is not replaced here; it just means
        ' the normal, non-additional path is used.
        Dim isAdditionalDescription As Boolean = False
        If Not DescriptionClass Is Nothing AndAlso DescriptionClass.IsAdditionalDescription = True Then
            isAdditionalDescription = True
        End If

        'Gather list of mulls from the units that come before this one in the common
        Dim allOtherMullsInOtherUnits As New MullList
        ' Walks the units of the parent common of the first window set, in order, and stops at
        ' this unit, so only mulls of earlier units are gathered. WindowSets must not be empty.
        For Each aSet As AVSACommon In SourceCommon.WindowSets(0).ParentCommon
            ' Reference comparison, so the loop stops at this exact unit object.
            If aSet Is SourceCommon Then Exit For

            For Each win As AWindow In aSet.Windows
                allOtherMullsInOtherUnits.AddRangeUnique(win.LeftMulls)
                allOtherMullsInOtherUnits.AddRangeUnique(win.RightMulls)
                allOtherMullsInOtherUnits.AddRangeUnique(win.TopMulls)
                allOtherMullsInOtherUnits.AddRangeUnique(win.BottomMulls)
            Next
        Next

        ' A mull shared by two windows of this unit is listed once, and a mull already found in an
        ' earlier unit is left to that unit.
        Dim allMullsInWindowSectionList As New MullList
        For Each win As AWindow In SourceCommon.Windows
            For Each aMull As Mull In win.LeftMulls
                If Not allOtherMullsInOtherUnits.Contains(aMull) Then
                    allMullsInWindowSectionList.AddUnique(aMull)
                End If
            Next
            For Each aMull As Mull In win.RightMulls
                If Not allOtherMullsInOtherUnits.Contains(aMull) Then
                    allMullsInWindowSectionList.AddUnique(aMull)
                End If
            Next
            For Each aMull As Mull In win.TopMulls
                If Not allOtherMullsInOtherUnits.Contains(aMull) Then
                    allMullsInWindowSectionList.AddUnique(aMull)
                End If
            Next
            For Each aMull As Mull In win.BottomMulls
                If Not allOtherMullsInOtherUnits.Contains(aMull) Then
                    allMullsInWindowSectionList.AddUnique(aMull)
                End If
            Next
        Next


        'Loop thru mulls to create a description for each
        Dim subCount As Integer = 0
        ' subCount rises for every mull, even one that produces no text, so the IDs can skip
        ' numbers.
        For Each amull As Mull In allMullsInWindowSectionList
            subCount += 1
            'For each mull pattern create the full descriptions
            Dim newSB As New System.Text.StringBuilder

            'Add Mull Orientation
            If Desc_OverrideSettings("IncludeMullOrientation", True, MULL_SECTION_NAME, DescriptionClass, SourceCommon) = True Then
                ' The orientation enum name is written as is.
                newSB.Append(amull.MullOrientation.ToString)
            End If

            '*** ADD MULL TYPE
            If Desc_OverrideSettings("IncludeMullType", True, MULL_SECTION_NAME, DescriptionClass, SourceCommon) = True Then
                ' Every "Mull" is removed from the type enum name before the override lookup and
                ' spacing.
                Dim mullTypeStr As String = Replace(amull.MullType.ToString, "Mull", "")

                If isAdditionalDescription Then
                    mullTypeStr = Desc_OverrideValues("MullTypes", mullTypeStr, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), amull)
                Else
                    mullTypeStr = Desc_OverrideValues("MullTypes", mullTypeStr, DescGroup, CType(SourceCommon, VSACommon), amull)
                End If

                If newSB.Length > 0 Then newSB.Append(" ")
                newSB.Append(AddSpacesBetweenUCaseSegments(mullTypeStr))
            End If

            '*** ADD MULL OPTION
            If Desc_OverrideSettings("IncludeMullOption", False, MULL_SECTION_NAME, DescriptionClass, SourceCommon) = True Then
                Dim mOptionString As String = String.Empty
                Dim mo As MullOption = amull.SelectedMullOption
                If Not mo Is Nothing Then
                    ' This call passes the section name constant even in the normal path. The
                    ' option is preceded by a comma, not a space.
                    mOptionString = Desc_OverrideValues("MullOptionDisplay", mo.DisplayName, MULL_SECTION_NAME, DescriptionClass, CType(SourceCommon, VSACommon), amull)
                    If newSB.Length > 0 Then newSB.Append(", ")
                    newSB.Append(mOptionString)
                End If
            End If

            '*** ADD Mull WxH Values
            If Desc_OverrideSettings("IncludeMullSize", True, MULL_SECTION_NAME, DescriptionClass, SourceCommon) = True Then
                'Get Mull thickness and length size values
                Dim mullThicknessDecimal As String = String.Empty
                Dim mullLengthDecimal As String = String.Empty
                ' A vertical mull takes its length from Width and its thickness from Height, and a
                ' horizontal mull the reverse. Any other orientation leaves both empty, so only
                ' the suffixes are written.
                Select Case amull.MullOrientation
                    Case MullOrientations.VERTICAL
                        mullLengthDecimal = amull.Width.ToString
                        mullThicknessDecimal = amull.Height.ToString
                    Case MullOrientations.HORIZONTAL
                        mullLengthDecimal = amull.Height.ToString
                        mullThicknessDecimal = amull.Width.ToString
                End Select

                ' For example, a vertical mull with Width 72 and Height 3 becomes 3" thick and 72"
                ' length.
                mullThicknessDecimal &= MULL_THICKNESS_SUFFIX
                mullLengthDecimal &= MULL_LENGTH_SUFFIX

                Dim mullValueType As String = String.Empty
                If isAdditionalDescription Then
                    mullValueType = Desc_OverrideValues("MullValueType", "Default", DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), amull)
                Else
                    mullValueType = Desc_OverrideValues("MullValueType", "Default", DescGroup, CType(SourceCommon, VSACommon), amull)
                End If

                ' Only "MullAnswer" changes anything. When the mull's current answer exists and is
                ' visible, the whole thickness text, suffix included, is replaced by the
                ' overridden answer name while the length stays; otherwise the default sizes
                ' remain.
                Select Case mullValueType
                    Case "MullAnswer"
                        If Not amull.CurrentAnswer Is Nothing AndAlso amull.CurrentAnswer.Visible Then
                            Dim mullAnswerName As String = amull.CurrentAnswer.DisplayName
                            If isAdditionalDescription Then
                                mullThicknessDecimal = Desc_OverrideValues("MullAnswerName", mullAnswerName, DescGroup.HeaderBackEndName, DescriptionClass, CType(SourceCommon, VSACommon), amull)
                            Else
                                mullThicknessDecimal = Desc_OverrideValues("MullAnswerName", mullAnswerName, DescGroup, CType(SourceCommon, VSACommon), amull)
                            End If
                        End If
                End Select

                If newSB.Length > 0 Then newSB.Append(" ")
                ' Adds a segment such as 3" thick, 72" length after a space.
                newSB.Append(mullThicknessDecimal & ", " & mullLengthDecimal)
            End If

            'Create mull sub description if sb is greaterthan zero.
            If newSB.Length > 0 Then
                Dim newSubDescription As New clsSubDescription
                newSubDescription.Desc = newSB.ToString
                newSubDescription.ID = subCount.ToString
                newSubDescription.Unique_IDs = subCount.ToString
                DescGroup.SubDescList.Add(newSubDescription)
            End If
        Next

        ' Sub descriptions are appended to the caller's group, so anything already in it stays
        ' there.
        Return DescGroup
    End Function
End Class
