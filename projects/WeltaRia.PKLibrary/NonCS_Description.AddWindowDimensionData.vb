' Walks a window tree and its wrapping question groups, adding dimension, question and grille
' entries to every description that applies to each window, glass piece or wrapping. The two
' recursive window walkers share one stack of (window, index) pairs: a window may push itself
' before visiting its sub-windows and pops afterward, so each call sees the prefix chain of its
' ancestors. Sub-windows are numbered from 1 by their position in the parent's SubUnits. The
' grille routine works per glass piece, builds a compact layout code from several grille
' questions, and orders those questions ahead of the rest before adding them. Full descriptions
' get full grille sections, while other descriptions get partial sections only for items they
' report using. Wrapping questions are added with an empty prefix stack.
Imports TormeVex
Imports WeltaRia
Imports WeltaRiaInterface
Imports ZALDETIA.DataAccessInterface

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Add description items for window dimensions.
    ''' </summary>
    ''' <param name="Descriptions">Descriptions being created.</param>
    ''' <param name="SourceWindow">Window being examined.</param>
    ''' <param name="WindowIndex">Current index of window.</param>
    ''' <param name="PrevPrefixes">List of previously added window indexes.</param>
    Private Sub AddWindowDimensionData(ByVal Descriptions As DescriptionList, ByVal SourceWindow As AWindow, ByVal WindowIndex As Integer, ByVal PrevPrefixes As Stack(Of KeyValuePair(Of AWindow, Integer)))

        ' Only descriptions that apply to this window receive its dimensions. If none apply,
        ' nothing is added here, but the recursion below still runs, so sub-windows can still
        ' contribute.
        Dim CurrentDescriptions As DescriptionList = GetApplicableDescriptions(Descriptions, SourceWindow)

        ' Skipping when the count is zero also avoids walking the dimensions for nothing.
        If CurrentDescriptions.Count > 0 Then
            ' Dimensions form the outer loop and descriptions the inner one, so each description
            ' receives them in window order. With 3 dimensions and 2 descriptions, AddDimension is
            ' called 6 times. PrevPrefixes is passed before this window is pushed, so the window's
            ' own entries carry WindowIndex plus its ancestors' prefixes only.
            For Each SourceDimension As Dimension In SourceWindow.Dimensions
                For Each CurrentDescription As Description In CurrentDescriptions
                    'Add the dimension item to the description.
                    CurrentDescription.AddDimension(WINDOW_DIMENSIONS_SECTION_NAME, _
                                                    SourceWindow, SegmentKeyType.Window, WindowIndex, _
                                                    SourceDimension, PrevPrefixes, Nothing, Nothing)
                Next
            Next
        End If

        'See if this window needs to have its index number added to the list of prefixes.
        Dim MustRemovePrefix As Boolean = False
        ' A window becomes a prefix level when its SubUnitType is 0, or when it is one of two or
        ' more siblings. An only-child sub-window with a nonzero SubUnitType is not pushed. For
        ' example, a type-0 root at index 1 with two children pushes (root,1). The second child
        ' then pushes (child,2), and that child's descendants see both entries.
        If SourceWindow.SubUnitType = 0 OrElse (SourceWindow.ParentWindow IsNot Nothing AndAlso SourceWindow.ParentWindow.SubUnits.Count > 1) Then
            ' Because a Stack is used, the Pop at the end removes exactly this entry, as long as
            ' every deeper call pops what it pushed.
            PrevPrefixes.Push(New KeyValuePair(Of AWindow, Integer)(SourceWindow, WindowIndex))
            MustRemovePrefix = True
        End If

        'Add data from all of the child sub-windows.
        For SubUnitIndex As Integer = 0 To SourceWindow.SubUnits.Count - 1
            ' SubUnits is read by position, so the index handed down is the child's place in this
            ' list, not a stored number.
            Dim SourceSubWindow As AWindow = SourceWindow.SubUnits(SubUnitIndex)
            ' The child index is one-based (SubUnitIndex + 1). The same stack instance travels
            ' through the whole recursion, so pushes and pops must stay balanced.
            AddWindowDimensionData(Descriptions, SourceSubWindow, SubUnitIndex + 1, PrevPrefixes)
        Next

        ' The stack is popped only when this call pushed. Otherwise an ancestor's entry would be
        ' removed, and later siblings would be keyed with the wrong prefix chain.
        If MustRemovePrefix Then PrevPrefixes.Pop()

    End Sub

    ''' <summary>
    ''' Add description items for window questions.
    ''' </summary>
    ''' <param name="Descriptions">Descriptions being created.</param>
    ''' <param name="SourceWindow">Window being examined.</param>
    ''' <param name="WindowIndex">Current index of window.</param>
    ''' <param name="PrevPrefixes">List of previously added window indexes.</param>
    Private Sub AddWindowQuestionData(ByVal Descriptions As DescriptionList, ByVal SourceWindow As AWindow, ByVal WindowIndex As Integer, ByVal PrevPrefixes As Stack(Of KeyValuePair(Of AWindow, Integer)))

        ' This is the same filtering as in the dimension walk. Windows with no applicable
        ' description add nothing, but their sub-windows are still visited.
        Dim CurrentDescriptions As DescriptionList = GetApplicableDescriptions(Descriptions, SourceWindow)

        ' Each applicable description gets every question of every question group, in group order
        ' and then question order.
        If CurrentDescriptions.Count > 0 Then
            For Each SourceQuestionGroup As QuestionGroup In SourceWindow.QuestionGroups
                For Each SourceQuestion As Question In SourceQuestionGroup.Questions
                    ' The final argument is True when the question's CommonLogicValue is Hide, or
                    ' when the question is visible. So a hidden question flagged Hide is still
                    ' passed True, while a hidden question with any other value is passed False.
                    For Each CurrentDescription As Description In CurrentDescriptions
                        'Add the question item to the description.
                        CurrentDescription.AddQuestion(SourceQuestionGroup, _
                                                       SourceWindow, SegmentKeyType.Window, WindowIndex, _
                                                       PrevPrefixes, SourceQuestion, Nothing, _
                                                       (SourceQuestion.CommonLogicValue = CommonLogicValues.Hide Or SourceQuestion.Visible))
                    Next
                Next
            Next
        End If

        'See if this window needs to have its index number added to the list of prefixes.
        Dim MustRemovePrefix As Boolean = False
        ' This uses the same prefix rule as the dimension walk, so a window's questions and
        ' dimensions are keyed with the same prefix chain.
        If SourceWindow.SubUnitType = 0 OrElse (SourceWindow.ParentWindow IsNot Nothing AndAlso SourceWindow.ParentWindow.SubUnits.Count > 1) Then
            ' The entry pairs the window with the index its parent gave it, not with the number of
            ' prefixes.
            PrevPrefixes.Push(New KeyValuePair(Of AWindow, Integer)(SourceWindow, WindowIndex))
            MustRemovePrefix = True
        End If

        'Add data from all of the child sub-windows.
        For SubUnitIndex As Integer = 0 To SourceWindow.SubUnits.Count - 1
            ' The one-based numbering and stack sharing are the same as in AddWindowDimensionData.
            Dim SourceSubWindow As AWindow = SourceWindow.SubUnits(SubUnitIndex)
            ' The recursion goes depth first, so a window's whole subtree is added before its next
            ' sibling.
            AddWindowQuestionData(Descriptions, SourceSubWindow, SubUnitIndex + 1, PrevPrefixes)
        Next

        ' The stack is popped only if this call pushed, which keeps the shared stack balanced for
        ' sibling windows.
        If MustRemovePrefix Then PrevPrefixes.Pop()

    End Sub

    ''' <summary>
    ''' Add descriptions for grilles to window.
    ''' </summary>
    ''' <param name="Descriptions">Descriptions being created.</param>
    ''' <param name="SourceWindow">Window whose grilles are being examined.</param>
    ''' <param name="WindowIndex">Current index of window.</param>
    Private Sub AddGrilleData(ByVal Descriptions As DescriptionList, ByVal SourceWindow As AWindow, ByVal WindowIndex As Integer)

        ' A grille application and a grille pattern are both required. If either is Nothing, this
        ' window adds no grille data at all, not even the "None" layout item.
        Dim SourceGrilleApp As AGrilleApp = SourceWindow.Grilleapp
        Dim SourceGrillePattern As AGrillePattern = SourceWindow.Grillepattern

        If SourceGrilleApp IsNot Nothing AndAlso SourceGrillePattern IsNot Nothing Then
            'This is different from regular glass based sections.  A standard glass
            'based section has a separate AddItem for each glass piece for each possible
            'description.  In the porch section, however, it is the combination of
            'divisions and pattern that combine to form the lite pattern.
            'Therefore, window divisions and the grille application for those divisions
            'are packaged together as a single expression of the pattern used to make
            'the entire pattern of one of the window lites.
            '
            'We also need a different display format for some of the numbers.

            Dim NumOfGlassPieces As Integer = SourceWindow.glass.Count
            ' Each glass piece of the window is handled separately, with its own applicable
            ' descriptions and its own layout text.
            For GlassIndex As Integer = 0 To NumOfGlassPieces - 1

                Dim SourceGlass As Glass = SourceWindow.glass.Item(GlassIndex)
                ' Descriptions are filtered by the glass piece rather than by the window, so
                ' different lites can land in different descriptions.
                Dim CurrentDescriptions As DescriptionList = GetApplicableDescriptions(Descriptions, SourceGlass)

                If CurrentDescriptions.Count > 0 Then
                    ' The pattern text starts as the display name. It may later have the sunburst
                    ' name replaced or the hub type appended, and both full and partial pattern
                    ' items use the final text.
                    Dim GrillePatternText As String = SourceGrillePattern.DisplayName
                    Dim GrilleLayoutText As String = String.Empty
                    Dim GrilleLayoutStringBuilder As New System.Text.StringBuilder
                    ' This ordered list receives the questions consumed by the layout code, in the
                    ' order they are read: division, wide, high, vertical and horizontal bars, hub
                    ' type, radius bars, spokes, spoke configuration, and then every remaining
                    ' glass question.
                    Dim GrilleLayoutQuestions As New List(Of Question)
                    ' The flag stays False unless the division question exists and is not "None".
                    ' Full descriptions then get only a "None" layout item.
                    Dim GrilleLayoutValid As Boolean = False

                    ' A zero GAI or GPI skips layout building entirely. The layout text stays
                    ' empty and the layout question list stays empty.
                    If SourceGrilleApp.GAI <> 0 AndAlso SourceGrillePattern.GPI <> 0 Then

                        ' This is a working copy of all the glass questions. Each question that is
                        ' used is removed from it, so what is left can be appended after the
                        ' ordered ones.
                        Dim IEGrilleLayoutQuestions As New List(Of Question)
                        For Each GrilleLayoutQuestion As Question In SourceGlass.Questions
                            IEGrilleLayoutQuestions.Add(GrilleLayoutQuestion)
                        Next

                        'Start with the Grille Division question.
                        Dim GrilleDivisionQuestion As Question = SourceGlass.Questions(GRILLE_DIVISION_TYPE_QUESTION_NAME)
                        ' Without a division question the layout is not valid, and no other grille
                        ' question is examined.
                        If GrilleDivisionQuestion IsNot Nothing Then
                            IEGrilleLayoutQuestions.Remove(GrilleDivisionQuestion)
                            GrilleLayoutQuestions.Add(GrilleDivisionQuestion)

                            'If the "Grille Division Type" value is anything other than "None",
                            'the grille pattern will be a series of window lites.
                            If GrilleDivisionQuestion.CurrentStringValue <> "None" Then
                                GrilleLayoutValid = True

                                'If "Grille Division Type" is rectangular or square, the "Number Wide"
                                'and "Number High" questions are used to describe the division
                                'of the lites.
                                Dim IterationGrilleQuestion As Question = Nothing

                                ' Visibility only controls whether the value is written into the
                                ' text. A hidden question is still moved into the ordered list.
                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_NUMBER_WIDE)
                                If IterationGrilleQuestion IsNot Nothing Then
                                    If IterationGrilleQuestion.Visible = True Then
                                        ' For 3 wide and 2 high, the text becomes "3W2H".
                                        GrilleLayoutStringBuilder.Append(IterationGrilleQuestion.CurrentFloatValue.ToString)
                                        GrilleLayoutStringBuilder.Append("W")
                                    End If
                                    IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                    GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                End If

                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_NUMBER_HIGH)
                                If IterationGrilleQuestion IsNot Nothing Then
                                    If IterationGrilleQuestion.Visible = True Then
                                        GrilleLayoutStringBuilder.Append(IterationGrilleQuestion.CurrentFloatValue.ToString)
                                        GrilleLayoutStringBuilder.Append("H")
                                    End If
                                    IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                    GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                End If

                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_VERTICAL_BARS)
                                ' Bar letters are written only when both the vertical and
                                ' horizontal bar questions exist. If the horizontal one is
                                ' missing, the vertical question is not moved here and ends up
                                ' among the leftovers.
                                If IterationGrilleQuestion IsNot Nothing Then
                                    Dim HorizontalBarsQuestion As Question _
                                        = SourceGlass.Questions(GRILLE_QUESTION_HORIZONTAL_BARS)
                                    If HorizontalBarsQuestion IsNot Nothing Then

                                        ' A space separates the bar letters from earlier text only
                                        ' when earlier text exists. For example, "3W2H" followed
                                        ' by left and top bars gives "3W2H LT".
                                        If GrilleLayoutStringBuilder.Length > 0 Then GrilleLayoutStringBuilder.Append(" ")

                                        Dim CurrentBars As String = String.Empty

                                        CurrentBars = IterationGrilleQuestion.CurrentStringValue
                                        ' Letters are always written in the order L, R, C for
                                        ' vertical bars and then T, B, C for horizontal bars.
                                        ' "Center" is matched as a literal substring.
                                        If CurrentBars.Contains(GRILLE_QUESTION_VERT_BARS_LEFT_BARS) Then GrilleLayoutStringBuilder.Append("L")
                                        If CurrentBars.Contains(GRILLE_QUESTION_VERT_BARS_RIGHT_BARS) Then GrilleLayoutStringBuilder.Append("R")
                                        If CurrentBars.Contains("Center") Then GrilleLayoutStringBuilder.Append("C")

                                        CurrentBars = HorizontalBarsQuestion.CurrentStringValue
                                        If CurrentBars.Contains(GRILLE_QUESTION_HORZ_BARS_TOP_BARS) Then GrilleLayoutStringBuilder.Append("T")
                                        If CurrentBars.Contains(GRILLE_QUESTION_HORZ_BARS_BOTTOM_BARS) Then GrilleLayoutStringBuilder.Append("B")
                                        If CurrentBars.Contains("Center") Then GrilleLayoutStringBuilder.Append("C")

                                        IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                        GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                        IEGrilleLayoutQuestions.Remove(HorizontalBarsQuestion)
                                        GrilleLayoutQuestions.Add(HorizontalBarsQuestion)
                                    End If
                                End If

                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_NUMBER_OF_RADIUS_BARS)
                                If IterationGrilleQuestion IsNot Nothing Then
                                    Dim NumOfRadiusBars As Single = IterationGrilleQuestion.CurrentFloatValue
                                    ' With zero radius bars, no radius text is written and the hub
                                    ' type question is not read, so the hub type question falls
                                    ' through to the leftovers.
                                    If NumOfRadiusBars > 0.0 Then
                                        If IterationGrilleQuestion.Visible = True Then
                                            GrilleLayoutStringBuilder.Append(NumOfRadiusBars.ToString())
                                            GrilleLayoutStringBuilder.Append("R")
                                            ' Exactly two visible radius bars turn a pattern name
                                            ' containing the sunburst name into the double
                                            ' sunburst name. This happens before the hub type is
                                            ' appended.
                                            If NumOfRadiusBars = 2.0 AndAlso GrillePatternText.Contains(GRILLE_SUNBURST_PATTERN_NAME) Then
                                                GrillePatternText = GrillePatternText.Replace(GRILLE_SUNBURST_PATTERN_NAME, GRILLE_DOUBLE_SUNBURST_PATTERN_NAME)
                                            End If
                                        End If

                                        ' The hub type is appended to the pattern text whenever
                                        ' radius bars are above zero, even if the radius question
                                        ' is hidden.
                                        Dim HubTypeQuestion As Question = SourceGlass.Questions(GRILLE_QUESTION_HUB_TYPE)
                                        If HubTypeQuestion IsNot Nothing Then
                                            GrillePatternText &= GRILLE_HUB_TYPE_CONJUNCTION & HubTypeQuestion.CurrentStringValue
                                            IEGrilleLayoutQuestions.Remove(HubTypeQuestion)
                                            ' The hub type is added to the ordered list before the
                                            ' radius bar question, because the radius question is
                                            ' only moved at the end of its block.
                                            GrilleLayoutQuestions.Add(HubTypeQuestion)
                                        End If
                                    End If

                                    ' The radius question is moved whatever its value, including
                                    ' zero.
                                    IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                    GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                End If

                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_NUMBER_OF_SPOKES)
                                If IterationGrilleQuestion IsNot Nothing Then
                                    If IterationGrilleQuestion.Visible = True Then
                                        ' The spoke count follows any radius text without a space.
                                        ' For example, 2 radius bars and 8 spokes give "2R8S".
                                        GrilleLayoutStringBuilder.Append(IterationGrilleQuestion.CurrentFloatValue.ToString)
                                        GrilleLayoutStringBuilder.Append("S")
                                    End If
                                    IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                    GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                End If

                                IterationGrilleQuestion = SourceGlass.Questions(GRILLE_QUESTION_SPOKE_CONFIGURATION)
                                If IterationGrilleQuestion IsNot Nothing Then
                                    If IterationGrilleQuestion.Visible = True Then
                                        ' The spoke configuration is written, after a space, only
                                        ' when it is visible, has an answer, and is not the normal
                                        ' configuration name.
                                        If Not (IterationGrilleQuestion.CurrentAnswer Is Nothing OrElse _
                                                IterationGrilleQuestion.CurrentStringValue = GRILLE_NORMAL_SPOKE_CONFIG_NAME) Then
                                            GrilleLayoutStringBuilder.Append(" ")
                                            GrilleLayoutStringBuilder.Append(IterationGrilleQuestion.CurrentStringValue)
                                        End If
                                    End If
                                    IEGrilleLayoutQuestions.Remove(IterationGrilleQuestion)
                                    GrilleLayoutQuestions.Add(IterationGrilleQuestion)
                                End If

                                ' The layout text may still be empty if no contributing question
                                ' was visible.
                                GrilleLayoutText = GrilleLayoutStringBuilder.ToString

                                ' The questions that were not used are appended after the ordered
                                ' ones, in their original glass order. This happens only on the
                                ' valid-division path.
                                For Each GrilleLayoutQuestion As Question In IEGrilleLayoutQuestions
                                    GrilleLayoutQuestions.Add(GrilleLayoutQuestion)
                                Next

                            End If
                        End If
                    End If

                    ' This is a fresh stack holding only this window and its index, so grille
                    ' entries are keyed by the window alone and not by the ancestor prefix chain.
                    Dim OverrideEntries As New Stack(Of KeyValuePair(Of AWindow, Integer))
                    OverrideEntries.Push(New KeyValuePair(Of AWindow, Integer)(SourceWindow, WindowIndex))

                    Dim PrintGlassIndex As Integer = GlassIndex
                    ' A single glass piece keeps index 0, while multiple pieces are numbered from
                    ' 1. For example, one piece prints 0, and three pieces print 1, 2 and 3.
                    If NumOfGlassPieces > 1 Then PrintGlassIndex += 1

                    For Each CurrentDescription As Description In CurrentDescriptions
                        ' Full descriptions write the grille section directly. Other descriptions
                        ' only write partial sections for items they report using.
                        If CurrentDescription.IsFullDescription Then

                            'Add the item to the description.
                            If GrilleLayoutValid Then
                                ' With a valid layout, the application and pattern items are added
                                ' first, followed by the application questions, the layout item
                                ' and the layout questions.
                                CurrentDescription.AddItem(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                           Nothing, SourceGlass, SegmentKeyType.Glass, _
                                                           PrintGlassIndex, OverrideEntries, "GrilleApp", _
                                                           SourceGrilleApp.GAI.ToString, _
                                                           ITEM_DISPLAY_GRILLE_APP, SourceGrilleApp.DisplayName, _
                                                           (SourceGrilleApp.GAI <> 0), _
                                                           ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)

                                CurrentDescription.AddItem(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                           Nothing, SourceGlass, SegmentKeyType.Glass, _
                                                           PrintGlassIndex, OverrideEntries, "GrillePattern", _
                                                           SourceGrillePattern.GPI.ToString, ITEM_DISPLAY_GRILLE_PATTERN, GrillePatternText, _
                                                           (SourceGrillePattern.GPI <> 0), _
                                                           ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)

                                If SourceGrilleApp.GAI <> 0 AndAlso SourceGrillePattern.GPI <> 0 Then

                                    For Each SourceGrilleQuestion As Question In SourceGrilleApp.Questions
                                        ' Application questions keep their own visibility, while
                                        ' the layout questions below are always passed False.
                                        CurrentDescription.AddQuestion(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                                       SourceGrilleQuestion, SourceGlass, SegmentKeyType.Glass, _
                                                                       PrintGlassIndex, OverrideEntries, _
                                                                       SourceGrilleQuestion.Visible)
                                    Next

                                    ' The layout code is passed as both the value and the display
                                    ' text, and its flag is always True.
                                    CurrentDescription.AddItem(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                               Nothing, SourceGlass, SegmentKeyType.Glass, _
                                                               PrintGlassIndex, OverrideEntries, "GrilleLayout", _
                                                               GrilleLayoutText, ITEM_DISPLAY_GRILLE_LAYOUT, GrilleLayoutText, _
                                                               True, _
                                                               ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)

                                    For Each GrilleLayoutQuestion As Question In GrilleLayoutQuestions
                                        CurrentDescription.AddQuestion(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                                       GrilleLayoutQuestion, SourceGlass, SegmentKeyType.Glass, _
                                                                       PrintGlassIndex, OverrideEntries, _
                                                                       False)
                                    Next
                                End If

                            Else
                                ' If the layout is invalid, the only grille entry is a
                                ' "GrilleLayout" item with the value "None". This covers a missing
                                ' division question, a "None" division, and a zero GAI or GPI.
                                CurrentDescription.AddItem(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                           Nothing, SourceGlass, SegmentKeyType.Glass, _
                                                           PrintGlassIndex, OverrideEntries, "GrilleLayout", _
                                                           "None", "GrilleLayout", "None", _
                                                           True, _
                                                           ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)
                            End If

                        Else

                            'Add the item to the description.
                            'Get the Glass item number.

                            Dim UsesItemIndex As Integer

                            ' Each partial item is added only when UsesItem reports the matching
                            ' full-section item. The index it reports is passed to AddItem as the
                            ' item index.
                            If CurrentDescription.UsesItem(GRILLE_SECTION_NAME, "GrilleApp", UsesItemIndex) Then
                                CurrentDescription.AddItem(PARTIAL_DESC_GRILLES_GRILLE_APP_SECTION_NAME, _
                                                           PARTIAL_DESC_GRILLES_GRILLE_APP_SECTION_NAME, _
                                                           UsesItemIndex, SourceGlass, SegmentKeyType.Glass, _
                                                           PrintGlassIndex, OverrideEntries, "GrilleApp", _
                                                           SourceGrilleApp.GAI.ToString, ITEM_DISPLAY_GRILLE_APP, SourceGrilleApp.DisplayName, _
                                                           (SourceGrilleApp.GAI <> 0), _
                                                           ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)
                            End If

                            ' The index is reset before each lookup so that a failed lookup does
                            ' not leave an earlier value behind.
                            UsesItemIndex = 0
                            If CurrentDescription.UsesItem(GRILLE_SECTION_NAME, "GrillePattern", UsesItemIndex) Then
                                CurrentDescription.AddItem(PARTIAL_DESC_GRILLES_GRILLE_PATTERN_SECTION_NAME, _
                                                           PARTIAL_DESC_GRILLES_GRILLE_PATTERN_SECTION_NAME, _
                                                           UsesItemIndex, SourceGlass, SegmentKeyType.Glass, _
                                                           PrintGlassIndex, OverrideEntries, "GrillePattern", _
                                                           SourceGrillePattern.GPI.ToString, ITEM_DISPLAY_GRILLE_PATTERN, _
                                                           GrillePatternText, _
                                                           (SourceGrillePattern.GPI <> 0), _
                                                           ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)
                            End If

                            ' Unlike the full branch, this path does not check GrilleLayoutValid.
                            ' When the division is "None", the layout item is added with empty
                            ' text, and the ordered list holds only the division question.
                            If SourceGrilleApp.GAI <> 0 AndAlso SourceGrillePattern.GPI <> 0 Then

                                For Each SourceGrilleQuestion As Question In SourceGrilleApp.Questions
                                    ' Application questions go to the full grille section name,
                                    ' not a partial section, even for partial descriptions.
                                    CurrentDescription.AddQuestion(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                                    SourceGrilleQuestion, SourceGlass, SegmentKeyType.Glass, _
                                                                    PrintGlassIndex, OverrideEntries, _
                                                                    SourceGrilleQuestion.Visible)
                                Next

                                'Get the Glass item number.
                                UsesItemIndex = 0
                                ' The layout item is added only if the description uses a
                                ' full-section "GrilleLayout" item.
                                If CurrentDescription.UsesItem(GRILLE_SECTION_NAME, "GrilleLayout", UsesItemIndex) Then
                                    CurrentDescription.AddItem(PARTIAL_DESC_GRILLES_GRILLE_LAYOUT_SECTION_NAME, _
                                                                PARTIAL_DESC_GRILLES_GRILLE_LAYOUT_SECTION_NAME, _
                                                                UsesItemIndex, SourceGlass, SegmentKeyType.Glass, _
                                                                PrintGlassIndex, OverrideEntries, "GrilleLayout", _
                                                                GrilleLayoutText, ITEM_DISPLAY_GRILLE_LAYOUT, GrilleLayoutText, _
                                                                True, _
                                                                ItemDisplayType.ValueOnly, Nothing, ItemType.Grille)
                                End If


                                ' The ordered layout questions are always added with False, as in
                                ' the full branch.
                                For Each GrilleLayoutQuestion As Question In GrilleLayoutQuestions
                                    CurrentDescription.AddQuestion(GRILLE_SECTION_NAME, GRILLE_SECTION_NAME, _
                                                                   GrilleLayoutQuestion, SourceGlass, SegmentKeyType.Glass, _
                                                                   PrintGlassIndex, OverrideEntries, _
                                                                   False)
                                Next
                            End If

                        End If
                    Next
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Add description items for wrapping questions.
    ''' </summary>
    ''' <param name="Descriptions">Descriptions being created.</param>
    ''' <param name="SourceWrapQuestionGroup">QuestionGroup that holds Wrapping questions.</param>
    ''' <param name="SourceWrapping">Wrapping being examined.</param>
    ''' <param name="WrapIndex">QuestionGroup's current index</param>
    Private Sub AddWrappingQuestionData(ByVal Descriptions As DescriptionList, ByVal SourceWrapQuestionGroup As QuestionGroup, ByVal SourceWrapping As AVSAWrapping, ByVal WrapIndex As Integer)

        ' Descriptions are filtered by the wrapping object, not by the question group.
        Dim CurrentDescriptions As DescriptionList = GetApplicableDescriptions(Descriptions, SourceWrapping)

        If CurrentDescriptions.Count > 0 Then
            ' Every question in the group is added to every applicable description, in group
            ' order.
            For Each SourceWrapQuestion As Question In SourceWrapQuestionGroup.Questions
                'Create the entry in the Description.
                For Each CurrentDescription As Description In CurrentDescriptions
                    ' A new empty stack is created for each call, so wrapping entries carry no
                    ' window prefixes and are keyed only by WrapIndex and the wrapping segment.
                    CurrentDescription.AddQuestion(SourceWrapQuestionGroup, _
                                                   SourceWrapping, SegmentKeyType.Wrapping, _
                                                   WrapIndex, New Stack(Of KeyValuePair(Of AWindow, Integer)), _
                                                   SourceWrapQuestion, Nothing, _
                                                   SourceWrapQuestion.Visible)
                Next
            Next
        End If

    End Sub

End Class
