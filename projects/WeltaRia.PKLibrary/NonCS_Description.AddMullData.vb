' Turns one mull's orientation, type, option, answer, size and option questions into items on a
' list of descriptions, and supplies helpers that filter descriptions by their restrictions, add
' static text and finish each description. AddMullData formats every value once, then walks the
' descriptions: full ones get every item in the common mull section, partial ones only the items
' their layout already names, each in its own partial section. ModifyDescriptions fixes the
' finishing order: formatting, conditional formatting, validation, then sorting. Which
' GetApplicableDescriptions overload runs depends on the type of the source object passed in.
#Region "Imports Statements"

Imports ParadigmPlus = WeltaRia

#End Region

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Constants Declaration Section"

#End Region

#Region "Methods Declarations"

    ''' <summary>
    ''' Adds the items for one mull to every description in the list, passing MullIndex and
    ''' SegmentKeyType.Mull to each AddItem call so that each item is tied to this mull's index.
    ''' </summary>
    Private Sub AddMullData(ByVal Descriptions As DescriptionList, _
                            ByVal SourceMull As ParadigmPlus.Mull, _
                            ByVal MullIndex As Integer)
        ' The selected option may be Nothing, and then the option text stays empty; the option
        ' item is gated on that text, while the option questions are gated on the option object
        ' itself.
        Dim SourceMullOption As ParadigmPlus.MullOption = SourceMull.SelectedMullOption
        Dim FormattedMullOption As String = String.Empty

        If SourceMullOption IsNot Nothing Then
            FormattedMullOption = SourceMullOption.DisplayName
        End If

        ' ToString on the orientation enum gives the member name, for example "Vertical", which
        ' serves as both the item value and its display text.
        Dim FormattedMullOrientation As String = SourceMull.MullOrientation.ToString()

        Dim FormattedMullSize As String
        Dim FormattedMullWidth As String
        Dim FormattedMullHeight As String

        Dim MullValue As String = String.Empty
        Dim BackendMullValue As String = String.Empty

        ' Only a visible answer contributes; a hidden or missing answer leaves both strings empty,
        ' and the empty MullValue then keeps the value item out of every description.
        Dim SelectedAnswer As ParadigmPlus.Answer = SourceMull.CurrentAnswer
        If SelectedAnswer IsNot Nothing AndAlso SelectedAnswer.Visible = True Then
            ' MullValue receives the answer's BackendName and is passed as the item value, while
            ' BackendMullValue receives its DisplayName and is passed as the display text.
            MullValue = SelectedAnswer.BackendName
            BackendMullValue = SelectedAnswer.DisplayName
        End If

        ' Replace removes every "Mull" in the enum member name, so a member named "SteelMull"
        ' would give "Steel" as the key value; BreakSentenceCaseString then builds the display
        ' text from that stripped name.
        Dim MullTypeValue As String = SourceMull.MullType.ToString().Replace("Mull", "")
        Dim FormattedMullType As String = BreakSentenceCaseString(MullTypeValue)

        ' Both start empty so that an orientation that is neither Vertical nor Horizontal still
        ' yields defined strings, leaving the size as just the two suffixes around the ", "
        ' separator.
        FormattedMullWidth = String.Empty
        FormattedMullHeight = String.Empty

        ' Width and height are reported relative to the mull's run: a vertical mull keeps its own
        ' Width as thickness and its Height as length, while a horizontal one swaps them.
        Select Case SourceMull.MullOrientation
            Case ParadigmPlus.MullOrientations.Vertical
                FormattedMullHeight = SourceMull.Height.ToString
                FormattedMullWidth = SourceMull.Width.ToString

            ' Worked example: a horizontal mull with Width 40 and Height 2 gives "2" for the
            ' thickness part and "40" for the length part, so the size reads "2" plus the
            ' thickness suffix, then ", ", then "40" plus the length suffix.
            Case ParadigmPlus.MullOrientations.Horizontal
                FormattedMullHeight = SourceMull.Width.ToString
                FormattedMullWidth = SourceMull.Height.ToString

        End Select

        FormattedMullWidth &= MULL_THICKNESS_SUFFIX
        FormattedMullHeight &= MULL_LENGTH_SUFFIX
        ' The size is built once, before the loop, and is shared by the full and partial branches.
        FormattedMullSize = FormattedMullWidth & ", " & FormattedMullHeight

        ' Each description takes one of two branches: full descriptions get every mull item in the
        ' common mull section with no item ID, and partial descriptions get only the items their
        ' layout asks for.
        For Each CurrentDescription As Description In Descriptions
            If CurrentDescription.IsFullDescription = True Then
                ' Mull Default Section and Items
                CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                           MULL_SECTION_NAME, _
                                           Nothing, _
                                           SourceMull, _
                                           SegmentKeyType.Mull, _
                                           MullIndex, _
                                           ITEM_KEY_MULL_ORIENTATION, _
                                           FormattedMullOrientation, _
                                           ITEM_DISPLAY_MULL_ORIENTATION, _
                                           FormattedMullOrientation, _
                                           True, _
                                           ItemDisplayType.ValueOnly, _
                                           Nothing, _
                                           ItemType.Mull)

                'Add Mull Type 
                CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                           MULL_SECTION_NAME, _
                                           Nothing, _
                                           SourceMull, _
                                           SegmentKeyType.Mull, _
                                           MullIndex, _
                                           ITEM_KEY_MULL_TYPE, _
                                           MullTypeValue, _
                                           ITEM_DISPLAY_MULL_TYPE, _
                                           FormattedMullType, _
                                           True, _
                                           ItemDisplayType.ValueOnly, _
                                           Nothing, _
                                           ItemType.Mull)

                'Add Mull Option if one has been chosen 
                If (FormattedMullOption <> String.Empty) Then
                    ' SourceMullOption cannot be Nothing here, because FormattedMullOption is only
                    ' non-empty when an option was selected.
                    CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                               MULL_SECTION_NAME, _
                                               Nothing, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_OPTION, _
                                               SourceMullOption.BackendName, _
                                               ITEM_DISPLAY_MULL_OPTION, _
                                               FormattedMullOption, _
                                               False, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                'Add Mull Value if any values on mull
                If (MullValue <> String.Empty) Then
                    ' The item's value is the answer's backend name and its display text is the
                    ' answer's display name.
                    CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                               MULL_SECTION_NAME, _
                                               Nothing, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_VALUE, _
                                               MullValue, _
                                               ITEM_DISPLAY_MULL_VALUE, _
                                               BackendMullValue, _
                                               False, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                'Add Mull Size 
                If (FormattedMullSize <> String.Empty) Then
                    CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                               MULL_SECTION_NAME, _
                                               Nothing, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_SIZE, _
                                               FormattedMullSize, _
                                               ITEM_DISPLAY_MULL_SIZE, _
                                               FormattedMullSize, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                ' Option questions are listed only when an option is selected; an option whose
                ' display name is empty still gets its questions, even though its own option item
                ' was skipped above.
                If SourceMullOption IsNot Nothing Then
                    For Each CurrentMullQuestion As ParadigmPlus.ExtensibleMullQuestion In SourceMull.QuestionsForSelectedOption
                        Dim BackendCurrentValue As String = String.Empty
                        Dim DisplayValue As String = String.Empty

                        ' A question type outside these three cases leaves both strings empty, and
                        ' the item is still added below with an empty value and empty display
                        ' text.
                        Select Case CurrentMullQuestion.QuestionType
                            Case ParadigmPlus.QuestionTypes.ComboBox, _
                            ParadigmPlus.QuestionTypes.RadioButtons
                                ' A list-style question with no current answer also yields empty
                                ' strings.
                                Dim CurrentAnswer As ParadigmPlus.ExtensibleMullAnswer = CurrentMullQuestion.CurrentAnswer
                                If CurrentAnswer IsNot Nothing Then
                                    BackendCurrentValue = CurrentAnswer.BackendName
                                    DisplayValue = CurrentAnswer.DisplayName
                                End If

                            Case ParadigmPlus.QuestionTypes.FloatValue
                                Dim FloatValue As Single = CurrentMullQuestion.CurrentFloatValue
                                ' Single.ToString uses the current culture, so 1.5 may appear as
                                ' "1.5" or "1,5", and the same text serves as both value and
                                ' display.
                                BackendCurrentValue = FloatValue.ToString()
                                DisplayValue = BackendCurrentValue

                            Case ParadigmPlus.QuestionTypes.StringValue
                                BackendCurrentValue = CurrentMullQuestion.CurrentStringValue
                                DisplayValue = BackendCurrentValue

                        End Select

                        ' Each question becomes its own item, keyed by the question's backend name
                        ' and shown as key and value rather than value only.
                        CurrentDescription.AddItem(MULL_SECTION_NAME, _
                                                   MULL_SECTION_NAME, _
                                                   Nothing, _
                                                   SourceMull, _
                                                   SegmentKeyType.Mull, _
                                                   MullIndex, _
                                                   CurrentMullQuestion.BackendName, _
                                                   BackendCurrentValue, _
                                                   CurrentMullQuestion.DisplayName, _
                                                   DisplayValue, _
                                                   False, _
                                                   ItemDisplayType.KeyAndValue, _
                                                   Nothing, _
                                                   ItemType.Mull)

                    Next CurrentMullQuestion

                End If
            Else

                ' ItemID is passed to each UsesItem lookup and then to the matching AddItem call,
                ' which places the item in its own partial section rather than in the common mull
                ' section.
                Dim ItemID As Integer

                ' Orientation and type are checked against the layout unconditionally, while
                ' option, value and size also need non-empty text first.
                If (CurrentDescription.UsesItem(MULL_SECTION_NAME, ITEM_KEY_MULL_ORIENTATION, ItemID) = True) Then
                    ' Add Mull Orientation to partial description - overriding layout.

                    CurrentDescription.AddItem(PARTIAL_DESC_MULLS_MULL_ORIENTATION_SECTION_NAME, _
                                               PARTIAL_DESC_MULLS_MULL_ORIENTATION_SECTION_NAME, _
                                               ItemID, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_ORIENTATION, _
                                               FormattedMullOrientation, _
                                               ITEM_DISPLAY_MULL_ORIENTATION, _
                                               FormattedMullOrientation, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                ' Resetting to 0 before every lookup means each check starts from the same value
                ' instead of one left by the previous item.
                ItemID = 0
                If (CurrentDescription.UsesItem(MULL_SECTION_NAME, ITEM_KEY_MULL_TYPE, ItemID) = True) Then
                    'Add Mull Type 
                    CurrentDescription.AddItem(PARTIAL_DESC_MULLS_MULL_TYPE_SECTION_NAME, _
                                               PARTIAL_DESC_MULLS_MULL_TYPE_SECTION_NAME, _
                                               ItemID, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_TYPE, _
                                               MullTypeValue, _
                                               ITEM_DISPLAY_MULL_TYPE, _
                                               FormattedMullType, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)

                End If

                ItemID = 0
                ' AndAlso short-circuits, so the layout is not queried for the option at all when
                ' there is no option text.
                If (FormattedMullOption <> String.Empty) AndAlso CurrentDescription.UsesItem(MULL_SECTION_NAME, ITEM_KEY_MULL_OPTION, ItemID) Then
                    'Add Mull Option if one has been chosen 
                    CurrentDescription.AddItem(PARTIAL_DESC_MULLS_MULL_OPTION_SECTION_NAME, _
                                               PARTIAL_DESC_MULLS_MULL_OPTION_SECTION_NAME, _
                                               ItemID, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_OPTION, _
                                               SourceMullOption.BackendName, _
                                               ITEM_DISPLAY_MULL_OPTION, _
                                               FormattedMullOption, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                ItemID = 0
                ' Same pairing as in the full branch: the backend name is the value and the
                ' display name is the display text.
                If (MullValue <> String.Empty) AndAlso CurrentDescription.UsesItem(MULL_SECTION_NAME, ITEM_KEY_MULL_VALUE, ItemID) Then
                    'Add Mull Value if any values on mull
                    CurrentDescription.AddItem(PARTIAL_DESC_MULLS_MULL_VALUE_SECTION_NAME, _
                                               PARTIAL_DESC_MULLS_MULL_VALUE_SECTION_NAME, _
                                               ItemID, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_VALUE, _
                                               MullValue, _
                                               ITEM_DISPLAY_MULL_VALUE, _
                                               BackendMullValue, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)
                End If

                ItemID = 0
                ' The size item reuses the string built before the loop as both its value and its
                ' display text.
                If (FormattedMullSize <> String.Empty) AndAlso CurrentDescription.UsesItem(MULL_SECTION_NAME, ITEM_KEY_MULL_SIZE, ItemID) Then
                    'Add Mull Size 
                    CurrentDescription.AddItem(PARTIAL_DESC_MULLS_MULL_SIZE_SECTION_NAME, _
                                               PARTIAL_DESC_MULLS_MULL_SIZE_SECTION_NAME, _
                                               ItemID, _
                                               SourceMull, _
                                               SegmentKeyType.Mull, _
                                               MullIndex, _
                                               ITEM_KEY_MULL_SIZE, _
                                               FormattedMullSize, _
                                               ITEM_DISPLAY_MULL_SIZE, _
                                               FormattedMullSize, _
                                               True, _
                                               ItemDisplayType.ValueOnly, _
                                               Nothing, _
                                               ItemType.Mull)

                End If

                ' Each option question is looked up in the layout by its backend name under the
                ' common mull section; questions the layout does not list are skipped, unlike the
                ' full branch, which adds them all.
                If SourceMullOption IsNot Nothing Then
                    For Each CurrentMullQuestion As ParadigmPlus.ExtensibleMullQuestion In SourceMull.QuestionsForSelectedOption
                        ItemID = 0
                        If CurrentDescription.UsesItem(MULL_SECTION_NAME, CurrentMullQuestion.BackendName, ItemID) Then
                            Dim BackendCurrentValue As String = String.Empty
                            Dim DisplayValue As String = String.Empty

                            ' Same value rules as the full branch: unhandled question types and
                            ' missing answers give empty strings.
                            Select Case CurrentMullQuestion.QuestionType
                                Case ParadigmPlus.QuestionTypes.ComboBox, _
                                ParadigmPlus.QuestionTypes.RadioButtons
                                    Dim CurrentAnswer As ParadigmPlus.ExtensibleMullAnswer = CurrentMullQuestion.CurrentAnswer
                                    If CurrentAnswer IsNot Nothing Then
                                        BackendCurrentValue = CurrentAnswer.BackendName
                                        DisplayValue = CurrentAnswer.DisplayName
                                    End If

                                Case ParadigmPlus.QuestionTypes.FloatValue
                                    Dim FloatValue As Single = CurrentMullQuestion.CurrentFloatValue
                                    BackendCurrentValue = FloatValue.ToString()
                                    DisplayValue = BackendCurrentValue

                                Case ParadigmPlus.QuestionTypes.StringValue
                                    BackendCurrentValue = CurrentMullQuestion.CurrentStringValue
                                    DisplayValue = BackendCurrentValue

                            End Select

                            ' Each question gets a section named after it, so a question with
                            ' backend name "Finish" goes into "Mulls - Finish".
                            Dim SectionKey As String = "Mulls - " & CurrentMullQuestion.BackendName
                            CurrentDescription.AddItem(SectionKey, _
                                                       SectionKey, _
                                                       ItemID, _
                                                       SourceMull, _
                                                       SegmentKeyType.Mull, _
                                                       MullIndex, _
                                                       CurrentMullQuestion.BackendName, _
                                                       BackendCurrentValue, _
                                                       CurrentMullQuestion.DisplayName, _
                                                       DisplayValue, _
                                                       True, _
                                                       ItemDisplayType.KeyAndValue, _
                                                       Nothing, _
                                                       ItemType.Mull)
                        End If

                    Next CurrentMullQuestion
                End If
            End If
        Next CurrentDescription
    End Sub

    ''' <summary>
    ''' Asks each description in the list to add its own static text; no description is filtered out
    ''' here.
    ''' </summary>
    Private Sub AddStaticText(ByVal Descriptions As DescriptionList)
        For Each CurrentDescription As Description In Descriptions
            CurrentDescription.AddStaticText()
        Next
    End Sub

    ''' <summary>
    ''' Returns a new list holding only the descriptions that apply to the wrapping: one with an
    ''' empty restriction list applies to every wrapping, otherwise the wrapping must appear in its
    ''' list; the input list itself is not changed.
    ''' </summary>
    Private Function GetApplicableDescriptions(ByVal Descriptions As DescriptionList, ByVal SourceWrapping As ParadigmPlus.AVSAWrapping) As DescriptionList
        GetApplicableDescriptions = New DescriptionList()
        For Each CurrentDescription As Description In Descriptions
            If (CurrentDescription.RestrictedWrappings.Count = 0) OrElse CurrentDescription.RestrictedWrappings.Contains(SourceWrapping) Then
                GetApplicableDescriptions.Add(CurrentDescription)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same filter for a windowset, checked against RestrictedWindowsets.
    ''' </summary>
    Private Function GetApplicableDescriptions(ByVal Descriptions As DescriptionList, ByVal SourceWindowset As ParadigmPlus.AWindowset) As DescriptionList
        GetApplicableDescriptions = New DescriptionList()
        For Each CurrentDescription As Description In Descriptions
            If (CurrentDescription.RestrictedWindowsets.Count = 0) OrElse CurrentDescription.RestrictedWindowsets.Contains(SourceWindowset) Then
                GetApplicableDescriptions.Add(CurrentDescription)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same filter for a window, checked against RestrictedUnits.
    ''' </summary>
    Private Function GetApplicableDescriptions(ByVal Descriptions As DescriptionList, ByVal SourceWindow As ParadigmPlus.AWindow) As DescriptionList
        GetApplicableDescriptions = New DescriptionList()
        For Each CurrentDescription As Description In Descriptions
            If (CurrentDescription.RestrictedUnits.Count = 0) OrElse CurrentDescription.RestrictedUnits.Contains(SourceWindow) Then
                GetApplicableDescriptions.Add(CurrentDescription)
            End If
        Next
    End Function

    ''' <summary>
    ''' For glass, an unrestricted description always applies; otherwise one of its restricted units
    ''' must match, and a unit matches only if its SubUnitType is not None and its non-empty glass
    ''' list contains this glass.
    ''' </summary>
    Private Function GetApplicableDescriptions(ByVal Descriptions As DescriptionList, ByVal SourceGlass As ParadigmPlus.Glass) As DescriptionList
        GetApplicableDescriptions = New DescriptionList()
        For Each CurrentDescription As Description In Descriptions
            If (CurrentDescription.RestrictedUnits.Count = 0) Then
                GetApplicableDescriptions.Add(CurrentDescription)
            Else
                For Each CurrentUnit As ParadigmPlus.AWindow In CurrentDescription.RestrictedUnits
                    ' A unit whose SubUnitType is None never matches, even if it holds the glass.
                    If (CurrentUnit.SubUnitType <> ParadigmPlus.SubUnitTypes.None) AndAlso (CurrentUnit.glass.Count > 0) Then
                        If CurrentUnit.glass.Contains(SourceGlass) Then
                            GetApplicableDescriptions.Add(CurrentDescription)
                            ' Exit For stops at the first matching unit, so a description is added
                            ' at most once.
                            Exit For
                        End If
                    End If
                Next
            End If

        Next
    End Function

    ''' <summary>
    ''' Full descriptions are formatted overall, then per section, then per item, and partial ones
    ''' by their own routine; conditional formatting, validation and sorting then follow for both
    ''' kinds.
    ''' </summary>
    Private Sub ModifyDescriptions(ByVal Descriptions As DescriptionList, ByVal Source As DescriptionSource)
        For Each CurrentDescription As Description In Descriptions
            If CurrentDescription.IsFullDescription = True Then
                ApplyOverallFormattingForFullDescription(CurrentDescription)
                ApplySectionFormattingForFullDescription(CurrentDescription)
                ApplyItemFormattingForFullDescription(CurrentDescription)
            Else
                ApplyFormattingForPartialDescription(CurrentDescription)
            End If

            ' Validation comes after all formatting so that it hides items, segments and sections
            ' based on the state the formatting left, and sorting comes last.
            ApplyConditionalFormatting(CurrentDescription, Source)
            ApplyValidation(CurrentDescription)
            CurrentDescription.Sort()
        Next CurrentDescription
    End Sub

    ''' <summary>
    ''' Hides empty parts from the bottom up: blank items that may not show blank, then segments
    ''' left with no visible item, then sections left with no visible segment; parts already hidden
    ''' are skipped.
    ''' </summary>
    Private Sub ApplyValidation(ByVal SourceDescription As Description)
        For Each CurrentSection As DescriptionSection In SourceDescription.Sections
            If (CurrentSection.Visible = True) Then
                ' SectionVisible and SegmentVisible stay True while no visible content has been
                ' found and turn False as soon as some is; a flag still True at the end is what
                ' hides the part.
                Dim SectionVisible As Boolean = True
                For Each CurrentSegment As DescriptionSegment In CurrentSection.Segments
                    If (CurrentSegment.Visible = True) Then
                        Dim SegmentVisible As Boolean = True
                        For Each CurrentItem As DescriptionItem In CurrentSegment.Items
                            ' An item is hidden when its trimmed display text is empty and it may
                            ' not show blank; an item that may show blank, or that has text,
                            ' counts as content only if it is already visible.
                            If (CurrentItem.ShowBlankValue = False) AndAlso
                                (CurrentItem.ValueDisplay.Trim() = String.Empty) Then
                                CurrentItem.Visible = False
                            ElseIf CurrentItem.Visible = True Then
                                SegmentVisible = False
                            End If
                        Next CurrentItem

                        If (SegmentVisible = False) Then
                            SectionVisible = False
                        Else
                            ' Example: a segment whose only item has display text "  " and
                            ' ShowBlankValue False gets that item hidden and is then hidden
                            ' itself; a visible segment with no items is hidden too.
                            CurrentSegment.Visible = False
                        End If
                    End If
                Next CurrentSegment
                ' A section whose segments were all hidden, whether before or during this pass, is
                ' hidden as well.
                If SectionVisible Then
                    CurrentSection.Visible = False
                End If
            End If
        Next CurrentSection

    End Sub

    ''' <summary>
    ''' Applies each row of the description's overall table in order, matching the upper-cased Attr1
    ''' against the command names; later rows for the same command override earlier ones, unknown
    ''' commands are ignored, and the constant cases match only if their text is upper case.
    ''' </summary>
    Private Sub ApplyOverallFormattingForFullDescription(ByVal SourceDescription As Description)
        For Each RefText As PKDataAccess.AttributeRecord In SourceDescription.OverallTable
            Dim RefValue As String = RefText.AttrValue
            Select Case RefText.Attr1.ToUpper()
                Case "DELIMITER"
                    ' The delimiter is taken as given, including empty text.
                    SourceDescription.SectionDelimeter = RefValue

                Case TABLE_OVERALL_COMMAND_SHOW_HEADER_NAMES
                    Dim ShowSectionHeadersValue As Boolean? = Nothing
                    ' Only "TRUE" or "FALSE", in any case, changes the setting; any other text
                    ' leaves the current value alone, which is why a nullable Boolean is used.
                    Select Case RefValue.ToUpper()
                        Case "TRUE"
                            ShowSectionHeadersValue = True
                        Case "FALSE"
                            ShowSectionHeadersValue = False
                    End Select

                    If ShowSectionHeadersValue.HasValue Then
                        SourceDescription.ShowSectionHeaders = ShowSectionHeadersValue.Value
                    End If

                Case TABLE_OVERALL_COMMAND_HEADER_CHARACTERS
                    Dim HeaderCharacters As String = RefValue
                    ' Comparing the upper-cased value lets the no-header keyword be written in any
                    ' case; it clears the header characters.
                    If (HeaderCharacters.ToUpper() = TABLE_OVERALL_COMMAND_NO_HEADER_CHARACTERS) Then
                        HeaderCharacters = String.Empty
                    End If

                    ' Only sections already in the description at this point are changed.
                    For Each CurrentSection As DescriptionSection In SourceDescription.Sections
                        CurrentSection.HeaderCharacters = HeaderCharacters
                    Next  'CurrentSection

                Case "SHOWPREFIXONSINGLEENTRY"
                    Dim ShowPrefixOnSingleSegmentValue As Boolean? = Nothing
                    Select Case RefValue.ToUpper()
                        Case "TRUE"
                            ShowPrefixOnSingleSegmentValue = True
                        Case "FALSE"
                            ShowPrefixOnSingleSegmentValue = False
                    End Select

                    ' The value is written to each existing section rather than stored on the
                    ' description.
                    If ShowPrefixOnSingleSegmentValue.HasValue Then
                        For Each CurrentSection As DescriptionSection In SourceDescription.Sections
                            CurrentSection.ShowPrefixOnSingleSegment = ShowPrefixOnSingleSegmentValue.Value
                        Next
                    End If

                Case TABLE_OVERALL_COMMAND_LINE_FEED_COUNT
                    Dim LineFeedCount As Integer
                    ' Text that is not an integer leaves the count unchanged; TryParse accepts
                    ' negative numbers such as "-1", which are then stored as given.
                    If Integer.TryParse(RefValue, LineFeedCount) Then
                        SourceDescription.LineFeedsBetweenSections = LineFeedCount
                    End If

                Case "ALLENDLINES"
                    Dim EndLines As Boolean? = Nothing
                    Select Case RefValue.ToUpper()
                        Case "TRUE"
                            EndLines = True
                        Case "FALSE"
                            EndLines = False
                    End Select

                    ' Same rule as the other flags: only "TRUE" or "FALSE", in any case, changes
                    ' AllEndLines.
                    If EndLines.HasValue Then
                        SourceDescription.AllEndLines = EndLines.Value
                    End If

                Case Else

            End Select

        Next  'RefText
    End Sub

#End Region

End Class
