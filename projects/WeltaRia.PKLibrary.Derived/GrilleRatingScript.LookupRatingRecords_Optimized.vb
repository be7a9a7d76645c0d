' Adds rating-rule lookup, performance-answer filtering and grille-pattern filtering to the grille
' rating script. Rating rules are fetched through a cache kept in PropertyBag under "CS_RRs",
' keyed by a string built from the lookup settings, so the same settings reuse the earlier result.
' The two validation routines narrow which answers of the Performance question, or which questions
' of its group, stay visible, based on product checks, the series string, the unit package and the
' windowset's panel count. The grille routines hide patterns that are invalid for a window's shape
' or glass shapes, then apply row-wide and width rules on top of that result.
Imports WeltaRia


Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic
#Region "Ratings Lookup"
    ''' <summary>
    ''' Builds a key with GetDPLookupCacheKey, fetches or lazily creates the cache in PropertyBag,
    ''' and returns the cached collection or the result of LookupRatingRecords, which it then
    ''' stores. A miss is detected by a Nothing result, so a lookup that yields Nothing is never
    ''' served from the cache.
    ''' </summary>
    Private Function LookupRatingRecords_Optimized(ByVal UnitRatingSettings As RatingRuleLookupSettings) As RatingRuleCollection
        ' Lookup rating rules
        'Attempting to optimize by only running the queries one time


        Dim lRRlCache As ZALDETIACacheGeneric(Of String, RatingRuleCollection)
        ' Settings with equal values in all seven key fields share one entry, and Nothing settings
        ' all map to the empty key.
        Dim LRRlCacheKey As String = GetDPLookupCacheKey(UnitRatingSettings)
        Dim lResultRules As RatingRuleCollection

        ' Keeping the cache in PropertyBag lets it outlive this call and be shared by every caller
        ' that reads the same "CS_RRs" entry.
        lRRlCache = CType(PropertyBag("CS_RRs"), ZALDETIACacheGeneric(Of String, RatingRuleCollection))
        If lRRlCache Is Nothing Then
            ' Created only on the first call and stored back, so later calls find it; the
            ' constructor argument is passed as given.
            lRRlCache = New ZALDETIACacheGeneric(Of String, RatingRuleCollection)(5)
            PropertyBag("CS_RRs") = lRRlCache
        End If

        lResultRules = lRRlCache.GetData(LRRlCacheKey)

        If lResultRules Is Nothing Then
            lResultRules = LookupRatingRecords(UnitRatingSettings)

            ' AddData takes the value first and the key second, the reverse of GetData's single
            ' key argument.
            lRRlCache.AddData(lResultRules, LRRlCacheKey)

        End If

        Return lResultRules
    End Function

    ''' <summary>
    ''' Pairs the list of question rows with the set of group IDs that have any requirement; the
    ''' constructor creates both collections so callers can add to them at once.
    ''' </summary>
    Private Class CSRatingRequiredQuestionSet
        'Related to the CSRatingRequiredQuestion class below
        'Tracks all of our questions and which overall groups have requirements

        Public AllRequirementGroupIDs As HashSet(Of Integer)
        Public Questions As List(Of CSRatingRequiredQuestion)

        Public Sub New()
            AllRequirementGroupIDs = New HashSet(Of Integer)
            Questions = New List(Of CSRatingRequiredQuestion)

        End Sub

    End Class

    Partial Private Class CSRatingRequiredQuestion
        'Related to CSRatingRequiredQuestionSet class above
        'Each "row" in our requirement matrix
        'Defines which row item each group requires

        Public QuestionGroupOrder As Integer
        Public QuestionOrder As Integer

        ''' <summary>
        ''' A new row starts with no group allowing any answer and no answer string mapped to a set
        ''' of group IDs.
        ''' </summary>
        Public Sub New()
            GroupsAllowingAnyAnswer = New HashSet(Of Integer)
            GroupsAllowingAnswer = New Dictionary(Of String, HashSet(Of Integer))
        End Sub

        ''' <summary>
        ''' Orders by QuestionGroupOrder, then QuestionOrder, and matches the Comparison(Of T) shape
        ''' so it can be passed to List.Sort. Example: (group 1, order 5) against (group 2, order 0)
        ''' is negative; (1, 5) against (1, 2) is positive.
        ''' </summary>
        Public Shared Function CompareOrder(first As CSRatingRequiredQuestion, second As CSRatingRequiredQuestion) As Integer
            Dim Result As Integer = first.QuestionGroupOrder.CompareTo(second.QuestionGroupOrder)

            If Result = 0 Then
                Result = first.QuestionOrder.CompareTo(second.QuestionOrder)
            End If

            Return Result

        End Function

    End Class
#End Region

#Region "Transformations"


    ''' <summary>
    ''' The If/ElseIf chain applies at most one product-specific restriction; the checks after it
    ''' run for every window and can further hide answers or reorder the list. Does nothing when
    ''' Performance is Nothing.
    ''' </summary>
    Private Sub Validate_PerformanceQuestion(ByVal SourceWindow As WeltaRia.AWindow, ByVal strSeries As String, ByRef Performance As WeltaRia.Question)

        If Performance Is Nothing Then Exit Sub

        Dim strP As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        ' In Visual Basic And binds tighter than Or, so each And pair forms one term; for example,
        ' "Advantage Series" alone satisfies the condition. And and Or do not short-circuit, so
        ' every CC_ check in the expression is called.
        If CC_IsTiltTurn(SourceWindow) And strSeries = "Heritage Series" Or strSeries = "Advantage Series" _
                    Or CC_IsSashKit(SourceWindow) _
                    Or CC_IsFoldingWindow(SourceWindow) _
                    Or CC_IsTripleSlider(SourceWindow) And (strSeries = "Heritage Series" Or strSeries = "Ultra Series" Or strSeries = "Latitude Series") _
                    Or CC_IsDoubleSlider(SourceWindow) And (strSeries = "Heritage Series" Or strSeries = "Ultra Series" Or strSeries = "Latitude Series") _
                    Or CC_IsInswingCasement(SourceWindow) _
                    Or CC_IsInswingFrenchCasement(SourceWindow) _
                    Or CC_IsBowBay(SourceWindow) _
                    Or CC_IsMultiSlide(SourceWindow) _
                    Or CC_IsTeutonicEntranceDoor(SourceWindow) _
                    Or CC_IsLatitude(SourceWindow) And Not CC_IsInternal(SourceWindow) _
                    Or CC_IsCommercialDoor(SourceWindow) Then
            ' Hiding everything and re-showing one answer leaves Standard Performance as the only
            ' visible choice.
            Performance.HideAllAnswers()
            Performance.Answers.SetVisible(True, "Standard Performance")
        ElseIf CC_IsLiftandSlide(SourceWindow) Then

            ' The panel count stays 0 when there is no parent windowset or no "Number of Panels
            ' Wide" question, so the restriction below is skipped.
            Dim NumPanels As Single = 0
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                NumPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            ' Example: 6 panels restricts the answers to Standard Performance; 5 panels leaves
            ' them unchanged.
            If NumPanels > 5 Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If

        ElseIf CC_IsFoldingDoor(SourceWindow) Then

            Dim NumPanels As Single = 0
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                NumPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            ' Folding doors use a higher threshold: 9 panels restricts the answers, 8 does not.
            If NumPanels > 8 Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If

        ElseIf CC_IsSlidingDoor(SourceWindow) And strSeries = "Teutonic Series" Then
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")

            'Requirements for Latitude Sliding Door
        ElseIf CC_IsSlidingDoor(SourceWindow) Then

            ' Outside Ultra and VistaLuxe any count of 3 or more qualifies; for those two series
            ' only exactly 3 does. Latitude Series qualifies whatever the count. Example: Ultra
            ' with 4 panels keeps all answers, Heritage with 4 is restricted.
            Dim IsOk As Boolean = False
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue >= 3.0F And Not (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                    IsOk = True
                ElseIf SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue = 3.0F And (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                    IsOk = True
                End If
            End If

            If strSeries = "Latitude Series" Then
                IsOk = True
            End If

            If IsOk Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If

        ElseIf CC_IsExteriorDoor(SourceWindow) Or CC_IsSwingingDoorTransom(SourceWindow) Or CC_IsSlidingDoorTransom(SourceWindow) Then

            ' Qualifies for Latitude Series or for 3 or more panels; either condition alone is
            ' enough.
            Dim IsOk As Boolean = False
            If strSeries = "Latitude Series" Then IsOk = True
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue >= 3.0F Then
                    IsOk = True
                End If
            End If

            If IsOk = True Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If

        ElseIf CC_IsTiltSlideDoor(SourceWindow) Then
            ' For 3 or more panels only Commercial Performance is hidden; the other answers keep
            ' their visibility.
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue >= 3.0F Then
                    Performance.Answers.SetVisible(False, "Commercial Performance")
                End If
            End If


        End If

        If CC_IsWindquest(SourceWindow) And CC_IsSingleHung(SourceWindow) Then
            'Reset the order of the answers so that HP products are at the bottom of the list. 

            'NOTE: this also helps with this specific case (of upgrade from DP to HP), where if they've previously
            'been running on a Windquest 3300SH, but they switch to a Windquest 4500SH without changing the Package,
            'the product rules will prevent the Package from being selected at that point. By resetting the order of
            'the Packages, the next package (the SP package) is selected automatically, and rather than giving them
            'a list of unpopulated Product types, they can type until the new default product updates the list
            'appropriately when they reach that point.

            Dim lAnswers As AnswerList = Performance.Answers
            ' Answers are split by whether BackendName contains "High Performance"
            ' (case-sensitive), so names such as "High Performance - Not Rated" also move. Each
            ' group keeps its original relative order.
            Dim HPAnswers As New AnswerList
            Dim NoHPAnswers As New AnswerList

            For Each Ans As Answer In lAnswers
                If Not Ans.BackendName.Contains("High Performance") Then
                    NoHPAnswers.Add(Ans)
                Else
                    HPAnswers.Add(Ans)
                End If
            Next

            For Each Ans As Answer In HPAnswers
                NoHPAnswers.Add(Ans)
            Next

            ' Replaces the answer list with a new list holding the same answers: non-matching
            ' first, matching last.
            Performance.Answers = NoHPAnswers

        End If
        ' Runs after the branch chain, so it hides Standard Performance even where a branch above
        ' left it as the only visible answer.
        If CC_Is4500(SourceWindow) And Not (CC_IsTeutonicEntranceDoor(SourceWindow) Or CC_IsTiltSlideDoor(SourceWindow)) Then
            Performance.Answers.SetVisible(False, "Standard Performance")

        End If


        ' For Ultra with any of the four FSC door or transom checks, hides the High Performance
        ' answer and four "Not Rated" answers.
        If CC_IsUltra(SourceWindow) And (CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow)) Then
            Performance.Answers.SetVisible(False, "High Performance")
            Performance.Answers.SetVisible(False, "High Performance - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 3 - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 4 - Not Rated")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")
        End If
        ' Applies to corner sections regardless of the branch taken above, hiding five "Not Rated"
        ' answers.
        If CC_IsCornerSection(SourceWindow) Then
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 4 - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 3 - Not Rated")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")
            Performance.Answers.SetVisible(False, "High Performance - Not Rated")
            Performance.Answers.SetVisible(False, "Blast Mitigation - Not Rated")
        End If
    End Sub

    ''' <summary>
    ''' Hides the whole group for Advantage Series and, for the Mountain Air Package, hides the
    ''' impact and hurricane-zone answers of the Performance question. The two checks are
    ''' independent, so both can apply to one window.
    ''' </summary>
    Private Sub Validate_PerformanceGroup(ByVal SourceWindow As WeltaRia.AWindow, ByVal strSeries As String, ByRef oPerformanceGroup As WeltaRia.QuestionGroup)

        If oPerformanceGroup Is Nothing Then Exit Sub

        Dim strPackage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package", True, "")
        Dim oPerformance As WeltaRia.Question = oPerformanceGroup.Questions("Performance")

        If strSeries = "Advantage Series" Then
            oPerformanceGroup.HideAllQuestions()
        End If
        If strPackage = "Mountain Air Package" Then
            ' Each answer lookup is checked for Nothing first, so answers missing from the list
            ' are skipped.
            If oPerformance.Answers("Impact Missile D - Zone 3") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 3").Visible = False
            If oPerformance.Answers("Impact Missile D - Zone 3 - Not Rated") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 3 - Not Rated").Visible = False
            If oPerformance.Answers("Impact Missile D - Zone 3") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 3").Visible = False
            If oPerformance.Answers("Impact Missile D - Zone 4 - Not Rated") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 4 - Not Rated").Visible = False
            If oPerformance.Answers("Impact Missile D - Zone 4") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 4").Visible = False
            If oPerformance.Answers("Impact Missile D - Zone 4 - Dade County") IsNot Nothing Then oPerformance.Answers("Impact Missile D - Zone 4 - Dade County").Visible = False
            If oPerformance.Answers("High Velocity Hurricane Zone") IsNot Nothing Then oPerformance.Answers("High Velocity Hurricane Zone").Visible = False
            If oPerformance.Answers("High Velocity Hurricane Zone - Not Rated") IsNot Nothing Then oPerformance.Answers("High Velocity Hurricane Zone - Not Rated").Visible = False

        End If

    End Sub

#End Region

#Region "Miscellaneous Non-Transform Methods"
    ''' <summary>
    ''' Keeps a rule unless its Hinging requirements end without an "S" match. A rule with no
    ''' Hinging requirement is kept. Once a Hinging "S" is seen the loop stops and the rule is kept.
    ''' Example: [Hinging=L, Hinging=S] is kept, [Hinging=S, Hinging=L] is kept, [Hinging=L] is
    ''' dropped.
    ''' </summary>
    Private Function FilterFlipDimensionRules(ByVal FlippedRules As RatingRuleCollection) As RatingRuleCollection
        Dim FilteredRules As New RatingRuleCollection
        Dim XRules As New RatingRuleCollection

        For Each Rule As RatingRule In FlippedRules
            Dim Add As Boolean = True

            For Each Req As RatingRuleRequirement In Rule.RatingRuleRequirements
                Select Case Req.QuestionName

                    Case "Hinging"
                        If Req.AnswerName = "S" Then
                            Add = True
                            ' Exit For leaves the For Each over requirements, not only the Select
                            ' Case.
                            Exit For
                        Else
                            Add = False
                        End If

                End Select
            Next

            If Add Then
                FilteredRules.Add(Rule)
            Else
                XRules.Add(Rule)
            End If
        Next

        Return FilteredRules

    End Function

    ''' <summary>
    ''' Overwrites an existing key, because Hashtable.Add throws on a duplicate key, and adds a
    ''' missing one.
    ''' </summary>
    Private Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)

        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag is Nothing or, as a Hashtable indexer does, when the key is
    ''' absent, so callers cannot tell the two cases apart.
    ''' </summary>
    Private Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim Prop As Object = Nothing

        If Not IsNothing(APropertyBag) Then
            Prop = APropertyBag.Item(FindKey)
        End If

        Return Prop

    End Function

#End Region

#Region "Paradigm Purchasing System"

    ''' <summary>
    ''' Builds a key based on the values of the lookup configuration settings.
    ''' </summary>
    Private Function GetDPLookupCacheKey(ByVal UnitRatingSettings As RatingRuleLookupSettings) As String
        ' Stays empty for Nothing settings, which gives those calls one shared cache entry.
        Dim lResult As String = String.Empty
        If UnitRatingSettings Is Nothing = False Then
            With UnitRatingSettings
                ' Fields are joined with "::" in a fixed order; example values 1, 2, 3, "G", "T",
                ' 36, 48 give "1::2::3::G::T::36::48". Changing the field order or separator
                ' changes every key.
                lResult = .MinimumOverallRating & _
                          "::" & .MinimumNegativeRating & _
                          "::" & .MinimumPositiveRating & _
                          "::" & .RatingGroupName & _
                          "::" & .RatingType & _
                          "::" & .UnitWidth & _
                          "::" & .UnitHeight
            End With
        End If
        Return lResult
    End Function

