' Drives the Performance question group of a window configuration: which of its questions and
' answers are visible, locked or defaulted, and what rating and certification text they hold.
' QuestionFilters_Performance is the entry point. It walks to the top window, fetches the group
' once, then calls DetermineDPGroup, GetCertificationInfo,
' JobSpecificationOverrideCertificationInfo, Validate_PerformanceQuestion and
' Validate_PerformanceGroup in that order, and ends with a hide for special item types.
' GetCertificationInfo splits the comma list held in "Rating and Certification Info" across the
' rating questions by fixed position. The job-specification step then edits the PG and +/- parts
' of those same strings in place, so it has to run second. ValidateCurrentQuestion is the shared
' tail for single questions: it applies shared-library validation and filtering and, where dynamic
' defaulting allows, a series- or segment-specific default answer.
Imports WeltaRia

Public Class WindowQuestionFiltering_Performance
    Inherits WeltaRia.VSAPKLibrary

    '-----------------------------------------------------------------------
    Public Sub QuestionFilters_Performance(ByVal SourceWindow As AWindow)

        ' Fetched once from the root window and handed ByRef to each helper below, so every step
        ' reads and edits the same group object and sees what earlier steps changed.
        Dim oPerformanceGroup As QuestionGroup
        Dim oSpecifyDPRating, oDisplayDPInfo As Question
        Dim oPerformance As Question
        Dim strJobSpecRating As String
        Dim strSeries As String
        Dim strSpecifyDPRating As String
        Dim strDisplayDPInfo As String
        ' Starts as SourceWindow and is replaced by its topmost ancestor; SourceWindow itself is
        ' still what several CC_ checks and validations below receive.
        Dim Window As Window
        Dim oValidateOQ As Question
        Dim oDPRuleID As Question
        Dim IsUserOnDevServer, IsUserOnTestServer As Boolean

        'find current window in memory
        Window = SourceWindow

        ' Follows ParentWindow links until one is Nothing, so the group lookups below use the
        ' topmost window's question groups rather than a sub-unit's; a window with no parent is
        ' used as it is.
        Do While Window.ParentWindow IsNot Nothing
            Window = Window.ParentWindow
        Loop
        'ok do not put anything before this line.  This line makes sure you are always talking about the current window

        'get a handle on the performance question group.  Get it once, set a variable and keep passing the variable around.
        'Saves time.
        oPerformanceGroup = Window.QuestionGroups.Item("Performance")
        ' Without a Performance group there is nothing to filter, so the whole routine is skipped,
        ' including the DP rule lookup.
        If oPerformanceGroup Is Nothing Then
            Exit Sub
        End If

        ' Item lookups are by back-end name, and a question missing from the group comes back as
        ' Nothing.
        oValidateOQ = oPerformanceGroup.Questions.Item("Job Specification PG Rating Entry")
        oSpecifyDPRating = oPerformanceGroup.Questions.Item("Specify Desired PG Rating")
        oDisplayDPInfo = oPerformanceGroup.Questions.Item("Display Current PG Rating Info.")

        ' Empty list handed to ValidateInternalAnswers in the gated block below; unlike
        ' Validate_PerformanceQuestion, no answer names are collected for the entry question.
        Dim Colors As New List(Of String)
        ' Taken from the root window and passed to both Validate_ routines, which compare it with
        ' literal series names such as "Heritage Series" or "Advantage Series".
        strSeries = Window.SeriesName.ToString

        ' Both answers are read here, before the gated block and the grille restriction below.
        ' These snapshots are what GetCertificationInfo later uses to decide which desired-rating
        ' and current-rating questions to show.
        strSpecifyDPRating = GetQuestionCurrentBackEndValue(Window, "Performance", "Specify Desired PG Rating")
        strDisplayDPInfo = GetQuestionCurrentBackEndValue(Window, "Performance", "Display Current PG Rating Info.")
        ' Either of these may be Nothing; Validate_PerformanceQuestion and the private
        ' DetermineDPGroup each return early in that case.
        oPerformance = oPerformanceGroup.Questions.Item("Performance")
        oDPRuleID = oPerformanceGroup.Questions.Item("DP Rule ID")

        ' Looked up once; they only feed the user check below, which enables the job-specification
        ' entry question only on a development or test server.
        IsUserOnDevServer = CC_IsUserOnDevServer(Window)
        IsUserOnTestServer = CC_IsUserOnTestServer(Window)

        ' When UserObject or its UserName is Nothing, neither branch below runs, so the entry
        ' question keeps whatever visibility it already had.
        If UserObject Is Nothing = False Then
            If UserObject.UserName Is Nothing = False Then
                ' The account has to be one of the listed user names and the session has to be on
                ' a dev or test server; both halves are needed.
                If (UserObject.UserName = "first.user@company.example-TURNEDOFF" Or UserObject.UserName = "second.user@company.example") And (IsUserOnDevServer Or IsUserOnTestServer) Then
                    oSpecifyDPRating.Visible = False
                    ' Filters the entry question's answers with the empty Colors list, then
                    ' validates it and may apply a dynamic default, which is why strJobSpecRating
                    ' is read only after this block.
                    ValidateInternalAnswers(SourceWindow, oValidateOQ, Colors)
                    ValidateCurrentQuestion(oValidateOQ, SourceWindow)
                Else
                    ' Any other user whose name is set has the entry question hidden; its stored
                    ' back-end value is still read into strJobSpecRating below and still drives
                    ' the override step.
                    oValidateOQ.Visible = False
                End If
            End If
        End If

        ' Read after the gated block because ValidateCurrentQuestion has a default rule for this
        ' very question ("Do Not Specify" for one business segment), and the value passed on has
        ' to include it.
        strJobSpecRating = GetQuestionCurrentBackEndValue(Window, "Performance", "Job Specification PG Rating Entry")

        'Default "Display Current PG Rating Info." question to "No" answer
        If GetGrilleAppBackEndValue(SourceWindow) = "True Divided Lites" Then
            ' For true divided lite grilles both rating questions are cut down to the single "No"
            ' answer; if a question has no "No" answer, all of its answers stay hidden.
            If Not oDisplayDPInfo Is Nothing Then
                oDisplayDPInfo.HideAllAnswers()
                If Not oDisplayDPInfo.Answers.Item("No") Is Nothing Then
                    oDisplayDPInfo.Answers.Item("No").Visible = True
                End If
            End If

            If Not oSpecifyDPRating Is Nothing Then
                oSpecifyDPRating.HideAllAnswers()
                If Not oSpecifyDPRating.Answers.Item("No") Is Nothing Then
                    oSpecifyDPRating.Answers.Item("No").Visible = True
                End If
            End If
        End If

        'Get DP rule ID
        DetermineDPGroup(Window, oDPRuleID)

        'estimate DP value
        GetCertificationInfo(Window, oPerformanceGroup, strSpecifyDPRating, strJobSpecRating, strDisplayDPInfo)

        'override values from being displayed above with what is specified in Job Specification PG Rating Entry
        JobSpecificationOverrideCertificationInfo(Window, oPerformanceGroup, strJobSpecRating)

        'Validate_PerformanceQuestion
        Validate_PerformanceQuestion(Window, strSeries, oPerformance)

        'Validate_PerformanceGroup 
        Validate_PerformanceGroup(Window, strSeries, oPerformanceGroup)

        'if Other Milenix Item then Hide all questions in this group
        If CC_IsOtherMilenixItem(SourceWindow) Or _
            CC_IsOtherMilenixPart(SourceWindow) Or _
            CC_IsLinealBulkParts(SourceWindow) Or _
            CC_IsCustomUnit(SourceWindow) Or _
            CC_IsComponentPartsOtherComponent(SourceWindow) Or _
            CC_IsTestItem(SourceWindow) Or _
            CC_IsStandAloneComponentParts(SourceWindow) Or _
            CC_IsOtherShape(SourceWindow) Or _
            CC_IsSpecialOrderItem(SourceWindow) Then

            ' Runs after every step above has shown, locked or filled questions, so for these item
            ' types the whole group ends up hidden whatever those steps did. The values they wrote
            ' stay in place.
            oPerformanceGroup.HideAllQuestions()
        End If

        'if other milenix shape and "Other Performance Description" question exists, make it visible
        If CC_IsOtherShape(SourceWindow) Then
            ' CC_IsOtherShape is also one of the hide conditions above, so this one question is
            ' turned back on after the group was hidden; swapping these two blocks would leave it
            ' hidden.
            If Not oPerformanceGroup.Questions.Item("Other Performance Description") Is Nothing Then
                oPerformanceGroup.Questions.Item("Other Performance Description").Visible = True
            End If
        End If

    End Sub
    '-----------------------------------------------------------------------

    '-----------------------------------------------------------------------
    Public Sub DetermineDPGroup(ByVal SourceWindow As AWindow)

        Dim oCurrentQuestion As Question

        ' TFS 146734
        oCurrentQuestion = Nothing

        ' A Nothing window leaves the DP Rule ID untouched rather than raising an error.
        If Not SourceWindow Is Nothing Then
            ' Public entry for callers that hold no question handle. The question is found from
            ' the window passed in, which is not walked up to its root here, and the private
            ' overload does the write.
            oCurrentQuestion = SourceWindow.QuestionGroups.FindQuestion("DP Rule ID")
            DetermineDPGroup(SourceWindow, oCurrentQuestion)
        End If

    End Sub
    ''' <summary>
    ''' Writes the lookup result into the given question; QuestionFilters_Performance calls this
    ''' overload directly with the handle it already holds.
    ''' </summary>
    Private Sub DetermineDPGroup(ByVal SourceWindow As AWindow, ByRef DPRuleID As Question)

        ' A group without a DP Rule ID question skips the database query entirely.
        If DPRuleID Is Nothing Then Exit Sub

        ' Overwrites the value on every call, so the rule ID always follows the current series,
        ' product types, configuration and shape.
        DPRuleID.CurrentStringValue = GetDPGroupNameFromLookup(SourceWindow)

    End Sub
    ''' <summary>
    ''' Finds this window's rating group by querying RatingGroups for names containing a key built
    ''' from the window, then picks an "ANY" group and/or a shape-specific group. The result is the
    ''' ANY name, the shape name, both joined by "::", or the bare key when neither is found, so it
    ''' is empty only if the key itself is.
    ''' </summary>
    Private Function GetDPGroupNameFromLookup(ByVal sourceWindow As AWindow) As String
        Dim dac As PKDataAccess
        Dim criteria As String
        Dim sql As String
        Dim groupName As String
        Dim groupName_Shape As String
        Dim groupName_Any As String
        ' TFS 217225
        Dim returnGroupName As String

        returnGroupName = ""
        criteria = ""

        ' The key is the series ID followed by the enum names of ProductType and BaseProductType,
        ' with no separators; for example, series 7 with types named A and B gives "7AB".
        criteria = CStr(sourceWindow.SeriesID) & CType(sourceWindow.ProductType, ProductTypes).ToString & _
                   CType(sourceWindow.BaseProductType, ProductTypes).ToString
        ' TFS 285545
        If sourceWindow.ProductConfiguration = ProductConfigurations.AddOnMult_Modular Or _
           sourceWindow.ProductConfiguration = ProductConfigurations.AddOnMult_Modular_TandA Then
            ' Only the two modular add-on configurations append their enum name to the key, so
            ' their rating groups are told apart from the plain product's; every other
            ' configuration uses the shorter key.
            criteria = criteria & CType(sourceWindow.ProductConfiguration, ProductConfigurations).ToString
        End If
        dac = New PKDataAccess(sourceWindow.LibraryObject)

        ' TFS 217225
        sql = ""
        groupName = ""
        groupName_Shape = ""
        groupName_Any = ""

        ' LIKE with wildcards on both sides matches the key anywhere in a group name, so key "7AB"
        ' also matches names such as "17ABAny". Single quotes in the key are doubled so they stay
        ' inside the SQL literal.
        sql = String.Format("SELECT RatingGroupName FROM RatingGroups WHERE RatingGroupName LIKE '%{0}%'", _
                            criteria.Replace("'", "''"))

        'execute sql
        Using objReader As IDataReader = dac.ExecuteReader(sql)

            'loop through the datareader and set the group name if shape matches
            Do While objReader.Read
                'only checks the first column (0-based index)
                If Not (objReader.IsDBNull(0)) Then
                    ' Strips the key out of the name to leave the suffix: with key "7AB", "7ABAny"
                    ' leaves "Any" and "7ABRound" leaves "Round". Replace removes every occurrence
                    ' of the key, not only a leading one.
                    groupName = CType(objReader, System.Data.IDataRecord)(0).ToString.Replace(criteria, "")

                    ' A name equal to the key leaves an empty suffix and is skipped for both
                    ' checks.
                    If Len(groupName) > 0 Then
                        'Store the DP Group Name for validation if ANY is selected as the shape
                        If groupName.ToUpper = "ANY" Then
                            ' The ANY test ignores case, and the full group name is kept, not the
                            ' suffix. If several rows qualify, the last one read before the loop
                            ' ends wins.
                            groupName_Any = CType(objReader, System.Data.IDataRecord)(0).ToString
                        End If

                        ' The shape test compares the suffix with the window's shape name and is
                        ' case-sensitive. On a match the loop stops, so an ANY row returned after
                        ' the shape row is never seen, and the result then holds only the shape
                        ' group.
                        If groupName = sourceWindow.Shape.ToString Then
                            groupName_Shape = CType(objReader, System.Data.IDataRecord)(0).ToString
                            Exit Do
                        End If
                    End If
                End If
            Loop
        End Using

        returnGroupName = ""
        ' ANY comes first and the shape group second: with both found for key "7AB" and shape
        ' Round, the result is "7ABAny::7ABRound"; with only one found, it is just that name.
        If Len(groupName_Any) > 0 Then returnGroupName = groupName_Any
        If Len(groupName_Shape) > 0 Then
            If Len(returnGroupName) > 0 Then returnGroupName = returnGroupName & "::"
            returnGroupName = returnGroupName & groupName_Shape
        End If
        ' No usable row: the key itself is returned, so DP Rule ID still gets a value naming the
        ' series and product types.
        If Len(returnGroupName) = 0 Then
            ' TFS 169014
            returnGroupName = criteria
        End If
        Return returnGroupName

    End Function
    '-----------------------------------------------------------------------
    Private Sub GetCertificationInfo(ByVal SourceWindow As AWindow, ByRef oPerformanceGroup As QuestionGroup, ByVal strSpecifyDPRating As String, ByVal strJobSpecificationPGRatingEntry As String, _
                                    ByVal strDisplayDPInfo As String)

        ' Fills the rating and certification questions from the comma list in "Rating and
        ' Certification Info". For the product cases flagged below, that list is first replaced
        ' with N/A entries. It then shows the desired-rating, job-specification and current-rating
        ' questions the three answer strings call for; it only turns questions on and never hides
        ' them. AuthPerfInfoOverride and FoldingWindowDoorInd are Object, so the Boolean tests
        ' using them are late-bound.
        Dim AuthPerfInfoOverride As Object
        Dim CanadianSillInd As Boolean
        Dim TestItemInd As Boolean
        Dim DoubleHungInd As Boolean
        Dim ForgentSecuraMB78Ind As Boolean
        Dim FoldingWindowDoorInd As Object
        Dim TallGlassInd As Boolean
        Dim SashKitInd As Boolean
        Dim SingleHungInd As Boolean
        Dim StileRailLessInd As Boolean
        Dim VinylInd As Boolean
        Dim GrilleInd As Boolean
        Dim ValidRatings() As String
        ' The source string is read once; positions in it, not question names, decide which
        ' question receives which value.
        Dim str As String = oPerformanceGroup.Questions.Item("Rating and Certification Info").CurrentStringValue
        Dim DoorSill As String
        Dim HoppeLock As String
        Dim UnitModel As String
        Dim Performance As String
        Dim UnitType As String
        Dim MaxGlassHeight As Single
        Dim oGlass As Glass
        Dim ParentWindow As AWindow
        Dim oRNDTestNo As Question
        Dim oAAMA101Rating As Question
        Dim oASTMRating As Question
        Dim oTestReportNo As Question
        Dim oHallmarkNo As Question
        Dim oFloridaApprovalNo As Question
        Dim oTexasDeptOfInsuranceNo As Question
        Dim oMiami_DadeApprovalNo As Question
        Dim oPositiveDPRatingMetric As Question
        Dim oNegativeDPRatingMetric As Question
        Dim oAAMA101RatingMetric As Question
        Dim oWaterPenResPressureMetric As Question
        Dim oCDNAirInfiltration As Question
        Dim oCSAA440S1092 As Question
        Dim oCSAA440S1172 As Question
        Dim oCSAA440S1192 As Question
        Dim oTAS201_9492 As Question
        Dim oTAS202_9492 As Question
        Dim oTAS203_9492 As Question
        Dim oWaterPenResPressureTR As Question
        Dim oCurrentPGRating As Question
        Dim oCurrentPGRatingBackup As Question
        Dim oAirInfiltration As Question
        Dim IsMetricDPInd As Boolean
        Dim oApproval As Question
        Dim oApprovedBy As Question
        Dim oApprovalComments As Question

        'Identify any product exceptions
        StileRailLessInd = CC_IsStileRailLess(SourceWindow)
        DoubleHungInd = CC_IsDoubleHung(SourceWindow)
        SingleHungInd = CC_IsSingleHung(SourceWindow)
        SashKitInd = CC_IsSashKit(SourceWindow)
        ' ForgentSecuraMB78Ind holds the CC_IsExteriorDoor result, and CanadianSillInd below holds
        ' CC_IsCornerSection; go by these calls when changing the exclusion test.
        ForgentSecuraMB78Ind = CC_IsExteriorDoor(SourceWindow)
        FoldingWindowDoorInd = CC_IsFoldingDoorOrWindow(SourceWindow)
        VinylInd = CC_IsVinyl(SourceWindow)
        CanadianSillInd = CC_IsCornerSection(SourceWindow)
        ' True only for the exact back-end value "True Divided Lites"; the same test restricts the
        ' two rating questions in QuestionFilters_Performance.
        GrilleInd = GetGrilleAppBackEndValue(SourceWindow) = "True Divided Lites"
        ' Decides below whether "Manually Enter Rating Info." and "Air Infiltration" are shown.
        AuthPerfInfoOverride = CC_IsAuthPerformanceInfoOverride(SourceWindow)

        'Reading values for validation into variables
        Performance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        ' The unit type and model feed the exclusion test: a unit type outside the five listed
        ' types blanks all ratings, and the model is checked against "Majesta".
        UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        UnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        HoppeLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock")
        ' Door Sill is read from the parent wrapping's Casing-Jambs-Trim group, not from this
        ' window's own groups.
        DoorSill = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")

        'Check the glass height against the maximum tested height
        TallGlassInd = False
        ' Only double- or single-hung units at exactly "Standard Performance" are height-checked;
        ' "Not Rated" and other performance answers skip it.
        If (DoubleHungInd Or SingleHungInd) And Performance = "Standard Performance" Then
            ' The limit comes from the MaxTestReportDHGSH custom value. One glass taller than it
            ' is enough: a limit of 60 with glass heights 48 and 62 sets TallGlassInd.
            MaxGlassHeight = CustomValue("MaxTestReportDHGSH", SourceWindow.ParentCommon, SourceWindow)
            For Each oGlass In SourceWindow.Glass
                If oGlass.Height > MaxGlassHeight Then
                    TallGlassInd = True
                End If
            Next
        End If

        TestItemInd = False

        If (SourceWindow IsNot Nothing) Then
            ParentWindow = GetParentWindow(SourceWindow, SubUnitTypes.None)

            If ParentWindow IsNot Nothing AndAlso _
                ParentWindow.ProductConfiguration = ProductConfigurations.AddOnMult_Modular_TandA Then
                TestItemInd = True
            End If
        End If

        ' And binds tighter than Or, so this reads as a list of alternatives. They are: grille,
        ' corner section, tall glass, stile-rail-less at Standard, sash kit, exterior door at
        ' Standard with a non-Aluminum sill and not vinyl, folding door or window at Standard
        ' without a Weep Sill, a unit type outside the five listed, or a Majesta model whose Hoppe
        ' lock does not match its hung type. Every operand is evaluated.
        If GrilleInd Or CanadianSillInd Or TallGlassInd Or StileRailLessInd And Performance = "Standard Performance" Or SashKitInd Or _
            ForgentSecuraMB78Ind And DoorSill <> "Aluminum" And Not VinylInd And Performance = "Standard Performance" Or _
            FoldingWindowDoorInd And DoorSill <> "Weep Sill" And Performance = "Standard Performance" Or _
            Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" Or UnitType = "Sash Only" Or UnitType = "Glass Only") Or _
            UnitModel = "Majesta" And (HoppeLock <> "Top and Bottom Locks" And DoubleHungInd Or HoppeLock <> "Bottom Lock Only" And SingleHungInd) Then
            ' Blanking str makes the next check replace the whole list with N/A, so each slot
            ' filled below shows N/A instead of tested values.
            str = ""
        End If

        ' Also catches a source question that was already empty.
        If str = "" Then
            str = "N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A"
        End If

        ' Split keeps empty fields, so "a,,b" gives three entries and the empty middle one is
        ' stored as an empty value; every value is trimmed before it is stored.
        ValidRatings = Split(str, ",")

        ' TFS 185616
        'Check number of ratings
        If UBound(ValidRatings) > 0 Then
            'R&D Test No.
            oRNDTestNo = oPerformanceGroup.Questions.Item("R&D Test No.")
            If Not oRNDTestNo Is Nothing Then
                ' Slot 0 is written whatever the performance answer is; every later slot is
                ' cleared instead when the performance answer contains "Not Rated".
                oRNDTestNo.CurrentStringValue = Trim(ValidRatings(0))
            End If
        End If
        ' A slot's question is written only when UBound is greater than that slot's index, so the
        ' list length decides how many questions are touched; the rest keep their earlier values.
        If UBound(ValidRatings) > 1 Then
            ' Slot order is fixed by the source string, not grouped by standard: the A440 08, 11
            ' and 17 ratings sit in slots 1, 13 and 14, and their metric forms in slots 10, 24 and
            ' 23.
            oAAMA101Rating = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08")
            If Not oAAMA101Rating Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101Rating.CurrentStringValue = Trim(ValidRatings(1))
                Else
                    ' Cleared rather than skipped, so switching to a Not Rated answer also removes
                    ' a value written on an earlier pass.
                    oAAMA101Rating.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 2 Then
            ' Slot 2 holds the ASTM text whose first "+" part the job-specification override later
            ' rewrites.
            oASTMRating = oPerformanceGroup.Questions.Item("ASTM E 1886/1996")
            If Not oASTMRating Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oASTMRating.CurrentStringValue = Trim(ValidRatings(2))
                Else
                    oASTMRating.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 3 Then
            oTestReportNo = oPerformanceGroup.Questions.Item("Test Report No.")
            If Not oTestReportNo Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oTestReportNo.CurrentStringValue = Trim(ValidRatings(3))
                Else
                    oTestReportNo.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 4 Then
            oHallmarkNo = oPerformanceGroup.Questions.Item("Hallmark No.")
            If Not oHallmarkNo Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oHallmarkNo.CurrentStringValue = Trim(ValidRatings(4))
                Else
                    oHallmarkNo.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 5 Then
            oFloridaApprovalNo = oPerformanceGroup.Questions.Item("Florida Approval No.")
            If Not oFloridaApprovalNo Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oFloridaApprovalNo.CurrentStringValue = Trim(ValidRatings(5))
                Else
                    oFloridaApprovalNo.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 6 Then
            oTexasDeptOfInsuranceNo = oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No.")
            If Not oTexasDeptOfInsuranceNo Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oTexasDeptOfInsuranceNo.CurrentStringValue = Trim(ValidRatings(6))
                Else
                    oTexasDeptOfInsuranceNo.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 7 Then
            oMiami_DadeApprovalNo = oPerformanceGroup.Questions.Item("Miami-Dade Approval No.")
            If Not oMiami_DadeApprovalNo Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oMiami_DadeApprovalNo.CurrentStringValue = Trim(ValidRatings(7))
                Else
                    oMiami_DadeApprovalNo.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 8 Then
            ' Slots 8 and 9 hold the metric positive and negative DP values; whether they are
            ' shown depends on CC_IsMetricDP further down.
            oPositiveDPRatingMetric = oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric)")
            If Not oPositiveDPRatingMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oPositiveDPRatingMetric.CurrentStringValue = Trim(ValidRatings(8))
                Else
                    oPositiveDPRatingMetric.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 9 Then
            oNegativeDPRatingMetric = oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric)")
            If Not oNegativeDPRatingMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oNegativeDPRatingMetric.CurrentStringValue = Trim(ValidRatings(9))
                Else
                    oNegativeDPRatingMetric.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 10 Then
            oAAMA101RatingMetric = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)")
            If Not oAAMA101RatingMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101RatingMetric.CurrentStringValue = Trim(ValidRatings(10))
                Else
                    oAAMA101RatingMetric.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 11 Then
            oWaterPenResPressureMetric = oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric)")
            If Not oWaterPenResPressureMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oWaterPenResPressureMetric.CurrentStringValue = Trim(ValidRatings(11))
                Else
                    oWaterPenResPressureMetric.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 12 Then
            oCDNAirInfiltration = oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration")
            If Not oCDNAirInfiltration Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oCDNAirInfiltration.CurrentStringValue = Trim(ValidRatings(12))
                Else
                    oCDNAirInfiltration.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 13 Then
            ' oAAMA101Rating is reused for the A440-11 and A440-17 slots; each write goes to the
            ' question fetched just before it.
            oAAMA101Rating = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11")
            If Not oAAMA101Rating Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101Rating.CurrentStringValue = Trim(ValidRatings(13))
                Else
                    oAAMA101Rating.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 14 Then
            oAAMA101Rating = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17")
            If Not oAAMA101Rating Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101Rating.CurrentStringValue = Trim(ValidRatings(14))
                Else
                    oAAMA101Rating.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 15 Then
            oCSAA440S1092 = oPerformanceGroup.Questions.Item("CSA A440 S1-09")
            If Not oCSAA440S1092 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oCSAA440S1092.CurrentStringValue = Trim(ValidRatings(15))
                Else
                    oCSAA440S1092.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 16 Then
            oCSAA440S1172 = oPerformanceGroup.Questions.Item("CSA A440 S1-17")
            If Not oCSAA440S1172 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oCSAA440S1172.CurrentStringValue = Trim(ValidRatings(16))
                Else
                    oCSAA440S1172.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 17 Then
            oTAS201_9492 = oPerformanceGroup.Questions.Item("TAS 201-94")
            If Not oTAS201_9492 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oTAS201_9492.CurrentStringValue = Trim(ValidRatings(17))
                Else
                    oTAS201_9492.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 18 Then
            oTAS202_9492 = oPerformanceGroup.Questions.Item("TAS 202-94")
            If Not oTAS202_9492 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oTAS202_9492.CurrentStringValue = Trim(ValidRatings(18))
                Else
                    oTAS202_9492.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 19 Then
            oTAS203_9492 = oPerformanceGroup.Questions.Item("TAS 203-94")
            If Not oTAS203_9492 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oTAS203_9492.CurrentStringValue = Trim(ValidRatings(19))
                Else
                    oTAS203_9492.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 20 Then
            oWaterPenResPressureTR = oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure")
            If Not oWaterPenResPressureTR Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oWaterPenResPressureTR.CurrentStringValue = Trim(ValidRatings(20))
                Else
                    oWaterPenResPressureTR.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 21 Then
            oCurrentPGRating = oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating")
            ' Slot 21 goes to both the current overall rating and its "Original" copy. The copy
            ' therefore keeps the calculated value after the override step rewrites the current
            ' one as "+pos/-neg".
            oCurrentPGRatingBackup = oPerformanceGroup.Questions.Item("Original Current Calculated Overall PG Rating")
            If Not oCurrentPGRating Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oCurrentPGRating.CurrentStringValue = Trim(ValidRatings(21))
                    oCurrentPGRatingBackup.CurrentStringValue = Trim(ValidRatings(21))
                Else
                    oCurrentPGRating.CurrentStringValue = ""
                    oCurrentPGRatingBackup.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 22 Then
            oAirInfiltration = oPerformanceGroup.Questions.Item("Air Infiltration")
            If Not oAirInfiltration Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAirInfiltration.CurrentStringValue = Trim(ValidRatings(22))
                Else
                    oAirInfiltration.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 23 Then
            oAAMA101RatingMetric = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)")
            If Not oAAMA101RatingMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101RatingMetric.CurrentStringValue = Trim(ValidRatings(23))
                Else
                    oAAMA101RatingMetric.CurrentStringValue = ""
                End If
            End If
        End If
        If UBound(ValidRatings) > 24 Then
            oAAMA101RatingMetric = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)")
            If Not oAAMA101RatingMetric Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oAAMA101RatingMetric.CurrentStringValue = Trim(ValidRatings(24))
                Else
                    oAAMA101RatingMetric.CurrentStringValue = ""
                End If
            End If
        End If
        ' TFS 196188
        If UBound(ValidRatings) >= 25 Then
            ' This last slot is read when UBound is at least 25, so a list of exactly 26 entries
            ' still fills it.
            oCSAA440S1192 = oPerformanceGroup.Questions.Item("CSA A440 S1-19")
            If Not oCSAA440S1192 Is Nothing Then
                ' TFS 171004
                If Not Performance.Contains("Not Rated") Then
                    oCSAA440S1192.CurrentStringValue = Trim(ValidRatings(25))
                Else
                    oCSAA440S1192.CurrentStringValue = ""
                End If
            End If
        End If

        'Specify Desired PG Rating
        If strSpecifyDPRating = "Yes, Enter by Overall" Then
            ' The overall desired rating is shown and validated; validation may default it to "30"
            ' for the "VistaLuxe Collection AL" series through ValidateCurrentQuestion. The
            ' positive/negative pair below is only shown.
            If Not oPerformanceGroup.Questions.Item("Desired Overall PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Desired Overall PG Rating").Visible = True
                ValidateCurrentQuestion(oPerformanceGroup.Questions.Item("Desired Overall PG Rating"), SourceWindow)
            End If

        ElseIf strSpecifyDPRating = "Yes, Enter by Positive/Negative" Then
            If Not oPerformanceGroup.Questions.Item("Desired Positive DP Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Desired Positive DP Rating").Visible = True
            End If

            If Not oPerformanceGroup.Questions.Item("Desired Negative DP Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Desired Negative DP Rating").Visible = True
            End If
        End If

        'Job Specification PG Rating Entry
        If strJobSpecificationPGRatingEntry = "Specify by Overall" Then
            ' Same pattern for the job-specification rating: the overall form is shown and
            ' validated, the positive/negative pair only shown. These are the answers
            ' JobSpecificationOverrideCertificationInfo reads next.
            If Not oPerformanceGroup.Questions.Item("Job Specification Overall PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Job Specification Overall PG Rating").Visible = True
                ValidateCurrentQuestion(oPerformanceGroup.Questions.Item("Job Specification Overall PG Rating"), SourceWindow)
            End If

        ElseIf strJobSpecificationPGRatingEntry = "Specify by Positive/Negative" Then
            If Not oPerformanceGroup.Questions.Item("Job Specification Positive PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Job Specification Positive PG Rating").Visible = True
            End If

            If Not oPerformanceGroup.Questions.Item("Job Specification Negative PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Job Specification Negative PG Rating").Visible = True
            End If
        End If

        'Project Requires On-Site Performance Testing
        If strJobSpecificationPGRatingEntry = "Specify by Overall" Or _
           strJobSpecificationPGRatingEntry = "Specify by Positive/Negative" Then
            ' Shown and validated for either specify mode; "Do Not Specify" or an empty answer
            ' leaves this question as it was.
            If Not oPerformanceGroup.Questions.Item("Project Requires On-Site Performance Testing") Is Nothing Then
                oPerformanceGroup.Questions.Item("Project Requires On-Site Performance Testing").Visible = True
                ValidateCurrentQuestion(oPerformanceGroup.Questions.Item("Project Requires On-Site Performance Testing"), SourceWindow)
            End If
        End If

        'Display Current PG Rating Info
        If strDisplayDPInfo = "Yes" Then
            ' Checked once; this flag gates every metric question in the block below.
            IsMetricDPInd = CC_IsMetricDP(SourceWindow)

            ' The user may choose to enter rating info by hand only when the override flag is set.
            If AuthPerfInfoOverride Then
                If Not oPerformanceGroup.Questions.Item("Manually Enter Rating Info.") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Manually Enter Rating Info.").Visible = True
                End If
            End If
            oApproval = oPerformanceGroup.Questions.Item("Manually Entered Rating Info. Approval")
            oApprovedBy = oPerformanceGroup.Questions.Item("Manually Entered Rating Info. Approved By")
            oApprovalComments = oPerformanceGroup.Questions.Item("Manually Entered Rating Info. Approval Comments")

            ' Calculated values are shown read-only: each is made visible and Locked, with
            ' CommonLocked set to CommonLock.Never. "Current Calculated PG Rating" and the
            ' non-metric positive and negative questions are not filled by the slot list above.
            If Not oPerformanceGroup.Questions.Item("Current Calculated PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Current Calculated PG Rating").Visible = True
                oPerformanceGroup.Questions.Item("Current Calculated PG Rating").Locked = True
                oPerformanceGroup.Questions.Item("Current Calculated PG Rating").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating").Visible = True
                oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating").Locked = True
                oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating").Visible = True
                oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating").Locked = True
                oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating").CommonLocked = CommonLock.Never
            End If

            ' Metric positive and negative values from slots 8 and 9 appear only for metric DP
            ' windows.
            If IsMetricDPInd Then
                If Not oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric)").CommonLocked = CommonLock.Never
                End If
                If Not oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric)").CommonLocked = CommonLock.Never
                End If
            End If
            ' The overall rating shown here holds either slot 21 or, after the override step, the
            ' "+pos/-neg" job-specification text.
            If Not oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating") Is Nothing Then
                oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating").Visible = True
                oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating").Locked = True
                oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("R&D Test No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("R&D Test No.").Visible = True
                oPerformanceGroup.Questions.Item("R&D Test No.").Locked = True
                oPerformanceGroup.Questions.Item("R&D Test No.").CommonLocked = CommonLock.Never
            End If
            '/////////////////////////////////////////////////////////////////////////
            If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17") Is Nothing Then
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17").Visible = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17").Locked = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11") Is Nothing Then
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11").Visible = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11").Locked = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08") Is Nothing Then
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08").Visible = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08").Locked = True
                oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08").CommonLocked = CommonLock.Never
            End If
            If IsMetricDPInd Then
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").CommonLocked = CommonLock.Never
                End If
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").CommonLocked = CommonLock.Never
                End If
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").CommonLocked = CommonLock.Never
                End If
            End If
            If Not oPerformanceGroup.Questions.Item("CSA A440 S1-19") Is Nothing Then
                oPerformanceGroup.Questions.Item("CSA A440 S1-19").Visible = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-19").Locked = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-19").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("CSA A440 S1-17") Is Nothing Then
                oPerformanceGroup.Questions.Item("CSA A440 S1-17").Visible = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-17").Locked = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-17").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("CSA A440 S1-09") Is Nothing Then
                oPerformanceGroup.Questions.Item("CSA A440 S1-09").Visible = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-09").Locked = True
                oPerformanceGroup.Questions.Item("CSA A440 S1-09").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("ASTM E 1886/1996") Is Nothing Then
                oPerformanceGroup.Questions.Item("ASTM E 1886/1996").Visible = True
                oPerformanceGroup.Questions.Item("ASTM E 1886/1996").Locked = True
                oPerformanceGroup.Questions.Item("ASTM E 1886/1996").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("TAS 201-94") Is Nothing Then
                oPerformanceGroup.Questions.Item("TAS 201-94").Visible = True
                oPerformanceGroup.Questions.Item("TAS 201-94").Locked = True
                oPerformanceGroup.Questions.Item("TAS 201-94").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("TAS 202-94") Is Nothing Then
                oPerformanceGroup.Questions.Item("TAS 202-94").Visible = True
                oPerformanceGroup.Questions.Item("TAS 202-94").Locked = True
                oPerformanceGroup.Questions.Item("TAS 202-94").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("TAS 203-94") Is Nothing Then
                oPerformanceGroup.Questions.Item("TAS 203-94").Visible = True
                oPerformanceGroup.Questions.Item("TAS 203-94").Locked = True
                oPerformanceGroup.Questions.Item("TAS 203-94").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Test Report No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("Test Report No.").Visible = True
                oPerformanceGroup.Questions.Item("Test Report No.").Locked = True
                oPerformanceGroup.Questions.Item("Test Report No.").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Hallmark No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("Hallmark No.").Visible = True
                oPerformanceGroup.Questions.Item("Hallmark No.").Locked = True
                oPerformanceGroup.Questions.Item("Hallmark No.").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Florida Approval No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("Florida Approval No.").Visible = True
                oPerformanceGroup.Questions.Item("Florida Approval No.").Locked = True
                oPerformanceGroup.Questions.Item("Florida Approval No.").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No.").Visible = True
                oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No.").Locked = True
                oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No.").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Miami-Dade Approval No.") Is Nothing Then
                oPerformanceGroup.Questions.Item("Miami-Dade Approval No.").Visible = True
                oPerformanceGroup.Questions.Item("Miami-Dade Approval No.").Locked = True
                oPerformanceGroup.Questions.Item("Miami-Dade Approval No.").CommonLocked = CommonLock.Never
            End If
            If Not oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure") Is Nothing Then
                oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure").Visible = True
                oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure").Locked = True
                oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure").CommonLocked = CommonLock.Never
            End If
            If IsMetricDPInd Then
                If Not oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric)") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric)").Visible = True
                    oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric)").Locked = True
                    oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric)").CommonLocked = CommonLock.Never
                End If
                If Not oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration").Visible = True
                    oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration").Locked = True
                    oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration").CommonLocked = CommonLock.Never
                End If
            End If
            ' Unlike the other calculated values, Air Infiltration is shown only with the override
            ' flag; both operands of this And are evaluated.
            If Not oPerformanceGroup.Questions.Item("Air Infiltration") Is Nothing And AuthPerfInfoOverride Then
                oPerformanceGroup.Questions.Item("Air Infiltration").Visible = True
                oPerformanceGroup.Questions.Item("Air Infiltration").Locked = True
                oPerformanceGroup.Questions.Item("Air Infiltration").CommonLocked = CommonLock.Never
            End If

            'Manually Enter Rating Info.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Manually Enter Rating Info.") = "Yes" Then
                'Performance Notes
                If Not oPerformanceGroup.Questions.Item("Performance Notes") Is Nothing Then
                    ' The manual-entry answer is read even when that question was not shown, so a
                    ' stored "Yes" still reveals the starred questions.
                    oPerformanceGroup.Questions.Item("Performance Notes").Visible = True
                End If

                'Other Performance Notes Description
                If GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance Notes") = "Other" Then
                    ' The description question appears only for the "Other" performance note.
                    If Not oPerformanceGroup.Questions.Item("Other Performance Notes Description") Is Nothing Then
                        oPerformanceGroup.Questions.Item("Other Performance Notes Description").Visible = True
                    End If
                End If

                'Calculated Values
                'Non-Metric
                If Not oPerformanceGroup.Questions.Item("Current Calculated PG Rating *") Is Nothing Then
                    ' The starred questions mirror the locked calculated ones above, but this
                    ' block only makes them visible and does not lock them.
                    oPerformanceGroup.Questions.Item("Current Calculated PG Rating *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating *").Visible = True
                End If
                'Metric
                If IsMetricDPInd Then
                    If Not oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("Current Calculated Positive DP Rating (metric) *").Visible = True
                    End If
                    If Not oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("Current Calculated Negative DP Rating (metric) *").Visible = True
                    End If
                End If

                'Source Values
                'Non-Metric
                If Not oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("R&D Test No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("R&D Test No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 *").Visible = True
                End If
                'Metric
                If IsMetricDPInd Then
                    If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *").Visible = True
                    End If
                    If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *").Visible = True
                    End If
                    If Not oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *").Visible = True
                    End If
                End If

                'Non-Metric
                If Not oPerformanceGroup.Questions.Item("ASTM E 1886/1996 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("ASTM E 1886/1996 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("CSA A440 S1-19 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("CSA A440 S1-19 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("CSA A440 S1-17 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("CSA A440 S1-17 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("CSA A440 S1-09 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("CSA A440 S1-09 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("TAS 201-94 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("TAS 201-94 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("TAS 202-94 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("TAS 202-94 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("TAS 203-94 *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("TAS 203-94 *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Test Report No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Test Report No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Hallmark No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Hallmark No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Florida Approval No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Florida Approval No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Texas Dept. of Insurance No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Miami-Dade Approval No. *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Miami-Dade Approval No. *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure *").Visible = True
                End If
                If Not oPerformanceGroup.Questions.Item("Air Infiltration *") Is Nothing Then
                    oPerformanceGroup.Questions.Item("Air Infiltration *").Visible = True
                End If
                'Metric
                If IsMetricDPInd Then
                    If Not oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric) *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure (metric) *").Visible = True
                    End If
                    If Not oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration *") Is Nothing Then
                        oPerformanceGroup.Questions.Item("Canadian Air Infiltration/Exfiltration *").Visible = True
                    End If
                End If
            End If
        End If

    End Sub
    '-----------------------------------------------------------------------
    Private Sub JobSpecificationOverrideCertificationInfo(ByVal SourceWindow As AWindow, ByRef oPerformanceGroup As QuestionGroup, ByVal strJobSpecificationPGRatingEntry As String)

        ' Rewrites the calculated rating texts from the job-specification PG rating the user
        ' entered, unless the ReturnJobSpecificationPGRatingOverage custom string is non-empty. It
        ' edits the strings GetCertificationInfo has just written; run first, its edits would be
        ' overwritten by the slot values.
        Dim DPValueMatchCode As String
        Dim strPosDPValue As String
        Dim strNegDPValue As String
        Dim strDPValue As String
        Dim ValueDiff As Object
        Dim ValueDiffPosSet As Object
        Dim oA4408 As Question
        Dim oA44011 As Question
        Dim oA44017 As Question
        Dim oA4408TM As Question
        Dim oA440111M As Question
        Dim oA440171M As Question
        Dim oCSAA440S1092 As Question
        Dim oCSAA440S1172 As Question
        Dim oCSAA440S1192 As Question
        Dim oCurrentPGRatingEnt As Question
        Dim oA188696 As Question
        Dim oWaterPenResPressureTR As Question

        'Nothing to override when no job specification rating is entered
        If strJobSpecificationPGRatingEntry = "Do Not Specify" Or _
           strJobSpecificationPGRatingEntry = "" Then
            ' With no entered rating, the calculated values stay as GetCertificationInfo set them.
            Exit Sub
        End If

        'FOR MATCHING DP RATING BY OVERALL VALUE IN ONE INPUT, OR DETERMINE THE SMALLER OF THE TWO INPUTS
        'Determine if we need to control Specification PG Rating Summary to the Job Specification Rating
        DPValueMatchCode = CustomString("ReturnJobSpecificationPGRatingOverage", SourceWindow.ParentCommon, SourceWindow)

        ' Any non-empty custom string skips every edit below and leaves the calculated values in
        ' place.
        If DPValueMatchCode = "" Then
            strPosDPValue = ""
            strNegDPValue = ""
            strDPValue = ""

            'Capture inputs
            If strJobSpecificationPGRatingEntry = "Specify by Overall" Then
                strPosDPValue = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Overall PG Rating")
                ' With an overall rating both sides take the same value, so the smaller-value
                ' choice below just returns it.
                strNegDPValue = strPosDPValue
            ElseIf strJobSpecificationPGRatingEntry = "Specify by Positive/Negative" Then
                ' Any other entry answer leaves both values, and so strDPValue, empty.
                strPosDPValue = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Positive PG Rating")
                strNegDPValue = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Negative PG Rating")
            End If

            'Compare inputs
            If strPosDPValue <= strNegDPValue Then
                ' The two inputs are compared as strings, so the smaller one is picked in text
                ' order: positive "35" and negative "30" give strDPValue "30".
                strDPValue = strPosDPValue
            Else
                strDPValue = strNegDPValue
            End If

            'Update Author's version of the Specification PG Rating Summary's questions to match the Job Specification PG Rating's
            'AAMA/WDMA/CSA 101/I.S.2/A440-08
            oA4408 = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08")
            If Not oA4408 Is Nothing Then
                ' Only texts containing "PG" are edited; the others keep their calculated text.
                If oA4408.CurrentStringValue.Contains("PG") Then
                    ' InStr is 1-based, so ValueDiff - 1 is the 0-based index that Remove and
                    ' Insert expect.
                    ValueDiff = InStr(1, oA4408.CurrentStringValue, "PG")
                    ' Removes the four characters starting at the first "PG" ("PG" plus two
                    ' characters) and inserts "PG" plus the chosen rating there. For example,
                    ' "LC-PG35 1200x1800" with strDPValue "30" becomes "LC-PG30 1200x1800".
                    oA4408.CurrentStringValue = oA4408.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    ' Inserting at the same index keeps the text before and after the replaced
                    ' part.
                    oA4408.CurrentStringValue = oA4408.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            ' The same four-character replacement is applied to A440-11, A440-17, the three metric
            ' forms and the three CSA A440 S1 ratings.
            oA44011 = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11")
            If Not oA44011 Is Nothing Then
                If oA44011.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oA44011.CurrentStringValue, "PG")
                    oA44011.CurrentStringValue = oA44011.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oA44011.CurrentStringValue = oA44011.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oA44017 = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17")
            If Not oA44017 Is Nothing Then
                If oA44017.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oA44017.CurrentStringValue, "PG")
                    oA44017.CurrentStringValue = oA44017.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oA44017.CurrentStringValue = oA44017.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oA4408TM = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)")
            If Not oA4408TM Is Nothing Then
                If oA4408TM.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oA4408TM.CurrentStringValue, "PG")
                    oA4408TM.CurrentStringValue = oA4408TM.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oA4408TM.CurrentStringValue = oA4408TM.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oA440111M = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)")
            If Not oA440111M Is Nothing Then
                If oA440111M.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oA440111M.CurrentStringValue, "PG")
                    oA440111M.CurrentStringValue = oA440111M.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oA440111M.CurrentStringValue = oA440111M.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)

                End If
            End If

            oA440171M = oPerformanceGroup.Questions.Item("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)")
            If Not oA440171M Is Nothing Then
                If oA440171M.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oA440171M.CurrentStringValue, "PG")
                    oA440171M.CurrentStringValue = oA440171M.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oA440171M.CurrentStringValue = oA440171M.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oCSAA440S1092 = oPerformanceGroup.Questions.Item("CSA A440 S1-09")
            If Not oCSAA440S1092 Is Nothing Then
                If oCSAA440S1092.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oCSAA440S1092.CurrentStringValue, "PG")
                    oCSAA440S1092.CurrentStringValue = oCSAA440S1092.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oCSAA440S1092.CurrentStringValue = oCSAA440S1092.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oCSAA440S1172 = oPerformanceGroup.Questions.Item("CSA A440 S1-17")
            If Not oCSAA440S1172 Is Nothing Then
                If oCSAA440S1172.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oCSAA440S1172.CurrentStringValue, "PG")
                    oCSAA440S1172.CurrentStringValue = oCSAA440S1172.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oCSAA440S1172.CurrentStringValue = oCSAA440S1172.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            oCSAA440S1192 = oPerformanceGroup.Questions.Item("CSA A440 S1-19")
            If Not oCSAA440S1192 Is Nothing Then
                If oCSAA440S1192.CurrentStringValue.Contains("PG") Then
                    ValueDiff = InStr(1, oCSAA440S1192.CurrentStringValue, "PG")
                    oCSAA440S1192.CurrentStringValue = oCSAA440S1192.CurrentStringValue.Remove(ValueDiff - 1, 4)
                    oCSAA440S1192.CurrentStringValue = oCSAA440S1192.CurrentStringValue.Insert(ValueDiff - 1, "PG" & strDPValue)
                End If
            End If

            'Current Calculated Overall PG Rating
            oCurrentPGRatingEnt = oPerformanceGroup.Questions.Item("Current Calculated Overall PG Rating")
            If Not oCurrentPGRatingEnt Is Nothing Then
                ' The overall rating takes both sides, not the smaller one: positive 35 and
                ' negative 30 give "+35/-30".
                oCurrentPGRatingEnt.CurrentStringValue = "+" & strPosDPValue & "/-" & strNegDPValue
            End If

            oA188696 = oPerformanceGroup.Questions.Item("ASTM E 1886/1996")
            If Not oA188696 Is Nothing Then
                If oA188696.CurrentStringValue.Contains("+") Then
                    ' Seven characters from the first "+" are replaced with the new "+pos/-neg"
                    ' text, so "+50/-50" becomes "+35/-30".
                    ValueDiffPosSet = InStr(1, oA188696.CurrentStringValue, "+")
                    oA188696.CurrentStringValue = oA188696.CurrentStringValue.Remove(ValueDiffPosSet - 1, 7)
                    oA188696.CurrentStringValue = oA188696.CurrentStringValue.Insert(ValueDiffPosSet - 1, "+" & strPosDPValue & "/-" & strNegDPValue)
                End If
            End If

            'Update answer based on the DP Group
            oWaterPenResPressureTR = oPerformanceGroup.Questions.Item("Water Penetration Resistance Pressure")
            If Not oWaterPenResPressureTR Is Nothing Then
                ' An empty water penetration value stays empty, so only a question that already
                ' had a calculated value is re-mapped.
                If oWaterPenResPressureTR.CurrentStringValue <> "" Then
                    ' Maps the chosen rating, in steps of 5 from 20 to 80, to a fixed pressure
                    ' text; for example, "30" gives "220 Pa (4.59 psf)". Matching is on the exact
                    ' string.
                    If strDPValue = "20" Then
                        oWaterPenResPressureTR.CurrentStringValue = "150 Pa (3.13 psf)"

                    ElseIf strDPValue = "25" Then
                        oWaterPenResPressureTR.CurrentStringValue = "180 Pa (3.76 psf)"

                    ElseIf strDPValue = "30" Then
                        oWaterPenResPressureTR.CurrentStringValue = "220 Pa (4.59 psf)"

                    ElseIf strDPValue = "35" Then
                        oWaterPenResPressureTR.CurrentStringValue = "260 Pa (5.43 psf)"

                    ElseIf strDPValue = "40" Then
                        oWaterPenResPressureTR.CurrentStringValue = "290 Pa (6.06 psf)"

                    ElseIf strDPValue = "45" Then
                        oWaterPenResPressureTR.CurrentStringValue = "330 Pa (6.89 psf)"

                    ElseIf strDPValue = "50" Then
                        oWaterPenResPressureTR.CurrentStringValue = "360 Pa (7.52 psf)"

                    ElseIf strDPValue = "55" Then
                        oWaterPenResPressureTR.CurrentStringValue = "400 Pa (8.35 psf)"

                    ElseIf strDPValue = "60" Then
                        oWaterPenResPressureTR.CurrentStringValue = "440 Pa (9.19 psf)"

                    ElseIf strDPValue = "65" Then
                        oWaterPenResPressureTR.CurrentStringValue = "470 Pa (9.82 psf)"

                    ElseIf strDPValue = "70" Then
                        oWaterPenResPressureTR.CurrentStringValue = "510 Pa (10.65 psf)"

                    ElseIf strDPValue = "75" Then
                        oWaterPenResPressureTR.CurrentStringValue = "540 Pa (11.28 psf)"

                    ElseIf strDPValue = "80" Then
                        oWaterPenResPressureTR.CurrentStringValue = "580 Pa (12.11 psf)"

                    Else
                        ' A rating outside the list, including an empty one, clears the value.
                        oWaterPenResPressureTR.CurrentStringValue = ""
                    End If
                End If
            End If
        End If

    End Sub
    '-----------------------------------------------------------------------
    Private Sub Validate_PerformanceQuestion(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef Performance As Question)

        ' Filters the Performance answers by product type and series, gathers answer names for
        ' ValidateInternalAnswers, may switch a Zone 4 answer to its Not Rated form, and validates
        ' the question last. Nothing happens when the group has no Performance question.
        If Performance Is Nothing Then Exit Sub

        ' Answer back-end names collected below for ValidateInternalAnswers. Names are appended
        ' without de-duplication, so a product that is both 4500 and any Forgent adds the
        ' hurricane-zone names twice.
        Dim Colors As New List(Of String)

        ' And binds tighter than Or. Tilt-turn counts only in Heritage; triple and double sliders
        ' only in Heritage, Ultra or Latitude; Latitude only when not internal; and "Advantage
        ' Series" matches any product on its own. A match limits the answers to Standard
        ' Performance and skips every ElseIf below.
        If CC_IsTiltTurn(SourceWindow) And strSeries = "Heritage Series" Or strSeries = "Advantage Series" Or _
            CC_IsSashKit(SourceWindow) Or _
            CC_IsFoldingWindow(SourceWindow) Or _
            CC_IsTripleSlider(SourceWindow) And (strSeries = "Heritage Series" Or _
            strSeries = "Ultra Series" Or _
            strSeries = "Latitude Series") Or _
            CC_IsDoubleSlider(SourceWindow) And (strSeries = "Heritage Series" Or _
            strSeries = "Ultra Series" Or _
            strSeries = "Latitude Series") Or _
            CC_IsInswingCasement(SourceWindow) Or _
            CC_IsInswingFrenchCasement(SourceWindow) Or _
            CC_IsBowBay(SourceWindow) Or _
            CC_IsMultiSlide(SourceWindow) Or _
            CC_IsTeutonicEntranceDoor(SourceWindow) Or _
            CC_IsLatitude(SourceWindow) And Not CC_IsInternal(SourceWindow) Or _
            CC_IsCommercialDoor(SourceWindow) Then

            ' Hiding all answers and re-showing one leaves Standard Performance as the only
            ' visible answer.
            Performance.HideAllAnswers()
            Performance.Answers.SetVisible(True, "Standard Performance")

        ElseIf CC_IsLiftandSlide(SourceWindow) Then

            ' With no parent windowset or no panel-count question the count stays 0, and no limit
            ' applies.
            Dim numPanels As Single = 0

            If SourceWindow.ParentWindowset IsNot Nothing AndAlso _
               SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                ' The count comes from the parent windowset's layout question, not from this unit.
                numPanels = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If

            ' Lift-and-slide units wider than five panels are limited to Standard Performance.
            If numPanels > 5 Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If
        ElseIf CC_IsFoldingDoor(SourceWindow) Then

            Dim numPanels As Single = 0

            If SourceWindow.ParentWindowset IsNot Nothing AndAlso _
               SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                numPanels = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If

            ' Folding doors are limited only above eight panels.
            If numPanels > 8 Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If
        ElseIf CC_IsSlidingDoor(SourceWindow) And strSeries = "Teutonic Series" Then
            ' Teutonic sliding doors only lose the two hurricane-zone answers. Because this branch
            ' comes earlier in the ElseIf chain, they never reach the panel-count rule for other
            ' sliding doors.
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")
        ElseIf CC_IsSlidingDoor(SourceWindow) Then

            Dim showCommercial As Boolean = False

            If SourceWindow.ParentWindowset IsNot Nothing AndAlso _
               SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                ' Outside Ultra and VistaLuxe, three or more panels triggers the limit; for those
                ' two series only exactly three does. So 4 panels in Ultra keeps all answers,
                ' while 4 panels in any other series gets Standard only.
                If SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue >= 3 And Not (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                    showCommercial = True
                ElseIf SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue = 3 And (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                    showCommercial = True
                End If
            End If

            ' Latitude sliding doors are always limited, whatever the panel count.
            If strSeries = "Latitude Series" Then
                showCommercial = True
            End If

            ' When showCommercial is set, the answers are cut to Standard Performance, as in the
            ' branches above.
            If showCommercial = True Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If
        ElseIf CC_IsExteriorDoor(SourceWindow) Or CC_IsSwingingDoorTransom(SourceWindow) Or CC_IsSlidingDoorTransom(SourceWindow) Then

            Dim showCommercial As Boolean = False

            If strSeries = "Latitude Series" Then
                showCommercial = True
            End If

            If SourceWindow.ParentWindowset IsNot Nothing AndAlso _
                SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                ' Exterior doors and door transoms are limited in the Latitude series or at three
                ' or more panels.
                If SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue >= 3 Then
                    showCommercial = True
                End If
            End If

            If showCommercial = True Then
                Performance.HideAllAnswers()
                Performance.Answers.SetVisible(True, "Standard Performance")
            End If
        ElseIf CC_IsTiltSlideDoor(SourceWindow) Then

            If SourceWindow.ParentWindowset IsNot Nothing AndAlso _
               SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing AndAlso _
               SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue >= 3 Then
                ' Tilt-slide doors of three or more panels only lose Commercial Performance; the
                ' AndAlso chain skips this when the windowset or its question is missing.
                Performance.Answers.SetVisible(False, "Commercial Performance")
            End If
        End If

        If CC_Is4500(SourceWindow) Then
            ' For 4500 products, these names go to ValidateInternalAnswers along with the
            ' question.
            Colors.Add("Blast Mitigation")
            Colors.Add("Blast Mitigation - Not Rated")
            Colors.Add("High Velocity Hurricane Zone")
            Colors.Add("High Velocity Hurricane Zone - Not Rated")

            ' Zone 4 is added only for products that are not sliding doors, the same condition the
            ' Zone 4 switch further down uses.
            If Not CC_IsSlidingDoor(SourceWindow) Then
                Colors.Add("Impact Missile D - Zone 4")
            End If
        End If

        If CC_IsUltra(SourceWindow) And (CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow)) Then
            ' Ultra FSC doors and transoms lose the high-performance answers and three Not Rated
            ' forms; these hides run after the product chain, so they apply on top of it.
            Performance.Answers.SetVisible(False, "High Performance")
            Performance.Answers.SetVisible(False, "High Performance - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 3 - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 4 - Not Rated")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")
        End If

        If CC_Is4500(SourceWindow) And Not (CC_IsTeutonicEntranceDoor(SourceWindow) Or CC_IsTiltSlideDoor(SourceWindow)) Then
            ' Runs after the chain, so for 4500 products other than Teutonic entrance and
            ' tilt-slide doors, Standard Performance is hidden even if a branch above had shown
            ' it.
            Performance.Answers.SetVisible(False, "Standard Performance")
        End If

        If CC_IsAnyForgent(SourceWindow) Then
            ' Forgent products add the two hurricane-zone names to the list.
            Colors.Add("High Velocity Hurricane Zone")
            Colors.Add("High Velocity Hurricane Zone - Not Rated")
        End If

        If CC_IsCornerSection(SourceWindow) Then
            ' Corner sections lose all five Not Rated answers listed here.
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 4 - Not Rated")
            Performance.Answers.SetVisible(False, "Impact Missile D - Zone 3 - Not Rated")
            Performance.Answers.SetVisible(False, "High Velocity Hurricane Zone - Not Rated")
            Performance.Answers.SetVisible(False, "High Performance - Not Rated")
            Performance.Answers.SetVisible(False, "Blast Mitigation - Not Rated")
        End If

        'TFS 68965 - switch "Impact Missile D - Zone 4" to its "Not Rated" answer when that answer is available
        If QATranslate_IsTranslateAllowed(SourceWindow, QATranslations.StormGuardAnsDefaulting) Then
            If CC_Is4500(SourceWindow) And Not CC_IsSlidingDoor(SourceWindow) Then
                ' The switch needs a current answer of "Impact Missile D - Zone 4" and a visible
                ' Not Rated form of it. When that form is hidden or missing, the current answer
                ' stays as it is.
                If Not Performance.CurrentAnswer Is Nothing Then
                    If Performance.CurrentAnswerBackendName = "Impact Missile D - Zone 4" Then
                        If Not Performance.Answers.Item("Impact Missile D - Zone 4 - Not Rated") Is Nothing Then
                            If Performance.Answers.Item("Impact Missile D - Zone 4 - Not Rated").Visible = True Then
                                Performance.SetCurrentAnswer("Impact Missile D - Zone 4 - Not Rated")
                                ' The new answer is recorded as user answered.
                                Performance.AnsweredBy = AnsweredBy.UserAnswered
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'Hides answers whose subscriptions are locked (greyed out)
        ValidateInternalAnswers(SourceWindow, Performance, Colors)
        ' Validated only after every visibility change and the Colors-based filtering, so the
        ' current answer is checked against the final answer set and may then receive a series
        ' default.
        ValidateCurrentQuestion(Performance, SourceWindow)

    End Sub
    '-----------------------------------------------------------------------
    Private Sub Validate_PerformanceGroup(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef oPerformanceGroup As QuestionGroup)

        ' Applies group-wide rules after the Performance question has been filtered: the Advantage
        ' series hides every question in the group, and the Mountain Air Package hides the
        ' impact-missile and hurricane-zone answers.
        Dim oPerformance As Question
        Dim strUnitPackage As String

        If oPerformanceGroup Is Nothing Then Exit Sub

        ' Unit Package is read from the Unit group of the window passed in.
        strUnitPackage = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package")
        oPerformance = oPerformanceGroup.Questions.Item("Performance")

        If strSeries = "Advantage Series" Then
            ' Hiding the questions does not stop the answer hiding below; both can apply to the
            ' same window.
            oPerformanceGroup.HideAllQuestions()
        End If

        ' Each answer is checked for Nothing before it is hidden, so a Performance question
        ' lacking some of these answers is handled.
        If strUnitPackage = "Mountain Air Package" Then

            ' TFS 141988 Do not show Miami-Dade Code options
            If Not oPerformance.Answers.Item("Impact Missile D - Zone 3") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 3").Visible = False
            End If
            If Not oPerformance.Answers.Item("Impact Missile D - Zone 3 - Not Rated") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 3 - Not Rated").Visible = False
            End If

            If Not oPerformance.Answers.Item("Impact Missile D - Zone 3") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 3").Visible = False
            End If
            If Not oPerformance.Answers.Item("Impact Missile D - Zone 4 - Not Rated") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 4 - Not Rated").Visible = False
            End If
            If Not oPerformance.Answers.Item("Impact Missile D - Zone 4") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 4").Visible = False
            End If
            If Not oPerformance.Answers.Item("Impact Missile D - Zone 4 - Dade County") Is Nothing Then
                oPerformance.Answers.Item("Impact Missile D - Zone 4 - Dade County").Visible = False
            End If
            If Not oPerformance.Answers.Item("High Velocity Hurricane Zone") Is Nothing Then
                oPerformance.Answers.Item("High Velocity Hurricane Zone").Visible = False
            End If
            If Not oPerformance.Answers.Item("High Velocity Hurricane Zone - Not Rated") Is Nothing Then
                oPerformance.Answers.Item("High Velocity Hurricane Zone - Not Rated").Visible = False
            End If
        End If

    End Sub
    '-----------------------------------------------------------------------
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)

        ' A Nothing question is ignored. Otherwise the shared-library answer check and standard
        ' filtering always run, and the default step runs only when a window is supplied and
        ' DynamicDefaulting_IsAnsweredByValid accepts the question.
        If Not oQ Is Nothing Then
            ' Passes the brand flag that IsNomenclatureBrand computes from this library instance.
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, SharedLibrary.IsNomenclatureBrand(Me))
            SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ)

            If Not SourceWindow Is Nothing Then
                ' Questions the answered-by check rejects keep their answer after validation and
                ' get no new default.
                If DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) Then
                    Dim newDefaultAnswer As String
                    Dim groupWindow As Window
                    Dim oglassList As WindowList
                    Dim ooutervalue As String

                    newDefaultAnswer = ""

                    ' groupWindow is the topmost ancestor, as in QuestionFilters_Performance; the
                    ' tilt-slide test uses it, while the series checks use SourceWindow.
                    groupWindow = SourceWindow
                    Do While groupWindow.ParentWindow IsNot Nothing
                        groupWindow = CType(groupWindow.ParentWindow, Window)
                    Loop

                    If SourceWindow.SubUnitType = SubUnitTypes.GlassPanel Then

                        oglassList = New WindowList
                        Dim ocurrentGlass As Window
                        For Each ocurrentGlass In CommonConstants.FindSubUnits(groupWindow, "Glass")
                            oglassList.Add(ocurrentGlass)
                        Next

                        'Default to the first glass.
                        If oglassList.Count > 1 Then
                            If Not SourceWindow Is oglassList.Item(0) Then
                                Dim ipos As Integer
                                Dim ovalue As String
                                ipos = -1
                                ovalue = oQ.BackendName
                                If ipos >= 0 AndAlso DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, groupWindow, ipos) Then
                                    ooutervalue = GetQuestionCurrentBackEndValue(oglassList.Item(0), "Unit", oQ.BackendName)
                                    If ooutervalue <> "" Then
                                        If Not oQ.Answers.Item(ooutervalue) Is Nothing Then
                                            If oQ.Answers.Item(ooutervalue).Visible = True Then
                                                newDefaultAnswer = ooutervalue
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Rules by question back-end name; each also needs
                    ' DynamicDefaulting_IsDynamicDefaultingAllowed at position 0, and a question
                    ' not listed here gets no default.
                    If newDefaultAnswer = "" Then
                        Select Case oQ.BackendName
                            Case "Performance"
                                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                    ' Windquest defaults to "Impact Missile D - Zone 4", and
                                    ' Teutonic tilt-slide doors, judged on the root window,
                                    ' default to "Commercial Performance".
                                    If SourceWindow.SeriesName = "Windquest Series" Then
                                        newDefaultAnswer = "Impact Missile D - Zone 4"
                                    ElseIf SourceWindow.SeriesName = "Teutonic Series" And CC_IsTiltSlideDoor(groupWindow) Then
                                        newDefaultAnswer = "Commercial Performance"
                                    End If
                                End If

                            Case "Desired Overall PG Rating"
                                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                    ' Only this one series gets a default desired overall rating
                                    ' of "30".
                                    If SourceWindow.SeriesName = "VistaLuxe Collection AL" Then
                                        newDefaultAnswer = "30"
                                    End If
                                End If

                            Case "Job Specification PG Rating Entry"
                                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                    If Not LibraryObject Is Nothing AndAlso Not LibraryObject.Quote Is Nothing Then
                                        ' BusinessSegment is compared as text against "1".
                                        If LibraryObject.Quote.BusinessSegment.ToString() = "1" Then 'residential
                                            newDefaultAnswer = "Do Not Specify"
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    ' Called for every question that passed the answered-by check, including when
                    ' no rule above chose an answer.
                    DynamicDefaulting_SetDynamicDefault(oQ, newDefaultAnswer)
                End If
            End If
        End If

    End Sub


    '-----------------------------------------------------------------------
    ' end of class
    '-----------------------------------------------------------------------
End Class
'-----------------------------------------------------------------------
' end of namespace
'-----------------------------------------------------------------------
