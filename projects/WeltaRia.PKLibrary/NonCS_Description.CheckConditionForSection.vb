Option Strict On

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "TABLE_CONDITION_TYPE constants"

#End Region

#Region "TABLE_CONDITION_CHECK_TYPE constants"

#End Region

    ''' <summary>
    ''' Decides whether a section is used on the description, and returns True to use it. The checks
    ''' are read from ConditionRow, and each one passes when any matching item in Source meets it.
    ''' </summary>
    Private Function CheckConditionForSection(ByVal ConditionRow As PKDataAccess.AttributeRecord, ByVal Source As DescriptionSource, ByVal SourceSection As DescriptionSection, ByVal CurrentDescription As Description) As Boolean
        'initialize boolean result for section - default to TRUE
        Dim SectionResult As Boolean = True

        'check for section conditions
        'get 'type' condition string
        Dim tmpString As String = ConditionRow.Attr2

        'split it up to find out type and qualifiers for checks
        Dim tmpSplit() As String = tmpString.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)

        ' Attr2 holds "Type" or "Type|Qualifier". The type pair takes its value from Attr3 and the
        ' qualifier pair takes its value from AttrValue. Any other part count, such as an empty
        ' Attr2 or three parts, leaves both pairs empty. No check then runs and the section is
        ' used.
        Dim tmpConditionType As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)(String.Empty, String.Empty)
        Dim tmpConditionQualifyingType As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)(String.Empty, String.Empty)

        'now form condition type and qualifier type key/value pairs depending on array of split strings
        Select Case tmpSplit.Length
            Case 1
                'found only condition string and value - create key/value pair for it
                tmpConditionType = New KeyValuePair(Of String, String)(tmpSplit(0), ConditionRow.Attr3)

            Case 2
                'found both condition string and qualifier string and values - create both key/value pairs
                tmpConditionType = New KeyValuePair(Of String, String)(tmpSplit(0), ConditionRow.Attr3)
                tmpConditionQualifyingType = New KeyValuePair(Of String, String)(tmpSplit(1), ConditionRow.AttrValue)
        End Select

        'loop through each condition/qualifier string pair, checking against VSA data collections
        For Each tmpKVP As KeyValuePair(Of String, String) In New KeyValuePair(Of String, String)() {tmpConditionType, tmpConditionQualifyingType}
            ' The two pairs are AND-ed. The qualifier is checked only when the type check passed,
            ' and an empty key skips its check without changing the result.
            If SectionResult AndAlso tmpKVP.Key <> String.Empty Then

                'set result to false - so the next checks will fail on the first control with no condition match
                SectionResult = False

                ' Only the key is upper-cased, so type names match regardless of case, while the
                ' value is passed on exactly as stored. A key that matches no case leaves the
                ' result False, which drops the section.
                Select Case tmpKVP.Key.ToUpper
                    Case TABLE_CONDITION_TYPE_WINDOW_PRODUCT_INFO
                        'check for window product info
                        For Each tmpWindow As AWindow In Source.Windows
                            ' One matching window is enough. If Source has no windows, the loop
                            ' never sets True and the section is dropped.
                            If ProductInfoHelper.CheckProductInfo(tmpKVP.Value, tmpWindow) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_WINDOWSET_PRODUCT_INFO
                        'check for windowset product info
                        For Each tmpWindowset As AWindowset In Source.Windowsets
                            ' The same any-match rule applies to windowsets. If there are no
                            ' windowsets, this check fails.
                            If ProductInfoHelper.CheckProductInfo(tmpKVP.Value, tmpWindowset) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_WINDOW_DIMENSION_INFO
                        'check for one of the windows having dimension
                        For Each tmpWindow As AWindow In Source.Windows
                            If CheckWindowDimension(tmpKVP.Value, tmpWindow) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_WINDOWSET_DIMENSION_INFO
                        'check for one of the windowsets having dimension
                        For Each tmpWindowset As AWindowset In Source.Windowsets
                            If CheckWindowsetDimension(tmpKVP.Value, tmpWindowset) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_WINDOW_QUESTION_INFO
                        'check for windows having question
                        For Each tmpWindow As AWindow In Source.Windows
                            ' The value has the form "GroupID::QuestionID::Value" and is parsed by
                            ' CheckWindowQuestion.
                            If CheckWindowQuestion(tmpKVP.Value, tmpWindow) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_WRAPPING_QUESTION_INFO
                        'check for wrapping having question
                        For Each tmpWrapping As AVSAWrapping In Source.Wrappings
                            ' A wrapping passes when CheckWrappingQuestion accepts it, and the
                            ' first passing wrapping stops the search.
                            If CheckWrappingQuestion(tmpKVP.Value, tmpWrapping) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_GRILLE_INFO
                        'check for window having a grille info
                        For Each tmpWindow As AWindow In Source.Windows
                            ' The value has the form "GRILLEAPP::n", "GRILLEPATTERN::n" or
                            ' "GRILLEAPPQUESTION::QuestionID::Value", as parsed by
                            ' CheckGrilleInfo.
                            If CheckGrilleInfo(tmpKVP.Value, tmpWindow) Then
                                'found a match for this section, set result for section == TRUE and exit loop
                                SectionResult = True
                                Exit For
                            End If
                        Next

                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_GRILLE_QUESTION
                        For Each tmpWindow As AWindow In Source.Windows
                            ' Every glass of every window is tried, and the first glass that
                            ' passes ends both loops.
                            For Each tmpGlass As Glass In tmpWindow.glass
                                If CheckGrilleQuestion(tmpKVP.Value, tmpGlass) Then
                                    SectionResult = True
                                    Exit For
                                End If
                            Next
                            ' The Exit For above leaves only the glass loop. This line stops the
                            ' window loop once a glass has matched.
                            If SectionResult Then Exit For
                        Next
                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If
                    Case TABLE_CONDITION_TYPE_MULL_INFO
                        'check for mull info
                        For Each tmpMull As Mull In Source.Mulls
                            If CheckMullInfo(tmpKVP.Value, tmpMull) Then
                                SectionResult = True
                                Exit For
                            End If
                        Next
                        If Not SectionResult Then
                            'did not find match for this section - don't use it on this description
                            Continue For
                        End If

                    Case TABLE_CONDITION_TYPE_CUSTOM_CONDITION
                        'call project's custom function for this description
                        Dim CCParams As New CustomDescriptionConditionParam(CurrentDescription, Source, SourceSection)
                        ' The custom result directly replaces the False set above, so
                        ' CustomCondition alone decides this pair.
                        SectionResult = CustomCondition(tmpKVP.Value, CCParams)

                End Select
            End If
        Next

        'done - return result of checks for this control - TRUE if use, FALSE if not to use on the description
        Return SectionResult
    End Function

    ''' <summary>
    ''' Collects the windows related to the segment's key and returns True if any of them meets
    ''' Condition. Only the four window condition types below are evaluated, and every other
    ''' ConditionType returns False. If the key is not of the expected type, or the KeyType is not
    ''' listed, the list stays empty and the result is False.
    ''' </summary>
    Private Function WindowLevelCheck(ByVal SourceSegment As DescriptionSegment, ByVal Source As DescriptionSource, ByVal ConditionType As String, ByVal Condition As String) As Boolean
        Dim rtn As Boolean = False

        Dim windows As New List(Of AWindow)
        Dim window As AWindow = Nothing
        Select Case SourceSegment.KeyType
            Case SegmentKeyType.Window
                'add window to be checked 
                window = TryCast(SourceSegment.Key, AWindow)
                If window IsNot Nothing Then windows.Add(window)
            Case SegmentKeyType.Glass
                'add parent window of glass to be checked
                Dim glass As Glass = TryCast(SourceSegment.Key, Glass)
                If glass IsNot Nothing Then
                    ' A glass is linked to its window only by membership. The first window in
                    ' Source that contains the glass is used. A glass that belongs to no window in
                    ' Source leaves the list empty.
                    For Each parent As AWindow In Source.Windows
                        If parent.glass.Contains(glass) Then
                            'found parent window, stop looking
                            window = parent
                            Exit For
                        End If
                    Next
                End If
                If window IsNot Nothing Then windows.Add(window)
            Case SegmentKeyType.Mull
                'add all mulled windows to be checked (can't check mull parent info)
                Dim mull As Mull = TryCast(SourceSegment.Key, Mull)
                If mull IsNot Nothing Then
                    ' Windows from all four sides are taken whatever the mull's orientation,
                    ' unlike the windowset check below. A window listed on more than one side is
                    ' simply checked again, which cannot change an any-match result.
                    Dim mulledWindows As New MulledList
                    If mull.TopWindows.Count > 0 Then mulledWindows.AddRange(mull.TopWindows)
                    If mull.BottomWindows.Count > 0 Then mulledWindows.AddRange(mull.BottomWindows)
                    If mull.LeftWindows.Count > 0 Then mulledWindows.AddRange(mull.LeftWindows)
                    If mull.RightWindows.Count > 0 Then mulledWindows.AddRange(mull.RightWindows)

                    For Each tmpMulledWindow As AWindow In mulledWindows
                        windows.Add(tmpMulledWindow)
                    Next
                End If
            Case SegmentKeyType.Windowset
                'check windows inside parent windowset
                Dim ws As AWindowset = TryCast(SourceSegment.Key, AWindowset)
                If ws IsNot Nothing Then
                    For Each tmpWindow As AWindow In ws.Windows
                        windows.Add(tmpWindow)
                    Next
                End If
            Case SegmentKeyType.Common
                'check windows inside parent VSA_Common
                Dim com As AVSACommon = TryCast(SourceSegment.Key, AVSACommon)
                If com IsNot Nothing Then
                    For Each tmpWindow As AWindow In com.Windows
                        windows.Add(tmpWindow)
                    Next
                End If
            Case SegmentKeyType.Windowgroup
                'check all windows in window group
                Dim wg As AWindowGroup = TryCast(SourceSegment.Key, AWindowGroup)
                If wg IsNot Nothing Then
                    For Each tmpWindow As AWindow In wg.GetAllWindows()
                        windows.Add(tmpWindow)
                    Next
                End If
            Case SegmentKeyType.Wrapping
                'check all windows in wrapping
                Dim wrapping As AVSAWrapping = TryCast(SourceSegment.Key, AVSAWrapping)
                If wrapping IsNot Nothing Then
                    For Each tmpWindow As AWindow In wrapping.Windows
                        windows.Add(tmpWindow)
                    Next
                End If
            Case SegmentKeyType.Text
                'this was a segment from a text table, so we have no specific object - check all windows
                For Each tmpWindow As AWindow In Source.Windows
                    windows.Add(tmpWindow)
                Next
        End Select

        'now we have a list of windows to check through and see if we have a CurrentAnswer or the 
        'query match for the current question.
        Select Case ConditionType
            Case TABLE_CONDITION_TYPE_WINDOW_PRODUCT_INFO
                'condition is product info qualifier (md, bom, tag)
                'check product info of parent for qualifying control (using CurrentAnswer values)
                For Each tmpWindow As AWindow In windows
                    If ProductInfoHelper.CheckProductInfo(Condition, tmpWindow) Then
                        rtn = True
                        Exit For
                    End If
                Next

            Case TABLE_CONDITION_TYPE_WINDOW_DIMENSION_INFO
                'condition is that dimension has value
                For Each tmpWindow As AWindow In windows
                    If CheckWindowDimension(Condition, tmpWindow) Then
                        rtn = True
                        Exit For
                    End If
                Next

            Case TABLE_CONDITION_TYPE_WINDOW_QUESTION_INFO
                'condition is that the querying parent will select Answer for Question
                For Each tmpWindow As AWindow In windows
                    If CheckWindowQuestion(Condition, tmpWindow) Then
                        rtn = True
                        Exit For
                    End If
                Next

            Case TABLE_CONDITION_TYPE_GRILLE_INFO
                'condition is that the window has the specified grilleapp/grillepattern
                For Each tmpWindow As AWindow In windows
                    If CheckGrilleInfo(Condition, tmpWindow) Then
                        rtn = True
                        Exit For
                    End If
                Next
        End Select

        Return rtn
    End Function

    ''' <summary>
    ''' Expects "GroupID::QuestionID::Value". Empty parts are removed before counting, so "G::Q::"
    ''' gives two parts and returns False. The wanted value can therefore never be empty.
    ''' </summary>
    Private Function CheckWindowQuestion(ByVal WindowQuestionInfo As String, ByVal SourceWindow As AWindow) As Boolean
        Dim rtn As Boolean = False

        Dim windowQuestionInfoSplit() As String = WindowQuestionInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        If windowQuestionInfoSplit.Length = 3 Then
            Dim GroupID As String = windowQuestionInfoSplit(0)
            Dim QuestionID As String = windowQuestionInfoSplit(1)
            Dim ConditionValue As String = windowQuestionInfoSplit(2)

            Dim tmpQuestion As Question = Nothing
            Dim grp As QuestionGroup = Nothing
            ' The group and question are looked up by ID on this window. If nothing is found,
            ' tmpQuestion stays Nothing and the result stays False.
            Call SourceWindow.FindQuestion(GroupID, QuestionID, grp, tmpQuestion)

            'now check to see if we found the question in the window
            If tmpQuestion Is Nothing Then
                'was not found for this window (wrong grille type or grille size or grille orientation).
                'do not change result, let it remain FALSE
            Else
                'found the question, now compare its current value with the desired value
                Dim compareString As String = String.Empty
                ' Question types not listed here leave compareString empty. Because ConditionValue
                ' is never empty, such questions, and unanswered pick questions, never match.
                Select Case tmpQuestion.QuestionType
                    Case QuestionTypes.Numeric
                        ' The number is formatted with the current culture, so 2.5 becomes "2.5"
                        ' or "2,5" depending on the machine. The stored value must match that text
                        ' exactly.
                        compareString = tmpQuestion.CurrentFloatValue.ToString()
                    Case QuestionTypes.PickOneKey
                        compareString = tmpQuestion.CurrentStringValue()
                    Case QuestionTypes.PickOneObject, QuestionTypes.Measurement
                        'get current answer's BackendName for face value to compare against
                        Dim tmpCurrentAnswer As Answer = tmpQuestion.CurrentAnswer
                        If tmpCurrentAnswer IsNot Nothing Then
                            compareString = tmpCurrentAnswer.BackendName
                        End If
                End Select
                If ConditionValue = compareString Then
                    'found a match - set to true for this control
                    rtn = True
                End If
            End If
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Expects "BackendName::Value", with exactly two non-empty parts. Any other shape returns
    ''' False.
    ''' </summary>
    Private Function CheckWindowDimension(ByVal WindowDimensionInfo As String, ByVal SourceWindow As AWindow) As Boolean
        Dim rtn As Boolean = False

        Dim windowDimensionInfoSplit() As String = WindowDimensionInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        If windowDimensionInfoSplit.Length = 2 Then
            Dim BackendName As String = windowDimensionInfoSplit(0)
            Dim ConditionValue As String = windowDimensionInfoSplit(1)

            Dim tmpDimension As Dimension = SourceWindow.Dimensions.Item(BackendName)
            If tmpDimension Is Nothing Then
                'was not found return false

            Else
                'found the dimension, now compare its current value with the desired value
                Dim compareString As String = String.Empty
                ' Only Numeric and PickOneObject dimensions are compared. A dimension of any other
                ' type, including Measurement, leaves compareString empty and never matches.
                Select Case tmpDimension.QuestionType
                    Case QuestionTypes.Numeric
                        ' Culture-formatted like the question value, so a value of 2.5 gives "2.5"
                        ' or "2,5".
                        compareString = tmpDimension.Value.ToString()
                    Case QuestionTypes.PickOneObject
                        'get current answer's BackendName for face value to compare against
                        Dim tmpCurrentAnswer As Answer = tmpDimension.CurrentAnswer
                        If tmpCurrentAnswer IsNot Nothing Then
                            compareString = tmpCurrentAnswer.BackendName
                        End If
                End Select

                If ConditionValue = compareString Then
                    rtn = True
                End If
            End If
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Accepts "GRILLEAPP::n" or "GRILLEPATTERN::n", which compare the window's GAI or GPI, or
    ''' "GRILLEAPPQUESTION::QuestionID::Value", which checks a question on the window's grille app.
    ''' Check type names are case-insensitive.
    ''' </summary>
    Private Function CheckGrilleInfo(ByVal GrilleInfo As String, ByVal SourceWindow As AWindow) As Boolean
        Dim rtn As Boolean = False

        Dim grilleInfoSplit() As String = GrilleInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        If grilleInfoSplit.Length = 2 Then
            Dim CheckType As String = grilleInfoSplit(0).ToUpper
            Dim CheckValue As String = grilleInfoSplit(1)
            'get value for the window's current grilleapp or grillepattern gai/gpi
            Dim WindowValue As Integer = -1
            'get grilleapp value
            Select Case CheckType
                Case TABLE_CONDITION_CHECK_TYPE_GRILLE_APP
                    If SourceWindow.Grilleapp IsNot Nothing Then WindowValue = SourceWindow.Grilleapp.GAI
                Case TABLE_CONDITION_CHECK_TYPE_GRILLE_PATTERN
                    If SourceWindow.Grillepattern IsNot Nothing Then WindowValue = SourceWindow.Grillepattern.GPI
            End Select
            ' WindowValue stays -1 when the window has no grille app or pattern, or when the check
            ' type is not recognised. A CheckValue of "-1" therefore matches those windows. The
            ' comparison is on text, so "07" does not match 7.
            If WindowValue.ToString() = CheckValue Then rtn = True
        ElseIf grilleInfoSplit.Length = 3 Then
            ' In the three-part form the question is looked up by ID on the grille app alone, with
            ' no group ID. A window without a grille app returns False.
            If grilleInfoSplit(0).ToUpper = TABLE_CONDITION_CHECK_TYPE_GRILLE_APP_QUESTION Then
                'check window's grilleapp for a question with Backend name grilleInfoSplit(1) and 
                'with CurrentAnswer.backendName = grilleInfoSplit(2)
                If SourceWindow.Grilleapp IsNot Nothing Then
                    Dim QuestionID As String = grilleInfoSplit(1)
                    Dim ConditionValue As String = grilleInfoSplit(2)

                    Dim tmpQuestion As Question = SourceWindow.Grilleapp.Questions.Item(QuestionID)
                    If tmpQuestion Is Nothing Then
                        'was not found for this window (wrong grille type or grille size or grille orientation).
                        'do not change result, let it remain FALSE
                    Else
                        'found the question, now compare its current value with the desired value
                        Dim compareString As String = String.Empty
                        ' Same comparison rules as CheckWindowQuestion. Numbers are
                        ' culture-formatted, and unlisted question types or unanswered pick
                        ' questions never match.
                        Select Case tmpQuestion.QuestionType
                            Case QuestionTypes.Numeric
                                compareString = tmpQuestion.CurrentFloatValue.ToString()
                            Case QuestionTypes.PickOneKey
                                compareString = tmpQuestion.CurrentStringValue()
                            Case QuestionTypes.PickOneObject, QuestionTypes.Measurement
                                'get current answer's BackendName for face value to compare against
                                Dim tmpCurrentAnswer As Answer = tmpQuestion.CurrentAnswer
                                If tmpCurrentAnswer IsNot Nothing Then
                                    compareString = tmpCurrentAnswer.BackendName
                                End If
                        End Select
                        If ConditionValue = compareString Then rtn = True
                    End If

                End If
            End If
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Collects the windowsets related to the segment's key and returns True if any of them meets
    ''' Condition. Only the windowset product and dimension types are evaluated, and any other
    ''' ConditionType returns False.
    ''' </summary>
    Private Function WindowsetLevelCheck(ByVal SourceSegment As DescriptionSegment, ByVal Source As DescriptionSource, ByVal ConditionType As String, ByVal Condition As String) As Boolean
        Dim rtn As Boolean = False

        Dim windowsets As New List(Of AWindowset)
        Dim windowset As AWindowset = Nothing
        Select Case SourceSegment.KeyType
            Case SegmentKeyType.Windowset
                'add windowset to be checked 
                windowset = TryCast(SourceSegment.Key, AWindowset)
                If windowset IsNot Nothing Then windowsets.Add(windowset)
            Case SegmentKeyType.Window
                'add parent windowset of window to be checked
                Dim window As AWindow = TryCast(SourceSegment.Key, AWindow)
                ' A window without a parent windowset adds nothing, so the result is False.
                If window IsNot Nothing Then windowset = window.ParentWindowset

                If windowset IsNot Nothing Then windowsets.Add(windowset)
            Case SegmentKeyType.Glass
                'add parent window's parent windowset of glass to be checked
                Dim glass As Glass = TryCast(SourceSegment.Key, Glass)
                If glass IsNot Nothing Then
                    ' The glass's window is found by membership in Source.Windows, and that
                    ' window's parent windowset is used. If no window holds the glass, or that
                    ' window has no windowset, nothing is checked.
                    For Each parent As AWindow In Source.Windows
                        If parent.glass.Contains(glass) Then
                            'found parent windowset, stop looking
                            windowset = parent.ParentWindowset
                            Exit For
                        End If
                    Next
                End If

                If windowset IsNot Nothing Then windowsets.Add(windowset)
            Case SegmentKeyType.Windowgroup
                'check all windowsets in window group
                Dim wg As AWindowGroup = TryCast(SourceSegment.Key, AWindowGroup)
                If wg IsNot Nothing Then
                    For Each tmpWindowset As AWindowset In wg.WindowSets
                        windowsets.Add(tmpWindowset)
                    Next
                End If
            Case SegmentKeyType.Common
                'check windowsets inside parent VSA_Common
                Dim com As AVSACommon = TryCast(SourceSegment.Key, AVSACommon)
                If com IsNot Nothing Then
                    For Each tmpWindowset As AWindowset In com.WindowSets
                        windowsets.Add(tmpWindowset)
                    Next
                End If
            Case SegmentKeyType.Wrapping
                'check all windowsets in wrapping
                Dim wrapping As AVSAWrapping = TryCast(SourceSegment.Key, AVSAWrapping)
                If wrapping IsNot Nothing Then
                    For Each tmpWindowset As AWindowset In wrapping.WindowSets
                        windowsets.Add(tmpWindowset)
                    Next
                End If
            Case SegmentKeyType.Mull
                'add all mulled windowsets to be checked (can't check mull parent info)
                Dim mull As Mull = TryCast(SourceSegment.Key, Mull)
                If mull IsNot Nothing Then
                    Dim mulledWindowsets As New MulledList

                    ' Which sides are read depends on orientation. A horizontal mull takes only
                    ' its top and bottom windowsets, and any other orientation takes only left and
                    ' right. Windowsets on the other two sides are not checked.
                    If mull.MullOrientation = MullOrientations.Horizontal Then
                        'add only top and bottom stacked/nested windowsets if they exist
                        If mull.TopWindowSets.Count > 0 Then mulledWindowsets.AddRange(mull.TopWindowSets)
                        If mull.BottomWindowSets.Count > 0 Then mulledWindowsets.AddRange(mull.BottomWindowSets)
                    Else
                        'add only left and right side mulled windowsets if they exist
                        If mull.LeftWindowSets.Count > 0 Then mulledWindowsets.AddRange(mull.LeftWindowSets)
                        If mull.RightWindowSets.Count > 0 Then mulledWindowsets.AddRange(mull.RightWindowSets)
                    End If

                    For Each tmpMulledWindowset As AWindowset In mulledWindowsets
                        windowsets.Add(tmpMulledWindowset)
                    Next
                End If
            Case SegmentKeyType.Text
                'this was a segment from a text table, so we have no specific object - check all windowsets
                For Each tmpWindowset As AWindowset In Source.Windowsets
                    windowsets.Add(tmpWindowset)
                Next

        End Select

        'now we have a list of windowsets to check through and see if we have a CurrentAnswer or the 
        'query match for the current question.
        Select Case ConditionType
            Case TABLE_CONDITION_TYPE_WINDOWSET_PRODUCT_INFO
                'condition is product info qualifier (md, bom, tag)
                'check product info of parent for qualifying control (using CurrentAnswer values)
                For Each tmpWindowset As AWindowset In windowsets
                    ' One matching windowset is enough. If the collected list is empty, the result
                    ' is False.
                    If ProductInfoHelper.CheckProductInfo(Condition, tmpWindowset) Then
                        rtn = True
                        Exit For
                    End If
                Next

            Case TABLE_CONDITION_TYPE_WINDOWSET_DIMENSION_INFO
                'condition is that dimension is has value
                For Each tmpWindowset As AWindowset In windowsets
                    If CheckWindowsetDimension(Condition, tmpWindowset) Then
                        rtn = True
                        Exit For
                    End If
                Next

        End Select

        'return whether qualifier found control with desired answers (or question and desired dimension value)
        Return rtn
    End Function

End Class