#End Region


#Region "Grilles"
    ''' <summary>
    ''' Runs in two passes. The first finishes hiding shape-invalid patterns in all windows before
    ''' the second starts, because CheckEntireRow reads the visibility of same-named patterns in
    ''' sibling windows. In the second pass a pattern hidden in an earlier window also affects the
    ''' checks for later windows.
    ''' </summary>
    Private Sub FilterPatternsPerShape(ByVal oGE As clsGrilleEngine)
        If IsNothing(oGE) Then
            Exit Sub
        End If

        For Each oWindow As AWindow In oGE.Windows
            FilterPatternsPerShapeOnly(oWindow)
        Next

        For Each oWindow As AWindow In oGE.Windows
            For Each oGP As AGrillePattern In oWindow.AllGrillePatterns
                Dim oBaseGP As New BaseGrillePatterns(oGP)
                ' Starts from the current visibility and is only ever set to False, so this method
                ' never makes a hidden pattern visible.
                Dim ValidGP As Boolean = oGP.Visible
                'Deal with any special situations that require filtering regardless of Shape
                'or create a Case in the Select Case below
                Select Case oBaseGP.BasePatternType
                    Case BaseGrillePatterns.BasePatterns.Renaissance, _
                         BaseGrillePatterns.BasePatterns.Gothic
                        CheckEntireRow(oGP, oWindow, ValidGP)
                    Case BaseGrillePatterns.BasePatterns.Sunburst
                        ' A Sunburst pattern stays valid only while the windowset is at most 2
                        ' windows wide; 3 wide hides it.
                        Dim MaxNumWide As Integer = 2
                        CheckNumWide(oGP, oWindow, ValidGP, MaxNumWide)
                    Case Else
                End Select
                If ValidGP = False Then
                    oGP.Visible = ValidGP
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' The None pattern is exempt, so it stays visible whatever the shape. IsGPIValid runs only for
    ''' visible, non-None patterns, because And binds tighter than AndAlso.
    ''' </summary>
    Private Sub FilterPatternsPerShapeOnly(ByVal oWindow As AWindow)
        Dim oNone As AGrillePattern = Me.GetNonePattern(oWindow)
        For Each oGP As AGrillePattern In oWindow.AllGrillePatterns
            If oGP.Visible = True And oGP IsNot oNone AndAlso Not Me.IsGPIValid(oGP, oWindow) Then
                oGP.Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Valid only if every window in the parent windowset, including this one, has a visible
    ''' pattern with the same DisplayName. A window without a windowset leaves ValidGP unchanged.
    ''' </summary>
    Private Sub CheckEntireRow(ByVal oGP As AGrillePattern, ByVal oWindow As WeltaRia.AWindow, ByRef ValidGP As Boolean)
        If oWindow Is Nothing Then
            Exit Sub
        End If
        If Not oWindow.ParentWindowset Is Nothing Then
            Dim IsVisible As Boolean
            For Each oRowWindow As WeltaRia.AWindow In oWindow.ParentWindowset.Windows
                IsVisible = False
                Dim SearchComparePattern As AGrillePattern = oRowWindow.AllGrillePatterns.Item(oGP.DisplayName)
                If Not SearchComparePattern Is Nothing Then
                    IsVisible = SearchComparePattern.Visible
                End If
                If Not IsVisible Then
                    ValidGP = False
                    Exit Sub
                End If
            Next
        End If
    End Sub
    Private Sub CheckNumWide(ByVal oGP As AGrillePattern, ByVal oWindow As AWindow, ByRef ValidGP As Boolean, ByVal MaxNumWide As Integer)
        Dim ParentWindowset As AWindowset = oWindow.ParentWindowset
        ' Without a parent windowset the pattern keeps its current validity.
        If Not IsNothing(ParentWindowset) AndAlso ParentWindowset.NumberWide > MaxNumWide Then
            ValidGP = False
        End If
    End Sub
    ''' <summary>
    ''' For the listed product types with glass, the pattern must be valid for every glass shape;
    ''' otherwise the window's own shape decides. Example: two glass pieces, one shape invalid,
    ''' gives False. AndAlso skips the shape check once a piece has failed.
    ''' </summary>
    Private Function IsGPIValid(ByVal oGP As AGrillePattern, ByVal oWindow As AWindow) As Boolean
        Dim HasGlass As Boolean = False
        Select Case oWindow.ProductType
            Case ProductTypes.Door, ProductTypes.FrenchDoor, ProductTypes.GardenWindow, ProductTypes.GeneralClasss, ProductTypes.Window 'these types Can have Unit level glass 
                HasGlass = (oWindow.glass.Count > 0)
            Case Else
                Return IsGPIValid(oGP, oWindow.Shape)
        End Select
        If HasGlass Then ' Individual Glass is in place 
            Dim ValidGP As Boolean = True
            For Each oGlass As Glass In oWindow.glass
                ValidGP = If(ValidGP AndAlso IsGPIValid(oGP, oGlass.GlassShape), 1, 0)
            Next
            Return ValidGP
        Else 'No Glass exists at all ... or all glass is deleted 
            Return IsGPIValid(oGP, oWindow.Shape)
        End If
    End Function
    ''' <summary>
    ''' The result starts True, so Ladder, Special and unlisted base types are valid for every
    ''' shape. Each case then allows or rejects shape values, and the Sunburst cases together cover
    ''' exactly 12 through 27.
    ''' </summary>
    Private Function IsGPIValid(ByVal oGP As AGrillePattern, ByVal TempSID As WindowTypes) As Boolean
        Dim oBaseGP As New BaseGrillePatterns(oGP)
        Dim Result As Boolean = True
        Select Case oBaseGP.BasePatternType
            Case BaseGrillePatterns.BasePatterns.Rectangle
                Result = False
                ' Rectangle patterns are rejected only for RectTopTilt.
                Select Case TempSID
                    Case WindowTypes.RectTopTilt
                    Case Else
                        Result = True
                End Select
            Case BaseGrillePatterns.BasePatterns.Prairie 'Prairie
                Result = False
                Select Case TempSID
                    ' Integer ranges in Case are compared against the enum's underlying value.
                    Case 35 To 38                   'Rect
                    Case 33 To 34                   'Circle
                    Case WindowTypes.RectTopTilt    'Tilt Turn
                    Case 21 To 24                   'Oval
                    Case WindowTypes.LeftArch, WindowTypes.RightArch
                    Case WindowTypes.RectSingleSHung
                    Case Else
                        Result = True
                End Select
            Case BaseGrillePatterns.BasePatterns.DoublePrairie
                ' DoublePrairie keeps True only for RectDoubleSlider and is rejected for every
                ' other shape.
                Select Case TempSID
                    Case WindowTypes.RectDoubleSlider     'SlidingWindow
                        'No Change in Result
                    Case Else
                        Result = False
                End Select
            Case BaseGrillePatterns.BasePatterns.Ladder
            Case BaseGrillePatterns.BasePatterns.Sunburst    'radius Halfarch
                Select Case TempSID
                    Case 12 To 15 'Halfarch
                        Result = True
                    Case 16 To 19 'Sunburst
                        Result = True
                    Case 20, 25 'Oval
                        Result = True
                    Case 21 To 24 'Half Round
                        Result = True
                    Case 26, 27 'Trapezoid
                        Result = True
                    Case Else
                        Result = False
                End Select
            Case BaseGrillePatterns.BasePatterns.Renaissance
                ' Renaissance is valid only for shapes 16 and 17.
                Select Case TempSID
                    Case 16, 17 'Quarrel Top Gothic / Spade Top Gothic
                    Case Else
                        Result = False
                End Select
            Case BaseGrillePatterns.BasePatterns.Gothic
                Select Case TempSID
                    Case 12, 14  'Transoms
                        Result = True
                    Case 16 'Gothic Arch
                        Result = True
                    Case 26, 27 'left and right gingerbread
                        Result = True
                    Case Else
                        Result = False
                End Select
            Case BaseGrillePatterns.BasePatterns.Special
            Case Else
                ' Nothing
        End Select
        Return Result
    End Function

    ''' <summary>
    ''' False when the window has no Grilleapp or when GrilleAppIsNone reports it as none; true
    ''' otherwise.
    ''' </summary>
    Private Function WindowHasGrilles(ByVal oWindow As AWindow) As Boolean
        Dim RetVal As Boolean = False
        If Not oWindow.Grilleapp Is Nothing Then
            If GrilleAppIsNone(oWindow.Grilleapp) Then
                RetVal = False
            Else
                RetVal = True
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Checks patterns in list order: a DisplayName containing "None" (case-insensitive) or a GPI
    ''' equal to GetGrillePatternNoneID. An earlier ID match therefore wins over a later name match.
    ''' Returns Nothing when neither is found.
    ''' </summary>
    Private Function GetNonePattern(ByVal oWindow As AWindow) As AGrillePattern
        Dim oNone As AGrillePattern = Nothing
        For Each GP As AGrillePattern In oWindow.AllGrillePatterns
            If InStr(GP.DisplayName, "None", CompareMethod.Text) Then
                oNone = GP
                Exit For
            Else
                Dim GPI As Integer = GP.GPI
                If GPI = Me.GetGrillePatternNoneID Then
                    oNone = GP
                    Exit For
                End If
            End If
        Next
        Return oNone
    End Function


#End Region


End Class
